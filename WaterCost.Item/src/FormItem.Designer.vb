Partial Class FormItem
    Inherits WaterCost.Win.InheritsForms

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        Catch ex As Exception

        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents C1HolderItemChild As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents COMM_FILE_MAIN As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1MainMenuItem As C1.Win.C1Command.C1MainMenu
    Friend WithEvents C1LinkClose As C1.Win.C1Command.C1CommandLink
    Friend WithEvents PageAppend As Crownwood.Magic.Controls.TabPage
    Friend WithEvents COMM_FILE_CLOSE As C1.Win.C1Command.C1Command
    Friend WithEvents PagePrice As Crownwood.Magic.Controls.TabPage
    Friend WithEvents C1LinkFile As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_FILE_USERS As C1.Win.C1Command.C1Command
    Friend WithEvents PageAssort As Crownwood.Magic.Controls.TabPage
    Friend WithEvents C1LinkItemUsers As C1.Win.C1Command.C1CommandLink
    Friend WithEvents TabControlItem As Crownwood.Magic.Controls.TabControl
    Friend WithEvents PageManual As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageMaterial As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageMachine As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageAllTotal As Crownwood.Magic.Controls.TabPage
    Friend WithEvents ImageListItem As System.Windows.Forms.ImageList
    Friend WithEvents C1LinkView As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_VIEW As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_VIEW_REFRESH As C1.Win.C1Command.C1Command
    Friend WithEvents C1LinkRefresh As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1LinkSaveAs As C1.Win.C1Command.C1CommandLink
    Friend WithEvents AxWebBrowser1 As AxSHDocVw.AxWebBrowser
    Friend WithEvents COMM_FILE_SAVEAS As C1.Win.C1Command.C1Command
    Friend WithEvents PagePriceFee As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageSemiPrice As Crownwood.Magic.Controls.TabPage
    Friend WithEvents COMM_TOOL As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_TOOL_ITEMUSER As C1.Win.C1Command.C1Command
    Friend WithEvents PageTimeManul As Crownwood.Magic.Controls.TabPage
    Friend WithEvents C1LinkTitle As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_TOOL_TITLE As C1.Win.C1Command.C1Command
    Friend WithEvents C1LinkCompute As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_COMPUTE_MAIN As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1LinkComputeOne As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_COMPUTE_ONE As C1.Win.C1Command.C1Command
    Friend WithEvents C1LinkComputeAll As C1.Win.C1Command.C1CommandLink
    Friend WithEvents COMM_COMPUTE_ALL As C1.Win.C1Command.C1Command
    Friend WithEvents PageProperty As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PageTalrelia As Crownwood.Magic.Controls.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel8 As System.Windows.Forms.LinkLabel
    Friend WithEvents PageGljSum As Crownwood.Magic.Controls.TabPage

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormItem))
        Me.C1MainMenuItem = New C1.Win.C1Command.C1MainMenu()
        Me.C1LinkFile = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_FILE_MAIN = New C1.Win.C1Command.C1CommandMenu()
        Me.C1LinkSaveAs = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_FILE_SAVEAS = New C1.Win.C1Command.C1Command()
        Me.C1LinkClose = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_FILE_CLOSE = New C1.Win.C1Command.C1Command()
        Me.C1LinkItemUsers = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_FILE_USERS = New C1.Win.C1Command.C1Command()
        Me.C1LinkCompute = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_COMPUTE_MAIN = New C1.Win.C1Command.C1CommandMenu()
        Me.C1LinkComputeOne = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_COMPUTE_ONE = New C1.Win.C1Command.C1Command()
        Me.C1LinkComputeAll = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_COMPUTE_ALL = New C1.Win.C1Command.C1Command()
        Me.C1LinkView = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_VIEW = New C1.Win.C1Command.C1CommandMenu()
        Me.C1LinkTitle = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_TOOL_TITLE = New C1.Win.C1Command.C1Command()
        Me.C1LinkRefresh = New C1.Win.C1Command.C1CommandLink()
        Me.COMM_VIEW_REFRESH = New C1.Win.C1Command.C1Command()
        Me.COMM_TOOL = New C1.Win.C1Command.C1CommandMenu()
        Me.COMM_TOOL_ITEMUSER = New C1.Win.C1Command.C1Command()
        Me.C1HolderItemChild = New C1.Win.C1Command.C1CommandHolder()
        Me.ImageListItem = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControlItem = New Crownwood.Magic.Controls.TabControl()
        Me.PageProperty = New Crownwood.Magic.Controls.TabPage()
        Me.PagePriceFee = New Crownwood.Magic.Controls.TabPage()
        Me.PageManual = New Crownwood.Magic.Controls.TabPage()
        Me.PageMaterial = New Crownwood.Magic.Controls.TabPage()
        Me.PageAssort = New Crownwood.Magic.Controls.TabPage()
        Me.PageMachine = New Crownwood.Magic.Controls.TabPage()
        Me.PageAppend = New Crownwood.Magic.Controls.TabPage()
        Me.PageSemiPrice = New Crownwood.Magic.Controls.TabPage()
        Me.PagePrice = New Crownwood.Magic.Controls.TabPage()
        Me.PageTimeManul = New Crownwood.Magic.Controls.TabPage()
        Me.PageAllTotal = New Crownwood.Magic.Controls.TabPage()
        Me.PageTalrelia = New Crownwood.Magic.Controls.TabPage()
        Me.AxWebBrowser1 = New AxSHDocVw.AxWebBrowser()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LinkLabel8 = New System.Windows.Forms.LinkLabel()
        Me.PageGljSum = New Crownwood.Magic.Controls.TabPage()
        CType(Me.C1HolderItemChild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageTalrelia.SuspendLayout()
        CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1MainMenuItem
        '
        Me.C1MainMenuItem.CommandHolder = Nothing
        Me.C1MainMenuItem.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkFile, Me.C1LinkCompute, Me.C1LinkView})
        Me.C1MainMenuItem.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1MainMenuItem.Location = New System.Drawing.Point(0, 0)
        Me.C1MainMenuItem.Name = "C1MainMenuItem"
        Me.C1MainMenuItem.Size = New System.Drawing.Size(856, 19)
        Me.C1MainMenuItem.Text = "常用"
        '
        'C1LinkFile
        '
        Me.C1LinkFile.Command = Me.COMM_FILE_MAIN
        Me.C1LinkFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'COMM_FILE_MAIN
        '
        Me.COMM_FILE_MAIN.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkSaveAs, Me.C1LinkClose, Me.C1LinkItemUsers})
        Me.COMM_FILE_MAIN.Name = "COMM_FILE_MAIN"
        Me.COMM_FILE_MAIN.Text = "项目(&F)"
        '
        'C1LinkSaveAs
        '
        Me.C1LinkSaveAs.Command = Me.COMM_FILE_SAVEAS
        Me.C1LinkSaveAs.MergeOrder = 2
        '
        'COMM_FILE_SAVEAS
        '
        Me.COMM_FILE_SAVEAS.Name = "COMM_FILE_SAVEAS"
        Me.COMM_FILE_SAVEAS.Text = "另存为(&S)..."
        Me.COMM_FILE_SAVEAS.ToolTipText = "另存为"
        '
        'C1LinkClose
        '
        Me.C1LinkClose.Command = Me.COMM_FILE_CLOSE
        Me.C1LinkClose.Delimiter = True
        Me.C1LinkClose.MergeOrder = 4
        '
        'COMM_FILE_CLOSE
        '
        Me.COMM_FILE_CLOSE.Name = "COMM_FILE_CLOSE"
        Me.COMM_FILE_CLOSE.Shortcut = System.Windows.Forms.Shortcut.CtrlW
        Me.COMM_FILE_CLOSE.Text = "关闭(&C)"
        '
        'C1LinkItemUsers
        '
        Me.C1LinkItemUsers.Command = Me.COMM_FILE_USERS
        Me.C1LinkItemUsers.MergeOrder = 5
        '
        'COMM_FILE_USERS
        '
        Me.COMM_FILE_USERS.Name = "COMM_FILE_USERS"
        Me.COMM_FILE_USERS.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.COMM_FILE_USERS.Text = "当前项目用户(&U)..."
        '
        'C1LinkCompute
        '
        Me.C1LinkCompute.Command = Me.COMM_COMPUTE_MAIN
        '
        'COMM_COMPUTE_MAIN
        '
        Me.COMM_COMPUTE_MAIN.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkComputeOne, Me.C1LinkComputeAll})
        Me.COMM_COMPUTE_MAIN.Name = "COMM_COMPUTE_MAIN"
        Me.COMM_COMPUTE_MAIN.Text = "计算(&C)"
        '
        'C1LinkComputeOne
        '
        Me.C1LinkComputeOne.Command = Me.COMM_COMPUTE_ONE
        '
        'COMM_COMPUTE_ONE
        '
        Me.COMM_COMPUTE_ONE.ImageIndex = 31
        Me.COMM_COMPUTE_ONE.Name = "COMM_COMPUTE_ONE"
        Me.COMM_COMPUTE_ONE.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.COMM_COMPUTE_ONE.Text = "计算当前项(&O)"
        Me.COMM_COMPUTE_ONE.ToolTipText = "重新计算当前项"
        '
        'C1LinkComputeAll
        '
        Me.C1LinkComputeAll.Command = Me.COMM_COMPUTE_ALL
        '
        'COMM_COMPUTE_ALL
        '
        Me.COMM_COMPUTE_ALL.ImageIndex = 32
        Me.COMM_COMPUTE_ALL.Name = "COMM_COMPUTE_ALL"
        Me.COMM_COMPUTE_ALL.Shortcut = System.Windows.Forms.Shortcut.F7
        Me.COMM_COMPUTE_ALL.Text = "全部计算(&A)"
        Me.COMM_COMPUTE_ALL.ToolTipText = "全部重新计算"
        '
        'C1LinkView
        '
        Me.C1LinkView.Command = Me.COMM_VIEW
        Me.C1LinkView.MergeOrder = 2
        Me.C1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'COMM_VIEW
        '
        Me.COMM_VIEW.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1LinkTitle, Me.C1LinkRefresh})
        Me.COMM_VIEW.Name = "COMM_VIEW"
        Me.COMM_VIEW.Text = "视图(&V)"
        '
        'C1LinkTitle
        '
        Me.C1LinkTitle.Command = Me.COMM_TOOL_TITLE
        Me.C1LinkTitle.MergeOrder = 2
        '
        'COMM_TOOL_TITLE
        '
        Me.COMM_TOOL_TITLE.Name = "COMM_TOOL_TITLE"
        Me.COMM_TOOL_TITLE.Text = "标题栏(&B)"
        Me.COMM_TOOL_TITLE.Visible = False
        '
        'C1LinkRefresh
        '
        Me.C1LinkRefresh.Command = Me.COMM_VIEW_REFRESH
        Me.C1LinkRefresh.Delimiter = True
        Me.C1LinkRefresh.MergeOrder = 3
        '
        'COMM_VIEW_REFRESH
        '
        Me.COMM_VIEW_REFRESH.ImageIndex = 7
        Me.COMM_VIEW_REFRESH.Name = "COMM_VIEW_REFRESH"
        Me.COMM_VIEW_REFRESH.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.COMM_VIEW_REFRESH.Text = "刷新"
        Me.COMM_VIEW_REFRESH.ToolTipText = "刷新当前项"
        '
        'COMM_TOOL
        '
        Me.COMM_TOOL.Name = "COMM_TOOL"
        Me.COMM_TOOL.Text = "工具"
        '
        'COMM_TOOL_ITEMUSER
        '
        Me.COMM_TOOL_ITEMUSER.Name = "COMM_TOOL_ITEMUSER"
        Me.COMM_TOOL_ITEMUSER.Text = "项目用户管理"
        '
        'C1HolderItemChild
        '
        Me.C1HolderItemChild.Commands.Add(Me.COMM_FILE_MAIN)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_FILE_CLOSE)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_FILE_USERS)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_VIEW)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_VIEW_REFRESH)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_FILE_SAVEAS)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_TOOL)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_TOOL_ITEMUSER)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_TOOL_TITLE)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_COMPUTE_MAIN)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_COMPUTE_ONE)
        Me.C1HolderItemChild.Commands.Add(Me.COMM_COMPUTE_ALL)
        Me.C1HolderItemChild.ImageList = Me.ImageListItem
        Me.C1HolderItemChild.Owner = Me
        Me.C1HolderItemChild.SmoothImages = False
        Me.C1HolderItemChild.StateUpdateOnIdle = False
        '
        'ImageListItem
        '
        Me.ImageListItem.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListItem.ImageStream = CType(resources.GetObject("ImageListItem.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListItem.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabControlItem
        '
        Me.TabControlItem.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.TabControlItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlItem.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways
        Me.TabControlItem.IDEPixelBorder = False
        Me.TabControlItem.Location = New System.Drawing.Point(0, 19)
        Me.TabControlItem.Name = "TabControlItem"
        Me.TabControlItem.SelectedIndex = 10
        Me.TabControlItem.SelectedTab = Me.PageGljSum
        Me.TabControlItem.ShowClose = False
        Me.TabControlItem.Size = New System.Drawing.Size(856, 507)
        Me.TabControlItem.TabIndex = 1
        Me.TabControlItem.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageProperty, Me.PagePriceFee, Me.PageManual, Me.PageMaterial, Me.PageAssort, Me.PageMachine, Me.PageAppend, Me.PageSemiPrice, Me.PagePrice, Me.PageTimeManul, Me.PageGljSum, Me.PageAllTotal, Me.PageTalrelia})
        '
        'PageProperty
        '
        Me.PageProperty.Location = New System.Drawing.Point(0, 0)
        Me.PageProperty.Name = "PageProperty"
        Me.PageProperty.Selected = False
        Me.PageProperty.Size = New System.Drawing.Size(856, 482)
        Me.PageProperty.TabIndex = 13
        Me.PageProperty.Title = "项目属性"
        '
        'PagePriceFee
        '
        Me.PagePriceFee.Location = New System.Drawing.Point(0, 0)
        Me.PagePriceFee.Name = "PagePriceFee"
        Me.PagePriceFee.Selected = False
        Me.PagePriceFee.Size = New System.Drawing.Size(856, 482)
        Me.PagePriceFee.TabIndex = 5
        Me.PagePriceFee.Title = "取费管理"
        '
        'PageManual
        '
        Me.PageManual.Location = New System.Drawing.Point(0, 0)
        Me.PageManual.Name = "PageManual"
        Me.PageManual.Selected = False
        Me.PageManual.Size = New System.Drawing.Size(856, 482)
        Me.PageManual.TabIndex = 0
        Me.PageManual.Title = "人工单价"
        '
        'PageMaterial
        '
        Me.PageMaterial.Location = New System.Drawing.Point(0, 0)
        Me.PageMaterial.Name = "PageMaterial"
        Me.PageMaterial.Selected = False
        Me.PageMaterial.Size = New System.Drawing.Size(856, 482)
        Me.PageMaterial.TabIndex = 1
        Me.PageMaterial.Title = "材料单价"
        '
        'PageAssort
        '
        Me.PageAssort.Location = New System.Drawing.Point(0, 0)
        Me.PageAssort.Name = "PageAssort"
        Me.PageAssort.Selected = False
        Me.PageAssort.Size = New System.Drawing.Size(856, 482)
        Me.PageAssort.TabIndex = 2
        Me.PageAssort.Title = "配合比单价"
        '
        'PageMachine
        '
        Me.PageMachine.Location = New System.Drawing.Point(0, 0)
        Me.PageMachine.Name = "PageMachine"
        Me.PageMachine.Selected = False
        Me.PageMachine.Size = New System.Drawing.Size(856, 482)
        Me.PageMachine.TabIndex = 3
        Me.PageMachine.Title = "机械单价"
        '
        'PageAppend
        '
        Me.PageAppend.Location = New System.Drawing.Point(0, 0)
        Me.PageAppend.Name = "PageAppend"
        Me.PageAppend.Selected = False
        Me.PageAppend.Size = New System.Drawing.Size(856, 482)
        Me.PageAppend.TabIndex = 11
        Me.PageAppend.Title = "补充定额"
        '
        'PageSemiPrice
        '
        Me.PageSemiPrice.Location = New System.Drawing.Point(0, 0)
        Me.PageSemiPrice.Name = "PageSemiPrice"
        Me.PageSemiPrice.Selected = False
        Me.PageSemiPrice.Size = New System.Drawing.Size(856, 482)
        Me.PageSemiPrice.TabIndex = 10
        Me.PageSemiPrice.Title = "中间单价"
        '
        'PagePrice
        '
        Me.PagePrice.Location = New System.Drawing.Point(0, 0)
        Me.PagePrice.Name = "PagePrice"
        Me.PagePrice.Selected = False
        Me.PagePrice.Size = New System.Drawing.Size(856, 482)
        Me.PagePrice.TabIndex = 6
        Me.PagePrice.Title = "工程量清单"
        '
        'PageTimeManul
        '
        Me.PageTimeManul.Location = New System.Drawing.Point(0, 0)
        Me.PageTimeManul.Name = "PageTimeManul"
        Me.PageTimeManul.Selected = False
        Me.PageTimeManul.Size = New System.Drawing.Size(856, 482)
        Me.PageTimeManul.TabIndex = 12
        Me.PageTimeManul.Title = "计日工单价"
        '
        'PageAllTotal
        '
        Me.PageAllTotal.Location = New System.Drawing.Point(0, 0)
        Me.PageAllTotal.Name = "PageAllTotal"
        Me.PageAllTotal.Selected = False
        Me.PageAllTotal.Size = New System.Drawing.Size(856, 482)
        Me.PageAllTotal.TabIndex = 9
        Me.PageAllTotal.Title = "报表管理"
        '
        'PageTalrelia
        '
        Me.PageTalrelia.Controls.Add(Me.AxWebBrowser1)
        Me.PageTalrelia.Controls.Add(Me.Panel1)
        Me.PageTalrelia.Location = New System.Drawing.Point(0, 0)
        Me.PageTalrelia.Name = "PageTalrelia"
        Me.PageTalrelia.Selected = False
        Me.PageTalrelia.Size = New System.Drawing.Size(856, 482)
        Me.PageTalrelia.TabIndex = 14
        Me.PageTalrelia.Title = "关于远帆"
        '
        'AxWebBrowser1
        '
        Me.AxWebBrowser1.ContainingControl = Me
        Me.AxWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AxWebBrowser1.Enabled = True
        Me.AxWebBrowser1.Location = New System.Drawing.Point(0, 31)
        Me.AxWebBrowser1.OcxState = CType(resources.GetObject("AxWebBrowser1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxWebBrowser1.Size = New System.Drawing.Size(856, 451)
        Me.AxWebBrowser1.TabIndex = 11
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.LinkLabel8)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(856, 31)
        Me.Panel1.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(128, 20)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "访问远帆公司主页："
        '
        'LinkLabel8
        '
        Me.LinkLabel8.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel8.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkLabel8.LinkVisited = True
        Me.LinkLabel8.Location = New System.Drawing.Point(160, 8)
        Me.LinkLabel8.Name = "LinkLabel8"
        Me.LinkLabel8.Size = New System.Drawing.Size(144, 20)
        Me.LinkLabel8.TabIndex = 4
        Me.LinkLabel8.TabStop = True
        Me.LinkLabel8.Text = "http://www.vendor.example"
        Me.LinkLabel8.VisitedLinkColor = System.Drawing.Color.Red
        '
        'PageGljSum
        '
        Me.PageGljSum.Location = New System.Drawing.Point(0, 0)
        Me.PageGljSum.Name = "PageGljSum"
        Me.PageGljSum.Size = New System.Drawing.Size(856, 482)
        Me.PageGljSum.TabIndex = 15
        Me.PageGljSum.Title = "工料机汇总"
        '
        'FormItem
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(856, 526)
        Me.Controls.Add(Me.TabControlItem)
        Me.Controls.Add(Me.C1MainMenuItem)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormItem"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.C1HolderItemChild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageTalrelia.ResumeLayout(False)
        CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
