Public Class frmPriceZCSetup

#Region " Windows Form 设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows Form 设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

    End Sub

#End Region

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        ' Hiding instead of closing keeps the form alive so its choices can still be read.
        Me.Hide()
    End Sub

    Private Sub frmPriceZCSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
