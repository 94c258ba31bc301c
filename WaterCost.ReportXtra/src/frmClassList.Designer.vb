<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmClassList
    Inherits WaterCost.Win.InheritsForms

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

    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chkLimit As System.Windows.Forms.CheckBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnConfig = New System.Windows.Forms.Button
        Me.chkLimit = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(144, 64)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 6
        Me.btnConfig.Text = "确定(&O)"
        '
        'chkLimit
        '
        Me.chkLimit.Location = New System.Drawing.Point(24, 24)
        Me.chkLimit.Name = "chkLimit"
        Me.chkLimit.Size = New System.Drawing.Size(256, 24)
        Me.chkLimit.TabIndex = 13
        Me.chkLimit.Text = "统计每组清单的合计，并列入本组最后"
        '
        'frmClassList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(274, 112)
        Me.Controls.Add(Me.chkLimit)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClassList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "清单打印设置"
        Me.ResumeLayout(False)

    End Sub

End Class
