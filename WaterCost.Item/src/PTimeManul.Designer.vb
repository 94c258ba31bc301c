Partial Class PTimeManul
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents PanelLeftTop As System.Windows.Forms.Panel
    Friend WithEvents m_GridGlj As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridTimeManual As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents GroupBoxFilter As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents LabelKey As System.Windows.Forms.Label
    Friend WithEvents CheckBoxBlur As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxFilter As System.Windows.Forms.TextBox
    Friend WithEvents PanelRightTop As System.Windows.Forms.Panel
    Friend WithEvents LabelManual As System.Windows.Forms.Label
    Friend WithEvents CheckBoxOnlyUsed As System.Windows.Forms.CheckBox
    Friend WithEvents PanelToolBar As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.m_GridGlj = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelLeftTop = New System.Windows.Forms.Panel
        Me.GroupBoxFilter = New System.Windows.Forms.GroupBox
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.LabelKey = New System.Windows.Forms.Label
        Me.CheckBoxBlur = New System.Windows.Forms.CheckBox
        Me.TextBoxFilter = New System.Windows.Forms.TextBox
        Me.CheckBoxOnlyUsed = New System.Windows.Forms.CheckBox
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.m_GridTimeManual = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRightTop = New System.Windows.Forms.Panel
        Me.LabelManual = New System.Windows.Forms.Label
        Me.PanelToolBar = New System.Windows.Forms.Panel
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_GridGlj, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeftTop.SuspendLayout()
        Me.GroupBoxFilter.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        CType(Me.m_GridTimeManual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRightTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.m_GridGlj)
        Me.PanelLeft.Controls.Add(Me.PanelLeftTop)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(355, 516)
        Me.PanelLeft.TabIndex = 0
        '
        'm_GridGlj
        '
        Me.m_GridGlj.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridGlj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridGlj.Location = New System.Drawing.Point(0, 69)
        Me.m_GridGlj.Name = "m_GridGlj"
        Me.m_GridGlj.Rows.DefaultSize = 18
        Me.m_GridGlj.Size = New System.Drawing.Size(355, 447)
        Me.m_GridGlj.TabIndex = 1
        '
        'PanelLeftTop
        '
        Me.PanelLeftTop.Controls.Add(Me.GroupBoxFilter)
        Me.PanelLeftTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLeftTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeftTop.Name = "PanelLeftTop"
        Me.PanelLeftTop.Size = New System.Drawing.Size(355, 69)
        Me.PanelLeftTop.TabIndex = 0
        '
        'GroupBoxFilter
        '
        Me.GroupBoxFilter.Controls.Add(Me.ButtonAdd)
        Me.GroupBoxFilter.Controls.Add(Me.LabelKey)
        Me.GroupBoxFilter.Controls.Add(Me.CheckBoxBlur)
        Me.GroupBoxFilter.Controls.Add(Me.TextBoxFilter)
        Me.GroupBoxFilter.Controls.Add(Me.CheckBoxOnlyUsed)
        Me.GroupBoxFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFilter.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxFilter.Name = "GroupBoxFilter"
        Me.GroupBoxFilter.Size = New System.Drawing.Size(355, 69)
        Me.GroupBoxFilter.TabIndex = 17
        Me.GroupBoxFilter.TabStop = False
        '
        'ButtonAdd
        '
        Me.ButtonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdd.Location = New System.Drawing.Point(227, 40)
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.Size = New System.Drawing.Size(85, 23)
        Me.ButtonAdd.TabIndex = 22
        Me.ButtonAdd.Text = "添加 >"
        '
        'LabelKey
        '
        Me.LabelKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelKey.Location = New System.Drawing.Point(20, 16)
        Me.LabelKey.Name = "LabelKey"
        Me.LabelKey.Size = New System.Drawing.Size(45, 17)
        Me.LabelKey.TabIndex = 21
        Me.LabelKey.Text = "关键字:"
        '
        'CheckBoxBlur
        '
        Me.CheckBoxBlur.Checked = True
        Me.CheckBoxBlur.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxBlur.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxBlur.Location = New System.Drawing.Point(31, 44)
        Me.CheckBoxBlur.Name = "CheckBoxBlur"
        Me.CheckBoxBlur.Size = New System.Drawing.Size(72, 18)
        Me.CheckBoxBlur.TabIndex = 20
        Me.CheckBoxBlur.Text = "模糊查询"
        '
        'TextBoxFilter
        '
        Me.TextBoxFilter.Location = New System.Drawing.Point(68, 14)
        Me.TextBoxFilter.Name = "TextBoxFilter"
        Me.TextBoxFilter.Size = New System.Drawing.Size(141, 21)
        Me.TextBoxFilter.TabIndex = 17
        Me.TextBoxFilter.Text = ""
        '
        'CheckBoxOnlyUsed
        '
        Me.CheckBoxOnlyUsed.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxOnlyUsed.Location = New System.Drawing.Point(120, 46)
        Me.CheckBoxOnlyUsed.Name = "CheckBoxOnlyUsed"
        Me.CheckBoxOnlyUsed.Size = New System.Drawing.Size(92, 16)
        Me.CheckBoxOnlyUsed.TabIndex = 10
        Me.CheckBoxOnlyUsed.Text = "仅显示已使用"
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(355, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 516)
        Me.SplitterV.TabIndex = 1
        Me.SplitterV.TabStop = False
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.m_GridTimeManual)
        Me.PanelRight.Controls.Add(Me.PanelRightTop)
        Me.PanelRight.Controls.Add(Me.PanelToolBar)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(358, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(281, 516)
        Me.PanelRight.TabIndex = 2
        '
        'm_GridTimeManual
        '
        Me.m_GridTimeManual.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridTimeManual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridTimeManual.Location = New System.Drawing.Point(0, 47)
        Me.m_GridTimeManual.Name = "m_GridTimeManual"
        Me.m_GridTimeManual.Rows.DefaultSize = 18
        Me.m_GridTimeManual.Size = New System.Drawing.Size(281, 469)
        Me.m_GridTimeManual.TabIndex = 2
        '
        'PanelRightTop
        '
        Me.PanelRightTop.Controls.Add(Me.LabelManual)
        Me.PanelRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRightTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelRightTop.Name = "PanelRightTop"
        Me.PanelRightTop.Size = New System.Drawing.Size(281, 23)
        Me.PanelRightTop.TabIndex = 11
        '
        'LabelManual
        '
        Me.LabelManual.Location = New System.Drawing.Point(4, -3)
        Me.LabelManual.Name = "LabelManual"
        Me.LabelManual.Size = New System.Drawing.Size(106, 24)
        Me.LabelManual.TabIndex = 9
        Me.LabelManual.Text = " 计日工单价列表:"
        Me.LabelManual.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolBar
        '
        Me.PanelToolBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolBar.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolBar.Name = "PanelToolBar"
        Me.PanelToolBar.Size = New System.Drawing.Size(281, 24)
        Me.PanelToolBar.TabIndex = 12
        '
        'PTimeManul
        '
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelLeft)
        Me.Name = "PTimeManul"
        Me.Size = New System.Drawing.Size(639, 516)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_GridGlj, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeftTop.ResumeLayout(False)
        Me.GroupBoxFilter.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_GridTimeManual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRightTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
