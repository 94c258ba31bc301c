' Fills a Cell-control worksheet with a unit price summary that has one row per bill item and a
' configurable set of fee columns after five fixed columns. WriteWorkSheet reads the saved option
' string, and calls SetReportFormat first when no option is saved. It then loads the bill items
' and the ItemSetup row, builds a two-row column header and writes each item's fees divided by its
' unit number. Per-item amounts come from a stored procedure, a resource-defined query and
' ProjFee's price breakdown. A progress form is shown during the fill and is closed on the normal
' path, after an error and when a negative fee sort stops the fill.
Imports WaterCost.Module
Imports WaterCost.Report
Imports C1.Win.C1FlexGrid

Public Class ReportProjSubPrice
    Inherits ReportBase
    ''' <summary>
    ''' Every query in this report runs on the Connection of the item passed in here.
    ''' </summary>
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C03、工程单价汇总表(全部清单)"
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

    Public Overrides Function SetReportInformation(ByVal ctl As Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
    ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' SetReportFormat saves the string chosen in its dialog, so the second load sees it. If
        ' nothing is saved even then, no sheet is written and False is returned.
        Dim opt As Object = MyBase.LoadOption()
        If opt Is Nothing Then
            SetReportFormat()
        End If
        opt = MyBase.LoadOption()
        If opt Is Nothing Then Return False

        Dim strSetup As String = CStr(opt)

        '清单方式
        Dim intItem As Boolean '1为按清单 0为按分部分项
        '子目方式
        Dim intSubent As Integer = 1  ' 0不显示 1按子项 2第一子项
        ' The option string holds fee column names separated by commas, optionally followed by '#'
        ' and 'listMode,subMode'. For example, "x,人工费,一类费#1,2" gives two used fee names, list mode
        ' on and sub-item mode 2. Element 0 of the name list is never read, because the loops
        ' below start at 1.
        Dim arr() As String = strSetup.Split("#")


        strSetup = arr(0)
        Dim strs() As String = strSetup.Split(",")

        '撤消按章报价功能，那是鬼佬的玩意
        intItem = True


        ' The part after '#' must have two comma fields. A first field of 1 keeps list mode on,
        ' and any other value turns it off.
        If arr.Length >= 2 Then
            Dim arr1() As String = arr(1).Split(",")
            intSubent = CInt(arr1(1))
            If CInt(arr1(0)) = 1 Then
                intItem = True
            Else
                intItem = False
            End If
        End If

        Dim sumNum As Integer
        Dim dt As DataTable
        Dim r As DataRow
        Dim dr As DataRow
        Dim strSql As String
        Dim j As Integer

        Dim sumPJ As Integer
        Dim BottomBeginRow As Integer, BottomEndRow As Integer

        sumNum = strs.Length + 4 - 1

        '填充数据
        strSql = "  SELECT A.* , B.FeeSortID ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum " & _
                 "  FROM ProjTable A left join ProjPrice B  on a.PriceID =B.priceID  , ProjTablesort C " & _
                 "  where  a.sortid=c.sortid order by c.smallorder, A.sortId,A.Treecode "

        ' Rows are ordered by section order, then sort ID, then tree code, and this order is the
        ' sheet's row order. Items with no matching ProjPrice row get null FeeSortID and unitnum.
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)


        ' Only the first ItemSetup row is used, and it is passed to the header and footer fill.
        r = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, _
        " select * from ItemSetup ").Tables(0).Rows(0)

        Dim pb As frmReportPB = New frmReportPB
        pb.Show()


        Try
            With cell
                ' Records the template's bottom title rows before rows and columns are inserted,
                ' so their size can be reapplied at the new sheet end.
                .PrintGetBottomTitle(BottomBeginRow, BottomEndRow)
                Dim m() As String
                Dim sheetIndex As Integer = beginSheetIndex
                Dim col As Integer = 1

                Dim RowTitleBegin, RowTitleCount, RowDataBegin As Integer
                Dim ColItem(), PrintColCount As Integer
                ReportCommon.ReportGetTableProperty(cell, _
                                       sheetIndex, _
                                       PrintColCount, _
                                       RowTitleCount, RowTitleBegin, _
                                       RowDataBegin, m, _
                                       ColItem, _
                                       True)

                ' sumPJ is never assigned, so it stays 0. The arguments therefore reduce to 1,
                ' RowDataBegin, RowDataBegin + RowTitleCount and PrintColCount.
                ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, _
                        sumPJ * PrintColCount + 1, _
                        sumPJ * PrintColCount + RowDataBegin, _
                        sumPJ * PrintColCount + RowDataBegin + RowTitleCount, _
                        1 * (sumPJ + 1) * PrintColCount, r)

                '插入一些费用列
                .InsertCol(6, UBound(strs) + 1, 0)
                ' For example, with strs = {"x","人工费","一类费"}, UBound is 2: three columns are
                ' inserted and the sheet gets 9 columns. The fees land in columns 6 and 7, and the
                ' remark goes in column 8.
                .SetCols(UBound(strs) + 6 + 1, sheetIndex)
                .SetCellString(.GetCols(0) - 1, RowDataBegin - 2, 0, "备注")
                .MergeCells(.GetCols(0) - 1, RowDataBegin - 2, .GetCols(0) - 1, RowDataBegin - 1)

                ' Fee name strs(j) owns column j + 5, after code, item code, name, amount and unit
                ' in columns 1 to 5.
                For j = 1 To UBound(strs)
                    .SetCellString(j + 5, RowDataBegin - 2, 0, strs(j))
                    ' For 一类费, the column to its left is relabelled as the machine-use total, and
                    ' the top header row is merged over columns j + 4 through j + 7. The next two
                    ' names are therefore expected to be 二类费 and 三类费, which only get a lower-row
                    ' label.
                    If strs(j) = "一类费" Then
                        .UnmergeCells(j + 4, RowDataBegin - 2, j + 4, RowDataBegin - 1)
                        .SetCellString(j + 4, RowDataBegin - 2, 0, "机械使用费")
                        .SetCellString(j + 4, RowDataBegin - 1, 0, "合计")
                        .SetCellString(j + 5, RowDataBegin - 1, 0, "一类费")
                        .MergeCells(j + 4, RowDataBegin - 2, j + 4 + 3, RowDataBegin - 2)
                    ElseIf strs(j) = "二类费" Then
                        .SetCellString(j + 5, RowDataBegin - 1, 0, "二类费")
                    ElseIf strs(j) = "三类费" Then
                        .SetCellString(j + 5, RowDataBegin - 1, 0, "三类费")
                    Else
                        .MergeCells(j + 5, RowDataBegin - 2, j + 5, RowDataBegin - 1)
                    End If
                Next

                .MergeCells(1, 2, .GetCols(0) - 1, 2)


                ' Clears the template data area, then inserts rows so that each item has one row.
                ' With 10 template rows and 25 items, 15 rows are inserted after the first data
                ' row.
                .ClearArea(1, RowDataBegin, 1, RowDataBegin + RowTitleCount, 0, 1)
                If dt.Rows.Count > RowTitleCount Then
                    .InsertRow(RowDataBegin + 1, dt.Rows.Count - RowTitleCount, 0)
                End If

                pb.setPB(dt.Rows.Count, 0, ReportName)

                Dim irow As Integer = RowDataBegin
                Dim iFeeRateSortID As Integer
                Dim dblProjPriceMember As Double

                Dim priceid As Integer

                For Each dr In dt.Rows
                    ' When PBAdd returns True the fill stops early; rows already written stay, and
                    ' the report still counts as written.
                    If pb.PBAdd(1) Then Exit For
                    Dim dblUnitNum As Double

                    priceid = CInt(dr("priceid"))

                    ' Val of a null value joined with an empty string gives 0, so only an
                    ' explicitly negative fee sort ID triggers the warning. That warning stops the
                    ' fill and still returns True.
                    iFeeRateSortID = Val(dr("FeesortId") & "")

                    If iFeeRateSortID < 0 Then
                        MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & _
                          "】 没有选择正确的取费方式，请检查后重新生成！", _
                                      "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        pb.Close()
                        pb = Nothing
                        Return True
                    End If

                    ' Every fee written for this item is divided by this unit number.
                    dblUnitNum = Val(dr("unitNum") & "")


                    Dim strMainMaterial As String = Nothing
                    ' Mode 1 returns the main material amount in column 0 and, in column 1, the
                    ' name of the matching breakdown row. Mode 3 returns another amount in column
                    ' 0. Both results are read at row 0 without a row-count check.
                    Dim dtMainMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, _
                       "exec PR_Report_SumProjPriceOnePrice " & priceid & ",1").Tables(0)
                    Dim decMainMaterial As Double = Nothing
                    If dtMainMaterial.Rows(0)(0) IsNot DBNull.Value Then
                        decMainMaterial = CDbl(dtMainMaterial.Rows(0)(0))
                    End If

                    Dim strAPriceDetail As String = "exec PR_Report_SumProjPriceOnePrice " _
                   & priceid & ",3"
                    Dim dtAPriceDetail As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, _
                   strAPriceDetail).Tables(0)
                    Dim dtAPriceDetailMoney As Double = Nothing
                    If dtAPriceDetail.Rows(0)(0) IsNot DBNull.Value Then
                        dtAPriceDetailMoney = CDbl(dtAPriceDetail.Rows(0)(0))
                    End If
                    '第二种取数方式（以主要材料取数方式为基础），其他清单子项直接打印清单子项，不按本章单价进行汇总
                    '得到主要材料的合计
                    If dtMainMaterial.Rows(0)(1) IsNot DBNull.Value Then
                        strMainMaterial = dtMainMaterial.Rows(0)(1)
                    End If

                    .SetCellString(1, irow, 0, dr("code"))
                    .SetCellString(2, irow, 0, dr("itemcode"))
                    .SetCellString(3, irow, 0, dr("name"))
                    .SetCellDouble(4, irow, 0, dr("amount"))
                    .SetCellString(5, irow, 0, dr("unit"))
                    .SetCellString(.GetCols(sheetIndex) - 1, irow, 0, dr("memo"))

                    ' Only items with a price get fee columns; unpriced items go through the
                    ' single-price branch below.
                    If priceid > 0 Then
                        Dim strMainMaterialMx As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), _
                                                                priceid, 2)
                        Dim ProjFee1 As ProjFee = ProjFee.GetProjFee(_item.Connection, iFeeRateSortID)
                        Dim dt3, dt4 As DataTable
                        ProjFee1.GetReportPriceFee(priceid, dt3, dt4, Nothing)
                        Dim decTotal As Double = Nothing
                        For Each drr As DataRow In dt3.Rows
                            If drr("name") = strMainMaterial Then
                                ' The 二类费 value is the matched row's total less the two procedure
                                ' amounts. For example, a total of 120, a main material amount of
                                ' 80 and a mode-3 amount of 15 give 25.
                                decTotal = drr("total") - decMainMaterial - dtAPriceDetailMoney
                                Exit For
                            End If
                        Next

                        ' Each value is rounded to two decimals through Format and then converted
                        ' back to Double on assignment.
                        For k As Integer = 1 To UBound(strs)
                            dblProjPriceMember = 0
                            If strs(k) = "一类费" Then
                                dblProjPriceMember = Format(decMainMaterial, "0.00")
                            ElseIf strs(k) = "二类费" Then
                                dblProjPriceMember = Format(decTotal, "0.00")
                            ElseIf strs(k) = "三类费" Then
                                dblProjPriceMember = Format(dtAPriceDetailMoney, "0.00")
                            ElseIf strs(k) = "主要材料" Then
                                ' 主要材料 reads the first table of the resource query, and 甲供材料 reads
                                ' the second. The query runs again for each such column, and an
                                ' empty table leaves the value at 0.
                                Dim dtMainMaterialMessage As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, _
                                     strMainMaterialMx).Tables(0)
                                Dim decMainMaterialMessageMoney As Decimal = Nothing
                                If dtMainMaterialMessage.Rows.Count > 0 Then
                                    If dtMainMaterialMessage.Rows(0)(0) IsNot DBNull.Value Then
                                        decMainMaterialMessageMoney = CDec(dtMainMaterialMessage.Rows(0)(0))
                                    End If
                                    dblProjPriceMember = Format(decMainMaterialMessageMoney, "0.00")
                                End If
                            ElseIf strs(k) = "甲供材料" Then
                                Dim dtMainMaterialMessage As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, _
                                     strMainMaterialMx).Tables(1)
                                Dim decMainMaterialMessageMoney As Decimal = Nothing
                                If dtMainMaterialMessage.Rows.Count > 0 Then
                                    If dtMainMaterialMessage.Rows(0)(0) IsNot DBNull.Value Then
                                        decMainMaterialMessageMoney = CDec(dtMainMaterialMessage.Rows(0)(0))
                                    End If
                                    dblProjPriceMember = Format(decMainMaterialMessageMoney, "0.00")
                                End If
                            Else
                                ' Any other fee name is looked up by name in the breakdown rows;
                                ' if no row matches, the value stays 0.
                                For Each drr As DataRow In dt3.Rows
                                    If drr("name") = strs(k) Then
                                        dblProjPriceMember = Format(drr("total"), "0.00")
                                        Exit For
                                    End If
                                Next
                            End If
                            ' A zero amount leaves the cell blank. Otherwise the per-unit value is
                            ' written, so 250.00 with a unit number of 100 becomes 2.5.
                            If dblProjPriceMember Then
                                .SetCellDouble(k + 5, irow, 0, _
                                dblProjPriceMember / dblUnitNum)
                            End If
                        Next
                    End If

                    ' An unpriced item with a nonzero price writes that value only into the first
                    ' column named 合计, 合价, 建筑工程单价 or 安装工程单价.
                    If priceid <= 0 And dr("price") <> 0 Then
                        For k As Integer = 1 To UBound(strs)
                            If strs(k) = "合计" Or _
                               strs(k) = "合价" Or _
                               strs(k) = "建筑工程单价" Or _
                               strs(k) = "安装工程单价" Then
                                ' Items measured in percent show their total rather than their
                                ' price.
                                If dr("unit") = "%" Then
                                    .SetCellDouble(k + 5, irow, 0, Format(dr("total"), "0.00"))
                                Else
                                    .SetCellDouble(k + 5, irow, 0, Format(dr("price"), "0.00"))
                                End If
                                Exit For
                            End If
                        Next
                    End If
                    irow = irow + 1
                Next

                .SetTopRow(1)

                ' Moves the bottom title to the last rows of the sheet. For example, a template
                ' bottom title in rows 20 to 22 on a 50-row sheet is reset to rows 47 to 49.
                .PrintSetBottomTitle(.GetRows(beginSheetIndex) - _
                                     (BottomEndRow - BottomBeginRow + 1), _
                                     .GetRows(beginSheetIndex) - 1)
            End With
            WriteWorkSheet = True
        Catch ex As Exception
            ' dr is the row being filled when the error occurred, or Nothing before the first row.
            ' The report is still reported as written.
            If dr Is Nothing Then
                MessageBox.Show("单价生成错误！",
                                "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & dr("code") & "  " & dr("name") & "】！",
                                "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            WriteWorkSheet = True
        Finally
        End Try
        ' Closes the progress form after both the normal path and the error path.
        pb.Close()
        pb = Nothing
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the format dialog on the currently saved option, lets the user edit it and reads the
    ''' edited string back after the modal dialog closes.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frm As New frmReportSubentrySum
        Dim opt As Object = MyBase.LoadOption()
        Dim s As String
        With frm
            .strSetup = opt
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()

            s = .strSetup
        End With

        ' Saves the string and returns True when no option existed or the text changed. Otherwise
        ' the function ends without a Return and yields False.
        If opt Is Nothing OrElse Not opt.Equals(s) Then
            MyBase.SaveOption(s)
            Return True
        End If

    End Function
End Class
