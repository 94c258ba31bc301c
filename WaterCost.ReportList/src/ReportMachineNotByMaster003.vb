' Fills a Cell control sheet with a cost summary of every machine used by project ration or
' semi-ration details, one row per machine, with the detail columns split into two groups. Details
' before LastCode are written individually in hidden columns and summed into one column. Each
' later detail gets a total column and an amount column, one of which the stored Option1 hides,
' and those totals form a subtotal. WriteWorkSheet needs the stored MachineListDetail option and
' runs SetReportFormat first when none exists. SetReportFormat edits Option1 through
' frmMachineListDetail.
Imports WaterCost.Module
Imports WaterCost.Win
Imports WaterCost.Report

Public Class ReportMachineNotByMaster003
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-15-3、施工机械台时(班)费汇总表(格式1)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_施工机械台时(班)费汇总表(格式1).cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the sheet was filled, or False after the error box for an exception inside
    ''' the inner Try.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim clBTitleBegin, clBTitleEnd, clMainTitleEnd, clFoot As Integer
        Dim nHead() As Integer
        Dim pageIndex, rowCount, dataBeginCol, dataBeginRow As Integer
        Dim pa5() As String
        Dim sql As String
        Dim tableData0, tableOneTotol As DataTable
        Dim Onofresble As Boolean = False
        Dim reportBeginRow As Integer = 1
        Dim FillWorkLoad As Boolean = False
        Dim myobj As Object
        myobj = LoadOption()
        If myobj Is Nothing Then
            SetReportFormat()
            myobj = LoadOption()
        End If

        ' FillWorkLoad is Option1: when True, each later detail keeps its amount column visible
        ' and hides its total column; when False, the reverse.
        FillWorkLoad = CType(myobj, WaterCost.ReportOption.MachineListDetail).Option1

        Dim pb As frmReportPB
        pb = New frmReportPB
        pb.Show()
        ' The outer Try has no Catch, so a failing query or cast before the inner Try propagates
        ' to the caller. Its Finally still closes the progress form.
        Try

        ' Same machine filter as ReportMachineByMaster, without its memo condition.
        sql = "select * from dbo.PriceMachine 	where " & _
        " (machinecode in(select distinct gljcode from dbo.ProjRationDetail " & _
        " where  (   team='' " & _
        " or  ( team<>''   " & _
        " and calstate=1 ) ) and symbol<>4   ) or 	machinecode in(select distinct gljcode from dbo.ProjSemiRationDetail)   )  and unit not in('%','元') "
        tableData0 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        ' reportBeginRow is still 1 here, so the detail-list procedure always gets the argument 1.
        sql = "exec PR_Report_PriceMachineSelectDistinctDetail " & reportBeginRow
        tableOneTotol = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        Dim ThreeFee As Boolean = False
        For kk As Integer = 0 To tableData0.Rows.Count - 1
            If CDec(tableData0.Rows(kk).Item("PthirdFee")) <> 0D Then
                ThreeFee = True
                Exit For
            End If
        Next
        ' Any machine with a non-zero PthirdFee appends a J3fee column with sort 40, which is
        ' filled later from ThreeTotol.
        If ThreeFee = True Then
            Dim row As DataRow
            row = tableOneTotol.NewRow
            row.Item("code") = "J3fee"
            row.Item("Name") = "三类费用"
            row.Item("price") = 1
            row.Item("unit") = "元"
            row.Item("sort") = 40
            tableOneTotol.Rows.Add(row)
        End If
        Try
            With cell
                Dim sheetIndex As Integer = beginSheetIndex
                Dim rowIndex As Integer = 1

                .PrintGetBottomTitle(clBTitleBegin, clBTitleEnd)
                .SetCurSheet(0)

                ReportGetTableProperty(cell, sheetIndex, dataBeginCol, dataBeginRow, clMainTitleEnd, rowCount, pa5, nHead, True)
                ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, (pageIndex) * dataBeginCol + 1, pageIndex * dataBeginCol + rowCount, pageIndex * dataBeginCol + rowCount + dataBeginRow, (pageIndex + 1) * dataBeginCol)

                ' LastCode is the index of the first detail whose sort is not 10, and it splits
                ' the details into the hidden summed group and the paired group. It stays 0 when
                ' every detail has sort 10, which leaves the first group empty.
                Dim LastCode As Integer = 0
                Dim ThreeFeeIndex As Integer = 0
                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    Dim sort As Integer = tableOneTotol.Rows(i).Item("sort")
                    If sort <> 10 Then
                        LastCode = i
                        Exit For
                    End If
                Next
                ' ThreeFeeIndex is the first detail with sort 40 or more, so it lies at or before
                ' the J3fee row when that row was added.
                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    Dim sort As Integer = tableOneTotol.Rows(i).Item("sort")
                    If sort >= 40 Then
                        ThreeFeeIndex = i
                        Exit For
                    End If
                Next
                ' Each detail takes two columns from column 6. With 4 details and LastCode 2, the
                ' first group uses columns 6 to 9 and its sum sits at 10. The later details take
                ' pairs 11–12 and 13–14, and the subtotal goes to 15. clMainTitleEnd = 7 + 8 + 1 +
                ' 2 = 18 puts the price at 16 and price minus LimitPrice at 17.
                .InsertCol(7, tableOneTotol.Rows.Count * 2, 0)
                clMainTitleEnd = 7 + tableOneTotol.Rows.Count * 2 + 1 + 2


                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    If i < LastCode Then
                        .SetCellString(i * 2 + 6, rowCount - 2, 0, tableOneTotol.Rows(i).Item("name"))
                    Else
                        ' Later details get their name and unit above both columns of their pair
                        ' and, one row lower, their price rounded to four places.
                        .SetCellString(i * 2 + 6 + 1, rowCount - 2, 0, tableOneTotol.Rows(i).Item("name") & "(" & tableOneTotol.Rows(i).Item("unit") & ")")
                        .SetCellString(i * 2 + 6 + 2, rowCount - 2, 0, tableOneTotol.Rows(i).Item("name") & "(" & tableOneTotol.Rows(i).Item("unit") & ")")
                        .SetCellString(i * 2 + 6 + 1, rowCount - 1, 0, WinUtility.RoundEx(tableOneTotol.Rows(i).Item("price"), 4))
                        .SetCellString(i * 2 + 6 + 2, rowCount - 1, 0, WinUtility.RoundEx(tableOneTotol.Rows(i).Item("price"), 4))
                    End If

                Next

                .SetCellString(tableOneTotol.Rows.Count * 2 + 6 + 1, rowCount - 2, 0, "小计")

                ' Row rowCount - 3 labels the first-group sum column and the start of the later
                ' group. The merges extend the sum label downward and the later label across to
                ' the subtotal.
                .SetCellString(LastCode * 2 + 6, rowCount - 3, 0, "一类费用")
                .SetCellString(LastCode * 2 + 6 + 1, rowCount - 3, 0, "二类费用")

                .MergeCells(LastCode * 2 + 6, rowCount - 3, LastCode * 2 + 6, rowCount - 1)

                .MergeCells(tableOneTotol.Rows.Count * 2 + 6 + 1, rowCount - 2, tableOneTotol.Rows.Count * 2 + 6 + 1, rowCount - 1)

                ' The first-group columns are hidden, leaving only their sum visible.
                If LastCode > 0 Then
                    .SetColHidden(6, LastCode * 2 + 6 - 1)
                End If

                .MergeCells(LastCode * 2 + 6 + 1, rowCount - 3, tableOneTotol.Rows.Count * 2 + 6 + 1, rowCount - 3)

                .ClearArea(1, rowCount, 1, rowCount + dataBeginRow, 0, 1)

                Dim reportPages As Integer = 1
                Dim ReportRow As Integer = 1
                ReportCopySameSheet(cell, sheetIndex, tableData0, dataBeginCol, dataBeginRow, clMainTitleEnd, reportPages)

                pb.setPB(tableData0.Rows.Count, 0, ReportName)

                Dim reportCol As Integer = rowCount
                Dim ReportIndex As Integer = 0
                Dim _sumRowIndex As Integer = -1
                Dim arrList As New ArrayList
                Dim dttmp As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "SELECT machinecode from PriceMachine where memo like '%{招标人收取的折旧费}%'").Tables(0)

                For rownum As Integer = 0 To dttmp.Rows.Count - 1
                    arrList.Add(dttmp.Rows(rownum)("machinecode"))
                Next

                For Each row As DataRow In tableData0.Rows
                    If pb.PBAdd(1) Then Exit For
                    ReportIndex += 1
                    Dim MachineCode As String = row.Item("MachineCode")
                    Dim ThreeFeeArray As Boolean = False '新增
                    If CDbl(row.Item("PthirdFee")) <> 0 Then
                        ThreeFeeArray = True
                    End If
                    ' The detail query comes from the Report_MachineDetail resource with the
                    ' quoted machine code; its first table must supply detailCode, total and
                    ' amount.
                    sql = String.Format(Resource.Items("Report_MachineDetail"), MachineCode.Replace("'", "''"))
                    Dim _dataset As DataSet
                    _dataset = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql)

                    If pa5(1) & "" = "[1]" Then
                        cell.SetCellString(1, reportCol, 0, ReportIndex.ToString)
                    Else
                        cell.SetCellString(1, reportCol, 0, Microsoft.VisualBasic.Right(row.Item("machinecode"), Len(row.Item("machinecode")) - 1))
                    End If
                    cell.SetCellString(2, reportCol, 0, row.Item("GGName"))
                    cell.SetCellString(3, reportCol, 0, row.Item("GGNumberName"))
                    cell.SetCellString(4, reportCol, 0, row.Item("unit"))
                    ' clMainTitleEnd - 2 holds the price and clMainTitleEnd - 1 holds the price
                    ' minus LimitPrice.
                    cell.SetCellDouble(clMainTitleEnd - 2, reportCol, 0, Format(row.Item("price"), ".00"))
                    cell.SetCellDouble(clMainTitleEnd - 1, reportCol, 0, Format(row.Item("price") - row.Item("LimitPrice"), ".00"))

                    ' Here oneTotol accumulates the later group plus ThreeTotol into the subtotal,
                    ' and twoTotol accumulates the first group into the sum column.
                    Dim oneTotol As Double = 0D
                    Dim twoTotol As Double = 0D
                    Dim ChangeThreeFee As Boolean = False
                    For c As Integer = 0 To tableOneTotol.Rows.Count - 1
                        Dim code As String = tableOneTotol.Rows(c).Item("code")
                        ' Both columns of the J3fee pair show the machine's ThreeTotol, which also
                        ' enters the subtotal.
                        If ThreeFeeArray = True AndAlso code = "J3fee" Then
                            cell.SetCellDouble(c * 2 + 6 + 1, reportCol, 0, Format(row.Item("ThreeTotol"), "0.00"))
                            cell.SetCellDouble(c * 2 + 6 + 2, reportCol, 0, Format(row.Item("ThreeTotol"), "0.00"))
                            oneTotol += row.Item("ThreeTotol")
                        End If
                        _dataset.Tables(0).DefaultView.RowFilter = "detailCode = '" & code & "'"

                        If _dataset.Tables(0).DefaultView.Count = 1 Then
                            Dim total As Double = _dataset.Tables(0).DefaultView(0).Item("total")
                            Dim amount As Double = _dataset.Tables(0).DefaultView(0).Item("amount")

                            ' For a third-fee machine, later-group totals and amounts from
                            ' ThreeFeeIndex on are zeroed.
                            If c >= LastCode Then
                                If ThreeFeeArray = True AndAlso c >= ThreeFeeIndex Then
                                    total = 0D
                                    amount = 0D
                                End If
                                If total > 0D Then
                                    cell.SetCellDouble((c) * 2 + 6 + 1, reportCol, 0, Format(total, "0.00"))
                                End If
                                ' The amount is written even when it is zero, while totals appear
                                ' only when positive; every total enters its sum whatever its
                                ' sign.
                                cell.SetCellDouble((c) * 2 + 6 + 2, reportCol, 0, Format(amount, "0.00"))
                                oneTotol += total
                            Else
                                If total > 0D Then
                                    cell.SetCellDouble((c) * 2 + 6, reportCol, 0, Format(total, "0.00"))
                                End If
                                twoTotol += total
                            End If
                        End If

                    Next
                    cell.SetCellDouble(LastCode * 2 + 6, reportCol, 0, Format(twoTotol, "0.00"))
                    cell.SetCellDouble(tableOneTotol.Rows.Count * 2 + 6 + 1, reportCol, 0, Format(oneTotol, "0.00"))
                    ReportGetCurRow(ReportRow, reportCol, clFoot, dataBeginCol, dataBeginRow, rowCount)

                Next

                ' The second column of each first-group detail is hidden. For later details,
                ' FillWorkLoad hides the total column and keeps the amount; otherwise the amount
                ' column is hidden.
                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    If i < LastCode Then
                        .SetColHidden(i * 2 + 6 + 1, i * 2 + 6 + 1)
                    Else
                        If FillWorkLoad Then
                            .SetColHidden(i * 2 + 6 + 1, i * 2 + 6 + 1)
                        Else
                            .SetColHidden(i * 2 + 6 + 2, i * 2 + 6 + 2)
                        End If
                    End If
                Next
                ' Without LimitMaterialPrice on the project, the price column is hidden and only
                ' the price minus LimitPrice column stays.
                If Not _item.TheProperty.LimitMaterialPrice Then
                    .SetColHidden(clMainTitleEnd - 2, clMainTitleEnd - 2)
                End If
                ReportFillHeadAndBootom(_item, cell, sheetIndex, tableData0, dataBeginCol, dataBeginRow, clMainTitleEnd, reportPages, clBTitleEnd, clBTitleBegin, rowCount, False)
                .SetTopRow(1)
            End With
            Onofresble = True
        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "提示信息")
            Onofresble = False
        Finally
        End Try

        Finally
            pb.Close()
            pb = Nothing
        End Try

        Return Onofresble
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows frmMachineListDetail with NotShow preset from the stored Option1, or False when
    ''' nothing is stored, then builds a new MachineListDetail from the dialog's NotShow.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim myobj As Object
        Dim newobj As Object

        Try
            myobj = LoadOption()
            Dim frm As New frmMachineListDetail
            With frm
                If myobj Is Nothing Then
                    .NotShow = False
                Else
                    Dim _temp As WaterCost.ReportOption.MachineListDetail
                    _temp = CType(myobj, WaterCost.ReportOption.MachineListDetail)
                    .NotShow = _temp.Option1
                End If
                .ShowDialog()
                Dim opt As WaterCost.ReportOption.MachineListDetail
                opt = New WaterCost.ReportOption.MachineListDetail
                opt.Option1 = .NotShow
                newobj = opt
            End With
            ' Saves and returns True when nothing was stored or Equals reports a difference;
            ' otherwise, and after any exception, the function returns the default False.
            If myobj Is Nothing OrElse Not myobj.Equals(newobj) Then
                SaveOption(newobj)
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function
End Class
