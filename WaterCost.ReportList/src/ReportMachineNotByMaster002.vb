' Builds the machine cost summary: one row per machine used by the project, with columns created
' at run time for each cost component returned by PR_Report_PriceMachineSelectDistinctDetail.
' Components with sort 10 form a first group shown as one amount column each. The remaining
' components get a quantity column and an amount column, and each group closes with a subtotal
' column. The header is widened and labelled first, then ReportCopySameSheet lays out the body.
' Next, each machine's details are queried and placed while a frmReportPB window tracks progress
' and can stop the loop. Header and footer text is filled last.
Imports System.Data.SqlClient
Imports WaterCost.Report
Imports WaterCost.Module

Public Class ReportMachineNotByMaster002
    Inherits ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-15-2、施工机械台时(班)费汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_施工机械台时(班)费汇总表.cll"
        End Get
    End Property

    '区分多个sheet的输出

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        Dim myCurLine As Integer = 1

        Dim bRet As Boolean
        Dim strSQL As String

        '"symbol=4"为删除标记
        strSQL = "select * from dbo.PriceMachine " _
               & "	where  (machinecode in(select distinct gljcode from dbo.ProjRationDetail  where  " _
               & "(   team=''  or  ( team<>''    and calstate=1 ) ) and symbol<>4   ) or "
        ' A machine qualifies when its code appears in a ration detail row that is either not
        ' team-based or team-based with calstate 1, and is not marked deleted. It also qualifies
        ' when its code appears in any semi-ration detail row. Machines priced in % or 元 are
        ' excluded either way.
        strSQL += "	machinecode in(select distinct gljcode from dbo.ProjSemiRationDetail)   )  and unit not in('%','元')  "

        Dim dtAllData As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)

        strSQL = "exec PR_Report_PriceMachineSelectDistinctDetail " & myCurLine
        ' Each returned row becomes a column slot; its code, Name, price, unit and sort fields are
        ' read below.
        Dim dtDistinctDetail As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)
        '判断是否存在三类费用
        Dim bThreeFee As Boolean = False
        Dim i As Integer
        ' Stops at the first machine with a nonzero PthirdFee, since one is enough to add the
        ' extra component.
        For i = 0 To dtAllData.Rows.Count - 1
            If CDec(dtAllData.Rows(i).Item("PthirdFee")) <> 0 Then
                bThreeFee = True
                Exit For
            End If
        Next

        If bThreeFee Then
            ' The synthetic J3fee component is appended last with sort 40, so it falls into the
            ' third range found below. Its values come from each machine's ThreeTotol rather than
            ' from a detail lookup.
            Dim row As DataRow = dtDistinctDetail.NewRow()
            row.Item("code") = "J3fee"
            row.Item("Name") = "三类费用"
            row.Item("price") = 1
            row.Item("unit") = "元"
            row.Item("sort") = 40
            dtDistinctDetail.Rows.Add(row)
        End If


        Dim frm As New frmReportPB
        frm.Show()
        Try
            With cell
                Dim retValue As Boolean

                Dim beginTitleRowIndex As Integer
                Dim endTitleRowIndex As Integer
                ' The bottom title row range is read now and passed to ReportFillHeadAndBootom at
                ' the end.
                .PrintGetBottomTitle(beginTitleRowIndex, endTitleRowIndex)

                .SetCurSheet(0)

                Dim sheetNum As Integer
                Dim numRowCnt As Integer
                Dim numColCnt As Integer
                Dim maxColIndex As Integer
                Dim beginPrintLine As Integer  '表头最后有一行
                Dim headCols() As String
                Dim bodyCols() As Integer
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, numRowCnt, numColCnt, maxColIndex, beginPrintLine, headCols, bodyCols, True)
                ' sheetNum is 0 here, so these bounds cover the first page: rows 1,
                ' beginPrintLine, beginPrintLine + numColCnt and numRowCnt.
                ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, Nothing, sheetNum * numRowCnt + 1, sheetNum * numRowCnt + beginPrintLine, sheetNum * numRowCnt + beginPrintLine + numColCnt, (sheetNum + 1) * numRowCnt)

                Dim iPos1 As Integer = 0
                Dim iPos2 As Integer = 0
                ' iPos2 is the index of the first component whose sort is not 10, and every index
                ' below it is treated as the first group. This assumes the sort 10 rows come
                ' first; iPos2 stays 0 when no such row exists.
                For iPos1 = 0 To dtDistinctDetail.Rows.Count - 1
                    Dim Sort As Integer = dtDistinctDetail.Rows(iPos1).Item("sort")
                    If Sort <> 10 Then
                        iPos2 = iPos1
                        Exit For
                    End If
                Next
                Dim iPos3 As Integer = 0
                ' iPos3 is the index of the first component with sort 40 or more, and it stays 0
                ' if there is none. For machines with a third-class fee, components from iPos3 on
                ' are zeroed in the body loop.
                For iPos1 = 0 To dtDistinctDetail.Rows.Count - 1
                    Dim Sort As Integer = dtDistinctDetail.Rows(iPos1).Item("sort")
                    If Sort >= 40 Then
                        iPos3 = iPos1
                        Exit For
                    End If
                Next

                Dim PList As String = ""
                ' Builds the price note for the header from components outside the first group. A
                ' price of 0.5 with unit kg becomes "Name 0.50元/kg", while units 元 and % are
                ' appended directly. Format with ".00" drops the leading zero, which is restored
                ' here.
                For i = 0 To dtDistinctDetail.Rows.Count - 1
                    Dim Sort As Integer = dtDistinctDetail.Rows(i).Item("sort")
                    If Sort <> 10 Then
                        Dim PriceStr As String = Format(dtDistinctDetail.Rows(i).Item("price"), ".00")
                        If PriceStr.StartsWith(".") Then
                            PriceStr = "0" & PriceStr
                        End If
                        If dtDistinctDetail.Rows(i).Item("unit") = "元" Or dtDistinctDetail.Rows(i).Item("unit") = "%" Then
                            PList += dtDistinctDetail.Rows(i).Item("Name") + " " + PriceStr _
                            + dtDistinctDetail.Rows(i).Item("unit") + ","
                        Else
                            PList += dtDistinctDetail.Rows(i).Item("Name") + " " + PriceStr _
                            + "元/" + dtDistinctDetail.Rows(i).Item("unit") + ","
                        End If
                    End If
                Next
                If PList.EndsWith(",") Then
                    PList = PList.Substring(0, PList.Length - 1)
                End If

                ' Inserting 2n - 2 columns at column 7, for n components, gives every component a
                ' pair of columns. With n = 4, six columns are inserted and maxColIndex becomes
                ' 16.
                .InsertCol(7, dtDistinctDetail.Rows.Count * 2 - 2, 0)
                maxColIndex = 7 + dtDistinctDetail.Rows.Count * 2 + 1
                For i = 0 To maxColIndex
                    For rowIndex As Integer = 0 To beginPrintLine
                        ' Exit For leaves only the row loop, so every column up to maxColIndex is
                        ' still searched for the @PriceList@ marker.
                        If .GetCellString(i, rowIndex, 0).Equals("@PriceList@") Then
                            .SetCellString(i, rowIndex, 0, PList)
                            Exit For
                        End If
                    Next
                Next
                ' A first-group component writes its name in column 2j+6, merged down both header
                ' rows, and uses only that column. Later components use columns 2j+7 and 2j+8
                ' under a merged name, for quantity and amount. With n = 4 and iPos2 = 2, columns
                ' 6 and 8 hold the first group and 10 its subtotal. Columns 11–12 and 13–14 hold
                ' the others, and 15 holds the second subtotal.
                For iPos1 = 0 To dtDistinctDetail.Rows.Count - 1
                    If iPos1 < iPos2 Then
                        .SetCellString(iPos1 * 2 + 6, beginPrintLine - 2, 0, dtDistinctDetail.Rows(iPos1).Item("name"))
                        .MergeCells((iPos1) * 2 + 6, beginPrintLine - 2, (iPos1) * 2 + 6, beginPrintLine - 1)

                    Else
                        .SetCellString(iPos1 * 2 + 6 + 1, beginPrintLine - 2, 0, dtDistinctDetail.Rows(iPos1).Item("name"))
                        .MergeCells(iPos1 * 2 + 6 + 1, beginPrintLine - 2, iPos1 * 2 + 6 + 2, beginPrintLine - 2)
                        .SetCellString(iPos1 * 2 + 6 + 1, beginPrintLine - 1, 0, "数量")
                        .SetCellString(iPos1 * 2 + 6 + 2, beginPrintLine - 1, 0, "合价")
                    End If
                Next
                ' Both subtotal titles span the two header rows; the row above them gets the two
                ' group titles, merged across each group's columns.
                .SetCellString(iPos2 * 2 + 6, beginPrintLine - 2, 0, "小计")
                .SetCellString(dtDistinctDetail.Rows.Count * 2 + 6 + 1, beginPrintLine - 2, 0, "小计")
                .MergeCells(iPos2 * 2 + 6, beginPrintLine - 2, iPos2 * 2 + 6, beginPrintLine - 1)
                .MergeCells(dtDistinctDetail.Rows.Count * 2 + 6 + 1, beginPrintLine - 2, dtDistinctDetail.Rows.Count * 2 + 6 + 1, beginPrintLine - 1)
                .SetCellString(6, beginPrintLine - 3, 0, "一类费用")

                .SetCellString(iPos2 * 2 + 6 + 1, beginPrintLine - 3, 0, "二、三类费用")
                .MergeCells(6, beginPrintLine - 3, iPos2 * 2 + 6, beginPrintLine - 3)

                .MergeCells(iPos2 * 2 + 6 + 1, beginPrintLine - 3, dtDistinctDetail.Rows.Count * 2 + 6 + 1, beginPrintLine - 3)

                .ClearArea(1, beginPrintLine, 1, beginPrintLine + numColCnt, 0, 1)

                Dim curRow As Integer = 1
                Dim pageRow As Integer
                Dim crossRowCnt As Integer = 1
                ' Body rows for every dtAllData machine are laid out before any values are
                ' written.
                ReportCommon.ReportCopySameSheet(cell, beginSheetIndex, dtAllData, numRowCnt, numColCnt, maxColIndex, crossRowCnt)

                frm.setPB(dtAllData.Rows.Count, 0, ReportName)
                Dim curLine As Integer = beginPrintLine
                Dim xuhao As Integer = 0
                Dim curMachCode As String
                Dim itemPos As Integer = -1
                Dim j As Integer
                Dim subTabComboSum As Double

                Dim dtZJStr As DataTable
                dtZJStr = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "SELECT machinecode from PriceMachine where memo like '%{招标人收取的折旧费}%'").Tables(0)
                Dim getTabGLJZJDT As New ArrayList
                For i = 0 To dtZJStr.Rows.Count - 1
                    getTabGLJZJDT.Add(dtZJStr.Rows(i).Item("machinecode"))
                Next


                For Each dr As DataRow In dtAllData.Rows

                    ' PBAdd advances the progress window. A True result ends the loop, leaving
                    ' later machines unwritten while the method still returns True.
                    If frm.PBAdd(1) Then
                        Exit For
                    End If
                    xuhao += 1
                    curMachCode = dr.Item("MachineCode")

                    Dim flag As Boolean = False

                    If CDbl(dr.Item("PthirdFee")) <> 0 Then
                        flag = True
                    End If

                    ' The detail query is a resource template with the machine code substituted
                    ' in.
                    strSQL = String.Format(Resource.Items("Report_MachineDetail"), curMachCode)
                    Dim dsSub As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL)
                    ' Column 1 shows a running number when the template's header there is "[1]";
                    ' otherwise it shows the machine code without its first character.
                    If headCols(1) & "" = "[1]" Then
                        cell.SetCellString(1, curLine, 0, xuhao.ToString)
                    Else
                        cell.SetCellString(1, curLine, 0, Right(dr.Item("machinecode"), Len(dr.Item("machinecode")) - 1))
                    End If
                    cell.SetCellString(2, curLine, 0, dr.Item("Name"))
                    cell.SetCellDouble(3, curLine, 0, Format(dr.Item("price"), ".00"))


                    Dim subMatFeeTotal As Double = 0
                    Dim subCombFeeTotal As Double = 0
                    Dim curJolb As Boolean = False
                    Dim curkey As String
                    For j = 0 To dtDistinctDetail.Rows.Count - 1
                        curkey = dtDistinctDetail.Rows(j).Item("code")
                        ' Only for machines with a nonzero PthirdFee, J3fee gets ThreeTotol in its
                        ' amount column and adds it to the second subtotal.
                        If flag AndAlso curkey = "J3fee" Then
                            cell.SetCellDouble(j * 2 + 6 + 2, curLine, 0, Format(dr.Item("ThreeTotol"), "0.00"))
                            subMatFeeTotal += dr.Item("ThreeTotol")
                        End If
                        dsSub.Tables(0).DefaultView.RowFilter = "detailCode = '" & curkey & "'"
                        ' A component is written only when exactly one detail row matches its
                        ' code; with none or several, its cells stay empty and nothing is summed.
                        If dsSub.Tables(0).DefaultView.Count = 1 Then
                            Dim subTotal As Double = dsSub.Tables(0).DefaultView.Item(0).Item("total")
                            Dim subAmount As Double = dsSub.Tables(0).DefaultView.Item(0).Item("amount")
                            If j >= iPos2 Then
                                ' These components keep their quantity cell, written as 0, and add
                                ' nothing to the subtotal, so ThreeTotol stands in for them.
                                If flag AndAlso j >= iPos3 Then
                                    subTotal = 0
                                    subAmount = 0
                                End If

                                ' An amount of zero or less leaves the amount cell blank, but the
                                ' quantity is always written and the amount is still summed.
                                If subTotal > 0 Then
                                    cell.SetCellDouble(j * 2 + 6 + 2, curLine, 0, Format(subTotal, "0.00"))
                                End If
                                cell.SetCellDouble(j * 2 + 6 + 1, curLine, 0, Format(subAmount, "0.00"))
                                subMatFeeTotal += subTotal
                            Else
                                If subTotal > 0 Then
                                    cell.SetCellDouble(j * 2 + 6, curLine, 0, Format(subTotal, "0.00"))
                                End If
                                subCombFeeTotal += subTotal
                            End If
                        End If
                    Next j

                    ' Both subtotals are written even when they are zero.
                    cell.SetCellDouble(iPos2 * 2 + 6, curLine, 0, Format(subCombFeeTotal, "0.00"))
                    cell.SetCellDouble(dtDistinctDetail.Rows.Count * 2 + 6 + 1, curLine, 0, Format(subMatFeeTotal, "0.00"))


                    ReportCommon.ReportGetCurRow(curRow, curLine, pageRow, numRowCnt, numColCnt, beginPrintLine)

                Next
                ' The unused second column of each first-group pair is hidden, so those components
                ' show a single column.
                For j = 0 To dtDistinctDetail.Rows.Count - 1
                    If j < iPos2 Then
                        cell.SetColHidden(j * 2 + 6 + 1, j * 2 + 6 + 1)
                    End If
                Next
                ' With LimitMaterialPrice off, column maxColIndex - 2 is hidden as well.
                If _item.TheProperty.LimitMaterialPrice = False Then
                    cell.SetColHidden(maxColIndex - 2, maxColIndex - 2)
                End If

                ' Header and footer content is filled after the body, using the title row range
                ' read at the start.
                ReportCommon.ReportFillHeadAndBootom(_item, cell, beginSheetIndex, dtAllData, numRowCnt, numColCnt, maxColIndex, crossRowCnt, endTitleRowIndex, beginTitleRowIndex, beginPrintLine, False)
                .SetTopRow(1)
            End With

            ' Errors surface through the message box and return False.
            bRet = True
        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information, "提示信息")
            bRet = False
        Finally

        End Try
        ' The progress window is closed on both the success and the error path.
        frm.Close()
        frm = Nothing
        Return bRet
    End Function 'WriteWorkSheet


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns True without prompting; NeedSetFormat is False, so this report keeps no option.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function


End Class
