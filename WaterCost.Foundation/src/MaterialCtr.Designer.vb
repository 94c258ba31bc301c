<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaterialCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents m_Tree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterMid As System.Windows.Forms.Splitter
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents VEditBoxCode As WaterCost.Win.VEditBox
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents VComboBoxUnit As WaterCost.Win.VComboBox
    Friend WithEvents GroupBoxTop As System.Windows.Forms.GroupBox
    Friend WithEvents TxtBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents lblFind As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_Tree = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SplitterMid = New System.Windows.Forms.Splitter
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.VEditBoxCode = New WaterCost.Win.VEditBox
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.VComboBoxUnit = New WaterCost.Win.VComboBox
        Me.GroupBoxTop = New System.Windows.Forms.GroupBox
        Me.TxtBoxFind = New System.Windows.Forms.TextBox
        Me.lblFind = New System.Windows.Forms.Label
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        Me.GroupBoxTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_Tree)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(281, 558)
        Me.PanelLeft.TabIndex = 1
        '
        'm_Tree
        '
        Me.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Tree.Location = New System.Drawing.Point(0, 0)
        Me.m_Tree.Name = "m_Tree"
        Me.m_Tree.Rows.DefaultSize = 18
        Me.m_Tree.Size = New System.Drawing.Size(281, 558)
        Me.m_Tree.TabIndex = 0
        '
        'SplitterMid
        '
        Me.SplitterMid.Location = New System.Drawing.Point(281, 0)
        Me.SplitterMid.Name = "SplitterMid"
        Me.SplitterMid.Size = New System.Drawing.Size(3, 558)
        Me.SplitterMid.TabIndex = 2
        Me.SplitterMid.TabStop = False
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 37)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(382, 521)
        Me.m_Grid.TabIndex = 5
        '
        'VEditBoxCode
        '
        Me.VEditBoxCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.VEditBoxCode.Location = New System.Drawing.Point(137, 169)
        Me.VEditBoxCode.Name = "VEditBoxCode"
        Me.VEditBoxCode.TabIndex = 6
        Me.VEditBoxCode.Text = ""
        Me.VEditBoxCode.Visible = False
        Me.VEditBoxCode.XKey = "代号"
        Me.VEditBoxCode.XRowIndex = 0
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_Grid)
        Me.PanelRight.Controls.Add(Me.GroupBoxTop)
        Me.PanelRight.Controls.Add(Me.VComboBoxUnit)
        Me.PanelRight.Controls.Add(Me.VEditBoxCode)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(284, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(382, 558)
        Me.PanelRight.TabIndex = 7
        '
        'VComboBoxUnit
        '
        Me.VComboBoxUnit.Location = New System.Drawing.Point(169, 178)
        Me.VComboBoxUnit.MaxLength = 15
        Me.VComboBoxUnit.Name = "VComboBoxUnit"
        Me.VComboBoxUnit.Size = New System.Drawing.Size(99, 20)
        Me.VComboBoxUnit.TabIndex = 8
        Me.VComboBoxUnit.Visible = False
        Me.VComboBoxUnit.XKey = "单位"
        Me.VComboBoxUnit.XRowIndex = 5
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
        Me.GroupBoxTop.TabIndex = 9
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
        'MaterialCtr
        '
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterMid)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "MaterialCtr"
        Me.Size = New System.Drawing.Size(666, 558)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_Tree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.GroupBoxTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
