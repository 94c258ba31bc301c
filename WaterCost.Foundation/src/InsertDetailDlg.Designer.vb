Partial Class InsertDetailDlg

    'Form 重写 Dispose，以清理组件列表。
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

    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonSel As System.Windows.Forms.Button
    Friend WithEvents m_SelGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonUnSel As System.Windows.Forms.Button
    Friend WithEvents MagicTab As Crownwood.Magic.Controls.TabControl
    Friend WithEvents PageManual As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageMaterial As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageMachine As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_Manual As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_Material As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents m_Machine As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxFilter As System.Windows.Forms.CheckBox
    Friend WithEvents LabelType As System.Windows.Forms.Label
    Friend WithEvents ComboBoxType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFind As System.Windows.Forms.Label
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxFind As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents PageSemi As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_Semi As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PageConst As Crownwood.Magic.Controls.TabPage
    Friend WithEvents m_Const As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonCancel2 As System.Windows.Forms.Button
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.ButtonCancel2 = New System.Windows.Forms.Button()
        Me.MagicTab = New Crownwood.Magic.Controls.TabControl()
        Me.PageManual = New Crownwood.Magic.Controls.TabPage()
        Me.m_Manual = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PageMaterial = New Crownwood.Magic.Controls.TabPage()
        Me.m_Material = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PageMachine = New Crownwood.Magic.Controls.TabPage()
        Me.m_Machine = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PageSemi = New Crownwood.Magic.Controls.TabPage()
        Me.m_Semi = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PageConst = New Crownwood.Magic.Controls.TabPage()
        Me.m_Const = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ButtonSel = New System.Windows.Forms.Button()
        Me.GroupBoxFind = New System.Windows.Forms.GroupBox()
        Me.TextBoxFind = New System.Windows.Forms.TextBox()
        Me.LabelType = New System.Windows.Forms.Label()
        Me.CheckBoxFilter = New System.Windows.Forms.CheckBox()
        Me.LabelFind = New System.Windows.Forms.Label()
        Me.ComboBoxType = New System.Windows.Forms.ComboBox()
        Me.SplitterH = New System.Windows.Forms.Splitter()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.m_SelGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonUnSel = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop.SuspendLayout()
        Me.PageManual.SuspendLayout()
        CType(Me.m_Manual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageMaterial.SuspendLayout()
        CType(Me.m_Material, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageMachine.SuspendLayout()
        CType(Me.m_Machine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageSemi.SuspendLayout()
        CType(Me.m_Semi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageConst.SuspendLayout()
        CType(Me.m_Const, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxFind.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        CType(Me.m_SelGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.ButtonCancel2)
        Me.PanelTop.Controls.Add(Me.MagicTab)
        Me.PanelTop.Controls.Add(Me.ButtonSel)
        Me.PanelTop.Controls.Add(Me.GroupBoxFind)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(4, 4)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(701, 256)
        Me.PanelTop.TabIndex = 0
        '
        'ButtonCancel2
        '
        Me.ButtonCancel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel2.Location = New System.Drawing.Point(602, 190)
        Me.ButtonCancel2.Name = "ButtonCancel2"
        Me.ButtonCancel2.Size = New System.Drawing.Size(90, 23)
        Me.ButtonCancel2.TabIndex = 11
        Me.ButtonCancel2.Text = "取消(&C)"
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
        Me.MagicTab.SelectedTab = Me.PageManual
        Me.MagicTab.ShowArrows = False
        Me.MagicTab.ShowClose = False
        Me.MagicTab.Size = New System.Drawing.Size(593, 254)
        Me.MagicTab.Style = Crownwood.Magic.Common.VisualStyle.Plain
        Me.MagicTab.TabIndex = 10
        Me.MagicTab.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageManual, Me.PageMaterial, Me.PageMachine, Me.PageSemi, Me.PageConst})
        '
        'PageManual
        '
        Me.PageManual.Controls.Add(Me.m_Manual)
        Me.PageManual.Location = New System.Drawing.Point(0, 0)
        Me.PageManual.Name = "PageManual"
        Me.PageManual.Size = New System.Drawing.Size(582, 219)
        Me.PageManual.TabIndex = 0
        Me.PageManual.Title = "人工列表"
        '
        'm_Manual
        '
        Me.m_Manual.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Manual.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Manual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Manual.Location = New System.Drawing.Point(0, 0)
        Me.m_Manual.Name = "m_Manual"
        Me.m_Manual.Rows.DefaultSize = 18
        Me.m_Manual.Size = New System.Drawing.Size(582, 219)
        Me.m_Manual.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Manual.TabIndex = 0
        '
        'PageMaterial
        '
        Me.PageMaterial.Controls.Add(Me.m_Material)
        Me.PageMaterial.Location = New System.Drawing.Point(0, 0)
        Me.PageMaterial.Name = "PageMaterial"
        Me.PageMaterial.Selected = False
        Me.PageMaterial.Size = New System.Drawing.Size(582, 219)
        Me.PageMaterial.TabIndex = 1
        Me.PageMaterial.Title = "材料列表"
        '
        'm_Material
        '
        Me.m_Material.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Material.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Material.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Material.Location = New System.Drawing.Point(0, 0)
        Me.m_Material.Name = "m_Material"
        Me.m_Material.Rows.DefaultSize = 18
        Me.m_Material.Size = New System.Drawing.Size(582, 219)
        Me.m_Material.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Material.TabIndex = 0
        '
        'PageMachine
        '
        Me.PageMachine.Controls.Add(Me.m_Machine)
        Me.PageMachine.Location = New System.Drawing.Point(0, 0)
        Me.PageMachine.Name = "PageMachine"
        Me.PageMachine.Selected = False
        Me.PageMachine.Size = New System.Drawing.Size(582, 219)
        Me.PageMachine.TabIndex = 2
        Me.PageMachine.Title = "机械列表"
        '
        'm_Machine
        '
        Me.m_Machine.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Machine.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Machine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Machine.Location = New System.Drawing.Point(0, 0)
        Me.m_Machine.Name = "m_Machine"
        Me.m_Machine.Rows.DefaultSize = 18
        Me.m_Machine.Size = New System.Drawing.Size(582, 219)
        Me.m_Machine.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Machine.TabIndex = 0
        '
        'PageSemi
        '
        Me.PageSemi.Controls.Add(Me.m_Semi)
        Me.PageSemi.Location = New System.Drawing.Point(0, 0)
        Me.PageSemi.Name = "PageSemi"
        Me.PageSemi.Selected = False
        Me.PageSemi.Size = New System.Drawing.Size(582, 219)
        Me.PageSemi.TabIndex = 3
        Me.PageSemi.Title = "其它项"
        '
        'm_Semi
        '
        Me.m_Semi.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Semi.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Semi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Semi.Location = New System.Drawing.Point(0, 0)
        Me.m_Semi.Name = "m_Semi"
        Me.m_Semi.Rows.DefaultSize = 18
        Me.m_Semi.Size = New System.Drawing.Size(582, 219)
        Me.m_Semi.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Semi.TabIndex = 0
        '
        'PageConst
        '
        Me.PageConst.Controls.Add(Me.m_Const)
        Me.PageConst.Location = New System.Drawing.Point(0, 0)
        Me.PageConst.Name = "PageConst"
        Me.PageConst.Selected = False
        Me.PageConst.Size = New System.Drawing.Size(582, 219)
        Me.PageConst.TabIndex = 4
        Me.PageConst.Title = "人材机常量"
        '
        'm_Const
        '
        Me.m_Const.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.m_Const.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_Const.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Const.Location = New System.Drawing.Point(0, 0)
        Me.m_Const.Name = "m_Const"
        Me.m_Const.Rows.DefaultSize = 18
        Me.m_Const.Size = New System.Drawing.Size(582, 219)
        Me.m_Const.StyleInfo = "Normal{Font:宋体, 12world;}" & vbTab & "Alternate{}" & vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.m_Const.TabIndex = 0
        '
        'ButtonSel
        '
        Me.ButtonSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSel.Location = New System.Drawing.Point(602, 221)
        Me.ButtonSel.Name = "ButtonSel"
        Me.ButtonSel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonSel.TabIndex = 4
        Me.ButtonSel.Text = "选择(&E)"
        '
        'GroupBoxFind
        '
        Me.GroupBoxFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFind)
        Me.GroupBoxFind.Controls.Add(Me.LabelType)
        Me.GroupBoxFind.Controls.Add(Me.CheckBoxFilter)
        Me.GroupBoxFind.Controls.Add(Me.LabelFind)
        Me.GroupBoxFind.Controls.Add(Me.ComboBoxType)
        Me.GroupBoxFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFind.Location = New System.Drawing.Point(602, 24)
        Me.GroupBoxFind.Name = "GroupBoxFind"
        Me.GroupBoxFind.Size = New System.Drawing.Size(98, 150)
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
        'LabelType
        '
        Me.LabelType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelType.Location = New System.Drawing.Point(7, 76)
        Me.LabelType.Name = "LabelType"
        Me.LabelType.Size = New System.Drawing.Size(42, 12)
        Me.LabelType.TabIndex = 7
        Me.LabelType.Text = "范围:"
        Me.LabelType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxFilter
        '
        Me.CheckBoxFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxFilter.Location = New System.Drawing.Point(7, 126)
        Me.CheckBoxFilter.Name = "CheckBoxFilter"
        Me.CheckBoxFilter.Size = New System.Drawing.Size(85, 19)
        Me.CheckBoxFilter.TabIndex = 9
        Me.CheckBoxFilter.Text = "只显示结果"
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
        'ComboBoxType
        '
        Me.ComboBoxType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxType.ItemHeight = 12
        Me.ComboBoxType.Items.AddRange(New Object() {"名称首字母", "名称", "代号"})
        Me.ComboBoxType.Location = New System.Drawing.Point(7, 93)
        Me.ComboBoxType.Name = "ComboBoxType"
        Me.ComboBoxType.Size = New System.Drawing.Size(83, 20)
        Me.ComboBoxType.TabIndex = 8
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterH.Location = New System.Drawing.Point(4, 260)
        Me.SplitterH.MinExtra = 220
        Me.SplitterH.MinSize = 160
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(701, 3)
        Me.SplitterH.TabIndex = 1
        Me.SplitterH.TabStop = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.m_SelGrid)
        Me.PanelBottom.Controls.Add(Me.LabelDescription)
        Me.PanelBottom.Controls.Add(Me.LabelLine)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Controls.Add(Me.ButtonUnSel)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(4, 263)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(701, 215)
        Me.PanelBottom.TabIndex = 2
        '
        'm_SelGrid
        '
        Me.m_SelGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_SelGrid.ColumnInfo = "10,1,0,0,0,75,Columns:"
        Me.m_SelGrid.Location = New System.Drawing.Point(0, 29)
        Me.m_SelGrid.Name = "m_SelGrid"
        Me.m_SelGrid.Rows.DefaultSize = 18
        Me.m_SelGrid.Size = New System.Drawing.Size(596, 159)
        Me.m_SelGrid.TabIndex = 0
        '
        'LabelDescription
        '
        Me.LabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelDescription.Location = New System.Drawing.Point(0, 2)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(701, 22)
        Me.LabelDescription.TabIndex = 9
        Me.LabelDescription.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelLine.Location = New System.Drawing.Point(0, 0)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(701, 2)
        Me.LabelLine.TabIndex = 8
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(489, 191)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(94, 23)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Text = "确定(&O)"
        '
        'ButtonUnSel
        '
        Me.ButtonUnSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUnSel.Location = New System.Drawing.Point(605, 32)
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
        Me.ButtonCancel.Location = New System.Drawing.Point(605, 191)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(90, 23)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "取消(&C)"
        '
        'InsertDetailDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(709, 482)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.SplitterH)
        Me.Controls.Add(Me.PanelBottom)
        Me.DockPadding.All = 4
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 450)
        Me.Name = "InsertDetailDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "InsertDetailDlg"
        Me.PanelTop.ResumeLayout(False)
        Me.PageManual.ResumeLayout(False)
        CType(Me.m_Manual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageMaterial.ResumeLayout(False)
        CType(Me.m_Material, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageMachine.ResumeLayout(False)
        CType(Me.m_Machine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageSemi.ResumeLayout(False)
        CType(Me.m_Semi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageConst.ResumeLayout(False)
        CType(Me.m_Const, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxFind.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.m_SelGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
