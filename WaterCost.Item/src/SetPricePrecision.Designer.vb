<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetPricePrecision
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
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Rbtn1 As System.Windows.Forms.RadioButton
    Friend WithEvents Rbtn2 As System.Windows.Forms.RadioButton
    Friend WithEvents Rbtn0 As System.Windows.Forms.RadioButton
    Friend WithEvents Rbtn3 As System.Windows.Forms.RadioButton
    Friend WithEvents Rbtn4 As System.Windows.Forms.RadioButton

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Rbtn4 = New System.Windows.Forms.RadioButton
        Me.Rbtn0 = New System.Windows.Forms.RadioButton
        Me.Rbtn3 = New System.Windows.Forms.RadioButton
        Me.Rbtn2 = New System.Windows.Forms.RadioButton
        Me.Rbtn1 = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Rbtn4)
        Me.GroupBox1.Controls.Add(Me.Rbtn0)
        Me.GroupBox1.Controls.Add(Me.Rbtn3)
        Me.GroupBox1.Controls.Add(Me.Rbtn2)
        Me.GroupBox1.Controls.Add(Me.Rbtn1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(232, 80)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "设置小数位数"
        '
        'Rbtn4
        '
        Me.Rbtn4.Checked = True
        Me.Rbtn4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn4.Location = New System.Drawing.Point(192, 20)
        Me.Rbtn4.Name = "Rbtn4"
        Me.Rbtn4.Size = New System.Drawing.Size(24, 24)
        Me.Rbtn4.TabIndex = 4
        Me.Rbtn4.TabStop = True
        Me.Rbtn4.Text = "4"
        '
        'Rbtn0
        '
        Me.Rbtn0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn0.Location = New System.Drawing.Point(8, 20)
        Me.Rbtn0.Name = "Rbtn0"
        Me.Rbtn0.Size = New System.Drawing.Size(32, 24)
        Me.Rbtn0.TabIndex = 3
        Me.Rbtn0.Text = "0"
        '
        'Rbtn3
        '
        Me.Rbtn3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn3.Location = New System.Drawing.Point(146, 20)
        Me.Rbtn3.Name = "Rbtn3"
        Me.Rbtn3.Size = New System.Drawing.Size(32, 24)
        Me.Rbtn3.TabIndex = 2
        Me.Rbtn3.Text = "3"
        '
        'Rbtn2
        '
        Me.Rbtn2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn2.Location = New System.Drawing.Point(100, 20)
        Me.Rbtn2.Name = "Rbtn2"
        Me.Rbtn2.Size = New System.Drawing.Size(32, 24)
        Me.Rbtn2.TabIndex = 1
        Me.Rbtn2.Text = "2"
        '
        'Rbtn1
        '
        Me.Rbtn1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Rbtn1.Location = New System.Drawing.Point(54, 20)
        Me.Rbtn1.Name = "Rbtn1"
        Me.Rbtn1.Size = New System.Drawing.Size(32, 24)
        Me.Rbtn1.TabIndex = 0
        Me.Rbtn1.Text = "1"
        '
        'SetPricePrecision
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(232, 80)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SetPricePrecision"
        Me.ShowInTaskbar = False
        Me.Text = "SetPricePrecision"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
