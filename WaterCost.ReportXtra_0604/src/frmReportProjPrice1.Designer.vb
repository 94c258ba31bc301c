' WaterCost.ReportXtra/src/frmReportProjPrice.Designer.vb with CheckBoxContinues added.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportProjPrice1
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btn1 As System.Windows.Forms.RadioButton
    Friend WithEvents btn2 As System.Windows.Forms.RadioButton
    Friend WithEvents btn4 As System.Windows.Forms.RadioButton
    Friend WithEvents btn3 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxSplit As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn5 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxGlj As System.Windows.Forms.CheckBox
    Friend WithEvents checkGljDetail As System.Windows.Forms.CheckBox
    Friend WithEvents CheckNotShowFeeBase As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChange As System.Windows.Forms.CheckBox
    Friend WithEvents CkbPriceEnd As System.Windows.Forms.CheckBox
    Friend WithEvents CkbTotalEnd As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxContinues As System.Windows.Forms.CheckBox

    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnConfig = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckBoxChange = New System.Windows.Forms.CheckBox
        Me.CheckNotShowFeeBase = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CheckBoxGlj = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxSplit = New System.Windows.Forms.TextBox
        Me.btn4 = New System.Windows.Forms.RadioButton
        Me.btn3 = New System.Windows.Forms.RadioButton
        Me.btn1 = New System.Windows.Forms.RadioButton
        Me.btn2 = New System.Windows.Forms.RadioButton
        Me.btn5 = New System.Windows.Forms.RadioButton
        Me.checkGljDetail = New System.Windows.Forms.CheckBox
        Me.CkbTotalEnd = New System.Windows.Forms.CheckBox
        Me.CkbPriceEnd = New System.Windows.Forms.CheckBox
        Me.CheckBoxContinues = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(263, 313)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(375, 313)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 4
        Me.btnConfig.Text = "确定(&O)"
        '
        'CheckBox1
        '
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(12, 28)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(184, 28)
        Me.CheckBox1.TabIndex = 6
        Me.CheckBox1.Text = "重复打印多次使用的工程单价"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBoxChange)
        Me.GroupBox1.Controls.Add(Me.CheckNotShowFeeBase)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.checkGljDetail)
        Me.GroupBox1.Controls.Add(Me.CkbTotalEnd)
        Me.GroupBox1.Controls.Add(Me.CkbPriceEnd)
        Me.GroupBox1.Controls.Add(Me.CheckBoxContinues)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 288)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "单价报表格式设置"
        '
        'CheckBoxChange
        '
        Me.CheckBoxChange.Location = New System.Drawing.Point(208, 56)
        Me.CheckBoxChange.Name = "CheckBoxChange"
        Me.CheckBoxChange.Size = New System.Drawing.Size(268, 28)
        Me.CheckBoxChange.TabIndex = 12
        Me.CheckBoxChange.Text = "替换单价和数量位置（限费率组成项）"
        '
        'CheckNotShowFeeBase
        '
        Me.CheckNotShowFeeBase.Location = New System.Drawing.Point(208, 28)
        Me.CheckNotShowFeeBase.Name = "CheckNotShowFeeBase"
        Me.CheckNotShowFeeBase.Size = New System.Drawing.Size(184, 28)
        Me.CheckNotShowFeeBase.TabIndex = 11
        Me.CheckNotShowFeeBase.Text = "不显示费率基础单价"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBoxGlj)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.TextBoxSplit)
        Me.GroupBox2.Controls.Add(Me.btn4)
        Me.GroupBox2.Controls.Add(Me.btn3)
        Me.GroupBox2.Controls.Add(Me.btn1)
        Me.GroupBox2.Controls.Add(Me.btn2)
        Me.GroupBox2.Controls.Add(Me.btn5)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 88)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(440, 144)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "人材机序号"
        '
        'CheckBoxGlj
        '
        Me.CheckBoxGlj.Location = New System.Drawing.Point(12, 116)
        Me.CheckBoxGlj.Name = "CheckBoxGlj"
        Me.CheckBoxGlj.Size = New System.Drawing.Size(118, 20)
        Me.CheckBoxGlj.TabIndex = 11
        Me.CheckBoxGlj.Text = "人材机连续编号"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(328, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 20)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "(注:以空格分隔)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxSplit
        '
        Me.TextBoxSplit.Enabled = False
        Me.TextBoxSplit.Location = New System.Drawing.Point(68, 63)
        Me.TextBoxSplit.Multiline = True
        Me.TextBoxSplit.Name = "TextBoxSplit"
        Me.TextBoxSplit.Size = New System.Drawing.Size(256, 45)
        Me.TextBoxSplit.TabIndex = 9
        Me.TextBoxSplit.Text = ""
        '
        'btn4
        '
        Me.btn4.Location = New System.Drawing.Point(280, 32)
        Me.btn4.Name = "btn4"
        Me.btn4.Size = New System.Drawing.Size(76, 20)
        Me.btn4.TabIndex = 8
        Me.btn4.Text = "1)、2)"
        '
        'btn3
        '
        Me.btn3.Location = New System.Drawing.Point(176, 32)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(76, 20)
        Me.btn3.TabIndex = 8
        Me.btn3.Text = "(1)、(2)"
        '
        'btn1
        '
        Me.btn1.Checked = True
        Me.btn1.Location = New System.Drawing.Point(12, 32)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(76, 20)
        Me.btn1.TabIndex = 8
        Me.btn1.TabStop = True
        Me.btn1.Text = "无"
        '
        'btn2
        '
        Me.btn2.Location = New System.Drawing.Point(96, 32)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(64, 20)
        Me.btn2.TabIndex = 8
        Me.btn2.Text = "1、2"
        '
        'btn5
        '
        Me.btn5.Location = New System.Drawing.Point(12, 64)
        Me.btn5.Name = "btn5"
        Me.btn5.Size = New System.Drawing.Size(64, 20)
        Me.btn5.TabIndex = 8
        Me.btn5.Text = "自定义"
        '
        'checkGljDetail
        '
        Me.checkGljDetail.Location = New System.Drawing.Point(12, 56)
        Me.checkGljDetail.Name = "checkGljDetail"
        Me.checkGljDetail.Size = New System.Drawing.Size(184, 28)
        Me.checkGljDetail.TabIndex = 6
        Me.checkGljDetail.Text = "不打印工料机明细"
        '
        'CkbTotalEnd
        '
        Me.CkbTotalEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkbTotalEnd.Location = New System.Drawing.Point(24, 248)
        Me.CkbTotalEnd.Name = "CkbTotalEnd"
        Me.CkbTotalEnd.Size = New System.Drawing.Size(118, 20)
        Me.CkbTotalEnd.TabIndex = 15
        Me.CkbTotalEnd.Text = "合价列最后"
        '
        'CkbPriceEnd
        '
        Me.CkbPriceEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkbPriceEnd.Location = New System.Drawing.Point(156, 248)
        Me.CkbPriceEnd.Name = "CkbPriceEnd"
        Me.CkbPriceEnd.Size = New System.Drawing.Size(118, 20)
        Me.CkbPriceEnd.TabIndex = 16
        Me.CkbPriceEnd.Text = "单价列最后"
        '
        'CheckBoxContinues
        '
        Me.CheckBoxContinues.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxContinues.Location = New System.Drawing.Point(288, 248)
        Me.CheckBoxContinues.Name = "CheckBoxContinues"
        Me.CheckBoxContinues.Size = New System.Drawing.Size(118, 20)
        Me.CheckBoxContinues.TabIndex = 17
        Me.CheckBoxContinues.Text = "使用连续帐页"
        '
        'frmReportProjPrice1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(478, 344)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportProjPrice1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "报表设置"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
