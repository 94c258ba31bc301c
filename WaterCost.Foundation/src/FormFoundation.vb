' Main window of the editor. It builds seven page controllers into tab pages and creates three
' command groups (tree, grid and detail), then routes each command click to the page on the
' selected tab. Selecting a tab caches that page's grid, tree and detail editor interfaces in
' fields, and every command handler works through those fields after committing pending cell
' edits. One ration sort is open at a time, held in m_RationId with Integer -1 meaning none;
' opening one calls Open on the page controllers and looks up its row for the caption. Enabled,
' visible and checked states of the commands are recomputed in one state-query handler that runs
' on idle.
Imports WaterCost.Module
Imports WaterCost.Win

Public Class FormFoundation
    Inherits InheritsForms

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Builds all pages and commands, then shows and activates the form before closing the splash
    ''' screen. With autoOpen the open dialog runs at once; it is called with Nothing for sender and
    ''' arguments, and that handler reads neither.
    ''' </summary>
    Public Sub New(ByVal autoOpen As Boolean, ByVal splash As FSplashScreen)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Call SpecialInitial()
        Me.Show()
        Me.Activate()

        splash.Close()

        If autoOpen Then
            COMM_RATION_OPEN_Click(Nothing, Nothing)
        End If

    End Sub

#End Region
#Region "Declares"
    ''' <summary>
    ''' Set by the tab-selection handler from the selected page's first control, and Nothing when
    ''' that control lacks the interface. The state-query handler switches off each toolbar group
    ''' whose interface is Nothing.
    ''' </summary>
    Dim m_IGrid As IPageGridEditor 'grid page interface
    Dim m_ITree As IPageTreeEditor 'tree page interface
    Dim m_IDetail As IPageDetailEditor ' detail page interface
    Public m_AddDetailDlg As InsertDetailDlg
    Dim m_RationSort As RationSort
    ''' <summary>
    ''' Id of the open ration sort, or a boxed Integer -1 when none is open. Tests use Equals, so
    ''' only an Integer -1 counts as closed. The id is matched against column 0 of the ration sort
    ''' rows.
    ''' </summary>
    Dim m_RationId As Object
    ''' <summary>
    ''' Copy buffer for detail rows; OpenRationSort empties it whenever a different id is opened or
    ''' the ration sort is closed.
    ''' </summary>
    Dim m_Clip As ClipDataRow

    ''' <summary>
    ''' Row of the open ration sort in m_RationSort's table. It is Shared, so a single value serves
    ''' every instance of this form. Column 2 supplies the name used by the caption and RationName.
    ''' </summary>
    Public Shared m_CurrentRow As DataRow

    ''' <summary>
    ''' Fixed order: Manual, Material, Assort, Machine, Semi, Chapter, Fee. The window-menu popup
    ''' pairs its first links with these pages by position.
    ''' </summary>
    Dim Pages() As Crownwood.Magic.Controls.TabPage

    ''' <summary>
    ''' Ten level commands; the entry at index i sets the tree's show level to i, and its text comes
    ''' from entry i of the TREE_LEVEL resource.
    ''' </summary>
    Friend COMM_SHOWLEVLE() As C1.Win.C1Command.C1Command

#End Region
#Region "Special Initial"
    ''' <summary>
    ''' Order matters here. Controllers and tab pages come first, then all commands, then the ration
    ''' sort list and clipboard. Only after that does each page controller receive this form, so
    ''' every field it may reach on the form is already set. The tab control starts hidden because
    ''' no ration sort is open yet.
    ''' </summary>
    Private Sub SpecialInitial()
        'copy from winutility
        If Setting.UITheme = UIConfig.UIThemeEnum.VisualStudio2005 Then
            WinUtility.ChangeUI(Me)
        End If
        Call InitilaPages()
        Call InitialTreeToolBar()
        Call InitialGridToolBar()
        Call InitialDetailToolBar()
        m_RationSort = New RationSort
        m_Clip = New ClipDataRow
        ' Integer -1 means nothing is open. While it holds, the state-query handler disables the
        ' tree, grid and detail groups and the close command.
        m_RationId = -1

        m_ManualCtr.SpecialInitial(Me)
        m_MaterialCtr.SpecialInitial(Me)
        m_AssortCtr.SpecialInitial(Me)
        m_MachineCtr.SpecialInitial(Me)
        m_SemiCtr.SpecialInitial(Me)
        m_RationChapterCtr.SpecialInitial(Me)
        m_FetchFeeCtr.SpecialInitial(Me)

        Me.TabControlF.Visible = False

        ' The status bar shows server, user and login time, each prefixed by a localized label
        ' from Resource.
        SqlServer.Text = Resource.Items("STATUS_SERVER") + FoundationConnstr.SqlServName
        UserName.Text = Resource.Items("STATUS_USER") + FoundationConnstr.UserName
        LoginTime.Text = Resource.Items("STATUS_TIME") + Date.Now.ToString

        ' Only the close command has a state-query handler. With StateUpdateOnIdle set, that
        ' handler runs at idle time and updates the tree, grid and detail commands as well as its
        ' own state.
        AddHandler COMM_RATION_CLOSE.CommandStateQuery, AddressOf FCommandStateQuery
        C1CommandHolderF.StateUpdateOnIdle = True

        Call SetCaption()

    End Sub

#End Region

    Friend WithEvents m_ManualCtr As ManualCtr
    Friend WithEvents m_MaterialCtr As MaterialCtr
    Friend WithEvents m_SemiCtr As SemiCtr
    Friend WithEvents m_AssortCtr As AssortCtr
    Friend WithEvents m_MachineCtr As MachineCtr
    Friend WithEvents m_FetchFeeCtr As FetchFeeCtr
    Friend WithEvents m_RationChapterCtr As RationChapterCtr

#Region "InitialPages"
    ''' <summary>
    ''' Creates the seven page controllers and docks each to fill its tab page at 701 by 405, with
    ''' tree-id matching and the unsorted-only filter off. It then records the tab pages in Pages.
    ''' </summary>
    Private Sub InitilaPages()
        m_ManualCtr = New ManualCtr
        m_MaterialCtr = New MaterialCtr
        m_AssortCtr = New AssortCtr
        m_MachineCtr = New MachineCtr
        m_SemiCtr = New SemiCtr
        m_RationChapterCtr = New RationChapterCtr
        m_FetchFeeCtr = New FetchFeeCtr

        '
        '       m_ManualCtr
        '
        Me.m_ManualCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_ManualCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_ManualCtr.MatchTreeId = False
        Me.m_ManualCtr.Name = "m_ManualCtr"
        Me.m_ManualCtr.OnlyNotSort = False
        Me.m_ManualCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_ManualCtr.TabIndex = 0
        '
        '     m_MaterialCtr
        '
        Me.m_MaterialCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_MaterialCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_MaterialCtr.MatchTreeId = False
        Me.m_MaterialCtr.Name = "m_MaterialCtr"
        Me.m_MaterialCtr.OnlyNotSort = False
        Me.m_MaterialCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_MaterialCtr.TabIndex = 0
        '
        '     m_AssortCtr
        '
        Me.m_AssortCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_AssortCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_AssortCtr.MatchTreeId = False
        Me.m_AssortCtr.Name = "m_AssortCtr"
        Me.m_AssortCtr.OnlyNotSort = False
        Me.m_AssortCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_AssortCtr.TabIndex = 0
        '
        '     m_MachineCtr
        '
        Me.m_MachineCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_MachineCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_MachineCtr.MatchTreeId = False
        Me.m_MachineCtr.Name = "m_MachineCtr"
        Me.m_MachineCtr.OnlyNotSort = False
        Me.m_MachineCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_MachineCtr.TabIndex = 0

        '
        '     m_SemiCtr
        '
        Me.m_SemiCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_SemiCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_SemiCtr.MatchTreeId = False
        Me.m_SemiCtr.Name = "m_SemiCtr"
        Me.m_SemiCtr.OnlyNotSort = False
        Me.m_SemiCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_SemiCtr.TabIndex = 0
        '
        '     m_RationChapterCtr
        '
        Me.m_RationChapterCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_RationChapterCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_RationChapterCtr.MatchTreeId = False
        Me.m_RationChapterCtr.Name = "m_RationChapterCtr"
        Me.m_RationChapterCtr.OnlyNotSort = False
        Me.m_RationChapterCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_RationChapterCtr.TabIndex = 0

        '
        '     m_FetchFeeCtr
        '
        Me.m_FetchFeeCtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_FetchFeeCtr.Location = New System.Drawing.Point(0, 0)
        Me.m_FetchFeeCtr.MatchTreeId = False
        Me.m_FetchFeeCtr.Name = "m_FetchFeeCtr"
        Me.m_FetchFeeCtr.OnlyNotSort = False
        Me.m_FetchFeeCtr.Size = New System.Drawing.Size(701, 405)
        Me.m_FetchFeeCtr.TabIndex = 0

        Me.TabPageManual.Controls.Add(Me.m_ManualCtr)
        Me.TabPageMaterial.Controls.Add(Me.m_MaterialCtr)
        Me.TabPageAssort.Controls.Add(Me.m_AssortCtr)
        Me.TabPageMachine.Controls.Add(Me.m_MachineCtr)
        Me.TabPageSemi.Controls.Add(Me.m_SemiCtr)
        Me.TabPageChapter.Controls.Add(Me.m_RationChapterCtr)
        Me.TabPageFee.Controls.Add(Me.m_FetchFeeCtr)


        ' Pages keeps every tab page so OpenRationSort can re-add them all after clearing the tab
        ' control, and ShowPage can bring back a page whose tab was closed.
        Pages = New Crownwood.Magic.Controls.TabPage() {Me.TabPageManual, Me.TabPageMaterial, Me.TabPageAssort, _
            Me.TabPageMachine, Me.TabPageSemi, Me.TabPageChapter, Me.TabPageFee}
    End Sub

#End Region

#Region "Property"
    ''' <summary>
    ''' Returns the boxed id as stored, so callers see Integer -1 when nothing is open.
    ''' </summary>
    Public ReadOnly Property RationId() As Object
        Get
            Return m_RationId
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string when no ration sort row is current, otherwise column 2 of that row
    ''' as text.
    ''' </summary>
    Public ReadOnly Property RationName() As String
        Get
            If m_CurrentRow Is Nothing Then Return ""
            Return m_CurrentRow(2).ToString
        End Get
    End Property
