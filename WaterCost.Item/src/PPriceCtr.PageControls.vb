' Implements the page-control interface for a price page built from four grids: a list tree,
' prices, rations and details. Context menus are built from each grid's toolbar commands. XRefresh
' reloads the price data, applies the chosen show filter, then reloads rations, details and the
' list before recomputing and highlighting. XAfterAction keeps every command's enabled state in
' step with the current selections. The members share m_DataPrice, m_DataDetail, the grid helpers
' and the m_NowRefresh flag, which is held True for the whole reload.
Imports WaterCost.Win
Imports WaterCost.Module
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Printing

Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

#Region " 价格单元右键菜单 "
    ''' <summary>
    ''' Creates four new commands and registers them with the parent's command holder. It then
    ''' builds the price grid menu from those commands, toolbar commands taken by fixed index (0, 1,
    ''' 4, 2, 3) and fee commands such as COMM_VIEWPRICEFEE, which must already exist. If the
    ''' toolbar's link order changes, the wrong commands appear here.
    ''' </summary>
    Private Sub SetPriceContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        COMM_FINDPRICE = New C1.Win.C1Command.C1Command
        Me.m_Parent.C1HolderItemChild.Commands.Add(COMM_FINDPRICE)
        COMM_FINDPRICE.Text = "查找"
        Dim FindPriceLnk As New C1.Win.C1Command.C1CommandLink(COMM_FINDPRICE)
        ' Delimiter draws a separator before this link, starting the find group in the menu.
        FindPriceLnk.Delimiter = True

        COMM_FINDPRICEINLIST = New C1.Win.C1Command.C1Command
        Me.m_Parent.C1HolderItemChild.Commands.Add(COMM_FINDPRICEINLIST)
        COMM_FINDPRICEINLIST.Text = "在清单中查找"
        Dim FindPriceInListLnk As New C1.Win.C1Command.C1CommandLink(COMM_FINDPRICEINLIST)

        COMM_PRICE_MERGE = New C1.Win.C1Command.C1Command
        Me.m_Parent.C1HolderItemChild.Commands.Add(COMM_PRICE_MERGE)
        COMM_PRICE_MERGE.Text = "合并"
        Dim MergeLnk As New C1.Win.C1Command.C1CommandLink(COMM_PRICE_MERGE)

        COMM_ADJUST_SELECTALL = New C1.Win.C1Command.C1Command
        Me.m_Parent.C1HolderItemChild.Commands.Add(COMM_ADJUST_SELECTALL)
        COMM_ADJUST_SELECTALL.Text = "统一设置"
        Dim AdjustAllLnk As New C1.Win.C1Command.C1CommandLink(COMM_ADJUST_SELECTALL)

        Dim ContextMenu As New C1.Win.C1Command.C1ContextMenu
        '指定菜单项
        Dim AddLnk As New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(0).Command)
        ' Menu order is toolbar links 0, 1 and 4, then merge, set-all, find and find-in-list, then
        ' the fee and compute commands, then show-price, then toolbar links 2 and 3.
        ContextMenu.CommandLinks.Add(AddLnk)
        Dim DeletePriceCmd As New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(1).Command)
        ContextMenu.CommandLinks.Add(DeletePriceCmd)
        ' The Delimiter on this link is set after the Add call; it still takes effect because it
        ' is the same link object.
        Dim FindThisPriceLnk As New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(4).Command)
        ContextMenu.CommandLinks.Add(FindThisPriceLnk)
        '新添加的加入菜单
        FindThisPriceLnk.Delimiter = True
        ContextMenu.CommandLinks.Add(MergeLnk)
        ContextMenu.CommandLinks.Add(AdjustAllLnk)
        ContextMenu.CommandLinks.Add(FindPriceLnk)
        ContextMenu.CommandLinks.Add(FindPriceInListLnk)
        '价费
        Dim VieWFeeLnk As New C1.Win.C1Command.C1CommandLink(COMM_VIEWPRICEFEE)
        ' The separator opens the fee and compute group.
        VieWFeeLnk.Delimiter = True
        ContextMenu.CommandLinks.Add(VieWFeeLnk)
        Dim ComputeOneLnk As New C1.Win.C1Command.C1CommandLink(COMM_PRICECOMPUTEONE)
        ContextMenu.CommandLinks.Add(ComputeOneLnk)
        Dim ComputeLnk As New C1.Win.C1Command.C1CommandLink(COMM_PRICECOMPUTEALL)
        ContextMenu.CommandLinks.Add(ComputeLnk)
        Dim ShowPriceLnk As New C1.Win.C1Command.C1CommandLink(COMM_SHOWPRICE)
        ShowPriceLnk.Delimiter = True
        ContextMenu.CommandLinks.Add(ShowPriceLnk)
        Dim DelPriceTree As New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(2).Command)
        ' The separator opens the group holding toolbar links 2 and 3.
        DelPriceTree.Delimiter = True
        ContextMenu.CommandLinks.Add(DelPriceTree)
        Dim LevelLnk As New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(3).Command)
        ContextMenu.CommandLinks.Add(LevelLnk)

        ' Binds the menu to the price grid through the parent holder, so it opens on right-click
        ' over m_GridPrice.
        Me.m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridPrice, ContextMenu)
    End Sub
