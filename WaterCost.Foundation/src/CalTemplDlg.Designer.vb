<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalTemplDlg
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
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid

    '为 Windows 窗体设计器的必需
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBoxCalSort As System.Windows.Forms.GroupBox
    Friend WithEvents m_List As C1.Win.C1FlexGrid.C1FlexGrid
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器。不要使用代码编辑器修改它。
    Friend WithEvents ButtonDeleteSort As System.Windows.Forms.Button
    Friend WithEvents ButtonNewSort As System.Windows.Forms.Button
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents ButtonDeleteCal As System.Windows.Forms.Button
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents ButtonNewCal As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelMidButtom As System.Windows.Forms.Panel
    Friend WithEvents ButtonFormula As System.Windows.Forms.Button
    Friend WithEvents LabelFormulaTitle As System.Windows.Forms.Label
    Friend WithEvents LabelFormula As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CalTemplDlg))
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.ButtonDeleteCal = New System.Windows.Forms.Button
        Me.ButtonNewCal = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.GroupBoxCalSort = New System.Windows.Forms.GroupBox
        Me.ButtonDeleteSort = New System.Windows.Forms.Button
        Me.ButtonNewSort = New System.Windows.Forms.Button
        Me.m_List = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelMidButtom = New System.Windows.Forms.Panel
        Me.LabelFormula = New System.Windows.Forms.Label
        Me.LabelFormulaTitle = New System.Windows.Forms.Label
        Me.ButtonFormula = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        Me.GroupBoxCalSort.SuspendLayout()
        CType(Me.m_List, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMidButtom.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(238, 7)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(385, 357)
        Me.m_Grid.TabIndex = 0
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.ButtonDeleteCal)
        Me.PanelRight.Controls.Add(Me.ButtonNewCal)
        Me.PanelRight.Controls.Add(Me.ButtonClose)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(623, 7)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(75, 432)
        Me.PanelRight.TabIndex = 1
        '
        'ButtonDeleteCal
        '
        Me.ButtonDeleteCal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteCal.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ButtonDeleteCal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDeleteCal.Location = New System.Drawing.Point(9, 62)
        Me.ButtonDeleteCal.Name = "ButtonDeleteCal"
        Me.ButtonDeleteCal.Size = New System.Drawing.Size(65, 24)
        Me.ButtonDeleteCal.TabIndex = 9
        Me.ButtonDeleteCal.Text = "删除"
        '
        'ButtonNewCal
        '
        Me.ButtonNewCal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNewCal.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ButtonNewCal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonNewCal.Location = New System.Drawing.Point(9, 28)
        Me.ButtonNewCal.Name = "ButtonNewCal"
        Me.ButtonNewCal.Size = New System.Drawing.Size(65, 24)
        Me.ButtonNewCal.TabIndex = 8
        Me.ButtonNewCal.Text = "添加"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(9, 386)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(65, 24)
        Me.ButtonClose.TabIndex = 7
        Me.ButtonClose.Text = "返回(&C)"
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.GroupBoxCalSort)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(7, 7)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(228, 432)
        Me.PanelLeft.TabIndex = 1
        '
        'GroupBoxCalSort
        '
        Me.GroupBoxCalSort.Controls.Add(Me.ButtonDeleteSort)
        Me.GroupBoxCalSort.Controls.Add(Me.ButtonNewSort)
        Me.GroupBoxCalSort.Controls.Add(Me.m_List)
        Me.GroupBoxCalSort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxCalSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxCalSort.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxCalSort.Name = "GroupBoxCalSort"
        Me.GroupBoxCalSort.Size = New System.Drawing.Size(228, 432)
        Me.GroupBoxCalSort.TabIndex = 6
        Me.GroupBoxCalSort.TabStop = False
        Me.GroupBoxCalSort.Text = "计算模板类型列表"
        '
        'ButtonDeleteSort
        '
        Me.ButtonDeleteSort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteSort.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ButtonDeleteSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDeleteSort.Location = New System.Drawing.Point(115, 397)
        Me.ButtonDeleteSort.Name = "ButtonDeleteSort"
        Me.ButtonDeleteSort.Size = New System.Drawing.Size(54, 24)
        Me.ButtonDeleteSort.TabIndex = 13
        Me.ButtonDeleteSort.Text = "删除"
        '
        'ButtonNewSort
        '
        Me.ButtonNewSort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonNewSort.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ButtonNewSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonNewSort.Location = New System.Drawing.Point(50, 397)
        Me.ButtonNewSort.Name = "ButtonNewSort"
        Me.ButtonNewSort.Size = New System.Drawing.Size(54, 24)
        Me.ButtonNewSort.TabIndex = 12
        Me.ButtonNewSort.Text = "添加"
        '
        'm_List
        '
        Me.m_List.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_List.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_List.Location = New System.Drawing.Point(9, 21)
        Me.m_List.Name = "m_List"
        Me.m_List.Rows.DefaultSize = 18
        Me.m_List.Size = New System.Drawing.Size(212, 363)
        Me.m_List.TabIndex = 8
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(235, 7)
        Me.SplitterV.MinExtra = 300
        Me.SplitterV.MinSize = 200
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 432)
        Me.SplitterV.TabIndex = 2
        Me.SplitterV.TabStop = False
        '
        'PanelMidButtom
        '
        Me.PanelMidButtom.Controls.Add(Me.LabelFormula)
        Me.PanelMidButtom.Controls.Add(Me.LabelFormulaTitle)
        Me.PanelMidButtom.Controls.Add(Me.ButtonFormula)
        Me.PanelMidButtom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelMidButtom.Location = New System.Drawing.Point(238, 364)
        Me.PanelMidButtom.Name = "PanelMidButtom"
        Me.PanelMidButtom.Size = New System.Drawing.Size(385, 75)
        Me.PanelMidButtom.TabIndex = 3
        '
        'LabelFormula
        '
        Me.LabelFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFormula.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelFormula.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelFormula.Location = New System.Drawing.Point(16, 26)
        Me.LabelFormula.Name = "LabelFormula"
        Me.LabelFormula.Size = New System.Drawing.Size(321, 38)
        Me.LabelFormula.TabIndex = 3
        Me.LabelFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFormulaTitle
        '
        Me.LabelFormulaTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelFormulaTitle.Location = New System.Drawing.Point(17, 10)
        Me.LabelFormulaTitle.Name = "LabelFormulaTitle"
        Me.LabelFormulaTitle.Size = New System.Drawing.Size(154, 13)
        Me.LabelFormulaTitle.TabIndex = 2
        Me.LabelFormulaTitle.Text = "材料单价计算公式:"
        '
        'ButtonFormula
        '
        Me.ButtonFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonFormula.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFormula.Location = New System.Drawing.Point(345, 33)
        Me.ButtonFormula.Name = "ButtonFormula"
        Me.ButtonFormula.Size = New System.Drawing.Size(32, 23)
        Me.ButtonFormula.TabIndex = 1
        Me.ButtonFormula.Text = "..."
        '
        'CalTemplDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(705, 446)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.PanelMidButtom)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.PanelRight)
        Me.DockPadding.All = 7
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "CalTemplDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "材料计算模板编辑器"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.PanelLeft.ResumeLayout(False)
        Me.GroupBoxCalSort.ResumeLayout(False)
        CType(Me.m_List, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMidButtom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
