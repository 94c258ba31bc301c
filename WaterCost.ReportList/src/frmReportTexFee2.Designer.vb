Imports WaterCost.Win.InheritsForms
Partial Class frmReportTexFee2
    Inherits WaterCost.Win.InheritsForms

#Region " Windows 窗体设计器生成的代码 "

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

    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents CkbShowMoney As System.Windows.Forms.CheckBox
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmReportTexFee))
        Me.chkLst = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnConfig = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.CkbShowMoney = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkLst
        '
        Me.chkLst.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.chkLst.Location = New System.Drawing.Point(8, 28)
        Me.chkLst.Name = "chkLst"
        Me.chkLst.Size = New System.Drawing.Size(320, 244)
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
        Me.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(336, 272)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(336, 232)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 3
        Me.btnConfig.Text = "保存(&S)"
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDown.Location = New System.Drawing.Point(336, 104)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(88, 23)
        Me.ButtonDown.TabIndex = 5
        Me.ButtonDown.Text = "下移(&D)"
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUp.Location = New System.Drawing.Point(336, 60)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(88, 23)
        Me.ButtonUp.TabIndex = 4
        Me.ButtonUp.Text = "上移(&U)"
        '
        'CkbShowMoney
        '
        Me.CkbShowMoney.Location = New System.Drawing.Point(24, 280)
        Me.CkbShowMoney.Name = "CkbShowMoney"
        Me.CkbShowMoney.Size = New System.Drawing.Size(128, 24)
        Me.CkbShowMoney.TabIndex = 6
        Me.CkbShowMoney.Text = "费用中显示金额"
        Me.CkbShowMoney.Visible = False
        '
        'frmReportTexFee
        '
        Me.AcceptButton = Me.btnConfig
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(434, 312)
        Me.Controls.Add(Me.CkbShowMoney)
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
        Me.Name = "frmReportTexFee"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "费用设置"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
