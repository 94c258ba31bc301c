Public Class ThirdFeeDlg
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Percentage read on OK; it stays 0 otherwise. Double.Parse throws on empty or non-numeric
    ''' text.
    ''' </summary>
    Public p As Double = 0

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

#Region " 窗体事件 "
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        p = Double.Parse(VPercent.Text)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region
End Class
