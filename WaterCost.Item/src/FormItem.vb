' Hosts the editing tabs of one opened item: it builds every page control, tracks the page in the
' selected tab as m_ActivePage, and routes the shared add, delete, copy, paste, import, export,
' tree, detail and compute commands to that page. Commands are created once into
' C1HolderItemChild, and the Create*ToolBar functions build new toolbars whose links point at
' those same command objects, so enabling or disabling a command changes it on every toolbar that
' shows it. UpdateCommandState runs on each command-state query and sets the command groups from
' the active page's edit permission and its helpers. Activation inserts the refresh and compute
' links into the parent's toolbar, and deactivation and closing remove them. Closing offers a
' backup, Closed writes the shared ItemSetting back, and Disposed closes the item's connection.
Imports C1.Win.C1Command
Imports System.ComponentModel
Imports Crownwood.Magic.Controls
Imports CommonCSharp
Imports WaterCost.Module
Imports WaterCost.Win.Setting
Imports WaterCost.Win

#Region " Item Form "

Public Class FormItem

#Region " Property "

    ''' <summary>
    ''' The item whose connection, properties and permissions every page and command here works on;
    ''' set once in the constructor and used from then on.
    ''' </summary>
    Private m_Item As ItemModule
    ''' <summary>
    ''' Set in the constructor and set again from MdiParent in Load; supplies the shared item
    ''' toolbar, the open and save file dialogs, the item directory and the recent-item list.
    ''' </summary>
    Private m_Parent As FormMain
    ''' <summary>
    ''' Page control of the selected tab, or Nothing while a tab switch is in progress or when the
    ''' selected tab holds no IPageControls child. Handlers that use it without a check assume a
    ''' page is active; UpdateCommandState disables the main, tree and detail command groups when it
    ''' is Nothing.
    ''' </summary>
    Private m_ActivePage As IPageControls

    ''' <summary>
    ''' Kept in a field so its image list can be handed out through GetPriceImages.
    ''' </summary>
    Public m_priceCtr As PPriceCtr
    ''' <summary>
    ''' Kept in a field so COMM_COMPUTE_ONE_Click can call ComputeCurrent on the manual page; stays
    ''' Nothing if its construction threw in SpecialInitial.
    ''' </summary>
    Public m_manualCtr As PManualCtr
    Public ReadOnly Property TheItem() As ItemModule
        Get
            Return Me.m_Item
        End Get
    End Property
    ''' <summary>
    ''' Shared by every FormItem instance: read from ConfigManager by the first SpecialInitial and
    ''' written back by each Closed, so toggling ShowTitle in one open item changes it for all of
    ''' them.
    ''' </summary>
    Private Shared _setting As ItemSetting
    Public ReadOnly Property ItemSetting() As ItemSetting
        Get
            Return _setting
        End Get
    End Property
#End Region

#Region " 属性窗体 "

    ''' <summary>
    ''' Gold bar docked at the top that TabControlItem_SelectionChanged moves into whichever page is
    ''' opened read-only; its Text carries the reason.
    ''' </summary>
    Private LabelReadOnly As System.Windows.Forms.Label

