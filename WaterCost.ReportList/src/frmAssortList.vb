''' <summary>
''' Dialog with two options, NotShow and ShowTotal, which the caller sets before showing it and
''' reads afterwards. Load copies them into the controls and OK copies them back, so closing without
''' OK leaves the fields unchanged.
''' </summary>
Public Class frmAssortList
    Inherits Win.InheritsForms

    
    Public NotShow As Boolean = False
    Public ShowTotal As Boolean = True
    '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click


        NotShow = CheckBox1.Checked
        ShowTotal = RadioButton1.Checked
        Me.Close()
    End Sub

    Private Sub frmSumList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckBox1.Checked = NotShow
        RadioButton1.Checked = ShowTotal
    End Sub
End Class
