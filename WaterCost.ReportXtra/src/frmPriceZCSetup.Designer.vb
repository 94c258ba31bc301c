Partial Class frmPriceZCSetup
    Inherits WaterCost.Win.InheritsForms

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents CkbOtherRow As System.Windows.Forms.CheckBox
    Friend WithEvents CkbOnlyUsed As System.Windows.Forms.CheckBox
    Friend WithEvents CheckMemo As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.btnConfig = New System.Windows.Forms.Button()
        Me.CkbOtherRow = New System.Windows.Forms.CheckBox()
        Me.CkbOnlyUsed = New System.Windows.Forms.CheckBox()
        Me.CheckMemo = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "请输入分类名称:"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(24, 53)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(424, 21)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = "主要耗用材料名称"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(24, 144)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(144, 32)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.Text = "列出单价及合计"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(352, 178)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 4
        Me.btnConfig.Text = "确定(&O)"
        '
        'CkbOtherRow
        '
        Me.CkbOtherRow.Location = New System.Drawing.Point(24, 80)
        Me.CkbOtherRow.Name = "CkbOtherRow"
        Me.CkbOtherRow.Size = New System.Drawing.Size(208, 32)
        Me.CkbOtherRow.TabIndex = 5
        Me.CkbOtherRow.Text = "以上输入的分类名称自列一行"
        '
        'CkbOnlyUsed
        '
        Me.CkbOnlyUsed.Location = New System.Drawing.Point(24, 112)
        Me.CkbOnlyUsed.Name = "CkbOnlyUsed"
        Me.CkbOnlyUsed.Size = New System.Drawing.Size(208, 32)
        Me.CkbOnlyUsed.TabIndex = 6
        Me.CkbOnlyUsed.Text = "仅显示单价使用的主材"
        '
        'CheckMemo
        '
        Me.CheckMemo.Location = New System.Drawing.Point(24, 176)
        Me.CheckMemo.Name = "CheckMemo"
        Me.CheckMemo.Size = New System.Drawing.Size(144, 32)
        Me.CheckMemo.TabIndex = 2
        Me.CheckMemo.Text = "列出""备注""项"
        '
        'frmPriceZCSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(474, 216)
        Me.Controls.Add(Me.CkbOnlyUsed)
        Me.Controls.Add(Me.CkbOtherRow)
        Me.Controls.Add(Me.btnConfig)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckMemo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPriceZCSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "单价分析表格式设置"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
