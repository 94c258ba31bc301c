Partial Public Class FormFSD
    Inherits WaterCost.Win.InheritsForms

#Region " Windows 窗体设计器生成的代码 "

    '窗体设计器需要以下过程。
    '可以使用窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControlFSD = New Crownwood.Magic.Controls.TabControl
        Me.TabPageS = New Crownwood.Magic.Controls.TabPage
        Me.PanelSBottom = New System.Windows.Forms.Panel
        Me.GridSDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ButtonSDel = New System.Windows.Forms.Button
        Me.ButtonSAdd = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.SplitterS = New System.Windows.Forms.Splitter
        Me.PanelSTop = New System.Windows.Forms.Panel
        Me.GridS = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.CheckBoxSManual = New System.Windows.Forms.CheckBox
        Me.TextBoxSFee = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TabPageD = New Crownwood.Magic.Controls.TabPage
        Me.PanelButtom = New System.Windows.Forms.Panel
        Me.GridDDetail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ButtonDel = New System.Windows.Forms.Button
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SplitterH = New System.Windows.Forms.Splitter
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.GridD = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelTopTop = New System.Windows.Forms.Panel
        Me.BtnDClip = New System.Windows.Forms.Button
        Me.CheckBoxManual = New System.Windows.Forms.CheckBox
        Me.TextBoxDPrice = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabPageF = New Crownwood.Magic.Controls.TabPage
        Me.PanelFBottom = New System.Windows.Forms.Panel
        Me.GridFSB = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelFBottomTool = New System.Windows.Forms.Panel
        Me.ButtonFSBDel = New System.Windows.Forms.Button
        Me.ButtonFSBAdd = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.SplitterFBottom = New System.Windows.Forms.Splitter
        Me.PanelFMid = New System.Windows.Forms.Panel
        Me.GridFKY = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelFMidTool = New System.Windows.Forms.Panel
        Me.ButtonFKYDel = New System.Windows.Forms.Button
        Me.ButtonFKYAdd = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.SplitterFTop = New System.Windows.Forms.Splitter
        Me.PanelFTop = New System.Windows.Forms.Panel
        Me.GridF = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.CheckBoxFManual = New System.Windows.Forms.CheckBox
        Me.TextBoxFFee = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.ButtonCompute = New System.Windows.Forms.Button
        Me.TabPageS.SuspendLayout()
        Me.PanelSBottom.SuspendLayout()
        CType(Me.GridSDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.PanelSTop.SuspendLayout()
        CType(Me.GridS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.TabPageD.SuspendLayout()
        Me.PanelButtom.SuspendLayout()
        CType(Me.GridDDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.GridD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTopTop.SuspendLayout()
        Me.TabPageF.SuspendLayout()
        Me.PanelFBottom.SuspendLayout()
        CType(Me.GridFSB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFBottomTool.SuspendLayout()
        Me.PanelFMid.SuspendLayout()
        CType(Me.GridFKY, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFMidTool.SuspendLayout()
        Me.PanelFTop.SuspendLayout()
        CType(Me.GridF, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlFSD
        '
        Me.TabControlFSD.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.TabControlFSD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlFSD.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.TabControlFSD.IDEPixelBorder = False
        Me.TabControlFSD.Location = New System.Drawing.Point(10, 10)
        Me.TabControlFSD.Name = "TabControlFSD"
        Me.TabControlFSD.SelectedIndex = 2
        Me.TabControlFSD.SelectedTab = Me.TabPageS
        Me.TabControlFSD.ShowArrows = False
        Me.TabControlFSD.ShowClose = False
        Me.TabControlFSD.Size = New System.Drawing.Size(787, 504)
        Me.TabControlFSD.TabIndex = 0
        Me.TabControlFSD.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.TabPageD, Me.TabPageF, Me.TabPageS})
        '
        'TabPageS
        '
        Me.TabPageS.Controls.Add(Me.PanelSBottom)
        Me.TabPageS.Controls.Add(Me.SplitterS)
        Me.TabPageS.Controls.Add(Me.PanelSTop)
        Me.TabPageS.Location = New System.Drawing.Point(0, 0)
        Me.TabPageS.Name = "TabPageS"
        Me.TabPageS.Size = New System.Drawing.Size(787, 479)
        Me.TabPageS.TabIndex = 2
        Me.TabPageS.Title = "水价计算"
        '
        'PanelSBottom
        '
        Me.PanelSBottom.Controls.Add(Me.GridSDetail)
        Me.PanelSBottom.Controls.Add(Me.Panel2)
        Me.PanelSBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelSBottom.Location = New System.Drawing.Point(0, 269)
        Me.PanelSBottom.Name = "PanelSBottom"
        Me.PanelSBottom.Size = New System.Drawing.Size(787, 210)
        Me.PanelSBottom.TabIndex = 2
        '
        'GridSDetail
        '
        Me.GridSDetail.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.GridSDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSDetail.Location = New System.Drawing.Point(0, 27)
        Me.GridSDetail.Name = "GridSDetail"
        Me.GridSDetail.Rows.DefaultSize = 18
        Me.GridSDetail.Size = New System.Drawing.Size(787, 183)
        Me.GridSDetail.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridSDetail.TabIndex = 4
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonSDel)
        Me.Panel2.Controls.Add(Me.ButtonSAdd)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(787, 27)
        Me.Panel2.TabIndex = 3
        '
        'ButtonSDel
        '
        Me.ButtonSDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSDel.Location = New System.Drawing.Point(250, 2)
        Me.ButtonSDel.Name = "ButtonSDel"
        Me.ButtonSDel.TabIndex = 3
        Me.ButtonSDel.Text = "删除"
        '
        'ButtonSAdd
        '
        Me.ButtonSAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSAdd.Location = New System.Drawing.Point(152, 2)
        Me.ButtonSAdd.Name = "ButtonSAdd"
        Me.ButtonSAdd.TabIndex = 2
        Me.ButtonSAdd.Text = "添加"
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label7.Location = New System.Drawing.Point(0, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(146, 27)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "水价水泵机械列表"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitterS
        '
        Me.SplitterS.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterS.Location = New System.Drawing.Point(0, 266)
        Me.SplitterS.Name = "SplitterS"
        Me.SplitterS.Size = New System.Drawing.Size(787, 3)
        Me.SplitterS.TabIndex = 1
        Me.SplitterS.TabStop = False
        '
        'PanelSTop
        '
        Me.PanelSTop.Controls.Add(Me.GridS)
        Me.PanelSTop.Controls.Add(Me.Panel4)
        Me.PanelSTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelSTop.Name = "PanelSTop"
        Me.PanelSTop.Size = New System.Drawing.Size(787, 266)
        Me.PanelSTop.TabIndex = 0
        '
        'GridS
        '
        Me.GridS.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridS.ColumnInfo = "5,1,0,18,0,0,Columns:1{Width:303;Caption:""参数名称"";AllowEditing:False;DataType:Syst" & _
        "em.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:77;Caption:""单位"";AllowEditing:False;DataType:System.String;Tex" & _
        "tAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:111;Caption:""数量"";DataType:System.Decimal;Format:""0.000"";TextAlign:Righ" & _
        "tCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:141;Caption:""备注"";AllowEditing:False;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridS.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.GridS.ExtendLastCol = True
        Me.GridS.Location = New System.Drawing.Point(0, 27)
        Me.GridS.Name = "GridS"
        Me.GridS.Rows.Count = 1
        Me.GridS.Rows.DefaultSize = 18
        Me.GridS.Size = New System.Drawing.Size(787, 239)
        Me.GridS.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridS.TabIndex = 3
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.CheckBoxSManual)
        Me.Panel4.Controls.Add(Me.TextBoxSFee)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(787, 27)
        Me.Panel4.TabIndex = 4
        '
        'CheckBoxSManual
        '
        Me.CheckBoxSManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxSManual.Location = New System.Drawing.Point(382, 4)
        Me.CheckBoxSManual.Name = "CheckBoxSManual"
        Me.CheckBoxSManual.Size = New System.Drawing.Size(54, 20)
        Me.CheckBoxSManual.TabIndex = 0
        Me.CheckBoxSManual.Text = "手算"
        '
        'TextBoxSFee
        '
        Me.TextBoxSFee.Location = New System.Drawing.Point(250, 3)
        Me.TextBoxSFee.Name = "TextBoxSFee"
        Me.TextBoxSFee.ReadOnly = True
        Me.TextBoxSFee.TabIndex = 1
        Me.TextBoxSFee.Text = "0"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(10, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(236, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "水价计算参数详细列表        综合水价:"
        '
        'TabPageD
        '
        Me.TabPageD.Controls.Add(Me.PanelButtom)
        Me.TabPageD.Controls.Add(Me.SplitterH)
        Me.TabPageD.Controls.Add(Me.PanelTop)
        Me.TabPageD.Location = New System.Drawing.Point(0, 0)
        Me.TabPageD.Name = "TabPageD"
        Me.TabPageD.Selected = False
        Me.TabPageD.Size = New System.Drawing.Size(787, 479)
        Me.TabPageD.TabIndex = 0
        Me.TabPageD.Title = "电价计算"
        '
        'PanelButtom
        '
        Me.PanelButtom.Controls.Add(Me.GridDDetail)
        Me.PanelButtom.Controls.Add(Me.Panel1)
        Me.PanelButtom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelButtom.Location = New System.Drawing.Point(0, 350)
        Me.PanelButtom.Name = "PanelButtom"
        Me.PanelButtom.Size = New System.Drawing.Size(787, 129)
        Me.PanelButtom.TabIndex = 2
        '
        'GridDDetail
        '
        Me.GridDDetail.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.GridDDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDDetail.Location = New System.Drawing.Point(0, 27)
        Me.GridDDetail.Name = "GridDDetail"
        Me.GridDDetail.Rows.DefaultSize = 18
        Me.GridDDetail.Size = New System.Drawing.Size(787, 102)
        Me.GridDDetail.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridDDetail.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonDel)
        Me.Panel1.Controls.Add(Me.ButtonAdd)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(787, 27)
        Me.Panel1.TabIndex = 0
        '
        'ButtonDel
        '
        Me.ButtonDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDel.Location = New System.Drawing.Point(244, 2)
        Me.ButtonDel.Name = "ButtonDel"
        Me.ButtonDel.TabIndex = 1
        Me.ButtonDel.Text = "删除"
        '
        'ButtonAdd
        '
        Me.ButtonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAdd.Location = New System.Drawing.Point(146, 2)
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.TabIndex = 0
        Me.ButtonAdd.Text = "添加"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(10, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "电价计算柴油机列表"
        '
        'SplitterH
        '
        Me.SplitterH.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterH.Location = New System.Drawing.Point(0, 347)
        Me.SplitterH.Name = "SplitterH"
        Me.SplitterH.Size = New System.Drawing.Size(787, 3)
        Me.SplitterH.TabIndex = 1
        Me.SplitterH.TabStop = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.GridD)
        Me.PanelTop.Controls.Add(Me.PanelTopTop)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(787, 347)
        Me.PanelTop.TabIndex = 0
        '
        'GridD
        '
        Me.GridD.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridD.ColumnInfo = "5,1,0,18,0,0,Columns:1{Width:303;Caption:""参数名称"";AllowEditing:False;DataType:Syst" & _
        "em.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:77;Caption:""单位"";AllowEditing:False;DataType:System.String;Tex" & _
        "tAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:111;Caption:""数量"";DataType:System.Decimal;Format:""0.000"";TextAlign:Righ" & _
        "tCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:141;Caption:""备注"";AllowEditing:False;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridD.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.GridD.ExtendLastCol = True
        Me.GridD.Location = New System.Drawing.Point(0, 27)
        Me.GridD.Name = "GridD"
        Me.GridD.Rows.Count = 1
        Me.GridD.Rows.DefaultSize = 18
        Me.GridD.Size = New System.Drawing.Size(787, 320)
        Me.GridD.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridD.TabIndex = 0
        '
        'PanelTopTop
        '
        Me.PanelTopTop.Controls.Add(Me.CheckBoxManual)
        Me.PanelTopTop.Controls.Add(Me.TextBoxDPrice)
        Me.PanelTopTop.Controls.Add(Me.Label1)
        Me.PanelTopTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTopTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTopTop.Name = "PanelTopTop"
        Me.PanelTopTop.Size = New System.Drawing.Size(787, 27)
        Me.PanelTopTop.TabIndex = 0
        '
        'BtnDClip
        '
        Me.BtnDClip.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnDClip.Location = New System.Drawing.Point(398, 525)
        Me.BtnDClip.Name = "BtnDClip"
        Me.BtnDClip.Size = New System.Drawing.Size(85, 23)
        Me.BtnDClip.TabIndex = 3
        Me.BtnDClip.Text = "导出到Excel"
        '
        'CheckBoxManual
        '
        Me.CheckBoxManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxManual.Location = New System.Drawing.Point(382, 4)
        Me.CheckBoxManual.Name = "CheckBoxManual"
        Me.CheckBoxManual.Size = New System.Drawing.Size(54, 20)
        Me.CheckBoxManual.TabIndex = 0
        Me.CheckBoxManual.Text = "手算"
        '
        'TextBoxDPrice
        '
        Me.TextBoxDPrice.Location = New System.Drawing.Point(250, 3)
        Me.TextBoxDPrice.Name = "TextBoxDPrice"
        Me.TextBoxDPrice.ReadOnly = True
        Me.TextBoxDPrice.TabIndex = 1
        Me.TextBoxDPrice.Text = "0"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(10, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(236, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "电价计算参数详细列表        综合电价:"
        '
        'TabPageF
        '
        Me.TabPageF.Controls.Add(Me.PanelFBottom)
        Me.TabPageF.Controls.Add(Me.SplitterFBottom)
        Me.TabPageF.Controls.Add(Me.PanelFMid)
        Me.TabPageF.Controls.Add(Me.SplitterFTop)
        Me.TabPageF.Controls.Add(Me.PanelFTop)
        Me.TabPageF.Location = New System.Drawing.Point(0, 0)
        Me.TabPageF.Name = "TabPageF"
        Me.TabPageF.Selected = False
        Me.TabPageF.Size = New System.Drawing.Size(787, 479)
        Me.TabPageF.TabIndex = 1
        Me.TabPageF.Title = "风价计算"
        '
        'PanelFBottom
        '
        Me.PanelFBottom.Controls.Add(Me.GridFSB)
        Me.PanelFBottom.Controls.Add(Me.PanelFBottomTool)
        Me.PanelFBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFBottom.Location = New System.Drawing.Point(0, 351)
        Me.PanelFBottom.Name = "PanelFBottom"
        Me.PanelFBottom.Size = New System.Drawing.Size(787, 128)
        Me.PanelFBottom.TabIndex = 4
        '
        'GridFSB
        '
        Me.GridFSB.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.GridFSB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridFSB.Location = New System.Drawing.Point(0, 27)
        Me.GridFSB.Name = "GridFSB"
        Me.GridFSB.Rows.DefaultSize = 18
        Me.GridFSB.Size = New System.Drawing.Size(787, 101)
        Me.GridFSB.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridFSB.TabIndex = 2
        '
        'PanelFBottomTool
        '
        Me.PanelFBottomTool.Controls.Add(Me.ButtonFSBDel)
        Me.PanelFBottomTool.Controls.Add(Me.ButtonFSBAdd)
        Me.PanelFBottomTool.Controls.Add(Me.Label5)
        Me.PanelFBottomTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFBottomTool.Location = New System.Drawing.Point(0, 0)
        Me.PanelFBottomTool.Name = "PanelFBottomTool"
        Me.PanelFBottomTool.Size = New System.Drawing.Size(787, 27)
        Me.PanelFBottomTool.TabIndex = 1
        '
        'ButtonFSBDel
        '
        Me.ButtonFSBDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFSBDel.Location = New System.Drawing.Point(250, 2)
        Me.ButtonFSBDel.Name = "ButtonFSBDel"
        Me.ButtonFSBDel.TabIndex = 3
        Me.ButtonFSBDel.Text = "删除"
        '
        'ButtonFSBAdd
        '
        Me.ButtonFSBAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFSBAdd.Location = New System.Drawing.Point(152, 2)
        Me.ButtonFSBAdd.Name = "ButtonFSBAdd"
        Me.ButtonFSBAdd.TabIndex = 2
        Me.ButtonFSBAdd.Text = "添加"
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 27)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "风价水泵列表"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitterFBottom
        '
        Me.SplitterFBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterFBottom.Location = New System.Drawing.Point(0, 348)
        Me.SplitterFBottom.Name = "SplitterFBottom"
        Me.SplitterFBottom.Size = New System.Drawing.Size(787, 3)
        Me.SplitterFBottom.TabIndex = 3
        Me.SplitterFBottom.TabStop = False
        '
        'PanelFMid
        '
        Me.PanelFMid.Controls.Add(Me.GridFKY)
        Me.PanelFMid.Controls.Add(Me.PanelFMidTool)
        Me.PanelFMid.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFMid.Location = New System.Drawing.Point(0, 207)
        Me.PanelFMid.Name = "PanelFMid"
        Me.PanelFMid.Size = New System.Drawing.Size(787, 141)
        Me.PanelFMid.TabIndex = 2
        '
        'GridFKY
        '
        Me.GridFKY.ColumnInfo = "10,1,0,0,0,0,Columns:"
        Me.GridFKY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridFKY.Location = New System.Drawing.Point(0, 27)
        Me.GridFKY.Name = "GridFKY"
        Me.GridFKY.Rows.DefaultSize = 18
        Me.GridFKY.Size = New System.Drawing.Size(787, 114)
        Me.GridFKY.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridFKY.TabIndex = 2
        '
        'PanelFMidTool
        '
        Me.PanelFMidTool.Controls.Add(Me.ButtonFKYDel)
        Me.PanelFMidTool.Controls.Add(Me.ButtonFKYAdd)
        Me.PanelFMidTool.Controls.Add(Me.Label4)
        Me.PanelFMidTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFMidTool.Location = New System.Drawing.Point(0, 0)
        Me.PanelFMidTool.Name = "PanelFMidTool"
        Me.PanelFMidTool.Size = New System.Drawing.Size(787, 27)
        Me.PanelFMidTool.TabIndex = 1
        '
        'ButtonFKYDel
        '
        Me.ButtonFKYDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFKYDel.Location = New System.Drawing.Point(250, 2)
        Me.ButtonFKYDel.Name = "ButtonFKYDel"
        Me.ButtonFKYDel.TabIndex = 3
        Me.ButtonFKYDel.Text = "删除"
        '
        'ButtonFKYAdd
        '
        Me.ButtonFKYAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFKYAdd.Location = New System.Drawing.Point(152, 2)
        Me.ButtonFKYAdd.Name = "ButtonFKYAdd"
        Me.ButtonFKYAdd.TabIndex = 2
        Me.ButtonFKYAdd.Text = "添加"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(146, 27)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "风价空压机列表"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SplitterFTop
        '
        Me.SplitterFTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterFTop.Location = New System.Drawing.Point(0, 204)
        Me.SplitterFTop.Name = "SplitterFTop"
        Me.SplitterFTop.Size = New System.Drawing.Size(787, 3)
        Me.SplitterFTop.TabIndex = 1
        Me.SplitterFTop.TabStop = False
        '
        'PanelFTop
        '
        Me.PanelFTop.Controls.Add(Me.GridF)
        Me.PanelFTop.Controls.Add(Me.Panel3)
        Me.PanelFTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelFTop.Name = "PanelFTop"
        Me.PanelFTop.Size = New System.Drawing.Size(787, 204)
        Me.PanelFTop.TabIndex = 0
        '
        'GridF
        '
        Me.GridF.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridF.ColumnInfo = "5,1,0,18,0,0,Columns:1{Width:303;Caption:""参数名称"";AllowEditing:False;DataType:Syst" & _
        "em.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:77;Caption:""单位"";AllowEditing:False;DataType:System.String;Tex" & _
        "tAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:111;Caption:""数量"";DataType:System.Decimal;Format:""0.000"";TextAlign:Righ" & _
        "tCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:141;Caption:""备注"";AllowEditing:False;DataType:System.String;TextAlign:LeftCenter;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridF.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.GridF.ExtendLastCol = True
        Me.GridF.Location = New System.Drawing.Point(0, 27)
        Me.GridF.Name = "GridF"
        Me.GridF.Rows.Count = 1
        Me.GridF.Rows.DefaultSize = 18
        Me.GridF.Size = New System.Drawing.Size(787, 177)
        Me.GridF.StyleInfo = "Normal{Font:宋体, 12world;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed" & _
        "{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:" & _
        "HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackC" & _
        "olor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewR" & _
        "ow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Grand" & _
        "Total{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sub" & _
        "total1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtota" & _
        "l3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
        "al5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.GridF.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CheckBoxFManual)
        Me.Panel3.Controls.Add(Me.TextBoxFFee)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(787, 27)
        Me.Panel3.TabIndex = 2
        '
        'CheckBoxFManual
        '
        Me.CheckBoxFManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxFManual.Location = New System.Drawing.Point(382, 4)
        Me.CheckBoxFManual.Name = "CheckBoxFManual"
        Me.CheckBoxFManual.Size = New System.Drawing.Size(54, 20)
        Me.CheckBoxFManual.TabIndex = 0
        Me.CheckBoxFManual.Text = "手算"
        '
        'TextBoxFFee
        '
        Me.TextBoxFFee.Location = New System.Drawing.Point(250, 3)
        Me.TextBoxFFee.Name = "TextBoxFFee"
        Me.TextBoxFFee.ReadOnly = True
        Me.TextBoxFFee.TabIndex = 1
        Me.TextBoxFFee.Text = "0"
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(10, 7)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(236, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "风价计算参数详细列表        综合风价:"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(650, 524)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(96, 23)
        Me.ButtonClose.TabIndex = 1
        Me.ButtonClose.Text = "关闭"
        '
        'ButtonCompute
        '
        Me.ButtonCompute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCompute.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCompute.Location = New System.Drawing.Point(515, 524)
        Me.ButtonCompute.Name = "ButtonCompute"
        Me.ButtonCompute.Size = New System.Drawing.Size(96, 23)
        Me.ButtonCompute.TabIndex = 2
        Me.ButtonCompute.Text = "全部计算"
        '
        'FormFSD
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(807, 554)
        Me.Controls.Add(Me.ButtonCompute)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.TabControlFSD)
        Me.Controls.Add(Me.BtnDClip)
        Me.DockPadding.Bottom = 40
        Me.DockPadding.Left = 10
        Me.DockPadding.Right = 10
        Me.DockPadding.Top = 10
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFSD"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "电风水计算"
        Me.TabPageS.ResumeLayout(False)
        Me.PanelSBottom.ResumeLayout(False)
        CType(Me.GridSDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.PanelSTop.ResumeLayout(False)
        CType(Me.GridS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.TabPageD.ResumeLayout(False)
        Me.PanelButtom.ResumeLayout(False)
        CType(Me.GridDDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        CType(Me.GridD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTopTop.ResumeLayout(False)
        Me.TabPageF.ResumeLayout(False)
        Me.PanelFBottom.ResumeLayout(False)
        CType(Me.GridFSB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFBottomTool.ResumeLayout(False)
        Me.PanelFMid.ResumeLayout(False)
        CType(Me.GridFKY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFMidTool.ResumeLayout(False)
        Me.PanelFTop.ResumeLayout(False)
        CType(Me.GridF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
