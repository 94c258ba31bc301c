' Builds a bid unit-price summary sheet in a Cell50 workbook, and only for item type 2.
' WriteWorkSheet needs a saved comma-separated column layout, which SetReportFormat collects
' through a dialog when none exists. It reads ProjSemiPrice rows that are linked to PriceMaterial
' through a brace-wrapped code in Memo, and resizes the header to the chosen columns. For each row
' it gathers category totals from a stored procedure and a fee breakdown from ProjFee, writes one
' price line, and then appends three fixed lines taken from PriceMaterial. A progress form is open
' throughout and is closed in Finally.
Imports WaterCost.Module
Imports AxCELL50Lib

Public Class ReportProjSSLSumPrice
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-10、投标人生产电、风、水、砂石基础单价汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the item type is not 2 or no layout option exists even after the
    ''' dialog; a finished run, a cancelled run, an invalid fee sort and a caught error all return
    ''' True.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
                        ByVal beginSheetIndex As Integer, _
                        ByVal endSheetIndex As Integer) As Boolean

        Select Case ItemProperty.m_ItemType_ADll
            Case 2
                WriteWorkSheet = True
            Case Else
                WriteWorkSheet = False
                Exit Function
        End Select

        Dim prjRow As DataRow

        Dim m_MinRow As Integer, m_MinCol As Integer

        Dim frmpb As frmReportPB        '进度条窗体
        Dim getValue As Object

        ' With no saved layout the format dialog opens once, and the option is read again; if it
        ' is still Nothing the report is abandoned.
        getValue = LoadOption

        If getValue Is Nothing Then
            SetReportFormat()
        End If
        getValue = LoadOption
        If getValue Is Nothing Then
            WriteWorkSheet = False
            Exit Function
        Else
            Dim str As String     '格式化后的字符串
            Dim col() As String     '栏目名
            str = CStr(getValue)
            ' The loops below start at index 1, so col(0) never becomes a data column; for
            ' "X,A,B", A goes to sheet column 6 and B to column 7.
            col = str.Split(",")
            Dim nColNumber As Integer       '所需要的栏目数
            nColNumber = col.Length + 4 - 1

            Dim prjAllDataTable As DataTable, tableCLBY As DataTable
            Dim strSql As String

            ' The three rows come back ordered by MaterialCode, and rows 0, 1 and 2 become the
            ' last three lines of the sheet in that order; all three must exist, or the indexing
            ' at the end fails into the Catch.
            strSql = "SELECT price,materialcode,unit " & _
                     "from PriceMaterial " & _
                     "where MaterialCode in('C110010','C110020','C110030') order by MaterialCode"
            tableCLBY = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)

            ' Memo with its braces stripped is the material code used for the join, so a Memo of
            ' "{X}" matches material X; unitnum is the ratio of the unit function for the item
            ' unit to that for the material unit, and every price written below is divided by it.
            strSql = "  select A.PriceCode, A.Name, A.Spell, A.Unit, A.Price, A.LimitPrice, A.FeeSortID, A.ConstructPlan, A.ManualNum, A.MaterialNum, A.MachineNum, A.Memo, A.amount ,[DBO].FUN_GetUnitPreNum(A.unit)/DBO.FUN_GetUnitPreNum(B.unit) unitnum ,B.Name,B.NameNew,B.NameSort,B.unit as UnitM,B.Memo as MemoM " & _
                     "from (SELECT *,replace(replace( Memo,'{',''),'}','') as MaterialCode FROM dbo.ProjSemiPrice WHERE memo like'%{%' and memo like'%}%') A, dbo.PriceMaterial B " & _
                     "Where A.MaterialCode=B.MaterialCode  order by B.MaterialCode"
            prjAllDataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)

            frmpb = New frmReportPB
            frmpb.Show()
            Try
                With cell

                    ' The print area values fetched here are passed to ReportFillHeadAndBootom
                    ' after the rows are filled.
                    .PrintGetBottomTitle(m_MinRow, m_MinCol) '获取打印区域信息

                    Dim intSheetIndex As Integer      '表格页索引

                    intSheetIndex = beginSheetIndex

                    Dim nSheetHeight As Integer     '表格页项目条数(不包含标题和表头)
                    Dim nSheetRowHead As Integer        '表头行数
                    Dim nSheetRowSums As Integer        '合计行数
                    Dim nSheetColNum As Integer         '当前表格最大列数
                    Dim nSheetMergeCells() As String        '当前表格合并单元格信息
                    Dim nSheetPosGJ() As Integer     '各合计行所在位置

                    Dim i As Integer        '循环用

                    '获取表格页项目条数(不包含标题和表头)
                    ReportCommon.ReportGetTableProperty(cell, intSheetIndex, _
                            nSheetHeight, nSheetRowSums, nSheetColNum, _
                            nSheetRowHead, nSheetMergeCells, nSheetPosGJ, True)

                    ' The 0 * nSheetHeight terms fix the ranges to the first page: heading from
                    ' row 1 to nSheetRowHead, then the sum rows, then up to nSheetHeight.
                    ReportCommon.ReportFillHeadBotton(_item, cell, intSheetIndex, Nothing, _
                        0 * nSheetHeight + 1, _
                        0 * nSheetHeight + nSheetRowHead, _
                        0 * nSheetHeight + nSheetRowHead + nSheetRowSums, _
                        (0 + 1) * nSheetHeight)

                    ' Data columns start at column 6, and the column count is then forced to
                    ' col.Length + 6, so the memo column lands at nSheetColNum - 1 and the price
                    ' column used for the fixed lines lands at GetCols - 2.
                    If col.Length - 1 > nSheetColNum - 6 Then
                        .InsertCol(7, col.Length - (nSheetColNum - 6) - 1, intSheetIndex)
                    Else
                        .DeleteCol(7, nSheetColNum - 6 - col.Length + 1, intSheetIndex)
                    End If
                    .SetCols(col.Length + 6, intSheetIndex)
                    nSheetColNum = col.Length + 6

                    ' The heading uses the two rows above nSheetRowHead, and an ordinary column is
                    ' merged across both of them.
                    For i = 1 To col.Length - 1
                        .SetCellString(i + 5, nSheetRowHead - 2, 0, col(i))
                        ' For the first category, the column to its left is unmerged and becomes a
                        ' four-column group: its top row is captioned and merged over columns i+4
                        ' to i+7, and its lower row holds the total caption, followed by the three
                        ' categories, which are expected to follow in order.
                        If col(i) = "一类费" Then
                            .UnmergeCells(i + 4, nSheetRowHead - 2, i + 4, nSheetRowHead - 1)
                            .SetCellString(i + 4, nSheetRowHead - 2, 0, "机械使用费")
                            .SetCellString(i + 4, nSheetRowHead - 1, 0, "合计")
                            .SetCellString(i + 5, nSheetRowHead - 1, 0, "一类费")
                            .MergeCells(i + 4, nSheetRowHead - 2, i + 7, nSheetRowHead - 2)
                        ElseIf col(i) = "二类费" Then
                            .SetCellString(i + 5, nSheetRowHead - 1, 0, "二类费")
                        ElseIf col(i) = "三类费" Then
                            .SetCellString(i + 5, nSheetRowHead - 1, 0, "三类费")
                        Else
                            .MergeCells(i + 5, nSheetRowHead - 2, i + 5, nSheetRowHead - 1)
                        End If
                    Next
                    .MergeCells(1, 2, nSheetColNum, 2)

                    .ClearArea(1, nSheetRowHead, 1, nSheetRowHead + nSheetRowSums, 0, 1)

                    '***************************
                    '填充表格******************
                    '***************************
                    Dim nSheetCurRow As Integer     '当前行数
                    Dim lastSheetIndex As Integer       ' 拷贝的上一表格页
                    Dim nRow As Integer, nNos As Integer

                    nNos = 1
                    lastSheetIndex = 1
                    ' Pages are copied from the template, sized by the row count of
                    ' prjAllDataTable, before any cell is filled.
                    ReportCommon.ReportCopySameSheet(cell, intSheetIndex, prjAllDataTable, _
                                        nSheetHeight, nSheetRowSums, nSheetColNum, lastSheetIndex)
                    frmpb.setPB(prjAllDataTable.Rows.Count, 0, ReportName)
                    nSheetCurRow = nSheetRowHead
                    Dim nID As Integer = 0
                    For Each prjRow In prjAllDataTable.Rows
                        ' When PBAdd returns True the loop stops early; rows already written stay,
                        ' and the footer and fixed lines are still added.
                        If frmpb.PBAdd(1) Then Exit For     '进度条更新，并判断是否关闭
                        Dim strPriceCode As String
                        Dim intFeeSortID As Integer

                        strPriceCode = prjRow("Pricecode")
                        Dim unitNum As Double

                        ' Appending "" lets Val turn DBNull into 0; a negative fee sort stops the
                        ' whole report with a warning, but the function still returns True.
                        intFeeSortID = Val(prjRow("FeesortId") & "")

                        If intFeeSortID < 0 Then
                            MessageBox.Show("清单项【" & prjRow("PriceCode") & "  " & prjRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmpb.Close()
                            frmpb = Nothing
                            WriteWorkSheet = True
                            Exit Function
                        Else
                            unitNum = Val(prjRow("unitNum") & "")


                            Dim total1 As Double, total3 As Double
                            Dim dataQD As DataTable
                            ' Quotes in the code are doubled to embed it in the SQL literal; mode
                            ' 1 and mode 3 each return the total for one category in column 0, and
                            ' a null total counts as 0.
                            dataQD = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice_semiRation '" & strPriceCode.Replace("'", "''") & "',1").Tables(0)
                            total1 = 0
                            If dataQD.Rows(0)(0) IsNot DBNull.Value Then total1 = CDbl(dataQD.Rows(0)(0))

                            Dim dataF As DataTable
                            dataF = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice_semiRation '" & strPriceCode.Replace("'", "''") & "',3").Tables(0)
                            total3 = 0
                            If dataF.Rows(0)(0) IsNot DBNull.Value Then total3 = CDbl(dataF.Rows(0)(0))

                            Dim strName11 As String = ""
                            ' This name from the mode-1 result selects the breakdown row whose
                            ' total is split into the three categories below.
                            If dataQD.Rows(0)(1) IsNot DBNull.Value Then strName11 = dataQD.Rows(0)(1)

                            nID += 1

                            .SetCellDouble(1, nSheetCurRow, 0, nID)
                            .SetCellString(2, nSheetCurRow, 0, prjRow("NameNew"))
                            .SetCellString(3, nSheetCurRow, 0, prjRow("NameSort"))


                            .SetCellString(5, nSheetCurRow, 0, prjRow("UnitM"))

                            If strPriceCode <> "" Then

                                Dim itemFee As ProjFee
                                itemFee = ProjFee.GetProjFee(_item.Connection, intFeeSortID)

                                Dim tableCL, table As DataTable
                                Dim rowCL As DataRow
                                itemFee.GetReportPriceFeeSemiRation(strPriceCode, tableCL, table)

                                Dim total2 As Double
                                total2 = 0

                                ' The second category is the remainder: a matching total of 100
                                ' with total1 = 30 and total3 = 20 gives total2 = 50.
                                For Each rowCL In tableCL.Rows
                                    If rowCL("name") = strName11 Then
                                        total2 = rowCL("total") - total1 - total3
                                        Exit For
                                    End If
                                Next

                                ' Each value is rounded by formatting to two decimals and
                                ' converting back, so 12.345 becomes 12.35; divided by a unitNum
                                ' of 10 it is written as 1.235, and values that are zero or
                                ' negative leave the cell empty.
                                For i = 1 To col.Length - 1
                                    Dim dPrice As Double
                                    dPrice = 0
                                    If col(i) = "一类费" Then
                                        dPrice = Format(total1, "0.00")
                                    ElseIf col(i) = "二类费" Then
                                        dPrice = Format(total2, "0.00")
                                    ElseIf col(i) = "三类费" Then
                                        dPrice = Format(total3, "0.00")
                                    Else
                                        ' Any other column name is looked up by name in the fee
                                        ' breakdown, and it stays 0 when no row matches.
                                        For Each row As DataRow In tableCL.Rows
                                            If row("name") = col(i) Then
                                                dPrice = Format(row("total"), "0.00")
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If dPrice > 0 Then .SetCellDouble(i + 5, nSheetCurRow, 0, dPrice / unitNum)
                                Next

                            End If

                            .SetCellString(nSheetColNum - 1, nSheetCurRow, 0, prjRow("MemoM"))

                            ' Moves nSheetCurRow to the next data row, stepping past a page's sum
                            ' and heading rows when the page is full.
                            ReportCommon.ReportGetCurRow(nNos, nSheetCurRow, nRow, nSheetHeight, nSheetRowSums, nSheetRowHead)

                        End If

                    Next

                    '填写表头及费率
                    ReportCommon.ReportFillHeadAndBootom(_item, cell, intSheetIndex, prjAllDataTable, nSheetHeight, _
                                    nSheetRowSums, nSheetColNum, lastSheetIndex, m_MinCol, m_MinRow, nSheetRowHead, False)

                    Dim RowCount As Integer
                    RowCount = prjAllDataTable.Rows.Count

                    Dim nColEnd As Integer
                    ' With no data columns (col.Length = 1), the last column holds the price
                    ' instead, and its two heading rows are merged under a unit-price caption.
                    nColEnd = .GetCols(intSheetIndex) - 2

                    If col.Length = 1 Then
                        nColEnd = .GetCols(intSheetIndex) - 1
                        .MergeCells(nColEnd, nSheetRowHead - 2, nColEnd, nSheetRowHead - 1)
                        .SetCellString(nColEnd, nSheetRowHead - 2, intSheetIndex, "单价")
                    End If

                    ' With no rows at all, the footer is filled again with 1 as the last sheet
                    ' index.
                    If RowCount = 0 Then
                        ReportCommon.ReportFillHeadAndBootom(_item, cell, intSheetIndex, prjAllDataTable, nSheetHeight, _
                                    nSheetRowSums, nSheetColNum, 1, m_MinCol, m_MinRow, nSheetRowHead, False)
                    End If


                    ' The three fixed lines follow the last data row and are numbered RowCount + 1
                    ' to RowCount + 3; their prices have three decimals and are written without
                    ' going through ReportGetCurRow.
                    .SetCellString(1, nSheetCurRow, intSheetIndex, Format(RowCount + 1, ""))
                    .SetCellString(2, nSheetCurRow, intSheetIndex, "电")
                    .SetCellString(5, nSheetCurRow, intSheetIndex, tableCLBY.Rows(0)("unit"))
                    .SetCellString(nColEnd, nSheetCurRow, intSheetIndex, Format(tableCLBY.Rows(0)("price"), "0.000"))

                    .SetCellString(1, nSheetCurRow + 1, intSheetIndex, Format(RowCount + 2, ""))
                    .SetCellString(2, nSheetCurRow + 1, intSheetIndex, "风")
                    .SetCellString(5, nSheetCurRow + 1, intSheetIndex, tableCLBY.Rows(1)("unit"))
                    .SetCellString(nColEnd, nSheetCurRow + 1, intSheetIndex, Format(tableCLBY.Rows(1)("price"), "0.000"))

                    .SetCellString(1, nSheetCurRow + 2, intSheetIndex, Format(RowCount + 3, ""))
                    .SetCellString(2, nSheetCurRow + 2, intSheetIndex, "水")
                    .SetCellString(5, nSheetCurRow + 2, intSheetIndex, tableCLBY.Rows(2)("unit"))
                    .SetCellString(nColEnd, nSheetCurRow + 2, intSheetIndex, Format(tableCLBY.Rows(2)("price"), "0.000"))

                    .SetTopRow(1)
                    ' Column 1 of the first row of each following printed page is blanked.
                    For i = 1 To .PrintGetPages(0)
                        .SetCellString(1, i * nSheetHeight + 1, 0, "")
                    Next
                End With
                WriteWorkSheet = True
            Catch ex As Exception
                Dim strPos As String = ""
                If prjRow IsNot Nothing Then strPos = prjRow("PriceCode") & "  " & prjRow("name")
                MessageBox.Show("单价生成错误，错误位置在清单项【" & strPos & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                WriteWorkSheet = True
            Finally
                ' The early exit for an invalid fee sort has already closed the form and cleared
                ' frmpb, so this check keeps it from being closed a second time.
                If frmpb IsNot Nothing Then frmpb.Close()
                frmpb = Nothing
            End Try
            WriteWorkSheet = True
        End If
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The dialog is seeded with the current option, and the result is saved only when no option
    ''' existed or the text changed; an unchanged setup saves nothing and returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frm As New frmReportSubentrySum
        Dim getValue As Object
        Dim setup As String

        getValue = LoadOption
        With frm
            .strSetup = CStr(getValue)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            setup = .strSetup
        End With
        If getValue Is Nothing Then
            SaveOption(setup)
            SetReportFormat = True
        ElseIf Not getValue.Equals(setup) Then
            '修改后再保存
            SaveOption(setup)
            SetReportFormat = True
        End If
    End Function


End Class
