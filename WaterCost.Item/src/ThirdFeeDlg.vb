Public Class ThirdFeeDlg
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Percentage read on OK; it stays 0 otherwise. Empty or non-numeric text is rejected and
    ''' the dialog stays open.
    ''' </summary>
    Public p As Double = 0

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

#Region " 窗体事件 "
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim v As Double
        If Not Double.TryParse(VPercent.Text, v) Then
            MessageBox.Show("请输入有效的数字。")
            VPercent.Focus()
            Return
        End If
        p = v
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region
End Class
