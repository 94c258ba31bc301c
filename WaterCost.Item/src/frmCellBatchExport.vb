' Builds one multi-sheet grid from the item's printable report templates so the user can edit it
' and export it to Excel. The constructor stores the parent form before SpecialInitial runs,
' because loadAllReport reads the database connection through it. loadAllReport fills the grid
' with sheets. MenuStart then builds a context menu for whichever grid area was right-clicked, and
' MenuCommand maps the chosen item id to a grid call or to one of the private handlers. Both sides
' must use the same ids. TotalMenu is the state they share: MenuStart records the upper bound of
' the sheet-switch ids, and MenuCommand uses it to turn an id back into a sheet index.
Imports WaterCost.[Module]

Public Class frmCellBatchExport
    ''' <summary>
    ''' Owner form, set once in the constructor; its TheItem.Connection is the database that
    ''' loadAllReport queries.
    ''' </summary>
    Dim m_parent As FormItem
#Region " Windows 窗体设计器生成的代码 "

    Public Sub New(ByVal p As FormItem)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        ' Must be assigned before SpecialInitial, because SpecialInitial calls loadAllReport,
        ' which reads m_parent.TheItem.Connection.
        m_parent = p
        '在 InitializeComponent() 调用之后添加任何初始化
        SpecialInitial()
    End Sub

