' Two cost-list reports fill a cell-control worksheet from the project tables.
' ReportProjSumPrice01 copies every ProjTable row, joined to its price record and in sort order,
' straight into the sheet, and its format step stores a yes/no choice. ReportProjSumPrice02 reads
' a comma-separated list of fee names saved by its format dialog and reshapes the template columns
' to fit that list. It then writes one row per fixture item with a per-unit price breakdown,
' querying a stored procedure, ration codes, material sums and fee tables for each item. Both
' reports write only for item type 2, and both keep their format choice through LoadOption and
' SaveOption, which is why 02 calls SetReportFormat itself when nothing is stored yet.
Imports System.Windows.Forms

Imports WaterCost.Module.ItemProperty

Imports WaterCost.Module.SqlHelper

''' <summary>
''' Writes the whole price list in one pass through ReportCommon.FillDataListCopy, and NeedSetFormat
''' is False for this report.
''' </summary>
Public Class ReportProjSumPrice01
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-08、工程量清单单价组合表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Template file that supplies the sheet layout the data is written into.
            TempletFileName = "清单计价_工程量清单单价组合表.cll"
        End Get
    End Property


    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Only item type 2 produces this report, and any other type returns False before any query
        ' runs. The True set here is replaced by the fill result below.
        Select Case m_ItemType_ADll
            Case 2
                WriteWorkSheet = True
            Case Else
                Return False
        End Select

        Dim strSql As String = ""

        ' The left join keeps list rows that have no ProjPrice match, and isnull turns a NULL
        ' ConstructPlan into an empty string. The comma join to ProjTablesort drops rows whose
        ' sortid has no sort entry. Rows are ordered by smallorder, then sortId, then Treecode.
        strSql = "  SELECT A.* , B.FeeSortID ,isnull(B.ConstructPlan,'') AS ConstructPlan ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   " & _
                    "FROM ProjTable A left join ProjPrice B on a.PriceID =B.priceID  , ProjTablesort C   " & _
                     "WHERE  a.sortid=c.sortid " & _
                     "ORDER BY c.smallorder, A.sortId,A.Treecode "
        ' Rows are copied starting at position 0,0 of the sheet, and the returned flag becomes the
        ' method result.
        WriteWorkSheet = ReportCommon.FillDataListCopy(_item, strSql, cell, 0, 0)

        Return WriteWorkSheet

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = False
        End Get
    End Property

    ''' <summary>
    ''' Asks whether the odd-job items are included and stores the answer as a Boolean option. It
    ''' returns True only when nothing was stored or the answer differs from the stored one;
    ''' otherwise it ends without a Return and so yields False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim ob As Object = LoadOption()
        Dim haveSpecial As Boolean
        If MessageBox.Show("是否包括 零星工作项目 ？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then

            haveSpecial = True

        Else
            haveSpecial = False
        End If
        If (ob Is Nothing) OrElse (Not ob.Equals(haveSpecial)) Then
            SaveOption(haveSpecial)
            Return True
        End If
    End Function
End Class
''' <summary>
''' Fixture-only unit price summary with one sheet row per item, where each selected fee column is
''' expressed per unit. The column list comes from the option saved by SetReportFormat.
''' </summary>
Public Class ReportProjSumPrice02
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-08、工程单价汇总表（仅安装）"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "清单计价_工程单价汇总表（安装）.cll"
        End Get
    End Property


    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' As in the first report, only item type 2 is written.
        Select Case m_ItemType_ADll
            Case 2
                WriteWorkSheet = True
            Case Else
                Return False
        End Select


        Dim feesortArr() As String
        Dim drSource As DataRow
        ' The stored option is a comma-separated string of fee names. If none is stored, the
        ' format dialog is shown once; if there is still none after reloading, nothing is written
        ' and False is returned.
        Dim ob As Object = LoadOption()


        If ob Is Nothing Then
            SetReportFormat()
        End If

        ob = LoadOption()
        If ob Is Nothing Then
            Return False
        End If

        Dim strFee As String = CStr(ob)
        ' Index 0 of the split list is never used as a fee column, because every loop below runs
        ' from 1. A stored "X,人工费,材料费" therefore gives two fee columns.
        feesortArr = strFee.Split(",")

        Dim fieldCount As Integer = feesortArr.Length + 4 - 1

        Dim frmPb As New frmReportPB

        '获取报表基本数据源
        Dim sql As String = "  SELECT A.* , B.FeeSortID ,isnull(B.ConstructPlan,'') AS ConstructPlan ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   " & _
                    "FROM ProjTable A left join  ProjPrice B on a.PriceID =B.priceID , ProjTablesort C   " & _
                    "WHERE    a.sortid=c.sortid and C.IsFixture=1  " & _
                    "ORDER BY c.smallorder, A.sortId,A.Treecode "

        ' Uses the same join as the first report but is limited to sorts with IsFixture=1. This
        ' table drives the fill loop, the progress bar and the page layout.
        Dim dtSource As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        ' The progress form is closed in Finally, and also on the early return for a bad fee mode.
        frmPb.Show()

        Try
            With cell
                '获取模板表格底边高度
                Dim bottomHeight As Integer
                Dim secondBottomHeight As Integer
                ' The bottom title heights are read now but are only used by the final head and
                ' bottom fill after all rows are written.
                .PrintGetBottomTitle(bottomHeight, secondBottomHeight)

                Dim startRow As Integer
                Dim rowCount As Integer
                Dim fieldStartRow As Integer
                Dim treeColName As String()
                Dim treeColIndex As Integer()

                Dim sheetIndex As Integer
                Dim curSheetIndex As Integer
                Dim pageIndex As Integer
                Dim headRow As Integer
                Dim fieldHeight As Integer

                sheetIndex = beginSheetIndex
                Dim rowIndex As Integer = 1

                Dim beginFillRowIndex As Integer

                '获取填充区域
                ReportCommon.ReportGetTableProperty(cell, sheetIndex, rowCount, fieldHeight, startRow, fieldStartRow, treeColName, treeColIndex, (True))
                '填充固定数据
                ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, pageIndex * rowCount + 1, pageIndex * rowCount + fieldStartRow, pageIndex * rowCount + fieldStartRow + fieldHeight, (pageIndex + 1) * rowCount)
                ' The caption in column 6 of row 5 picks the layout. If it starts with 单价, columns
                ' 5 and 6 hold unit and price; otherwise they hold amount and unit, and the fee
                ' headers are built differently.
                Dim Str1 As String = cell.GetCellString(6, 5, 0).ToString & ""
                Dim IsFixture As Boolean = True
                If Str1.StartsWith("单价") Then
                    IsFixture = True
                Else
                    IsFixture = False

                End If


                '扩列
                If (feesortArr.Length - 1) > (startRow - 8) Then
                    ' At this point startRow holds the extent returned by ReportGetTableProperty.
                    ' Columns at 8 are inserted or deleted so that startRow - 8 matches the fee
                    ' count. For example, with startRow 12 and a list of length 3, 4 exceeds 2, so
                    ' two columns are deleted.
                    .InsertCol(8, (feesortArr.Length - 1) - (startRow - 8), sheetIndex)
                Else
                    .DeleteCol(8, (startRow - 8) - (feesortArr.Length - 1), sheetIndex)
                End If
                .SetCols(feesortArr.Length + 8, sheetIndex)

                ' From here startRow is reused as the column bound. Fee i goes to column i + 6,
                ' columns startRow - 2 and startRow - 1 take the code or plan text and the memo.
                ' For length 3, fees sit in 7 and 8, the text in 9 and the memo in 10.
                startRow = feesortArr.Length + 8
                Dim i As Integer = 1

                For i = 1 To feesortArr.Length - 1


                    '写数据
                    .SetCellString((i + 6), (fieldStartRow - 2), 0, feesortArr(i))
                    .SetCellString((i + 6), (fieldStartRow - 1), 0, feesortArr(i))
                    If Not IsFixture Then
                        If StrComp(feesortArr(i), "一类费", 0) = 0 Then

                            ' For 一类费, the header one column to the left is unmerged and
                            ' relabelled 机械使用费 over 合计. The upper row is then merged across four
                            ' columns, i + 5 to i + 8, as one group heading, while 二类费 and 三类费
                            ' only set their lower label.
                            .UnmergeCells((CInt(i) + 5), (fieldStartRow - 2), ((i) + 5), fieldStartRow - 1)
                            .SetCellString((CInt(i) + 5), fieldStartRow - 2, 0, "机械使用费")
                            .SetCellString((CInt(i) + 5), fieldStartRow - 1, 0, "合计")
                            .SetCellString((CInt(i) + 6), fieldStartRow - 1, 0, "一类费")
                            .MergeCells((CInt(i) + 5), (fieldStartRow - 2), ((CInt((i) + 8))), fieldStartRow - 2)

                        ElseIf StrComp(feesortArr(i), "二类费", 0) = 0 Then
                            .SetCellString((CInt(i) + 6), (fieldStartRow - 1), 0, "二类费")

                        ElseIf StrComp(feesortArr(i), "三类费", 0) = 0 Then
                            .SetCellString((CInt(i) + 6), (fieldStartRow - 1), 0, "三类费")
                        Else
                            ' Any other fee name has its two header rows merged into one cell.
                            .MergeCells((CInt(i) + 6), (fieldStartRow - 2), ((CInt(i) + 6)), fieldStartRow - 1)
                        End If
                    End If
                Next i

                ' Row 2 is merged across all columns up to startRow, and column 1 of the data area
                ' is cleared before rows are written.
                .MergeCells(1, 2, startRow, 2)
                .ClearArea(1, fieldStartRow, 1, fieldStartRow + fieldHeight, 0, 1)

                If IsFixture Then
                    ' In the fixture layout, a single 其中 heading spans every fee column, from 7 to
                    ' startRow - 3.
                    .MergeCells(7, fieldStartRow - 2, startRow - 3, fieldStartRow - 2)
                    .SetCellString(7, (fieldStartRow - 2), 0, "其中")

                End If
                '选择行
                beginFillRowIndex = 1
                headRow = 1
                ' The page layout is prepared from the source rows and page sizes before any row
                ' is written; moving between pages during the fill is left to ReportGetCurRow.
                ReportCommon.ReportCopySameSheet(cell, sheetIndex, dtSource, rowCount, fieldHeight, startRow, headRow)
                '设置进度条
                frmPb.setPB(dtSource.Rows.Count, 0, ReportName)

                Dim cellRow As Integer = fieldStartRow
                Dim first As Boolean = True
                Dim strCol4 As String = cell.GetCellString(4, 5, 0).ToString & ""
                ' When column 4's header is 定额编号, column 4 receives the ration codes and column
                ' startRow - 2 the construction plan; otherwise the two swap.
                If StrComp(strCol4, "定额编号", 0) = 0 Then
                    first = True
                Else
                    first = False

                End If
                For Each drSource In dtSource.Rows

                    ' When PBAdd returns True the loop stops, the rows already written are kept,
                    ' and the head and bottom are still filled.
                    If frmPb.PBAdd(1) Then
                        Exit For
                    End If
                    Dim priceId As Integer = CInt(drSource("priceid"))
                    Dim eachFeeSortId As Integer = Val(drSource("FeesortId") & "")
                    ' A negative fee mode aborts with a warning. The method returns True with the
                    ' sheet partly written, and Finally then finds frmPb already set to Nothing.
                    If eachFeeSortId < 0 Then
                        MessageBox.Show("清单项【" & drSource("code") & "  " & drSource("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        frmPb.Close()
                        frmPb = Nothing
                        Return True
                    End If
                    ' unitNum is the divisor from FUN_GetUnitPreNum, and every fee value below is
                    ' divided by it.
                    Dim itemMount As Double = Val(drSource("unitNum") & "")

                    ' The procedure runs with mode 1 and mode 3 for the same price. Column 0 of
                    ' each first row gives the sums used for 一类费 and 三类费, with DBNull counting as
                    ' zero.
                    Dim dtTemp As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceId & ",1").Tables(0)
                    Dim sumsbprice As Double = 0
                    If Not dtTemp.Rows(0).Item(0) Is System.DBNull.Value Then
                        sumsbprice = CDbl(dtTemp.Rows(0).Item(0))
                    End If
                    Dim dtTemp3 As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceId & ",3").Tables(0)
                    Dim sumglprice As Double = 0
                    If Not dtTemp3.Rows(0).Item(0) Is System.DBNull.Value Then
                        sumglprice = CDbl(dtTemp3.Rows(0).Item(0))
                    End If
                    Dim jzCatary As String = ""
                    ' Column 1 holds the category name matched against dt01 below. On DBNull
                    ' it stays empty.
                    If Not dtTemp.Rows(0).Item(1) Is System.DBNull.Value Then
                        jzCatary = CStr(dtTemp.Rows(0).Item(1))
                    End If
                    If IsFixture Then
                        .SetCellString(1, cellRow, 0, CStr(drSource("code")))
                        .SetCellString(2, cellRow, 0, CStr(drSource("itemcode")))
                        .SetCellString(3, cellRow, 0, CStr(drSource("name")))
                        .SetCellString(5, cellRow, 0, CStr(drSource("unit")))
                        .SetCellDouble(6, cellRow, 0, CDbl(drSource("price")))
                    Else
                        .SetCellString(1, cellRow, 0, CStr(drSource("code")))
                        .SetCellString(2, cellRow, 0, CStr(drSource("itemcode")))
                        .SetCellString(3, cellRow, 0, CStr(drSource("name")))
                        .SetCellDouble(5, cellRow, 0, CDbl(drSource("amount")))
                        .SetCellString(6, cellRow, 0, CStr(drSource("unit")))

                    End If

                    Dim key As String = ""
                    ' Only items tied to a price record get ration codes and fee columns; a
                    ' priceId of 0 or less goes to the fallback below.
                    If priceId > 0 Then
                        ' sql2 is built once per item but is executed only for a 主要材料 or 甲供材料
                        ' column, which read its first and second result table respectively.
                        Dim sql2 As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), priceId, 2)
                        Dim strsql3 As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  " & _
                        "where   a.rationid=B.rationid and  B.priceid={0}"
                        Dim dtr As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(strsql3, priceId)).Tables(0)
                        Dim tempSource As String = ""
                        For Each ddr As DataRow In dtr.Rows
                            tempSource = Trim(CStr(ddr.Item(0)))
                            ' Codes longer than two characters lose up to two leading non-digit
                            ' characters, so "AB1234" becomes "1234" and "A12" becomes "12", while
                            ' "AB" is kept. Codes are then joined, so "A101" and "B202" yield
                            ' "101,202" once the leading comma is removed.
                            If tempSource.Length > 2 Then
                                If Not (Left(tempSource, 1) >= "0" And Left(tempSource, 1) <= "9") Then
                                    tempSource = Right(tempSource, tempSource.Length - 1)
                                    If Not (Left(tempSource, 1) >= "0" And Left(tempSource, 1) <= "9") Then
                                        tempSource = Right(tempSource, tempSource.Length - 1)
                                    End If
                                End If
                            End If
                            key += "," & tempSource
                        Next
                        If key.StartsWith(",") Then
                            key = Right(key, key.Length - 1)
                        End If
                        If first Then
                            .SetCellString(4, cellRow, 0, key)
                        Else
                            .SetCellString(4, cellRow, 0, CStr(drSource("ConstructPlan")))

                        End If

                        ' The fee calculator for this item's fee mode fills dt01 with named fee
                        ' totals; dt02 is not read here.
                        Dim fee As WaterCost.Module.ProjFee = WaterCost.Module.ProjFee.GetProjFee(_item.Connection, eachFeeSortId)

                        Dim dt01 As DataTable
                        Dim dt02 As DataTable
                        fee.GetReportPriceFee(priceId, dt01, dt02, Nothing)
                        Dim sumprice As Double = 0
                        Dim dr01 As DataRow
                        ' The row whose name equals the category from the procedure gives sumprice
                        ' as its total minus the two sums. For example, a total of 500 with
                        ' sumsbprice 120 and sumglprice 80 gives 300 for 二类费. If no row matches,
                        ' sumprice stays 0.
                        For Each dr01 In dt01.Rows
                            If dr01("name") = jzCatary Then
                                sumprice = dr01("total") - sumsbprice - sumglprice

                                Exit For

                            End If

                        Next


                        'fill pre index data information
                        For i = 1 To feesortArr.Length - 1
                            ' Each fee column takes its value by name. The three class fees come
                            ' from the sums above, the two material columns from sql2, and any
                            ' other name from the dt01 row with that name, rounded to two decimals
                            ' through Format.
                            Dim cellValue As Double = 0
                            If StrComp(feesortArr(i), "一类费", 0) = 0 Then
                                cellValue = Format(sumsbprice, "0.00")
                            ElseIf StrComp(feesortArr(i), "二类费", 0) = 0 Then
                                cellValue = Format(sumprice, "0.00")
                            ElseIf StrComp(feesortArr(i), "三类费", 0) = 0 Then
                                cellValue = Format(sumglprice, "0.00")

                            ElseIf StrComp(feesortArr(i), "主要材料", 0) = 0 Then
                                Dim dtTemp1 As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql2).Tables(0)
                                Dim summerialPrice As Decimal = 0
                                If dtTemp1.Rows.Count > 0 Then
                                    If Not dtTemp1.Rows(0).Item(0) Is System.DBNull.Value Then
                                        summerialPrice = dtTemp1.Rows(0).Item(0)
                                    End If
                                    cellValue = Format(summerialPrice, "0.00")
                                End If
                            ElseIf StrComp(feesortArr(i), "甲供材料", 0) = 0 Then
                                Dim dtTemp1 As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql2).Tables(1)
                                Dim summerialPrice As Decimal = 0
                                If dtTemp1.Rows.Count > 0 Then
                                    If Not dtTemp1.Rows(0).Item(0) Is System.DBNull.Value Then
                                        summerialPrice = dtTemp1.Rows(0).Item(0)
                                    End If
                                    cellValue = Format(summerialPrice, "0.00")
                                End If


                            Else
                                Dim dr As DataRow
                                For Each dr In dt01.Rows
                                    If dr("name") = feesortArr(i) Then
                                        cellValue = Format(dr("total"), "0.00")
                                        Exit For
                                    End If
                                Next
                            End If

                            ' A zero value leaves the cell blank. Otherwise the value is divided
                            ' by the unit divisor, so 250.00 with unitNum 10 is written as 25.
                            If cellValue <> 0 Then
                                .SetCellDouble(i + 6, cellRow, 0, cellValue / itemMount)
                            End If

                        Next

                    End If

                    ' Items without a price record but with a nonzero price still show a value.
                    ' The first column named 合计, 合价, 建筑工程单价 or 安装工程单价 gets the row's total when
                    ' the unit is %, and its price otherwise.
                    If (priceId <= 0) And Not CType(drSource("price") = 0, Boolean) Then


                        For i = 1 To feesortArr.Length - 1
                            If StrComp(feesortArr(i), "合计") = 0 Or StrComp(feesortArr(i), "合价") = 0 Or StrComp(feesortArr(i), "建筑工程单价") = 0 Or StrComp(feesortArr(i), "安装工程单价") = 0 Then
                                If drSource("unit") = "%" Then
                                    .SetCellDouble(i + 6, cellRow, 0, Format(drSource("total"), "0.00"))
                                Else
                                    .SetCellDouble(i + 6, cellRow, 0, Format(drSource("price"), "0.00"))
                                End If
                                Exit For
                            End If
                        Next


                    End If
                    ' This column takes whichever text column 4 did not: the construction plan
                    ' when column 4 holds ration codes, otherwise the codes. key stays empty when
                    ' priceId is 0 or less.
                    If first Then
                        .SetCellString(startRow - 2, cellRow, 0, CStr(drSource("ConstructPlan")))
                    Else
                        .SetCellString(startRow - 2, cellRow, 0, CStr(key))
                    End If


                    ' The memo always goes to the last column, startRow - 1.
                    .SetCellString(startRow - 1, cellRow, 0, CStr(drSource("memo")))


                    '循环内当一页填写满了后要换一页填写
                    ReportCommon.ReportGetCurRow(beginFillRowIndex, cellRow, curSheetIndex, rowCount, fieldHeight, fieldStartRow)

                Next drSource

                ' After all rows, the head and bottom areas are filled for every page using the
                ' bottom heights read at the start.
                ReportCommon.ReportFillHeadAndBootom(_item, cell, sheetIndex, dtSource, rowCount, fieldHeight, startRow, headRow, secondBottomHeight, bottomHeight, fieldStartRow, False)
                .SetTopRow(1)
                ' For each printed page, column 1 of row index * rowCount + 1 is emptied. With two
                ' pages of 40 rows, that is rows 41 and 81.
                For index As Integer = 1 To .PrintGetPages(0)
                    .SetCellString(1, (index * rowCount + 1), 0, "")
                Next
            End With


            WriteWorkSheet = True

        Catch ex As Exception

            ' drSource is still Nothing if the failure came before the first data row, so the
            ' message then names no item.
            If drSource Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & drSource("code") & "  " & drSource("name") & "】！", "报表信息", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' An error returns False after the message, so the caller discards the partly
            ' written sheet.
            WriteWorkSheet = False
        Finally
            If frmPb IsNot Nothing Then
                frmPb.Close()
                frmPb = Nothing
            End If
        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = True
        End Get
    End Property

    ''' <summary>
    ''' Shows the fee column dialog seeded with the stored list and saves the resulting string. It
    ''' returns True only when the list changed or nothing was stored, and False otherwise by
    ''' default; WriteWorkSheet calls it when no list is stored yet.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim f As New frmReportSubentrySum
        Dim ob As Object = LoadOption()
        Dim result As String
        With f
            .strSetup = CStr(ob)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            result = .strSetup
        End With
        If (ob Is Nothing) OrElse (Not ob.Equals(result)) Then
            SaveOption(result)
            Return True
        End If
    End Function
End Class
