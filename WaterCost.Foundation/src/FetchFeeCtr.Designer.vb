Partial Class FetchFeeCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer
    Friend WithEvents SplitterMid As System.Windows.Forms.Splitter
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_Tree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelCalFormula As System.Windows.Forms.Panel
    Friend WithEvents LabelCalFormula As System.Windows.Forms.Label
    Friend WithEvents TextBoxCal As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCalFormula As System.Windows.Forms.Button

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterMid = New System.Windows.Forms.Splitter
        Me.m_Tree = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.PanelCalFormula = New System.Windows.Forms.Panel
        Me.ButtonCalFormula = New System.Windows.Forms.Button
        Me.TextBoxCal = New System.Windows.Forms.TextBox
        Me.LabelCalFormula = New System.Windows.Forms.Label
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        Me.PanelCalFormula.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_Grid)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(235, 558)
        Me.PanelLeft.TabIndex = 1
        '
        'm_Grid
        '
        Me.m_Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 0)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(235, 558)
        Me.m_Grid.TabIndex = 0
        '
        'SplitterMid
        '
        Me.SplitterMid.Location = New System.Drawing.Point(235, 0)
        Me.SplitterMid.Name = "SplitterMid"
        Me.SplitterMid.Size = New System.Drawing.Size(3, 558)
        Me.SplitterMid.TabIndex = 2
        Me.SplitterMid.TabStop = False
        '
        'm_Tree
        '
        Me.m_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Tree.Location = New System.Drawing.Point(0, 27)
        Me.m_Tree.Name = "m_Tree"
        Me.m_Tree.Rows.DefaultSize = 18
        Me.m_Tree.Size = New System.Drawing.Size(512, 531)
        Me.m_Tree.TabIndex = 5
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_Tree)
        Me.PanelRight.Controls.Add(Me.PanelCalFormula)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(238, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(512, 558)
        Me.PanelRight.TabIndex = 7
        '
        'PanelCalFormula
        '
        Me.PanelCalFormula.Controls.Add(Me.ButtonCalFormula)
        Me.PanelCalFormula.Controls.Add(Me.TextBoxCal)
        Me.PanelCalFormula.Controls.Add(Me.LabelCalFormula)
        Me.PanelCalFormula.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelCalFormula.Location = New System.Drawing.Point(0, 0)
        Me.PanelCalFormula.Name = "PanelCalFormula"
        Me.PanelCalFormula.Size = New System.Drawing.Size(512, 27)
        Me.PanelCalFormula.TabIndex = 6
        '
        'ButtonCalFormula
        '
        Me.ButtonCalFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCalFormula.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCalFormula.Location = New System.Drawing.Point(474, 3)
        Me.ButtonCalFormula.Name = "ButtonCalFormula"
        Me.ButtonCalFormula.Size = New System.Drawing.Size(31, 22)
        Me.ButtonCalFormula.TabIndex = 2
        Me.ButtonCalFormula.Text = "..."
        '
        'TextBoxCal
        '
        Me.TextBoxCal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxCal.Location = New System.Drawing.Point(90, 3)
        Me.TextBoxCal.Name = "TextBoxCal"
        Me.TextBoxCal.ReadOnly = True
        Me.TextBoxCal.Size = New System.Drawing.Size(379, 21)
        Me.TextBoxCal.TabIndex = 1
        Me.TextBoxCal.Text = ""
        '
        'LabelCalFormula
        '
        Me.LabelCalFormula.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelCalFormula.Location = New System.Drawing.Point(0, 0)
        Me.LabelCalFormula.Name = "LabelCalFormula"
        Me.LabelCalFormula.Size = New System.Drawing.Size(86, 27)
        Me.LabelCalFormula.TabIndex = 0
        Me.LabelCalFormula.Text = "单价计算公式:"
        Me.LabelCalFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FetchFeeCtr
        '
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterMid)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "FetchFeeCtr"
        Me.Size = New System.Drawing.Size(750, 558)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.PanelCalFormula.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
