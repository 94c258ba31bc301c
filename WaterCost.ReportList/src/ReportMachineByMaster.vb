' Fills a Cell control sheet with a cost summary of machines that are used by project ration or
' semi-ration details and whose memo carries a braced tag. It writes one row per machine and one
' column per cost detail. WriteWorkSheet needs the saved Optype option, so it runs SetReportFormat
' first when none exists. It then queries the machines and the detail list, widens the template,
' and writes each machine's details, sum and price. SetReportFormat edits Optype in frmMachineList
' and saves it only when it changes.
Imports WaterCost.Module
Imports WaterCost.Win
Imports WaterCost.Report

Public Class ReportMachineByMaster
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-14、招标人提供施工机械台时(班)费汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_招标人提供施工机械台时(班)费汇总表.cll"

        End Get
    End Property

    ''' <summary>
    ''' Returns True when the sheet was filled, or False after an error box for an exception raised
    ''' inside the Try.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim clBTitleBegin, clBTitleEnd, clMainTitleEnd, clFoot As Integer
        Dim nHead() As Integer
        Dim pageIndex, rowCount, dataBeginCol, dataBeginRow As Integer
        Dim pa5() As String
        Dim sql As String
        Dim tableData0, tableOneTotol As DataTable
        Dim Onofresble As Boolean = False
        ' With no stored option the format dialog runs first; the DirectCast below needs the
        ' stored object to be a boxed Integer.
        Dim obj As Object = LoadOption()
        If obj Is Nothing Then
            SetReportFormat()
            obj = LoadOption()
        End If

        ' Optype picks the per-machine detail query: 1 and 2 use stored procedures and 3 uses the
        ' A, B and C totals of PriceMachine. It is also the argument of the detail-list procedure.
        Dim Optype As Integer = DirectCast(obj, Integer)


        Dim pb As frmReportPB

        ' Keeps machines used by ration details with an empty team, or a non-empty team and
        ' calstate 1, excluding symbol 4, or used by any semi-ration detail. The listed units are
        ' dropped and the memo must hold the tag.
        sql = "select * from dbo.PriceMachine 	where " & _
        " (machinecode in(select distinct gljcode from dbo.ProjRationDetail " & _
        " where  (   team='' " & _
        " or  ( team<>''   " & _
        " and calstate=1 ) ) and symbol<>4   ) or 	machinecode in(select distinct gljcode from dbo.ProjSemiRationDetail)   )  and unit not in('%','元') " & _
        "and memo like '%{招标人提供机械}%'"
        tableData0 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        sql = "exec PR_Report_PriceMachineSelectDistinctDetail " & Optype
        tableOneTotol = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        Dim ThreeFee As Boolean = False
        For kk As Integer = 0 To tableData0.Rows.Count - 1
            If CDec(tableData0.Rows(kk).Item("PthirdFee")) <> 0D Then
                ThreeFee = True
                Exit For
            End If
        Next

        ' In modes 1 and 2, a machine with a non-zero PthirdFee adds a J3fee column with sort 40,
        ' which later receives each such machine's ThreeTotol.
        If Optype < 3 Then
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

        End If


        pb = New frmReportPB
        pb.Show()
        Try
            With cell
                Dim sheetIndex As Integer = beginSheetIndex
                Dim rowIndex As Integer = 1

                .PrintGetBottomTitle(clBTitleBegin, clBTitleEnd)
                .SetCurSheet(0)

                ReportGetTableProperty(cell, sheetIndex, dataBeginCol, dataBeginRow, clMainTitleEnd, rowCount, pa5, nHead, True)
                ' pageIndex is still 0, so these bounds reduce to 1, rowCount, rowCount +
                ' dataBeginRow and dataBeginCol.
                ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, (pageIndex) * dataBeginCol + 1, pageIndex * dataBeginCol + rowCount, pageIndex * dataBeginCol + rowCount + dataBeginRow, (pageIndex + 1) * dataBeginCol)


                ' ThreeFeeIndex is the first column with sort 40 or more; the J3fee row guarantees
                ' one whenever a machine has a third fee in modes 1 and 2.
                Dim ThreeFeeIndex As Integer = 0
                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    Dim sort As Integer = tableOneTotol.Rows(i).Item("sort")
                    If sort >= 40 Then
                        ThreeFeeIndex = i
                        Exit For
                    End If
                Next

                ' Detail columns start at 6 and the template holds three. With 5 details, 2
                ' columns are inserted, the details fill columns 6 to 10, the sum goes to 5 + 6 =
                ' 11, and clMainTitleEnd = 7 + 5 + 1 = 13 puts the price in column 12.
                .InsertCol(7, Math.Max(tableOneTotol.Rows.Count - 3, 0), 0)
                clMainTitleEnd = 7 + Math.Max(tableOneTotol.Rows.Count, 3) + 1


                For i As Integer = 0 To tableOneTotol.Rows.Count - 1
                    .SetCellString(i + 6, rowCount - 1, 0, tableOneTotol.Rows(i).Item("name"))
                Next

                .ClearArea(1, rowCount, 1, rowCount + dataBeginRow, 0, 1)

                Dim reportPages As Integer = 1
                Dim ReportRow As Integer = 1
                ReportCopySameSheet(cell, sheetIndex, tableData0, dataBeginCol, dataBeginRow, clMainTitleEnd, reportPages)

                pb.setPB(tableData0.Rows.Count, 0, ReportName)

                Dim reportCol As Integer = rowCount
                Dim ReportIndex As Integer = 0
                ' _sumRowIndex stays -1 until a detail code equals a machine code in arrList, then
                ' keeps that column index across machines. It gates column 5 and decides which
                ' column is hidden at the end.
                Dim _sumRowIndex As Integer = -1
                Dim arrList As New ArrayList
                ' Machine codes whose memo carries a second braced tag; a detail with such a code
                ' is shown in column 5 and left out of the sum.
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
                    If Optype = 1 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAll '" & MachineCode.Replace("'", "''") & "'"
                    ElseIf Optype = 2 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial '" & MachineCode.Replace("'", "''") & "'"
                    ElseIf Optype = 3 Then
                        sql = " select 'A' as  detailCode ,   onetotol as total from PriceMachine where MachineCode=  '" & MachineCode.Replace("'", "''") & "'" _
                        & " union" _
                        & " select 'B' as  detailCode ,   twototol as total from PriceMachine where MachineCode=  '" & MachineCode.Replace("'", "''") & "'" _
                        & " union" _
                        & " select 'C' as  detailCode , threetotol as total from PriceMachine where MachineCode=  '" & MachineCode.Replace("'", "''") & "'"
                    End If

                    Dim _dataset As DataTable
                    _dataset = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

                    ' When the template's pa5(1) is "[1]", column 1 gets a running number;
                    ' otherwise it gets the code without its first character, so X123 shows as
                    ' 123.
                    If pa5(1) & "" = "[1]" Then
                        cell.SetCellString(1, reportCol, 0, ReportIndex.ToString)
                    Else
                        cell.SetCellString(1, reportCol, 0, Microsoft.VisualBasic.Right(row.Item("machinecode"), Len(row.Item("machinecode")) - 1))
                    End If
                    cell.SetCellString(2, reportCol, 0, row.Item("GGName"))
                    cell.SetCellString(3, reportCol, 0, row.Item("GGNumberName"))
                    cell.SetCellString(4, reportCol, 0, row.Item("unit"))
                    cell.SetCellDouble(clMainTitleEnd - 1, reportCol, 0, Format(row.Item("price"), ".00"))

                    Dim oneTotol As Double = 0D
                    Dim twoTotol As Double = 0D
                    For c As Integer = 0 To tableOneTotol.Rows.Count - 1
                        Dim code As String = tableOneTotol.Rows(c).Item("code")
                        If ThreeFeeArray = True AndAlso code = "J3fee" And Optype < 3 Then
                            cell.SetCellDouble(c + 6, reportCol, 0, Format(row.Item("ThreeTotol"), "0.00"))
                            twoTotol += row.Item("ThreeTotol")
                        End If
                        ' Only a single matching detail row is used; zero or several matches leave
                        ' the cell empty and add nothing.
                        _dataset.DefaultView.RowFilter = "detailCode = '" & code & "'"

                        If _dataset.DefaultView.Count = 1 Then
                            If arrList.Contains(code) Then
                                _sumRowIndex = c
                                oneTotol = _dataset.DefaultView(0).Item("total")
                            End If
                            Dim total As Double = _dataset.DefaultView(0).Item("total")
                            ' For a third-fee machine in modes 1 and 2, columns from ThreeFeeIndex
                            ' on are zeroed, so they show only what the J3fee step wrote.
                            If ThreeFeeArray = True And Optype < 3 Then
                                If c >= ThreeFeeIndex Then
                                    total = 0D
                                End If
                            End If
                            If total > 0 Then
                                cell.SetCellDouble((c) + 6, reportCol, 0, Format(total, "0.00"))
                                twoTotol += total
                            End If
                        End If

                    Next
                    ' Example: details 10, 20 and 5, where 20 has an arrList code, give 35 - 20 =
                    ' 15 in the sum column and 20 in column 5.
                    twoTotol -= oneTotol
                    cell.SetCellDouble(Math.Max(tableOneTotol.Rows.Count, 3) + 6, reportCol, 0, Format(twoTotol, "0.00"))
                    If _sumRowIndex <> -1 Then
                        If oneTotol > 0 Then
                            cell.SetCellDouble(5, reportCol, 0, Format(oneTotol, "0.00"))
                        End If
                    End If
                    ' The next machine writes to whatever row ReportGetCurRow leaves in reportCol.
                    ReportGetCurRow(ReportRow, reportCol, clFoot, dataBeginCol, dataBeginRow, rowCount)
                Next
                If _sumRowIndex <> -1 Then
                    .SetColHidden(_sumRowIndex + 6, _sumRowIndex + 6)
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

        pb.Close()
        pb = Nothing

        Return Onofresble
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reads the stored Optype, falling back to 1 when the cast throws, and lets frmMachineList
    ''' edit it through ilx.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = LoadOption()
        Dim Optype As Integer
        Try
            Optype = DirectCast(obj, Integer)
        Catch ex As Exception
            Optype = 1
        End Try

        Dim frm As New frmMachineList
        With frm
            .ilx = Optype
            .loadfrm()
            .ShowDialog()
            Optype = .ilx
        End With

        ' Equals compares the boxed Integer by value, so a stored 2 left at 2 returns False
        ' without saving; a missing or changed value is saved.
        If obj Is Nothing OrElse Not obj.Equals(Optype) Then
            SaveOption(Optype)
            Return True
        End If
        Return False
    End Function
End Class