#End Region
#Region "Desinner Codes"
    Friend WithEvents COMM_INSERT_SUB As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_INSERT_BROTHER As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MOVELEFT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MOVERIGHT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MOVEUP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MOVEDOWN As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DELETE_NODE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_INSERT_BROTHERFIRST As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_INSERT_SUBFIRST As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_TREELEVEL As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_LOCKDRAG As C1.Win.C1Command.C1Command

#End Region
#Region "广联达 style tree tool bar"
    ''' <summary>
    ''' Creates the tree commands, registers them with the command holder and sets their image
    ''' indices and captions. TREE_LEVEL is split on '|' and must yield at least ten entries, one
    ''' per level command. Each level command gets the shared level click handler and a link under
    ''' the expand-tree menu, so menu position i is level i.
    ''' </summary>
    Private Sub InitialTreeToolBar()
        COMM_INSERT_SUB = New C1.Win.C1Command.C1Command
        COMM_INSERT_BROTHER = New C1.Win.C1Command.C1Command
        COMM_INSERT_SUBFIRST = New C1.Win.C1Command.C1Command
        COMM_INSERT_BROTHERFIRST = New C1.Win.C1Command.C1Command
        COMM_MOVELEFT = New C1.Win.C1Command.C1Command
        COMM_MOVERIGHT = New C1.Win.C1Command.C1Command
        COMM_MOVEUP = New C1.Win.C1Command.C1Command
        COMM_MOVEDOWN = New C1.Win.C1Command.C1Command
        COMM_DELETE_NODE = New C1.Win.C1Command.C1Command
        COMM_LOCKDRAG = New C1.Win.C1Command.C1Command

        COMM_TREELEVEL = New C1.Win.C1Command.C1CommandMenu
        COMM_SHOWLEVLE = New C1.Win.C1Command.C1Command() {New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command, _
            New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command, _
            New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command, _
            New C1.Win.C1Command.C1Command, New C1.Win.C1Command.C1Command}
        Dim textLevel As String()
        Dim i As Integer
        Dim li As C1.Win.C1Command.C1CommandLink
        With C1CommandHolderF
            .Commands.Add(COMM_INSERT_SUB)
            .Commands.Add(COMM_INSERT_SUBFIRST)
            .Commands.Add(COMM_INSERT_BROTHER)
            .Commands.Add(COMM_INSERT_BROTHERFIRST)
            .Commands.Add(COMM_MOVELEFT)
            .Commands.Add(COMM_MOVERIGHT)
            .Commands.Add(COMM_MOVEUP)
            .Commands.Add(COMM_MOVEDOWN)
            .Commands.Add(COMM_DELETE_NODE)
            .Commands.Add(COMM_LOCKDRAG)
            .Commands.Add(COMM_TREELEVEL)

            COMM_INSERT_SUB.ImageIndex = 4
            COMM_INSERT_SUB.Text = "下级末尾插入"
            COMM_INSERT_SUBFIRST.ImageIndex = 5
            COMM_INSERT_SUBFIRST.Text = "下级开始插入"

            COMM_INSERT_BROTHER.ImageIndex = 6
            COMM_INSERT_BROTHER.Text = "本级末尾插入"

            COMM_INSERT_BROTHERFIRST.ImageIndex = 7
            COMM_INSERT_BROTHERFIRST.Text = "本级之后插入"

            COMM_DELETE_NODE.ImageIndex = 8
            COMM_DELETE_NODE.Text = "删除节点"
            COMM_MOVELEFT.ImageIndex = 9
            COMM_MOVELEFT.Text = "升级"
            COMM_MOVERIGHT.ImageIndex = 10
            COMM_MOVERIGHT.Text = "降级"
            COMM_MOVEUP.ImageIndex = 11
            COMM_MOVEUP.Text = "上移"
            COMM_MOVEDOWN.ImageIndex = 12
            COMM_MOVEDOWN.Text = "下移"

            COMM_LOCKDRAG.ImageIndex = 18
            COMM_LOCKDRAG.Text = "拖动节点"

            COMM_TREELEVEL.ImageIndex = 13
            COMM_TREELEVEL.Text = "展开树"

            textLevel = Resource.Items("TREE_LEVEL", "|"c)
            For i = 0 To COMM_SHOWLEVLE.Length - 1
                .Commands.Add(COMM_SHOWLEVLE(i))
                COMM_SHOWLEVLE(i).Text = textLevel(i)
                AddHandler COMM_SHOWLEVLE(i).Click, AddressOf COMM_SHOWLEVEL_Click
                li = New C1.Win.C1Command.C1CommandLink(COMM_SHOWLEVLE(i))
                COMM_TREELEVEL.CommandLinks.Add(li)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Each call builds a new toolbar of fresh links to the same tree commands, so every toolbar
    ''' built this way shows one shared command state. The delimiter on move-left separates the
    ''' insert and delete buttons from the move and drag buttons.
    ''' </summary>
    Public Function CreateTreeToolBar() As C1.Win.C1Command.C1ToolBar
        Dim ToolBar As New C1.Win.C1Command.C1ToolBar()
        Dim lInsertSub As New C1.Win.C1Command.C1CommandLink(COMM_INSERT_SUB)
        Dim lInsertBrother As New C1.Win.C1Command.C1CommandLink(COMM_INSERT_BROTHER)
        Dim lInsertSubF As New C1.Win.C1Command.C1CommandLink(COMM_INSERT_SUBFIRST)
        Dim lInsertBrotherF As New C1.Win.C1Command.C1CommandLink(COMM_INSERT_BROTHERFIRST)
        Dim lDeleteNode As New C1.Win.C1Command.C1CommandLink(COMM_DELETE_NODE)
        Dim lMoveLeft As New C1.Win.C1Command.C1CommandLink(COMM_MOVELEFT)
        Dim lMoveRight As New C1.Win.C1Command.C1CommandLink(COMM_MOVERIGHT)
        Dim lMoveUp As New C1.Win.C1Command.C1CommandLink(COMM_MOVEUP)
        Dim lMoveDown As New C1.Win.C1Command.C1CommandLink(COMM_MOVEDOWN)
        Dim lLockDrag As New C1.Win.C1Command.C1CommandLink(COMM_LOCKDRAG)
        Dim lTreeLevel As New C1.Win.C1Command.C1CommandLink(COMM_TREELEVEL)

        lMoveLeft.Delimiter = True

        ToolBar.SuspendLayout()
        ToolBar.CommandHolder = C1CommandHolderF
        ToolBar.CommandLinks.Add(lInsertSub)
        ToolBar.CommandLinks.Add(lInsertSubF)
        ToolBar.CommandLinks.Add(lInsertBrother)
        ToolBar.CommandLinks.Add(lInsertBrotherF)
        ToolBar.CommandLinks.Add(lDeleteNode)
        ToolBar.CommandLinks.Add(lMoveLeft)
        ToolBar.CommandLinks.Add(lMoveRight)
        ToolBar.CommandLinks.Add(lMoveUp)
        ToolBar.CommandLinks.Add(lMoveDown)
        ToolBar.CommandLinks.Add(lLockDrag)
        ToolBar.CommandLinks.Add(lTreeLevel)
        ToolBar.Dock = DockStyle.Top
        ToolBar.Movable = False
        ToolBar.Size = New System.Drawing.Size(500, 24)
        ToolBar.ResumeLayout(False)

        Return ToolBar
    End Function

    ''' <summary>
    ''' Enables or disables the whole tree group at once. Lock-drag's check mark follows the flag
    ''' too, so disabling the group also unchecks it.
    ''' </summary>
    Public Sub SetTreeToolBar(ByVal b As Boolean)
        COMM_INSERT_SUB.Enabled = b
        COMM_INSERT_SUBFIRST.Enabled = b
        COMM_INSERT_BROTHER.Enabled = b
        COMM_INSERT_BROTHERFIRST.Enabled = b
        COMM_DELETE_NODE.Enabled = b
        COMM_MOVELEFT.Enabled = b
        COMM_MOVERIGHT.Enabled = b
        COMM_MOVEUP.Enabled = b
        COMM_MOVEDOWN.Enabled = b
        COMM_LOCKDRAG.Enabled = b
        COMM_LOCKDRAG.Checked = b
        COMM_TREELEVEL.Enabled = b
    End Sub
    ''' <summary>
    ''' Shows or hides the tree commands together, including the expand-tree menu.
    ''' </summary>
    Public Sub SetTreeToolBarVisible(ByVal b As Boolean)
        COMM_INSERT_SUB.Visible = b
        COMM_INSERT_SUBFIRST.Visible = b
        COMM_INSERT_BROTHER.Visible = b
        COMM_INSERT_BROTHERFIRST.Visible = b
        COMM_DELETE_NODE.Visible = b
        COMM_MOVELEFT.Visible = b
        COMM_MOVERIGHT.Visible = b
        COMM_MOVEUP.Visible = b
        COMM_MOVEDOWN.Visible = b
        COMM_LOCKDRAG.Visible = b
        COMM_LOCKDRAG.Visible = b
        COMM_TREELEVEL.Visible = b
    End Sub