#End Region


    ''' <summary>
    ''' Image collection taken from the price control in SpecialInitial and returned by
    ''' GetPriceImages.
    ''' </summary>
    Private _PriceImage As ImageList.ImageCollection
    ''' <summary>
    ''' Links to this form's refresh and compute commands, made once in InitialToolBar. The same
    ''' link objects are inserted into and removed from the parent's toolbar, so Remove finds
    ''' exactly what Insert added.
    ''' </summary>
    Private m_C1LinkRefresh As C1CommandLink, m_C1LinkComputeOne As C1CommandLink, m_C1LinkComputeAll As C1CommandLink

    ''' <summary>
    ''' Ten level commands, index 0 to 9, shown in the expand menu; the index of the clicked command
    ''' becomes the tree's ShowLevel.
    ''' </summary>
    Friend COMM_SHOWLEVLE() As C1Command
#Region " Construction control "


    ''' <summary>
    ''' InitializeComponent has to run before SpecialInitial, because SpecialInitial adds controls
    ''' to the designer's tab pages and commands to C1HolderItemChild.
    ''' </summary>
    Public Sub New(ByVal parent As FormMain, ByVal item As ItemModule)

        MyBase.New()

        ' 该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        If UITheme = UIConfig.UIThemeEnum.Xp Then
            WinUtility.ChangeUI(Me)
        End If

        ' m_Item must be set before SpecialInitial, since the property page is built from it and
        ' the other pages are built from this form.
        Me.m_Item = item
        Me.Text = item.TheProperty.ItemName
        m_Parent = parent

        SpecialInitial()
        ' The browser and Panel1 are hidden whatever the theme or item.
        AxWebBrowser1.Visible = False
        Panel1.Visible = False
    End Sub

#End Region

    ''' <summary>
    ''' Builds the command sets, then every page control, then selects the initial page. The three
    ''' Initial*ToolBar calls come first because the Create*ToolBar functions build links to those
    ''' command fields, so the fields must be set before anything calls them.
    ''' </summary>
    Public Sub SpecialInitial()
        ' Only the first form reads the setting; when ConfigManager returns Nothing a default
        ' ItemSetting is used and is saved on the first close.
        If _setting Is Nothing Then
            _setting = CType(ConfigManager.Read("ItemSetting"), ItemSetting)
            If _setting Is Nothing Then
                _setting = New ItemSetting()
            End If
        End If

        ' The label is built here but added to no page; SelectionChanged adds it to a page only
        ' when that page opens read-only.
        LabelReadOnly = New System.Windows.Forms.Label
        With LabelReadOnly
            .BackColor = System.Drawing.Color.Gold
            .Dock = System.Windows.Forms.DockStyle.Top
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(672, 20)
            .TabIndex = 0
            .TextAlign = System.Drawing.ContentAlignment.MiddleRight
            .Visible = False
        End With

        Me.InitialToolBar()
        Me.InitialDetailToolbar()
        Me.InitialTreeToolBar()

        PageProperty.Controls.Add(New PPropertyCtr(Me.m_Item) With {.Dock = DockStyle.Fill})
        PagePriceFee.Controls.Add(New PFeeCtr(Me) With {.Dock = DockStyle.Fill})
        ' Any exception from PManualCtr is swallowed: the manual page stays empty and m_manualCtr
        ' stays Nothing.
        Try
            m_manualCtr = New PManualCtr(Me)
            m_manualCtr.Dock = DockStyle.Fill
            Me.PageManual.Controls.Add(m_manualCtr)
        Catch ex As Exception

        End Try
        Me.PageMaterial.Controls.Add(New PMaterialCtr(Me) With {.Dock = DockStyle.Fill})
        Me.PageAssort.Controls.Add(New PAssortCtr(Me) With {.Dock = DockStyle.Fill})
        PageAppend.Controls.Add(New PAppendCtr(Me) With {.Dock = DockStyle.Fill})
        Me.PageMachine.Controls.Add(New PMachineCtr(Me) With {.Dock = DockStyle.Fill})

        ' The price control is created before its image list is read, and that list becomes the
        ' source for GetPriceImages.
        m_priceCtr = New PPriceCtr(Me)
        Me._PriceImage = m_priceCtr.ImageListIcon.Images
        m_priceCtr.Dock = DockStyle.Fill
        Me.PagePrice.Controls.Add(m_priceCtr)
        Me.PageSemiPrice.Controls.Add(New PSemiPriceCtr(Me) With {.Dock = DockStyle.Fill})
        PageTimeManul.Controls.Add(New PTimeManul(Me) With {.Dock = DockStyle.Fill})


        ' After a first failure, regOCX.bat is run to its end and PReport is constructed once
        ' more.
        Dim rpt As Control = Nothing
        ' If the second PReport construction in the Catch block also throws, the Finally block
        ' adds nothing, because rpt is still Nothing, and the exception leaves SpecialInitial.
        Try
            rpt = New PReport(Me)
        Catch ex As Exception
            Process.Start("regOCX.bat").WaitForExit()
            rpt = New PReport(Me)
        Finally
            If rpt IsNot Nothing Then
                rpt.Dock = DockStyle.Fill
                Me.PageAllTotal.Controls.Add(rpt)
            End If
        End Try

        ' The summary control gets the XP styling after construction and before it is added to its
        ' page; the same is done for the Pkiyun control below.
        Dim gljsum As New PGljSum(Me) With {
        .Dock = DockStyle.Fill,
        .Visible = True}
        If UITheme = UIConfig.UIThemeEnum.Xp Then
            WinUtility.ChangeCtr(gljsum)
        End If
        Me.PageGljSum.Controls.Add(gljsum)

        ' Unlike the other pages, this control is given only the item's connection, not the form.
        Dim ctl As New Pkiyun(Me.m_Item.Connection) With {.Dock = DockStyle.Fill, .Visible = True}
        If UITheme = UIConfig.UIThemeEnum.Xp Then
            WinUtility.ChangeCtr(ctl)
        End If
        Me.PageTalrelia.Controls.Add(ctl)

        ' Calling the handler directly, with Nothing arguments, sets m_ActivePage and the
        ' read-only state for the tab that is selected at startup, because no selection change has
        ' taken place yet.
        TabControlItem_SelectionChanged(Nothing, Nothing)

        ADLL.RDE()

        Try
            ' The CreateTableItemInfo script runs first against the item's database and then
            ' against the foundation connection; any error is ignored, and an error in the first
            ' statement also skips the second.
            SqlHelper.ExecuteNonQuery(m_Item.Connection, CommandType.Text, Resource.Items("CreateTableItemInfo"))
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CreateTableItemInfo"))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs on COMM_FILE_CLOSE's CommandStateQuery. With no active page or a read-only one, all
    ''' three command groups are disabled. With an editable page, a group is disabled only when the
    ''' matching helper is missing and is otherwise left as it was. The page then gets the last word
    ''' through XAfterAction(UpdateState). The idle timer is switched off for the body and back on
    ''' at the end.
    ''' </summary>
    Private Sub UpdateCommandState(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles COMM_FILE_CLOSE.CommandStateQuery
        C1CommandHolder.UseIdleTimer = False
        ' The parent's status text is refreshed on every state query, whatever the active page.
        m_Parent.GridInfo.Text = WinUtility.GetGridDescription()

        If (m_ActivePage Is Nothing) OrElse Not m_ActivePage.XAllowEdit Then
            SetMainToolBar(False)
            SetTreeToolBar(False)
            SetDetailToolBar(False)
        Else
            If m_ActivePage.XHelper Is Nothing Then
                SetMainToolBar(False)
            End If
            If m_ActivePage.XTreeHelper Is Nothing Then
                SetTreeToolBar(False)
            End If
            If m_ActivePage.XDetailHelper Is Nothing Then
                SetDetailToolBar(False)
            End If
            ' These five are enabled on any editable page, even one with no XHelper. DELETE, COPY
            ' and PASTE are not enabled here and keep whatever the step above or an earlier query
            ' left.
            COMM_ADD.Enabled = True
            COMM_IMPORT.Enabled = True
            COMM_IMPORTOTHER.Enabled = True
            COMM_IMPORTFILE.Enabled = True
            COMM_EXPORTFILE.Enabled = True
        End If

        If m_ActivePage IsNot Nothing Then
            ' Lets the page adjust command states after the generic rules, for example enabling
            ' commands that its own helpers allow.
            m_ActivePage.XAfterAction(XActionTypeEnum.UpdateState)
        End If
        C1CommandHolder.UseIdleTimer = True
    End Sub

    Public Function GetPriceImages() As ImageList.ImageCollection
        Return _PriceImage
    End Function


    ''' <summary>
    ''' Maps the active page type to its key column, export file extension and table list, whose
    ''' first entry is the master table. The SELECT text is built only when cmdStr arrives as
    ''' Nothing; import and export pass "" to skip it. For page types not listed, the ByRef values
    ''' keep what the caller passed in.
    ''' </summary>
    Private Sub GetColTableName(ByRef KeyCol As String, ByRef extName As String, ByRef tableNames As String(), ByVal dbName As String, ByRef cmdStr As String)
        Select Case m_ActivePage.XPageType
            Case CanDoEnum.ManualEnum
                KeyCol = "ManualCode"
                tableNames = New String() {"PriceManual"}
                extName = "rgj"
            Case CanDoEnum.MaterialEnum
                KeyCol = "MaterialCode"
                tableNames = New String() {"PriceMaterial"}
                extName = "clj"
            Case CanDoEnum.AssortEnum
                KeyCol = "AssortCode"
                tableNames = New String() {"PriceAssort", "PriceAssortDetail"}
                extName = "phb"
            Case CanDoEnum.MachineEnum
                KeyCol = "MachineCode"
                tableNames = New String() {"PriceMachine", "PriceMachineDetail"}
                extName = "jxj"
            Case CanDoEnum.FeeFsd
                KeyCol = "FeeSortID"
                tableNames = New String() {"ItemFetchFeeSort", "ItemFetchFee"}
                extName = "fee"
            Case CanDoEnum.AppendRationEnum
                KeyCol = "AppendRationCode"
                tableNames = New String() {"AppendRation", "AppendRationDetail"}
                extName = "apr"
            Case CanDoEnum.ProjPriceEnum
                KeyCol = "PriceID"
                tableNames = New String() {"ProjPrice", "ProjPriceAndRation", "ProjRation", "ProjRationDetail"}
                extName = "pri"
            Case CanDoEnum.ProjSemiPriceEnum
                KeyCol = "PriceCode"
                tableNames = New String() {"ProjSemiPrice", "ProjSemiRation", "ProjSemiRationDetail"}
                extName = "sem"
        End Select
        If cmdStr Is Nothing Then
            ' For example, with dbName "ItemA" on the material page this gives "SELECT * FROM
            ' ItemA..PriceMaterial ORDER BY MaterialCode ", a three-part name that reads the
            ' source database through this item's connection.
            cmdStr = String.Format("SELECT * FROM {0}..{1} ORDER BY {2} ", dbName, tableNames(0), KeyCol)
        End If
    End Sub

    ''' <summary>
    ''' Inserts the three links at positions 2, 3 and 4 so they appear together after the parent's
    ''' first two buttons, then clears ProjFee's cache each time this item becomes active.
    ''' </summary>
    Private Sub ApandToolbar()
        m_Parent.C1ToolBarItem.CommandLinks.Insert(2, m_C1LinkRefresh)
        m_Parent.C1ToolBarItem.CommandLinks.Insert(3, m_C1LinkComputeOne)
        m_Parent.C1ToolBarItem.CommandLinks.Insert(4, m_C1LinkComputeAll)
        ProjFee.ClearCach()
    End Sub

    ''' <summary>
    ''' Removes the same link objects that ApandToolbar inserted; it runs on both Deactivate and
    ''' Closed.
    ''' </summary>
    Private Sub RemoveToolbar()
        m_Parent.C1ToolBarItem.CommandLinks.Remove(m_C1LinkRefresh)
        m_Parent.C1ToolBarItem.CommandLinks.Remove(m_C1LinkComputeOne)
        m_Parent.C1ToolBarItem.CommandLinks.Remove(m_C1LinkComputeAll)
    End Sub

#Region " Main ToolBar "

    ''' <summary>
    ''' Switches all eight main commands together; UpdateCommandState later re-enables the add,
    ''' import and export commands on editable pages.
    ''' </summary>
    Private Sub SetMainToolBar(ByVal b As Boolean)
        COMM_ADD.Enabled = b
        COMM_DELETE.Enabled = b
        COMM_COPY.Enabled = b
        COMM_PASTE.Enabled = b
        COMM_IMPORTOTHER.Enabled = b
        COMM_IMPORTFILE.Enabled = b
        COMM_EXPORTFILE.Enabled = b
        COMM_IMPORT.Enabled = b
    End Sub


    Friend WithEvents COMM_ADD As C1Command
    Friend WithEvents COMM_DELETE As C1Command
    Friend WithEvents COMM_COPY As C1Command
    Friend WithEvents COMM_PASTE As C1Command
    Friend WithEvents COMM_IMPORTOTHER As C1Command
    Friend WithEvents COMM_IMPORTFILE As C1Command
    Friend WithEvents COMM_EXPORTFILE As C1Command
    ''' <summary>
    ''' A menu command whose two links run file import and import from another item; clicking the
    ''' menu itself runs file import only.
    ''' </summary>
    Friend WithEvents COMM_IMPORT As C1CommandMenu

    ''' <summary>
    ''' Each call returns a new toolbar with new links but the same shared commands, so pages can
    ''' each host one. Delimiters start new groups at copy and at import, which gives the groups
    ''' add/delete, copy/paste and import/export.
    ''' </summary>
    Public Function CreateToolbar() As C1.Win.C1Command.C1ToolBar
        Dim cmdAdd As C1.Win.C1Command.C1CommandLink, cmdDel As C1.Win.C1Command.C1CommandLink, cmdCopy As C1.Win.C1Command.C1CommandLink, _
            cmdPaste As C1.Win.C1Command.C1CommandLink, cmdExport As C1.Win.C1Command.C1CommandLink, cmdImport As C1.Win.C1Command.C1CommandLink

        cmdAdd = New C1.Win.C1Command.C1CommandLink(Me.COMM_ADD)
        cmdAdd.ButtonLook = ButtonLookFlags.TextAndImage
        cmdDel = New C1.Win.C1Command.C1CommandLink(Me.COMM_DELETE)
        cmdDel.ButtonLook = ButtonLookFlags.TextAndImage
        cmdCopy = New C1.Win.C1Command.C1CommandLink(Me.COMM_COPY)
        cmdCopy.ButtonLook = ButtonLookFlags.TextAndImage
        cmdCopy.Delimiter = True
        cmdPaste = New C1.Win.C1Command.C1CommandLink(Me.COMM_PASTE)
        cmdPaste.ButtonLook = ButtonLookFlags.TextAndImage
        cmdExport = New C1.Win.C1Command.C1CommandLink(Me.COMM_EXPORTFILE)
        cmdExport.ButtonLook = ButtonLookFlags.TextAndImage
        cmdImport = New C1.Win.C1Command.C1CommandLink(Me.COMM_IMPORT)
        cmdImport.ButtonLook = ButtonLookFlags.TextAndImage
        cmdImport.Delimiter = True

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdAdd)
        newToolbar.CommandLinks.Add(cmdDel)
        newToolbar.CommandLinks.Add(cmdCopy)
        newToolbar.CommandLinks.Add(cmdPaste)
        newToolbar.CommandLinks.Add(cmdImport)
        newToolbar.CommandLinks.Add(cmdExport)
        newToolbar.AutoSize = True
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(174, 24)
        newToolbar.Text = "通用"
        Return newToolbar

    End Function
    ''' <summary>
    ''' Variant for the summary page with only paste, import and export.
    ''' </summary>
    Public Function CreateGljToolbar() As C1.Win.C1Command.C1ToolBar
        Dim cmdPaste As C1.Win.C1Command.C1CommandLink, cmdExport As C1.Win.C1Command.C1CommandLink, cmdImport As C1.Win.C1Command.C1CommandLink

        cmdPaste = New C1.Win.C1Command.C1CommandLink(Me.COMM_PASTE)
        cmdPaste.ButtonLook = ButtonLookFlags.TextAndImage
        cmdExport = New C1.Win.C1Command.C1CommandLink(Me.COMM_EXPORTFILE)
        cmdExport.ButtonLook = ButtonLookFlags.TextAndImage
        cmdImport = New C1.Win.C1Command.C1CommandLink(Me.COMM_IMPORT)
        cmdImport.ButtonLook = ButtonLookFlags.TextAndImage
        cmdImport.Delimiter = True

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdPaste)
        newToolbar.CommandLinks.Add(cmdImport)
        newToolbar.CommandLinks.Add(cmdExport)
        newToolbar.AutoSize = True
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(174, 24)
        newToolbar.Text = "工料机汇总"
        Return newToolbar

    End Function

    ''' <summary>
    ''' Variant for the manual page: add and delete, then import and export, with no copy or paste.
    ''' </summary>
    Public Function CreateToolbarManual() As C1.Win.C1Command.C1ToolBar
        Dim cmdAdd As C1.Win.C1Command.C1CommandLink, cmdDel As C1.Win.C1Command.C1CommandLink
        cmdAdd = New C1.Win.C1Command.C1CommandLink(Me.COMM_ADD)
        cmdAdd.ButtonLook = ButtonLookFlags.TextAndImage
        cmdDel = New C1.Win.C1Command.C1CommandLink(Me.COMM_DELETE)
        cmdDel.ButtonLook = ButtonLookFlags.TextAndImage
        Dim cmdExport As New C1CommandLink(Me.COMM_EXPORTFILE)
        cmdExport.ButtonLook = ButtonLookFlags.TextAndImage
        Dim cmdImport As New C1CommandLink(Me.COMM_IMPORT)
        cmdImport.ButtonLook = ButtonLookFlags.TextAndImage
        cmdImport.Delimiter = True

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdAdd)
        newToolbar.CommandLinks.Add(cmdDel)
        newToolbar.CommandLinks.Add(cmdImport)
        newToolbar.CommandLinks.Add(cmdExport)

        newToolbar.AutoSize = True
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(174, 24)
        newToolbar.Text = "通用"
        Return newToolbar

    End Function


    ''' <summary>
    ''' Creates the main commands, registers them in C1HolderItemChild, fills the import submenu
    ''' with file import first and import-from-item second, and builds the three links that
    ''' ApandToolbar later puts on the parent's toolbar.
    ''' </summary>
    Private Sub InitialToolBar()

        COMM_ADD = New C1.Win.C1Command.C1Command
        COMM_DELETE = New C1.Win.C1Command.C1Command
        COMM_COPY = New C1.Win.C1Command.C1Command
        COMM_PASTE = New C1.Win.C1Command.C1Command
        COMM_IMPORTOTHER = New C1.Win.C1Command.C1Command
        COMM_IMPORTFILE = New C1.Win.C1Command.C1Command
        COMM_EXPORTFILE = New C1.Win.C1Command.C1Command
        COMM_IMPORT = New C1.Win.C1Command.C1CommandMenu

        Me.C1HolderItemChild.Commands.Add(COMM_ADD)
        Me.C1HolderItemChild.Commands.Add(COMM_DELETE)
        Me.C1HolderItemChild.Commands.Add(COMM_COPY)
        Me.C1HolderItemChild.Commands.Add(COMM_PASTE)
        Me.C1HolderItemChild.Commands.Add(COMM_IMPORTOTHER)
        Me.C1HolderItemChild.Commands.Add(COMM_IMPORTFILE)
        Me.C1HolderItemChild.Commands.Add(COMM_EXPORTFILE)
        Me.C1HolderItemChild.Commands.Add(COMM_IMPORT)
        Dim cmdImportO As C1CommandLink, cmdImportF As C1CommandLink

        cmdImportO = New C1.Win.C1Command.C1CommandLink(COMM_IMPORTOTHER)
        cmdImportF = New C1.Win.C1Command.C1CommandLink(COMM_IMPORTFILE)
        COMM_IMPORT.CommandLinks.Add(cmdImportF)
        COMM_IMPORT.CommandLinks.Add(cmdImportO)

        ' These links wrap COMM_VIEW_REFRESH, COMM_COMPUTE_ONE and COMM_COMPUTE_ALL, which this
        ' method does not create; only the links are placed on the parent's toolbar.
        m_C1LinkRefresh = New C1.Win.C1Command.C1CommandLink(Me.COMM_VIEW_REFRESH)
        m_C1LinkRefresh.Text = "刷新"
        m_C1LinkRefresh.ButtonLook = ButtonLookFlags.TextAndImage

        m_C1LinkComputeOne = New C1.Win.C1Command.C1CommandLink(Me.COMM_COMPUTE_ONE)
        m_C1LinkComputeOne.Text = "计算当前"
        m_C1LinkComputeOne.ButtonLook = ButtonLookFlags.TextAndImage

        m_C1LinkComputeAll = New C1.Win.C1Command.C1CommandLink(Me.COMM_COMPUTE_ALL)
        m_C1LinkComputeAll.Text = "全部计算"
        m_C1LinkComputeAll.ButtonLook = ButtonLookFlags.TextAndImage

        ' Image indexes point into the command holder's image list; COMM_IMPORTOTHER gets no
        ' image, and COMM_IMPORT shares index 5 with file import.
        COMM_ADD.ImageIndex = 1
        COMM_ADD.Text = "添加"
        COMM_DELETE.ImageIndex = 0
        COMM_DELETE.Text = "删除"
        COMM_COPY.ImageIndex = 2
        COMM_COPY.Text = "复制"
        COMM_PASTE.ImageIndex = 3
        COMM_PASTE.Text = "粘贴"
        COMM_IMPORTOTHER.Text = "从项目导入"
        COMM_EXPORTFILE.ImageIndex = 6
        COMM_EXPORTFILE.Text = "导出"

        COMM_IMPORTFILE.ImageIndex = 5
        COMM_IMPORTFILE.Text = "从文件导入"
        COMM_IMPORT.ImageIndex = 5
        COMM_IMPORT.Text = "导入"

    End Sub

#End Region

#Region " Tree ToolBar "

    Friend WithEvents COMM_MOVELEFT As C1Command
    Friend WithEvents COMM_MOVERIGHT As C1Command
    Friend WithEvents COMM_MOVEUP As C1Command
    Friend WithEvents COMM_MOVEDOWN As C1Command
    Friend WithEvents COMM_DELETE_NODE As C1Command
    Friend WithEvents COMM_INSERT_BROTHERFIRST As C1Command
    Friend WithEvents COMM_INSERT_SUBFIRST As C1Command
    Friend WithEvents COMM_TREELEVEL As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents COMM_LOCKDRAG As C1Command

    ''' <summary>
    ''' Creates the tree-editing commands and the expand menu with its ten level entries, all
    ''' registered in C1HolderItemChild so any tree toolbar built later can link to them.
    ''' </summary>
    Private Sub InitialTreeToolBar()
        COMM_INSERT_SUBFIRST = New C1.Win.C1Command.C1Command
        COMM_INSERT_BROTHERFIRST = New C1.Win.C1Command.C1Command
        COMM_MOVELEFT = New C1.Win.C1Command.C1Command
        COMM_MOVERIGHT = New C1.Win.C1Command.C1Command
        COMM_MOVEUP = New C1.Win.C1Command.C1Command
        COMM_MOVEDOWN = New C1.Win.C1Command.C1Command
        COMM_DELETE_NODE = New C1.Win.C1Command.C1Command
        COMM_LOCKDRAG = New C1.Win.C1Command.C1Command
        COMM_TREELEVEL = New C1.Win.C1Command.C1CommandMenu
        ' The array holds exactly ten commands; COMM_TREELEVEL_Popup caps the shown level at 9 and
        ' COMM_TREELEVEL_Click sets 9, both relying on this length.
        COMM_SHOWLEVLE = New C1Command() {New C1Command, New C1Command, New C1Command, New C1Command, New C1Command, _
            New C1Command, New C1Command, New C1Command, New C1Command, New C1Command}

        Me.C1HolderItemChild.Commands.Add(COMM_INSERT_SUBFIRST)
        Me.C1HolderItemChild.Commands.Add(COMM_INSERT_BROTHERFIRST)
        Me.C1HolderItemChild.Commands.Add(COMM_MOVELEFT)
        Me.C1HolderItemChild.Commands.Add(COMM_MOVERIGHT)
        Me.C1HolderItemChild.Commands.Add(COMM_MOVEUP)
        Me.C1HolderItemChild.Commands.Add(COMM_MOVEDOWN)
        Me.C1HolderItemChild.Commands.Add(COMM_DELETE_NODE)
        Me.C1HolderItemChild.Commands.Add(COMM_LOCKDRAG)
        Me.C1HolderItemChild.Commands.Add(COMM_TREELEVEL)

        COMM_INSERT_SUBFIRST.ImageIndex = 13
        COMM_INSERT_SUBFIRST.Text = "下级插入"
        ' Shortcuts Ctrl+A, Ctrl+B, Ctrl+L, Ctrl+R, Ctrl+U and Ctrl+D belong to the commands and
        ' work wherever the holder handles keys, not only on a toolbar.
        COMM_INSERT_SUBFIRST.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        COMM_INSERT_BROTHERFIRST.ImageIndex = 15
        COMM_INSERT_BROTHERFIRST.Text = "同级插入"
        COMM_INSERT_BROTHERFIRST.Shortcut = System.Windows.Forms.Shortcut.CtrlB
        COMM_DELETE_NODE.ImageIndex = 16
        COMM_DELETE_NODE.Text = "删除节点"
        COMM_MOVELEFT.ImageIndex = 17
        COMM_MOVELEFT.Text = "升级"
        COMM_MOVELEFT.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        COMM_MOVERIGHT.ImageIndex = 18
        COMM_MOVERIGHT.Text = "降级"
        COMM_MOVERIGHT.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        COMM_MOVEUP.ImageIndex = 19
        COMM_MOVEUP.Text = "上移"
        COMM_MOVEUP.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        COMM_MOVEDOWN.ImageIndex = 20
        COMM_MOVEDOWN.Text = "下移"
        COMM_MOVEDOWN.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        COMM_TREELEVEL.ImageIndex = 22
        COMM_TREELEVEL.Text = "展开"
        COMM_TREELEVEL.ToolTipText = "按级别展开树"

        COMM_LOCKDRAG.ImageIndex = 21
        COMM_LOCKDRAG.Text = "拖动"
        COMM_LOCKDRAG.ToolTipText = "拖动节点"

        Dim cmdLinkLevel As C1.Win.C1Command.C1CommandLink
        ' The TREE_LEVEL resource is split on '|' and has to give at least ten names, or tl(i)
        ' throws for the higher indexes.
        Dim tl() As String = Resource.Items("TREE_LEVEL", "|"c)
        For i As Integer = 0 To COMM_SHOWLEVLE.Length - 1
            Me.C1HolderItemChild.Commands.Add(COMM_SHOWLEVLE(i))
            COMM_SHOWLEVLE(i).Text = tl(i)
            ' All ten share one handler, which finds the level by comparing the sender with each
            ' array entry.
            AddHandler COMM_SHOWLEVLE(i).Click, AddressOf COMM_SHOWLEVEL_Click
            cmdLinkLevel = New C1.Win.C1Command.C1CommandLink(COMM_SHOWLEVLE(i))
            Me.COMM_TREELEVEL.CommandLinks.Add(cmdLinkLevel)
        Next
    End Sub


    ''' <summary>
    ''' Tree toolbar for pages that only browse the tree: the expand menu and the drag toggle.
    ''' </summary>
    Public Function CreateTreeToolBar() As C1.Win.C1Command.C1ToolBar
        Dim cmdTreeLevel As C1.Win.C1Command.C1CommandLink, cmdLockDrag As C1.Win.C1Command.C1CommandLink

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        cmdLockDrag = New C1.Win.C1Command.C1CommandLink(Me.COMM_LOCKDRAG)
        cmdTreeLevel = New C1.Win.C1Command.C1CommandLink(Me.COMM_TREELEVEL)

        cmdLockDrag.ButtonLook = ButtonLookFlags.TextAndImage
        cmdTreeLevel.ButtonLook = ButtonLookFlags.TextAndImage

        newToolbar.SuspendLayout()
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdTreeLevel)
        newToolbar.CommandLinks.Add(cmdLockDrag)
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(500, 24)
        newToolbar.AutoSize = True
        newToolbar.ResumeLayout(False)
        Return newToolbar

    End Function
    ''' <summary>
    ''' Full tree toolbar: insert child and sibling, copy and paste, the four move commands, delete
    ''' node and the expand menu. The Delimiter flags on copy, move-left and delete-node split these
    ''' into groups.
    ''' </summary>
    Public Function CreateTreetoolBarManulDetail() As C1.Win.C1Command.C1ToolBar
        Dim cmdInsertSub As C1CommandLink, cmdInsertBroth As C1CommandLink
        Dim cmdInsertSub2 As C1CommandLink, cmdInsertBroth2 As C1CommandLink
        Dim cmdDelnode As C1CommandLink, cmdLeft As C1CommandLink, cmdRight As C1CommandLink, cmdUp As C1CommandLink, cmdDown As C1CommandLink, cmdTreeLevel As C1CommandLink
        Dim cmdCopy As C1CommandLink, cmdPaste As C1CommandLink

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        cmdInsertSub = New C1CommandLink(Me.COMM_INSERT_SUBFIRST)
        cmdInsertBroth = New C1CommandLink(Me.COMM_INSERT_BROTHERFIRST)
        cmdInsertSub2 = New C1CommandLink(COMM_INSERT_SUBFIRST)
        cmdInsertBroth2 = New C1CommandLink(COMM_INSERT_BROTHERFIRST)
        cmdDelnode = New C1CommandLink(Me.COMM_DELETE_NODE)
        cmdLeft = New C1CommandLink(Me.COMM_MOVELEFT)
        cmdRight = New C1CommandLink(Me.COMM_MOVERIGHT)
        cmdUp = New C1CommandLink(Me.COMM_MOVEUP)
        cmdDown = New C1CommandLink(Me.COMM_MOVEDOWN)

        cmdInsertBroth.ButtonLook = ButtonLookFlags.TextAndImage
        cmdInsertSub.ButtonLook = ButtonLookFlags.TextAndImage
        cmdDelnode.ButtonLook = ButtonLookFlags.TextAndImage
        cmdLeft.ButtonLook = ButtonLookFlags.TextAndImage
        cmdRight.ButtonLook = ButtonLookFlags.TextAndImage
        cmdDown.ButtonLook = ButtonLookFlags.TextAndImage
        cmdUp.ButtonLook = ButtonLookFlags.TextAndImage

        cmdCopy = New C1CommandLink(Me.COMM_COPY)
        cmdCopy.ButtonLook = ButtonLookFlags.TextAndImage
        cmdCopy.Delimiter = True
        cmdPaste = New C1CommandLink(Me.COMM_PASTE)
        cmdPaste.ButtonLook = ButtonLookFlags.TextAndImage

        newToolbar.CommandLinks.Add(cmdInsertSub)
        newToolbar.CommandLinks.Add(cmdInsertBroth)
        newToolbar.CommandLinks.Add(cmdCopy)
        newToolbar.CommandLinks.Add(cmdPaste)
        cmdLeft.Delimiter = True
        newToolbar.CommandLinks.Add(cmdLeft)
        newToolbar.CommandLinks.Add(cmdRight)
        newToolbar.CommandLinks.Add(cmdUp)
        newToolbar.CommandLinks.Add(cmdDown)
        cmdDelnode.Delimiter = True
        newToolbar.CommandLinks.Add(cmdDelnode)

        cmdTreeLevel = New C1CommandLink(Me.COMM_TREELEVEL)
        cmdTreeLevel.ButtonLook = ButtonLookFlags.TextAndImage

        newToolbar.SuspendLayout()
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdTreeLevel)
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(500, 24)
        newToolbar.AutoSize = True
        newToolbar.ResumeLayout(False)
        Return newToolbar

    End Function


    ''' <summary>
    ''' Switches all tree commands together; turning them off also clears the drag toggle's check
    ''' mark.
    ''' </summary>
    Public Sub SetTreeToolBar(ByVal b As Boolean)
        COMM_INSERT_SUBFIRST.Enabled = b
        COMM_INSERT_BROTHERFIRST.Enabled = b
        COMM_DELETE_NODE.Enabled = b
        COMM_MOVELEFT.Enabled = b
        COMM_MOVERIGHT.Enabled = b
        COMM_MOVEUP.Enabled = b
        COMM_MOVEDOWN.Enabled = b
        COMM_LOCKDRAG.Enabled = b
        COMM_TREELEVEL.Enabled = b
        If Not b Then
            COMM_LOCKDRAG.Checked = False
        End If
    End Sub

#End Region


#Region " Detail ToolBar "
    Friend WithEvents COMM_DETAIL_ADD As C1Command
    Friend WithEvents COMM_DETAIL_DEL As C1Command
    'REPLACE
    Friend WithEvents COMM_DETAIL_REPLACE As C1Command
    Friend WithEvents COMM_DETAIL_COPY As C1Command
    Friend WithEvents COMM_DETAIL_PASTE As C1Command


    ''' <summary>
    ''' Switches all five detail commands together for the component grid of the active page.
    ''' </summary>
    Public Sub SetDetailToolBar(ByVal b As Boolean)
        COMM_DETAIL_ADD.Enabled = b
        COMM_DETAIL_DEL.Enabled = b
        COMM_DETAIL_REPLACE.Enabled = b
        COMM_DETAIL_COPY.Enabled = b
        COMM_DETAIL_PASTE.Enabled = b
    End Sub


    ''' <summary>
    ''' Creates the detail commands that CreateDetailToolBar links to; they reuse the add, delete,
    ''' copy and paste images of the main set, and replace uses image 11.
    ''' </summary>
    Private Sub InitialDetailToolbar()

        COMM_DETAIL_ADD = New C1.Win.C1Command.C1Command
        COMM_DETAIL_DEL = New C1.Win.C1Command.C1Command
        COMM_DETAIL_REPLACE = New C1.Win.C1Command.C1Command
        COMM_DETAIL_COPY = New C1.Win.C1Command.C1Command
        COMM_DETAIL_PASTE = New C1.Win.C1Command.C1Command

        ' add the new menu to the CommandHolder
        Me.C1HolderItemChild.Commands.Add(COMM_DETAIL_ADD)
        Me.C1HolderItemChild.Commands.Add(COMM_DETAIL_DEL)
        Me.C1HolderItemChild.Commands.Add(COMM_DETAIL_REPLACE)
        Me.C1HolderItemChild.Commands.Add(COMM_DETAIL_COPY)
        Me.C1HolderItemChild.Commands.Add(COMM_DETAIL_PASTE)

        COMM_DETAIL_ADD.ImageIndex = 1
        COMM_DETAIL_ADD.Text = "添加"
        COMM_DETAIL_DEL.ImageIndex = 0
        COMM_DETAIL_DEL.Text = "删除"
        COMM_DETAIL_REPLACE.ImageIndex = 11
        COMM_DETAIL_REPLACE.Text = "替换"
        COMM_DETAIL_COPY.ImageIndex = 2
        COMM_DETAIL_COPY.Text = "复制"
        COMM_DETAIL_PASTE.ImageIndex = 3
        COMM_DETAIL_PASTE.Name = "COMM_DETAIL_PASTE"
        COMM_DETAIL_PASTE.Text = "粘贴"

    End Sub

    ''' <summary>
    ''' Each call builds a new toolbar of links to the shared detail commands, with a delimiter
    ''' before copy; only add gets its own tooltip.
    ''' </summary>
    Public Function CreateDetailToolBar() As C1.Win.C1Command.C1ToolBar
        Dim cmdAdd As C1.Win.C1Command.C1CommandLink, cmdDel As C1.Win.C1Command.C1CommandLink
        Dim cmdCopy As C1.Win.C1Command.C1CommandLink, cmdPaste As C1.Win.C1Command.C1CommandLink
        'REPLACE
        Dim cmdReplace As C1.Win.C1Command.C1CommandLink
        cmdAdd = New C1.Win.C1Command.C1CommandLink(Me.COMM_DETAIL_ADD)
        cmdDel = New C1.Win.C1Command.C1CommandLink(Me.COMM_DETAIL_DEL)
        cmdReplace = New C1.Win.C1Command.C1CommandLink(Me.COMM_DETAIL_REPLACE)
        cmdCopy = New C1.Win.C1Command.C1CommandLink(Me.COMM_DETAIL_COPY)
        cmdPaste = New C1.Win.C1Command.C1CommandLink(Me.COMM_DETAIL_PASTE)
        cmdCopy.Delimiter = True

        cmdAdd.ButtonLook = ButtonLookFlags.TextAndImage
        cmdDel.ButtonLook = ButtonLookFlags.TextAndImage
        cmdReplace.ButtonLook = ButtonLookFlags.TextAndImage
        cmdCopy.ButtonLook = ButtonLookFlags.TextAndImage
        cmdPaste.ButtonLook = ButtonLookFlags.TextAndImage

        cmdAdd.ToolTipText = "添加组成"

        Dim newToolbar As New C1.Win.C1Command.C1ToolBar
        newToolbar.CommandHolder = Me.C1HolderItemChild
        newToolbar.CommandLinks.Add(cmdAdd)
        newToolbar.CommandLinks.Add(cmdDel)
        newToolbar.CommandLinks.Add(cmdReplace)
        newToolbar.CommandLinks.Add(cmdCopy)
        newToolbar.CommandLinks.Add(cmdPaste)
        newToolbar.SuspendLayout()
        newToolbar.Movable = False
        newToolbar.Size = New System.Drawing.Size(123, 24)
        newToolbar.AutoSize = True
        newToolbar.ResumeLayout()
        Return newToolbar

    End Function


