''' <summary>
''' Asks how a replacement of oldName by gljName should apply, with both names formatted into the
''' label text. OK sets the public type to 1 or 2 from the checked radio button, while Cancel, or OK
''' with neither checked, leaves -1.
''' </summary>
Public Class dlgReplaceContent
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New(ByVal oldName As String, ByVal gljName As String)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        lbl.Text = String.Format(lbl.Text, oldName, gljName)

    End Sub

#End Region
    'type：1当前单价，2全部单价
    Public type As Integer = -1
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        If Rbtn01.Checked Then
            type = 1
        End If
        If Rbtn02.Checked Then
            type = 2
        End If
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

End Class