#End Region
#Region "Grid Tool Bar"
    Friend WithEvents COMM_INSERT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DELETE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_ONLYNOTSORT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_UNSORT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_MACHTREEID As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' The grid commands share image indices 0 and 1 with the detail add and delete commands. Their
    ''' captions are fixed text.
    ''' </summary>
    Private Sub InitialGridToolBar()
        COMM_INSERT = New C1.Win.C1Command.C1Command
        COMM_DELETE = New C1.Win.C1Command.C1Command
        COMM_ONLYNOTSORT = New C1.Win.C1Command.C1Command
        COMM_UNSORT = New C1.Win.C1Command.C1Command
        COMM_MACHTREEID = New C1.Win.C1Command.C1Command

        With C1CommandHolderF
            .Commands.Add(COMM_INSERT)
            .Commands.Add(COMM_DELETE)
            .Commands.Add(COMM_ONLYNOTSORT)
            .Commands.Add(COMM_UNSORT)
            .Commands.Add(COMM_MACHTREEID)
        End With

        COMM_INSERT.ImageIndex = 0
        COMM_DELETE.ImageIndex = 1
        COMM_ONLYNOTSORT.ImageIndex = 2
        COMM_UNSORT.ImageIndex = 3
        COMM_MACHTREEID.ImageIndex = 17

        COMM_INSERT.Text = "添加"
        COMM_DELETE.Text = "删除"
        COMM_ONLYNOTSORT.Text = "未分类"
        COMM_UNSORT.Text = "取消分类"
        COMM_MACHTREEID.Text = "精确匹配"

    End Sub
    ''' <summary>
    ''' Every link shows both text and image. Delimiters set off the insert button and the group
    ''' that starts at the unsorted-only filter.
    ''' </summary>
    Public Function CreateGridToolBar() As C1.Win.C1Command.C1ToolBar
        Dim LInsert As New C1.Win.C1Command.C1CommandLink(COMM_INSERT)
        Dim LDelete As New C1.Win.C1Command.C1CommandLink(COMM_DELETE)
        Dim LOnlyNotSort As New C1.Win.C1Command.C1CommandLink(COMM_ONLYNOTSORT)
        Dim LUnSort As New C1.Win.C1Command.C1CommandLink(COMM_UNSORT)
        Dim LMachChapter As New C1.Win.C1Command.C1CommandLink(COMM_MACHTREEID)
        Dim ToolBar As New C1.Win.C1Command.C1ToolBar()

        LInsert.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        LDelete.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        LOnlyNotSort.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        LUnSort.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        LMachChapter.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage

        LInsert.Delimiter = True
        LOnlyNotSort.Delimiter = True

        ToolBar.SuspendLayout()

        ToolBar.Dock = DockStyle.Top
        ToolBar.CommandLinks.Add(LInsert)
        ToolBar.CommandLinks.Add(LDelete)
        ToolBar.CommandLinks.Add(LOnlyNotSort)
        ToolBar.CommandLinks.Add(LUnSort)
        ToolBar.CommandLinks.Add(LMachChapter)

        ToolBar.Dock = DockStyle.Top
        ToolBar.Movable = False
        ToolBar.Size = New System.Drawing.Size(500, 24)
        ToolBar.ResumeLayout(False)

        Return ToolBar
    End Function
    ''' <summary>
    ''' Sets the enabled state of all five grid commands together and leaves their check marks
    ''' unchanged.
    ''' </summary>
    Public Sub SetGridToolBar(ByVal b As Boolean)
        COMM_INSERT.Enabled = b
        COMM_DELETE.Enabled = b
        COMM_ONLYNOTSORT.Enabled = b
        COMM_UNSORT.Enabled = b
        COMM_MACHTREEID.Enabled = b
    End Sub
    Public Sub SetGridToolBarVisible(ByVal b As Boolean)
        COMM_INSERT.Visible = b

        COMM_DELETE.Visible = b
        COMM_ONLYNOTSORT.Visible = b
        COMM_UNSORT.Visible = b
        COMM_MACHTREEID.Visible = b
    End Sub

