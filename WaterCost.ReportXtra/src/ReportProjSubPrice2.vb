' Builds a project unit-price summary on a Cell grid, with one row per bill item and one column
' per fee name in a saved setup string. SetReportFormat edits that setup through a dialog.
' WriteWorkSheet calls SetReportFormat itself when no setup is saved, so a setup exists before any
' cell is written. WriteWorkSheet then widens the template's header and fills the rows. Fee
' figures come from two stored-procedure calls, a resource-held material query and the item's
' ProjFee breakdown, rounded to two decimals.
Imports WaterCost.Report
Imports WaterCost.Win
Imports WaterCost.[Module]

Public Class ReportProjSubPrice2
    Inherits ReportBase
    Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C04、工程单价汇总表(套单价清单)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "工程单价汇总表.cll"
        End Get
    End Property

    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim dataRow_System As DataRow, index As Integer, intHeadRows As Integer, intRows1 As Integer, intCols1 As Integer, rangeSheet As Integer, intCols2 As Integer
        Dim headRows As Integer, ptr As Integer, rows As Integer, rowIndexOne As Integer
        Dim heads() As String, rangeIndexes() As Integer
        Dim strPBItem As String, temptable As DataTable, dtFee As DataTable, dtFeeSub As DataTable, priceID As Integer, feeID As Integer
        Dim unitNum As Double, total As Double
        Dim bNoFee As Boolean
        Dim bResult As Boolean

        Dim BottomTitle_R1 As Integer, BottomTitle_R2 As Integer

        ' The first load can find no saved setup, in which case the format dialog is shown once
        ' and the option is read again; if the dialog still leaves no setup the method returns
        ' False before touching the sheet.
        Dim Value As Object = LoadOption()
        If Value Is Nothing Then
            SetReportFormat()
        End If
        Value = LoadOption()
        If Value Is Nothing Then Return False

        ' The setup holds up to two '#'-separated parts. The first is a comma list whose element 0
        ' gets no column, while every later element names a fee column. The second part, if
        ' present, holds a flag (1 or other) and an integer.
        Dim value1() As String, strValue() As String = DirectCast(Value, String).Split("#"c)
        value1 = strValue(0).Split(","c)
        Dim bMark As Boolean = True, intFee As Integer = 1

        '恢复上次设置的取费属性
        If strValue.Length >= 2 Then
            Dim value2() As String = strValue(1).Split(","c)
            '是否显示*
            intFee = value2(1)
            If CInt(value2(0)) = 1 Then
                bMark = True
            Else
                bMark = False
            End If

        End If
        intCols2 = 4

        ' One header row per setup element plus three, e.g. 5 elements give 8.
        intHeadRows = value1.Length + intCols2 - 1
        Dim frmPB As New frmReportPB, strSQL As String

        ' Yields one row per price and bill-table pair, ordered by the sort's smallorder and then
        ' treecode; unitnum is always the constant 1.
        strSQL = "select   a.priceid,a.pricecode as code,a.name,a.price,a.unit,a.FeeSortID,1 as  unitnum ,b.code,b.ItemCode  from ProjPrice  A,  ProjTable B  ,dbo.ProjTableSort C where a.priceid=b.priceid  and C.sortid =B.sortid order by c.smallorder,b.treecode"
        temptable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)
        Dim drTitle As DataRow
        ' Row 0 is read directly, so an empty ItemSetup table throws here, outside the Try.
        drTitle = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        frmPB.Show()

        Try
            With cell
                ' The footer rows are captured now so they can be re-anchored at the sheet's end
                ' after rows are inserted.
                .PrintGetBottomTitle(BottomTitle_R1, BottomTitle_R2)

                Dim p As Integer

                rangeSheet = beginSheetIndex
                '数组中有一个取前面多少是去的标记
                p = 1

                ' Reads the template layout by reference: rows per header block, data-row count
                ' and first data row (rowIndexOne).
                ReportCommon.ReportGetTableProperty(cell, rangeSheet, headRows, rows, ptr, rowIndexOne, heads, rangeIndexes, True)

                Dim ndx As Integer
                ndx = 0

                ReportCommon.ReportFillHeadBotton(_item, cell, rangeSheet, Nothing, ndx * headRows + 1, ndx * headRows + rowIndexOne, ndx * headRows + rowIndexOne + rows, (ndx + 1) * headRows, drTitle)

                '插入部位固定列 材料甲供价和调差列
                .InsertCol(6, value1.Length, 0)
                ' With n setup elements there are n+6 columns: fee columns 6 to n+4 (element i in
                ' column i+5) and the last column for 备注, e.g. n=5 gives 11 columns and 备注 in
                ' column 10.
                .SetCols(value1.Length + 6, rangeSheet)

                .SetCellString(.GetCols(0) - 1, rowIndexOne - 2, 0, "备注")
                .MergeCells(.GetCols(0) - 1, rowIndexOne - 2, .GetCols(0) - 1, rowIndexOne - 1)
                Dim k As Integer = 1
                '材料甲供价和调差
                For i As Integer = 1 To value1.Length - 1
                    .SetCellString(i + 5, rowIndexOne - 2, 0, value1(i))
                    ' 一类费 turns the column before it into the machinery total. That column was
                    ' merged vertically on the previous pass, so it is unmerged first, and the top
                    ' header is merged over four columns, which assumes 二类费 and 三类费 directly
                    ' follow.
                    If value1(i) = "一类费" Then
                        .UnmergeCells(i + 4, rowIndexOne - 2, i + 4, rowIndexOne - 1)
                        .SetCellString(i + 4, rowIndexOne - 2, 0, "机械使用费")
                        .SetCellString(i + 4, rowIndexOne - 1, 0, "合计")
                        .SetCellString(i + 5, rowIndexOne - 1, 0, "一类费")
                        .MergeCells(i + 4, rowIndexOne - 2, i + 7, rowIndexOne - 2)
                    ElseIf value1(i) = "二类费" Then
                        .SetCellString(i + 5, rowIndexOne - 1, 0, "二类费")

                    ElseIf value1(i) = "三类费" Then
                        .SetCellString(i + 5, rowIndexOne - 1, 0, "三类费")
                    Else
                        ' Any other fee name spans both header rows.
                        .MergeCells(i + 5, rowIndexOne - 2, i + 5, rowIndexOne - 1)
                    End If
                Next
                ' Row 2 holds the title and is re-merged across the widened column range.
                .MergeCells(1, 2, .GetCols(0) - 1, 2)
                .ClearArea(1, rowIndexOne, 1, rowIndexOne + rows, 0, 1)

                ' Rows are added only when data outnumbers the template's data rows; surplus
                ' template rows are kept.
                If temptable.Rows.Count > rows Then
                    .InsertRow(rowIndexOne + 1, temptable.Rows.Count - rows, 0)
                End If

                frmPB.setPB(temptable.Rows.Count, 0, ReportName)
                Dim rowsProjTable As Integer = rowIndexOne, rowIndex As Integer = 0

                For Each dataRow_System In temptable.Rows
                    rowIndex += 1
                    ' PBAdd returning True stops the loop early, and the sheet is still finished
                    ' and True returned.
                    If frmPB.PBAdd(1) Then Exit For
                    priceID = dataRow_System("priceid")
                    ' `& ""` turns DBNull into an empty string and Val gives 0, so a missing
                    ' FeeSortID does not trip the negative check below.
                    feeID = Val(dataRow_System("FeesortId") & "")

                    ' A negative fee sort stops the whole report, returning True before column
                    ' widths and the print footer are set.
                    If feeID < 0 Then
                        MessageBox.Show("清单项【" & dataRow_System("code") & "  " & dataRow_System("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        frmPB.Close()
                        frmPB = Nothing
                        Return True

                    End If

                    unitNum = Val(dataRow_System("unitNum") & "")
                    ' Mode 1 returns the class-1 sum in column 0 and the fee-sort name in column
                    ' 1; mode 3 returns the class-3 sum. Each call reads Rows(0), so each needs at
                    ' least one row.
                    Dim dtFee1 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceID & ",1").Tables(0)
                    Dim dblSum1 As Double = 0, strFeeSortName As String = Nothing
                    If Not dtFee1.Rows(0)(0) Is DBNull.Value Then
                        dblSum1 = dtFee1.Rows(0)(0)
                    End If
                    Dim dtFee3 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceID & ",3").Tables(0)
                    Dim dblSum3 As Double = 0
                    If Not dtFee3.Rows(0)(0) Is DBNull.Value Then
                        dblSum3 = dtFee3.Rows(0)(0)
                    End If

                    If Not dtFee1.Rows(0)(1) Is DBNull.Value Then
                        strFeeSortName = dtFee1.Rows(0)(1)
                    End If
                    '1个单位基价
                    .SetCellString(1, rowsProjTable, 0, dataRow_System("code"))
                    .SetCellString(2, rowsProjTable, 0, dataRow_System("itemcode"))

                    .SetCellString(3, rowsProjTable, 0, dataRow_System("name"))
                    .SetCellString(5, rowsProjTable, 0, dataRow_System("unit"))
                    ' Rows with priceID 0 or below get only code, item code, name and unit.
                    If priceID > 0 Then
                        Dim strSQL2 As String
                        '用于汇总选中的消耗量定额下所有资源的合价
                        strSQL2 = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), priceID, 2)
                        '根据取费取出这条清单下所有的费用项 （人工费材料费等需要分步算）
                        Dim pFee As ProjFee = ProjFee.GetProjFee(_item.Connection, feeID)

                        pFee.GetReportPriceFee(priceID, dtFee, dtFeeSub, Nothing)

                        Dim dblFee2 As Double = 0
                        For Each dr1 As DataRow In dtFee.Rows
                            If dr1("name") = strFeeSortName Then
                                ' Class 2 is the remainder of the matching fee-sort total, e.g.
                                ' 500 - 120 - 80 = 300.
                                dblFee2 = dr1("total") - dblSum1 - dblSum3
                                Exit For
                            End If
                        Next

                        '汇总值
                        For i As Integer = 1 To value1.Length - 1
                            Dim dblValue As Double = 0, dblValueMoney As Decimal
                            Dim dtTotal As DataTable
                            If value1(i) = "一类费" Then
                                ' Format returns a string that is converted back to Double, e.g.
                                ' 123.456 becomes 123.46.
                                dblValue = Format(dblSum1, "0.00")
                            ElseIf value1(i) = "二类费" Then
                                dblValue = Format(dblFee2, "0.00")
                            ElseIf value1(i) = "三类费" Then
                                dblValue = Format(dblSum3, "0.00")
                            ElseIf value1(i) = "主要材料" Then
                                ' 主要材料 reads the first result table and 甲供材料 the second table of
                                ' the same query; the query is run again for each such column.
                                dtTotal = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL2).Tables(0)
                                dblValueMoney = 0
                                If dtTotal.Rows.Count > 0 Then
                                    If Not dtTotal.Rows(0)(0) Is DBNull.Value Then
                                        dblValueMoney = dtTotal.Rows(0)(0)
                                    End If
                                    dblValue = Format(dblValueMoney, "0.00")
                                End If
                            ElseIf value1(i) = "甲供材料" Then
                                dtTotal = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL2).Tables(1)
                                dblValueMoney = 0
                                If dtTotal.Rows.Count > 0 Then
                                    If Not dtTotal.Rows(0)(0) Is DBNull.Value Then
                                        dblValueMoney = dtTotal.Rows(0)(0)
                                    End If
                                    dblValue = Format(dblValueMoney, "0.00")
                                End If
                            Else
                                For Each dr1 As DataRow In dtFee.Rows
                                    If dr1("name") = value1(i) Then
                                        dblValue = Format(dr1("total"), "0.00")
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Only positive values are written, so zero or negative fees leave the
                            ' cell blank. Division by unitNum gives the per-unit figure, unchanged
                            ' here since unitnum is 1.
                            If dblValue > 0 Then .SetCellDouble(i + 5, rowsProjTable, 0, dblValue / unitNum)

                        Next

                    End If
                    ' Advances for every data row, including rows left without fee values, so
                    ' sheet rows keep temptable's order.
                    rowsProjTable = rowsProjTable + 1
                Next
                .SetTopRow(1)
                ' Zero-width calls for column 4, which receives no data, and for the last (备注)
                ' column.
                .SetColWidth(0, 0, 4, 0)
                .SetColWidth(0, 0, .GetCols(rangeSheet) - 1, 0)
                ' Re-anchors the footer to the last rows with its original height, e.g. rows 40–42
                ' on a 100-row sheet become rows 97–99.
                .PrintSetBottomTitle(.GetRows(rangeSheet) - (BottomTitle_R2 - BottomTitle_R1 + 1), .GetRows(rangeSheet) - 1)
            End With
            bResult = True
        Catch ex As Exception
            ' dataRow_System holds the last row reached, so an error inside the loop names that
            ' bill item; bResult is still set to True.
            If dataRow_System Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & dataRow_System("code") & "  " & dataRow_System("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            bResult = True
        End Try

        ' The progress form is closed on both normal and error paths; the early return above
        ' closes it itself.
        frmPB.Close()
        frmPB = Nothing
        Return bResult


    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Edits the setup in a modal dialog seeded with the saved string and connection. It saves when
    ''' no setup existed or the string changed, and returns True only then.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frm As New frmReportSubentrySum
        Dim newValue As String, oldValue As Object
        oldValue = LoadOption()
        With frm
            .strSetup = DirectCast(oldValue, String)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            newValue = .strSetup
        End With
        frm.Dispose()
        If oldValue Is Nothing OrElse Not oldValue.Equals(newValue) Then
            SaveOption(newValue)
            Return True
        Else
            Return False
        End If

    End Function
End Class
