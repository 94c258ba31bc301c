Partial Class FormFoundation
    Inherits WaterCost.Win.InheritsForms

    Friend WithEvents COMM_RATION As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_RATION_NEW As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_RATION_MANAGE As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandHolderF As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1LinkRation As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkRationNew As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkRationManage As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1MenuFoundation As C1.Win.C1Command.C1MainMenu
    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents C1ToolBarF As C1.Win.C1Command.C1ToolBar
    Friend WithEvents COMM_EXIT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_LINE As C1.Win.C1Command.C1Command
    Friend WithEvents C1LinkExit As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkLine1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents ImageListF As System.Windows.Forms.ImageList
    Friend WithEvents SqlServer As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarF As System.Windows.Forms.StatusBar
    Friend WithEvents UserName As System.Windows.Forms.StatusBarPanel
    Friend WithEvents COMM_RATION_OPEN As C1.Win.C1Command.C1Command
    Friend WithEvents C1LinkRationOpen As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkRationClose As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_RATION_CLOSE As C1.Win.C1Command.C1Command

    Friend WithEvents C1LinkNew As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkOpen As C1.Win.C1Command.C1CommandLink

    Friend WithEvents TabControlF As Crownwood.Magic.Controls.TabControl

    Friend WithEvents TabPageManual As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageMaterial As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageAssort As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageMachine As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageSemi As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageChapter As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageFee As Crownwood.Magic.Controls.TabPage

    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_MANUAL As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_MATERIAL As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_ASSORT As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_MACHINE As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink6 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_SEMI As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink7 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_CHAPTER As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_FETCHFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_TOOL As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_TOOL_OPTION As C1.Win.C1Command.C1Command
    Friend WithEvents LoginTime As System.Windows.Forms.StatusBarPanel
    Friend WithEvents GridInfo As System.Windows.Forms.StatusBarPanel
    Friend WithEvents COMM_HELP As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_LIST As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink13 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_ABOUT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_WINDOWS As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_VIEW As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_TOOLBAR As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_STATUSBAR As C1.Win.C1Command.C1Command
    Friend WithEvents ImageListTab As System.Windows.Forms.ImageList
    Friend WithEvents C1LinkToolBar As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkStatusBar As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkView As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkTool As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkHelpe As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkWindows As C1.Win.C1Command.C1CommandLink
    'System.Windows.Forms.Form 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFoundation))
        Me.C1ToolBarF = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandHolderF = New C1.Win.C1Command.C1CommandHolder
        Me.COMM_RATION = New C1.Win.C1Command.C1CommandMenu
        Me.C1LinkRationNew = New C1.Win.C1Command.C1CommandLink
        Me.COMM_RATION_NEW = New C1.Win.C1Command.C1Command
        Me.C1LinkRationOpen = New C1.Win.C1Command.C1CommandLink
        Me.COMM_RATION_OPEN = New C1.Win.C1Command.C1Command
        Me.C1LinkRationClose = New C1.Win.C1Command.C1CommandLink
        Me.COMM_RATION_CLOSE = New C1.Win.C1Command.C1Command
        Me.C1LinkRationManage = New C1.Win.C1Command.C1CommandLink
        Me.COMM_RATION_MANAGE = New C1.Win.C1Command.C1Command
        Me.C1LinkLine1 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_LINE = New C1.Win.C1Command.C1Command
        Me.C1LinkExit = New C1.Win.C1Command.C1CommandLink
        Me.COMM_EXIT = New C1.Win.C1Command.C1Command
        Me.COMM_WINDOWS = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_MANUAL = New C1.Win.C1Command.C1Command
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_MATERIAL = New C1.Win.C1Command.C1Command
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_ASSORT = New C1.Win.C1Command.C1Command
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_MACHINE = New C1.Win.C1Command.C1Command
        Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_SEMI = New C1.Win.C1Command.C1Command
        Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_CHAPTER = New C1.Win.C1Command.C1Command
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_FETCHFEE = New C1.Win.C1Command.C1Command
        Me.COMM_TOOL = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_TOOL_OPTION = New C1.Win.C1Command.C1Command
        Me.COMM_HELP = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_LIST = New C1.Win.C1Command.C1Command
        Me.C1CommandLink13 = New C1.Win.C1Command.C1CommandLink
        Me.COMM_ABOUT = New C1.Win.C1Command.C1Command
        Me.COMM_VIEW = New C1.Win.C1Command.C1CommandMenu
        Me.C1LinkToolBar = New C1.Win.C1Command.C1CommandLink
        Me.COMM_TOOLBAR = New C1.Win.C1Command.C1Command
        Me.C1LinkStatusBar = New C1.Win.C1Command.C1CommandLink
        Me.COMM_STATUSBAR = New C1.Win.C1Command.C1Command
        Me.ImageListF = New System.Windows.Forms.ImageList(Me.components)
        Me.C1LinkNew = New C1.Win.C1Command.C1CommandLink
        Me.C1LinkOpen = New C1.Win.C1Command.C1CommandLink
        Me.C1MenuFoundation = New C1.Win.C1Command.C1MainMenu
        Me.C1LinkRation = New C1.Win.C1Command.C1CommandLink
        Me.C1LinkView = New C1.Win.C1Command.C1CommandLink
        Me.C1LinkTool = New C1.Win.C1Command.C1CommandLink
        Me.C1LinkWindows = New C1.Win.C1Command.C1CommandLink
        Me.C1LinkHelpe = New C1.Win.C1Command.C1CommandLink
        Me.StatusBarF = New System.Windows.Forms.StatusBar
        Me.SqlServer = New System.Windows.Forms.StatusBarPanel
        Me.UserName = New System.Windows.Forms.StatusBarPanel
        Me.LoginTime = New System.Windows.Forms.StatusBarPanel
        Me.GridInfo = New System.Windows.Forms.StatusBarPanel
        Me.TabControlF = New Crownwood.Magic.Controls.TabControl
        Me.ImageListTab = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPageManual = New Crownwood.Magic.Controls.TabPage
        Me.TabPageMaterial = New Crownwood.Magic.Controls.TabPage
        Me.TabPageAssort = New Crownwood.Magic.Controls.TabPage
        Me.TabPageMachine = New Crownwood.Magic.Controls.TabPage
        Me.TabPageSemi = New Crownwood.Magic.Controls.TabPage
        Me.TabPageChapter = New Crownwood.Magic.Controls.TabPage
        Me.TabPageFee = New Crownwood.Magic.Controls.TabPage
        CType(Me.C1CommandHolderF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SqlServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoginTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1ToolBarF
        '
        Me.C1ToolBarF.AutoSize = False
        Me.C1ToolBarF.Border.Width = 4
        Me.C1ToolBarF.CommandHolder = Me.C1CommandHolderF
        Me.C1ToolBarF.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkNew, Me.C1LinkOpen})
        Me.C1ToolBarF.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBarF.Location = New System.Drawing.Point(0, 19)
        Me.C1ToolBarF.Movable = False
        Me.C1ToolBarF.Name = "C1ToolBarF"
        Me.C1ToolBarF.Size = New System.Drawing.Size(701, 24)
        Me.C1ToolBarF.Text = "ToolBarF"
        Me.C1ToolBarF.Visible = False
        '
        'C1CommandHolderF
        '
        Me.C1CommandHolderF.Commands.Add(Me.COMM_RATION)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_RATION_NEW)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_RATION_MANAGE)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_EXIT)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_LINE)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_RATION_OPEN)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_RATION_CLOSE)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_WINDOWS)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_MANUAL)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_MATERIAL)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_ASSORT)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_MACHINE)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_SEMI)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_CHAPTER)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_FETCHFEE)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_TOOL)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_TOOL_OPTION)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_HELP)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_LIST)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_ABOUT)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_VIEW)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_TOOLBAR)
        Me.C1CommandHolderF.Commands.Add(Me.COMM_STATUSBAR)
        Me.C1CommandHolderF.ImageList = Me.ImageListF
        Me.C1CommandHolderF.Owner = Me
        Me.C1CommandHolderF.SmoothImages = False
        Me.C1CommandHolderF.StateUpdateOnIdle = False
        '
        'COMM_RATION
        '
        Me.COMM_RATION.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkRationNew, Me.C1LinkRationOpen, Me.C1LinkRationClose, Me.C1LinkRationManage, Me.C1LinkLine1, Me.C1LinkExit})
        Me.COMM_RATION.Name = "COMM_RATION"
        Me.COMM_RATION.Text = "定额(&R)"
        '
        'C1LinkRationNew
        '
        Me.C1LinkRationNew.Command = Me.COMM_RATION_NEW
        '
        'COMM_RATION_NEW
        '
        Me.COMM_RATION_NEW.ImageIndex = 19
        Me.COMM_RATION_NEW.Name = "COMM_RATION_NEW"
        Me.COMM_RATION_NEW.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.COMM_RATION_NEW.Text = "新建..."
        '
        'C1LinkRationOpen
        '
        Me.C1LinkRationOpen.Command = Me.COMM_RATION_OPEN
        '
        'COMM_RATION_OPEN
        '
        Me.COMM_RATION_OPEN.ImageIndex = 20
        Me.COMM_RATION_OPEN.Name = "COMM_RATION_OPEN"
        Me.COMM_RATION_OPEN.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.COMM_RATION_OPEN.Text = "打开..."
        '
        'C1LinkRationClose
        '
        Me.C1LinkRationClose.Command = Me.COMM_RATION_CLOSE
        '
        'COMM_RATION_CLOSE
        '
        Me.COMM_RATION_CLOSE.Name = "COMM_RATION_CLOSE"
        Me.COMM_RATION_CLOSE.Shortcut = System.Windows.Forms.Shortcut.CtrlW
        Me.COMM_RATION_CLOSE.Text = "关闭"
        '
        'C1LinkRationManage
        '
        Me.C1LinkRationManage.Command = Me.COMM_RATION_MANAGE
        Me.C1LinkRationManage.Delimiter = True
        '
        'COMM_RATION_MANAGE
        '
        Me.COMM_RATION_MANAGE.Name = "COMM_RATION_MANAGE"
        Me.COMM_RATION_MANAGE.Text = "定额管理..."
        '
        'C1LinkLine1
        '
        Me.C1LinkLine1.Command = Me.COMM_LINE
        '
        'COMM_LINE
        '
        Me.COMM_LINE.Name = "COMM_LINE"
        Me.COMM_LINE.Text = "-"
        '
        'C1LinkExit
        '
        Me.C1LinkExit.Command = Me.COMM_EXIT
        '
        'COMM_EXIT
        '
        Me.COMM_EXIT.Name = "COMM_EXIT"
        Me.COMM_EXIT.Text = "退出"
        '
        'COMM_WINDOWS
        '
        Me.COMM_WINDOWS.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink3, Me.C1CommandLink4, Me.C1CommandLink5, Me.C1CommandLink6, Me.C1CommandLink7, Me.C1CommandLink8})
        Me.COMM_WINDOWS.Name = "COMM_WINDOWS"
        Me.COMM_WINDOWS.Text = "窗口(&M)"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.COMM_MANUAL
        '
        'COMM_MANUAL
        '
        Me.COMM_MANUAL.Name = "COMM_MANUAL"
        Me.COMM_MANUAL.Text = "人工"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.COMM_MATERIAL
        '
        'COMM_MATERIAL
        '
        Me.COMM_MATERIAL.Name = "COMM_MATERIAL"
        Me.COMM_MATERIAL.Text = "材料"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.COMM_ASSORT
        '
        'COMM_ASSORT
        '
        Me.COMM_ASSORT.Name = "COMM_ASSORT"
        Me.COMM_ASSORT.Text = "配合比"
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.COMM_MACHINE
        '
        'COMM_MACHINE
        '
        Me.COMM_MACHINE.Name = "COMM_MACHINE"
        Me.COMM_MACHINE.Text = "机械"
        '
        'C1CommandLink6
        '
        Me.C1CommandLink6.Command = Me.COMM_SEMI
        '
        'COMM_SEMI
        '
        Me.COMM_SEMI.Name = "COMM_SEMI"
        Me.COMM_SEMI.Text = "其它项"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.COMM_CHAPTER
        '
        'COMM_CHAPTER
        '
        Me.COMM_CHAPTER.Name = "COMM_CHAPTER"
        Me.COMM_CHAPTER.Text = "定额维护"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.COMM_FETCHFEE
        '
        'COMM_FETCHFEE
        '
        Me.COMM_FETCHFEE.Name = "COMM_FETCHFEE"
        Me.COMM_FETCHFEE.Text = "费率模板"
        '
        'COMM_TOOL
        '
        Me.COMM_TOOL.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink10})
        Me.COMM_TOOL.Name = "COMM_TOOL"
        Me.COMM_TOOL.Text = "工具(&T)"
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.COMM_TOOL_OPTION
        '
        'COMM_TOOL_OPTION
        '
        Me.COMM_TOOL_OPTION.ImageIndex = 21
        Me.COMM_TOOL_OPTION.Name = "COMM_TOOL_OPTION"
        Me.COMM_TOOL_OPTION.Text = "选项..."
        '
        'COMM_HELP
        '
        Me.COMM_HELP.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink12, Me.C1CommandLink13})
        Me.COMM_HELP.Name = "COMM_HELP"
        Me.COMM_HELP.Text = "帮助(&H)"
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.COMM_LIST
        '
        'COMM_LIST
        '
        Me.COMM_LIST.ImageIndex = 22
        Me.COMM_LIST.Name = "COMM_LIST"
        Me.COMM_LIST.Text = "目录..."
        '
        'C1CommandLink13
        '
        Me.C1CommandLink13.Command = Me.COMM_ABOUT
        '
        'COMM_ABOUT
        '
        Me.COMM_ABOUT.Name = "COMM_ABOUT"
        Me.COMM_ABOUT.Text = "关于..."
        '
        'COMM_VIEW
        '
        Me.COMM_VIEW.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkToolBar, Me.C1LinkStatusBar})
        Me.COMM_VIEW.Name = "COMM_VIEW"
        Me.COMM_VIEW.Text = "视图(&V)"
        '
        'C1LinkToolBar
        '
        Me.C1LinkToolBar.Command = Me.COMM_TOOLBAR
        '
        'COMM_TOOLBAR
        '
        Me.COMM_TOOLBAR.Name = "COMM_TOOLBAR"
        Me.COMM_TOOLBAR.Text = "工具栏"
        '
        'C1LinkStatusBar
        '
        Me.C1LinkStatusBar.Command = Me.COMM_STATUSBAR
        '
        'COMM_STATUSBAR
        '
        Me.COMM_STATUSBAR.Checked = True
        Me.COMM_STATUSBAR.Name = "COMM_STATUSBAR"
        Me.COMM_STATUSBAR.Text = "状态栏"
        '
        'ImageListF
        '
        Me.ImageListF.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListF.ImageStream = CType(resources.GetObject("ImageListF.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListF.TransparentColor = System.Drawing.Color.Transparent
        '
        'C1LinkNew
        '
        Me.C1LinkNew.Command = Me.COMM_RATION_NEW
        '
        'C1LinkOpen
        '
        Me.C1LinkOpen.Command = Me.COMM_RATION_OPEN
        '
        'C1MenuFoundation
        '
        Me.C1MenuFoundation.CommandHolder = Me.C1CommandHolderF
        Me.C1MenuFoundation.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkRation, Me.C1LinkView, Me.C1LinkTool, Me.C1LinkWindows, Me.C1LinkHelpe})
        Me.C1MenuFoundation.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1MenuFoundation.Location = New System.Drawing.Point(0, 0)
        Me.C1MenuFoundation.Name = "C1MenuFoundation"
        Me.C1MenuFoundation.Size = New System.Drawing.Size(701, 19)
        Me.C1MenuFoundation.Text = "MainMenuFoundation"
        '
        'C1LinkRation
        '
        Me.C1LinkRation.Command = Me.COMM_RATION
        '
        'C1LinkView
        '
        Me.C1LinkView.Command = Me.COMM_VIEW
        '
        'C1LinkTool
        '
        Me.C1LinkTool.Command = Me.COMM_TOOL
        '
        'C1LinkWindows
        '
        Me.C1LinkWindows.Command = Me.COMM_WINDOWS
        '
        'C1LinkHelpe
        '
        Me.C1LinkHelpe.Command = Me.COMM_HELP
        '
        'StatusBarF
        '
        Me.StatusBarF.Location = New System.Drawing.Point(0, 473)
        Me.StatusBarF.Name = "StatusBarF"
        Me.StatusBarF.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.SqlServer, Me.UserName, Me.LoginTime, Me.GridInfo})
        Me.StatusBarF.ShowPanels = True
        Me.StatusBarF.Size = New System.Drawing.Size(701, 22)
        Me.StatusBarF.TabIndex = 4
        '
        'SqlServer
        '
        Me.SqlServer.Text = "SqlServerName"
        Me.SqlServer.Width = 150
        '
        'UserName
        '
        Me.UserName.Text = "UserName"
        Me.UserName.Width = 150
        '
        'LoginTime
        '
        Me.LoginTime.Text = "LoginTime"
        Me.LoginTime.Width = 200
        '
        'GridInfo
        '
        Me.GridInfo.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.GridInfo.Text = "Row/Rows"
        Me.GridInfo.Width = 185
        '
        'TabControlF
        '
        Me.TabControlF.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.TabControlF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlF.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.TabControlF.HotTrack = True
        Me.TabControlF.IDEPixelBorder = False
        Me.TabControlF.ImageList = Me.ImageListTab
        Me.TabControlF.Location = New System.Drawing.Point(0, 43)
        Me.TabControlF.Name = "TabControlF"
        Me.TabControlF.SelectedIndex = 0
        Me.TabControlF.SelectedTab = Me.TabPageManual
        Me.TabControlF.Size = New System.Drawing.Size(701, 430)
        Me.TabControlF.TabIndex = 7
        Me.TabControlF.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.TabPageManual, Me.TabPageMaterial, Me.TabPageAssort, Me.TabPageMachine, Me.TabPageSemi, Me.TabPageChapter, Me.TabPageFee})
        '
        'ImageListTab
        '
        Me.ImageListTab.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListTab.ImageStream = CType(resources.GetObject("ImageListTab.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListTab.TransparentColor = System.Drawing.Color.Red
        '
        'TabPageManual
        '
        Me.TabPageManual.ImageIndex = 0
        Me.TabPageManual.Location = New System.Drawing.Point(0, 0)
        Me.TabPageManual.Name = "TabPageManual"
        Me.TabPageManual.Size = New System.Drawing.Size(701, 405)
        Me.TabPageManual.TabIndex = 0
        Me.TabPageManual.Title = "人工"
        '
        'TabPageMaterial
        '
        Me.TabPageMaterial.ImageIndex = 1
        Me.TabPageMaterial.Location = New System.Drawing.Point(0, 0)
        Me.TabPageMaterial.Name = "TabPageMaterial"
        Me.TabPageMaterial.Selected = False
        Me.TabPageMaterial.Size = New System.Drawing.Size(701, 405)
        Me.TabPageMaterial.TabIndex = 1
        Me.TabPageMaterial.Title = "材料  "
        '
        'TabPageAssort
        '
        Me.TabPageAssort.ImageIndex = 2
        Me.TabPageAssort.Location = New System.Drawing.Point(0, 0)
        Me.TabPageAssort.Name = "TabPageAssort"
        Me.TabPageAssort.Selected = False
        Me.TabPageAssort.Size = New System.Drawing.Size(701, 405)
        Me.TabPageAssort.TabIndex = 2
        Me.TabPageAssort.Title = "配合比"
        '
        'TabPageMachine
        '
        Me.TabPageMachine.ImageIndex = 3
        Me.TabPageMachine.Location = New System.Drawing.Point(0, 0)
        Me.TabPageMachine.Name = "TabPageMachine"
        Me.TabPageMachine.Selected = False
        Me.TabPageMachine.Size = New System.Drawing.Size(701, 405)
        Me.TabPageMachine.TabIndex = 3
        Me.TabPageMachine.Title = "机械"
        '
        'TabPageSemi
        '
        Me.TabPageSemi.ImageIndex = 4
        Me.TabPageSemi.Location = New System.Drawing.Point(0, 0)
        Me.TabPageSemi.Name = "TabPageSemi"
        Me.TabPageSemi.Selected = False
        Me.TabPageSemi.Size = New System.Drawing.Size(701, 405)
        Me.TabPageSemi.TabIndex = 4
        Me.TabPageSemi.Title = "其它项"
        '
        'TabPageChapter
        '
        Me.TabPageChapter.ImageIndex = 5
        Me.TabPageChapter.Location = New System.Drawing.Point(0, 0)
        Me.TabPageChapter.Name = "TabPageChapter"
        Me.TabPageChapter.Selected = False
        Me.TabPageChapter.Size = New System.Drawing.Size(701, 405)
        Me.TabPageChapter.TabIndex = 5
        Me.TabPageChapter.Title = "定额维护"
        '
        'TabPageFee
        '
        Me.TabPageFee.ImageIndex = 6
        Me.TabPageFee.Location = New System.Drawing.Point(0, 0)
        Me.TabPageFee.Name = "TabPageFee"
        Me.TabPageFee.Selected = False
        Me.TabPageFee.Size = New System.Drawing.Size(701, 405)
        Me.TabPageFee.TabIndex = 6
        Me.TabPageFee.Title = "费率模板"
        '
        'FormFoundation
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(701, 495)
        Me.Controls.Add(Me.TabControlF)
        Me.Controls.Add(Me.StatusBarF)
        Me.Controls.Add(Me.C1ToolBarF)
        Me.Controls.Add(Me.C1MenuFoundation)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(600, 480)
        Me.Name = "FormFoundation"
        Me.Text = "恒川定额管理平台"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.C1CommandHolderF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SqlServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoginTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