#End Region
#Region "Detail Tool Bar"
    Private WithEvents Cmd_DETAIL_ADD As C1.Win.C1Command.C1Command
    Private WithEvents Cmd_DETAIL_DELETE As C1.Win.C1Command.C1Command
    Private WithEvents Cmd_Detail_Copy As C1.Win.C1Command.C1Command
    Private WithEvents Cmd_Detail_Paste As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' Creates the add, delete, copy and paste detail commands and registers them in the same
    ''' command holder as the tree and grid commands.
    ''' </summary>
    Private Sub InitialDetailToolBar()
        Cmd_DETAIL_ADD = New C1.Win.C1Command.C1Command
        Cmd_DETAIL_DELETE = New C1.Win.C1Command.C1Command
        Cmd_Detail_Copy = New C1.Win.C1Command.C1Command
        Cmd_Detail_Paste = New C1.Win.C1Command.C1Command

        Me.C1CommandHolderF.Commands.Add(Cmd_DETAIL_ADD)
        Me.C1CommandHolderF.Commands.Add(Cmd_DETAIL_DELETE)
        Me.C1CommandHolderF.Commands.Add(Cmd_Detail_Copy)
        Me.C1CommandHolderF.Commands.Add(Cmd_Detail_Paste)

        Cmd_DETAIL_ADD.Text = "添加"
        Cmd_DETAIL_ADD.ImageIndex = 0
        Cmd_DETAIL_DELETE.Text = "删除"
        Cmd_DETAIL_DELETE.ImageIndex = 1
        Cmd_Detail_Copy.Text = "复制"
        Cmd_Detail_Copy.ImageIndex = 14
        Cmd_Detail_Paste.Text = "粘贴"
        Cmd_Detail_Paste.ImageIndex = 15
    End Sub

    ''' <summary>
    ''' Fixed 500 by 24 toolbar with AutoSize off. Each call builds fresh text-and-image links to
    ''' the same four detail commands.
    ''' </summary>
    Public Function CreateDetailToolBar() As C1.Win.C1Command.C1ToolBar
        Dim x As C1.Win.C1Command.C1CommandLink
        Dim ToolBar As New C1.Win.C1Command.C1ToolBar()

        ToolBar.CommandHolder = Me.C1CommandHolderF
        ToolBar.SuspendLayout()

        ToolBar.AutoSize = False

        x = New C1.Win.C1Command.C1CommandLink(Cmd_DETAIL_ADD)
        x.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        ToolBar.CommandLinks.Add(x)

        x = New C1.Win.C1Command.C1CommandLink(Cmd_DETAIL_DELETE)
        x.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        ToolBar.CommandLinks.Add(x)
        x = New C1.Win.C1Command.C1CommandLink(Cmd_Detail_Copy)
        x.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        ToolBar.CommandLinks.Add(x)
        x = New C1.Win.C1Command.C1CommandLink(Cmd_Detail_Paste)
        x.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        ToolBar.CommandLinks.Add(x)

        ToolBar.Dock = System.Windows.Forms.DockStyle.Top
        ToolBar.Movable = False
        ToolBar.Size = New System.Drawing.Size(500, 24)
        ToolBar.ResumeLayout(False)

        Return ToolBar
    End Function

    ''' <summary>
    ''' Enables or disables the four detail commands together; the state-query handler later sets
    ''' them one by one.
    ''' </summary>
    Public Sub SetDetailToolBar(ByVal b As Boolean)
        Cmd_DETAIL_ADD.Enabled = b
        Cmd_DETAIL_DELETE.Enabled = b
        Cmd_Detail_Copy.Enabled = b
        Cmd_Detail_Paste.Enabled = b
    End Sub
    Public Sub SetDetailToolBarVisible(ByVal b As Boolean)
        Cmd_DETAIL_ADD.Visible = b
        Cmd_DETAIL_DELETE.Visible = b
        Cmd_Detail_Copy.Visible = b
        Cmd_Detail_Paste.Visible = b
    End Sub

