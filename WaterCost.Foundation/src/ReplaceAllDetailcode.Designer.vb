Partial Class ReplaceAllDetailcode

    'Form 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblShow As System.Windows.Forms.Label
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents TxtNeeded As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtReplaced As System.Windows.Forms.TextBox
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents CheckNameUnit As System.Windows.Forms.CheckBox
    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblShow = New System.Windows.Forms.Label
        Me.lblSelect = New System.Windows.Forms.Label
        Me.TxtNeeded = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtReplaced = New System.Windows.Forms.TextBox
        Me.BtnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.CheckNameUnit = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblShow
        '
        Me.lblShow.ForeColor = System.Drawing.Color.Red
        Me.lblShow.Location = New System.Drawing.Point(24, 88)
        Me.lblShow.Name = "lblShow"
        Me.lblShow.Size = New System.Drawing.Size(400, 48)
        Me.lblShow.TabIndex = 0
        '
        'lblSelect
        '
        Me.lblSelect.Location = New System.Drawing.Point(25, 16)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(95, 24)
        Me.lblSelect.TabIndex = 1
        Me.lblSelect.Text = "需要替换的"
        '
        'TxtNeeded
        '
        Me.TxtNeeded.Location = New System.Drawing.Point(120, 16)
        Me.TxtNeeded.Name = "TxtNeeded"
        Me.TxtNeeded.ReadOnly = True
        Me.TxtNeeded.Size = New System.Drawing.Size(304, 21)
        Me.TxtNeeded.TabIndex = 2
        Me.TxtNeeded.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 24)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "替换为"
        '
        'txtReplaced
        '
        Me.txtReplaced.Location = New System.Drawing.Point(120, 48)
        Me.txtReplaced.Name = "txtReplaced"
        Me.txtReplaced.Size = New System.Drawing.Size(304, 21)
        Me.txtReplaced.TabIndex = 4
        Me.txtReplaced.Text = ""
        '
        'BtnOK
        '
        Me.BtnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnOK.Location = New System.Drawing.Point(248, 144)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.TabIndex = 5
        Me.BtnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(344, 144)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "取消"
        '
        'CheckNameUnit
        '
        Me.CheckNameUnit.Location = New System.Drawing.Point(72, 144)
        Me.CheckNameUnit.Name = "CheckNameUnit"
        Me.CheckNameUnit.Size = New System.Drawing.Size(160, 24)
        Me.CheckNameUnit.TabIndex = 7
        Me.CheckNameUnit.Text = "检查所选的工料机"
        '
        'ReplaceAllDetailcode
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(450, 184)
        Me.Controls.Add(Me.CheckNameUnit)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.txtReplaced)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtNeeded)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.lblShow)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReplaceAllDetailcode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "替明细换"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