#End Region
    ''' <summary>
    ''' Written only by the sheet branch of MenuStart. After the loop j is one past the sheet count,
    ''' so with 3 sheets TotalMenu becomes 1049 + 4 = 1053. MenuCommand loops up to this value.
    ''' </summary>
    Public TotalMenu As Integer
    ''' <summary>
    ''' Runs after InitializeComponent so that m_Grid exists. It logs the grid in and enables undo
    ''' before the report sheets are loaded.
    ''' </summary>
    Private Sub SpecialInitial()
        m_Grid.Login("ExampleSoft", "<SERIAL>", "<LICENSE-KEY>") '初始化表格
        Me.m_Grid.EnableUndo(1)
        loadAllReport()
    End Sub
    ''' <summary>
    ''' e.section picks the area that was clicked: 1 cell, 2 row header, 3 column header, 5 bottom,
    ''' 6 sheet list. Every id added here needs a matching Case in MenuCommand, or choosing it does
    ''' nothing. Entries with empty text have no Case there.
    ''' </summary>
    Private Sub m_Grid_MenuStart(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuStartEvent) Handles m_Grid.MenuStart
        Dim k As Integer
        Dim j As Short
        With Me.m_Grid
            If e.section = 1 Then '单元格菜单
                ' Cut, copy and paste get different ids in the cell, row-header and column-header
                ' menus (1000–1002, 1014–1016, 1027–1029), but MenuCommand sends each trio to the
                ' same three handlers.
                Call .AddPopMenu(1000, "剪切(&T)", 0)
                Call .AddPopMenu(1001, "复制(&C)", 0)
                Call .AddPopMenu(1002, "粘贴(&P)", 0)
                Call .AddPopMenu(10031, "", 0)
                ' Undo and redo use five-digit ids so they cannot clash with the four-digit ids.
                ' MenuCommand groups the three menus' undo ids (10032, 10162, 10292) into one
                ' Case, and their redo ids into another.
                Call .AddPopMenu(10032, "撤消", 0)
                Call .AddPopMenu(10033, "恢复", 0)
                Call .AddPopMenu(1004, "", 0)
                ' Ids 5001 and 5002 go to MergeCells and unMergeCells, which both act on the whole
                ' current selection.
                Call .AddPopMenu(5001, "合并", 0)
                Call .AddPopMenu(5002, "撤销合并", 0)
                Call .AddPopMenu(1004, "", 0)
                Call .AddPopMenu(1005, "输入公式(&I)", 0)
                Call .AddPopMenu(1006, "格式刷(&M)", 0)
                Call .AddPopMenu(1007, "", 0)
                Call .AddPopMenu(1008, "清除内容(&C) ", 0)
                Call .AddPopMenu(1009, "清除公式(&L)", 0)
                Call .AddPopMenu(1010, "清除全部(&A)", 0)
                Call .AddPopMenu(1011, "", 0)
                Call .AddPopMenu(1012, "单元格格式(&C)...", 0)
            ElseIf e.section = 2 Then '行标题菜单
                Call .AddPopMenu(1014, "剪切(&T)", 0)
                Call .AddPopMenu(1015, "复制(&C)", 0)
                Call .AddPopMenu(1016, "粘贴(&P)", 0)
                Call .AddPopMenu(10161, "", 0)
                Call .AddPopMenu(10162, "撤消", 0)
                Call .AddPopMenu(10163, "恢复", 0)
                Call .AddPopMenu(1018, "", 1)

                Call .AddPopMenu(1019, "插入表行(&I)", 0)
                Call .AddPopMenu(1020, "删除表行(&D)", 0)
                Call .AddPopMenu(1021, "追加表行(&A)", 0)

                Call .AddPopMenu(1022, "", 0)
                Call .AddPopMenu(1023, "行高(&H)...", 0)
                Call .AddPopMenu(9000, "", 0)
                ' Ids 9001–9004 are shared with the column menu's fixed-column items. 9001/9002
                ' fix the selected rows or columns, and 9003/9004 reset them.
                Call .AddPopMenu(9001, "设置固定行", 0)
                Call .AddPopMenu(9003, "取消固定行", 0)
            ElseIf e.section = 3 Then '列标题菜单
                Call .AddPopMenu(1027, "剪切(&T)", 0)
                Call .AddPopMenu(1028, "复制(&C)", 0)
                Call .AddPopMenu(1029, "粘贴(&P)", 0)
                Call .AddPopMenu(10291, "", 0)
                Call .AddPopMenu(10292, "撤消", 0)
                Call .AddPopMenu(10293, "恢复", 0)
                Call .AddPopMenu(1031, "", 1)

                Call .AddPopMenu(1032, "插入表列(&I)", 0)
                Call .AddPopMenu(1033, "删除表列(&D)", 0)
                Call .AddPopMenu(1034, "追加表列(&A)", 0)
                Call .AddPopMenu(1035, "", 0)
                Call .AddPopMenu(1036, "列宽(&W)", 0)

                Call .AddPopMenu(9000, "", 0)
                Call .AddPopMenu(9002, "设置固定列", 0)
                Call .AddPopMenu(9004, "取消固定列", 0)

            ElseIf e.section = 5 Then '底部菜单
                Call .AddPopMenu(1040, "插入表页(&I)...", 0)
                Call .AddPopMenu(1041, "删除表页(&D)...", 0)
                Call .AddPopMenu(1042, "追加表页(&A)...", 0)
                Call .AddPopMenu(1043, "", 0)
                Call .AddPopMenu(1045, "表页排序(&S)...", 0)

            ElseIf e.section = 6 Then '工作表菜单
                ' Sheet menu: one item per sheet with id 1049 + j, so sheet index j - 1 maps to
                ' ids 1050, 1051, ... For example, 3 sheets give ids 1050–1052 for sheets 0–2.
                k = .GetTotalSheets()
                For j = 1 To k
                    ' The current sheet's entry gets flag 8 instead of 0; the label comes from the
                    ' sheet at the same index.
                    If j - 1 = .GetCurSheet() Then
                        Call .AddPopMenu(1049 + j, .GetSheetLabel(j - 1), 8)
                    Else
                        Call .AddPopMenu(1049 + j, .GetSheetLabel(j - 1), 0)
                    End If
                Next
                TotalMenu = 1049 + j
            End If
        End With
    End Sub
    ''' <summary>
    ''' Dispatches a chosen popup item. Most cases either read the current selection and act on it,
    ''' or call a handler from this class. After the Select, every id also goes through the
    ''' sheet-switch loop below.
    ''' </summary>
    Private Sub m_Grid_MenuCommand(ByVal sender As Object, ByVal e As AxCELL50Lib._DCell2000Events_MenuCommandEvent) Handles m_Grid.MenuCommand
        With Me.m_Grid
            Select Case e.itemid
                Case 1000 '剪切
                    Call Me.mnuEditCut_Click()
                Case 1001 '拷贝
                    Call Me.mnuEditCopy_Click()
                Case 1002 '粘帖
                    Call Me.mnuEditPaste_Click()
                Case 1005 '输入公式
                    Call Me.mnuFormulaInput_Click()
                Case 1006 '格式刷
                    Call m_Grid.FormatPainter()
                Case 1008 '清除内容
                    Call Me.mnuEditClearContent_Click()
                Case 1009 '清除公式
                    Call Me.mnuEditClearFormula_Click()
                Case 1010 '清除所有
                    Call Me.mnuEditClearAll_Click()
                Case 1012 '单元格格式
                    Call Me.mnuFormatCell_Click()
                Case 1013 '超级连接
                    Call Me.mnuEditHyperlink_Click()
                Case 5001 '合并
                    Call Me.MergeCells()
                Case 5002
                    Call Me.unMergeCells()
                Case 1014 '剪切
                    Call Me.mnuEditCut_Click()
                Case 1015 '拷贝
                    Call Me.mnuEditCopy_Click()
                Case 1016 '粘帖
                    Call Me.mnuEditPaste_Click()
                Case 9001
                    ' Each Case is its own block in VB.NET, so c1, r1, c2, r2 can be declared
                    ' again in later cases. All four are Integer. GetSelectRange fills them by
                    ' reference in column, row, column, row order.
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    ' Fixes the selected row span. 9002 below does the same with the column span.
                    .SetFixedRow(r1, r2)
                Case 9002
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    .SetFixedCol(c1, c2)
                Case 9003
                    .SetFixedRow(1, -1)
                Case 9004
                    .SetFixedCol(1, -1)
                Case 1019 '插入行
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    ' The count is the selection height. Selecting rows 4 to 6 inserts 3 rows at
                    ' row 4 on the current sheet; delete (1020) removes the same span.
                    .InsertRow(r1, r2 - r1 + 1, .GetCurSheet)
                Case 1020 '删除行
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    .DeleteRow(r1, r2 - r1 + 1, .GetCurSheet)
                Case 1021 '追加行
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    ' Appends at index GetRows(sheet), after the last row, with as many rows as
                    ' the selection is high. With 20 rows and rows 2–3 selected, 2 rows are
                    ' inserted at index 20.
                    .InsertRow(.GetRows(.GetCurSheet), r2 - r1 + 1, .GetCurSheet)
                Case 1023 '行高
                    Call Me.mnuFormatRowHeight_Click()
                Case 1024 '最合适的行高
                    Call Me.mnuFormatRowBestHeight_Click()
                Case 1025 '隐藏行
                    Call Me.mnuFormatRowHidden_Click()
                Case 1026 '取消隐藏行
                    Call Me.mnuFormatRowUnhidden_Click()
                Case 1027 '剪切
                    Call Me.mnuEditCut_Click()
                Case 1028 '拷贝
                    Call Me.mnuEditCopy_Click()
                Case 1029 '粘帖
                    Call Me.mnuEditPaste_Click()
                Case 1032 '插入列
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    ' The column cases mirror the row cases. The count is c2 - c1 + 1, and append
                    ' (1034) inserts at GetCols(sheet).
                    .InsertCol(c1, c2 - c1 + 1, .GetCurSheet)
                Case 1033 '删除列
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    .DeleteCol(c1, c2 - c1 + 1, .GetCurSheet)
                Case 1034 '追加列
                    Dim c1, r1, c2, r2 As Integer
                    c1 = 0 : c2 = 0 : r1 = 0 : r2 = 0
                    .GetSelectRange(c1, r1, c2, r2)
                    .InsertCol(.GetCols(.GetCurSheet), c2 - c1 + 1, .GetCurSheet)
                Case 1036 '列宽
                    Call Me.mnuFormatColWidth_Click()
                Case 1037 '隐藏列
                    Call Me.mnuFormatColHidden_Click()
                Case 1038 '取消隐藏列
                    Call Me.mnuFormatColUnhidden_Click()
                Case 1040 '插入表页
                    ' Insert puts one new sheet at the current sheet's index; append (1042) uses
                    ' the total sheet count as the index, which places it last.
                    Call m_Grid.InsertSheet(m_Grid.GetCurSheet, 1)
                Case 1041 '删除表页
                    Call m_Grid.DeleteSheet(m_Grid.GetCurSheet, 1)
                Case 1042 '追加表页
                    Call m_Grid.InsertSheet(m_Grid.GetTotalSheets, 1)
                Case 1044 '表页重命名
                    Call Me.mnuSheetRename_Click()
                Case 1045 '表页排序
                    Call Me.mnuSheetStyleSheetSort_Click()
                Case 1047 '设置大小
                    Call Me.mnuFormatSheetSize_Click()
                Case 1048 '保存表页
                    Call Me.mnuFileSaveSheet_Click()
                Case 10032, 10162, 10292 '撤销
                    m_Grid.Undo()
                Case 10033, 10163, 10293 '恢复
                    m_Grid.Redo()
            End Select
            ' Maps a sheet-menu id back to its sheet. Id 1049 + i selects sheet i - 1, so id 1051
            ' makes sheet 1 current. Ids from the other menus are all below 1050 or at least 5001,
            ' so they never reach a sheet index here unless the grid has thousands of sheets.
            Dim i As Integer
            For i = 1 To TotalMenu
                If e.itemid = 1049 + i Then .SetCurSheet(i - 1)
            Next
        End With
    End Sub
    ''' <summary>
    ''' The dialog's str field carries the current sheet label in. After ShowDialog returns, str is
    ''' read back and written to the current sheet.
    ''' </summary>
    Private Sub mnuSheetRename_Click()
        Dim m_frmSetSheetLabel As frmSetSheetLabel
        m_frmSetSheetLabel = New frmSetSheetLabel
        With m_frmSetSheetLabel
            .str = m_Grid.GetSheetLabel(m_Grid.GetCurSheet)
            m_frmSetSheetLabel.ShowDialog()
            m_Grid.SetSheetLabel(m_Grid.GetCurSheet, .str)
        End With
    End Sub
    Private Sub mnuSheetStyleSheetSort_Click()
        Call m_Grid.SortStyleSheetDlg()
    End Sub

    ''' <summary>
    ''' Only the column bounds of the selection are passed to AddColCompages; the row bounds are
    ''' read and ignored. The row variant below does the opposite, and the delete variants follow
    ''' the same split.
    ''' </summary>
    Private Sub menuAddColCompage_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.AddColCompages(begincol, endcol)
    End Sub

    Private Sub menuAddRowCompage_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.AddRowCompages(beginrow, endrow)
    End Sub

    Private Sub menuDefineVarDlg_Click()
        Call m_Grid.DefineVariableDlg()
    End Sub

    Private Sub menuDelAllCompage_Click()
        Call m_Grid.RemoveAllCompages()
    End Sub

    Private Sub menuDelColCompage_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.DeleteColCompages(begincol, endcol)
    End Sub

    Private Sub menuDelRowCompage_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.DeleteRowCompages(beginrow, endrow)
    End Sub

    ''' <summary>
    ''' These handlers open the grid's own dialogs and keep no state in this form.
    ''' </summary>
    Private Sub mnuDataBlance_Click()
        Call m_Grid.BlanceDlg()
    End Sub

    Private Sub mnuDataRange3DEasySum_Click()
        Call m_Grid.Range3DEasySumDlg()
    End Sub

    Private Sub mnuDataRange3DQuery_Click()
        Call m_Grid.Range3DQueryDlg()
    End Sub

    Private Sub mnuDataRange3DSum_Click()
        Call m_Grid.Range3DSumDlg()
    End Sub

    Private Sub mnuDataRange3DView_Click()
        Call m_Grid.Range3DViewDlg()
    End Sub

    Private Sub mnuDataRangeClassSum_Click()
        Call m_Grid.RangeClassSumDlg()
    End Sub

    Private Sub mnuDataRangeQuery_Click()
        Call m_Grid.RangeQueryDlg()
    End Sub

    Private Sub mnuDataRangeSort_Click()
        Call m_Grid.RangeSortDlg()
    End Sub

    Private Sub mnuDataRotate_Click()
        Call m_Grid.RangeRotateDlg()
    End Sub

    Private Sub mnuDataSheet3DQuery_Click()
        Call m_Grid.Sheet3DQueryDlg()
    End Sub

    ''' <summary>
    ''' The Clear handlers differ only in the numeric argument. MenuCommand reaches the all, content
    ''' and formula variants through ids 1010, 1008 and 1009.
    ''' </summary>
    Private Sub mnuEditClearAll_Click()
        Call m_Grid.Clear(32)
    End Sub
    Private Sub mnuEditClearContent_Click()
        Call m_Grid.Clear(1)
    End Sub
    Private Sub mnuEditClearFormat_Click()
        Call m_Grid.Clear(8)
    End Sub
    Private Sub mnuEditClearFormula_Click()
        Call m_Grid.Clear(2)
    End Sub
    Private Sub mnuEditClearGraph_Click()
        Call m_Grid.Clear(16)
    End Sub

    Private Sub mnuEditClearHyperlink_Click()
        Call m_Grid.Clear(4)
    End Sub

    Private Sub mnuEditCopy_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.CopyRange(begincol, beginrow, endcol, endrow)
    End Sub

    Private Sub mnuEditCut_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.CutRange(begincol, beginrow, endcol, endrow)
    End Sub

    ''' <summary>
    ''' The Fill handlers likewise differ only in the argument passed to Fill. FillSerial and
    ''' FillBetweenSheet use their own grid calls instead.
    ''' </summary>
    Private Sub mnuEditFileRepeat_Click()
        Call m_Grid.Fill(16)
    End Sub

    Private Sub mnuEditFillBetweenSheet_Click()
        Call m_Grid.FillBetweenSheet()
    End Sub

    Private Sub mnuEditFillDown_Click()
        Call m_Grid.Fill(1)
    End Sub

    Private Sub mnuEditFillGrowth_Click()
        Call m_Grid.Fill(64)
    End Sub

    Private Sub mnuEditFillLear_Click()
        Call m_Grid.Fill(32)
    End Sub

    Private Sub mnuEditFillLeft_Click()
        Call m_Grid.Fill(8)
    End Sub

    Private Sub mnuEditFillRight_Click()
        Call m_Grid.Fill(2)
    End Sub

    Private Sub mnuEditFillSerial_Click()
        Call m_Grid.FillSerialDlg()
    End Sub

    Private Sub mnuEditFillUp_Click()
        Call m_Grid.Fill(4)
    End Sub

    Private Sub mnuEditFind_Click()
        Dim str As String

        ' Fills the find dialog in advance with the text of the current cell on the current sheet.
        ' Replace below does the same for its search text, with an empty replacement.
        str = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        Call m_Grid.FindDialogEx(0, str)
    End Sub

    Private Sub mnuEditHyperlink_Click()
        Call m_Grid.HyperlinkDlg()
    End Sub

    Private Sub mnuEditPaste_Click()
        ' Pastes at the current cell rather than at the selection's top-left corner. The three
        ' trailing arguments are all 0.
        Call m_Grid.Paste(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, 0, 0, 0)
    End Sub

    Private Sub mnuEditRedo_Click()
        Call Me.GetUndoRedo()
        Call m_Grid.Redo()
    End Sub

    Private Sub mnuEditReplace_Click()
        Dim str As String
        str = m_Grid.GetCellString(m_Grid.GetCurrentCol, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
        Call m_Grid.ReplaceDialog(str, "")
    End Sub

    ''' <summary>
    ''' Toggles between selecting everything and clearing the selection. GetSelectAllState decides
    ''' which, and Invalidate repaints the grid either way.
    ''' </summary>
    Private Sub mnuEditSelectAll_Click()
        Dim IsSelectAll As Boolean

        With m_Grid
            IsSelectAll = Me.GetSelectAllState
            If IsSelectAll = True Then
                Call .ClearSelection()
                Call .Invalidate()
            Else
                ' The full range starts at 1 and ends at count - 1. With 10 columns and 20 rows it
                ' is (1, 1, 9, 19). GetSelectAllState checks exactly this range, so the two must
                ' change together.
                Call .SelectRange(1, 1, .GetCols(.GetCurSheet) - 1, .GetRows(.GetCurSheet) - 1)
                Call .Invalidate()
            End If
        End With
    End Sub

    Private Sub mnuEditSpecialChar_Click()
        m_Grid.InsertSpecialCharDlg()
    End Sub

    Private Sub mnuEditUndo_Click()
        Call Me.GetUndoRedo()
        Call m_Grid.Undo()
    End Sub

    Public Sub GetUndoRedo()
        Call m_Grid.GetUndoState()
        Call m_Grid.GetRedoState()
    End Sub

    ''' <summary>
    ''' The dialog gets the selected row span in r1/r2. The delete count comes from the r2 - r1 + 1
    ''' left after the dialog closes, but deletion starts at beginrow. If the dialog returns r1 = 3
    ''' and r2 = 5, three rows are deleted starting at the first selected row.
    ''' </summary>
    Private Sub mnuFormatRowDelRow_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Dim frmDelRow As New frmDelColRow
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        With frmDelRow
            .flag = "row"
            .r1 = beginrow
            .r2 = endrow
            .ShowDialog()
            m_Grid.DeleteRow(beginrow, .r2 - .r1 + 1, m_Grid.GetCurSheet())
        End With
    End Sub

    ''' <summary>
    ''' The dialog opens showing the current row's height, read with mode 0. The height it returns
    ''' is then applied with mode 0 to every row in the selection.
    ''' </summary>
    Private Sub mnuFormatRowHeight_Click()
        Dim frmSetHeight As New frmCellHeightWidth
        Dim rowhight As Integer
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer

        Dim j As Integer
        With frmSetHeight
            .h = m_Grid.GetRowHeight(0, m_Grid.GetCurrentRow, m_Grid.GetCurSheet)
            .flag = "rowheight"
            .ShowDialog()
            ' The value is copied into rowhight before Dispose, so the loop below never touches
            ' the disposed form.
            rowhight = .h
            .Dispose()
        End With

        With m_Grid
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            For j = beginrow To endrow
                Call .SetRowHeight(0, rowhight, j, .GetCurSheet)
            Next
        End With
    End Sub

    Private Sub mnuFormatRowHidden_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.SetRowHidden(beginrow, endrow)
    End Sub

    ''' <summary>
    ''' count is set to 1 before the last ShowDialog. Whatever count holds after that dialog closes
    ''' is the number of rows inserted at the current row.
    ''' </summary>
    Private Sub mnuFormatRowInsertRow_Click()
        Dim frmInsertRow As New frmInsertColRow
        frmInsertRow.flag = "row"
        frmInsertRow.ShowDialog()
        With frmInsertRow
            .flag = "row"
            .count = 1
            .ShowDialog()
            m_Grid.InsertRow(m_Grid.GetCurrentRow, .count, m_Grid.GetCurSheet)
        End With
    End Sub

    Private Sub mnuFormatRowUnhidden_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.SetRowUnhidden(beginrow, endrow)
    End Sub

    Private Sub mnuFormatSheetSize_Click()
        Dim frmSetSheetSize As New frmSetSize
        frmSetSheetSize.ShowDialog()
    End Sub

    ''' <summary>
    ''' Visits every cell in the selection. For each one it asks the grid for that cell's merge
    ''' block as start column, column size, start row and row size, then unmerges that block. This
    ''' way a merge that only partly overlaps the selection is still undone.
    ''' </summary>
    Private Sub mnuFormatUnMerge_Click()
        Dim lngStartColumn As Integer, lngStartRow As Integer, lngEndColumn As Integer, lngEndRow As Integer
        Dim intX As Integer, intY As Integer
        Dim Column As Integer, ColumnSize As Integer, Row As Integer, RowSize As Integer

        m_Grid.GetSelectRange(lngStartColumn, lngStartRow, lngEndColumn, lngEndRow)
        For intX = lngStartColumn To lngEndColumn
            For intY = lngStartRow To lngEndRow
                m_Grid.GetMergeRange(intX, intY, Column, ColumnSize, Row, RowSize)
                m_Grid.UnmergeCells(Column, ColumnSize, Row, RowSize)
            Next
        Next
    End Sub

    Private Sub mnuFormulaBatchInput_Click()
        Call m_Grid.BatchInputFormulaDlg()
    End Sub

    Private Sub mnuFormulaInput_Click()
        With m_Grid
            ' Opens the formula wizard on the current cell, not on the whole selection.
            Call .FormulaWizard(.GetCurrentCol, .GetCurrentRow)
        End With
    End Sub

    Private Sub mnuFileSaveSheet_Click()
        Call m_Grid.SaveSheet(m_Grid.GetCurSheet, "")
    End Sub

    Private Sub mnuFormatCell_Click()
        Call m_Grid.CellPropertyDlg()
    End Sub

    ''' <summary>
    ''' Works like row insertion, except the new columns go at GetCols(sheet), after the last
    ''' column.
    ''' </summary>
    Private Sub mnuFormatColAppendCol_Click()
        Dim frmInsertRow As New frmInsertColRow
        frmInsertRow.flag = "appcol"
        frmInsertRow.ShowDialog()
        With frmInsertRow
            .flag = "appcol"
            .count = 1
            .ShowDialog()
            m_Grid.InsertCol(m_Grid.GetCols(m_Grid.GetCurSheet), .count, m_Grid.GetCurSheet)
        End With
    End Sub

    Private Sub mnuFormatColHidden_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.SetColHidden(begincol, endcol)
    End Sub

    Private Sub mnuFormatColInsertCol_Click()
        Dim frmInsertcol As New frmInsertColRow
        With frmInsertcol
            .flag = "col"
            .count = 1
            .ShowDialog()
            ' Inserts count columns at the current column, with count starting at 1 before the
            ' dialog.
            m_Grid.InsertCol(m_Grid.GetCurrentCol, .count, m_Grid.GetCurSheet)
        End With
    End Sub
    Private Sub mnuFormatColUnhidden_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Call m_Grid.GetSelectRange(begincol, beginrow, endcol, endrow)
        Call m_Grid.SetColUnhidden(begincol, endcol)
    End Sub

    ''' <summary>
    ''' Mirrors the row-height handler. The current column's width fills the dialog in advance, and
    ''' the result is applied to every selected column.
    ''' </summary>
    Private Sub mnuFormatColWidth_Click()
        Dim frmSet As New frmCellHeightWidth
        Dim Width As Integer
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer

        Dim j As Integer
        With frmSet
            .h = m_Grid.GetColWidth(0, m_Grid.GetCurrentCol, m_Grid.GetCurSheet)
            .flag = "colwidth"
            .ShowDialog()
            Width = .h
            .Dispose()
        End With

        With m_Grid
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            For j = begincol To endcol
                Call .SetColWidth(0, Width, j, .GetCurSheet)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Asks the grid for each selected row's best height and applies it with mode 1. A result of 0
    ''' leaves that row unchanged, and one Invalidate after the loop repaints everything.
    ''' </summary>
    Private Sub mnuFormatRowBestHeight_Click()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        Dim i As Integer
        Dim j As Integer
        Dim sheet As Integer

        With m_Grid
            sheet = .GetCurSheet
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            For j = beginrow To endrow
                i = .GetRowBestHeight(j)
                If i <> 0 Then Call .SetRowHeight(1, i, j, sheet)
            Next
            Call .Invalidate()
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the selection is exactly (1, 1, cols - 1, rows - 1) on the current
    ''' sheet, the same range mnuEditSelectAll selects. Any smaller or shifted selection returns
    ''' False.
    ''' </summary>
    Public Function GetSelectAllState() As Boolean
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        With m_Grid
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            If begincol = 1 And beginrow = 1 And endcol = .GetCols(.GetCurSheet) - 1 And endrow = .GetRows(.GetCurSheet) - 1 Then
                GetSelectAllState = True
            Else
                GetSelectAllState = False
            End If
        End With
    End Function

    Private Sub MergeCells()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        With Me.m_Grid
            ' Passes the selection's corners in column, row, column, row order, the same shape
            ' unMergeCells below uses.
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            Call .MergeCells(begincol, beginrow, endcol, endrow)
        End With
    End Sub

    Private Sub unMergeCells()
        Dim begincol As Integer
        Dim endcol As Integer
        Dim beginrow As Integer
        Dim endrow As Integer
        With m_Grid
            Call .GetSelectRange(begincol, beginrow, endcol, endrow)
            Call .UnmergeCells(begincol, beginrow, endcol, endrow)
        End With
    End Sub

    ''' <summary>
    ''' Loads the templates of every report flagged IsPrint = 1, in SmallOrder order, appending each
    ''' one's sheets to the end of the grid. If the query returns no rows, it exits before anything
    ''' changes, including the sheet-0 deletion at the end.
    ''' </summary>
    Private Sub loadAllReport()
        Dim str As String = "select Name,exportFilename,TempDataFile,PageBeginID  from dbo.ItemReports where IsPrint=1 order by SmallOrder"
        Dim dt As DataTable = SqlHelper.ExecuteDataset(m_parent.TheItem.Connection, CommandType.Text, str).Tables(0)
        If dt.Rows.Count <= 0 Then Exit Sub
        Dim i As Integer
        Dim t As String
        For i = 0 To dt.Rows.Count - 1
            With dt.Rows(i)
                t = CStr(.Item("TempDataFile"))
                Try
                    ' Files whose path contains either of these two names are copied one sheet at
                    ' a time. All others are appended in a single call. IndexOf > 0 matches only
                    ' when the name comes after at least one character, as in a path with a
                    ' folder.
                    If t.IndexOf("人工预算单价计算表.cll") > 0 Or t.IndexOf("人材机汇总表.cll") > 0 Then
                        ' tempCell is used only to count the file's sheets and is closed again
                        ' before any copying starts.
                        tempCell.OpenFile(t, "")
                        Dim totalSheet, j As Integer, m As Integer
                        totalSheet = tempCell.GetTotalSheets()
                        tempCell.closefile()
                        For j = 0 To totalSheet - 1
                            m = m_Grid.GetTotalSheets
                            ' m is the sheet count before the insert, so the new empty sheet
                            ' becomes the last one. With 4 sheets, sheet j of the file is copied
                            ' into new index 4.
                            m_Grid.InsertSheet(m, 1)
                            m_Grid.CopySheetFromFile(t, j, m)
                        Next
                    Else
                        m_Grid.AppendSheetFromFile(t, 0, -1)
                    End If
                Catch ex As Exception

                End Try
            End With
        Next
        ' Removes sheet 0, the sheet the grid had before any report was appended. Report sheets
        ' always go at the end, so they stay.
        m_Grid.DeleteSheet(0, 1)

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The export runs first, while the grid still holds the sheets built by loadAllReport.
        ' After that the grid file is closed and the form is closed.
        Call m_Grid.ExportExcelDlg()
        Call m_Grid.closefile()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnPrintPreView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintPreView.Click

    End Sub
End Class
