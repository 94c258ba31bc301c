' Builds the unit price analysis sheet in the AxCell control. WriteWorkSheet reads an
' "@"-separated option string and asks the user for a table and sort through frmTableSortSel, then
' runs PR_Report_ProjPrice. For each returned item it copies a blank page, fills its header and
' footer, writes fee lines and their resource detail lines into the page body, and places the
' total and unit-price rows. Body lines go through FillCellData, and InsertCopy appends a
' continuation page once the body is full. SetReportFormat loads the same option string into the
' options dialog and saves what comes back.
Imports WaterCost.Module
Imports System.Data.SqlClient
Imports AxCELL50Lib
Imports C1.Win.C1FlexGrid
Imports WaterCost.Report
Imports System.Windows.Forms


''' <summary>
''' Report class supplying template, titles and sheet-writing logic to ReportBase; the dtMemo cache
''' is the only state kept between calls.
''' </summary>
Public Class ReportProjPrice
    Inherits ReportBase
    ''' <summary>
    ''' Cache of memo rows for every price, loaded by the first FillCellData call that meets a memo
    ''' column and cleared at the start of each WriteWorkSheet run so a new report reads fresh data.
    ''' </summary>
    Dim dtMemo As DataTable
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Title of the report, also passed to the progress form as its caption text.
            Return "5.2.1-16、单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Template workbook whose first page is copied for every item written by
            ' WriteWorkSheet.
            Return "清单计价_单价分析表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Returns False without writing when the item type is not 2. Otherwise it returns True even
    ''' after a caught error. The exception is the early return when an item has no valid fee
    ''' method; that path returns True before the template page is deleted.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        If ItemProperty.m_ItemType_ADll = 2 Then
            WriteWorkSheet = True
        Else
            Return False
        End If
        Dim strPoint As String = "" '序号
        Dim TypeSort As Integer  '序号 1代表中文,5工程中文序号，10代表年--1-.2-- 
        Dim RowNo As Integer
        Dim QDSort As Integer  '清单序号 1代表中文,5工程中文序号，10代表年--1-.2--，50特殊序号， 0普通数字
        Dim strSplit() As String
        Dim ShowChange As Integer = 0
        Dim CheckBoxGlj As Boolean = False
        Dim ShowZero As Boolean = True
        Dim checkGljDetail As Integer
        Dim CheckNotShowFeeBase As Boolean = False
        Dim CkbTotalEnd As Boolean = True
        Dim CkbPriceEnd As Boolean = True
        Dim strOption As String
        Dim dtReport As DataTable

        ' Forces FillCellData to reload memo rows for this run instead of reusing rows from an
        ' earlier report.
        dtMemo = Nothing
        strOption = LoadOption()
        ' Any parse failure, including a Nothing option string or too few fields, leaves the
        ' remaining flags at their declared defaults; fields parsed before the failure keep their
        ' values.
        Try
            Dim strOptions() As String
            strOptions = strOption.Split("@")
            If strOptions(0) = "1" Then
                ShowChange = 1
            End If
            If strOptions(1) = "1" Then
                CheckBoxGlj = True
            End If
            ' Position 2 picks the line-number style: 10 writes none, 20 writes "n", 30 "(n)", 40
            ' "n)" and 50 takes labels from the space-separated list in position 3.
            TypeSort = Int(strOptions(2))
            If strOptions(2) = "50" Then
                strSplit = strOptions(3).Split(" ")
            End If
            ' Position 4 decides whether detail lines are written only for sort "16" fee lines
            ' (value 1) or for every fee line.
            QDSort = Int(strOptions(4))
            If strOptions(5) = "1" Then
                ShowZero = False
            End If
            If strOptions(6) = "1" Then
                CheckNotShowFeeBase = True
            End If
            ' Older option strings with fewer than nine fields keep both end-row flags True, so a
            ' total row and a unit-price row are both written.
            If strOptions.Length >= 9 Then

                If strOptions(7) = "1" Then
                    CkbTotalEnd = True
                Else
                    CkbTotalEnd = False
                End If

                If strOptions(8) = "1" Then
                    CkbPriceEnd = True
                Else
                    CkbPriceEnd = False
                End If
            End If
        Catch ex As Exception
        End Try

        Dim c_ProjTable As Integer
        Dim i_ProjSort As Integer
        ' The dialog's lX and iD results become the second and third arguments of the stored
        ' procedure; the first is the change flag from position 0.
        Dim frmTableSortSel As New frmTableSortSel
        With frmTableSortSel
            .SQLCON = _item.Connection
            .ShowDialog()
            c_ProjTable = .lX
            i_ProjSort = .iD
        End With
        frmTableSortSel.Close()
        Dim strSql As String = " exec PR_Report_ProjPrice  " & ShowChange & ", " & c_ProjTable & "," & i_ProjSort & " "

        ' Each returned row is one item; its priceid, SortID, FeesortId, Deunit, unit, code and
        ' name columns drive the loop below.
        dtReport = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        ' Extra columns filled per row before the row is handed to the header and footer fill
        ' calls.
        dtReport.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtReport.Columns.Add(New DataColumn("SortCode", GetType(String)))

        Dim frmReportPB As New frmReportPB()
        frmReportPB.Show()

        Dim colIndex As Integer = 1
        Dim sheetIndex As Integer
        Dim bottomRowEnd As Integer
        Dim bottomRowBegin As Integer
        Dim iPageCount As Integer
        Dim RowCount As Integer
        Dim RowPageCount As Integer
        Dim ColCount As Integer
        Dim RowTextCount As Integer
        Dim ColWithField() As String
        Dim arrNumDigital() As Integer
        Dim dtRow As DataRow
        Try
            With cell
                sheetIndex = beginSheetIndex
                ' Footer row range of the template, handed to ReportFillHeadAndBootom after all
                ' items are written.
                .PrintGetBottomTitle(bottomRowBegin, bottomRowEnd)
                ' Fills the page height (RowCount), header rows (RowTextCount), body rows
                ' (RowPageCount), column count and the per-column field list used by every fill
                ' and paging call below.
                ReportCommon.ReportGetTableProperty(cell, sheetIndex, RowCount, RowPageCount, ColCount, RowTextCount, ColWithField, arrNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, sheetIndex, ColWithField, RowTextCount, RowPageCount, ColCount)
                '读取清单
                frmReportPB.setPB(dtReport.Rows.Count, 0, ReportName)
                ' Price IDs already written, so an item reached through several tables appears
                ' once unless the change view is on.
                Dim PriceIDs As New ArrayList
                Dim NewPrice As Boolean = True

                For Each dtRow In dtReport.Rows
                    ' Divisor for the unit-price row. If the lookup fails it stays 1, so the unit
                    ' price equals the total.
                    Dim intUnitPreNum As Double = 1
                    Try
                        ' Only the first of the three returned values, for the item's Deunit, is
                        ' kept.
                        intUnitPreNum = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select dbo.FUN_GetUnitPreNum(@deunit),dbo.FUN_GetUnitPreNum(@unit) , dbo.FUN_GetUnitMain(@unit)", New SqlParameter("@deunit", dtRow("Deunit").ToString()), New SqlParameter("@unit", dtRow("unit").ToString())).Tables(0).Rows(0)(0)
                    Catch ex As Exception
                    End Try

                    ' Stops the item loop when the progress form reports True; the pages already
                    ' built are still finished below.
                    If frmReportPB.PBAdd(1) = True Then Exit For
                    Dim PriceID As Integer = dtRow("priceid")
                    Dim SortName As String = ""
                    Dim SortCode As String = ""
                    Dim SortID As Object = dtRow("SortID")
                    ' Looks up the sort row linking this price to its SortID; when not exactly one
                    ' row comes back, SortName and SortCode stay empty.
                    Dim strSqlTableSort As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & SortID & "  order by B.sortid ", PriceID)
                    Dim dataTableTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSqlTableSort).Tables(0)
                    If dataTableTable.Rows.Count = 1 Then
                        SortName = dataTableTable.Rows(0)("SortName")
                        SortCode = dataTableTable.Rows(0)("SortCode")
                    End If
                    dtRow("SortName") = SortName
                    dtRow("SortCode") = SortCode



                    ' With the change view off, a repeated PriceID sets NewPrice False and the
                    ' item gets no page; its sort columns are still filled above.
                    If ShowChange = 0 Then
                        If PriceIDs.Contains(PriceID) Then
                            NewPrice = False
                        Else
                            PriceIDs.Add(PriceID)
                            NewPrice = True
                        End If
                    Else
                        NewPrice = True
                    End If
                    If NewPrice Then
                        ' Line counter kept for the whole item, so numbering runs on across fee
                        ' lines unless reset below.
                        Dim p_num As Integer = 0
                        Dim strFeeSort As Integer '取费方式

                        strFeeSort = dtRow("FeesortId")
                        Dim pjFee As WaterCost.Module.ProjFee

                        ' A negative fee method aborts the whole report after a warning. Pages
                        ' written so far stay, and the template page is not removed.
                        If strFeeSort < 0 Then
                            MessageBox.Show("清单项【" & dtRow("code") & "  " & dtRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmReportPB.Close()
                            frmReportPB = Nothing
                            Return True
                        End If

                        pjFee = ProjFee.GetProjFee(_item.Connection, strFeeSort)

                        Dim dtPrice As DataTable
                        Dim dtFeeMain As DataTable
                        ' Fills dtPrice with the item's fee lines and dtFeeMain with resource
                        ' detail rows that carry GljSort, gljcode, unit, price, amount and
                        ' UserCode.
                        pjFee.GetReportPriceFee(PriceID, dtPrice, dtFeeMain, Nothing)
                        ' Starts a fresh page for the item. The three fill calls then receive
                        ' header rows iPageCount*RowCount+1 to +RowTextCount and footer rows from
                        ' +RowTextCount+RowPageCount to (iPageCount+1)*RowCount. Example: RowCount
                        ' 20, RowTextCount 4, RowPageCount 14 and iPageCount 1 give header 21..24
                        ' and footer 39..40.
                        ReportCommon.InsertCopy(cell, sheetIndex, iPageCount, -1, RowCount, RowPageCount, RowTextCount, ColCount, True)
                        ' The last argument is True when the change view is on, which disables the
                        ' {ITEMCODE} expansion in ReportFillHeadBottonOther.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, sheetIndex, dtRow, iPageCount * RowCount + 1, iPageCount * RowCount + RowTextCount, iPageCount * RowCount + RowTextCount + RowPageCount, (iPageCount + 1) * RowCount, ShowChange <> 0)
                        ReportFillHeadBottonOther(_item, cell, sheetIndex, dtRow, iPageCount * RowCount + 1, iPageCount * RowCount + RowTextCount, iPageCount * RowCount + RowTextCount + RowPageCount, (iPageCount + 1) * RowCount, ShowChange <> 0)
                        ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, dtRow, iPageCount * RowCount + 1, iPageCount * RowCount + RowTextCount, iPageCount * RowCount + RowTextCount + RowPageCount, (iPageCount + 1) * RowCount)


                        ' First body row of the current page; the body spans RowPageCount rows
                        ' from here and is cleared of template text before lines are written.
                        Dim curRow As Integer = iPageCount * RowCount + RowTextCount '取费
                        cell.ClearArea(1, curRow, ColCount, curRow + RowPageCount - 1, sheetIndex, 1)

                        For Each rdata As DataRow In dtPrice.Rows
                            rdata("NameNew") = rdata("Name")
                            rdata("NameSort") = ""

                            ' For percentage lines, hiding zeros moves the rate from price into
                            ' amount and sets price to 0. Example: price 14 and amount 200 become
                            ' amount 14 and price 0.
                            If ShowZero = False Then
                                If (rdata("unit") = "%") And (Not rdata("price") Is DBNull.Value) Then
                                    rdata("amount") = rdata("price")
                                    rdata("price") = 0
                                End If
                            End If

                            ' Swaps amount and price on percentage lines. This runs after the step
                            ' above, so with both options on, the example ends as amount 0 and
                            ' price 14.
                            If CheckNotShowFeeBase = True Then
                                If (rdata("unit") = "%") And (Not rdata("price") Is DBNull.Value) Then

                                    Dim temp As Object = rdata("amount")
                                    rdata("amount") = rdata("price")
                                    rdata("price") = temp
                                End If
                            End If


                            ' Column 2 of the fee line maps to a GljSort list such as "1" or "4,
                            ' 64, 16", used below as an "in (...)" row filter. An empty result
                            ' means the line has no detail rows.
                            Dim strGljSort As String = pjFee.GetFormulaType(rdata(2))
                            ' Sort "16" lines are not printed themselves; only their detail rows
                            ' are written, each taking one space-separated part of the fee line's
                            ' UserCode.
                            If strGljSort <> "16" Then
                                ReportCommon.InsertCopy(cell, sheetIndex, iPageCount, curRow, RowCount, RowPageCount, RowTextCount, ColCount, False)

                                ReportCommon.FillCellData(cell, sheetIndex, rdata, curRow, ColCount, ColWithField, arrNumDigital)
                                curRow += 1
                            End If
                            Dim arrSplit() As String = Nothing
                            If strGljSort = "16" Then
                                arrSplit = rdata("UserCode").Split(" ")
                            End If


                            ' In this mode detail rows are written only under sort "16" fee lines.
                            ' Continue For skips the numbered path below.
                            If QDSort = 1 Then
                                If strGljSort <> "" Then
                                    dtFeeMain.DefaultView.RowFilter = "GljSort in (" + strGljSort + ")"
                                    Dim intFeeMainIndex As Integer = 0
                                    For intFeeMainIndex = 0 To dtFeeMain.DefaultView.Count - 1 Step 1
                                        If strGljSort = "16" Then
                                            ' Detail rows past the end of the UserCode parts keep
                                            ' their own UserCode. Example: "A1 A2" with three rows
                                            ' gives A1, A2 and the third row's own value.
                                            If intFeeMainIndex < arrSplit.Length Then
                                                dtFeeMain.DefaultView(intFeeMainIndex).Row("UserCode") = arrSplit(intFeeMainIndex)
                                            End If
                                            ReportCommon.InsertCopy(cell, sheetIndex, iPageCount, curRow, RowCount, RowPageCount, RowTextCount, ColCount, False)
                                            FillCellData(cell, sheetIndex, dtFeeMain.DefaultView(intFeeMainIndex).Row, curRow, ColCount, ColWithField, arrNumDigital, PriceID)
                                            curRow += 1
                                        End If


                                    Next
                                End If
                                Continue For
                            End If

                            If QDSort <> 1 Then
                                If strGljSort <> "" Then
                                    dtFeeMain.DefaultView.RowFilter = "GljSort in (" + strGljSort + ")"

                                    ' Without the CheckBoxGlj option, numbering restarts at 1 for
                                    ' each fee line's detail group.
                                    If Not CheckBoxGlj Then
                                        p_num = 0
                                    End If

                                    ' A "1.1.1" label list also restarts numbering per group,
                                    ' because its labels encode the group in the prefix instead.
                                    If Not strSplit Is Nothing Then
                                        If strSplit(0) = "1.1.1" Then
                                            p_num = 0
                                        End If
                                    End If


                                    Dim intGljDetail As Integer = 0
                                    For intGljDetail = 0 To dtFeeMain.DefaultView.Count - 1 Step 1
                                        Dim strTempGljCode As String = dtFeeMain.DefaultView(intGljDetail).Row("gljcode") '材料机械的名称代码
                                        Dim strTempGljSort As Integer = dtFeeMain.DefaultView(intGljDetail).Row("gljsort")
                                        ' With zeros hidden, percentage detail rows are shown as
                                        ' zero-valued rows with the unit changed to the plain
                                        ' currency unit.
                                        If ShowZero = False Then
                                            If dtFeeMain.DefaultView(intGljDetail).Row("unit") = "%" Then
                                                dtFeeMain.DefaultView(intGljDetail).Row("price") = 0
                                                dtFeeMain.DefaultView(intGljDetail).Row("amount") = 0
                                                dtFeeMain.DefaultView(intGljDetail).Row("unit") = "元"
                                            End If
                                        End If

                                        If strGljSort = "16" Then
                                            If intGljDetail < arrSplit.Length Then
                                                dtFeeMain.DefaultView(intGljDetail).Row("UserCode") = arrSplit(intGljDetail)
                                            End If
                                        End If


                                        ' Copies the current page, not the template, when the body
                                        ' is full, so continuation pages keep the item's filled
                                        ' header and footer.
                                        InsertCopy(cell, sheetIndex, iPageCount, curRow, RowCount, RowPageCount, RowTextCount, ColCount, False)
                                        FillCellData(cell, sheetIndex, dtFeeMain.DefaultView(intGljDetail).Row, curRow, ColCount, ColWithField, arrNumDigital, PriceID)
                                        ' Only rows under non-"16" fee lines get a number in
                                        ' column 1; sort "16" rows rely on their UserCode.
                                        If strGljSort <> "16" Then


                                            p_num = p_num + 1
                                            If TypeSort = 10 Then
                                            ElseIf TypeSort = 20 Then
                                                strPoint = p_num.ToString
                                                cell.SetCellString(1, curRow, sheetIndex, strPoint)
                                            ElseIf TypeSort = 30 Then
                                                strPoint = "(" & p_num.ToString & ")"
                                                cell.SetCellString(1, curRow, sheetIndex, strPoint)
                                            ElseIf TypeSort = 40 Then
                                                strPoint = p_num.ToString & ")"
                                                cell.SetCellString(1, curRow, sheetIndex, strPoint)
                                            ElseIf TypeSort = 50 Then
                                                ' Entry p_num - 1 of the list is used only when the
                                                ' list has at least p_num entries; otherwise
                                                ' strPoint keeps its previous value.
                                                If UBound(strSplit, 1) >= p_num - 1 Then
                                                    ' Example: the list "a b c" gives "b" for p_num 2,
                                                    ' while p_num 4 keeps the label written for the
                                                    ' previous row.
                                                    strPoint = strSplit(p_num - 1)
                                                End If
                                                ' For a list starting with "1.1.1", the label is
                                                ' rebuilt from the group: sort "1" gives "1.1.n",
                                                ' sort "2" gives "1.2.n" and sort "4, 64, 16" gives
                                                ' "1.3.n". Other sorts keep the list entry.
                                                If Not strSplit Is Nothing Then
                                                    If strSplit(0) = "1.1.1" Then
                                                        If strGljSort = "1" Then
                                                            strPoint = "1.1." & p_num.ToString
                                                        End If
                                                        If strGljSort = "2" Then
                                                            strPoint = "1.2." & p_num.ToString
                                                        End If

                                                        If strGljSort = "4, 64, 16" Then
                                                            strPoint = "1.3." & p_num.ToString
                                                        End If

                                                    End If
                                                End If
                                                cell.SetCellString(1, curRow, sheetIndex, strPoint)
                                            End If
                                        End If
                                        curRow += 1
                                    Next
                                End If
                            End If

                        Next
                        ' Column for the end rows: the index of the field named TOTAL, ignoring
                        ' brackets and case. When no such field exists, it stays the sheet's
                        ' column count.
                        Dim colTotal As Integer = cell.GetCols(sheetIndex)

                        For i As Integer = 0 To ColWithField.Length - 1
                            If (Not ColWithField(i) Is Nothing) AndAlso ColWithField(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                colTotal = i
                                Exit For
                            End If
                        Next

                        ' The end rows use E = iPageCount*RowCount+RowTextCount+RowPageCount, the
                        ' first footer row of the current page. Each case searches column 2
                        ' upwards from E for one of the four total labels. With neither option
                        ' set, the sheet is left as written.
                        If (CkbPriceEnd = False) And CkbTotalEnd = False Then
                        ElseIf (CkbPriceEnd = False) And CkbTotalEnd = True Then
                            ' Total-only case: the found total row is cleared and its value, or 0
                            ' when no label is found, is rewritten with the total label on row
                            ' E-1, the last body row.
                            Dim totalPrice As Double = 0
                            For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount) To (iPageCount * RowCount + RowTextCount) Step -1
                                If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                    totalPrice = cell.GetCellDouble(colTotal, ii, sheetIndex)
                                    cell.ClearArea(0, ii, cell.GetCols(sheetIndex), ii, sheetIndex, 1) '清空单价
                                    Exit For
                                End If
                            Next

                            cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, totalPrice)
                            cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, "合计")
                        ElseIf (CkbPriceEnd = True) And CkbTotalEnd = False Then
                            ' Price-only case: the total row stays and row E-1 gets total /
                            ' intUnitPreNum. Example: a total of 1250 with a divisor of 100 writes
                            ' 12.5 labelled as unit price.
                            Dim totalPrice As Double = 0
                            For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount) To (iPageCount * RowCount + RowTextCount) Step -1
                                If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                    totalPrice = cell.GetCellDouble(colTotal, ii, sheetIndex)
                                    Exit For
                                End If
                            Next
                            Dim TotalProjPrice As Double = totalPrice / intUnitPreNum
                            cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, TotalProjPrice)
                            cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, "单价")
                        ElseIf (CkbPriceEnd = True) And CkbTotalEnd = True Then
                            ' Both rows fit on this page when curRow, the next free body row, is
                            ' at most E-1. The old total row and any existing unit-price row are
                            ' cleared, then the total goes to E-2 and the unit price to E-1.
                            If curRow <= iPageCount * RowCount + RowTextCount + RowPageCount - 1 Then
                                Dim totalPrice As Double = 0
                                For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount - 1) To (iPageCount * RowCount + RowTextCount) Step -1
                                    If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                        totalPrice = cell.GetCellDouble(colTotal, ii, sheetIndex)
                                        cell.ClearArea(0, ii, cell.GetCols(sheetIndex), ii, sheetIndex, 1) '清空单价
                                        Exit For
                                    End If
                                Next

                                Dim TotalProjPrice As Double = totalPrice / intUnitPreNum
                                ' Clears a unit-price row already present, so the one written
                                ' below is the only one.
                                For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount - 1) To (iPageCount * RowCount + RowTextCount) Step -1
                                    If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价") Then
                                        cell.ClearArea(0, ii, cell.GetCols(sheetIndex), ii, sheetIndex, 1) '清空单价
                                        Exit For
                                    End If
                                Next

                                cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 2, sheetIndex, totalPrice)
                                cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 2, sheetIndex, "合计")

                                cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, TotalProjPrice)
                                cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, "单价")
                            ElseIf curRow = iPageCount * RowCount + RowTextCount + RowPageCount Then
                                ' When the body is exactly full (curRow equals E), the old rows
                                ' are cleared first and InsertCopy then adds a continuation page.
                                Dim totalPrice As Double = 0
                                '合计在最后一行
                                For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount) To (iPageCount * RowCount + RowTextCount) Step -1
                                    If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                        totalPrice = cell.GetCellDouble(colTotal, ii, sheetIndex)
                                        cell.ClearArea(0, ii, cell.GetCols(sheetIndex), ii, sheetIndex, 1) '清空单价
                                        Exit For
                                    End If
                                Next

                                Dim TotalProjPrice As Double = totalPrice / intUnitPreNum
                                For ii As Integer = (iPageCount * RowCount + RowTextCount + RowPageCount) To (iPageCount * RowCount + RowTextCount) Step -1
                                    If cell.GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价") Then
                                        cell.ClearArea(0, ii, cell.GetCols(sheetIndex), ii, sheetIndex, 1) '清空单价
                                        Exit For
                                    End If
                                Next
                                ' InsertCopy raises iPageCount, so the total and unit-price rows
                                ' below land on rows E-2 and E-1 of the new page.
                                InsertCopy(cell, sheetIndex, iPageCount, curRow, RowCount, RowPageCount, RowTextCount, ColCount, False)
                                cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 2, sheetIndex, totalPrice)
                                cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 2, sheetIndex, "合计")

                                cell.SetCellDouble(colTotal, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, TotalProjPrice)
                                cell.SetCellString(2, iPageCount * RowCount + RowTextCount + RowPageCount - 1, sheetIndex, "单价")
                            End If
                        End If
                    End If
                Next
                ' Runs once after all items, with the final page count, to complete headers and
                ' footers across every page.
                ReportCommon.ReportFillHeadAndBootom(_item, cell, sheetIndex, dtReport, RowCount, RowPageCount, ColCount, iPageCount, bottomRowEnd, bottomRowBegin, RowTextCount, True)

                ' For each added page i, column 1 of row (i+1)*RowCount+1 on sheet 0 is emptied;
                ' with RowCount 20 and two pages, rows 41 and 61.
                For i As Integer = 1 To iPageCount Step 1
                    cell.SetCellString(1, (i + 1) * RowCount + 1, 0, "")
                Next
            End With
        Catch ex As Exception
            ' The message names the item being processed when the error occurred. The function
            ' still reaches the cleanup below and returns True.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & dtRow("code") & "  " & dtRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' The first page is the blank copy source for new pages, so it is deleted once at least
        ' one page was added.
        If iPageCount > 0 Then cell.DeleteRow(1, RowCount, 0)
        WriteWorkSheet = True
        frmReportPB.Close()
        frmReportPB = Nothing
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns True after the dialog when its st value is Nothing or differs from st_3; otherwise
    ''' the default False is returned.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim st As String
        Dim st_3 As Integer

        ' If loading fails, st stays Nothing and the dialog opens with its own default control
        ' states.
        Try
            st = LoadOption()
        Catch ex As Exception

        End Try

        Dim frmReportFormat As New frmReportProjPrice
        With frmReportFormat
            If st Is Nothing Then
            Else
                ' A short or malformed option string stops filling at the failing field; controls
                ' set before it keep their new state.
                Try
                    Dim st_Use() As String
                    st_Use = st.Split("@")
                    If (st_Use(0) = "1") Then '不显示为0的工料机
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If

                    If st_Use(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If


                    ' Option buttons map from the same style codes WriteWorkSheet reads; style 50
                    ' also restores the label list text from position 3.
                    If st_Use(2) = "10" Then  '是否换行
                        .btn1.Checked = True
                    ElseIf st_Use(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf st_Use(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf st_Use(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf st_Use(2) = "50" Then '清单形式
                        .btn5.Checked = True
                        .TextBoxSplit.Text = st_Use(3)
                    End If
                    If st_Use(4) = "1" Then '有材料、机械、人工时是否分行
                        .checkGljDetail.Checked = True
                    End If

                    If st_Use(5) = "1" Then '在取费费率为0时是否显示职工福利费和工会经费
                        .CheckNotShowFeeBase.Checked = True
                    End If

                    If st_Use(6) = "1" Then '变更时自动加1
                        .CheckBoxChange.Checked = True
                    End If

                    ' The end-row check boxes are set only when the string has all nine fields;
                    ' otherwise they keep the dialog defaults.
                    If st_Use.Length >= 9 Then

                        If st_Use(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If

                        If st_Use(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If


                Catch ex As Exception

                End Try
            End If
            .ShowDialog()
            ' Whatever the dialog exposes as st, even Nothing, is what LoadOption will return on
            ' the next WriteWorkSheet run.
            If (.st Is Nothing) OrElse Not (.st.Equals(st_3)) Then
                SaveOption(.st)
                SetReportFormat = True
                Exit Function
            End If
        End With

    End Function
    ''' <summary>
    ''' Appends a copied page at the end of the sheet when curRow has passed the body of the current
    ''' page. Callers pass page height, body row count and header row count in the three row slots.
    ''' curRow and iPageCount are ByRef and are moved to the new page.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                ' Example: page height 20, header 4, body 14 and iPageCount 0 give a last body row
                ' of 17. curRow 18 triggers a new page, after which iPageCount is 1 and curRow is
                ' 24.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    '需要插入样本
                    If newPrice Then
                        ' A new item copies the first page, the blank template. A continuation
                        ' copies the current page so its filled header and footer carry over.
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception
                    End Try
                    ' Breaks the print page at the start of the rows just inserted, so each copy
                    ' prints as its own page.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    ' The copied body still holds the source page's lines, so it is cleared before
                    ' new lines are written.
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Expands four placeholders in header and footer cells, skipping the body rows. Each cell
    ''' handles only its first {...} pair, and every occurrence of that placeholder in the cell is
    ''' replaced. Any error ends the pass silently, leaving later cells untouched.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, _
ByVal RowBottonEnd As Integer, ByVal inReport As Boolean)

        Try
            Dim intRowIndex As Integer
            Dim intColIndex As Integer
            With cell
                For intRowIndex = RowHeadBegin To RowBottonEnd Step 1
                    ' Jumps from the end of the header straight to the footer. Example: header
                    ' 1..4 and footer 18..20 visit rows 1, 2, 3, 4, 18, 19 and 20.
                    If intRowIndex = RowHeadEnd + 1 Then intRowIndex = RowBottonBegin
                    For intColIndex = 1 To .GetCols(curSheet) - 1 Step 1
                        Dim strOld As String = .GetCellString(intColIndex, intRowIndex, curSheet) + ""
                        Dim strNew As String = strOld
                        If InStr(strOld, "{") > 0 And InStr(strOld, "}") > 0 And InStr(strOld, "{") < InStr(strOld, "}") Then
                            Dim strField As String = strOld.Substring(InStr(strOld, "{") - 1, InStr(strOld, "}") - InStr(strOld, "{") + 1)
                            ' {deunit} matches in any case and is replaced by the item column
                            ' named by the text between the braces.
                            If strField.ToUpper = "{deunit}".ToUpper Then
                                strNew = Replace(strOld, strField, dtRow(strField.Substring(1, strField.Length - 2)))

                            ElseIf strField.ToUpper = "{DECODE}" Then
                                ' {DECODE} becomes a comma-separated list of the ration codes
                                ' linked to this price.
                                Dim SqlRation As String
                                SqlRation = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim RationCode As String = ""
                                Dim dtPrice As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, SqlRation).Tables(0)
                                For Each rationDt As DataRow In dtPrice.Rows
                                    Dim rationCodeNew As String = Trim(rationDt(0))
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters. Example: "AB1001" becomes "1001", and
                                    ' "A12" becomes "12".
                                    If rationCodeNew.Length > 2 AndAlso Left(rationCodeNew, 1) <> "0" And Left(rationCodeNew, 1) <> "1" And Left(rationCodeNew, 1) <> "2" And Left(rationCodeNew, 1) <> "3" And Left(rationCodeNew, 1) <> "4" And Left(rationCodeNew, 1) <> "5" And Left(rationCodeNew, 1) <> "6" And Left(rationCodeNew, 1) <> "7" And Left(rationCodeNew, 1) <> "8" And Left(rationCodeNew, 1) <> "9" Then
                                        rationCodeNew = Right(rationCodeNew, rationCodeNew.Length - 1)
                                        If Left(rationCodeNew, 1) <> "0" And Left(rationCodeNew, 1) <> "1" And Left(rationCodeNew, 1) <> "2" And Left(rationCodeNew, 1) <> "3" And Left(rationCodeNew, 1) <> "4" And Left(rationCodeNew, 1) <> "5" And Left(rationCodeNew, 1) <> "6" And Left(rationCodeNew, 1) <> "7" And Left(rationCodeNew, 1) <> "8" And Left(rationCodeNew, 1) <> "9" Then
                                            rationCodeNew = Right(rationCodeNew, rationCodeNew.Length - 1)
                                        End If
                                    End If
                                    RationCode = RationCode + "," + rationCodeNew
                                Next

                                ' Drops the leading comma left by the join; with no rations the
                                ' placeholder becomes empty.
                                If RationCode.Length > 0 Then
                                    RationCode = Right(RationCode, RationCode.Length - 1)
                                End If
                                strNew = Replace(strOld, strField, RationCode) '材料编号
                            ElseIf strField = "{DECODEANDNUM}" Then
                                ' {DECODEANDNUM} matches only in upper case and adds "*amount" to
                                ' each code. Example: "X203" with amount 2.5 gives "203*2.5".
                                Dim SqlRation As String
                                SqlRation = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim RationCode As String = ""
                                Dim dtPrice As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, SqlRation).Tables(0)
                                For Each rationDt As DataRow In dtPrice.Rows
                                    Dim rationCodeNew As String = Trim(rationDt(0))
                                    If rationCodeNew.Length > 2 AndAlso Left(rationCodeNew, 1) <> "0" And Left(rationCodeNew, 1) <> "1" And Left(rationCodeNew, 1) <> "2" And Left(rationCodeNew, 1) <> "3" And Left(rationCodeNew, 1) <> "4" And Left(rationCodeNew, 1) <> "5" And Left(rationCodeNew, 1) <> "6" And Left(rationCodeNew, 1) <> "7" And Left(rationCodeNew, 1) <> "8" And Left(rationCodeNew, 1) <> "9" Then
                                        rationCodeNew = Right(rationCodeNew, rationCodeNew.Length - 1)
                                        If Left(rationCodeNew, 1) <> "0" And Left(rationCodeNew, 1) <> "1" And Left(rationCodeNew, 1) <> "2" And Left(rationCodeNew, 1) <> "3" And Left(rationCodeNew, 1) <> "4" And Left(rationCodeNew, 1) <> "5" And Left(rationCodeNew, 1) <> "6" And Left(rationCodeNew, 1) <> "7" And Left(rationCodeNew, 1) <> "8" And Left(rationCodeNew, 1) <> "9" Then
                                            rationCodeNew = Right(rationCodeNew, rationCodeNew.Length - 1)
                                        End If
                                    End If

                                    RationCode = RationCode & "," & rationCodeNew & "*" & Val(Trim(rationDt(1) & ""))
                                Next

                                If RationCode.Length > 0 Then
                                    RationCode = Right(RationCode, RationCode.Length - 1)
                                End If
                                strNew = Replace(strOld, strField, RationCode) '材料编号
                            ElseIf strField.ToUpper = "{ITEMCODE}" Then
                                ' {ITEMCODE} is expanded only when inReport is False, joining the
                                ' item codes of every table row for this price; otherwise the
                                ' placeholder stays.
                                If inReport = False Then '预览版
                                    Dim strSql As String = "select  ITEMCODE from  dbo.ProjTable WHERE priceid=" & dtRow("priceId")
                                    Dim dtTable As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                    Dim strItemCode As String = ""
                                    For Each rTable As DataRow In dtTable.Rows
                                        strItemCode = strItemCode & "," & Trim(rTable(0))
                                    Next
                                    If strItemCode.Length > 0 Then
                                        strItemCode = Right(strItemCode, strItemCode.Length - 1)
                                    End If
                                    strNew = Replace(strOld, strField, strItemCode) '子项编号
                                End If
                            End If
                        End If
                        ' Cells are rewritten only when a placeholder was replaced, leaving other
                        ' header text and formats as they are.
                        If strNew <> strOld Then
                            .SetCellString(intColIndex, intRowIndex, curSheet, strNew)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes one row's values across columns 1..ColCount, reading each column's field name from
    ''' strFiled with its first and last bracket characters removed. Each column has its own Try, so
    ''' a missing field leaves just that cell blank.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try
            With cell
                Dim intCol As Integer
                For intCol = 1 To ColCount

                    Try
                        ' Entries of two characters or fewer, such as an empty field, name no
                        ' column and are skipped.
                        If strFiled(intCol).Length > 2 Then '说略第一位{
                            Dim strField As String = strFiled(intCol).Substring(1, strFiled(intCol).Length - 2)
                            If strField = "memo" Then
                                ' The memo query runs once per report; later rows only change the
                                ' view filter.
                                If (dtMemo Is Nothing) Then
                                    Dim strMemo As String
                                    strMemo = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " _
                                    & " , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual " _
                                    & " union select materialcode gljcode,name from priceMaterial " _
                                    & " union select machinecode gljcode,name from pricemachine " _
                                    & " union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C" _
                                    & " where a.rationid=b.rationid " _
                                    & " and a.memo<>'' and ltrim(rtrim(a.memo))<>''" _
                                    & " and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strMemo).Tables(0)
                                End If
                                ' Matches the memo by this price and the row's name; when several
                                ' match, only the first memo is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & DtRow("name") & "'"
                                If (dtMemo.DefaultView.Count >= 1) Then
                                    .SetCellString(intCol, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If
                            ElseIf Not (DtRow(strField) Is DBNull.Value) Then
                                If strField = "usercode" Then '取费方式修改，会在汇总表里更新，因此插入usercode
                                    Dim data4 As String
                                    data4 = DtRow(strField)
                                    .SetCellString(intCol, curRow, curSheet, data4)
                                Else
                                    ' Numeric values are written as numbers only when nonzero, so
                                    ' zero amounts show as blank cells; text values are written as
                                    ' they are.
                                    If IsNumeric(DtRow(strField)) Then
                                        Dim data3 As Decimal
                                        data3 = DtRow(strField)
                                        If data3 <> 0 Then
                                            .SetCellDouble(intCol, curRow, curSheet, data3)
                                        End If
                                    Else
                                        Dim data2 As String
                                        data2 = DtRow(strField)
                                        .SetCellString(intCol, curRow, curSheet, data2)
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
            ' Only errors outside the per-column handler reach this message.
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & _
                            "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        End Try
    End Function
End Class
