' Implements the command handlers of the price page: fee viewing and recomputation for unit
' prices, display filters for the price grid, ration and detail editing, and copy, paste, import
' and management of bill lists. Most handlers read the selected row of m_GridPrice, m_GridList,
' m_GridRation or m_GridDetail, often through the Cols.Fixed offset, and open a dialog built
' around m_Parent.TheItem or its Connection. After the dialog closes they reload the affected data
' with LoadList, LoadDetail or LoadRation, then recompute with JustComputePrice or repaint with
' XRefresh. The four display-filter commands keep exactly one check mark set, and XRefresh reads
' that choice. The copied list rows are kept in CopyObject between the copy and paste commands.
Imports WaterCost.Win
Imports WaterCost.Module
Imports C1.Win.C1FlexGrid
Imports System.Data

Partial Public Class PPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

#Region "公共变量（数据表格）"


#End Region

#Region "取费"

    '单价表取费
    Private Sub COMM_VIEWPRICEFEE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_VIEWPRICEFEE.Click, COMM_PRICE.Click
        ' Bound to both COMM_VIEWPRICEFEE and COMM_PRICE, and does nothing unless a fee type is
        ' selected and the price grid has a valid selection.
        If ComboBoxFeeType.SelectedItem Is Nothing Then Exit Sub

        If Not m_HelperPrice.SelValid Then Exit Sub

        '检查单价的中间单价
        Dim dlg As PriceFeeDlg

        '检查设置了单独显示中间单价
        If ItemProperty.IsShowSemi = True Then
            ' Columns +1 and +6 of the selected price row go to the check. A True result only
            ' shows a warning; the fee dialog still opens afterwards.
            If m_Parent.TheItem.CheckPriceWrongFetchfeeOne(CInt(m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1)), _
             CInt(m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 6))) Then
                Dim errStr As String
                errStr = "项目设置了在单价中单独计列中间单价，但当前单价取费中尚未设置中间单价项目，" & vbNewLine & _
                    "请在取费管理中设置中间单价项目！"
                MessageBox.Show(errStr, "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        ' The dialog gets the price id, the text in column +3 of the selected row, the chosen fee
        ' type id and the parent page.
        dlg = New PriceFeeDlg(m_DataRation.PriceID, _
                   m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 3).ToString, DirectCast(ComboBoxFeeType.SelectedItem, CFeeType).Id, m_Parent)

        Cursor = Cursors.WaitCursor

        dlg.ShowDialog()

        ' A negative ResultPrice means no price came back, so the grid cell is left as it was;
        ' otherwise column +5 takes the new value.
        If dlg.ResultPrice >= 0 Then
            m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 5) = dlg.ResultPrice
        End If

        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Follows the same guards as the fee view and writes a non-negative ResultPrice into column
    ''' +5. The dialog is constructed here but not shown.
    ''' </summary>
    Private Sub COMM_PRICECOMPUTEONE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PRICECOMPUTEONE.Click

        Dim dlg As PriceFeeDlg
        If m_HelperPrice.SelValid Then
            If ComboBoxFeeType.SelectedItem IsNot Nothing Then
                Cursor = Cursors.WaitCursor

                dlg = New PriceFeeDlg(m_DataRation.PriceID, _
                   m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 3).ToString, _
                   DirectCast(ComboBoxFeeType.SelectedItem, CFeeType).Id, m_Parent)


                If dlg.ResultPrice >= 0 Then
                    m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 5) = dlg.ResultPrice
                End If

                Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order of steps matters: detail prices are updated before all price fees are computed,
    ''' and the list is computed from those fees. Only then are tables without a fee sort collected,
    ''' so the warning matches the new figures.
    ''' </summary>
    Private Sub COMM_PRICECOMPUTEALL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PRICECOMPUTEALL.Click
        Cursor = Cursors.WaitCursor
        ProjRationDetail.UpdateDetailPrice(m_Parent.TheItem.Connection)

        ProjFee.ComputeAllPriceFee(m_Parent.TheItem.Connection)

        ComputeList()

        Dim errString As String = ProjTable.GetNoFeeSortList(m_Parent.TheItem.Connection)
        ' GetNoFeeSortList returns a non-empty string only when some tables lack a fee sort, and
        ' that text is shown inside the warning.
        If errString.Length > 0 Then
            Resource.ShowMessage("WAR_NOT_SET_FEESORT", errString)
        End If

        XRefresh()
        Cursor = Cursors.Default
    End Sub

#End Region

    ''' <summary>
    ''' Joins column +18 of every non-fixed list row into a comma-separated string that always ends
    ''' with "-1". For example, rows holding 12 and 15 give "12, 15, -1", and an empty grid gives
    ''' just "-1", so the result is never empty and has no trailing comma.
    ''' </summary>
    Private Function GetNowPriceIdList() As String
        Dim SQL As String
        SQL = ""
        Dim row As Integer

        For row = m_GridList.Rows.Fixed To m_GridList.Rows.Count - 1
            SQL = SQL & m_GridList(row, m_GridList.Cols.Fixed + 18).ToString & ", "
        Next

        SQL = SQL + "-1"
        Return SQL
    End Function


