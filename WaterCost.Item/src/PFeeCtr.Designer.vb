<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PFeeCtr
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PanelMain As System.Windows.Forms.Panel

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.SplitterRight = New System.Windows.Forms.Splitter
        Me.m_GridTree = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelCheck = New System.Windows.Forms.Panel
        Me.m_GridCheck = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelCheck = New System.Windows.Forms.Label
        Me.PanelCalFormula = New System.Windows.Forms.Panel
        Me.Check = New System.Windows.Forms.CheckBox
        Me.BtnSetAll = New System.Windows.Forms.Button
        Me.BtnMatch = New System.Windows.Forms.Button
        Me.TextBoxCal = New System.Windows.Forms.TextBox
        Me.LabelFormula = New System.Windows.Forms.Label
        Me.ButtonCal = New System.Windows.Forms.Button
        Me.PanelToolRight = New System.Windows.Forms.Panel
        Me.SplitterV = New System.Windows.Forms.Splitter
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.RichTextBoxHelp = New System.Windows.Forms.RichTextBox
        Me.m_GridSort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelSort = New System.Windows.Forms.Label
        Me.PanelToolLeft = New System.Windows.Forms.Panel
        Me.PanelMain.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        CType(Me.m_GridTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCheck.SuspendLayout()
        CType(Me.m_GridCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCalFormula.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelRight)
        Me.PanelMain.Controls.Add(Me.SplitterV)
        Me.PanelMain.Controls.Add(Me.PanelLeft)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(902, 570)
        Me.PanelMain.TabIndex = 0
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.SplitterRight)
        Me.PanelRight.Controls.Add(Me.m_GridTree)
        Me.PanelRight.Controls.Add(Me.PanelCheck)
        Me.PanelRight.Controls.Add(Me.PanelCalFormula)
        Me.PanelRight.Controls.Add(Me.PanelToolRight)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(483, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(419, 570)
        Me.PanelRight.TabIndex = 3
        '
        'SplitterRight
        '
        Me.SplitterRight.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterRight.Location = New System.Drawing.Point(0, 386)
        Me.SplitterRight.Name = "SplitterRight"
        Me.SplitterRight.Size = New System.Drawing.Size(419, 3)
        Me.SplitterRight.TabIndex = 5
        Me.SplitterRight.TabStop = False
        Me.SplitterRight.Visible = False
        '
        'm_GridTree
        '
        Me.m_GridTree.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridTree.Location = New System.Drawing.Point(0, 81)
        Me.m_GridTree.Name = "m_GridTree"
        Me.m_GridTree.Rows.DefaultSize = 18
        Me.m_GridTree.Size = New System.Drawing.Size(419, 308)
        Me.m_GridTree.TabIndex = 2
        '
        'PanelCheck
        '
        Me.PanelCheck.Controls.Add(Me.m_GridCheck)
        Me.PanelCheck.Controls.Add(Me.LabelCheck)
        Me.PanelCheck.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelCheck.Location = New System.Drawing.Point(0, 389)
        Me.PanelCheck.Name = "PanelCheck"
        Me.PanelCheck.Size = New System.Drawing.Size(419, 181)
        Me.PanelCheck.TabIndex = 4
        Me.PanelCheck.Visible = False
        '
        'm_GridCheck
        '
        Me.m_GridCheck.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridCheck.Location = New System.Drawing.Point(0, 26)
        Me.m_GridCheck.Name = "m_GridCheck"
        Me.m_GridCheck.Rows.DefaultSize = 18
        Me.m_GridCheck.Size = New System.Drawing.Size(419, 155)
        Me.m_GridCheck.TabIndex = 3
        '
        'LabelCheck
        '
        Me.LabelCheck.BackColor = System.Drawing.Color.Yellow
        Me.LabelCheck.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelCheck.ForeColor = System.Drawing.Color.Black
        Me.LabelCheck.Location = New System.Drawing.Point(0, 0)
        Me.LabelCheck.Name = "LabelCheck"
        Me.LabelCheck.Size = New System.Drawing.Size(419, 26)
        Me.LabelCheck.TabIndex = 4
        Me.LabelCheck.Text = " 取费设置出现错误,请双击检查结果标记置亮错误的位置"
        Me.LabelCheck.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelCalFormula
        '
        Me.PanelCalFormula.Controls.Add(Me.Check)
        Me.PanelCalFormula.Controls.Add(Me.BtnSetAll)
        Me.PanelCalFormula.Controls.Add(Me.BtnMatch)
        Me.PanelCalFormula.Controls.Add(Me.TextBoxCal)
        Me.PanelCalFormula.Controls.Add(Me.LabelFormula)
        Me.PanelCalFormula.Controls.Add(Me.ButtonCal)
        Me.PanelCalFormula.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelCalFormula.Location = New System.Drawing.Point(0, 24)
        Me.PanelCalFormula.Name = "PanelCalFormula"
        Me.PanelCalFormula.Size = New System.Drawing.Size(419, 57)
        Me.PanelCalFormula.TabIndex = 3
        '
        'Check
        '
        Me.Check.Checked = True
        Me.Check.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Check.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check.Location = New System.Drawing.Point(336, 30)
        Me.Check.Name = "Check"
        Me.Check.Size = New System.Drawing.Size(133, 20)
        Me.Check.TabIndex = 7
        Me.Check.Text = "即时检查"
        '
        'BtnSetAll
        '
        Me.BtnSetAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnSetAll.Location = New System.Drawing.Point(219, 29)
        Me.BtnSetAll.Name = "BtnSetAll"
        Me.BtnSetAll.Size = New System.Drawing.Size(111, 22)
        Me.BtnSetAll.TabIndex = 6
        Me.BtnSetAll.Text = "统一设置费率"
        '
        'BtnMatch
        '
        Me.BtnMatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnMatch.Location = New System.Drawing.Point(83, 30)
        Me.BtnMatch.Name = "BtnMatch"
        Me.BtnMatch.Size = New System.Drawing.Size(128, 22)
        Me.BtnMatch.TabIndex = 5
        Me.BtnMatch.Text = "同步更新费用明细"
        '
        'TextBoxCal
        '
        Me.TextBoxCal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCal.BackColor = System.Drawing.Color.White
        Me.TextBoxCal.ForeColor = System.Drawing.Color.Red
        Me.TextBoxCal.Location = New System.Drawing.Point(219, 2)
        Me.TextBoxCal.Name = "TextBoxCal"
        Me.TextBoxCal.ReadOnly = True
        Me.TextBoxCal.Size = New System.Drawing.Size(141, 21)
        Me.TextBoxCal.TabIndex = 3
        Me.TextBoxCal.Text = ""
        '
        'LabelFormula
        '
        Me.LabelFormula.Location = New System.Drawing.Point(5, 5)
        Me.LabelFormula.Name = "LabelFormula"
        Me.LabelFormula.Size = New System.Drawing.Size(76, 29)
        Me.LabelFormula.TabIndex = 2
        Me.LabelFormula.Text = " 费用明细:"
        Me.LabelFormula.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ButtonCal
        '
        Me.ButtonCal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCal.Location = New System.Drawing.Point(83, 4)
        Me.ButtonCal.Name = "ButtonCal"
        Me.ButtonCal.Size = New System.Drawing.Size(128, 22)
        Me.ButtonCal.TabIndex = 4
        Me.ButtonCal.Text = "设置单价计算公式"
        '
        'PanelToolRight
        '
        Me.PanelToolRight.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolRight.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolRight.Name = "PanelToolRight"
        Me.PanelToolRight.Size = New System.Drawing.Size(419, 24)
        Me.PanelToolRight.TabIndex = 10
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(480, 0)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 570)
        Me.SplitterV.TabIndex = 2
        Me.SplitterV.TabStop = False
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.RichTextBoxHelp)
        Me.PanelLeft.Controls.Add(Me.m_GridSort)
        Me.PanelLeft.Controls.Add(Me.LabelSort)
        Me.PanelLeft.Controls.Add(Me.PanelToolLeft)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(480, 570)
        Me.PanelLeft.TabIndex = 1
        '
        'RichTextBoxHelp
        '
        Me.RichTextBoxHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RichTextBoxHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBoxHelp.Location = New System.Drawing.Point(0, 436)
        Me.RichTextBoxHelp.Name = "RichTextBoxHelp"
        Me.RichTextBoxHelp.Size = New System.Drawing.Size(480, 134)
        Me.RichTextBoxHelp.TabIndex = 11
        Me.RichTextBoxHelp.Text = ""
        '
        'm_GridSort
        '
        Me.m_GridSort.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridSort.Dock = System.Windows.Forms.DockStyle.Top
        Me.m_GridSort.Location = New System.Drawing.Point(0, 47)
        Me.m_GridSort.Name = "m_GridSort"
        Me.m_GridSort.Rows.DefaultSize = 18
        Me.m_GridSort.Size = New System.Drawing.Size(480, 389)
        Me.m_GridSort.TabIndex = 5
        '
        'LabelSort
        '
        Me.LabelSort.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelSort.Location = New System.Drawing.Point(0, 24)
        Me.LabelSort.Name = "LabelSort"
        Me.LabelSort.Size = New System.Drawing.Size(480, 23)
        Me.LabelSort.TabIndex = 4
        Me.LabelSort.Text = " 取费分类列表"
        Me.LabelSort.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelToolLeft
        '
        Me.PanelToolLeft.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelToolLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelToolLeft.Name = "PanelToolLeft"
        Me.PanelToolLeft.Size = New System.Drawing.Size(480, 24)
        Me.PanelToolLeft.TabIndex = 10
        '
        'PFeeCtr
        '
        Me.Controls.Add(Me.PanelMain)
        Me.Name = "PFeeCtr"
        Me.Size = New System.Drawing.Size(902, 570)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        CType(Me.m_GridTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCheck.ResumeLayout(False)
        CType(Me.m_GridCheck, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCalFormula.ResumeLayout(False)
        Me.PanelLeft.ResumeLayout(False)
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelToolRight As System.Windows.Forms.Panel
    Friend WithEvents PanelToolLeft As System.Windows.Forms.Panel
    Friend WithEvents RichTextBoxHelp As System.Windows.Forms.RichTextBox
    Friend WithEvents BtnMatch As System.Windows.Forms.Button
    Friend WithEvents TextBoxCal As System.Windows.Forms.TextBox
    Friend WithEvents m_GridSort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents PanelCalFormula As System.Windows.Forms.Panel
    Friend WithEvents ButtonCal As System.Windows.Forms.Button
    Friend WithEvents LabelFormula As System.Windows.Forms.Label
    Friend WithEvents Check As System.Windows.Forms.CheckBox
    Friend WithEvents SplitterRight As System.Windows.Forms.Splitter
    Friend WithEvents PanelCheck As System.Windows.Forms.Panel
    Friend WithEvents LabelCheck As System.Windows.Forms.Label
    Friend WithEvents m_GridCheck As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents BtnSetAll As System.Windows.Forms.Button
    Friend WithEvents LabelSort As System.Windows.Forms.Label
    Friend WithEvents m_GridTree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
End Class
