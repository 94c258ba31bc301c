Partial Class dlgReplaceContent
    Inherits System.Windows.Forms.Form

    '覆盖 dispose 以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Rbtn01 As System.Windows.Forms.RadioButton

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Rbtn02 As System.Windows.Forms.RadioButton
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Rbtn01 = New System.Windows.Forms.RadioButton
        Me.Rbtn02 = New System.Windows.Forms.RadioButton
        Me.BtnOk = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.lbl = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Rbtn01
        '
        Me.Rbtn01.Checked = True
        Me.Rbtn01.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn01.Location = New System.Drawing.Point(40, 80)
        Me.Rbtn01.Name = "Rbtn01"
        Me.Rbtn01.Size = New System.Drawing.Size(168, 24)
        Me.Rbtn01.TabIndex = 0
        Me.Rbtn01.TabStop = True
        Me.Rbtn01.Text = "当前单价"
        '
        'Rbtn02
        '
        Me.Rbtn02.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn02.Location = New System.Drawing.Point(40, 112)
        Me.Rbtn02.Name = "Rbtn02"
        Me.Rbtn02.Size = New System.Drawing.Size(168, 24)
        Me.Rbtn02.TabIndex = 1
        Me.Rbtn02.Text = "全部单价"
        '
        'BtnOk
        '
        Me.BtnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnOk.Location = New System.Drawing.Point(304, 80)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(88, 23)
        Me.BtnOk.TabIndex = 2
        Me.BtnOk.Text = "确定(&O)"
        '
        'BtnCancel
        '
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnCancel.Location = New System.Drawing.Point(304, 112)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(88, 23)
        Me.BtnCancel.TabIndex = 3
        Me.BtnCancel.Text = "取消(&C)"
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(24, 16)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(376, 32)
        Me.lbl.TabIndex = 5
        Me.lbl.Text = "您正在把【{0}】替换为【{1}】"
        Me.lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(376, 24)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "请选择操作范围："
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dlgReplaceContent
        '
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(418, 160)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbl)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.Rbtn02)
        Me.Controls.Add(Me.Rbtn01)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgReplaceContent"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "单价明细替换选项"
        Me.ResumeLayout(False)

    End Sub

End Class