#End Region

    ''' <summary>
    ''' Reloads the item's properties and retitles the form; Save As calls it after renaming so the
    ''' caption shows the new name.
    ''' </summary>
    Public Sub RefreshItemProperty()
        m_Item.TheProperty.ReloadAll()
        Me.Text = m_Item.TheProperty.ItemName
    End Sub

    ''' <summary>
    ''' m_Parent is replaced with the MDI parent here, so the form must be shown as an MDI child of
    ''' a FormMain. The title check mark is synced with the shared setting.
    ''' </summary>
    Private Sub FormItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_Parent = CType(Me.MdiParent, FormMain)
        COMM_TOOL_TITLE.Checked = Me.ItemSetting.ShowTitle
    End Sub

    ''' <summary>
    ''' Every Activated adds the three links to the parent toolbar, and every Deactivate removes
    ''' them. The two must stay paired or the links are duplicated; Closed removes them too, as
    ''' Mono raises no Deactivate when the last MDI child closes.
    ''' </summary>
    Private Sub FormItem_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Idle-time state updates are on while this form is active, so UpdateCommandState keeps
        ' the commands current.
        C1HolderItemChild.StateUpdateOnIdle = True
        Me.ApandToolbar()
    End Sub

    Private Sub FormItem_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MdiChildActivate
        ' MdiChildActivate and Enter only switch idle-time updates back on; they do not touch the
        ' parent's toolbar.
        C1HolderItemChild.StateUpdateOnIdle = True
    End Sub

    Private Sub FormItem_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        C1HolderItemChild.StateUpdateOnIdle = True
    End Sub

    Private Sub FormItem_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Turns idle-time updates off and takes the links off the parent's toolbar, pairing with
        ' Activated.
        C1HolderItemChild.StateUpdateOnIdle = False
        RemoveToolbar()
    End Sub

    Private Sub FormItem_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        ' Leave stops idle updates but, unlike Deactivate, leaves the parent's toolbar alone.
        C1HolderItemChild.StateUpdateOnIdle = False
    End Sub

    ''' <summary>
    ''' The active page's pending edit is finished before anything else, the shared setting is
    ''' saved, the item is recorded as recent, and the links are removed as the summary above
    ''' requires.
    ''' </summary>
    Private Sub FormItem_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If m_ActivePage IsNot Nothing Then
            m_ActivePage.XFinishEditing()
        End If
        ConfigManager.Write("ItemSetting", Me._setting)
        m_Parent.SetRecentItem(m_Item.DBName, m_Item.TheProperty.ItemName)
        RemoveToolbar()
    End Sub

    Private Sub FormItem_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The connection is owned by this form: after Disposed, m_Item can no longer query the
        ' database.
        m_Item.Connection.Close()
        m_Item.Connection.Dispose()
    End Sub

    ''' <summary>
    ''' Asks whether to back up before closing, unless ConstSring.WState is 1 or
    ''' LoginConfig.NotAutoBackup is set. No closes at once, Cancel stops the close, and Yes runs a
    ''' backup. A failed backup only shows a message and the close goes ahead.
    ''' </summary>
    Private Sub FormItem_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If ConstSring.WState = 1 Then
            Return
        End If
        Dim config As LoginConfig = CType(ConfigManager.Read("LoginConfig"), LoginConfig)
        If config.NotAutoBackup Then
            Return
        End If

        Dim dr As DialogResult = System.Windows.Forms.MessageBox.Show( _
            "请定期备份项目,建议在正式投标前每天或者每次较大修改后及时备份." + _
            "是否立即备份项目 [" + m_Item.TheProperty.ItemName + " ]", _
            "项目管理", System.Windows.Forms.MessageBoxButtons.YesNoCancel, _
            System.Windows.Forms.MessageBoxIcon.Warning, _
            System.Windows.Forms.MessageBoxDefaultButton.Button1)
        If dr = DialogResult.No Then
            Return
        ElseIf dr = Windows.Forms.DialogResult.Cancel Then
            e.Cancel = True
            Return
        Else
            Try
                ' The suggested name is the item name followed by a timestamp in brackets; ".kyn"
                ' is appended to whatever name the user confirms.
                With New OpenSqlFileDialog(True, m_Item.TheProperty.ItemName + "(" + DateTime.Now.ToString("yyyy-MM-dd-HHmmss") + ")")
                    If .ShowDialog() = DialogResult.OK Then
                        Me.Refresh()
                        Me.Cursor = Cursors.WaitCursor
                        ' A successful backup is logged twice, to the XML log and to the SQL log
                        ' on the foundation connection, both with the action "备份".
                        If Not WaterCost.Module.DBUtility.BackupDataBase(m_Item.DBName, .FileName + ".kyn") Then
                            Resource.ShowMessage("EMPORT_ITEM_FAILED")
                        Else
                            WinUtility.SetLogXML(m_Item.DBName, m_Item.TheProperty.ItemName, .FileName + ".kyn", "备份")
                            WinUtility.SetLogSQL(FoundationConnstr.ConnStr, FoundationConnstr.UserName, m_Item.TheProperty.ItemName, m_Item.DBName, "备份", -1, "", "", .FileName + ".kyn")
                        End If

                    End If
                End With
            Catch ex As Exception
                Resource.ShowMessage("EMPORT_ITEM_FAILED")
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Before the tab changes, the page being left gets XAfterAction(DisActive) and its edit claim
    ''' is released through DisableCanDo. The price flag comes from whether SelectedTab is
    ''' PagePrice, the same flag SelectionChanged passed to EnableCanDo. m_ActivePage is then
    ''' cleared so no command reaches the old page.
    ''' </summary>
    Private Sub TabControlItem_SelectionChanging(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlItem.SelectionChanging
        If m_ActivePage Is Nothing Then
            Exit Sub
        End If
        Dim seletedPage As Crownwood.Magic.Controls.TabPage = TabControlItem.SelectedTab
        m_ActivePage.XAfterAction(XActionTypeEnum.DisActive)
        If seletedPage Is PagePrice Then
            m_Item.DisableCanDo(m_ActivePage.XPageType, True)
        Else
            m_Item.DisableCanDo(m_ActivePage.XPageType, False)
        End If

        m_ActivePage = Nothing
    End Sub

    ''' <summary>
    ''' Takes the first IPageControls child of the newly selected tab as the active page and decides
    ''' whether it may be edited. Tabs with no controls or no such child leave m_ActivePage as
    ''' Nothing, which makes UpdateCommandState disable the command groups.
    ''' </summary>
    Private Sub TabControlItem_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlItem.SelectionChanged
        m_ActivePage = Nothing
        Dim c As IPageControls = Nothing
        Dim b As Boolean
        Dim page As Crownwood.Magic.Controls.TabPage = Me.TabControlItem.SelectedTab
        If page Is Nothing Then
            Return
        End If
        If page.Controls.Count = 0 Then
            Return
        End If
        For Each child As Control In page.Controls
            If TypeOf child Is IPageControls Then
                c = CType(child, IPageControls)
                Exit For
            End If
        Next
        If c Is Nothing Then
            Return
        End If

        m_ActivePage = c
        Me.Cursor = Cursors.WaitCursor
        ' The user needs the page type's bit in UserCanDo: when XPageType is MaterialEnum and
        ' UserCanDo includes that bit, the And is non-zero and b is True.
        b = Not (m_Item.UserCanDo And c.XPageType) = 0
        If b Then
            ' EnableCanDo tries to claim the page type for this user. When the recorded claim
            ' holder is the current user, editing is allowed even if the claim call returned
            ' False.
            b = m_Item.EnableCanDo(c.XPageType, page Is PagePrice)
            If FoundationConnstr.UserName = m_Item.GetCanDoUser(c.XPageType, page Is PagePrice) Then
                b = True
            End If
            If Not b Then
                ' The read-only text names the user recorded by GetCanDoUser for this page type.
                LabelReadOnly.Text = Resource.Items("READONLY_OTEROPEN", m_Item.GetCanDoUser(c.XPageType, page Is PagePrice))
            End If
        Else
            LabelReadOnly.Text = Resource.Items("READONLY_CANNTDO")
        End If
        If b Then
            LabelReadOnly.Visible = False
            c.XAllowEdit = True
        Else
            LabelReadOnly.Visible = True
            ' A control can have only one parent, so adding the label here moves it from whatever
            ' page showed it before.
            page.Controls.Add(LabelReadOnly)
            c.XAllowEdit = False
        End If
        ' The page reloads after XAllowEdit is set, so it loads in the right edit mode, and then
        ' applies the shared title setting.
        c.XRefresh()
        c.XSetTitleVisual(Me._setting.ShowTitle)
        Select Case m_ActivePage.XPageType
            ' These five page types are exactly those that COMM_COMPUTE_ONE_Click handles; every
            ' other page disables compute-current.
            Case CanDoEnum.AssortEnum, CanDoEnum.MachineEnum, CanDoEnum.ProjSemiPriceEnum, CanDoEnum.ProjPriceEnum, CanDoEnum.ManualEnum
                COMM_COMPUTE_ONE.Enabled = True
            Case Else
                COMM_COMPUTE_ONE.Enabled = False
        End Select
        Me.Cursor = Cursors.Default
    End Sub