#End Region

#Region " 比例单元 "
    ''' <summary>
    ''' Mirrors every toolbar link in order, including separators, by wrapping each link's command
    ''' in a new link object, then binds the menu to the ration grid.
    ''' </summary>
    Private Sub SetRationContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        Dim ContextMenu As New C1.Win.C1Command.C1ContextMenu
        Dim cmdLink As C1.Win.C1Command.C1CommandLink
        For Each Link As C1.Win.C1Command.C1CommandLink In toolBar.CommandLinks
            cmdLink = New C1.Win.C1Command.C1CommandLink(Link.Command)
            cmdLink.Delimiter = Link.Delimiter
            ContextMenu.CommandLinks.Add(cmdLink)
        Next
        Me.m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridRation, ContextMenu)
    End Sub
#End Region

#Region " 明细单元菜单 "
    ''' <summary>
    ''' Same mirroring as the ration menu, bound to the detail grid instead.
    ''' </summary>
    Private Sub SetDetailContextMenu(ByVal toolBar As C1.Win.C1Command.C1ToolBar)
        Dim ContextMenu As New C1.Win.C1Command.C1ContextMenu
        Dim cmdLink As C1.Win.C1Command.C1CommandLink
        For Each Link As C1.Win.C1Command.C1CommandLink In toolBar.CommandLinks
            cmdLink = New C1.Win.C1Command.C1CommandLink(Link.Command)
            cmdLink.Delimiter = Link.Delimiter
            ContextMenu.CommandLinks.Add(cmdLink)
        Next
        Me.m_Parent.C1HolderItemChild.SetC1ContextMenu(Me.m_GridDetail, ContextMenu)
    End Sub
#End Region

#Region " 主单元 "


    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' Stays True until the list has been reloaded and is cleared before selection restore and
        ' recomputation.
        m_NowRefresh = True
        _Dig = m_Parent.TheItem.TheProperty.TableDig
        LoadFeeType()
        ' The first refresh creates the price data with the connection and the small-order
        ' setting. Later refreshes reuse it: they update Smallorder, then recompute AllowEdit,
        ' then reload.
        If m_DataPrice Is Nothing Then
            m_DataPrice = New ProjPrice(m_Parent.TheItem.Connection, CheckBoxSmallorder.Checked)
        Else
            m_DataPrice.Smallorder = CheckBoxSmallorder.Checked
            m_DataPrice.UpdateAllowEdit()        '更新AllowEdit
            m_DataPrice.ReLoad()
        End If
        ' Show options are tested in this priority order: editable, current list, not used,
        ' otherwise no filter. With an id list of "3,7", the filter becomes "PriceId in (3,7)".
        If COMM_SHOWPRICE_EDITALE.Checked Then
            m_DataPrice.MouduleTable.DefaultView.RowFilter = "AllowEdit = true"
        ElseIf COMM_SHOWPRICE_NOWLIST.Checked Then
            m_DataPrice.MouduleTable.DefaultView.RowFilter = String.Format("PriceId in ({0})", GetNowPriceIdList())
        ElseIf COMM_SHOWPRICE_NOTUSED.Checked Then
            m_DataPrice.MouduleTable.DefaultView.RowFilter = String.Format("PriceId in ({0})", m_DataPrice.GetNotUsed())
        Else
            m_DataPrice.MouduleTable.DefaultView.RowFilter = ""
        End If
        ' Binding happens after the filter is set, so the grid only shows rows that pass it.
        m_HelperPrice.BeginBinding(Me.m_GridPrice, m_DataPrice)
        ' The fee cache is cleared before the dependent grids reload, so fees are read fresh.
        ProjFee.ClearCach()
        LoadRation(True)
        LoadDetail(True)
        LoadListSort(Nothing)
        LoadList(Nothing, False)

        m_NowRefresh = False
        ' Restores the saved list row only if it is still a data row. For example, with Fixed=1
        ' and Count=5, only rows 1 to 4 are accepted.
        If _iListSel >= Me.m_GridList.Rows.Fixed AndAlso _iListSel < Me.m_GridList.Rows.Count Then
            Me.m_GridList.Row = _iListSel
        End If
        ' Recomputes prices before marking inconsistent rows red and rows with fetch-fee problems
        ' yellow.
        Me.JustComputePrice()
        CheckPriceWrongRed()
        CheckPriceWrongFetchfeeYellow()
    End Sub

    ''' <summary>
    ''' Delete reloads rations and details and recomputes prices. Tree insert, delete and move
    ''' recompute the list. UpdateState re-derives every page command's enabled state from the
    ''' current selections and edit permission.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        Dim listAllowEdit As Boolean
        Dim priceChecked As Boolean = False
        Dim rationChecked As Boolean = False
        Dim listSelValid As Boolean
        Dim canDisMerge As Boolean = False
        Dim isSum As Boolean = False
        Dim isLeaf As Boolean = False
        Select Case type
            Case XActionTypeEnum.Delete
                LoadRation(False)
                LoadDetail(False)
                JustComputePrice()
            Case XActionTypeEnum.TreeInsert, XActionTypeEnum.TreeDelete, XActionTypeEnum.TreeMove
                Me.ComputeList()
            Case XActionTypeEnum.UpdateState
                If m_AllowEdit Then
                    listAllowEdit = m_ListAllowEdit
                    listSelValid = m_HelperList.SelValid
                    If listSelValid Then
                        ' A node counts as a leaf when it has zero children.
                        isLeaf = m_GridList.Rows(m_GridList.Row).Node.Children = 0
                        ' Column Fixed+21 of the list grid holds the row's sum flag as a boolean.
                        isSum = Convert.ToBoolean(m_GridList(m_GridList.Row, m_GridList.Cols.Fixed + 21))
                        ' Only a top-level node (Level 0) with at least one sibling can be split.
                        ' A lone root gives False. Using And means every operand is evaluated.
                        canDisMerge = m_GridList.Rows(m_GridList.Row).Node.Level = 0 And Not (m_GridList.Rows(m_GridList.Row).Node.GetNode(NodeTypeEnum.PreviousSibling) Is Nothing And m_GridList.Rows(m_GridList.Row).Node.GetNode(NodeTypeEnum.NextSibling) Is Nothing)
                    End If
                    ' Tree editing commands need both an editable list and a valid list selection.
                    If listAllowEdit AndAlso listSelValid Then
                        m_Parent.SetTreeToolBar(True)
                        m_Parent.COMM_LOCKDRAG.Checked = m_HelperList.CanDrag
                        COMM_LISTSETSUM.Checked = isLeaf AndAlso isSum
                        COMM_LISTSETSUM.Enabled = isLeaf
                        COMM_LIST_DISMERGE.Enabled = canDisMerge
                        COMM_LIST_COPY.Enabled = True
                        COMM_LIST_PASTE.Enabled = True
                        BtnChangePostion.Enabled = True
                        btnSetTree.Enabled = True
                    Else
                        COMM_LIST_DISMERGE.Enabled = False
                        COMM_LISTSETSUM.Checked = False
                        COMM_LISTSETSUM.Enabled = False
                        COMM_LIST_COPY.Enabled = False
                        COMM_LIST_PASTE.Enabled = False
                        m_Parent.SetTreeToolBar(False)
                        m_Parent.COMM_INSERT_SUBFIRST.Enabled = listAllowEdit
                        ' The tree-level command stays available whenever the list has any data
                        ' row, even with no valid selection.
                        m_Parent.COMM_TREELEVEL.Enabled = m_GridList.Rows.Count > m_GridList.Rows.Fixed
                        BtnChangePostion.Enabled = False
                        btnSetTree.Enabled = False
                    End If
                    ' This overrides the paste enabling above when nothing has been copied or the
                    ' selection is invalid.
                    If Not listSelValid Or CopyObject Is Nothing Then
                        COMM_LIST_PASTE.Enabled = False
                    End If
                    ' isLeaf stays False without a valid selection, so AndAlso stops before the
                    ' list cell is read. Adding from the list needs a non-sum leaf whose column
                    ' Fixed+18 value is zero or less.
                    COMM_ADDPRICEFROMLIST.Enabled = isLeaf AndAlso Not isSum AndAlso Convert.ToInt32(m_GridList(m_GridList.Row, m_GridList.Cols.Fixed + 18)) <= 0
                    If m_HelperPrice.SelValid Then
                        COMM_MATCHFEE.Enabled = listSelValid
                        ' priceChecked reads the checkbox in the price grid's first column. It
                        ' gates delete, add ration and new ration.
                        priceChecked = m_GridPrice.GetCellCheck(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 0) = CheckEnum.Checked
                        m_Parent.COMM_DELETE.Enabled = priceChecked
                        COMM_PRICE_MERGE.Enabled = True
                    Else
                        m_Parent.COMM_DELETE.Enabled = False
                        COMM_MATCHFEE.Enabled = False
                        COMM_PRICE_MERGE.Enabled = False
                    End If
                    COMM_ADDRATION.Enabled = priceChecked
                    COMM_NEWRATION.Enabled = priceChecked
                    If m_HelperRation.SelValid Then
                        ' A ration counts only if its price row is checked and ration column
                        ' Fixed+2 is True.
                        rationChecked = priceChecked AndAlso Convert.ToBoolean(m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 2))
                        COMM_DELETERATION.Enabled = rationChecked
                    Else
                        COMM_DELETERATION.Enabled = False
                    End If
                    ' Viewing fees needs a checked row, a selected fee type, and a unit column
                    ' (Fixed+4 for prices, Fixed+6 for rations) whose value is not "%".
                    COMM_VIEWPRICEFEE.Enabled = priceChecked AndAlso ComboBoxFeeType.SelectedItem IsNot Nothing AndAlso Not m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 4).Equals("%")
                    COMM_VIEWRATIONFEE.Enabled = rationChecked AndAlso ComboBoxFeeType.SelectedItem IsNot Nothing AndAlso Not m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 6).Equals("%")
                    ' With no qualifying ration row, the whole detail toolbar and the detail bar
                    ' are disabled.
                    If Not rationChecked Then
                        m_Parent.SetDetailToolBar(False)
                        SetDetailBar(False)
                    Else
                        COMM_RATION_REPLACEASSORT.Enabled = True
                        COMM_LOG.Enabled = True
                        m_Parent.COMM_DETAIL_ADD.Enabled = True
                        ' Paste depends on whether the clipboard holds data in the ration-detail
                        ' row format.
                        m_Parent.COMM_DETAIL_PASTE.Enabled = ClipDataRow.CanPaste(m_Parent.TheItem, ClipRowFormatEnum.ProjPriceRationDetail)
                        If m_HelperDetail.SelValid Then
                            m_Parent.COMM_DETAIL_DEL.Enabled = True
                            ' Replace is allowed only for a single-row selection, where r1 equals
                            ' r2.
                            m_Parent.COMM_DETAIL_REPLACE.Enabled = m_GridDetail.Selection.r1 = m_GridDetail.Selection.r2
                            m_Parent.COMM_DETAIL_COPY.Enabled = True
                            ' Up needs a row above within the data rows. Down needs a row below,
                            ' where Count-1 is the last row.
                            COMM_UP.Enabled = m_Parent.COMM_DETAIL_REPLACE.Enabled AndAlso m_GridDetail.Row > m_GridDetail.Rows.Fixed
                            COMM_DOWN.Enabled = m_Parent.COMM_DETAIL_REPLACE.Enabled AndAlso m_GridDetail.Row < m_GridDetail.Rows.Count - 1
                        Else
                            COMM_UP.Enabled = False
                            COMM_DOWN.Enabled = False
                            m_Parent.COMM_DETAIL_DEL.Enabled = False
                            m_Parent.COMM_DETAIL_REPLACE.Enabled = False
                            m_Parent.COMM_DETAIL_COPY.Enabled = False
                        End If
                    End If
                Else
                    ' When the page is not editable, the page's own commands are disabled. Parent
                    ' toolbar commands are left untouched here.
                    COMBO_LIST.Enabled = False
                    ComboBoxFeeType.Enabled = False
                    COMM_DOWN.Enabled = False
                    COMM_LISTADD.Enabled = False
                    COMM_LISTEXCEL.Enabled = False
                    COMM_LISTMANAGE.Enabled = False
                    COMM_LISTSETSUM.Enabled = False
                    COMM_LOG.Enabled = False
                    COMM_RATION_REPLACEASSORT.Enabled = False
                    COMM_MATCHFEE.Enabled = False
                    COMM_UP.Enabled = False
                    COMM_VIEWPRICEFEE.Enabled = False
                    COMM_VIEWRATIONFEE.Enabled = False
                    COMM_ADDRATION.Enabled = False
                    COMM_DELETERATION.Enabled = False
                    COMM_NEWRATION.Enabled = False
                    COMM_LIST_DISMERGE.Enabled = False
                    COMM_LIST_COPY.Enabled = False
                    COMM_LIST_PASTE.Enabled = False
                    BtnChangePostion.Enabled = False
                    btnSetTree.Enabled = False
                End If
        End Select
    End Sub

    Public Sub XAdd() Implements IPageControls.XAdd
        Dim row As DataRow
        ' The new price row takes its fee type id (column 6) from the combo box when one is
        ' selected; otherwise the column keeps whatever GetNextEmptyRow set.
        row = m_DataPrice.GetNextEmptyRow()
        If (Me.ComboBoxFeeType.SelectedItem Is Nothing) Then
        Else
            row(6) = DirectCast(Me.ComboBoxFeeType.SelectedItem, CFeeType).Id
        End If

        m_DataPrice.MouduleTable.Rows.Add(row)
        ' Errors raised by Rows.Add are reported and the method stops before any reload or
        ' recomputation.
        If row.HasErrors Then
            ErrorUtility.ParseError(row, m_DataPrice, DataRowAction.Add, False)
            Return
        End If
        ' Under the current-list or not-used filter, the view is switched to the editable filter
        ' by running its click handler, and the last grid row is selected.
        If COMM_SHOWPRICE_NOWLIST.Checked OrElse COMM_SHOWPRICE_NOTUSED.Checked Then
            COMM_SHOWPRICE_EDITALE_Click(Nothing, Nothing)
            Me.m_GridPrice.Row = Me.m_GridPrice.Rows.Count - 1
        Else
            LoadRation(False)
            LoadDetail(False)
        End If
        JustComputePrice()
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return Me.m_AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            ' The setter pushes the flag to all four grids. The getter only returns the stored
            ' flag.
            m_AllowEdit = Value
            m_GridRation.AllowEditing = m_AllowEdit
            m_GridPrice.AllowEditing = m_AllowEdit
            m_GridDetail.AllowEditing = m_AllowEdit
            m_GridList.AllowEditing = m_AllowEdit
        End Set
    End Property

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
        Dim Data As DataSet = New DataSet
        ' The clone copies only the detail table's schema. Selected grid rows are then imported
        ' from top to bottom.
        Dim tblDetail As DataTable = m_DataDetail.MouduleTable.Clone
        Dim row As Integer
        For row = Me.m_GridDetail.Selection.TopRow To Me.m_GridDetail.Selection.BottomRow
            tblDetail.ImportRow(CType(Me.m_GridDetail.Rows(row).DataSource, DataRowView).Row)
        Next
        ' AcceptChanges marks the copied rows Unchanged before they go on the clipboard under the
        ' ration-detail format. isMaster is not used.
        tblDetail.AcceptChanges()

        Data.Tables.Add(tblDetail)
        ClipDataRow.Copy(m_Parent.TheItem, ClipRowFormatEnum.ProjPriceRationDetail, Data)
    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
        ' Returns quietly when the clipboard has no data in this format.
        Dim ds As DataSet = ClipDataRow.GetPasteData(m_Parent.TheItem, ClipRowFormatEnum.ProjPriceRationDetail)
        If ds Is Nothing Then Return

        Dim rowIndex As Integer, col As Integer, row As DataRow
        For rowIndex = 0 To ds.Tables(0).Rows.Count - 1
            '先克降一新行
            With Me.m_DataDetail
                row = .GetNextEmptyRow()
                ' Columns are copied by position, so the pasted table must share the detail
                ' table's column order, as XCopy's clone does. Every default GetNextEmptyRow
                ' filled in is overwritten.
                For col = 0 To row.ItemArray.Length - 1
                    row(col) = ds.Tables(0).Rows(rowIndex)(col)
                Next
            End With
            '加入到表
            Me.m_DataDetail.MouduleTable.Rows.Add(row)
            ' Error handling here passes True and the loop carries on with the remaining rows.
            ' Prices are recomputed once after all rows are added.
            If row.HasErrors Then
                ErrorUtility.ParseError(row, Me.m_DataDetail, DataRowAction.Add, True)
            End If
        Next
        JustComputePrice()
    End Sub

    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return m_HelperDetail
        End Get
    End Property

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
        ' Works on the detail row under the grid cursor.
        Dim row As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        If reAll Then
            Dim dlg As dlgReplaceContent = New dlgReplaceContent(CType(row("Name"), String), CType(Name, String))
            dlg.ShowDialog()
            ' Dialog type 2 chooses ReplaceItemALl; any other result uses Replace. Both receive
            ' the old GljCode, the new code and unit, looked-up price and limit price, the current
            ' price row's column Fixed+1 value, and the type.
            If (dlg.type = 2) Then
                m_DataDetail.ReplaceItemALl(row("GljCode"), code, unit, m_Parent.TheItem.GetPrice(code, unit), _
                  m_Parent.TheItem.GetLimitPrice(code, unit), m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1), type)
            Else
                m_DataDetail.Replace(row("GljCode"), code, unit, m_Parent.TheItem.GetPrice(code, unit), _
                   m_Parent.TheItem.GetLimitPrice(code, unit), m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1), type)
            End If
            dlg.Dispose()

            ' Both branches reload details and recompute prices after a successful change.
            Me.LoadDetail(True)
            Me.JustComputePrice()
        Else
            ' EndEdit commits any pending edit on the row before a new edit batch sets positions
            ' 2, 4, 5, 6 and 13.
            row.EndEdit()
            row.BeginEdit()

            row(2) = code
            row(4) = unit
            row(5) = m_Parent.TheItem.GetPrice(code, unit)
            row(6) = m_Parent.TheItem.GetLimitPrice(code, unit)
            row(13) = type
            row.EndEdit()

            ' On a change error, the error is reported and no reload happens.
            If row.HasErrors() Then
                ErrorUtility.ParseError(row, m_DataDetail, DataRowAction.Change, False)
                Return
            End If
            Me.LoadDetail(True)
            Me.JustComputePrice()
        End If


    End Sub

    ''' <summary>
    ''' Commits in-progress cell edits in all four grids.
    ''' </summary>
    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridRation.FinishEditing()
        m_GridPrice.FinishEditing()
        m_GridDetail.FinishEditing()
        m_GridList.FinishEditing()
    End Sub

    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            Return m_HelperPrice
        End Get
    End Property

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.EditPrice
        End Get
    End Property


    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Me.m_HelperList
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Shows or hides the three grid titles together with the add-ration panel.
    ''' </summary>
    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        Me.LabelList.Visible = b
        Me.LabelPrice.Visible = b
        Me.LabelDetail.Visible = b
        Me.PanelAddRation.Visible = b
    End Sub


    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub

    ''' <summary>
    ''' Applies one setting to every selected price row. Type 2 clears AllowEdit, while types 1 and
    ''' 3 pass True. Type 3 instead writes a fee sort, and it needs a FeeSort other than -1. Each
    ''' row is changed only when ChangeAllowedit returns True for its id in column 1.
    ''' </summary>
    Private Sub COMM_ADJUST_SELECTALL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADJUST_SELECTALL.Click
        Dim set_all As New PriceSetAll(Me.ComboBoxFeeType)
        set_all.ShowDialog()
        If (set_all.cancelled) Then set_all.Dispose() : Return
        If set_all.type = 3 And set_all.FeeSort = -1 Then set_all.Dispose() : Return

        Me.Cursor = Cursors.WaitCursor
        Dim allow_edit As Boolean = True
        If set_all.type = 2 Then allow_edit = False
        ' The loop covers r1 to r2 of the price grid selection, in that order.
        Dim range As CellRange = m_GridPrice.Selection
        ' NowRefresh stays True while rows are edited in bulk, and is cleared after the loop.
        m_DataPrice.NowRefresh = True
        Dim row As Integer
        Dim drv As DataRow
        Dim strSql As String
        For row = range.r1 To range.r2
            drv = CType(Me.m_GridPrice.Rows(row).DataSource, DataRowView).Row
            If Me.m_DataPrice.ChangeAllowedit(drv(1), allow_edit) Then
                If set_all.type <> 3 Then
                    drv(0) = allow_edit
                Else
                    ' For type 3, the fee sort is written straight to the projprice table for this
                    ' PriceId, and grid column Fixed+6 is updated to match.
                    strSql = String.Format("update  projprice set feesortid ={0} where priceid={1} ", set_all.FeeSort, drv(1))
                    SqlHelper.ExecuteNonQuery(Me.m_Parent.TheItem.Connection, CommandType.Text, strSql)
                    m_GridPrice(row, Me.m_GridPrice.Cols.Fixed + 6) = set_all.FeeSort
                End If
                ' EndEdit and then AcceptChanges leave the row Unchanged, so the edit is not seen
                ' as pending afterwards.
                drv.EndEdit()
                drv.AcceptChanges()
            End If
        Next
        m_DataPrice.NowRefresh = False
        ' Rations are reloaded once after all rows are processed, and the dialog is disposed on
        ' every exit path.
        LoadRation(True)
        Me.Cursor = Cursors.Default
        set_all.Dispose()
    End Sub
End Class
