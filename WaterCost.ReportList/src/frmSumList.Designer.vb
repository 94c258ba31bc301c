<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSumList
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

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents NumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownC As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownQ As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.NumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.NumericUpDownC = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownQ = New System.Windows.Forms.NumericUpDown
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ckbIsShowTimeFees = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtTimeFee = New System.Windows.Forms.TextBox
        Me.CkbAdd = New System.Windows.Forms.CheckBox
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownQ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(208, 136)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "确定"
        '
        'NumericUpDown
        '
        Me.NumericUpDown.Location = New System.Drawing.Point(144, 24)
        Me.NumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown.Name = "NumericUpDown"
        Me.NumericUpDown.Size = New System.Drawing.Size(64, 21)
        Me.NumericUpDown.TabIndex = 0
        Me.NumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(40, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "建筑工程级别"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "措施项目级别"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(40, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 24)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "其他项目级别"
        '
        'NumericUpDownC
        '
        Me.NumericUpDownC.Location = New System.Drawing.Point(144, 48)
        Me.NumericUpDownC.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownC.Name = "NumericUpDownC"
        Me.NumericUpDownC.Size = New System.Drawing.Size(64, 21)
        Me.NumericUpDownC.TabIndex = 1
        Me.NumericUpDownC.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NumericUpDownQ
        '
        Me.NumericUpDownQ.Location = New System.Drawing.Point(144, 72)
        Me.NumericUpDownQ.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownQ.Name = "NumericUpDownQ"
        Me.NumericUpDownQ.Size = New System.Drawing.Size(64, 21)
        Me.NumericUpDownQ.TabIndex = 2
        Me.NumericUpDownQ.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(304, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "取消"
        '
        'ckbIsShowTimeFees
        '
        Me.ckbIsShowTimeFees.Location = New System.Drawing.Point(236, 20)
        Me.ckbIsShowTimeFees.Name = "ckbIsShowTimeFees"
        Me.ckbIsShowTimeFees.TabIndex = 3
        Me.ckbIsShowTimeFees.Text = "包含零星费用"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(234, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "零星费用在报表中的描述:"
        '
        'txtTimeFee
        '
        Me.txtTimeFee.Location = New System.Drawing.Point(232, 72)
        Me.txtTimeFee.Name = "txtTimeFee"
        Me.txtTimeFee.Size = New System.Drawing.Size(184, 21)
        Me.txtTimeFee.TabIndex = 4
        Me.txtTimeFee.Text = ""
        '
        'CkbAdd
        '
        Me.CkbAdd.Location = New System.Drawing.Point(40, 104)
        Me.CkbAdd.Name = "CkbAdd"
        Me.CkbAdd.Size = New System.Drawing.Size(344, 24)
        Me.CkbAdd.TabIndex = 10
        Me.CkbAdd.Text = "以上各项第一行分别增加一行(名称为分组管理相应名称)"
        '
        'frmSumList
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(426, 168)
        Me.Controls.Add(Me.CkbAdd)
        Me.Controls.Add(Me.txtTimeFee)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ckbIsShowTimeFees)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.NumericUpDownQ)
        Me.Controls.Add(Me.NumericUpDownC)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDown)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSumList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "工程项目总价表项目级别"
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownQ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ckbIsShowTimeFees As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTimeFee As System.Windows.Forms.TextBox
    Friend WithEvents CkbAdd As System.Windows.Forms.CheckBox
End Class
