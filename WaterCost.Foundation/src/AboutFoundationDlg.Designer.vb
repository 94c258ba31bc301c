<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutFoundationDlg
    Inherits WaterCost.Win.InheritsForms

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Friend WithEvents LabelWarning As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelUserId As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer

    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelWarning = New System.Windows.Forms.Label
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.LabelLine = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.LabelUserId = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LabelWarning
        '
        Me.LabelWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelWarning.Location = New System.Drawing.Point(15, 150)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(342, 45)
        Me.LabelWarning.TabIndex = 0
        Me.LabelWarning.Text = "警告：本计算机程序受版权法保护。如未经授权而擅自复制或传播本程序（或其中任何部分），将受到严" & _
            "厉的民事和刑事制裁，并将在法律许可的最大限度内受到起诉。"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(358, 158)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定"
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Location = New System.Drawing.Point(19, 128)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(409, 2)
        Me.LabelLine.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(102, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 18)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "定额管理平台 2007.10"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(102, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 18)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "示范工程有限公司"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(102, 70)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(312, 16)
        Me.LinkLabel1.TabIndex = 19
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "support@vendor.example"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(35, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 15)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "技术支持："
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(35, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 18)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "版权所有："
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(35, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 18)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "版本："
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(35, 96)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 15)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "用户ID："
        '
        'LabelUserId
        '
        Me.LabelUserId.Location = New System.Drawing.Point(102, 96)
        Me.LabelUserId.Name = "LabelUserId"
        Me.LabelUserId.Size = New System.Drawing.Size(312, 15)
        Me.LabelUserId.TabIndex = 24
        '
        'AboutFoundationDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(446, 207)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.LabelUserId)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LabelLine)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.LabelWarning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutFoundationDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "关于 管理平台"
        Me.ResumeLayout(False)

    End Sub

End Class
