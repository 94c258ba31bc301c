Partial Class TreeGridDetail
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents m_Tree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelRightBottom As System.Windows.Forms.Panel
    Friend WithEvents m_Detail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelRightTop As System.Windows.Forms.Panel
    Friend WithEvents GroupBoxTop As System.Windows.Forms.GroupBox
    Friend WithEvents lblFind As System.Windows.Forms.Label
    Friend WithEvents TxtBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents LabelLine As System.Windows.Forms.Label

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.m_Tree = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SplitterV = New System.Windows.Forms.Splitter()
        Me.PanelRightBottom = New System.Windows.Forms.Panel()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.m_Detail = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SplitterH = New System.Windows.Forms.Splitter()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PanelRightTop = New System.Windows.Forms.Panel()
        Me.GroupBoxTop = New System.Windows.Forms.GroupBox()
        Me.TxtBoxFind = New System.Windows.Forms.TextBox()
        Me.lblFind = New System.Windows.Forms.Label()
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRightBottom.SuspendLayout()
        CType(Me.m_Detail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRightTop.SuspendLayout()
        Me.GroupBoxTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_Tree)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(285, 549)
        Me.PanelLeft.TabIndex = 0
        '
        'm_Tree
        '
        Me.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Tree.Location = New System.Drawing.Point(0, 0)
        Me.m_Tree.Name = "m_Tree"
        Me.m_Tree.Rows.DefaultSize = 18
        Me.m_Tree.Size = New System.Drawing.Size(285, 549)
        Me.m_Tree.TabIndex = 0
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(285, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 549)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'PanelRightBottom
        '
        Me.PanelRightBottom.Controls.Add(Me.LabelLine)
        Me.PanelRightBottom.Controls.Add(Me.m_Detail)
        Me.PanelRightBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelRightBottom.Location = New System.Drawing.Point(288, 321)
        Me.PanelRightBottom.Name = "PanelRightBottom"
        Me.PanelRightBottom.Size = New System.Drawing.Size(382, 228)
        Me.PanelRightBottom.TabIndex = 2
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLine.Location = New System.Drawing.Point(0, 0)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(382, 2)
        Me.LabelLine.TabIndex = 1
        '
        'm_Detail
        '
        Me.m_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Detail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Detail.Location = New System.Drawing.Point(0, 0)
        Me.m_Detail.Name = "m_Detail"
        Me.m_Detail.Rows.DefaultSize = 18
        Me.m_Detail.Size = New System.Drawing.Size(382, 228)
        Me.m_Detail.TabIndex = 0
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterH.Location = New System.Drawing.Point(288, 318)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(382, 3)
        Me.SplitterH.TabIndex = 3
        Me.SplitterH.TabStop = False
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 37)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(382, 281)
        Me.m_Grid.TabIndex = 4
        '
        'PanelRightTop
        '
        Me.PanelRightTop.Controls.Add(Me.m_Grid)
        Me.PanelRightTop.Controls.Add(Me.GroupBoxTop)
        Me.PanelRightTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRightTop.Location = New System.Drawing.Point(288, 0)
        Me.PanelRightTop.Name = "PanelRightTop"
        Me.PanelRightTop.Size = New System.Drawing.Size(382, 318)
        Me.PanelRightTop.TabIndex = 5
        '
        'GroupBoxTop
        '
        Me.GroupBoxTop.Controls.Add(Me.TxtBoxFind)
        Me.GroupBoxTop.Controls.Add(Me.lblFind)
        Me.GroupBoxTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBoxTop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTop.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxTop.Name = "GroupBoxTop"
        Me.GroupBoxTop.Size = New System.Drawing.Size(382, 37)
        Me.GroupBoxTop.TabIndex = 5
        Me.GroupBoxTop.TabStop = False
        '
        'TxtBoxFind
        '
        Me.TxtBoxFind.Location = New System.Drawing.Point(85, 11)
        Me.TxtBoxFind.Name = "TxtBoxFind"
        Me.TxtBoxFind.Size = New System.Drawing.Size(182, 21)
        Me.TxtBoxFind.TabIndex = 1
        Me.TxtBoxFind.Text = ""
        '
        'lblFind
        '
        Me.lblFind.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFind.Location = New System.Drawing.Point(3, 17)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(73, 17)
        Me.lblFind.TabIndex = 0
        Me.lblFind.Text = "查询条件："
        Me.lblFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TreeGridDetail
        '
        Me.Controls.Add(Me.PanelRightTop)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelRightBottom)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "TreeGridDetail"
        Me.Size = New System.Drawing.Size(670, 549)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRightBottom.ResumeLayout(False)
        CType(Me.m_Detail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRightTop.ResumeLayout(False)
        Me.GroupBoxTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