#End Region

    ''' <summary>
    ''' Treats the first control on the selected tab as the page and focuses the first flex grid
    ''' found inside it. It then caches which editor interfaces the page implements; one page may
    ''' implement several. Any interface the page lacks is reset to Nothing, so references from the
    ''' previous page are dropped. Only the grid interface is told it became active.
    ''' </summary>
    Private Sub TabControlF_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlF.SelectionChanged
        Dim ctr As Control
        Dim t As Crownwood.Magic.Controls.TabPage

        t = Me.TabControlF.SelectedTab
        If t Is Nothing Then Exit Sub
        ' A tab with no controls leaves the cached interfaces as they were.
        If t.Controls.Count <= 0 Then Exit Sub

        ctr = Me.TabControlF.SelectedTab.Controls(0)

        FocusControl(ctr)

        If TypeOf ctr Is IPageGridEditor Then
            m_IGrid = ctr
            m_IGrid.Active()
        Else
            m_IGrid = Nothing
        End If

        If TypeOf ctr Is IPageTreeEditor Then
            m_ITree = ctr
        Else
            m_ITree = Nothing
        End If

        If TypeOf ctr Is IPageDetailEditor Then
            m_IDetail = ctr
        Else
            m_IDetail = Nothing
        End If

    End Sub

    Private Sub COMM_TOOL_OPTION_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_TOOL_OPTION.Click
        Dim optDlg As New ToolOption(Me)

        optDlg.ShowDialog()

    End Sub
    ''' <summary>
    ''' Recomputes the enabled, visible and checked states of every toolbar group from the cached
    ''' interfaces and their selections. e.Enabled itself governs only the close command. IsSel
    ''' stays False when there is no grid editor, which keeps detail add and paste disabled on such
    ''' pages.
    ''' </summary>
    Private Sub FCommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs)

        C1.Win.C1Command.C1CommandHolder.UseIdleTimer = False
        '显示定额数量行数
        GridInfo.Text = WinUtility.GetGridDescription
        Dim IsSel As Boolean, gry As Boolean, detailSel As Boolean

        ' No ration sort open: close and all three groups are disabled.
        If m_RationId.Equals(-1) Then
            e.Enabled = False
            Call SetTreeToolBar(False)
            Call SetGridToolBar(False)
            Call SetDetailToolBar(False)
        Else

            e.Enabled = True

            If m_IGrid Is Nothing Then
                Call SetGridToolBar(False)
                COMM_ONLYNOTSORT.Checked = False
                COMM_MACHTREEID.Checked = False
            Else
                IsSel = m_IGrid.GridHelper.HaveSelRow
                COMM_INSERT.Enabled = True

                COMM_DELETE.Enabled = IsSel

                ' On pages without a tree editor, and on the fee page, the sort-related grid
                ' commands are hidden as well as disabled.
                If m_ITree Is Nothing OrElse m_ITree Is m_FetchFeeCtr Then
                    COMM_ONLYNOTSORT.Visible = False
                    COMM_ONLYNOTSORT.Enabled = False
                    COMM_UNSORT.Visible = False
                    COMM_UNSORT.Enabled = False
                    COMM_MACHTREEID.Visible = False
                    COMM_MACHTREEID.Enabled = False
                Else
                    COMM_ONLYNOTSORT.Enabled = True
                    COMM_ONLYNOTSORT.Visible = True
                    COMM_ONLYNOTSORT.Checked = m_IGrid.OnlyNotSort


                    COMM_MACHTREEID.Visible = True
                    ' Exact matching is enabled only while the unsorted-only filter is off, and it
                    ' shows a check only while enabled. Example: OnlyNotSort True leaves match
                    ' disabled and unchecked whatever MatchTreeId holds, and unsort disabled as
                    ' well. Filter off with a selected row enables both.
                    COMM_MACHTREEID.Enabled = Not m_IGrid.OnlyNotSort
                    COMM_MACHTREEID.Checked = COMM_MACHTREEID.Enabled AndAlso m_IGrid.MatchTreeId

                    COMM_UNSORT.Visible = True
                    COMM_UNSORT.Enabled = Not COMM_ONLYNOTSORT.Checked AndAlso IsSel
                End If
            End If

            If m_ITree Is Nothing Then
                SetTreeToolBar(False)
            Else
                gry = m_ITree.TreeHelper.HaveSelRow
                ' With a selected node every tree command is enabled, and lock-drag mirrors the
                ' helper's CanDrag.
                If gry Then
                    COMM_INSERT_SUB.Enabled = True
                    COMM_INSERT_SUBFIRST.Enabled = True
                    COMM_INSERT_BROTHER.Enabled = True
                    COMM_INSERT_BROTHERFIRST.Enabled = True
                    COMM_DELETE_NODE.Enabled = True
                    COMM_MOVELEFT.Enabled = True
                    COMM_MOVERIGHT.Enabled = True
                    COMM_MOVEUP.Enabled = True
                    COMM_MOVEDOWN.Enabled = True
                    COMM_TREELEVEL.Enabled = True

                    COMM_LOCKDRAG.Enabled = True
                    COMM_LOCKDRAG.Checked = m_ITree.TreeHelper.CanDrag
                Else
                    ' With no selected node, only insert-as-last-child stays enabled.
                    COMM_INSERT_SUB.Enabled = True
                    COMM_INSERT_SUBFIRST.Enabled = False
                    COMM_INSERT_BROTHER.Enabled = False
                    COMM_INSERT_BROTHERFIRST.Enabled = False
                    COMM_DELETE_NODE.Enabled = False
                    COMM_MOVELEFT.Enabled = False
                    COMM_MOVERIGHT.Enabled = False
                    COMM_MOVEUP.Enabled = False
                    COMM_MOVEDOWN.Enabled = False
                    COMM_TREELEVEL.Enabled = False


                    COMM_LOCKDRAG.Enabled = False
                    COMM_LOCKDRAG.Checked = False
                End If
            End If


            If m_IDetail Is Nothing Then
                SetDetailToolBar(False)
            Else

                detailSel = m_IDetail.DetailHelper.HaveSelRow

                ' Detail add and paste follow the grid selection (IsSel), while delete and copy
                ' follow the detail selection. Paste also needs clipboard content that m_Clip
                ' accepts for this page's copy format.
                Cmd_DETAIL_ADD.Enabled = IsSel
                Cmd_DETAIL_DELETE.Enabled = detailSel
                Cmd_Detail_Copy.Enabled = detailSel
                Cmd_Detail_Paste.Enabled = IsSel AndAlso m_Clip.CanPaste(m_IDetail.CopyFormat)
            End If

            ' The fee page overrides the tree rules: insert-child follows the grid selection
            ' instead of the tree selection, and grid insert stays on.
            If m_ITree Is m_FetchFeeCtr Then
                COMM_INSERT_SUB.Enabled = IsSel
                COMM_INSERT.Enabled = True
            End If
        End If


        C1.Win.C1Command.C1CommandHolder.UseIdleTimer = True
    End Sub

    ''' <summary>
    ''' Toggles the main toolbar and keeps the menu check in step with its visibility.
    ''' </summary>
    Private Sub COMM_TOOLBAR_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_TOOLBAR.Click
        Me.C1ToolBarF.Visible = Not Me.C1ToolBarF.Visible
        COMM_TOOLBAR.Checked = Me.C1ToolBarF.Visible
    End Sub

    Private Sub COMM_STATUSBAR_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_STATUSBAR.Click
        Me.StatusBarF.Visible = Not Me.StatusBarF.Visible
        COMM_STATUSBAR.Checked = Me.StatusBarF.Visible
    End Sub

    Private Sub COMM_EXIT_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EXIT.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refused when theApp disallows new rations. Otherwise the dialog works on m_RationSort, and
    ''' on OK the first column of its new row is the id to open.
    ''' </summary>
    Private Sub COMM_RATION_NEW_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RATION_NEW.Click

        If Not theApp.CanNewRation Then
            Resource.ShowMessage("ERR_FUNC_DISABLE")
            Exit Sub
        End If

        Dim dlg As RationSortDlg
        dlg = New RationSortDlg(m_RationSort)
        If dlg.ShowDialog = DialogResult.OK Then
            OpenRationSort(dlg.TheNewRow(0))
        End If
    End Sub

    ''' <summary>
    ''' Opens the manage dialog in open mode. If the tab control is showing a different id, that
    ''' ration sort is closed first through OpenRationSort(-1), and then the chosen id is opened.
    ''' Choosing the id already open changes nothing, because OpenRationSort returns early for an
    ''' equal id.
    ''' </summary>
    Private Sub COMM_RATION_OPEN_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RATION_OPEN.Click
        Dim dlg As RationSortManage
        dlg = New RationSortManage(m_RationSort, True)
        If dlg.ShowDialog = DialogResult.OK Then
            If Me.TabControlF.Visible AndAlso Not dlg.OpenRationId.Equals(m_RationId) Then
                OpenRationSort(-1)
            End If
            OpenRationSort(dlg.OpenRationId)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as open, with the dialog in manage mode. The caption is refreshed even when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub COMM_RATION_MANAGE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RATION_MANAGE.Click
        Dim dlg As RationSortManage

        dlg = New RationSortManage(m_RationSort, False)
        If dlg.ShowDialog = DialogResult.OK Then
            If Me.TabControlF.Visible AndAlso Not dlg.OpenRationId.Equals(m_RationId) Then
                OpenRationSort(-1)
            End If
            OpenRationSort(dlg.OpenRationId)
        End If
        Call SetCaption()
    End Sub

    Private Sub COMM_RATION_CLOSE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RATION_CLOSE.Click
        Call OpenRationSort(-1)
    End Sub

    ''' <summary>
    ''' The page commands are enabled only while a ration sort is open, and the menu checks the
    ''' entry for the selected tab. Links are matched to Pages by position, so the first seven links
    ''' of this menu must be the page commands in Pages order.
    ''' </summary>
    Private Sub COMM_WINDOWS_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMM_WINDOWS.Popup
        Dim i As Integer
        If m_RationId.Equals(-1) Then
            Call SetViewPage(False)
            For i = 0 To Pages.Length - 1
                COMM_WINDOWS.CommandLinks(i).Command.Checked = False
            Next
        Else
            Call SetViewPage(True)
            If TabControlF.SelectedTab Is Nothing Then
                For i = 0 To Pages.Length - 1
                    COMM_WINDOWS.CommandLinks(i).Command.Checked = False
                Next
            Else
                For i = 0 To Pages.Length - 1
                    If TabControlF.SelectedTab Is Pages(i) Then
                        COMM_WINDOWS.CommandLinks(i).Command.Checked = True
                    Else
                        COMM_WINDOWS.CommandLinks(i).Command.Checked = False
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits pending edits before the selected tab is removed, and hides the tab control once the
    ''' last tab is gone. The page stays in Pages, so ShowPage can add it back.
    ''' </summary>
    Private Sub TabControlF_ClosePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlF.ClosePressed

        If TabControlF.SelectedTab Is Nothing Then Exit Sub
        Call FinishEditing()
        TabControlF.TabPages.Remove(TabControlF.SelectedTab)
        If TabControlF.TabPages.Count = 0 Then
            TabControlF.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Enables or disables the seven commands that bring page tabs into view.
    ''' </summary>
    Private Sub SetViewPage(ByVal b As Boolean)
        COMM_MANUAL.Enabled = b
        COMM_MATERIAL.Enabled = b
        COMM_MACHINE.Enabled = b
        COMM_ASSORT.Enabled = b
        COMM_SEMI.Enabled = b
        COMM_CHAPTER.Enabled = b
        COMM_FETCHFEE.Enabled = b
    End Sub
    Private Sub COMM_MANUAL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MANUAL.Click
        Call ShowPage(Me.TabPageManual)
    End Sub
    Private Sub COMM_MATERIAL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MATERIAL.Click
        Call ShowPage(Me.TabPageMaterial)
    End Sub
    Private Sub COMM_MACHINE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MACHINE.Click
        Call ShowPage(Me.TabPageMachine)
    End Sub
    Private Sub COMM_ASSORT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ASSORT.Click
        Call ShowPage(Me.TabPageAssort)
    End Sub
    Private Sub COMM_SEMI_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SEMI.Click
        Call ShowPage(Me.TabPageSemi)
    End Sub
    Private Sub COMM_CHAPTER_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CHAPTER.Click
        Call ShowPage(Me.TabPageChapter)
    End Sub
    Private Sub COMM_FETCHFEE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FETCHFEE.Click
        Call ShowPage(Me.TabPageFee)
    End Sub

    ''' <summary>
    ''' Grid insert goes through the same CanNewRation check as the two child-insert tree commands.
    ''' </summary>
    Private Sub COMM_INSERT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT.Click

        If Not theApp.CanNewRation Then
            Resource.ShowMessage("ERR_FUNC_DISABLE")
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        m_IGrid.Insert()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Deletes every row in the grid selection after confirmation. It walks from bottom to top, so
    ''' a row dropping out of the grid does not shift the indices still to visit; a selection of
    ''' rows 3 to 5 is visited as 5, 4, 3. Errors are reported per row and the loop carries on.
    ''' AfterGridAction runs even when nothing was deleted or the user declined.
    ''' </summary>
    Private Sub COMM_DELETE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETE.Click
        Dim r As Integer
        Dim d As DataRow
        Dim helper As GridDataHelper
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid

        Me.Cursor = Cursors.WaitCursor
        helper = m_IGrid.GridHelper
        g = helper.Grid
        Call FinishEditing()
        If helper.HaveSelRow AndAlso Resource.ShowYesNo("SURE_DELETE", True) Then
            For r = g.Selection.BottomRow To g.Selection.TopRow Step -1
                d = CType(g.Rows(r).DataSource, DataRowView).Row
                d.Delete()
                If d.HasErrors Then
                    ErrorUtility.ParseError(d, helper.Data, DataRowAction.Delete, False)
                End If
            Next
            helper.SelectCurrent()
        End If
        Call m_IGrid.AfterGridAction(GridTreeAction.Delete)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Removes the selected rows from their tree category by setting TreeId to -1, walking bottom
    ''' to top as delete does. It does nothing while only unsorted rows are shown.
    ''' </summary>
    Private Sub COMM_UNSORT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_UNSORT.Click
        Dim d As DataRow
        Dim r, pj As Integer
        Dim helper As GridDataHelper
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid

        If m_IGrid.OnlyNotSort Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        helper = m_IGrid.GridHelper
        g = helper.Grid
        Call FinishEditing()
        If helper.HaveSelRow Then
            ' The TreeId ordinal is looked up once and reused for every row in the loop.
            pj = m_IGrid.GridHelper.Data.MouduleTable.Columns("TreeId").Ordinal
            For r = g.Selection.BottomRow To g.Selection.TopRow Step -1
                d = CType(g.Rows(r).DataSource, DataRowView).Row
                d(pj) = -1
                If d.HasErrors Then
                    ErrorUtility.ParseError(d, helper.Data, DataRowAction.Change, False)
                End If
            Next
            helper.SelectCurrent()
        End If
        Call m_IGrid.AfterGridAction(GridTreeAction.UnSort)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Toggles the grid's unsorted-only filter; the next state query copies the new value into the
    ''' check marks.
    ''' </summary>
    Private Sub COMM_ONLYNOTSORT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ONLYNOTSORT.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        m_IGrid.OnlyNotSort = Not m_IGrid.OnlyNotSort
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MACHTREEID_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MACHTREEID.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        m_IGrid.MatchTreeId = Not m_IGrid.MatchTreeId
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Child inserts check CanNewRation, while the sibling inserts below do not. AfterTreeAction
    ''' runs only when the helper reports that the insert happened.
    ''' </summary>
    Private Sub COMM_INSERT_SUB_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_SUB.Click

        If Not theApp.CanNewRation Then
            Resource.ShowMessage("ERR_FUNC_DISABLE")
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild) Then
            Call m_ITree.AfterTreeAction(GridTreeAction.InsertNode, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_INSERT_SUBF_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_SUBFIRST.Click

        If Not theApp.CanNewRation Then
            Resource.ShowMessage("ERR_FUNC_DISABLE")
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild) Then
            Call m_ITree.AfterTreeAction(GridTreeAction.InsertNode, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_INSERT_BROTHER_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_BROTHER.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastSibling) Then
            Call m_ITree.AfterTreeAction(GridTreeAction.InsertNode, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Inserts the new node as the next sibling of the selected node, which matches this command's
    ''' caption.
    ''' </summary>
    Private Sub COMM_INSERT_BROTHERF_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_BROTHERFIRST.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling) Then
            Call m_ITree.AfterTreeAction(GridTreeAction.InsertNode, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' DeleteNode returns an array or Nothing, and only a non-Nothing result is passed on to
    ''' AfterTreeAction.
    ''' </summary>
    Private Sub COMM_DELETE_NODE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETE_NODE.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        Dim arr() As Object
        arr = m_ITree.TreeHelper.DeleteNode
        If arr IsNot Nothing Then
            Call m_ITree.AfterTreeAction(GridTreeAction.DeleteNode, arr)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The move handlers share one pattern: commit edits, ask the helper to move, and notify the
    ''' page only when the helper returns True.
    ''' </summary>
    Private Sub COMM_MOVELEFT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVELEFT.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.MoveLeft Then
            Call m_ITree.AfterTreeAction(GridTreeAction.MoveLeft, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVERIGHT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVERIGHT.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.MoveRight Then
            Call m_ITree.AfterTreeAction(GridTreeAction.MoveRight, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVEUP_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVEUP.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.MoveUp Then
            Call m_ITree.AfterTreeAction(GridTreeAction.MoveUp, Nothing)
        End If
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub COMM_MOVEDOWN_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVEDOWN.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        If m_ITree.TreeHelper.MoveDown Then
            Call m_ITree.AfterTreeAction(GridTreeAction.MoveDown, Nothing)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Flips dragging for the current tree; the check mark catches up on the next state query.
    ''' </summary>
    Private Sub COMM_LOCKDRAG_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LOCKDRAG.Click
        Call FinishEditing()
        m_ITree.TreeHelper.CanDrag = Not m_ITree.TreeHelper.CanDrag
    End Sub

    ''' <summary>
    ''' Shared handler for the ten level commands. The sender's index in COMM_SHOWLEVLE is the
    ''' level, so clicking the third entry sets ShowLevel to 2.
    ''' </summary>
    Private Sub COMM_SHOWLEVEL_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Dim i As Integer

        Call FinishEditing()
        For i = 0 To COMM_SHOWLEVLE.Length - 1
            If sender Is COMM_SHOWLEVLE(i) Then
                m_ITree.TreeHelper.ShowLevel = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clicking the menu button itself collapses to level 0 when any deeper level is shown.
    ''' Otherwise it expands to level 9, the highest level command.
    ''' </summary>
    Private Sub COMM_TREELEVEL_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_TREELEVEL.Click
        Call FinishEditing()
        If m_ITree.TreeHelper.ShowLevel > 0 Then
            m_ITree.TreeHelper.ShowLevel = 0
        Else
            m_ITree.TreeHelper.ShowLevel = 9
        End If
    End Sub

    ''' <summary>
    ''' Shows level entries 0 up to the tree's deepest level, capped at 9, and checks the one equal
    ''' to ShowLevel. If ShowLevel is deeper than that, the deepest visible entry is checked
    ''' instead. Example: maxLevel 12 with showLevel 3 shows entries 0 to 9 with 3 checked; maxLevel
    ''' 2 with showLevel 5 shows entries 0 to 2 with 2 checked.
    ''' </summary>
    Private Sub COMM_TREELEVEL_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMM_TREELEVEL.Popup
        Dim i, maxLevel, showLevel As Integer

        Call FinishEditing()

        ' With no tree page, every level entry is hidden.
        If m_ITree Is Nothing Then
            For i = 0 To COMM_SHOWLEVLE.Length - 1
                COMM_SHOWLEVLE(i).Visible = False
            Next
            Exit Sub
        End If

        maxLevel = m_ITree.TreeHelper.GetMaxLevel
        showLevel = m_ITree.TreeHelper.ShowLevel

        If maxLevel > 9 Then maxLevel = 9

        For i = 0 To maxLevel
            COMM_SHOWLEVLE(i).Visible = True
            If i = showLevel Then
                COMM_SHOWLEVLE(i).Checked = True
            Else
                COMM_SHOWLEVLE(i).Checked = False
            End If
        Next
        If showLevel > maxLevel Then
            COMM_SHOWLEVLE(maxLevel).Checked = True
        End If

        For i = maxLevel + 1 To COMM_SHOWLEVLE.Length - 1
            COMM_SHOWLEVLE(i).Visible = False
        Next

    End Sub

    ''' <summary>
    ''' The add dialog is created on first use and then reused. Each showing passes the page's copy
    ''' format, captions and detail helper, plus a flag for whether the page is the machine page.
    ''' </summary>
    Private Sub Cmd_DETAIL_ADD_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles Cmd_DETAIL_ADD.Click
        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        Me.Cursor = Cursors.WaitCursor
        m_IDetail.DetailHelper.Grid.FinishEditing()
        If m_AddDetailDlg Is Nothing Then m_AddDetailDlg = New InsertDetailDlg(Me)
        Me.Cursor = Cursors.Default
        m_AddDetailDlg.ShowDialog(m_IDetail.CopyFormat, m_IDetail.AddDlgCaption, m_IDetail.AddDlgDescription, m_IDetail.DetailHelper, m_IDetail Is m_MachineCtr)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same bottom-to-top deletion as the grid delete, applied to the detail grid after its own
    ''' pending edit is committed. AfterDetailAction is always called.
    ''' </summary>
    Private Sub Cmd_DETAIL_DELETE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles Cmd_DETAIL_DELETE.Click
        Dim r As Integer
        Dim d As DataRow
        Dim helper As GridDataHelper
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid

        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        helper = m_IDetail.DetailHelper
        g = helper.Grid
        g.FinishEditing()
        If helper.HaveSelRow AndAlso Resource.ShowYesNo("SURE_DELETE", True) Then
            For r = g.Selection.BottomRow To g.Selection.TopRow Step -1
                d = CType(g.Rows(r).DataSource, DataRowView).Row
                d.Delete()
                If d.HasErrors Then
                    ErrorUtility.ParseError(d, helper.Data, DataRowAction.Delete, False)
                End If
            Next
            helper.SelectCurrent()
        End If
        m_IDetail.AfterDetailAction(GridTreeAction.DeleteDetail)
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Copies the detail selection into m_Clip, tagged with the page's copy format; CanPaste and
    ''' GetPasteData later check against that format.
    ''' </summary>
    Private Sub Cmd_DETAIL_COPY_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles Cmd_Detail_Copy.Click
        Dim helper As GridDataHelper
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid

        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()
        helper = m_IDetail.DetailHelper
        g = helper.Grid
        m_Clip.Copy(helper, m_IDetail.CopyFormat)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Appends clipboard rows to the current detail table, with columns located through the
    ''' target's ColIndexs and the clipboard's own ColIndexs. Code, name, unit and amount are always
    ''' copied. Type, ColGljType and team are written only when the target has them, and an index of
    ''' 0 counts as absent. Each row is added separately, and its errors are reported without
    ''' stopping the loop.
    ''' </summary>
    Private Sub Cmd_DETAIL_PASTE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles Cmd_Detail_Paste.Click

        Dim clipTable As DataTable
        Dim data As TableBase

        Dim newRow, clipRow As DataRow
        Dim col As ColIndexs

        Me.Cursor = Cursors.WaitCursor
        Call FinishEditing()

        clipTable = m_Clip.GetPasteData(m_IDetail.CopyFormat)
        ' Returns without pasting when the clipboard holds nothing for this page's format.
        If clipTable Is Nothing Then Exit Sub

        If clipTable.Rows.Count > 0 Then
            data = m_IDetail.DetailHelper.Data
            col = New ColIndexs
            col.FromTable(data.MouduleTable)

            For Each clipRow In clipTable.Rows
                newRow = data.GetNextEmptyRow()
                newRow(col.ColGljCode) = clipRow(m_Clip.ColIndexs.ColGljCode)
                newRow(col.ColName) = clipRow(m_Clip.ColIndexs.ColName)
                newRow(col.ColUnit) = clipRow(m_Clip.ColIndexs.ColUnit)
                newRow(col.ColAmount) = clipRow(m_Clip.ColIndexs.ColAmount)
                ' If the target has a type column but the clipboard lacks one, the type falls back
                ' to 2.
                If col.ColType > 0 Then
                    If m_Clip.ColIndexs.ColType > 0 Then
                        newRow(col.ColType) = clipRow(m_Clip.ColIndexs.ColType)
                    Else
                        newRow(col.ColType) = 2 'auxi
                    End If
                End If
                If col.ColGljType > 0 Then
                    If m_Clip.ColIndexs.ColGljType > 0 Then
                        newRow(col.ColGljType) = clipRow(m_Clip.ColIndexs.ColGljType)
                    End If
                End If
                If col.ColTeam > 0 Then
                    newRow(col.ColTeam) = clipRow(m_Clip.ColIndexs.ColTeam)
                End If

                data.MouduleTable.Rows.Add(newRow)
                If newRow.HasErrors Then
                    ErrorUtility.ParseError(newRow, data, DataRowAction.Add, True)
                End If
            Next
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the first row whose GljCode equals gljCode, searching the manual, material, machine
    ''' and semi tables in that order. Only tables whose flag is set in format are searched, and
    ''' Nothing is returned when none match. Single quotes are doubled for the filter syntax, so A'1
    ''' becomes A''1. CurrentRows excludes deleted rows.
    ''' </summary>
    Public Function FindGljCode(ByVal gljCode As String, ByVal format As ClipRowFormatEnum) As DataRow
        Dim dv As DataView
        Dim code As String = Replace(gljCode, "'", "''")

        If (format And ClipRowFormatEnum.Manual) Then
            dv = New DataView(m_ManualCtr.GridHelper.Data.MouduleTable, "GljCode = '" & code & "'", "GljCode", DataViewRowState.CurrentRows)
            If dv.Count > 0 Then Return dv(0).Row
        End If

        If (format And ClipRowFormatEnum.Material) Then
            dv = New DataView(m_MaterialCtr.GridHelper.Data.MouduleTable, "GljCode = '" & code & "'", "GljCode", DataViewRowState.CurrentRows)
            If dv.Count > 0 Then Return dv(0).Row
        End If

        If (format And ClipRowFormatEnum.Machine) Then
            dv = New DataView(m_MachineCtr.GridHelper.Data.MouduleTable, "GljCode = '" & code & "'", "GljCode", DataViewRowState.CurrentRows)
            If dv.Count > 0 Then Return dv(0).Row
        End If

        If (format And ClipRowFormatEnum.Semi) Then
            dv = New DataView(m_SemiCtr.GridHelper.Data.MouduleTable, "GljCode = '" & code & "'", "GljCode", DataViewRowState.CurrentRows)
            If dv.Count > 0 Then Return dv(0).Row
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Switches the form to ration sort id, or closes it when id is -1; an id equal to the current
    ''' one returns at once. The tab control is hidden and repainted, the clipboard emptied and all
    ''' tabs cleared. m_RationId is set before the controllers' Open calls. All pages are then
    ''' re-added and the unsorted-only filter is reset on four pages.
    ''' </summary>
    Private Sub OpenRationSort(ByVal id As Object)
        Dim r As DataRow

        If id.Equals(m_RationId) Then Exit Sub

        Me.TabControlF.Visible = False
        Me.Refresh()

        m_Clip.Clear()

        Cursor = Cursors.WaitCursor


        TabControlF.TabPages.Clear()
        m_RationId = id
        m_ManualCtr.Open()
        m_AssortCtr.Open()
        m_MachineCtr.Open()
        m_SemiCtr.Open()
        m_RationChapterCtr.Open()
        m_FetchFeeCtr.Open()

        m_AssortCtr.OnlyNotSort = False
        m_MachineCtr.OnlyNotSort = False
        m_RationChapterCtr.OnlyNotSort = False
        m_MaterialCtr.OnlyNotSort = False

        TabControlF.TabPages.AddRange(Pages)
        Cursor = Cursors.Default

        m_CurrentRow = Nothing
        If m_RationId.Equals(-1) Then
            Me.TabControlF.Visible = False
        Else
            Me.TabControlF.Visible = True
            ' Scans the ration sort rows for one whose column 0 equals the id; SetCaption uses
            ' whichever row is left in m_CurrentRow.
            For Each r In CType(m_RationSort, TableBase).MouduleTable.Rows
                m_CurrentRow = r
                If m_CurrentRow(0).Equals(m_RationId) Then
                    Exit For
                End If
            Next
        End If
        Call Me.SetCaption()
    End Sub


    ''' <summary>
    ''' Commits edits on the current page, then brings page p into view, adding its tab back if it
    ''' was closed.
    ''' </summary>
    Private Sub ShowPage(ByVal p As Crownwood.Magic.Controls.TabPage)
        Call Me.FinishEditing()
        Me.TabControlF.Visible = True
        If Me.TabControlF.TabPages.Contains(p) Then
            Me.TabControlF.SelectedTab = p
        Else
            Me.TabControlF.TabPages.Add(p)
            Me.TabControlF.SelectedTab = p
        End If

    End Sub
    ''' <summary>
    ''' Commits pending cell edits on every cached grid before a command changes data or selection;
    ''' cached interfaces that are Nothing are skipped.
    ''' </summary>
    Private Sub FinishEditing()
        If Not m_IGrid Is Nothing Then m_IGrid.GridHelper.Grid.FinishEditing()
        If Not m_ITree Is Nothing Then m_ITree.TreeHelper.Grid.FinishEditing()
        If Not m_IDetail Is Nothing Then m_IDetail.DetailHelper.Grid.FinishEditing()
    End Sub

    ''' <summary>
    ''' Depth-first search for the first flex grid under c. It returns True as soon as one is
    ''' selected, and False if the subtree has none.
    ''' </summary>
    Private Function FocusControl(ByVal c As Control) As Boolean
        Dim ch As Control
        If TypeOf c Is C1.Win.C1FlexGrid.C1FlexGrid Then
            c.Select()
            Return True
        Else
            For Each ch In c.Controls
                If FocusControl(ch) Then Return True
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' The caption is the ration sort name followed by the application title, or the title alone
    ''' when no row is current.
    ''' </summary>
    Private Sub SetCaption()
        If m_CurrentRow Is Nothing Then
            Me.Text = Resource.Items("APPLICATION_TITLE")
        Else
            Me.Text = m_CurrentRow(2).ToString & " — " & Resource.Items("APPLICATION_TITLE")
        End If
    End Sub

    ''' <summary>
    ''' Pairs an id with a name. ToString returns the name, so list controls display an instance by
    ''' its name.
    ''' </summary>
    Private Class CRationSort
        Public id As Object
        Public name As String
        Public Sub New(ByVal i As Object, ByVal na As String)
            id = i
            name = na
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Class
  Private Sub COMM_LIST_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LIST.Click

  End Sub

  Private Sub COMM_ABOUT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ABOUT.Click
    Dim dlg As AboutFoundationDlg
    dlg = New AboutFoundationDlg
    dlg.ShowDialog()
  End Sub


End Class
