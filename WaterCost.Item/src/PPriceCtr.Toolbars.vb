' Builds the command toolbars and the list context menu for this price page: a list tree bar, a
' price bar, a ration bar and a detail bar, plus two helpers that switch groups of ration and
' detail commands on or off. Each builder creates its C1Command objects into fields of this class
' and registers them with the parent's shared C1HolderItemChild holder. It then wraps them in
' C1CommandLink objects, mostly with ButtonLook 3 and some with Delimiter separators, and either
' extends a toolbar made by the parent or, for rations, builds a new one. m_Parent must be set
' before any builder runs. The Set*Bar helpers only work after the matching builder has assigned
' the command fields.
Imports MagicLocalLibrary
Imports WaterCost.Module.TorletiaModule
Imports WaterCost.Win
Imports WaterCost.SelectionDialog
Imports WaterCost.Report
Imports WaterCost.FSD
Imports WaterCost.Module.ModConstant
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module

Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    ' Fields
#Region " 控件 "

#End Region

    'Methods
    Private Sub SetRationToolbar(ByVal b As Boolean)
        Me.COMM_ADDRATION.Enabled = b

        Me.COMM_DELETERATION.Enabled = b
    End Sub
#Region "初始化工具条"

    ''' <summary>
    ''' Creates the list commands and a combo box hosted in the toolbar, then inserts them around
    ''' the parent's own tree toolbar links. Last, it attaches the list grid's context menu, which
    ''' reuses COMM_ADDPRICEFROMLIST created here.
    ''' </summary>
    Private Function InitialTreeBar() As C1.Win.C1Command.C1ToolBar
        Me.COMM_LISTADD = New C1.Win.C1Command.C1Command
        Me.COMM_LISTEXCEL = New C1.Win.C1Command.C1Command
        Me.COMM_LISTMANAGE = New C1.Win.C1Command.C1Command
        Me.COMM_LISTSETSUM = New C1.Win.C1Command.C1Command
        Me.COMM_ADDPRICEFROMLIST = New C1.Win.C1Command.C1Command

        Me.COMM_LIST_DISMERGE = New C1.Win.C1Command.C1Command
        Me.COMM_LIST_COPY = New C1.Win.C1Command.C1Command
        Me.COMM_LIST_PASTE = New C1.Win.C1Command.C1Command

        ' A C1CommandControl lets an ordinary WinForms ComboBox sit on the toolbar as a command
        ' link; DropDownList restricts the user to picking existing entries, with no free typing.
        Dim lcmmControl As C1.Win.C1Command.C1CommandControl = New C1.Win.C1Command.C1CommandControl
        Me.COMBO_LIST = New System.Windows.Forms.ComboBox
        Me.COMBO_LIST.Width = 300
        Me.COMBO_LIST.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
        lcmmControl.HotFrame = C1.Win.C1Command.HotFrameEnum.Blue
        lcmmControl.Text = "选择清单"

        ' Every command, including the combo host, is added to the parent's shared holder so links
        ' on toolbars and menus can resolve and display it.
        m_Parent.C1HolderItemChild.Commands.Add(COMM_LISTADD)
        m_Parent.C1HolderItemChild.Commands.Add(lcmmControl)
        m_Parent.C1HolderItemChild.Commands.Add(Me.COMM_LISTEXCEL)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_LISTMANAGE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_LISTSETSUM)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ADDPRICEFROMLIST)

        m_Parent.C1HolderItemChild.Commands.Add(Me.COMM_LIST_DISMERGE)
        m_Parent.C1HolderItemChild.Commands.Add(Me.COMM_LIST_COPY)
        m_Parent.C1HolderItemChild.Commands.Add(Me.COMM_LIST_PASTE)

        Me.COMM_LISTADD.Text = "新建"
        Me.COMM_LISTADD.ToolTipText = "新建清单"
        Me.COMM_LISTADD.ImageIndex = 1
        lcmmControl.Control = COMBO_LIST
        lcmmControl.Text = "选择清单"

        Me.COMM_LISTEXCEL.ImageIndex = 27
        Me.COMM_LISTEXCEL.Text = "导入"
        Me.COMM_LISTEXCEL.ToolTipText = "从Excel文件导入"


        Me.COMM_LISTMANAGE.Text = "管理"
        Me.COMM_LISTMANAGE.ToolTipText = "清单管理"
        Me.COMM_LISTMANAGE.ImageIndex = 28

        Me.COMM_LISTSETSUM.Text = "汇总"
        Me.COMM_LISTSETSUM.ToolTipText = "设置为汇总节点"
        Me.COMM_LISTSETSUM.ImageIndex = 29

        Me.COMM_LIST_DISMERGE.Text = "分解"
        Me.COMM_LIST_DISMERGE.ToolTipText = "分解清单组(当前清单需要至少2个根节点)"
        Me.COMM_LIST_DISMERGE.ImageIndex = 5

        Me.COMM_LIST_COPY.Text = "复制清单"
        Me.COMM_LIST_COPY.ToolTipText = "复制所选清单"
        Me.COMM_LIST_COPY.ImageIndex = 2

        Me.COMM_LIST_PASTE.Text = "粘贴清单"
        Me.COMM_LIST_PASTE.ToolTipText = "粘贴清单"
        Me.COMM_LIST_PASTE.ImageIndex = 3

        ' COMM_ADDPRICEFROMLIST gets no toolbar link here; it appears only in the context menu
        ' built by SetTreeContextMenu.
        Me.COMM_ADDPRICEFROMLIST.Text = "新建单价"

        Dim lcmmlCOMM_LISTADD As New C1.Win.C1Command.C1CommandLink(COMM_LISTADD)
        Dim lcmmlCOMBO_LIST As New C1.Win.C1Command.C1CommandLink(lcmmControl)
        Dim lcmmlCOMM_LISTEXCEL As New C1.Win.C1Command.C1CommandLink(Me.COMM_LISTEXCEL)
        Dim lcmmlCOMM_LISTMANAGE As New C1.Win.C1Command.C1CommandLink(COMM_LISTMANAGE)
        Dim lcmmlCOMM_LISTSETSUM As New C1.Win.C1Command.C1CommandLink(COMM_LISTSETSUM)
        Dim lcmmlCOMM_LIST_COPY As New C1.Win.C1Command.C1CommandLink(Me.COMM_LIST_COPY)
        Dim lcmmlCOMM_LIST_PASTE As New C1.Win.C1Command.C1CommandLink(Me.COMM_LIST_PASTE)

        ' The delimiter draws a separator in front of the sum button, so it starts the group of
        ' sum, split, copy and paste appended at the end.
        lcmmlCOMM_LISTSETSUM.Delimiter = True
        Dim lcmmlCOMM_LIST_DISMERGE As New C1.Win.C1Command.C1CommandLink(Me.COMM_LIST_DISMERGE)

        lcmmlCOMM_LISTADD.ButtonLook = 3
        lcmmlCOMM_LISTEXCEL.ButtonLook = 3
        lcmmlCOMM_LISTEXCEL.ButtonLook = 3
        lcmmlCOMM_LISTMANAGE.ButtonLook = 3
        lcmmlCOMM_LISTSETSUM.ButtonLook = 3
        lcmmlCOMM_LIST_DISMERGE.ButtonLook = 3
        lcmmlCOMM_LIST_COPY.ButtonLook = 3
        lcmmlCOMM_LIST_PASTE.ButtonLook = 3

        ' The parent's factory returns a toolbar that already holds links. Link 0 is retitled and
        ' given a separator before the inserts below shift it to index 4, so the separator ends up
        ' between the combo box and the parent's own buttons.
        Dim TreeBar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateTreeToolBar()
        TreeBar.CommandLinks(0).ToolTipText = "添加清单"
        TreeBar.CommandLinks(0).Delimiter = True

        ' The resulting order is import, new, manage, list combo, the parent's links, then sum,
        ' split, copy and paste.
        TreeBar.CommandLinks.Insert(0, lcmmlCOMM_LISTEXCEL)
        TreeBar.CommandLinks.Insert(1, lcmmlCOMM_LISTADD)
        TreeBar.CommandLinks.Insert(2, lcmmlCOMM_LISTMANAGE)
        TreeBar.CommandLinks.Insert(3, lcmmlCOMBO_LIST)
        TreeBar.CommandLinks.Add(lcmmlCOMM_LISTSETSUM)

        TreeBar.CommandLinks.Add(lcmmlCOMM_LIST_DISMERGE)
        TreeBar.CommandLinks.Add(lcmmlCOMM_LIST_COPY)
        TreeBar.CommandLinks.Add(lcmmlCOMM_LIST_PASTE)

        SetTreeContextMenu(TreeBar)

        Return TreeBar
    End Function
    ''' <summary>
    ''' Builds the price toolbar. COMM_PRICE and COMM_SHOWPRICE are C1CommandMenu objects, so their
    ''' buttons open drop-down submenus instead of running a single action.
    ''' </summary>
    Private Function InitialPriceBar() As C1.Win.C1Command.C1ToolBar
        Me.COMM_MATCHFEE = New C1.Win.C1Command.C1Command
        Me.COMM_VIEWPRICEFEE = New C1.Win.C1Command.C1Command
        Me.COMM_SHOWPRICE = New C1.Win.C1Command.C1CommandMenu
        Me.COMM_SHOWPRICE_NOWLIST = New C1.Win.C1Command.C1Command
        Me.COMM_SHOWPRICE_ALL = New C1.Win.C1Command.C1Command
        Me.COMM_SHOWPRICE_EDITALE = New C1.Win.C1Command.C1Command
        Me.COMM_SHOWPRICE_NOTUSED = New C1.Win.C1Command.C1Command
        Me.COMM_PRICE = New C1.Win.C1Command.C1CommandMenu
        Me.COMM_PRICECOMPUTEONE = New C1.Win.C1Command.C1Command
        Me.COMM_PRICECOMPUTEALL = New C1.Win.C1Command.C1Command

        ' COMM_MATCHFEE()
        Me.COMM_MATCHFEE.Text = "套价"
        Me.COMM_MATCHFEE.ImageIndex = 26
        ' COMM_PRICE()
        Me.COMM_PRICE.Text = "计算"
        Me.COMM_PRICE.ImageIndex = 24
        Me.COMM_PRICE.ToolTipText = "分析单价费用"
        ' COMM_VIEWPRICEFEE()
        Me.COMM_VIEWPRICEFEE.Text = "单价分析"
        ' COMM_PRICECOMPUTEONE()
        Me.COMM_PRICECOMPUTEONE.Text = "计算"
        ' COMM_PRICECOMPUTEALL()
        Me.COMM_PRICECOMPUTEALL.Text = "全部计算"
        ' The calculate drop-down holds three entries: price analysis, calculate current and
        ' calculate all.
        Me.COMM_PRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_VIEWPRICEFEE))
        Me.COMM_PRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_PRICECOMPUTEONE))
        Me.COMM_PRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_PRICECOMPUTEALL))


        ' COMM_SHOWPRICE()
        Me.COMM_SHOWPRICE.Text = "显示"
        Me.COMM_SHOWPRICE.ImageIndex = 22
        ' COMM_SHOWPRICE_NOWLIST()
        Me.COMM_SHOWPRICE_NOWLIST.Text = "当前清单组单价"
        ' COMM_SHOWPRICE_ALL()
        Me.COMM_SHOWPRICE_ALL.Text = "全部单价"
        ' COMM_SHOWPRICE_EDITALE()
        Me.COMM_SHOWPRICE_EDITALE.Text = "可编辑单价"
        ' COMM_SHOWPRICE_NOTUSED()
        Me.COMM_SHOWPRICE_NOTUSED.Text = "未使用单价"

        ' The editable-prices view starts checked, so that entry shows as the selected display
        ' mode when the menu first opens.
        Me.COMM_SHOWPRICE_EDITALE.Checked = True
        Me.COMM_SHOWPRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE_EDITALE))
        Me.COMM_SHOWPRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE_NOWLIST))
        Me.COMM_SHOWPRICE.CommandLinks.Add(New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE_ALL))
        Dim lcmmlCOMM_SHOWPRICE_NOTUSED As New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE_NOTUSED)
        ' A separator sets the unused-prices entry apart from the three other display modes above
        ' it.
        lcmmlCOMM_SHOWPRICE_NOTUSED.Delimiter = True
        Me.COMM_SHOWPRICE.CommandLinks.Add(lcmmlCOMM_SHOWPRICE_NOTUSED)

        m_Parent.C1HolderItemChild.Commands.Add(COMM_MATCHFEE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_PRICE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_VIEWPRICEFEE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_PRICECOMPUTEONE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_PRICECOMPUTEALL)

        m_Parent.C1HolderItemChild.Commands.Add(COMM_SHOWPRICE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SHOWPRICE_NOWLIST)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SHOWPRICE_ALL)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SHOWPRICE_EDITALE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SHOWPRICE_NOTUSED)

        Dim lcmmlCOMM_MATCHFEE As New C1.Win.C1Command.C1CommandLink(COMM_MATCHFEE)
        lcmmlCOMM_MATCHFEE.ButtonLook = 3
        lcmmlCOMM_MATCHFEE.Delimiter = True
        Dim lcmmlCOMM_PRICE As New C1.Win.C1Command.C1CommandLink(COMM_PRICE)
        lcmmlCOMM_PRICE.ButtonLook = 3
        Dim lcmmlCOMM_SHOWPRICE As New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE)
        lcmmlCOMM_SHOWPRICE.ButtonLook = 3

        ' The parent's toolbar link 0 is renamed to "添加单价". Each RemoveAt(Count - 3) drops the
        ' third-from-last link, so two calls remove the 3rd and 4th from last and keep the last
        ' two. Example: links L0..L5 become L0,L1,L4,L5 and then L0,L1,L4,L5,match,calc,show. The
        ' parent toolbar needs at least four links, or the index goes negative.
        Dim PriceBar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateToolbar()
        PriceBar.CommandLinks(0).ToolTipText = "添加单价"
        PriceBar.CommandLinks(0).Text = "添加单价"
        PriceBar.CommandLinks.RemoveAt(PriceBar.CommandLinks.Count - 3)
        PriceBar.CommandLinks.RemoveAt(PriceBar.CommandLinks.Count - 3)
        PriceBar.CommandLinks.Add(lcmmlCOMM_MATCHFEE)
        PriceBar.CommandLinks.Add(lcmmlCOMM_PRICE)
        PriceBar.CommandLinks.Add(lcmmlCOMM_SHOWPRICE)

        ' The context menu is built while the toolbar still holds the two kept parent links.
        ' Afterwards two RemoveAt(Count - 4) calls take them off the toolbar. If the call leaves
        ' the count at 7, L5 goes first, then L4, leaving L0,L1,match,calc,show.
        SetPriceContextMenu(PriceBar)
        PriceBar.CommandLinks.RemoveAt(PriceBar.CommandLinks.Count - 4)
        PriceBar.CommandLinks.RemoveAt(PriceBar.CommandLinks.Count - 4)
        Return PriceBar
    End Function

    ''' <summary>
    ''' Unlike the other bars, this toolbar is built from scratch. Assigning CommandHolder binds it
    ''' to the same shared holder the commands were registered with.
    ''' </summary>
    Private Function InitialRationBar() As C1.Win.C1Command.C1ToolBar

        Me.COMM_ADDRATION = New C1.Win.C1Command.C1Command
        Me.COMM_NEWRATION = New C1.Win.C1Command.C1Command
        Me.COMM_DELETERATION = New C1.Win.C1Command.C1Command
        Me.COMM_VIEWRATIONFEE = New C1.Win.C1Command.C1Command
        Me.COMM_JUST_COMPUTED = New C1.Win.C1Command.C1Command

        m_Parent.C1HolderItemChild.Commands.Add(COMM_ADDRATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_NEWRATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DELETERATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_VIEWRATIONFEE)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_JUST_COMPUTED)

        COMM_ADDRATION.ImageIndex = 1
        COMM_ADDRATION.Text = "添加"
        COMM_NEWRATION.ImageIndex = 30
        COMM_NEWRATION.Text = "新建"
        COMM_DELETERATION.ImageIndex = 0
        COMM_DELETERATION.Text = "删除"
        COMM_JUST_COMPUTED.Text = "立即计算"
        COMM_JUST_COMPUTED.ImageIndex = 31
        ' "立即计算" starts in the checked state and is shown as a toggle button on the bar.
        COMM_JUST_COMPUTED.Checked = True

        COMM_VIEWRATIONFEE.ImageIndex = 24
        COMM_VIEWRATIONFEE.Text = "子单价计算"
        COMM_VIEWRATIONFEE.ToolTipText = "计算子单价费用"

        Dim lcmmlCOMM_ADDRATION As New C1.Win.C1Command.C1CommandLink(COMM_ADDRATION)
        lcmmlCOMM_ADDRATION.ButtonLook = 3
        Dim lcmmlCOMM_NEWRATION As New C1.Win.C1Command.C1CommandLink(COMM_NEWRATION)
        lcmmlCOMM_NEWRATION.ButtonLook = 3
        Dim lcmmlCOMM_DELETERATION As New C1.Win.C1Command.C1CommandLink(COMM_DELETERATION)
        lcmmlCOMM_DELETERATION.ButtonLook = 3
        Dim lcmmlCOMM_JUST_COMPUTED As New C1.Win.C1Command.C1CommandLink(COMM_JUST_COMPUTED)
        lcmmlCOMM_JUST_COMPUTED.ButtonLook = 3
        lcmmlCOMM_JUST_COMPUTED.Delimiter = True

        ' Text set on the link overrides the command's own "添加" caption for this toolbar button
        ' only; the command object keeps its shorter text.
        lcmmlCOMM_ADDRATION.ToolTipText = "添加定额"
        lcmmlCOMM_ADDRATION.Text = "添加定额"

        Dim lcmmlCOMM_VIEWFEE As New C1.Win.C1Command.C1CommandLink(COMM_VIEWRATIONFEE)
        lcmmlCOMM_VIEWFEE.ButtonLook = 3

        Dim RationBar As New C1.Win.C1Command.C1ToolBar
        RationBar.CommandHolder = m_Parent.C1HolderItemChild
        RationBar.CommandLinks.Add(lcmmlCOMM_ADDRATION)
        RationBar.CommandLinks.Add(lcmmlCOMM_NEWRATION)
        RationBar.CommandLinks.Add(lcmmlCOMM_DELETERATION)
        RationBar.CommandLinks.Add(lcmmlCOMM_VIEWFEE)
        RationBar.CommandLinks.Add(lcmmlCOMM_JUST_COMPUTED)
        RationBar.AutoSize = True
        RationBar.Movable = False
        RationBar.Size = New System.Drawing.Size(174, 24)
        RationBar.Text = "通用"

        ' The context menu is built only after all five links are on the toolbar.
        SetRationContextMenu(RationBar)

        Return RationBar
    End Function
    ''' <summary>
    ''' Enables or disables move up, move down, log and replace-mix together. InitialDetailBar must
    ''' have assigned these fields first.
    ''' </summary>
    Private Sub SetDetailBar(ByVal b As Boolean)
        COMM_UP.Enabled = b
        COMM_DOWN.Enabled = b
        COMM_LOG.Enabled = b
        COMM_RATION_REPLACEASSORT.Enabled = b
    End Sub
    ''' <summary>
    ''' Extends the parent's detail toolbar with log, move up and move down; the replace-mix command
    ''' is registered with the holder and toggled by SetDetailBar.
    ''' </summary>
    Private Function InitialDetailBar() As C1.Win.C1Command.C1ToolBar
        Me.COMM_UP = New C1.Win.C1Command.C1Command
        Me.COMM_DOWN = New C1.Win.C1Command.C1Command
        Me.COMM_LOG = New C1.Win.C1Command.C1Command
        Me.COMM_RATION_REPLACEASSORT = New C1.Win.C1Command.C1Command


        m_Parent.C1HolderItemChild.Commands.Add(COMM_UP)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DOWN)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_LOG)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_RATION_REPLACEASSORT)

        COMM_UP.Text = "上移"
        COMM_UP.ImageIndex = 19
        COMM_DOWN.Text = "下移"
        COMM_DOWN.ImageIndex = 20
        COMM_LOG.Text = "日志"
        COMM_LOG.ImageIndex = 25
        Me.COMM_RATION_REPLACEASSORT.Text = "替换配合比"
        Me.COMM_RATION_REPLACEASSORT.ImageIndex = 40

        Dim lcmmlCOMM_UP As New C1.Win.C1Command.C1CommandLink(COMM_UP)
        lcmmlCOMM_UP.Delimiter = True
        lcmmlCOMM_UP.ButtonLook = 3
        Dim lcmmlDOWN As New C1.Win.C1Command.C1CommandLink(COMM_DOWN)
        lcmmlDOWN.ButtonLook = 3
        Dim lcmmlCOMM_LOG As New C1.Win.C1Command.C1CommandLink(COMM_LOG)
        lcmmlCOMM_LOG.ButtonLook = 3

        Dim lcmmlCOMM_RATION_REPLACEASSORT As New C1.Win.C1Command.C1CommandLink(COMM_RATION_REPLACEASSORT)
        lcmmlCOMM_RATION_REPLACEASSORT.ButtonLook = 3
        lcmmlCOMM_RATION_REPLACEASSORT.Delimiter = True

        ' Link 0 from the parent is renamed "添加人材机". Inserting at index 3 puts the log button
        ' right after the parent's first three links, and up and down are appended at the end
        ' behind a separator.
        Dim DetailBar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateDetailToolBar()
        DetailBar.CommandLinks(0).Text = "添加人材机"
        DetailBar.CommandLinks.Insert(3, lcmmlCOMM_LOG)
        DetailBar.CommandLinks.Add(lcmmlCOMM_UP)
        DetailBar.CommandLinks.Add(lcmmlDOWN)
        SetDetailContextMenu(DetailBar)
        Return DetailBar
    End Function
#End Region
#Region "设置菜单"
    ''' <summary>
    ''' Builds the right-click menu for the list grid. It mixes this control's new-price and find
    ''' commands with the parent's node insert, move and delete commands. COMM_ADDPRICEFROMLIST must
    ''' already exist, which InitialTreeBar guarantees by creating it before calling here.
    ''' </summary>
    Private Sub SetTreeContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        Me.COMM_FINDLIST = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_FINDLIST)
        COMM_FINDLIST.Text = "查找"
        Dim lcmmlCOMM_FINDLIST As New C1.Win.C1Command.C1CommandLink(COMM_FINDLIST)
        lcmmlCOMM_FINDLIST.Delimiter = True

        Dim lcmmlCOMM_DELETE_NODE As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_INSERT_BROTHERFIRST As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_INSERT_SUBFIRST As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_MOVEDOWN As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_MOVELEFT As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_MOVERIGHT As C1.Win.C1Command.C1CommandLink
        Dim lcmmlCOMM_MOVEUP As C1.Win.C1Command.C1CommandLink
        Dim lcmmMenu As New C1.Win.C1Command.C1ContextMenu
        ' The link caption is set here as well, so the menu entry reads "新建单价" regardless of the
        ' command's own text.
        Dim lcmmlCOMM_ADDPRICEFROMLIST As New C1.Win.C1Command.C1CommandLink(COMM_ADDPRICEFROMLIST)
        lcmmlCOMM_ADDPRICEFROMLIST.Text = "新建单价"
        lcmmlCOMM_INSERT_SUBFIRST = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_INSERT_SUBFIRST)
        lcmmlCOMM_INSERT_BROTHERFIRST = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_INSERT_BROTHERFIRST)
        lcmmlCOMM_DELETE_NODE = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_DELETE_NODE)

        lcmmlCOMM_MOVELEFT = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVELEFT)
        lcmmlCOMM_MOVERIGHT = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVERIGHT)
        lcmmlCOMM_MOVEUP = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVEUP)
        lcmmlCOMM_MOVEDOWN = New C1.Win.C1Command.C1CommandLink(m_Parent.COMM_MOVEDOWN)

        lcmmMenu.CommandLinks.Add(lcmmlCOMM_ADDPRICEFROMLIST)
        ' The delimiters split the menu into groups: new price | insert child, insert sibling |
        ' left, right, up, down | delete | find. Find has its own separator, set when its link was
        ' created.
        lcmmlCOMM_INSERT_SUBFIRST.Delimiter = True
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_INSERT_SUBFIRST)
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_INSERT_BROTHERFIRST)
        lcmmlCOMM_MOVELEFT.Delimiter = True
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_MOVELEFT)
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_MOVERIGHT)
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_MOVEUP)
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_MOVEDOWN)
        lcmmlCOMM_DELETE_NODE.Delimiter = True
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_DELETE_NODE)
        lcmmMenu.CommandLinks.Add(lcmmlCOMM_FINDLIST)

        ' The holder ties the menu to m_GridList, so it opens on right-click over the list grid.
        m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridList, lcmmMenu)

    End Sub

#End Region


End Class
