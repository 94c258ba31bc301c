' Builds a grouped project price composition report in a Cell spreadsheet control. There is one
' row per bill item from ProjTable, a configurable set of fee columns, and a trailing 合计 total.
' WriteWorkSheet loads a saved column/depth option, showing SetReportFormat's dialog when none
' exists. It then computes each item's fee breakdown into an in-memory DataTable and inserts those
' rows into the SQL temp table #T. Parent tree nodes get their descendants' sums, read from #T and
' written into the copy #TT, and #TT is finally read back and written to the sheet.
Imports WaterCost.Report
Imports WaterCost.Module
Imports AxCELL50Lib

''' <summary>
''' The layout option is a '#'-separated string. The first part is a comma list of fee column names.
''' The optional second part is 'flag,depth' and limits printing to tree nodes up to a depth.
''' </summary>
Public Class ReportProjSubentrySum
    Inherits ReportBase
    Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

#Region "Overrides"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C02、分组工程报价组成表(按清单打印)"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分组工程报价组成表(按清单).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property

    ''' <summary>
    ''' Sets the caption of the given control from the resource table and reports success.
    ''' </summary>
    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function

    ''' <summary>
    ''' Returns False only when no layout option can be loaded. Every other path returns True,
    ''' including an early stop on a bad fee sort and a caught error, which is shown in a message
    ''' box. Only beginSheetIndex is used.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim intBengin, intEnd As Integer
        Dim sheetIndex As Integer
        Dim fillRowCount As Integer
        Dim r As System.Data.DataRow
        Dim str As String
        Dim objOption As Object
        ' When no option is saved, the setup dialog is shown once and the option is reloaded. If
        ' it is still missing, the report is abandoned with False.
        objOption = Me.LoadOption()
        If objOption Is Nothing Then
            Me.SetReportFormat()
        End If
        objOption = Me.LoadOption()
        If objOption Is Nothing Then Return False

        Dim strOption() As String
        Dim strItem As String
        strOption = CStr(objOption).Split("#")
        strItem = strOption(0)
        Dim colIndex As Integer
        ' 合计 is appended, so the last strSort entry is the total column. For example, option
        ' 'X,一类费,二类费' gives X, 一类费, 二类费, 合计. Index 0 is never written as a header and is never
        ' copied to the temp tables.
        strItem = strItem + ",合计"
        Dim strSort() As String
        ' Tested on the raw first part, because strItem can no longer be empty after the append.
        If strOption(0).Length <= 0 Then Return False
        strSort = strItem.Split(",")
        Dim blDeep As Boolean = True
        Dim deep As Integer = 1
        ' The second part is 'flag,depth'. Flag 1 prints every row; any other flag prints only
        ' node rows down to the depth.
        If strOption.Length >= 2 Then
            Dim len() As String = strOption(1).Split(",")
            deep = CInt(len(1))
            If CInt(len(0)) = 1 Then
                blDeep = True
            Else
                blDeep = False
            End If
        End If
        Dim rs As Boolean = True
        ' rs decides whether parent (node) rows show their values. A saved "0" or "1" is used as
        ' is; otherwise the user is asked and the answer is saved.
        Dim nOption As String = Me.GeteOptionAddPar
        If nOption = "0" Then
            rs = False
        ElseIf nOption = "1" Then
            rs = True
        Else
            If MessageBox.Show("是否向上汇总?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                nOption = "1"
                rs = True
            Else
                nOption = "0"
                rs = False
            End If
            Me.SaveOptionAddPar(nOption)
        End If

        ' Despite its name, this is the column count given to SetCols or InsertCol: strSort.Length
        ' + 3, e.g. 7 for four names.
        fillRowCount = strSort.Length + 4 - 1
        Dim pb As New frmReportPB
        Dim sql As String
        ' The left join keeps items without a price. The ordering by smallorder, sortId and
        ' Treecode puts each parent before its children.
        sql = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum,c.smallorder   FROM ProjTable A left join ProjPrice B on a.PriceID =B.priceID   ,ProjTableSort C  where  c.sortid=a.sortid order by c.smallorder, A.sortId,A.Treecode "
        Dim table As System.Data.DataTable
        table = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        ' columns is taken after RationCode is added, so fee k sits at ordinal columns + k and the
        ' total at columns + strSort.Length - 1.
        table.Columns.Add(New DataColumn("RationCode", GetType(String)))
        Dim columns As Integer
        columns = table.Columns.Count
        For colIndex = 0 To strSort.Length - 1
            table.Columns.Add(strSort(colIndex) & colIndex.ToString, Type.GetType("System.Decimal"))
        Next
        Dim Info As System.Data.DataRow
        ' The first ItemSetup row supplies the values for the page header and footer.
        Info = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Dim strCode, strName As String
        pb.Show()
        Try
            With cell
                Dim ys As Integer
                Dim pageIndex As Integer
                Dim pageHeadTopRows As Integer
                Dim pageHeadBottomRows As Integer
                Dim tableCols As Integer
                Dim colTitles() As String
                Dim cols() As Integer
                Dim headBottomRow, pageCheck As Integer
                Dim objRows As Integer
                Dim nodeFee As Boolean
                Dim rowIndex As Integer
                Dim pageHead1, firstSQL, secondSQL, thirdSQL As String
                Dim amountunits As Decimal
                Dim assistantName As String
                Dim unitPrice, otherUnitPrice As Double
                Dim assistant As System.Data.DataTable
                Dim thirdTable As System.Data.DataTable
                Dim comfee As ProjFee
                Dim sqlp, unite, txt, value, text As String
                Dim assistantrow As System.Data.DataRow
                Dim showvalue As Double
                Dim tablef As System.Data.DataTable
                Dim costvalue As Decimal
                Dim materialtable, materialtable1 As DataTable
                Dim sumid As String
                Dim unitnum As Double
                Dim sum As System.Data.DataTable
                Dim intID, intSortID, tSortID As Integer
                Dim strFee As String
                Dim b2, tablegrid As DataTable
                Dim sums As Double
                ' Reads the template's bottom title rows so they can be reapplied after rows are
                ' inserted.
                cell.PrintGetBottomTitle(headBottomRow, pageCheck)
                sheetIndex = beginSheetIndex
                ys = 1
                ReportCommon.ReportGetTableProperty(cell, sheetIndex, pageHeadTopRows, pageHeadBottomRows, tableCols, objRows, colTitles, cols, True)
                ReportCommon.ReportFillHeadBotton(Me._item, cell, sheetIndex, Nothing, pageIndex * pageHeadTopRows + 1, pageIndex * pageHeadTopRows + objRows, pageIndex * pageHeadTopRows + objRows + pageHeadBottomRows, (pageIndex + 1) * pageHeadTopRows, Info)


                ' The template is widened by inserting columns when there are more fee names than
                ' it has room for; otherwise its column count is set directly.
                If strSort.Length - 1 > tableCols - 8 Then
                    .InsertCol(7, fillRowCount - tableCols + 1, sheetIndex)
                Else
                    .SetCols(fillRowCount, sheetIndex)
                End If
                For colIndex = 1 To strSort.Length - 1
                    ' Fee index k is headed in sheet column k + 5, the same column its values are
                    ' written to later.
                    .SetCellString(colIndex + 5, objRows - 2, 0, strSort(colIndex))
                    ' 一类费 opens a four-column group. The column before it is unmerged and becomes
                    ' the group's 合计 under a 机械使用费 label spanning it, 一类费 and the next two
                    ' columns. This layout expects 二类费 and 三类费 to follow.
                    If strSort(colIndex) = "一类费" Then
                        .UnmergeCells(colIndex + 4, objRows - 2, colIndex + 4, objRows - 1)
                        .SetCellString(colIndex + 4, objRows - 2, 0, "机械使用费")
                        .SetCellString(colIndex + 4, objRows - 1, 0, "合计")
                        .SetCellString(colIndex + 5, objRows - 1, 0, "一类费")
                        .MergeCells(colIndex + 4, objRows - 2, colIndex + 7, objRows - 2)
                    ElseIf strSort(colIndex) = "二类费" Then
                        .SetCellString(colIndex + 5, objRows - 1, 0, "二类费")
                    ElseIf strSort(colIndex) = "三类费" Then
                        .SetCellString(colIndex + 5, objRows - 1, 0, "三类费")
                    Else
                        ' Ordinary fee names fill both header rows as one merged cell.
                        .MergeCells(colIndex + 5, objRows - 2, colIndex + 5, objRows - 1)

                    End If
                Next
                ' Merges the title row across the whole width, then clears the template's data
                ' rows.
                .MergeCells(1, 2, .GetCols(0) - 1, 2)
                .ClearArea(1, objRows, 1, objRows + pageHeadBottomRows, 0, 1)
                pb.setPB(table.Rows.Count, 0, ReportName)
                rowIndex = objRows
                For Each r In table.Rows
                    ' When PBAdd returns True the loop stops early, but the rollup and sheet
                    ' writing below still run for the rows already filled.
                    If pb.PBAdd(1) Then Exit For
                    r("RationCode") = ""
                    intID = CInt(r("priceid"))
                    intSortID = Val(r("FeesortId") & "")
                    strCode = r("Code")
                    strName = r("name")
                    ' A negative fee sort ID stops the whole report with a warning before any data
                    ' row is written. The progress bar is closed here because this path skips the
                    ' closing code at the end.
                    If intSortID < 0 Then
                        MessageBox.Show("清单项【" & r("code") & "  " & r("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        pb.Close()
                        pb = Nothing
                        Return True
                    End If
                    unitnum = Val(r("unitnum") & "")
                    ' Mode 1 of the procedure returns two columns. Column 0 is the unit price used
                    ' for 一类费. Column 1 names the assistant fee row whose total is split into 二类费.
                    sum = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & intID & ",1").Tables(0)
                    '一类费=返回：返回第一个表的合计、 第二个表的名称
                    unitPrice = 0
                    otherUnitPrice = 0
                    If sum.Rows(0)(0) IsNot DBNull.Value Then unitPrice = CDbl(sum.Rows(0)(0))
                    assistantName = ""
                    If sum.Rows(0)(1) IsNot DBNull.Value Then assistantName = CStr(sum.Rows(0)(1))
                    ' The total column holds the item's total only when it is positive, and 0
                    ' otherwise.
                    If r("total") IsNot DBNull.Value AndAlso r("total") > 0 Then
                        r(strSort.Length + columns - 1) = r("total")
                    Else
                        r(strSort.Length + columns - 1) = 0
                    End If
                    amountunits = CDec(r("amount"))
                    Try
                        ' Items with no price ID skip the fee calculation, so their fee columns
                        ' stay DBNull and are inserted as 0 later.
                        If intID > 0 Then  '查询主要材料，甲供材料合计
                            ' This SQL is reused for both material columns: 主要材料 reads its first
                            ' result table and 甲供材料 its second.
                            txt = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), intID, 2)
                            sqlp = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid={0}"
                            tablef = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(sqlp, intID)).Tables(0)
                            value = ""
                            text = ""
                            For Each assistantrow In tablef.Rows
                                unite = assistantrow(0)
                                text = Trim(unite)
                                ' Up to two leading non-digit characters are stripped from codes
                                ' longer than two characters. For example, "AB123" becomes "123",
                                ' "A12" becomes "12", and "AB" is kept.
                                If text.Length > 2 AndAlso Not (Microsoft.VisualBasic.Left(text, 1) >= "0" And Microsoft.VisualBasic.Left(text, 1) <= "9") Then
                                    text = Right(text, text.Length - 1)
                                    If Not (Microsoft.VisualBasic.Left(text, 1) >= "0" And Microsoft.VisualBasic.Left(text, 1) <= "9") Then
                                        text = Right(text, text.Length - 1)
                                    End If
                                End If
                                value = value & "," & text
                            Next
                            ' Drops the comma left in front of the first joined code.
                            If value.StartsWith(",") Then
                                value = Microsoft.VisualBasic.Right(value, value.Length - 1)
                            End If
                            r("RationCode") = value
                            comfee = ProjFee.GetProjFee(_item.Connection, intSortID)
                            ' Fills assistant with named fee rows and their totals. The columns
                            ' below look up these rows by name.
                            comfee.GetReportPriceFee(intID, assistant, materialtable, Nothing)
                            ' The final 合计 entry is skipped. Each value is a per-unit figure ×
                            ' amount / unitnum, formatted to two decimals and converted back to
                            ' Double. For example, 12.34 × 5 / 100 = 0.617 gives 0.62.
                            For colIndex = 1 To strSort.Length - 2
                                showvalue = 0
                                If strSort(colIndex) = "一类费" Then
                                    showvalue = Format(unitPrice * amountunits / unitnum, "0.00")
                                    If showvalue < 0 Then showvalue = 0
                                ElseIf strSort(colIndex) = "二类费" Then
                                    ' Merged case example: unitPrice 10, otherUnitPrice 4,
                                    ' assistant total 30, amount 2, unitnum 1. This gives 一类费 20,
                                    ' 二类费 60 − 28 = 32 and 三类费 8, which together restore 60. A
                                    ' negative difference is shown as 0.
                                    If strSort(colIndex + 1) = "三类费" Then '合并情况
                                        thirdTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & intID & ",3").Tables(0)
                                        ' otherUnitPrice is reset for each row and set only here.
                                        ' 三类费 is therefore non-zero only when it directly follows
                                        ' 二类费 in the column list.
                                        If thirdTable.Rows(0)(0) IsNot DBNull.Value Then otherUnitPrice = CDbl(thirdTable.Rows(0)(0) & "")
                                        For Each assistantrow In assistant.Rows
                                            If assistantrow("name") = assistantName Then
                                                showvalue = Format(assistantrow("total") * amountunits / unitnum, "0.00") - Format((unitPrice + otherUnitPrice) * amountunits / unitnum, "0.00")
                                                If showvalue < 0 Then
                                                    showvalue = 0
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    Else '不合并
                                        For Each assistantrow In assistant.Rows
                                            If assistantrow("name") = assistantName Then
                                                ' Without a 三类费 column, 二类费 takes everything in the
                                                ' assistant total except 一类费.
                                                showvalue = Format(assistantrow("total") * amountunits / unitnum, "0.00") - Format(unitPrice * amountunits / unitnum, "0.00")
                                                If showvalue < 0 Then
                                                    showvalue = 0
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                ElseIf strSort(colIndex) = "三类费" Then
                                    showvalue = Format(otherUnitPrice * amountunits / unitnum, "0.00")
                                    If showvalue < 0 Then
                                        showvalue = 0
                                    End If
                                ElseIf strSort(colIndex) = "主要材料" Then
                                    ' The material query runs again for each material column, once
                                    ' per item.
                                    materialtable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, txt).Tables(0)
                                    costvalue = 0
                                    If materialtable.Rows.Count > 0 Then
                                        If materialtable.Rows(0)(0) IsNot DBNull.Value Then costvalue = materialtable.Rows(0)(0)
                                        showvalue = Format(costvalue * amountunits / unitnum, "0.00")
                                    End If
                                ElseIf strSort(colIndex) = "甲供材料" Then
                                    materialtable1 = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, txt).Tables(1)
                                    costvalue = 0
                                    If materialtable1.Rows.Count > 0 Then
                                        If materialtable1.Rows(0)(0) IsNot DBNull.Value Then costvalue = materialtable1.Rows(0)(0)
                                        showvalue = Format(costvalue * amountunits / unitnum, "0.00")
                                    End If
                                Else
                                    ' Any other column name must match an assistant fee row name
                                    ' exactly; with no match the value stays 0.
                                    For Each assistantrow In assistant.Rows
                                        If assistantrow("name") = strSort(colIndex) Then
                                            showvalue = Format(assistantrow("total") * amountunits / unitnum, "0.00")
                                            Exit For
                                        End If
                                    Next
                                End If
                                r(colIndex + columns) = showvalue
                            Next
                        End If
                    Catch ex As Exception
                        ' Rethrown so the outer handler can report the current item's code and
                        ' name.
                        Throw
                    End Try

                    rowIndex = rowIndex + 1
                Next
                '计算合计 每行的数据
                firstSQL = "SELECT 0 as smallorder,0 as SortID,0 as TreeID,cast('' as varchar(100)) as TreeCode ,cast('' as varchar(500)) as code,cast('' as varchar(1000)) as Rationcode,cast('' as varchar(1000)) as name,cast('' as varchar(100)) as unit  ,cast(0 as decimal(18,2)) as amount,cast(0 as decimal(18,2)) as total, "
                For intBengin = 1 To strSort.Length - 1
                    firstSQL = firstSQL & "cast (0 as decimal(18,4)) as [" & strSort(intBengin) & intBengin.ToString() & "] ,"
                Next
                firstSQL = firstSQL.Substring(0, firstSQL.Length - 1)
                firstSQL = firstSQL + "  into #T "
                ' Removes the placeholder row that SELECT INTO created.
                pageHead1 = "Delete from #T"

                ' Drops temp tables left by an earlier run; the error raised when they don't exist
                ' is ignored.
                Try
                    SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, " drop table #T")
                Catch ex As Exception

                End Try
                Try
                    SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, " drop table #TT")
                Catch ex As Exception

                End Try
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, firstSQL)
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, pageHead1)
                ' The column list and the value list below follow the same order, with fee values
                ' taken from ordinal columns + 1, which is strSort index 1.
                secondSQL = "Insert into  #T (smallorder,SortID,TreeID,TreeCode,code,Rationcode,name,unit,amount,total,"

                For intBengin = 1 To strSort.Length - 1
                    secondSQL = secondSQL & " [" & strSort(intBengin) & intBengin.ToString() & "] ,"
                Next
                secondSQL = secondSQL.Substring(0, secondSQL.Length - 1)
                secondSQL = secondSQL + ") values ("
                For intBengin = 0 To table.Rows.Count - 1
                    Try
                        ' Text fields are quoted with apostrophes doubled, and a null amount or
                        ' total becomes 0.
                        str = CStr(table.Rows(intBengin)("smallorder")) & "," & CStr(table.Rows(intBengin)("SortID")) & "," & CStr(table.Rows(intBengin)("treeid")) & ",'" & CStr(table.Rows(intBengin)("treecode")).Replace("'", "''") & "','" & CStr(table.Rows(intBengin)("code")).Replace("'", "''") & "','" & CStr(table.Rows(intBengin)("rationcode")).Replace("'", "''") & "','" & CStr(table.Rows(intBengin)("name")).Replace("'", "''") & "','" & CStr(table.Rows(intBengin)("unit")).Replace("'", "''") & "', " & If(table.Rows(intBengin)("amount") Is DBNull.Value, "0", CStr(table.Rows(intBengin)("amount"))) & "," & If(table.Rows(intBengin)("total") Is DBNull.Value, "0", CStr(table.Rows(intBengin)("total"))) & ","
                        For intEnd = columns + 1 To table.Columns.Count - 1
                            ' Fee cells left DBNull by items without a price are inserted as 0.
                            If table.Rows(intBengin)(intEnd) Is DBNull.Value Then
                                str = str + "0,"
                            Else
                                str = str & CStr(table.Rows(intBengin)(intEnd)) & ","
                            End If
                        Next
                        str = str.Substring(0, str.Length - 1)

                    Catch ex As Exception

                    End Try

                    str = secondSQL + str + ")"
                    ' A row whose insert fails stops the report with an error message.
                    Try
                        SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, str)
                    Catch ex As Exception
                        Throw
                    End Try
                Next
                Dim strNodes1, strNodes2 As String
                ''拷到临时表，便于统计
                thirdSQL = "SELECT * INTO #TT FROM #T"
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, thirdSQL)

                strNodes2 = "UPDATE #T SET "

                strNodes1 = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from #T"
                Dim itemTable As DataTable
                itemTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strNodes1).Tables(0)
                ' For each node, sums every row of the same SortID whose treecode starts with the
                ' node's own code, the node included. For example, node '0001' covers '0001',
                ' '00010001' and '000100010003'.
                For intBengin = 0 To itemTable.Rows.Count - 1
                    If itemTable.Rows(intBengin)("isnode") Then
                        sumid = itemTable.Rows(intBengin)("treecode")
                        intID = itemTable.Rows(intBengin)("treeid")
                        tSortID = itemTable.Rows(intBengin)("SortID")
                        strFee = " "
                        For intEnd = 1 To strSort.Length - 1
                            strFee = strFee + "SUM ( [" & strSort(intEnd) & intEnd.ToString() & "]) AS  [" & strSort(intEnd) & intEnd.ToString() & "],"
                        Next
                        strFee = "SELECT " & strFee.Substring(0, strFee.Length - 1)
                        strFee = strFee + " FROM #T WHERE  Sortid = " & tSortID & " AND left(treecode,len('" & sumid.Replace("'", "''") & "'))='" & sumid.Replace("'", "''") & "'"


                        b2 = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strFee).Tables(0)

                        strNodes2 = ""
                        ' Only fee indices 1 to Length-2 are updated, so the 合计 column keeps its
                        ' own value. b2's columns start at 0, hence rowIndex - 1.
                        For rowIndex = 1 To strSort.Length - 2
                            strNodes2 = strNodes2 + " [" & strSort(rowIndex) & rowIndex.ToString() & "] = " & b2.Rows(0)(rowIndex - 1) & ","
                        Next
                        strNodes2 = "UPDATE #TT SET " & strNodes2.Substring(0, strNodes2.Length - 1) & " WHERE treeid= " & intID
                        SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strNodes2)
                    End If
                Next
                Dim strT As String
                ' By default, every row is read back in tree order with its node flag.
                strT = "SELECT * ,dbo.FUN_GetIsNode( sortid, treecode) as Node  FROM #TT Order by SmallOrder,  SortID,TreeCode"

                If Not blDeep Then
                    ' The depth filter treats each four characters of treecode as one level. With
                    ' deep 2, '0001' and '00010002' are kept but 12-character codes are not, and
                    ' only node rows are printed.
                    strT = " SELECT * ,dbo.FUN_GetIsNode( sortid, treecode) as Node  FROM #TT  where    dbo.FUN_GetIsNode( sortid, treecode) =1 and len( treecode)/4<= " & deep.ToString() & " order by SmallOrder,sortid,treecode"
                End If

                tablegrid = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strT).Tables(0)
                ' The template holds pageHeadBottomRows data rows; any extra rows needed are
                ' inserted below the first data row.
                If tablegrid.Rows.Count > pageHeadBottomRows Then .InsertRow(objRows + 1, tablegrid.Rows.Count - pageHeadBottomRows, 0)
                For intBengin = 0 To tablegrid.Rows.Count - 1
                    .SetCellString(1, intBengin + objRows, 0, tablegrid.Rows(intBengin)("code"))
                    .SetCellString(2, intBengin + objRows, 0, tablegrid.Rows(intBengin)("name"))
                    .SetCellString(3, intBengin + objRows, 0, tablegrid.Rows(intBengin)("Rationcode"))
                    .SetCellString(4, intBengin + objRows, 0, tablegrid.Rows(intBengin)("unit"))
                    ' When rs is False, node rows print only their text columns, leaving their
                    ' values blank.
                    nodeFee = tablegrid.Rows(intBengin)("Node")
                    If tablegrid.Rows(intBengin)("total") IsNot DBNull.Value AndAlso tablegrid.Rows(intBengin)("total") > 0 Then
                        If Not rs Then
                            If Not nodeFee Then
                                .SetCellString(.GetCols(sheetIndex) - 1, intBengin + objRows, 0, tablegrid.Rows(intBengin)("total"))
                            End If
                        Else
                            .SetCellString(.GetCols(sheetIndex) - 1, intBengin + objRows, 0, tablegrid.Rows(intBengin)("total"))
                        End If
                    End If

                    amountunits = CDec(tablegrid.Rows(intBengin)("amount"))
                    If amountunits > 0 Then
                        .SetCellDouble(5, intBengin + objRows, 0, Format(amountunits, ".00"))
                    End If

                    For intEnd = 1 To strSort.Length - 2
                        ' #TT ordinals 0 to 9 are the fixed columns, smallorder through total, so
                        ' fee index k is read at ordinal k + 9. It is written to sheet column k +
                        ' 5, under its header. Zeros are left blank.
                        sums = Format(tablegrid.Rows(intBengin)(intEnd + 9), "0.00")
                        If sums <> 0 Then
                            If Not rs Then
                                If Not nodeFee Then
                                    .SetCellDouble(intEnd + 5, intBengin + objRows, 0, sums)
                                End If
                            Else
                                .SetCellDouble(intEnd + 5, intBengin + objRows, 0, sums)

                            End If
                        End If

                    Next
                Next
                ' Reapplies the bottom title to the last rows of the sheet, which has grown from
                ' the template.
                .PrintSetBottomTitle(.GetRows(sheetIndex) - (pageCheck - headBottomRow + 1), .GetRows(sheetIndex) - 1)
            End With

            WriteWorkSheet = True

        Catch ex As Exception
            ' The code and name shown belong to the last item read by the row loop, even when the
            ' error happens in a later step. The method still reports True.
            MessageBox.Show("报表生成过程中出现了错误,清单位置： 编号" + strCode + " 名称" + strName + " ,请检查后重新运行！ 详细信息如下：" + ex.Message, "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteWorkSheet = True
        Finally
        End Try
        ' Closes the progress bar for the normal and error paths; the early return above closes it
        ' itself.
        pb.Close()
        pb = Nothing
    End Function
#End Region

#Region "选项设置"
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the setup dialog seeded with the saved layout, then reads the edited layout back after
    ''' it closes. The roll-up question is asked every time and its answer is saved with
    ''' SaveOptionAddPar. The layout is saved only when none was loaded or it has changed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim f As New frmReportSubentrySum
        Dim test As String
        Dim strSetup As Object
        strSetup = Me.LoadOption()
        f.PnlSet.Visible = True
        Dim str As String
        With f
            .strSetup = strSetup
            .intLx = 2
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            str = .strSetup
        End With
        test = "0"
        If MessageBox.Show("是否向上汇总?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            test = "1"
        End If
        Me.SaveOptionAddPar(test)
        If strSetup Is Nothing OrElse Not strSetup.Equals(str) Then
            Me.SaveOption(CObj(str))

        End If
        Return True
    End Function
#End Region
End Class