#Region "显示设置"

    ''' <summary>
    ''' Acts the same as choosing the show-all filter.
    ''' </summary>
    Private Sub COMM_SHOWPRICE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SHOWPRICE.Click
        COMM_SHOWPRICE_ALL_Click(Nothing, Nothing)
    End Sub

    Private Sub COMM_SHOWPRICE_EDITALE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SHOWPRICE_EDITALE.Click
        COMM_SHOWPRICE_ALL.Checked = False
        COMM_SHOWPRICE_EDITALE.Checked = True
        COMM_SHOWPRICE_NOWLIST.Checked = False
        COMM_SHOWPRICE_NOTUSED.Checked = False

        XRefresh()
    End Sub


    Private Sub COMM_SHOWPRICE_ALL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SHOWPRICE_ALL.Click
        COMM_SHOWPRICE_ALL.Checked = True
        COMM_SHOWPRICE_EDITALE.Checked = False
        COMM_SHOWPRICE_NOWLIST.Checked = False
        COMM_SHOWPRICE_NOTUSED.Checked = False

        ' IsNetForShowAllPrice is True only while this one XRefresh runs and is reset straight
        ' after, so later refreshes from the other filters see False.
        Me.IsNetForShowAllPrice = True
        XRefresh()
        Me.IsNetForShowAllPrice = False
    End Sub

    Private Sub COMM_SHOWPRICE_NOWLIST_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SHOWPRICE_NOWLIST.Click
        COMM_SHOWPRICE_ALL.Checked = False
        COMM_SHOWPRICE_EDITALE.Checked = False
        COMM_SHOWPRICE_NOWLIST.Checked = True
        COMM_SHOWPRICE_NOTUSED.Checked = False

        XRefresh()
    End Sub

    Private Sub COMM_SHOWPRICE_NOTUSED_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SHOWPRICE_NOTUSED.Click
        COMM_SHOWPRICE_ALL.Checked = False
        COMM_SHOWPRICE_EDITALE.Checked = False
        COMM_SHOWPRICE_NOWLIST.Checked = False
        COMM_SHOWPRICE_NOTUSED.Checked = True

        XRefresh()
    End Sub

#End Region

#Region "合并套价"
    ''' <summary>
    ''' Leaves at once when the grid cursor is on a fixed row or past the last row, because only
    ''' data rows have a DataRowView behind them.
    ''' </summary>
    Private Sub COMM_PRICE_MERGE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_PRICE_MERGE.Click
        Dim index As Integer = m_GridPrice.Row
        If index < m_GridPrice.Rows.Fixed Then Exit Sub
        If index >= m_GridPrice.Rows.Count Then Exit Sub

        Dim rowSel As DataRow = DirectCast(m_GridPrice.Rows(index).DataSource, DataRowView).Row
        Dim dlg As New MergePriceDlg(rowSel, m_Parent.TheItem.Connection)

        ' Refreshes only when the merge dialog is confirmed with OK.
        If dlg.ShowDialog = DialogResult.OK Then
            XRefresh()
        End If
    End Sub
#End Region

    Private Sub COMM_ADDRATION_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDRATION.Click
        ' Runs the version comparison only when ADLL.U() returns neither of the two listed values.
        ' If the version differs from 201503, the message names the lock when the version is lower
        ' and the software otherwise, and the ration is not added.
        Dim usbInt As Integer = ADLL.U()
        If usbInt <> 666888070 AndAlso usbInt <> 567894800 Then
            Dim version As Integer = ConstSring.RockeyConstR
            If version <> 201503 Then
                Dim msg As String = "软件"
                If version < 201503 Then msg = "加密锁"
                MessageBox.Show(String.Format(Resource.Items("WAR_NoUpdate_Rockey"), 201503, version, msg), "提示")
                Exit Sub
            End If
        End If

        ' The ration dialog is created once and kept in _rationDialog, so later calls reuse the
        ' same instance.
        If _rationDialog Is Nothing Then
            _rationDialog = New RationDlg(m_HelperRation, m_HelperDetail, m_Parent, False, False, "")
        End If

        ' When a list row is selected, its column +5 text goes to the dialog; the & "" turns a
        ' Nothing cell into an empty string.
        If m_GridList.Row >= m_GridList.Rows.Fixed Then
            _rationDialog._UnitStr = m_GridList(m_GridList.Row, m_GridList.Cols.Fixed + 5) & ""
        End If

        _rationDialog.DoType = TextBoxConsPlane.Text
        If _rationDialog.ShowDialog() = DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            ' m_NowRefresh stays True for the whole reload sequence below and is reset before the
            ' cursor is restored.
            m_NowRefresh = True

            ' Detail order and detail prices are stored before the rations are reloaded. The last
            ' ration row is then selected so that matching and the detail reload work on the
            ' ration just added.
            m_DataDetail.UpdateOrder()

            ProjRationDetail.UpdateDetailPrice(m_Parent.TheItem.Connection)

            LoadRation(True) 'refersh
            m_GridRation.Row = m_GridRation.Rows.Count - 1

            ProjRation.Match(m_Parent.TheItem.Connection)

            LoadDetail(True)
            SetPriceUnit()
            m_NowRefresh = False

            ' The construction-plan text the dialog may have changed is copied back before the
            ' leave handler runs.
            TextBoxConsPlane.Text = _rationDialog.DoType
            TextBoxConsPlane_Leave(Nothing, Nothing)  'for new ration no price
            Cursor = Cursors.Default
            JustComputePrice()
        End If
    End Sub

    Private Sub COMM_NEWRATION_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_NEWRATION.Click
        Dim row As DataRow
        ' The new row is added to the table before its errors are checked. On errors ErrorUtility
        ' handles the row; otherwise the detail grid is reloaded.
        row = m_DataRation.GetNextEmptyRow()
        m_DataRation.MouduleTable.Rows.Add(row)
        If row.HasErrors Then
            ErrorUtility.ParseError(row, m_DataRation, DataRowAction.Add, False)
        Else
            LoadDetail(True) 'refersh
        End If
    End Sub

    Private Sub COMM_DELETERATION_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETERATION.Click

        ' Deletes the selected rations through their helper, then reloads the detail and
        ' recomputes the price.
        WinUtility.DeleteSelectedData(m_HelperRation)
        LoadDetail(True)
        JustComputePrice()
    End Sub


    Private Sub COMM_VIEWRATIONFEE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_VIEWRATIONFEE.Click

        If ComboBoxFeeType.SelectedItem Is Nothing Then Exit Sub

        Dim dlg As RationFeeDlg

        ' Passes the price id, the detail's ration id, column +4 of the selected ration row, the
        ' fee type and the parent page, with False as the last flag. Nothing is read back after
        ' the dialog closes.
        dlg = New RationFeeDlg(m_DataRation.PriceID, m_DataDetail.RationId, m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 4).ToString, _
                               DirectCast(ComboBoxFeeType.SelectedItem, CFeeType).Id, m_Parent, False)
        Cursor = Cursors.WaitCursor


        dlg.ShowDialog()

        Cursor = Cursors.Default
    End Sub

    Private Sub COMM_UP_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_UP.Click
        ' Leaves when the selected detail row is already the first data row.
        If m_GridDetail.Row - 1 < m_GridDetail.Rows.Fixed Then Exit Sub

        Dim oldrow As Integer = m_GridDetail.Row
        Dim temp As Object

        Dim Row2 As DataRow = DirectCast(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        Dim Row1 As DataRow = DirectCast(m_GridDetail.Rows(m_GridDetail.Row - 1).DataSource, DataRowView).Row

        'swip order
        temp = Row2(0)
        Row2(0) = Row1(0)
        Row1(0) = temp

        ' The selection moves up with the value swapped in column 0, so the moved item stays
        ' selected.
        m_GridDetail.Row = oldrow - 1
    End Sub

    Private Sub COMM_DOWN_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DOWN.Click
        ' Leaves when the selected detail row is already the last row.
        If m_GridDetail.Row + 1 > m_GridDetail.Rows.Count - 1 Then Exit Sub

        Dim oldrow As Integer = m_GridDetail.Row
        Dim temp As Object

        Dim Row1 As DataRow = DirectCast(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        Dim Row2 As DataRow = DirectCast(m_GridDetail.Rows(m_GridDetail.Row + 1).DataSource, DataRowView).Row

        'swip order
        temp = Row1(0)
        Row1(0) = Row2(0)
        Row2(0) = temp

        ' The selection moves down with the swapped column-0 value.
        m_GridDetail.Row = oldrow + 1
    End Sub

    Private Sub COMM_LOG_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LOG.Click
        ' After the log dialog closes, the detail is reloaded and the price recomputed, in case
        ' the log changed the detail data.
        Dim dlg As New DetailLogDlg(m_DataDetail, ImageListIcon.Images(4))
        dlg.ShowDialog()
        LoadDetail(True)
        JustComputePrice()
    End Sub

#Region "replace assort all prices"
    Private Sub COMM_RationReplaceAssort_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_RATION_REPLACEASSORT.Click
        ' This SQL runs before the detail-grid check, so it runs even when the detail grid has no
        ' data rows.
        Dim sql As String = Resource.Items("INSERT_TO_ITEM_ASSORT_CHANGE")
        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, sql)

        If m_GridDetail.Rows.Count <= m_GridDetail.Rows.Fixed Then
            Exit Sub
        End If

        Dim listId As Object = m_GridPrice.Rows.Item(m_GridPrice.Row).Item(m_GridPrice.Cols.Fixed + 1) 'list_id  
        Dim preRationId As Object = m_GridRation.Rows.Item(m_GridRation.Row).Item(m_GridRation.Cols.Fixed + 1) 'ration_id
        Dim newRationId As Object = m_GridRation.Rows.Item(m_GridRation.Row).Item(m_GridRation.Cols.Fixed + 3) 'new_ration_id

        ' Passes the list id and ration ids read from the selected price and ration rows, together
        ' with the item's ration sort.
        Dim dlg As New ReplaceAssort(m_Parent.TheItem.Connection, listId, preRationId, m_Parent.TheItem.TheProperty.RationSort, newRationId)
        dlg.ShowDialog()

        LoadDetail(True)
        JustComputePrice()
    End Sub
#End Region

    Private Sub COMM_JUST_COMPUTED_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_JUST_COMPUTED.Click
        ' Flips the check mark first, so JustComputePrice sees the new state.
        COMM_JUST_COMPUTED.Checked = Not COMM_JUST_COMPUTED.Checked
        JustComputePrice()
    End Sub

#Region "复制粘贴"

    Private Sub COMM_LIST_COPY_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LIST_COPY.Click
        Cursor = Cursors.WaitCursor
        ' Clearing CopyObject first means that a failed or empty copy leaves nothing for paste to
        ' use.
        CopyObject = Nothing
        Try
            m_DataList.ReLoad()
            Dim col As Integer
            Dim dt As DataTable = m_HelperList.Data.MouduleTable
            ' Clone copies only the schema, so dtTarget starts empty with the same columns as the
            ' list table.
            Dim dtTarget As DataTable = dt.Clone()
            Dim drNew As DataRow, drP As DataRow
            col = m_GridList.Cols.Fixed
            Dim strMeasureId As String
            Dim i As Integer
            ' Grid row i is read from table row i - 1, so this needs one fixed grid row and the
            ' grid rows in the same order as the table rows.
            For i = m_GridList.Selection.TopRow To m_GridList.Selection.BottomRow
                strMeasureId = CStr(m_GridList.Rows(i).Item(col + 19))
                ' A measure id of "-1" is stored as an empty string in column 19 of the copy.
                If strMeasureId = "-1" Then
                    strMeasureId = ""
                End If
                drNew = dtTarget.NewRow
                drP = dt.Rows(i - 1)

                ' Columns 1 to 22 are copied, apart from 19, which takes the measure id from
                ' above; column 0 is left at its default in the new row.
                drNew(1) = drP(1)
                drNew(2) = drP(2)
                drNew(3) = drP(3)
                drNew(4) = drP(4)
                drNew(5) = drP(5)
                drNew(6) = drP(6)
                drNew(7) = drP(7)
                drNew(8) = drP(8)
                drNew(9) = drP(9)
                drNew(10) = drP(10)
                drNew(11) = drP(11)
                drNew(12) = drP(12)
                drNew(13) = drP(13)
                drNew(14) = drP(14)
                drNew(15) = drP(15)
                drNew(16) = drP(16)
                drNew(17) = drP(17)
                drNew(18) = drP(18)
                drNew(19) = strMeasureId
                drNew(20) = drP(20)
                drNew(21) = drP(21)
                drNew(22) = drP(22)

                dtTarget.Rows.Add(drNew)
            Next
            If dtTarget.Rows.Count <= 0 Then
                ' Exit Sub inside Try still runs the Finally block, so the cursor is reset.
                Exit Sub
            Else
                CopyObject = dtTarget
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub COMM_LIST_PASTE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LIST_PASTE.Click
        Cursor = Cursors.WaitCursor

        ' This check sits before the Try, so the cursor must be reset by hand here.
        If CopyObject Is Nothing Then
            Cursor = Cursors.Default
            Exit Sub
        End If
        m_DataList.ReLoad()

        Try
            Dim col As Integer
            Dim dt As DataTable = m_HelperList.Data.MouduleTable
            col = m_GridList.Cols.Fixed
            Dim strListCode As String
            Dim intCurRow As Integer
            intCurRow = m_GridList.Row
            Dim strListCodeBefore As String
            ' Column 1 of the current row holds the list code that the new codes are built from.
            strListCodeBefore = CStr(dt.Rows(intCurRow - 1)(1))
            Dim strStartString As String
            strStartString = ""
            Dim intSortId As Integer
            intSortId = CInt(m_DataList.SortId)
            Dim intStartRef As Integer
            intStartRef = 1
            Dim dlg As New dlgTableCopyOption(False)
            dlg.ShowDialog()
            ' Cancelling the option dialog leaves through Finally, so the cursor is reset.
            If dlg.isSelect = False Then Exit Sub
            If dlg.isChild = True Then
                '粘贴子节点
                If CBool(dt.Rows(intCurRow - 1)(21)) = True Then
                    MessageBox.Show("合计行不能插入子节点！", "提示！")
                    Exit Sub
                End If

                If CInt(dt.Rows(intCurRow - 1)(18)) <> -1 Then
                    MessageBox.Show("选中行已套价,不能插入子节点！", "提示！")
                    Exit Sub
                End If

                Dim intMeasureId As Integer
                intMeasureId = -1
                Try
                    intMeasureId = CInt(dt.Rows(intCurRow - 1)(19))
                Catch ex As Exception
                    intMeasureId = -1
                End Try

                If intMeasureId <> -1 Then
                    MessageBox.Show("选中行已选择类别,不能插入子节点！", "提示！")
                    Exit Sub
                End If

                ' Child codes use the current row's full code as a prefix. For example, under
                ' "0102" with no children they start at "01020001".
                strStartString = strListCodeBefore

                Dim nodeTemp As C1.Win.C1FlexGrid.Node
                nodeTemp = m_GridList.Rows(intCurRow).Node.GetNode(NodeTypeEnum.LastChild)
                If Not nodeTemp Is Nothing Then
                    Dim strListCodeThisChild As String
                    strListCodeThisChild = dt.Rows(nodeTemp.Row.Index - 1)(1).ToString
                    ' Numbering continues after the last child's four-digit suffix. For example,
                    ' if the last child is "01020003", intStartRef becomes 4.
                    intStartRef = CInt(strListCodeThisChild.Substring(strListCodeThisChild.Length - 4, 4)) + 1
                End If
            End If
            ' This runs after the child branch, so if both options were set, the sibling prefix
            ' and numbering apply.
            If dlg.isBrother = True Then
                '粘贴兄弟节点
                strStartString = strListCodeBefore.Substring(0, strListCodeBefore.Length - 4)

                Dim nodeTemp As C1.Win.C1FlexGrid.Node
                nodeTemp = m_GridList.Rows(intCurRow).Node.GetNode(NodeTypeEnum.LastSibling)
                If Not nodeTemp Is Nothing Then
                    Dim strListCodeThisChild As String
                    strListCodeThisChild = dt.Rows(nodeTemp.Row.Index - 1)(1).ToString
                    intStartRef = CInt(strListCodeThisChild.Substring(strListCodeThisChild.Length - 4, 4)) + 1
                End If
            End If
            Dim drNew As DataRow
            Dim strListCodeBeforeNew As String
            For Each drNew In DirectCast(CopyObject, DataTable).Rows
                strListCodeBeforeNew = CStr(drNew(1))
                ' "#0000" pads to four digits, so intStartRef 4 gives the suffix "0004" and a code
                ' such as "01020004".
                strListCode = strStartString & intStartRef.ToString("#0000")
                intStartRef = intStartRef + 1

                ' These changes are made to the rows held in CopyObject itself, so a later paste
                ' starts from these codes and values.
                drNew(1) = strListCode
                ' Without prices, the quantity and cost columns are set to 0, price_id to -1 and
                ' gaz_other to an empty string, so the pasted rows carry no price.
                If dlg.WithPrice = False Then
                    drNew(8) = 0   'gaz_man
                    drNew(9) = 0   'gaz_machine
                    drNew(10) = 0   'ren
                    drNew(11) = 0   'cai
                    drNew(12) = 0   'feng  
                    drNew(13) = 0   'shui
                    drNew(14) = 0   'dian
                    drNew(15) = 0   'dplant
                    drNew(18) = -1  'price_id
                    drNew(20) = ""  'gaz_other
                End If
                m_DataList.INsertCopyRow(drNew)
            Next
            XRefresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region


    Private Sub COMM_LISTEXCEL_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LISTEXCEL.Click
        Cursor = Cursors.WaitCursor
        Dim selTable As CListSort = Nothing
        ' selTable stays Nothing when no list sort is selected in the combo box.
        If Not (COMBO_LIST.SelectedItem Is Nothing) Then selTable = DirectCast(COMBO_LIST.SelectedItem, CListSort)

        Try
            Dim dlg As New ExcelDlg(selTable, m_DataListSort, m_DataList)
            dlg.ShowDialog()

            ' The dialog's _selID picks which list sort is selected after the reload. The price
            ' grid is refreshed only when the current-list filter is on.
            LoadListSort(dlg._selID)
            LoadList(Nothing, False)   '新加调用
            If COMM_SHOWPRICE_NOWLIST.Checked Then XRefresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Resource.Items("KEY_CAPTION_ERROR"))
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub COMM_LISTADD_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LISTADD.Click
        Dim dlg As New NewListDlg(m_DataList)
        Dim row As DataRow

        ' Only an OK result creates the list sort. Columns 3, 4, 6, 8 and 10 take the dialog's
        ' code, name and three check boxes.
        If dlg.ShowDialog = DialogResult.OK Then
            row = m_DataListSort.GetNextEmptyRow()
            row(4) = dlg.TextBoxName.Text
            row(3) = dlg.TextBoxCode.Text
            row(6) = dlg.CheckBoxIsFixture.Checked
            row(8) = dlg.CheckBoxDrive.Checked
            row(10) = dlg.CheckBoxOther.Checked
            If (Not (dlg.CboxSortType.SelectedItem Is Nothing)) Then
                row(13) = DirectCast(dlg.CboxSortType.SelectedItem, CSortType).ID
            Else
                ' Sort type 0 is stored when no sort type is selected.
                row(13) = 0
            End If

            m_DataListSort.MouduleTable.Rows.Add(row)
            If row.HasErrors Then
                ErrorUtility.ParseError(row, m_DataListSort, DataRowAction.Add, False)
            Else
                '显示当前新加的layid的子节点

                Dim delbidding As Boolean = False
                ' For item type 4 with sort type 10, the road sum lists are inserted now and their
                ' rows without data are deleted after the sibling insert below.
                Select Case ItemProperty.m_ItemType_ADll
                    Case 4  '道路
                        If CInt(row(13)) = 10 Then       '公式汇总
                            delbidding = True
                            m_DataList.InsertRoadSumLists(row(1))
                        End If
                End Select

                ' The new sort, identified by its key in column 1, is selected and its list loaded
                ' before a sibling row is inserted through the parent page.
                LoadListSort(row(1))
                LoadList(row(1), False)   '新加调用
                If COMM_SHOWPRICE_NOWLIST.Checked Then XRefresh()

                m_Parent.COMM_INSERT_BROTHERF_Click(Nothing, Nothing)

                If delbidding Then
                    m_DataList.DELETERoadSumListsNodataRow(row(1))
                    XRefresh()
                End If

            End If

        End If
    End Sub

    Private Sub COMM_LISTMANAGE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_LISTMANAGE.Click
        Dim dlg As New ListMangeDlg(m_Parent.TheItem, m_Parent.TheItem.Connection)
        dlg.ShowDialog()
        LoadListSort(Nothing)
        LoadList(Nothing, False)  '新加调用
        ' XRefresh also runs when the management dialog reports NeedRefresh, even if the
        ' current-list filter is off.
        If COMM_SHOWPRICE_NOWLIST.Checked OrElse dlg.NeedRefresh Then XRefresh()
    End Sub

#Region "公共变量(状态)"
#End Region

End Class