#Region " Menu "

    ''' <summary>
    ''' Saves the item under a new name: a backup is written to a temporary file in the data
    ''' directory and restored as a new database. On success the open connection switches to that
    ''' database, so from then on this form edits the copy and not the original. The temporary file
    ''' is deleted on both paths.
    ''' </summary>
    Private Sub COMM_FILE_SAVEAS_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FILE_SAVEAS.Click
        Dim bakFile As String
        Dim newName As String
        Dim newDbName As String = Nothing
        Dim oldName As String = ""
        Dim oldDBName As String = ""

        'get new database name
        newName = GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("ITEM_NAME_SAVEAS"), "")
        ' Asks again while the name is taken; an empty answer ends the loop and the later check
        ' then cancels the operation.
        While newName.Length > 0 AndAlso DBUtility.ExistsItemName(newName, "")
            Resource.ShowMessage("ITEM_NAME_EXIT")
            newName = GetInput.GetInputString(Resource.Items("INPUT"), Resource.Items("ITEM_NAME_SAVEAS"), "")
        End While

        If newName.Length = 0 Then
            Return
        End If
        Dim dataDir As String = DBUtility.GetDataDir()

        'backup item to default dir
        bakFile = dataDir + System.Guid.NewGuid().ToString("N")

        DBUtility.BackupDataBase(m_Item.DBName, bakFile)

        oldDBName = m_Item.DBName
        oldName = m_Item.TheProperty.ItemName

        Me.Cursor = Cursors.WaitCursor
        If DBUtility.RestoreDataBase(newDbName, bakFile, m_Parent.GetItemDir) Then
            m_Item.Connection.ChangeDatabase(newDbName)
            ' The rename runs on the restored database, since the connection was switched on the
            ' line before.
            m_Item.TheProperty.ReName(newName)
            DBUtility.TalreliaMasterDetailImportSaveAs(newDbName, m_Parent.GetItemDir(), newName, ADLL.U())
            WinUtility.SetLogXML(newDbName, newName, m_Parent.GetItemDir(), "另存")
            WinUtility.SetLogSQL(FoundationConnstr.ConnStr, FoundationConnstr.UserName, oldName, oldDBName, "另存", m_Item.TheProperty.RationSort, newName, newDbName, "")

            Me.RefreshItemProperty()
        Else
            Resource.ShowMessage("SAVEAS_FAILED")
        End If
        'delete temp file
        DBUtility.DeleteFile(bakFile)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_FILE_CLOSE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FILE_CLOSE.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only a user whose UserCanDo equals AllEnum may open the user dialog.
    ''' </summary>
    Private Sub COMM_FILE_USERS_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FILE_USERS.Click
        If m_Item.UserCanDo <> CanDoEnum.AllEnum Then
            Resource.ShowMessage("ONLY_OWER_CANDO")
            Return
        End If
        Dim dlg As New ItemUserDlg(m_Item.Connection)
        dlg.ShowDialog()
    End Sub

#End Region

#Region " MainToolBar Event "

    ''' <summary>
    ''' Each main-command handler finishes the page's pending cell edit before acting, so the
    ''' operation sees the edited value.
    ''' </summary>
    Private Sub COMM_ADD_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADD.Click
        m_ActivePage.XFinishEditing()
        m_ActivePage.XAdd()
    End Sub

    ''' <summary>
    ''' Deletes the selected rows of the main grid only when the selection is valid and the cursor
    ''' row is below the fixed rows. If the bound table has an AllowDelete column, a single selected
    ''' row with AllowDelete False blocks the whole delete: with rows 3 to 5 selected and row 4
    ''' marked False, a message is shown and nothing is removed.
    ''' </summary>
    Private Sub COMM_DELETE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETE.Click

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(m_ActivePage.XHelper, WaterCost.Win.DataHelper).Grid
        If grid.Selection.IsValid AndAlso grid.Row >= grid.Rows.Fixed Then
            Dim col As System.Data.DataColumn
            Dim colIndex, x As Integer, dataView As System.Data.DataRowView
            m_ActivePage.XFinishEditing()
            ' The grid's DataSource has to be a DataView for this cast; the column is looked up by
            ' name, so a table without AllowDelete deletes freely.
            col = CType(CType(grid.DataSource, System.Data.DataView).Table, System.Data.DataTable).Columns("AllowDelete")
            If Not col Is Nothing Then
                colIndex = col.Ordinal
                For x = grid.Selection.TopRow To grid.Selection.BottomRow
                    dataView = CType(grid.Rows(x).DataSource, System.Data.DataRowView)
                    If CBool(dataView(colIndex)) = False Then
                        Resource.ShowMessage("WAR_CANNOT_DELETE")
                        Return
                    End If
                Next
            End If
            WinUtility.DeleteSelectedData(CType(m_ActivePage.XHelper, WaterCost.Win.DataHelper))
            m_ActivePage.XAfterAction(XActionTypeEnum.Delete)
        End If
    End Sub

    Private Sub COMM_COPY_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_COPY.Click
        m_ActivePage.XFinishEditing()
        Me.Cursor = Cursors.WaitCursor
        ' True targets the main grid; the detail copy and paste handlers pass False.
        m_ActivePage.XCopy(True)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_PASTE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PASTE.Click
        m_ActivePage.XFinishEditing()
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XPaste(True)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' After reloading, a read-only page becomes editable when the user has its permission bit and
    ''' EnableCanDo now succeeds, for example after the other user's claim is gone. The label is
    ''' hidden but stays in the page's controls.
    ''' </summary>
    Private Sub COMM_REFRESH_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_VIEW_REFRESH.Click
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XRefresh()
        If Not m_ActivePage.XAllowEdit Then
            If (m_Item.UserCanDo And m_ActivePage.XPageType) <> 0 AndAlso m_Item.EnableCanDo(m_ActivePage.XPageType, False) Then
                LabelReadOnly.Visible = False
                m_ActivePage.XAllowEdit = True
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Flips the shared ShowTitle flag, mirrors it on the menu check mark and applies it to the
    ''' active page; other pages pick it up when they are next selected.
    ''' </summary>
    Private Sub COMM_TOOL_TITLE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_TOOL_TITLE.Click
        Me._setting.ShowTitle = Not Me._setting.ShowTitle
        COMM_TOOL_TITLE.Checked = Me._setting.ShowTitle
        If m_ActivePage IsNot Nothing Then
            m_ActivePage.XSetTitleVisual(Me._setting.ShowTitle)
        End If
    End Sub

