Partial Class PGljSum
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents PanelLeftTop As System.Windows.Forms.Panel
    Friend WithEvents GroupBoxFilter As System.Windows.Forms.GroupBox
    Friend WithEvents PanelRightTop As System.Windows.Forms.Panel
    Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    Friend WithEvents combQD As System.Windows.Forms.ComboBox
    Friend WithEvents btnSel1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnSel2 As System.Windows.Forms.RadioButton
    Friend WithEvents m_GridSumType As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelSum As System.Windows.Forms.Label
    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents Label2 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_GridSumType = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelLeftTop = New System.Windows.Forms.Panel
        Me.GroupBoxFilter = New System.Windows.Forms.GroupBox
        Me.combQD = New System.Windows.Forms.ComboBox
        Me.btnSel1 = New System.Windows.Forms.RadioButton
        Me.btnSel2 = New System.Windows.Forms.RadioButton
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRightTop = New System.Windows.Forms.Panel
        Me.LabelSum = New System.Windows.Forms.Label
        Me.PanelToolBar = New System.Windows.Forms.Panel
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_GridSumType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeftTop.SuspendLayout()
        Me.GroupBoxFilter.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRightTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_GridSumType)
        Me.PanelLeft.Controls.Add(Me.Label1)
        Me.PanelLeft.Controls.Add(Me.PanelLeftTop)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(328, 516)
        Me.PanelLeft.TabIndex = 0
        '
        'm_GridSumType
        '
        Me.m_GridSumType.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridSumType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridSumType.Location = New System.Drawing.Point(0, 136)
        Me.m_GridSumType.Name = "m_GridSumType"
        Me.m_GridSumType.Rows.Count = 10
        Me.m_GridSumType.Rows.DefaultSize = 18
        Me.m_GridSumType.Size = New System.Drawing.Size(328, 380)
        Me.m_GridSumType.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(328, 24)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = " 工料机汇总类别:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelLeftTop
        '
        Me.PanelLeftTop.Controls.Add(Me.GroupBoxFilter)
        Me.PanelLeftTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLeftTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeftTop.Name = "PanelLeftTop"
        Me.PanelLeftTop.Size = New System.Drawing.Size(328, 112)
        Me.PanelLeftTop.TabIndex = 0
        '
        'GroupBoxFilter
        '
        Me.GroupBoxFilter.Controls.Add(Me.combQD)
        Me.GroupBoxFilter.Controls.Add(Me.btnSel1)
        Me.GroupBoxFilter.Controls.Add(Me.btnSel2)
        Me.GroupBoxFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFilter.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxFilter.Name = "GroupBoxFilter"
        Me.GroupBoxFilter.Size = New System.Drawing.Size(328, 112)
        Me.GroupBoxFilter.TabIndex = 17
        Me.GroupBoxFilter.TabStop = False
        '
        'combQD
        '
        Me.combQD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combQD.Enabled = False
        Me.combQD.Location = New System.Drawing.Point(136, 72)
        Me.combQD.Name = "combQD"
        Me.combQD.Size = New System.Drawing.Size(184, 20)
        Me.combQD.TabIndex = 12
        '
        'btnSel1
        '
        Me.btnSel1.Checked = True
        Me.btnSel1.Location = New System.Drawing.Point(24, 32)
        Me.btnSel1.Name = "btnSel1"
        Me.btnSel1.Size = New System.Drawing.Size(100, 20)
        Me.btnSel1.TabIndex = 11
        Me.btnSel1.TabStop = True
        Me.btnSel1.Text = "全部清单组"
        '
        'btnSel2
        '
        Me.btnSel2.Location = New System.Drawing.Point(24, 72)
        Me.btnSel2.Name = "btnSel2"
        Me.btnSel2.Size = New System.Drawing.Size(124, 20)
        Me.btnSel2.TabIndex = 10
        Me.btnSel2.Text = "指定清单组"
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_Grid)
        Me.PanelRight.Controls.Add(Me.PanelRightTop)
        Me.PanelRight.Controls.Add(Me.PanelToolBar)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(331, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(613, 516)
        Me.PanelRight.TabIndex = 2
        '
        'm_Grid
        '
        Me.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Grid.Location = New System.Drawing.Point(0, 47)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Rows.Count = 1
        Me.m_Grid.Rows.DefaultSize = 18
        Me.m_Grid.Size = New System.Drawing.Size(613, 469)
        Me.m_Grid.TabIndex = 2
        '
        'PanelRightTop
        '
        Me.PanelRightTop.Controls.Add(Me.Label2)
        Me.PanelRightTop.Controls.Add(Me.LabelSum)
        Me.PanelRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRightTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelRightTop.Name = "PanelRightTop"
        Me.PanelRightTop.Size = New System.Drawing.Size(613, 23)
        Me.PanelRightTop.TabIndex = 11
        '
        'LabelSum
        '
        Me.LabelSum.Location = New System.Drawing.Point(4, -3)
        Me.LabelSum.Name = "LabelSum"
        Me.LabelSum.Size = New System.Drawing.Size(106, 24)
        Me.LabelSum.TabIndex = 9
        Me.LabelSum.Text = " 工料机汇总列表:"
        Me.LabelSum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolBar.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(613, 24)
        Me.PanelToolBar.TabIndex = 12
        '
        'SplitterV
        '
        Me.SplitterV.Enabled = False
        Me.SplitterV.Location = New System.Drawing.Point(328, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 516)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(145, -5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(480, 24)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "人工与材料明细中包括了机械费用和中间单价中的人工工时（工日）数与动力燃料用量"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PGljSum
        '
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "PGljSum"
        Me.Size = New System.Drawing.Size(944, 516)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_GridSumType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeftTop.ResumeLayout(False)
        Me.GroupBoxFilter.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRightTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
