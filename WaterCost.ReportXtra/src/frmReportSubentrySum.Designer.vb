Imports WaterCost.Win
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmReportSubentrySum
#Region " Windows 窗体设计器生成的代码 "

    Inherits WaterCost.Win.InheritsForms
    '窗体重写 dispose 以清理组件列表。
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

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器来修改它。
    '不要使用代码编辑器来修改它。
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chkLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents CkbShowLastLevel As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NUpDown As System.Windows.Forms.NumericUpDown
    Public PnlSet As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmReportSubentrySum))
        Me.chkLst = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnConfig = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.CkbShowLastLevel = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.NUpDown = New System.Windows.Forms.NumericUpDown
        Me.PnlSet = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.NUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlSet.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkLst
        '
        Me.chkLst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.chkLst.Location = New System.Drawing.Point(8, 28)
        Me.chkLst.Name = "chkLst"
        Me.chkLst.Size = New System.Drawing.Size(300, 276)
        Me.chkLst.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "请选择需要在汇总表中显示的费用项目："
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(320, 276)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(320, 232)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 3
        Me.btnConfig.Text = "保存(&S)"
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDown.Location = New System.Drawing.Point(320, 148)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(88, 23)
        Me.ButtonDown.TabIndex = 5
        Me.ButtonDown.Text = "下移(&D)"
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUp.Location = New System.Drawing.Point(320, 108)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(88, 23)
        Me.ButtonUp.TabIndex = 4
        Me.ButtonUp.Text = "上移(&U)"
        '
        'CkbShowLastLevel
        '
        Me.CkbShowLastLevel.Checked = True
        Me.CkbShowLastLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CkbShowLastLevel.Location = New System.Drawing.Point(12, 8)
        Me.CkbShowLastLevel.Name = "CkbShowLastLevel"
        Me.CkbShowLastLevel.TabIndex = 6
        Me.CkbShowLastLevel.Text = "显示末级节点"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(124, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 23)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "显示级别"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NUpDown
        '
        Me.NUpDown.Location = New System.Drawing.Point(192, 10)
        Me.NUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUpDown.Name = "NUpDown"
        Me.NUpDown.Size = New System.Drawing.Size(44, 21)
        Me.NUpDown.TabIndex = 9
        Me.NUpDown.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'PnlSet
        '
        Me.PnlSet.Controls.Add(Me.CkbShowLastLevel)
        Me.PnlSet.Controls.Add(Me.Label2)
        Me.PnlSet.Controls.Add(Me.NUpDown)
        Me.PnlSet.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlSet.Location = New System.Drawing.Point(0, 0)
        Me.PnlSet.Name = "PnlSet"
        Me.PnlSet.Size = New System.Drawing.Size(400, 44)
        Me.PnlSet.TabIndex = 11
        Me.PnlSet.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.PnlSet)
        Me.Panel1.Location = New System.Drawing.Point(8, 308)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(400, 88)
        Me.Panel1.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.ForeColor = System.Drawing.Color.Red
        Me.Label3.Location = New System.Drawing.Point(0, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(400, 44)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "材料费不等于甲供材料+主要材料   甲供及主要材料费中包括机械费用及中间价中的动力燃料费"
        '
        'frmReportSubentrySum
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(414, 388)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ButtonDown)
        Me.Controls.Add(Me.ButtonUp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkLst)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportSubentrySum"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "费用设置"
        CType(Me.NUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlSet.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
