''' <summary>
''' Dialog for editing level. Load shows the caller's value, default 2, and OK copies the spinner
''' value back; closing any other way leaves level unchanged.
''' </summary>
Public Class frmWayList
    Inherits WaterCost.Win.InheritsForms
    Public level As Int32 = 2

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        level = Me.NumericUpDown.Value
        Me.Close()
    End Sub

    Private Sub frmSumList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.NumericUpDown.Value = level
    End Sub
End Class
