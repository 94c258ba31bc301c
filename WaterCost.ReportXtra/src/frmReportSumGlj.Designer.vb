Partial Class frmReportSumGlj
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
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSel1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnSel2 As System.Windows.Forms.RadioButton
    Friend WithEvents combQD As System.Windows.Forms.ComboBox
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnConfig = New System.Windows.Forms.Button
        Me.btnSel1 = New System.Windows.Forms.RadioButton
        Me.btnSel2 = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.combQD = New System.Windows.Forms.ComboBox
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(328, 160)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 6
        Me.btnConfig.Text = "确定(&O)"
        '
        'btnSel1
        '
        Me.btnSel1.Checked = True
        Me.btnSel1.Location = New System.Drawing.Point(24, 40)
        Me.btnSel1.Name = "btnSel1"
        Me.btnSel1.Size = New System.Drawing.Size(100, 20)
        Me.btnSel1.TabIndex = 8
        Me.btnSel1.TabStop = True
        Me.btnSel1.Text = "全部清单组"
        '
        'btnSel2
        '
        Me.btnSel2.Location = New System.Drawing.Point(24, 82)
        Me.btnSel2.Name = "btnSel2"
        Me.btnSel2.Size = New System.Drawing.Size(124, 20)
        Me.btnSel2.TabIndex = 8
        Me.btnSel2.Text = "指定清单组"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.combQD)
        Me.GroupBox2.Controls.Add(Me.btnSel1)
        Me.GroupBox2.Controls.Add(Me.btnSel2)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(416, 136)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "选择工料机汇总范围"
        '
        'combQD
        '
        Me.combQD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combQD.Enabled = False
        Me.combQD.Location = New System.Drawing.Point(136, 83)
        Me.combQD.Name = "combQD"
        Me.combQD.Size = New System.Drawing.Size(256, 20)
        Me.combQD.TabIndex = 9
        '
        'frmReportSumGlj
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(450, 200)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportSumGlj"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "工料机汇总打印范围"
        Me.TopMost = True
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
