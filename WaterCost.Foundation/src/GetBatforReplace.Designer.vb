<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GetBatforReplace
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents RtBoxSql As System.Windows.Forms.RichTextBox
    Friend WithEvents lblTitil As System.Windows.Forms.Label
    '注意: 以下过程是 Windows 窗体设計器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.RtBoxSql = New System.Windows.Forms.RichTextBox
        Me.lblTitil = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(408, 280)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "复制并退出(&C)"
        '
        'RtBoxSql
        '
        Me.RtBoxSql.Location = New System.Drawing.Point(16, 32)
        Me.RtBoxSql.Name = "RtBoxSql"
        Me.RtBoxSql.ReadOnly = True
        Me.RtBoxSql.Size = New System.Drawing.Size(504, 232)
        Me.RtBoxSql.TabIndex = 1
        Me.RtBoxSql.Text = ""
        '
        'lblTitil
        '
        Me.lblTitil.Location = New System.Drawing.Point(16, 8)
        Me.lblTitil.Name = "lblTitil"
        Me.lblTitil.Size = New System.Drawing.Size(100, 16)
        Me.lblTitil.TabIndex = 2
        Me.lblTitil.Text = "替换sql语句："
        '
        'GetBatforReplace
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(544, 326)
        Me.Controls.Add(Me.lblTitil)
        Me.Controls.Add(Me.RtBoxSql)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GetBatforReplace"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "替换分析器"
        Me.ResumeLayout(False)

    End Sub

End Class
