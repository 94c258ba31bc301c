Partial Class ThirdFeeDlg
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents VPercent As WaterCost.Win.VEditBox
    Friend WithEvents lblFixtureTotal As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.VPercent = New WaterCost.Win.VEditBox
        Me.lblFixtureTotal = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'VPercent
        '
        Me.VPercent.Location = New System.Drawing.Point(120, 32)
        Me.VPercent.MaxLength = 50
        Me.VPercent.Name = "VPercent"
        Me.VPercent.Size = New System.Drawing.Size(64, 21)
        Me.VPercent.TabIndex = 37
        Me.VPercent.Text = ""
        Me.VPercent.XKey = ""
        Me.VPercent.XRowIndex = 0
        '
        'lblFixtureTotal
        '
        Me.lblFixtureTotal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFixtureTotal.Location = New System.Drawing.Point(16, 72)
        Me.lblFixtureTotal.Name = "lblFixtureTotal"
        Me.lblFixtureTotal.Size = New System.Drawing.Size(160, 16)
        Me.lblFixtureTotal.TabIndex = 36
        Me.lblFixtureTotal.Text = "(一类费用+二类费用)*比例"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(16, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "三类费用比例(%):"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(208, 32)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 38
        Me.btnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(208, 64)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 38
        Me.btnCancel.Text = "取消"
        '
        'ThirdFeeDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(296, 112)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.VPercent)
        Me.Controls.Add(Me.lblFixtureTotal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ThirdFeeDlg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "统一设置三类费用比例"
        Me.ResumeLayout(False)

    End Sub
End Class
