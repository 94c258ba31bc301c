' Builds the grouped project price composition sheet, with one worksheet row per project table
' sort group and fee columns chosen by a saved option string. WriteWorkSheet loads that option,
' calling SetReportFormat to ask for it when none is stored, and lays out the header columns to
' match it. It then reads every project table item in group order, prices each item through stored
' procedures and the fee scheme of its price, and adds the scaled amounts into its group's row. A
' progress form lets the user stop the fill loop early.
Imports WaterCost.Report
Imports WaterCost.Module
Imports AxCELL50Lib
Public Class ReportProjSubentrySumGroup
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C01、分组工程报价组成表(按清单分组)"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分组工程报价组成表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property

    ''' <summary>
    ''' Puts the resource text for this report onto the given control and always reports success.
    ''' </summary>
    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function

    ''' <summary>
    ''' Returns False only when no usable format option exists; once filling starts it returns True
    ''' whether the fill completed, was stopped by the user, or ended with a message.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '装载格式设置，如果有直接进行格式设置，如果没有则返回
        Dim opt As Object = LoadOption()
        If opt Is Nothing Then
            SetReportFormat()
        End If
        ' Reloaded because the dialog may have just saved a format; if it is still Nothing, the
        ' user left no format and the report is not produced.
        opt = LoadOption()
        If opt Is Nothing Then
            Return False
        End If
        '处理格式数据
        Dim formatstring As String = CType(opt, String) '"施工措施项目清单表,13#2,机械使用费,合计"
        Dim strlist As String = formatstring
        ' The option is split at "#": the first part is the comma list whose first entry is not a
        ' column and whose remaining entries become fee columns, and an optional second part
        ' carries the group settings.
        Dim strlistformat() As String = strlist.Split(New Char() {"#"c})
        ' A final "合计" column is always appended, so with "表名,人工费,材料费" the columns are 人工费, 材料费
        ' and 合计 at sheet columns 3, 4 and 5.
        formatstring = strlistformat(0) + ",合计"
        If strlistformat(0).Length <= 0 Then
            Return False
        End If
        Dim column() As String = formatstring.Split(","c)
        Dim GroupCodeFlag As Boolean = True
        Dim GroupCodeLength As Integer = 1
        ' The second part is read as "flag,length": a flag of 1 sets GroupCodeFlag and the second
        ' number becomes GroupCodeLength; without that part they stay True and 1.
        If strlistformat.Length >= 2 Then
            Dim groupformat() As String = strlistformat(1).Split(","c)
            GroupCodeLength = CInt(groupformat(1))
            If CInt(groupformat(0)) = 1 Then
                GroupCodeFlag = True
            Else
                GroupCodeFlag = False
            End If
        End If
        ' Last sheet column is two fixed columns (code and name) plus one per entry after the
        ' first, e.g. 5 for the four-entry list above.
        Dim endcoll As Integer = column.Length + 2 - 1
        ' Rows come ordered by group order, group id and tree code so each group's items are
        ' contiguous, which the row-advance logic below relies on.
        Dim sSql As String = " SELECT c.sortcode,c.sortname,a.code,a.name, c.sorttotalproce ,A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum  FROM ProjTable A , ProjPrice B , ProjTableSort C where a.PriceID=B.priceID and a.sortid=c.sortid  order by  c.smallorder, A.sortId,A.Treecode "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sSql).Tables(0)
        ' Used only to count groups, one sheet row each, when growing the fill area.
        Dim tabsort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select * from ProjTableSort order by smallorder").Tables(0)
        ' The first ItemSetup row feeds the page header and footer; Rows(0) assumes the table has
        ' at least one row.
        Dim drItem As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Dim pbform As frmReportPB = New frmReportPB()
        pbform.Show()
        Try
            With cell
                Dim firstRow, lastRow As Integer
                Dim oldsortid As Integer = 0
                ' Records the template's bottom title rows so they can be marked again at the end,
                ' after rows have been inserted.
                .PrintGetBottomTitle(firstRow, lastRow)
                Dim i As Integer = beginSheetIndex
                Dim j As Integer = 1
                Dim rowBegin, nrow, pageRow, FillRows, HeadRows As Integer
                Dim FillRowPage As Integer
                Dim FillCell() As String
                Dim FillNCell() As Integer
                Dim HeadSheetStamp As DataRow
                '获取模板的相关属性
                ReportCommon.ReportGetTableProperty(cell, i, pageRow, FillRows, rowBegin, HeadRows, FillCell, FillNCell, True)
                '填写表的页头页脚
                ReportCommon.ReportFillHeadBotton(_item, cell, i, HeadSheetStamp, FillRowPage * pageRow + 1, FillRowPage * pageRow + HeadRows, FillRowPage * pageRow + HeadRows + FillRows, (FillRowPage + 1) * pageRow, drItem)
                '设置新的分组及列头
                If column.Length - 1 > rowBegin - 7 Then
                    ' Widens the template when the list needs more columns, inserting at column 6;
                    ' otherwise the column count is set to exactly endcoll.
                    .InsertCol(6, endcoll - rowBegin, i)
                Else
                    .SetCols(endcoll, i)
                End If
                ' Fee column n goes to sheet column n+2 in the upper header row; the lower header
                ' row, HeadRows-1, holds sub-headings.
                For n As Integer = 1 To column.Length - 1
                    .SetCellString(n + 2, HeadRows - 2, 0, column(n))
                    ' "一类费" turns the column before it into a "机械使用费" heading spanning four
                    ' columns, with that column labelled "合计" below, so the list is expected to
                    ' put the machinery total just before 一类费, followed by 二类费 and 三类费.
                    If column(n) = "一类费" Then
                        .UnmergeCells(n + 1, HeadRows - 2, n + 1, HeadRows - 1)
                        .SetCellString(n + 1, HeadRows - 2, 0, "机械使用费")
                        .SetCellString(n + 1, HeadRows - 1, 0, "合计")
                        .SetCellString(n + 2, HeadRows - 1, 0, "一类费")
                        .MergeCells(n + 1, HeadRows - 2, n + 4, HeadRows - 2)
                    ElseIf column(n) = "二类费" Or column(n) = "三类费" Then
                        .SetCellString(n + 2, HeadRows - 1, 0, column(n))
                        .MergeCells(n, HeadRows - 2, n + 2, HeadRows - 2)
                        If column(n) = "三类费" Then
                            .MergeCells(n - 1, HeadRows - 2, n + 2, HeadRows - 2)
                        End If
                    Else
                        ' Ordinary columns span both header rows.
                        .MergeCells(n + 2, HeadRows - 2, n + 2, HeadRows - 1)
                    End If
                Next
                ' Row 2 is merged across every column but the last, so the title row spans the
                ' widened table.
                .MergeCells(1, 2, (.GetCols(0) - 1), 2)
                '清空填写区域
                .ClearArea(1, HeadRows, 1, HeadRows + FillRows, 0, 1)
                ' Adds rows so every group in ProjTableSort has its own row below the header.
                If tabsort.Rows.Count > FillRows Then
                    .InsertRow(HeadRows + 1, tabsort.Rows.Count - FillRows, 0)
                End If
                '设置行
                Dim nextsortrow As Integer = HeadRows - 1
                Dim presortid As Integer = -1
                pbform.setPB(dt.Rows.Count, 0, ReportName)
                For Each drItem In dt.Rows
                    ' A new sheet row starts only when sortid differs from the previous item's, so
                    ' all items of one group add into the same row.
                    If presortid <> drItem("sortid") Then
                        nextsortrow = nextsortrow + 1
                        presortid = CType(drItem("sortid"), Integer)
                    End If
                    ' PBAdd returning True stops the loop, leaving the rows filled so far.
                    If pbform.PBAdd(1) Then Exit For
                    '填写该条记录的内容
                    Dim itempriceid As Integer
                    itempriceid = drItem("priceid")
                    ' Val of an empty value gives 0, so a missing fee sort does not trigger the
                    ' negative check.
                    Dim lngFee As Integer = CInt(Val(drItem("FeesortId") & ""))
                    ' A negative fee sort stops the report with a message; the progress form is
                    ' closed here because this Return bypasses the closing code at the end.
                    If lngFee < 0 Then
                        MessageBox.Show("清单项【" & drItem("code") & "  " & drItem("name") & "】" & " 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        pbform.Close()
                        pbform = Nothing
                        Return True
                    End If
                    ' Divisor for every amount below, taken from the SQL function applied to the
                    ' price unit.
                    Dim unitnum As Double = Val(CStr(drItem("unitNum") & ""))
                    ' Mode 1 returns the 一类费 figure in column 0, and in column 1 the fee line name
                    ' that the 二类费 and 三类费 cases match against; an empty result throws and is
                    ' handled by the Catch below.
                    Dim resDataSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & itempriceid & ",1").Tables(0)
                    Dim t_Fl As Double = 0
                    Dim t_total As Double = 0
                    If resDataSet.Rows(0)(0) IsNot DBNull.Value Then
                        t_Fl = resDataSet.Rows(0)(0)
                    End If
                    Dim t_name As String = ""
                    If resDataSet.Rows(0)(1) IsNot DBNull.Value Then
                        t_name = resDataSet.Rows(0)(1)
                    End If
                    ' Code and name are rewritten for every item of the group with the same
                    ' values.
                    .SetCellString(1, nextsortrow, 0, CStr(drItem("sortcode")))
                    .SetCellString(2, nextsortrow, 0, CStr(drItem("sortname")))

                    ' The stored group total goes straight into the last column and is not
                    ' accumulated.
                    If drItem("sorttotalproce") IsNot DBNull.Value AndAlso drItem("sorttotalproce") > 0 Then
                        .SetCellString(.GetCols(i) - 1, nextsortrow, 0, CType(drItem("sorttotalproce"), String))
                    End If

                    Dim itemamount As Decimal = drItem("amount")
                    ' Items without a positive price id contribute only their group code, name and
                    ' total.
                    If itempriceid > 0 Then
                        Dim strvent2 As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), itempriceid, 2)
                        Dim itemFee As ProjFee = ProjFee.GetProjFee(_item.Connection, lngFee)
                        Dim subreporttable As DataTable
                        Dim subreportTje As DataTable
                        ' Fills subreporttable with the price's fee lines by name and total, used
                        ' by the name lookups below.
                        itemFee.GetReportPriceFee(itempriceid, subreporttable, subreportTje, Nothing)
                        ' Stops before the last entry, so 合计 is never computed from items.
                        For n As Integer = 1 To column.Length - 2
                            Dim FeeValue As Double = 0
                            ' Each value is rounded to two decimals by Format and read back as a
                            ' number; negatives are clamped to 0.
                            If column(n) = "一类费" Then
                                FeeValue = Format(t_Fl * itemamount / unitnum, "0.00")
                                If FeeValue < 0 Then
                                    FeeValue = 0
                                End If
                            ElseIf column(n) = "二类费" Then
                                ' 二类费 is the matched fee line minus 一类费, and also minus 三类费 when
                                ' 三类费 follows; each part is rounded before subtracting. With total
                                ' 100, 一类费 30, 三类费 20, amount 2 and divisor 10, this gives 20.00 -
                                ' 10.00 = 10.00.
                                If column(n + 1) = "三类费" Then
                                    Dim resDataSet1 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & itempriceid & ",3").Tables(0)
                                    If resDataSet1.Rows(0)(0) IsNot DBNull.Value Then
                                        ' t_total is set only here, so 三类费 below gets a value only
                                        ' when 二类费 directly precedes it in the list; otherwise it
                                        ' stays 0.
                                        t_total = CDbl(resDataSet1.Rows(0)(0) & "")
                                    End If
                                    For Each dr1 As DataRow In subreporttable.Rows
                                        If dr1("name") = t_name Then
                                            FeeValue = Format(dr1("total") * itemamount / unitnum, "0.00") - Format((t_Fl + t_total) * itemamount / unitnum, "0.00")
                                            If FeeValue < 0 Then
                                                FeeValue = 0
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    For Each dr1 As DataRow In subreporttable.Rows
                                        If dr1("name") = t_name Then
                                            FeeValue = Format(dr1("total") * itemamount / unitnum, "0.00") - Format(t_Fl * itemamount / unitnum, "0.00")

                                            If FeeValue < 0 Then
                                                FeeValue = 0
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            ElseIf column(n) = "三类费" Then
                                ' Writes the mode-3 figure, but only when the fee line named by
                                ' mode 1 exists in the breakdown.
                                For Each dr1 As DataRow In subreporttable.Rows
                                    If dr1("name") = t_name Then
                                        FeeValue = Format(t_total * itemamount / unitnum, "0.00")
                                        If FeeValue < 0 Then
                                            FeeValue = 0
                                        End If
                                        Exit For
                                    End If
                                Next
                            ElseIf column(n) = "主要材料" Then
                                ' The query text comes from a resource format filled with the
                                ' price id and 2; its first table gives 主要材料 and its second gives
                                ' 甲供材料.
                                Dim subDataset3 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strvent2).Tables(0)
                                Dim tmptotal As Decimal = 0
                                If subDataset3.Rows.Count > 0 Then
                                    If subDataset3.Rows(0)(0) IsNot DBNull.Value Then
                                        tmptotal = subDataset3.Rows(0)(0)
                                    End If
                                    FeeValue = Format((tmptotal * itemamount) / unitnum, "0.00")
                                End If
                            ElseIf column(n) = "甲供材料" Then
                                ' Runs the same query again and takes the second result table.
                                Dim subDataset3 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strvent2).Tables(1)
                                Dim tmptotal As Decimal = 0
                                If subDataset3.Rows.Count > 0 Then
                                    If subDataset3.Rows(0)(0) IsNot DBNull.Value Then
                                        tmptotal = subDataset3.Rows(0)(0)
                                    End If
                                    FeeValue = Format((tmptotal * itemamount) / unitnum, "0.00")
                                End If
                            Else
                                ' Any other column name is looked up directly among the fee lines;
                                ' no match leaves 0.
                                For Each drItem2 As DataRow In subreporttable.Rows
                                    If drItem2("name") = column(n) Then
                                        FeeValue = Format((drItem2("total") / unitnum) * itemamount, "0.00")
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Adds to what the group row already holds, so the cell ends as the
                            ' sum over the group's items; zero values skip the write.
                            If FeeValue <> 0 Then
                                Dim TmpValue As Double = .GetCellDouble(n + 2, nextsortrow, 0)
                                .SetCellDouble(n + 2, nextsortrow, 0, FeeValue + TmpValue)
                            End If
                        Next
                    End If
                Next
                '最后填写表的页尾标志
                .PrintSetBottomTitle(.GetRows(i) - (lastRow - firstRow + 1), .GetRows(i) - 1)
            End With
        Catch ex As Exception
            ' Any exception during filling ends here with a general message, and the sheet keeps
            ' whatever was written before it.
            MessageBox.Show("报表生成过程中出现了错误（部分单价没有选择取费），请检查后重新运行！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        ' Reached both after normal completion and after a caught error.
        pbform.Close()
        pbform = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Always True, marking this report as needing a format option.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the setup dialog seeded with the stored option and saves its result; it returns True
    ''' whatever the user does in the dialog.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        '打开设置窗口，把LoadOption中的内容传进去，把返回的内容SaveOption进去，如果取消返回False
        Dim dlg As New frmReportSubentrySum
        Dim format As Object = LoadOption()
        With dlg
            .strSetup = CType(format, String)
            .intLx = 2
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            Dim ss As String = .strSetup
            ' Skips rewriting an unchanged option; when none was stored, even a Nothing result is
            ' saved.
            If format Is Nothing OrElse Not (format.Equals(ss)) Then
                SaveOption(ss)
            End If
            Return True
        End With
    End Function


End Class
