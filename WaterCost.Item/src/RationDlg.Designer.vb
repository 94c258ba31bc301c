Partial Class RationDlg
    Inherits WaterCost.Win.InheritsForms

    'Windows Form 设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonSel As System.Windows.Forms.Button
    Friend WithEvents ButtonUnSel As System.Windows.Forms.Button
    Friend WithEvents MagicTab As Crownwood.Magic.Controls.TabControl
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelFind As System.Windows.Forms.Label
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxFind As System.Windows.Forms.GroupBox
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents PageBase As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageAdded As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PagePrice As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_GridBase As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridAdded As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridPrice As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_GridSel As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelChapter As System.Windows.Forms.Panel
    Friend WithEvents m_GridChapter As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitterRation As System.Windows.Forms.Splitter
    Friend WithEvents LabelChapter As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxRation As System.Windows.Forms.ComboBox
    Friend WithEvents SplitterV As System.Windows.Forms.Splitter
    Friend WithEvents CheckBoxBlur As System.Windows.Forms.CheckBox
    Friend WithEvents PanelLink As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxLink As System.Windows.Forms.CheckBox
    Friend WithEvents ImageListIcon As System.Windows.Forms.ImageList
    Friend WithEvents LabelSelRation As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCont As System.Windows.Forms.CheckBox
    Friend WithEvents C1HolderItemChild As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents ckbNotSort As System.Windows.Forms.CheckBox

    '
    ' 继承用户窗体必需的处理器
    ' 不要修改此方法的内容！
    '
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RationDlg))
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.MagicTab = New Crownwood.Magic.Controls.TabControl()
        Me.PageBase = New Crownwood.Magic.Controls.TabPage()
        Me.m_GridBase = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PageAdded = New Crownwood.Magic.Controls.TabPage()
        Me.m_GridAdded = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PagePrice = New Crownwood.Magic.Controls.TabPage()
        Me.m_GridPrice = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PanelLink = New System.Windows.Forms.Panel()
        Me.CheckBoxLink = New System.Windows.Forms.CheckBox()
        Me.ButtonSel = New System.Windows.Forms.Button()
        Me.GroupBoxFind = New System.Windows.Forms.GroupBox()
        Me.TextBoxFind = New System.Windows.Forms.TextBox()
        Me.CheckBoxBlur = New System.Windows.Forms.CheckBox()
        Me.LabelFind = New System.Windows.Forms.Label()
        Me.SplitterH = New System.Windows.Forms.Splitter()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.CheckBoxCont = New System.Windows.Forms.CheckBox()
        Me.LabelSelRation = New System.Windows.Forms.Label()
        Me.m_GridSel = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonUnSel = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelChapter = New System.Windows.Forms.Panel()
        Me.m_GridChapter = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SplitterRation = New System.Windows.Forms.Splitter()
        Me.LabelChapter = New System.Windows.Forms.TextBox()
        Me.ComboBoxRation = New System.Windows.Forms.ComboBox()
        Me.SplitterV = New System.Windows.Forms.Splitter()
        Me.ImageListIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.C1HolderItemChild = New C1.Win.C1Command.C1CommandHolder()
        Me.ckbNotSort = New System.Windows.Forms.CheckBox()
        Me.PanelTop.SuspendLayout()
        Me.PageBase.SuspendLayout()
        CType(Me.m_GridBase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageAdded.SuspendLayout()
        CType(Me.m_GridAdded, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagePrice.SuspendLayout()
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLink.SuspendLayout()
        Me.GroupBoxFind.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        CType(Me.m_GridSel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelChapter.SuspendLayout()
        CType(Me.m_GridChapter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1HolderItemChild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.MagicTab)
        Me.PanelTop.Controls.Add(Me.ButtonSel)
        Me.PanelTop.Controls.Add(Me.GroupBoxFind)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(212, 4)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(566, 355)
        Me.PanelTop.TabIndex = 0
        '
        'MagicTab
        '
        Me.MagicTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MagicTab.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.MagicTab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.MagicTab.IDEPixelBorder = False
        Me.MagicTab.Location = New System.Drawing.Point(0, 0)
        Me.MagicTab.Name = "MagicTab"
        Me.MagicTab.SelectedIndex = 0
        Me.MagicTab.SelectedTab = Me.PageBase
        Me.MagicTab.ShowArrows = False
        Me.MagicTab.ShowClose = False
        Me.MagicTab.Size = New System.Drawing.Size(458, 353)
        Me.MagicTab.Style = Crownwood.Magic.Common.VisualStyle.Plain
        Me.MagicTab.TabIndex = 10
        Me.MagicTab.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageBase, Me.PageAdded, Me.PagePrice})
        '
        'PageBase
        '
        Me.PageBase.Controls.Add(Me.m_GridBase)
        Me.PageBase.Location = New System.Drawing.Point(0, 0)
        Me.PageBase.Name = "PageBase"
        Me.PageBase.Size = New System.Drawing.Size(447, 318)
        Me.PageBase.TabIndex = 0
        Me.PageBase.Title = "基础定额"
        '
        'm_GridBase
        '
        Me.m_GridBase.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_GridBase.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridBase.Location = New System.Drawing.Point(0, 0)
        Me.m_GridBase.Name = "m_GridBase"
        Me.m_GridBase.Rows.DefaultSize = 18
        Me.m_GridBase.Size = New System.Drawing.Size(447, 318)
        Me.m_GridBase.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_GridBase.TabIndex = 0
        '
        'PageAdded
        '
        Me.PageAdded.Controls.Add(Me.m_GridAdded)
        Me.PageAdded.Location = New System.Drawing.Point(0, 0)
        Me.PageAdded.Name = "PageAdded"
        Me.PageAdded.Selected = False
        Me.PageAdded.Size = New System.Drawing.Size(447, 318)
        Me.PageAdded.TabIndex = 1
        Me.PageAdded.Title = "补充定额"
        '
        'm_GridAdded
        '
        Me.m_GridAdded.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_GridAdded.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridAdded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridAdded.Location = New System.Drawing.Point(0, 0)
        Me.m_GridAdded.Name = "m_GridAdded"
        Me.m_GridAdded.Rows.DefaultSize = 18
        Me.m_GridAdded.Size = New System.Drawing.Size(447, 318)
        Me.m_GridAdded.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_GridAdded.TabIndex = 0
        '
        'PagePrice
        '
        Me.PagePrice.Controls.Add(Me.m_GridPrice)
        Me.PagePrice.Controls.Add(Me.PanelLink)
        Me.PagePrice.Location = New System.Drawing.Point(0, 0)
        Me.PagePrice.Name = "PagePrice"
        Me.PagePrice.Selected = False
        Me.PagePrice.Size = New System.Drawing.Size(447, 318)
        Me.PagePrice.TabIndex = 2
        Me.PagePrice.Title = "子单价"
        '
        'm_GridPrice
        '
        Me.m_GridPrice.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridPrice.Location = New System.Drawing.Point(0, 0)
        Me.m_GridPrice.Name = "m_GridPrice"
        Me.m_GridPrice.Rows.DefaultSize = 18
        Me.m_GridPrice.Size = New System.Drawing.Size(447, 292)
        Me.m_GridPrice.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_GridPrice.TabIndex = 0
        '
        'PanelLink
        '
        Me.PanelLink.Controls.Add(Me.CheckBoxLink)
        Me.PanelLink.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelLink.Location = New System.Drawing.Point(0, 292)
        Me.PanelLink.Name = "PanelLink"
        Me.PanelLink.Size = New System.Drawing.Size(447, 26)
        Me.PanelLink.TabIndex = 1
        '
        'CheckBoxLink
        '
        Me.CheckBoxLink.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxLink.Location = New System.Drawing.Point(16, 7)
        Me.CheckBoxLink.Name = "CheckBoxLink"
        Me.CheckBoxLink.Size = New System.Drawing.Size(431, 17)
        Me.CheckBoxLink.TabIndex = 4
        Me.CheckBoxLink.Text = "以链接的方式套用子单价(修改该子单价将影响所有套用该子单价的工程单价)"
        '
        'ButtonSel
        '
        Me.ButtonSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSel.Location = New System.Drawing.Point(468, 320)
        Me.ButtonSel.Name = "ButtonSel"
        Me.ButtonSel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonSel.TabIndex = 4
        Me.ButtonSel.Text = "选择(&E)"
        '
        'GroupBoxFind
        '
        Me.GroupBoxFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFind)
        Me.GroupBoxFind.Controls.Add(Me.CheckBoxBlur)
        Me.GroupBoxFind.Controls.Add(Me.LabelFind)
        Me.GroupBoxFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFind.Location = New System.Drawing.Point(467, 24)
        Me.GroupBoxFind.Name = "GroupBoxFind"
        Me.GroupBoxFind.Size = New System.Drawing.Size(98, 107)
        Me.GroupBoxFind.TabIndex = 1
        Me.GroupBoxFind.TabStop = False
        Me.GroupBoxFind.Text = "模糊查询"
        '
        'TextBoxFind
        '
        Me.TextBoxFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFind.Location = New System.Drawing.Point(7, 40)
        Me.TextBoxFind.Name = "TextBoxFind"
        Me.TextBoxFind.Size = New System.Drawing.Size(83, 21)
        Me.TextBoxFind.TabIndex = 6
        Me.TextBoxFind.Text = ""
        '
        'CheckBoxBlur
        '
        Me.CheckBoxBlur.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxBlur.Checked = True
        Me.CheckBoxBlur.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxBlur.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxBlur.Location = New System.Drawing.Point(13, 73)
        Me.CheckBoxBlur.Name = "CheckBoxBlur"
        Me.CheckBoxBlur.Size = New System.Drawing.Size(74, 19)
        Me.CheckBoxBlur.TabIndex = 9
        Me.CheckBoxBlur.Text = "模糊查询"
        '
        'LabelFind
        '
        Me.LabelFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelFind.Location = New System.Drawing.Point(7, 20)
        Me.LabelFind.Name = "LabelFind"
        Me.LabelFind.Size = New System.Drawing.Size(54, 12)
        Me.LabelFind.TabIndex = 5
        Me.LabelFind.Text = "关键字:"
        Me.LabelFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterH.Location = New System.Drawing.Point(212, 359)
        Me.SplitterH.MinExtra = 220
        Me.SplitterH.MinSize = 100
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(566, 3)
        Me.SplitterH.TabIndex = 1
        Me.SplitterH.TabStop = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ckbNotSort)
        Me.PanelBottom.Controls.Add(Me.CheckBoxCont)
        Me.PanelBottom.Controls.Add(Me.LabelSelRation)
        Me.PanelBottom.Controls.Add(Me.m_GridSel)
        Me.PanelBottom.Controls.Add(Me.LabelLine)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Controls.Add(Me.ButtonUnSel)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(212, 362)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(566, 182)
        Me.PanelBottom.TabIndex = 2
        '
        'CheckBoxCont
        '
        Me.CheckBoxCont.Checked = True
        Me.CheckBoxCont.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCont.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCont.Location = New System.Drawing.Point(19, 151)
        Me.CheckBoxCont.Name = "CheckBoxCont"
        Me.CheckBoxCont.TabIndex = 10
        Me.CheckBoxCont.Text = "引用工作内容"
        '
        'LabelSelRation
        '
        Me.LabelSelRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelSelRation.Location = New System.Drawing.Point(0, 2)
        Me.LabelSelRation.Name = "LabelSelRation"
        Me.LabelSelRation.Size = New System.Drawing.Size(566, 20)
        Me.LabelSelRation.TabIndex = 9
        Me.LabelSelRation.Text = "已选择的定额:"
        Me.LabelSelRation.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'm_GridSel
        '
        Me.m_GridSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_GridSel.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridSel.Location = New System.Drawing.Point(0, 25)
        Me.m_GridSel.Name = "m_GridSel"
        Me.m_GridSel.Rows.DefaultSize = 18
        Me.m_GridSel.Size = New System.Drawing.Size(461, 119)
        Me.m_GridSel.TabIndex = 0
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelLine.Location = New System.Drawing.Point(0, 0)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(566, 2)
        Me.LabelLine.TabIndex = 8
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(343, 155)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(94, 23)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonUnSel
        '
        Me.ButtonUnSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUnSel.Location = New System.Drawing.Point(468, 34)
        Me.ButtonUnSel.Name = "ButtonUnSel"
        Me.ButtonUnSel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonUnSel.TabIndex = 5
        Me.ButtonUnSel.Text = "移除(&U)"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(461, 155)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'PanelChapter
        '
        Me.PanelChapter.Controls.Add(Me.m_GridChapter)
        Me.PanelChapter.Controls.Add(Me.SplitterRation)
        Me.PanelChapter.Controls.Add(Me.LabelChapter)
        Me.PanelChapter.Controls.Add(Me.ComboBoxRation)
        Me.PanelChapter.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelChapter.Location = New System.Drawing.Point(4, 4)
        Me.PanelChapter.Name = "PanelChapter"
        Me.PanelChapter.Size = New System.Drawing.Size(205, 540)
        Me.PanelChapter.TabIndex = 3
        '
        'm_GridChapter
        '
        Me.m_GridChapter.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_GridChapter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_GridChapter.Location = New System.Drawing.Point(0, 20)
        Me.m_GridChapter.Name = "m_GridChapter"
        Me.m_GridChapter.Rows.DefaultSize = 18
        Me.m_GridChapter.Size = New System.Drawing.Size(205, 407)
        Me.m_GridChapter.TabIndex = 1
        '
        'SplitterRation
        '
        Me.SplitterRation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterRation.Location = New System.Drawing.Point(0, 427)
        Me.SplitterRation.Name = "SplitterRation"
        Me.SplitterRation.Size = New System.Drawing.Size(205, 3)
        Me.SplitterRation.TabIndex = 4
        Me.SplitterRation.TabStop = False
        '
        'LabelChapter
        '
        Me.LabelChapter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelChapter.Location = New System.Drawing.Point(0, 430)
        Me.LabelChapter.Multiline = True
        Me.LabelChapter.Name = "LabelChapter"
        Me.LabelChapter.ReadOnly = True
        Me.LabelChapter.Size = New System.Drawing.Size(205, 110)
        Me.LabelChapter.TabIndex = 3
        Me.LabelChapter.Text = ""
        '
        'ComboBoxRation
        '
        Me.ComboBoxRation.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboBoxRation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRation.Location = New System.Drawing.Point(0, 0)
        Me.ComboBoxRation.Name = "ComboBoxRation"
        Me.ComboBoxRation.Size = New System.Drawing.Size(205, 20)
        Me.ComboBoxRation.TabIndex = 2
        '
        'SplitterV
        '
        Me.SplitterV.Location = New System.Drawing.Point(209, 4)
        Me.SplitterV.Name = "SplitterV"
        Me.SplitterV.Size = New System.Drawing.Size(3, 540)
        Me.SplitterV.TabIndex = 4
        Me.SplitterV.TabStop = False
        '
        'ImageListIcon
        '
        Me.ImageListIcon.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIcon.ImageStream = CType(resources.GetObject("ImageListIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIcon.TransparentColor = System.Drawing.Color.Transparent
        '
        'C1HolderItemChild
        '
        Me.C1HolderItemChild.Owner = Me
        Me.C1HolderItemChild.SmoothImages = False
        Me.C1HolderItemChild.StateUpdateOnIdle = False
        '
        'ckbNotSort
        '
        Me.ckbNotSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ckbNotSort.Location = New System.Drawing.Point(122, 151)
        Me.ckbNotSort.Name = "ckbNotSort"
        Me.ckbNotSort.Size = New System.Drawing.Size(173, 24)
        Me.ckbNotSort.TabIndex = 11
        Me.ckbNotSort.Text = "不按规格型号选择定额"
        '
        'RationDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(782, 548)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.SplitterV)
        Me.Controls.Add(Me.PanelChapter)
        Me.DockPadding.All = 4
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 450)
        Me.Name = "RationDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择定额"
        Me.PanelTop.ResumeLayout(False)
        Me.PageBase.ResumeLayout(False)
        CType(Me.m_GridBase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageAdded.ResumeLayout(False)
        CType(Me.m_GridAdded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagePrice.ResumeLayout(False)
        CType(Me.m_GridPrice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLink.ResumeLayout(False)
        Me.GroupBoxFind.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.m_GridSel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelChapter.ResumeLayout(False)
        CType(Me.m_GridChapter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1HolderItemChild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