#End Region

#Region " Import Export File Event "

    ''' <summary>
    ''' Imports records of the active page's type from another item. The user picks a source
    ''' database; its ration sort has to match this item's, except on the material and fee pages.
    ''' The user then picks keys from the source master table. When some keys already exist here,
    ''' Yes calls ImportTables with True, No with False, and Cancel imports nothing.
    ''' </summary>
    Private Sub ImportOther()
        m_ActivePage.XFinishEditing()
        Dim OnlyShowCurrent As Boolean = False
        ' On the project price page the open dialog is limited by passing OnlyShowCurrent True.
        If m_ActivePage.XPageType = CanDoEnum.ProjPriceEnum Then
            OnlyShowCurrent = True
        End If
        Dim openDialog As New OpenItemDlg(m_Parent, OnlyShowCurrent)
        openDialog.ButtonOk.Text = Resource.Items("BUTTON_IMPORT_OK")
        openDialog.Text = Resource.Items("IMPORT_CAPTION")
        openDialog.ImportDbName = m_Item.DBName
        If openDialog.ShowDialog() = DialogResult.OK Then
            Dim extName As String = Nothing, tbNames() As String = Nothing, cmdStr As String = Nothing, oResult As Boolean, KeyCol As String = Nothing

            If m_ActivePage.XPageType <> CanDoEnum.MaterialEnum AndAlso m_ActivePage.XPageType <> CanDoEnum.FeeFsd AndAlso _
            m_Item.TheProperty.GetRationId(openDialog.OpenDBName) <> m_Item.TheProperty.RationSort Then
                Resource.ShowWarning("SURE_IMPORT_DISTINCTRATION")
                Return
            End If
            ' cmdStr is Nothing here, so GetColTableName builds the SELECT against the source
            ' database's master table.
            GetColTableName(KeyCol, extName, tbNames, openDialog.OpenDBName, cmdStr)
            ' GetTable runs that query through this item's connection, so the key list comes from
            ' the source database by its three-part name.
            Dim dlg As ImportsDlg = New ImportsDlg(m_Item.GetTable(cmdStr), KeyCol)
            dlg.IsMaterial = (m_ActivePage.XPageType = CanDoEnum.MaterialEnum)
            If dlg.ShowDialog() <> DialogResult.OK Then
                Return
            End If
            Me.Cursor = Cursors.WaitCursor
            Dim importdb As New WaterCost.Module.ImportsDBTable(m_Item.Connection, openDialog.OpenDBName, KeyCol, tbNames(0), dlg.GetSelList())
            'check repeat
            If importdb.RepeatCount > 0 Then
                Select Case MessageBox.Show(Resource.Items("SURE_REPLACE_COUNT"), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.Cancel
                        Resource.ShowMessage("SURE_IMPORT_NULL")
                        Me.Cursor = Cursors.Default
                        Return
                    Case DialogResult.Yes
                        oResult = importdb.ImportTables(tbNames, True)
                    Case DialogResult.No
                        oResult = importdb.ImportTables(tbNames, False)
                End Select
            Else
                ' With no repeated keys, ImportTables is called with True, the same argument as
                ' the Yes answer.
                oResult = importdb.ImportTables(tbNames, True)
            End If
            Me.Cursor = Cursors.Default
            If oResult Then
                ' The page is reloaded only when at least one record arrived; the count is shown
                ' either way.
                If importdb.ResultCount > 0 Then
                    m_ActivePage.XRefresh()
                End If
                MessageBox.Show(Resource.Items("MSG_IMPORT_OK", importdb.ResultCount), Resource.Items("CAPTION_OK"))
            Else
                Resource.ShowError("ERR_IMPORT_FAILED")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Imports records of the active page's type from a file. The extension comes from
    ''' GetColTableName, for example "导入文件|*.clj" on the material page; the ration sort check is
    ''' skipped for material and fee pages as in ImportOther. A failure in any step sets resultcount
    ''' to -1.
    ''' </summary>
    Private Sub ImportFile()
        Dim extName As String = Nothing, tbNames() As String = Nothing, KeyCol As String = Nothing, resultcount As Integer
        m_ActivePage.XFinishEditing()
        Dim cmdStr As String = ""
        ' cmdStr is "" rather than Nothing, so no SELECT text is built and the dbName of Nothing
        ' is never used.
        GetColTableName(KeyCol, extName, tbNames, Nothing, cmdStr)
        m_Parent.m_OpenFileDialog.FileName = ""
        m_Parent.m_OpenFileDialog.DefaultExt = extName
        m_Parent.m_OpenFileDialog.Filter = "导入文件|*." + extName
        If m_Parent.m_OpenFileDialog.ShowDialog = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Dim tablesFile As New WaterCost.Module.TablesFile(m_Item.Connection, KeyCol)
            If Not tablesFile.OpenFile(m_Parent.m_OpenFileDialog.FileName) Then
                Resource.ShowError("ERROR_OPEN_FILE")
                Me.Cursor = Cursors.Default
                Return
            Else
                Dim IsMaterial As Boolean = m_ActivePage.XPageType = CanDoEnum.MaterialEnum
                If Not IsMaterial AndAlso m_ActivePage.XPageType <> CanDoEnum.FeeFsd AndAlso m_Item.TheProperty.RationSort <> tablesFile.RationSort Then
                    Resource.ShowWarning("SURE_IMPORT_DISTINCTRATION")
                    Me.Cursor = Cursors.Default
                    Return
                End If
                Dim dlg As New ImportsDlg(tablesFile.KeyTable, KeyCol)
                dlg.IsMaterial = IsMaterial

                If dlg.ShowDialog() <> DialogResult.OK Then
                    Me.Cursor = Cursors.Default
                    Return
                End If
                Dim selList As String = dlg.GetSelList()
                ' The one-argument SaveToDataBase reports success as a Boolean; when it fails with
                ' RunOk and HaveRepeate set, the user decides about duplicates, and the
                ' two-argument form then returns the count.
                If tablesFile.SaveToDataBase(selList) Then
                    resultcount = tablesFile.ImportCount
                ElseIf tablesFile.RunOk AndAlso tablesFile.HaveRepeate Then
                    Select Case MessageBox.Show(Resource.Items("SURE_REPLACE_COUNT"), Resource.Items("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        Case DialogResult.Cancel
                            Resource.ShowMessage("SURE_IMPORT_NULL")
                            Me.Cursor = Cursors.Default
                            Return
                        Case DialogResult.Yes
                            resultcount = tablesFile.SaveToDataBase(selList, True)
                        Case DialogResult.No
                            resultcount = tablesFile.SaveToDataBase(selList, False)
                    End Select
                Else
                    resultcount = -1
                End If
                ' A count of -1 from either path means failure; 0 is a success that needs no
                ' reload.
                If resultcount = -1 Then
                    Resource.ShowError("ERR_IMPORT_FAILED")
                Else
                    If resultcount > 0 Then
                        m_ActivePage.XRefresh()
                    End If
                    MessageBox.Show(Resource.Items("MSG_IMPORT_OK", resultcount), Resource.Items("CAPTION_OK"))
                End If
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Any exception from ImportOther is shown as the import-failed message rather than leaving the
    ''' handler.
    ''' </summary>
    Private Sub COMM_IMPORTOTHER_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_IMPORTOTHER.Click
        Try
            ImportOther()
        Catch ex As Exception
            Resource.ShowError("ERR_IMPORT_FAILED")
        End Try
    End Sub

    ''' <summary>
    ''' Same wrapper for file import; COMM_IMPORT_Click also comes through here.
    ''' </summary>
    Private Sub COMM_IMPORTFILE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_IMPORTFILE.Click
        Try
            ImportFile()
        Catch ex As Exception
            Resource.ShowError("ERR_IMPORT_FAILED")
        End Try

    End Sub


    ''' <summary>
    ''' Exports every table that GetColTableName lists for the active page type, keyed by its key
    ''' column; the project price page, for example, writes four tables to a ".pri" file.
    ''' </summary>
    Private Sub COMM_EXPORTFILE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EXPORTFILE.Click
        m_ActivePage.XFinishEditing()
        Dim KeyCol As String = Nothing, extName As String = Nothing, tbNames() As String = Nothing
        Dim cmdStr As String = ""
        GetColTableName(KeyCol, extName, tbNames, Nothing, cmdStr)
        m_Parent.m_SaveFileDialog.FileName = ""
        m_Parent.m_SaveFileDialog.DefaultExt = extName
        m_Parent.m_SaveFileDialog.Filter = "导出文件|*." + extName
        If m_Parent.m_SaveFileDialog.ShowDialog = DialogResult.OK Then
            Dim tablesFile As New WaterCost.Module.TablesFile(m_Item.Connection, KeyCol)
            tablesFile.SaveAsFile(m_Parent.m_SaveFileDialog.FileName, tbNames)
        End If

    End Sub

    Private Sub COMM_IMPORT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_IMPORT.Click
        ' Clicking the import menu button itself runs file import, and only while that command is
        ' enabled.
        If COMM_IMPORTFILE.Enabled Then
            COMM_IMPORTFILE_Click(sender, e)
        End If
    End Sub

#Region " TreeToolBar Event "
    ''' <summary>
    ''' Each tree handler follows one order: assert a tree helper, finish the pending edit, announce
    ''' the action with XBeforeAction, run it, and call XAfterAction only when the helper reports
    ''' success.
    ''' </summary>
    Private Sub COMM_INSERT_SUBF_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_SUBFIRST.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeInsert)
        If m_ActivePage.XTreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild) Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeInsert)
        End If
        Me.Cursor = Cursors.Default
    End Sub



    Public Sub COMM_INSERT_BROTHERF_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_INSERT_BROTHERFIRST.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeInsert)
        If m_ActivePage.XTreeHelper.InsertNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstSibling) Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeInsert)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_DELETE_NODE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETE_NODE.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeDelete)
        ' DeleteNode returns Nothing when nothing was deleted, and then no XAfterAction is sent.
        Dim deletedFormulas As Object() = m_ActivePage.XTreeHelper.DeleteNode()
        If Not deletedFormulas Is Nothing Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeDelete)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVELEFT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVELEFT.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeMove)
        If m_ActivePage.XTreeHelper.MoveLeft() Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeMove)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVERIGHT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVERIGHT.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeMove)
        If m_ActivePage.XTreeHelper.MoveRight() Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeMove)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVEUP_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVEUP.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeMove)
        If m_ActivePage.XTreeHelper.MoveUp() Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeMove)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_MOVEDOWN_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_MOVEDOWN.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        Me.Cursor = Cursors.WaitCursor
        m_ActivePage.XFinishEditing()
        m_ActivePage.XBeforeAction(XActionTypeEnum.TreeMove)
        If m_ActivePage.XTreeHelper.MoveDown() Then
            m_ActivePage.XAfterAction(XActionTypeEnum.TreeMove)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub COMM_LOCKDRAG_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LOCKDRAG.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        m_ActivePage.XFinishEditing()
        ' Toggles dragging on the tree helper itself after finishing the pending edit.
        m_ActivePage.XTreeHelper.CanDrag = Not m_ActivePage.XTreeHelper.CanDrag
    End Sub

    Private Sub COMM_SHOWLEVEL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs)
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        m_ActivePage.XFinishEditing()
        ' The level equals the index of the clicked entry in COMM_SHOWLEVLE, from 0 up to 9.
        For i As Integer = 0 To COMM_SHOWLEVLE.Length - 1
            If sender Is COMM_SHOWLEVLE(i) Then
                'set showlevle
                m_ActivePage.XTreeHelper.ShowLevel = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clicking the menu head switches between level 0 and level 9, the deepest level the menu
    ''' offers.
    ''' </summary>
    Private Sub COMM_TREELEVEL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_TREELEVEL.Click
        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        m_ActivePage.XFinishEditing()
        If m_ActivePage.XTreeHelper.ShowLevel > 0 Then
            m_ActivePage.XTreeHelper.ShowLevel = 0
        Else
            m_ActivePage.XTreeHelper.ShowLevel = 9
        End If
    End Sub
    ''' <summary>
    ''' Shows the entries from 0 up to the tree's depth capped at 9, checks the current level and
    ''' hides the rest. With a maximum level of 3 and ShowLevel 9, entries 0 to 3 are shown, none
    ''' matches in the loop, entry 3 is then checked, and entries 4 to 9 are hidden.
    ''' </summary>
    Private Sub COMM_TREELEVEL_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMM_TREELEVEL.Popup

        Trace.Assert(Not m_ActivePage.XTreeHelper Is Nothing)
        ' When Trace.Assert fails, processing still continues here, and every level entry is
        ' hidden.
        If m_ActivePage.XTreeHelper Is Nothing Then

            For Idx As Integer = 0 To COMM_SHOWLEVLE.Length - 1
                COMM_SHOWLEVLE(Idx).Visible = False
            Next
            Return
        End If
        Dim maxLevel As Integer
        Dim lev As Integer
        maxLevel = m_ActivePage.XTreeHelper.GetMaxLevel()
        lev = m_ActivePage.XTreeHelper.ShowLevel
        If maxLevel > 9 Then
            maxLevel = 9
        End If
        For idx As Integer = 0 To maxLevel
            COMM_SHOWLEVLE(idx).Visible = True
            If idx = lev Then
                COMM_SHOWLEVLE(idx).Checked = True
            Else
                COMM_SHOWLEVLE(idx).Checked = False
            End If
        Next
        If lev > maxLevel Then
            COMM_SHOWLEVLE(maxLevel).Checked = True
        End If

        For idx As Integer = maxLevel + 1 To COMM_SHOWLEVLE.Length - 1
            COMM_SHOWLEVLE(idx).Visible = False
        Next

    End Sub
#End Region

#Region " DetailToolbar Event "

    Private Sub COMM_DETAIL_ADD_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DETAIL_ADD.Click
        m_ActivePage.XFinishEditing()
        Me.Cursor = Cursors.WaitCursor
        ' DetailDlg is opened in add mode, third argument False; XAfterAction(DetailAdd) runs only
        ' when it returns OK.
        Dim dlg As New DetailDlg(m_Item, m_ActivePage.XDetailHelper, False, Nothing, "", False, Nothing)
        If dlg.ShowDialog() = DialogResult.OK Then
            m_ActivePage.XAfterAction(XActionTypeEnum.DetailAdd)
        End If
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub COMM_DETAIL_COPY_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DETAIL_COPY.Click
        m_ActivePage.XFinishEditing()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' False targets the detail grid; exceptions show a copy-failed message and the cursor
            ' is reset in Finally.
            m_ActivePage.XCopy(False)
        Catch ex As Exception
            Resource.ShowError("COPY_FAILED")
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub COMM_DETAIL_PASTE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DETAIL_PASTE.Click
        m_ActivePage.XFinishEditing()
        Try
            Me.Cursor = Cursors.WaitCursor
            m_ActivePage.XPaste(False)
        Catch ex As Exception
            Resource.ShowError("PASTE_FAILED")
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub COMM_DETAIL_DEL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DETAIL_DEL.Click
        m_ActivePage.XFinishEditing()
        ' Unlike the main delete, this does no AllowDelete check and no selection check before
        ' deleting through the detail helper.
        WinUtility.DeleteSelectedData(CType(m_ActivePage.XDetailHelper, WaterCost.Win.DataHelper))
        m_ActivePage.XAfterAction(XActionTypeEnum.DetailDelete)
    End Sub

    Private Sub COMM_DETAIL_REPLACE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DETAIL_REPLACE.Click
        m_ActivePage.XFinishEditing()
        Me.Cursor = Cursors.WaitCursor
        ' The same dialog in replace mode, third argument True. OK calls XReplace with False and
        ' Yes with True as its fourth argument; any other result changes nothing.
        Dim dlg As New DetailDlg(m_Item, m_ActivePage.XDetailHelper, True, Nothing, "", False, Nothing)
        Dim ret As DialogResult = dlg.ShowDialog()
        Select Case ret
            Case DialogResult.OK
                m_ActivePage.XReplace(dlg.ReplaceCode, dlg.ReplaceUnit, dlg.ReplaceType, False, dlg.ReplaceName)
            Case DialogResult.Yes
                Me.Cursor = Cursors.WaitCursor
                Me.Refresh()
                m_ActivePage.XReplace(dlg.ReplaceCode, dlg.ReplaceUnit, dlg.ReplaceType, True, dlg.ReplaceName)
                Me.Cursor = Cursors.Default

        End Select
        Me.Cursor = Cursors.Default
    End Sub
#End Region


    ''' <summary>
    ''' Recomputes prices for the active page type. If the value returned by ADLL.U() matches
    ''' neither of the two constants, ConstSring.RockeyConstR has to equal 201503. Otherwise the
    ''' handler reports which side is older and stops: 201400 names "加密锁", while 201600 names "软件".
    ''' </summary>
    Private Sub COMM_COMPUTE_ONE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_COMPUTE_ONE.Click
        Me.Cursor = Cursors.WaitCursor

        Dim lockId As Integer = ADLL.U()
        If lockId <> 666888070 AndAlso lockId <> 567894800 Then
            Dim lockVer As Integer = ConstSring.RockeyConstR
            If lockVer <> 201503 Then
                Dim target As String = "软件"
                If lockVer < 201503 Then
                    target = "加密锁"
                End If
                MessageBox.Show(String.Format(Resource.Items("WAR_NoUpdate_Rockey"), 201503, lockVer, target), "提示")
                Return
            End If
        End If

        Select Case m_ActivePage.XPageType
            Case CanDoEnum.ManualEnum
                ' On the manual page only the current record is computed; the other page types
                ' recompute their whole category.
                m_manualCtr.ComputeCurrent()
            Case CanDoEnum.AssortEnum
                PriceAssort.ComputeAllPrice(m_Item.Connection)
            Case CanDoEnum.MachineEnum
                PriceMachine.ComputeAllPrice(m_Item.Connection)
            Case CanDoEnum.ProjSemiPriceEnum
                ProjFee.ComputeAllSemiPriceFee(m_Item.Connection)
            Case CanDoEnum.ProjPriceEnum
                ' Project prices are computed in order: detail prices, then price fees, then
                ' ration fees, then the table totals using the item's TableDig.
                ProjRationDetail.UpdateDetailPrice(m_Item.Connection)
                ProjFee.ComputeAllPriceFee(m_Item.Connection)
                ProjFee.ComputeAllRationFee(m_Item.Connection)
                Dim dll1 As Integer = ProjTable.ComputeAllPrice(m_Item.Connection, TheItem.TheProperty.TableDig)
                ' A non-zero result goes to ParseDllError, and the application exits when that
                ' returns False.
                If dll1 <> 0 Then
                    If Not ErrorUtility.ParseDllError(dll1, True) Then
                        Application.Exit()
                    End If
                End If

                ' A non-empty list of entries without a fee sort is shown as a warning after the
                ' computation.
                Dim nofsort As String = ProjTable.GetNoFeeSortList(m_Item.Connection)
                If nofsort.Length > 0 Then
                    Resource.ShowMessage("WAR_NOT_SET_FEESORT", nofsort)
                End If
        End Select


        ' The page is reloaded afterwards so the grid shows the new values.
        m_ActivePage.XRefresh()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Recomputes the whole item after confirmation, a semi-price setup check and the same constant
    ''' check as compute-current. The order is: save the property page, FSD if present, then the
    ''' full price chain, reload, the fee-sort warning and clearing of cached report files. In that
    ''' chain assort prices and semi-price fees are each computed twice, the second time after
    ''' machine prices and the first semi-price fees are in place.
    ''' </summary>
    Private Sub COMM_COMPUTE_ALL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_COMPUTE_ALL.Click
        If Not Resource.ShowYesNo("War_IfCalAll", True) Then
            Return
        End If
        If ItemProperty.IsShowSemi Then
            Dim wrongTable As DataTable = m_Item.GetFetchFeesemiPriceShowWrong()
            ' A table of exactly one row whose first cell is -1 means nothing is missing.
            ' Otherwise Yes stops so the user can fix the fee settings, and No continues.
            If Not (wrongTable.Rows.Count = 1 And CInt(wrongTable.Rows(0)(0)) = -1) Then
                Dim msg As String = "项目设置了在单价中单独计列中间单价，但某些单价取费中尚未设置中间单价项目，" & vbCrLf & _
                    "是否在取费管理中设置中间单价项目？" & vbCrLf & _
                    "点击 [是] 查看这些单价，并设置相应取费， [否] 继续计算。"
                If MessageBox.Show(msg, "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    Return
                End If
            End If
        End If
        Me.Cursor = Cursors.WaitCursor

        Dim lockId As Integer = ADLL.U()
        If lockId <> 666888070 AndAlso lockId <> 567894800 Then
            Dim lockVer As Integer = ConstSring.RockeyConstR
            If lockVer <> 201503 Then
                Dim target As String = "软件"
                If lockVer < 201503 Then
                    target = "加密锁"
                End If
                MessageBox.Show(String.Format(Resource.Items("WAR_NoUpdate_Rockey"), 201503, lockVer, target), "提示")
                Return
            End If
        End If

        ' When FoundationConnstr.IsS is False, a non-zero result from ADLL.M goes to ParseDllError
        ' and the application exits if that returns False.
        If Not FoundationConnstr.IsS Then
            Dim lockResult As Integer = ADLL.M(Nothing)
            If lockResult <> 0 AndAlso Not ErrorUtility.ParseDllError(lockResult, True) Then
                Application.Exit()
            End If
        End If

        ' An open property page is saved before any computation runs.
        If m_ActivePage IsNot Nothing AndAlso m_ActivePage.XPageType = CanDoEnum.PropertyEnum Then
            CType(m_ActivePage, PPropertyCtr).Save()
        End If

        If m_Item.HaveFSD() Then
            Dim is2014 As Boolean = False
            ' FSD gets the 2014 flag only when the item has Is2014 set and its RationSort is 5.
            is2014 = TheItem.TheProperty.Is2014 And TheItem.TheProperty.RationSort = 5
            Dim fsd As New WaterCost.FSD.FormFSD(m_Item.Connection, is2014)
            fsd.ComputeFSD()
        End If

        PriceAssort.ComputeAllPrice(m_Item.Connection)
        PriceMachine.ComputeAllPrice(m_Item.Connection)
        ProjFee.ComputeAllSemiPriceFee(m_Item.Connection)
        PriceAssort.ComputeAllPrice(m_Item.Connection)
        ProjFee.ComputeAllSemiPriceFee(m_Item.Connection)
        PriceTime.ComputeAllPrice(m_Item.Connection)
        ProjRationDetail.UpdateDetailPrice(m_Item.Connection)
        ProjFee.ComputeAllPriceFee(m_Item.Connection)
        ProjFee.ComputeAllRationFee(m_Item.Connection)
        ' As in compute-current, a non-zero result goes to ParseDllError, which can end the
        ' application.
        Dim dll1 As Integer = ProjTable.ComputeAllPrice(m_Item.Connection, TheItem.TheProperty.TableDig)
        If dll1 <> 0 AndAlso Not ErrorUtility.ParseDllError(dll1, True) Then
            Application.Exit()
        End If

        If m_ActivePage IsNot Nothing Then
            m_ActivePage.XRefresh()
        End If

        Dim nofsort As String = ProjTable.GetNoFeeSortList(m_Item.Connection)
        If nofsort.Length > 0 Then
            Resource.ShowMessage("WAR_NOT_SET_FEESORT", nofsort)
        End If

        Try
            ' Deletes files in the Reports folder under the startup path whose names end with
            ' "cll_data" and contain this item's database name; GetFiles returns full paths, so a
            ' match is never at index 0. Any error, such as a missing folder, is ignored.
            Dim reportDir As String = Application.StartupPath + "\Reports"
            Dim files() As String = System.IO.Directory.GetFiles(reportDir)
            For Each fileName As String In files
                If fileName.EndsWith("cll_data") And fileName.IndexOf(m_Item.DBName) > 0 Then
                    System.IO.File.Delete(fileName)
                End If
            Next
        Catch ex As Exception
        End Try

        Me.Cursor = Cursors.Default
    End Sub

End Class

#End Region
