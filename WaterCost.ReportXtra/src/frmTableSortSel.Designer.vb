<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTableSortSel
    Inherits WaterCost.Win.InheritsForms

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSel1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnSel2 As System.Windows.Forms.RadioButton
    Friend WithEvents combQD As System.Windows.Forms.ComboBox
    Friend WithEvents btnSel3 As System.Windows.Forms.RadioButton
    Friend WithEvents combFY As System.Windows.Forms.ComboBox
    Friend WithEvents btnSel4 As System.Windows.Forms.RadioButton
    Friend WithEvents combDJ As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnType As System.Windows.Forms.RadioButton
    Friend WithEvents ckbTYpe As System.Windows.Forms.ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnConfig = New System.Windows.Forms.Button
        Me.btnSel1 = New System.Windows.Forms.RadioButton
        Me.btnSel2 = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.combDJ = New System.Windows.Forms.ComboBox
        Me.combFY = New System.Windows.Forms.ComboBox
        Me.combQD = New System.Windows.Forms.ComboBox
        Me.btnSel3 = New System.Windows.Forms.RadioButton
        Me.btnSel4 = New System.Windows.Forms.RadioButton
        Me.rbtnType = New System.Windows.Forms.RadioButton
        Me.ckbTYpe = New System.Windows.Forms.ComboBox
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(424, 288)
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
        Me.GroupBox2.Controls.Add(Me.ckbTYpe)
        Me.GroupBox2.Controls.Add(Me.rbtnType)
        Me.GroupBox2.Controls.Add(Me.combDJ)
        Me.GroupBox2.Controls.Add(Me.combFY)
        Me.GroupBox2.Controls.Add(Me.combQD)
        Me.GroupBox2.Controls.Add(Me.btnSel1)
        Me.GroupBox2.Controls.Add(Me.btnSel2)
        Me.GroupBox2.Controls.Add(Me.btnSel3)
        Me.GroupBox2.Controls.Add(Me.btnSel4)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(504, 256)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "选择单价范围"
        '
        'combDJ
        '
        Me.combDJ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combDJ.Enabled = False
        Me.combDJ.Location = New System.Drawing.Point(120, 168)
        Me.combDJ.Name = "combDJ"
        Me.combDJ.Size = New System.Drawing.Size(368, 20)
        Me.combDJ.TabIndex = 9
        '
        'combFY
        '
        Me.combFY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combFY.Enabled = False
        Me.combFY.Location = New System.Drawing.Point(120, 128)
        Me.combFY.Name = "combFY"
        Me.combFY.Size = New System.Drawing.Size(368, 20)
        Me.combFY.TabIndex = 9
        '
        'combQD
        '
        Me.combQD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combQD.Enabled = False
        Me.combQD.Location = New System.Drawing.Point(120, 83)
        Me.combQD.Name = "combQD"
        Me.combQD.Size = New System.Drawing.Size(368, 20)
        Me.combQD.TabIndex = 9
        '
        'btnSel3
        '
        Me.btnSel3.Location = New System.Drawing.Point(24, 124)
        Me.btnSel3.Name = "btnSel3"
        Me.btnSel3.Size = New System.Drawing.Size(104, 20)
        Me.btnSel3.TabIndex = 8
        Me.btnSel3.Text = "指定费用类别"
        '
        'btnSel4
        '
        Me.btnSel4.Location = New System.Drawing.Point(24, 166)
        Me.btnSel4.Name = "btnSel4"
        Me.btnSel4.Size = New System.Drawing.Size(96, 20)
        Me.btnSel4.TabIndex = 8
        Me.btnSel4.Text = "指定单价"
        '
        'rbtnType
        '
        Me.rbtnType.Location = New System.Drawing.Point(24, 200)
        Me.rbtnType.Name = "rbtnType"
        Me.rbtnType.Size = New System.Drawing.Size(104, 32)
        Me.rbtnType.TabIndex = 10
        Me.rbtnType.Text = "指定单价类别"
        '
        'ckbTYpe
        '
        Me.ckbTYpe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ckbTYpe.Enabled = False
        Me.ckbTYpe.Items.AddRange(New Object() {"建筑工程单价", "安装工程单价"})
        Me.ckbTYpe.Location = New System.Drawing.Point(120, 208)
        Me.ckbTYpe.Name = "ckbTYpe"
        Me.ckbTYpe.Size = New System.Drawing.Size(368, 20)
        Me.ckbTYpe.TabIndex = 9
        '
        'frmTableSortSel
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(546, 316)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTableSortSel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "单价打印范围"
        Me.TopMost = True
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
