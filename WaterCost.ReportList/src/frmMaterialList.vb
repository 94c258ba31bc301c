''' <summary>
''' NotShow: every bidder-purchased material is listed, not only the main ones.
''' </summary>
Public Class frmMaterialList
    Inherits Win.InheritsForms

    ''' <summary>
    ''' The caller sets this before showing the form and reads it after the form closes; only OK
    ''' changes it.
    ''' </summary>
    Public NotShow As Boolean = False
    Private CheckBox1 As New CheckBox
    Private WithEvents btnOK As New Button

    Public Sub New()
        CheckBox1.Text = "显示全部材料(不只主要材料)"
        CheckBox1.SetBounds(32, 24, 260, 24)
        btnOK.Text = "确定"
        btnOK.SetBounds(232, 112, 75, 23)
        Controls.AddRange(New Control() {CheckBox1, btnOK})
        ClientSize = New Size(330, 152)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "材料报表设置"
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The check box starts from the incoming value when the form loads.
        CheckBox1.Checked = NotShow
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Closing the window without OK skips this line, leaving NotShow unchanged.
        NotShow = CheckBox1.Checked
        Me.Close()
    End Sub
End Class
