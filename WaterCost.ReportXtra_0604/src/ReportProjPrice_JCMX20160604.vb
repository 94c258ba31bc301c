' Builds a price-difference detail report on a Cell spreadsheet control, one page per bill item
' returned by PR_Report_ProjPrice. Each page has its header and footer placeholders filled and
' lists the item's fee rows, each fee followed by the ration, manual or main-material rows that
' its calculation base calls for. WriteWorkSheet drives the whole pass. InsertCopy adds a page
' whenever the write row runs past a page's data area, and FillCellData maps a data row onto the
' columns named by the header keys. Options travel as one "@"-separated string that
' SetReportFormat saves from its dialog and WriteWorkSheet parses. The dtMemo cache and the four
' shared strings are state kept across calls.
Imports AxCELL50Lib
Imports WaterCost.Module
Imports System.Windows.Forms

Public Class ReportProjPrice_JCMX20160604
    Inherits WaterCost.Report.ReportBase
    ''' <summary>
    ''' Cache of ration-detail memos for every price. FillCellData loads it on the first "memo"
    ''' column it meets, and each WriteWorkSheet run resets it to Nothing so the run reads fresh
    ''' data.
    ''' </summary>
    Private dtMemo As DataTable
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B04、价差明细（甲供材料明细）"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Names the template workbook; WriteWorkSheet treats the sheet's first RowPageCount rows as
    ''' the page layout the report pages are built from.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(人材机价差).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property


    '报表生成  2005.7.7
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sqlstring As String

        Dim RowIndex As Integer
        Dim txtXH() As String
        Dim mystr As String = ""
        Dim RowPageCount As Integer, RowTextCount As Integer, ColBegin As Integer, iRowDataBegin As Integer
        Dim num1 As Integer
        Dim priceRow As DataRow

        Dim check As Integer = 0                '是否只联查一个工程单价 
        Dim checkgljdetail As Boolean = False
        Dim numbstyle As Integer
        Dim iTreeID As Integer
        Dim showCLF As Boolean = True
        Dim b_AppendUnit As Boolean = False
        Dim showjxf As Boolean = False
        Dim dtmaterial As DataTable
        Dim CkbEnd As Boolean = True
        Dim CkbPriceEnd As Boolean = True
        dtMemo = Nothing
        ' Option fields by position, split on "@": 0 sets check to 1, 1 sets checkgljdetail, 2 is
        ' numbstyle, 3 holds the space-separated labels for style 50, 4 is iTreeID, 5 clears
        ' showCLF, 6 sets b_AppendUnit, 7 sets showjxf, and 8 and 9 are the two end-row flags.
        Dim re As String = LoadOption

        ' Parsing stops at the first field that is absent or not numeric, without reporting it.
        ' Fields already read keep their values and the rest keep the defaults declared above. For
        ' example, "0@0@20" leaves iTreeID at 0 and both end flags True.
        Try
            Dim re1() As String = re.Split("@"c)
            If re1(0) = "1" Then check = 1
            If re1(1) = "1" Then checkgljdetail = True
            numbstyle = Int(re1(2))
            ' txtXH is filled only for numbering style 50, the only style that reads it.
            If re1(2) = "50" Then
                txtXH = re1(3).Split(" "c)
            End If
            iTreeID = Int(re1(4))
            If re1(5) = "1" Then showCLF = False
            If re1(6) = "1" Then b_AppendUnit = True
            If re1(7) = "1" Then showjxf = True
            ' Option strings with fewer than ten fields keep both end flags True, so by default a
            ' total line and a per-unit price line are added to each page.
            If re1.Length >= 10 Then
                If re1(8) = "1" Then CkbEnd = True Else CkbEnd = False
                If re1(9) = "1" Then CkbPriceEnd = True Else CkbPriceEnd = False
            End If
        Catch ex As Exception
        End Try
        Dim intPriceId As Integer
        ' In batch creation no dialog is shown, and the stored procedure gets price id 0 and row
        ' index 0; otherwise the selection dialog supplies both values.
        If ReportIsBatchCreate Then
            intPriceId = 0
        Else
            Dim FP As New frmTableSortSel
            With FP
                .SQLCON = _item.Connection
                .ShowDialog()
                intPriceId = .lX
                RowIndex = .iD
            End With
            FP.Close()
            FP.Dispose()
        End If
        '初始化报表数据
        sqlstring = " exec PR_Report_ProjPrice  " & check & ", " & intPriceId & "," & RowIndex & " "
        ' One row per bill item to print; later code reads its priceid, SortID, FeesortId, Deunit,
        ' unit, code and name columns.
        Dim RowFill As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstring).Tables(0)
        ' The two added columns are filled for each row from ProjTableSort before the header
        ' placeholders are filled.
        RowFill.Columns.Add(New DataColumn("SortName", GetType(String)))
        RowFill.Columns.Add(New DataColumn("SortCode", GetType(String)))

        sqlstring = "select materialcode as GljCode ,Name,unit,Price, case limitPrice when 0 then price else limitPrice end as limitPrice  from dbo.PriceMaterial where  mastergive=1"
        dtmaterial = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstring).Tables(0)

        ' The progress form also acts as the cancel switch, which the loop checks through PBAdd.
        Dim Proc001 As New frmReportPB

        Proc001.Show()
        Dim index As Integer = 1

        ' Fee definitions, looked up for each fee row by treeid; their calbase text decides how
        ' that fee's detail rows are listed.
        Dim dtFetchFee As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0) '20080522
        ' ItemSetup must hold at least one row; this line sits outside the Try, so an empty table
        ' throws out of WriteWorkSheet.
        Dim ItemSetupInfo As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Try

            With cell
                Dim icurrentsheet As Integer = beginSheetIndex
                Dim strhead() As String            '取列头
                Dim intNumDig() As Integer
                ' Reads the page geometry (rows per page, data rows per page, column count, first
                ' data row) and the header keys from the current sheet; all row arithmetic below
                ' is built from these values.
                ReportCommon_Temp.ReportGetTableProperty(cell, icurrentsheet, RowPageCount, RowTextCount, ColBegin, iRowDataBegin, strhead, intNumDig, True)

                ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, icurrentsheet, strhead, iRowDataBegin, RowTextCount, ColBegin)
                Proc001.setPB(RowFill.Rows.Count, 0, ReportName)
                Dim arrPrice As New ArrayList
                Dim IsWritePriceFee As Boolean = True
                ' intPriceFeeOne becomes the index of the header key "[TOTAL]" (brackets dropped,
                ' case ignored), or the sheet's column count when no such key exists. Totals and
                ' the memo labels are written relative to this column.
                Dim intPriceFeeOne As Integer = .GetCols(icurrentsheet)
                For i As Integer = 0 To strhead.Length - 1
                    If Not strhead(i) Is Nothing Then
                        If strhead(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                            intPriceFeeOne = i
                            Exit For
                        End If
                    End If
                Next
                Dim intPriceFee As Integer = .GetCols(icurrentsheet)

                For i As Integer = 0 To strhead.Length - 1
                    If Not strhead(i) Is Nothing Then
                        If strhead(i).Replace("[", "").Replace("]", "").ToUpper.Equals("PRICE") Then
                            intPriceFee = i
                            Exit For
                        End If
                    End If
                Next

                ' Each pass handles one bill item. num1 counts the pages added so far and
                ' clTempRow is the next free row; both carry over from item to item.
                For Each priceRow In RowFill.Rows

                    Dim decimalamount As Double = 1
                    Try
                        ' The first query column, the unit prefix number of Deunit, becomes the
                        ' divisor for the per-unit price line. Quotes are doubled before the value
                        ' goes into the SQL, and any failure leaves the divisor at 1.
                        decimalamount = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", CStr(priceRow.Item("Deunit") & "").Replace("'", "''"), CStr(priceRow.Item("unit") & "").Replace("'", "''"))).Tables(0).Rows(0).Item(0)
                    Catch ex As Exception
                    End Try

                    ' When PBAdd returns True the loop ends early, keeping the pages written so
                    ' far; the finishing steps after the loop still run.
                    If Proc001.PBAdd(1) Then
                        Exit For
                    End If

                    Dim clTempRow As Integer
                    Dim priceId As Integer = priceRow("priceid")

                    ' In multi-price mode (check 0) a price id is written only the first time it
                    ' appears. Later rows with the same id still get their sort name and code but
                    ' add no page.
                    If check = 0 Then
                        If Not arrPrice.Contains(priceId) Then
                            arrPrice.Add(priceId)
                            IsWritePriceFee = True
                        Else
                            IsWritePriceFee = False
                        End If
                    Else
                        IsWritePriceFee = True
                    End If


                    Dim sumText As String = ""
                    Dim sumtitle As String = ""
                    Dim tempSortbh As Object = priceRow("SortID")
                    ' Looks up the sort named by the item's SortID for this price. The name and
                    ' code are stored in the row only when a row comes back; otherwise both stay
                    ' empty.
                    Dim iSQL1 As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & tempSortbh & "  order by B.sortid ", priceId)
                    Dim dtsort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, iSQL1).Tables(0)
                    If dtsort.Rows.Count = 1 Then
                        sumText = dtsort.Rows(0).Item("SortName")
                        sumtitle = dtsort.Rows(0).Item("SortCode")
                    End If

                    priceRow("SortName") = sumText
                    priceRow("SortCode") = sumtitle

                    If IsWritePriceFee Then

                        ' Counter behind the numbering in column 1. It starts at 0 for each item
                        ' and, in the general branch, can carry over from one fee to the next.
                        Dim [iN] As Integer = 0
                        Dim feesortid As Integer = priceRow("FeesortId")
                        ' A negative FeesortId stops the whole report with a message and returns
                        ' True. This skips the page setup and the template-page deletion done at
                        ' the end.
                        If feesortid < 0 Then
                            System.Windows.Forms.MessageBox.Show("清单项【" & priceRow("code") & "  " & priceRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                            Proc001.Close()
                            Proc001 = Nothing
                            Return True
                        End If
                        Dim sSQL As String

                        ' The resource query is formatted with the price id and 1. Its result set
                        ' at index 3 supplies the manual rows listed under price-difference fees
                        ' when iTreeID is not 1.
                        sSQL = String.Format(Resource.Items.Item("Report_ProjPrice_SumMaterialOld_Allmaterial"), priceId, 1)
                        Dim obj As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sSQL)

                        Dim dtFixMaterial As DataTable = obj.Tables(1)
                        Dim dtManual As DataTable = obj.Tables(3)

                        ' These shared strings feed the material placeholders in
                        ' ReportFillHeadBottonOther; clearing them for each item keeps one item's
                        ' values off the next item's page.
                        strZC = ""
                        strZcUnit = ""
                        strYZGC = ""
                        strYzgcUnit = ""

                        Dim double1 As Integer = Val(priceRow!DEunit & " ")

                        If double1 = 0 Then double1 = 1

                        ' After GetReportPriceFee, dtFee holds the fee rows to list, dtRation the
                        ' ration detail rows that are later filtered by GljSort, and dtMain the
                        ' rows listed under owner-supplied-material fees.
                        Dim pFee As ProjFee = ProjFee.GetProjFee(_item.Connection, feesortid)
                        Dim dtFee As DataTable
                        Dim dtRation As DataTable
                        Dim dtMain As DataTable
                        pFee.GetReportPriceFee(priceId, dtFee, dtRation, dtMain)
                        ' The Memo column receives the second "&" part of UserCode in the loop
                        ' below.
                        dtFee.Columns.Add(New DataColumn("Memo", GetType(String)))
                        ' Passing row -1 and True matches the local InsertCopy, where these values
                        ' force a new page copied from the template. num1 is passed along, and
                        ' every row number below is computed from its value after this call.
                        ReportCommon_Temp.InsertCopy(cell, icurrentsheet, num1, -1, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, True)

                        ' Header and footer rows of the current page. With RowPageCount 40,
                        ' iRowDataBegin 6, RowTextCount 30 and num1 1, the header runs from row 41
                        ' to 46 and the footer from 76 to 80.
                        ReportCommon_Temp.ReportFillHeadBotton_20121119(_item, cell, icurrentsheet, priceRow, num1 * RowPageCount + 1, num1 * RowPageCount + iRowDataBegin, num1 * RowPageCount + iRowDataBegin + RowTextCount, (num1 + 1) * RowPageCount, check)
                        ReportFillHeadBottonOther(_item, cell, icurrentsheet, priceRow, num1 * RowPageCount + 1, num1 * RowPageCount + iRowDataBegin, num1 * RowPageCount + iRowDataBegin + RowTextCount, (num1 + 1) * RowPageCount)
                        ReportCommon_Temp.ReportFillHeadBotton(_item, cell, icurrentsheet, priceRow, num1 * RowPageCount + 1, num1 * RowPageCount + iRowDataBegin, num1 * RowPageCount + iRowDataBegin + RowTextCount, (num1 + 1) * RowPageCount, ItemSetupInfo) '2005.5.19

                        ' First data row of the page, 46 in the example above; the data area spans
                        ' RowTextCount rows from here, so rows 46 to 75.
                        clTempRow = num1 * RowPageCount + iRowDataBegin
                        .ClearArea(1, clTempRow, ColBegin, clTempRow + RowTextCount - 1, icurrentsheet, 1)
                        ' Rows are written in dtFee order, each fee row followed by any detail
                        ' rows its calbase selects, and clTempRow moves down one row per written
                        ' line.
                        For Each fdataRow As DataRow In dtFee.Rows

                            ' UserCode may hold "code&memo&labels". Part 0 stays as the code, part
                            ' 1 goes to Memo, and part 2 split on "|" gives up to three labels.
                            ' Example: "3.1&note&A|B" gives UserCode "3.1", Memo "note", and s =
                            ' {"A","B"}.
                            Dim memo As String = fdataRow("UserCode") & ""
                            If memo.Split("&"c).Length > 1 Then
                                fdataRow("UserCode") = memo.Split("&"c)(0)
                                fdataRow("Memo") = memo.Split("&"c)(1)
                            End If

                            Dim s As String()
                            If memo.Split("&"c).Length > 2 Then
                                s = memo.Split("&"c)(2).Split("|"c)
                            End If
                            ' With showCLF cleared, a percent row shows its rate in the amount
                            ' column and 0 as its price.
                            If Not showCLF AndAlso (fdataRow("unit") = "%" And (Not fdataRow("price") Is DBNull.Value)) Then
                                fdataRow("amount") = fdataRow("price")
                                fdataRow("price") = 0
                            End If

                            ' This swap also runs after the move above when both options are on.
                            ' Price 5 and amount 100 first become amount 5 and price 0, then
                            ' amount 0 and price 5.
                            If b_AppendUnit AndAlso (fdataRow("unit") = "%" And (Not fdataRow("price") Is DBNull.Value)) Then
                                Dim valMid As Object = fdataRow("amount")
                                fdataRow("amount") = fdataRow("price")
                                fdataRow("price") = valMid
                            End If


                            ' The formula type comes from the fee's third column. Type "16" means
                            ' the fee row itself is not printed, and its UserCode split on spaces
                            ' gives codes for the ration rows listed under it. An empty type lists
                            ' no ration rows.
                            Dim FormulaType As String = pFee.GetFormulaType(fdataRow(2))

                            '------------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                            If FormulaType <> CStr(16) Then
                                ' Fee rows use the ReportCommon_Temp helpers, while most detail
                                ' rows below use this class's own InsertCopy and FillCellData.
                                ReportCommon_Temp.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                ReportCommon_Temp.FillCellData(cell, icurrentsheet, fdataRow, clTempRow, ColBegin, strhead, intNumDig)
                                clTempRow = clTempRow + 1
                            End If

                            Dim s1() As String = Nothing
                            '------------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                            If FormulaType = CStr(16) Then
                                ' For example, UserCode "a b c" supplies codes for the first three
                                ' ration rows; any rows after those keep their own UserCode.
                                s1 = CStr(fdataRow("UserCode")).Split(" "c)
                            End If

                            Dim myView As DataView = dtFetchFee.DefaultView
                            ' myView(0) requires ItemFetchFee to have a row for this treeid; with
                            ' none it throws, and the outer Catch reports the current item.
                            myView.RowFilter = "treeid=" & fdataRow(0)
                            ' A calbase containing "{价差}" lists detail rows under the fee just
                            ' written, which sits at clTempRow - 1. For type "16" no fee row was
                            ' written, so that row is the previous line.
                            If Replace(CStr(myView(0).Row("calbase")), "{价差}", "") <> myView(0).Row("calbase") Then
                                ' The total cell is read and written back as a number with zero
                                ' hiding turned on, so a zero total shows blank.
                                Dim cz As Decimal = cell.GetCellDouble(intPriceFeeOne, clTempRow - 1, icurrentsheet)
                                cell.SetCellDouble(intPriceFeeOne, clTempRow - 1, icurrentsheet, cz)
                                cell.SetCellHideZero(intPriceFeeOne, clTempRow - 1, icurrentsheet, 1) '在返回了利用0隐藏

                                [iN] = 0
                                ' In tree mode 1 only type "16" lists rows here: each ration row
                                ' that passes the GljSort filter is written with its code taken
                                ' from s1.
                                If iTreeID = 1 Then
                                    If FormulaType <> "" Then
                                        dtRation.DefaultView.RowFilter = "GljSort in (" & FormulaType & ")"
                                        For J As Integer = 0 To dtRation.DefaultView.Count - 1
                                            If FormulaType = CStr(16) Then
                                                If J < s1.Length Then
                                                    dtRation.DefaultView(J).Row("UserCode") = s1(J)
                                                End If
                                                ReportCommon_Temp.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                                FillCellData(cell, icurrentsheet, dtRation.DefaultView(J).Row, clTempRow, ColBegin, strhead, intNumDig, priceId) '2005.7.4
                                                clTempRow = clTempRow + 1
                                            End If
                                        Next
                                    End If
                                End If
                                ' Outside tree mode 1, every manual row from the resource query is
                                ' listed, and each is numbered in column 1 unless the type is
                                ' "16".
                                If iTreeID <> 1 Then
                                    ' [iN] was already reset above, so numbering under this fee
                                    ' always restarts at 1.
                                    If showjxf = False Then [iN] = 0
                                    For J As Integer = 0 To dtManual.Rows.Count - 1
                                        Me.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                        FillCellData(cell, icurrentsheet, dtManual.Rows(J), clTempRow, ColBegin, strhead, intNumDig, priceId)

                                        '------------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                                        If FormulaType <> CStr(16) Then
                                            [iN] = [iN] + 1
                                            ' Style 10 copies the row's code, 20 writes 1, 2, 3,
                                            ' 30 writes (1), (2), 40 writes 1), 2), and style 50
                                            ' uses the user's labels.
                                            Select Case numbstyle
                                                Case 10
                                                    If dtManual.Rows(J).Item("code") <> "" Then
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, dtManual.Rows(J).Item("code"))
                                                    End If
                                                Case 20
                                                    mystr = [iN].ToString
                                                    cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                Case 30
                                                    mystr = "(" & [iN].ToString & ")"
                                                    cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                Case 40
                                                    mystr = [iN].ToString & ")"
                                                    cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                Case 50
                                                    ' Label iN-1 is used while it exists; past the end,
                                                    ' mystr keeps its last text. With labels "a b", the
                                                    ' third row repeats "b".
                                                    If UBound(txtXH) >= [iN] - 1 Then mystr = txtXH([iN] - 1)
                                                    cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                            End Select
                                        End If
                                        clTempRow = clTempRow + 1
                                    Next
                                End If
                            Else
                                ' A calbase containing "{甲供材料原价}" lists the dtMain rows under the
                                ' fee, after tidying the fee row's number and adding up to three
                                ' labels.
                                If Replace(CStr(myView(0).Row("calbase")), "{甲供材料原价}", "") <> myView(0).Row("calbase") Then
                                    Dim cz As Decimal = cell.GetCellDouble(intPriceFeeOne, clTempRow - 1, icurrentsheet)
                                    cell.SetCellDouble(intPriceFeeOne, clTempRow - 1, icurrentsheet, cz)
                                    cell.SetCellHideZero(intPriceFeeOne, clTempRow - 1, icurrentsheet, 1) '在返回了利用0隐藏

                                    ' strlbh keeps the fee's number as written, before the
                                    ' trailing "." or "*" is removed from the cell; the numbering
                                    ' below still reads this original text.
                                    Dim strlbh As String = cell.GetCellString(1, clTempRow - 1, icurrentsheet)

                                    If strlbh.EndsWith(".") Then
                                        cell.SetCellString(1, clTempRow - 1, icurrentsheet, strlbh.Substring(0, strlbh.Length - 1))
                                    End If
                                    If strlbh.EndsWith("*") Then
                                        cell.SetCellString(1, clTempRow - 1, icurrentsheet, strlbh.Replace("*", ""))
                                    End If
                                    ' s comes from the third "&" part of the fee's UserCode. One
                                    ' to three labels go into the columns just left of TOTAL, so
                                    ' "A|B" lands in TOTAL-3 and TOTAL-2; four or more labels
                                    ' write nothing.
                                    If Not s Is Nothing Then
                                        If s.Length = 1 Then
                                            cell.SetCellString(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, s(0))
                                            cell.SetCellAlign(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, 36)
                                        End If
                                        If s.Length = 2 Then
                                            cell.SetCellString(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, s(0))
                                            cell.SetCellString(intPriceFeeOne - 2, clTempRow - 1, icurrentsheet, s(1))
                                            cell.SetCellAlign(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, 36)
                                            cell.SetCellAlign(intPriceFeeOne - 2, clTempRow - 1, icurrentsheet, 36)
                                        End If
                                        If s.Length = 3 Then
                                            cell.SetCellString(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, s(0))
                                            cell.SetCellString(intPriceFeeOne - 2, clTempRow - 1, icurrentsheet, s(1))
                                            cell.SetCellString(intPriceFeeOne - 1, clTempRow - 1, icurrentsheet, s(2))
                                            cell.SetCellAlign(intPriceFeeOne - 3, clTempRow - 1, icurrentsheet, 36)
                                            cell.SetCellAlign(intPriceFeeOne - 2, clTempRow - 1, icurrentsheet, 36)
                                            cell.SetCellAlign(intPriceFeeOne - 1, clTempRow - 1, icurrentsheet, 36)
                                        End If
                                    End If

                                    [iN] = 0

                                    ' Rows are listed only when dtMain exists and has at least one
                                    ' row.
                                    If Not dtMain Is Nothing AndAlso dtMain.Rows.Count >= 1 Then
                                        ' In tree mode 1 the rows are written without numbering,
                                        ' and only when the fee has a formula type.
                                        If iTreeID = 1 Then
                                            If FormulaType <> "" Then
                                                For j As Integer = 0 To dtMain.Rows.Count - 1
                                                    ReportCommon_Temp.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                                    FillCellData(cell, icurrentsheet, dtMain.Rows(j), clTempRow, ColBegin, strhead, intNumDig, priceId)
                                                    clTempRow = clTempRow + 1
                                                Next
                                            End If

                                        End If

                                        If iTreeID <> 1 Then
                                            If showjxf = False Then [iN] = 0
                                            For j As Integer = 0 To dtMain.Rows.Count - 1
                                                Me.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                                FillCellData(cell, icurrentsheet, dtMain.Rows(j), clTempRow, ColBegin, strhead, intNumDig, priceId)

                                                '------------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                                                If FormulaType <> CStr(16) Then
                                                    [iN] = [iN] + 1
                                                    Select Case numbstyle
                                                        Case 10
                                                            If dtMain.Rows(j).Item("code") <> "" Then
                                                                cell.SetCellString(1, clTempRow, icurrentsheet, dtMain.Rows(j).Item("code"))
                                                            End If

                                                        Case 20
                                                            mystr = [iN].ToString
                                                            cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                        Case 30
                                                            mystr = "(" & [iN].ToString & ")"
                                                            cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                        Case 40
                                                            mystr = [iN].ToString & ")"
                                                            cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                        Case 50
                                                            ' Label iN-1 is used only while UBound is at least
                                                            ' iN+1. With labels "a b c" (UBound 2) the first row
                                                            ' gets "a", and later rows repeat whatever mystr
                                                            ' last held.
                                                            If UBound(txtXH) >= [iN] + 1 Then mystr = txtXH([iN] - 1)
                                                            cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    End Select
                                                    ' A fee numbered with a trailing "." gives
                                                    ' sub-numbers: "2." yields "2.1", "2.2". A trailing
                                                    ' "*" gives plain 1, 2. Both override the style
                                                    ' number written just before.
                                                    If strlbh.EndsWith(".") Then
                                                        mystr = strlbh & [iN].ToString
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    End If

                                                    If strlbh.EndsWith("*") Then
                                                        mystr = [iN].ToString
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    End If
                                                End If
                                                clTempRow = clTempRow + 1
                                            Next
                                        End If
                                    End If
                                Else
                                    '---------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                                    If FormulaType <> "" Then
                                        ' Any other calbase lists the ration rows whose GljSort
                                        ' appears in the formula type, which is placed inside "in
                                        ' (...)" exactly as written.
                                        dtRation.DefaultView.RowFilter = "GljSort in (" & FormulaType & ")"
                                        ' The counter carries over from the previous fee only for
                                        ' type "32" with showjxf set. For example, two consecutive
                                        ' type-32 fees with two rows each are numbered 1, 2, 3, 4;
                                        ' every other case restarts at 1.
                                        If FormulaType <> "32" Then
                                            [iN] = 0
                                        End If
                                        If showjxf = False Then [iN] = 0
                                        For J As Integer = 0 To dtRation.DefaultView.Count - 1
                                            ' With checkgljdetail on, percent rows show price 0,
                                            ' amount 0 and unit "元". The change is made in
                                            ' dtRation itself, so it stays for later fees that
                                            ' list the same rows.
                                            If checkgljdetail Then '20080522
                                                If dtRation.DefaultView(J).Row("unit") = "%" Then
                                                    dtRation.DefaultView(J).Row("price") = 0
                                                    dtRation.DefaultView(J).Row("amount") = 0
                                                    dtRation.DefaultView(J).Row("unit") = "元"
                                                End If
                                            End If
                                            If FormulaType = CStr(16) Then
                                                If J < s1.Length Then
                                                    dtRation.DefaultView(J).Row("UserCode") = s1(J)
                                                End If
                                            End If
                                            Me.InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                            FillCellData(cell, icurrentsheet, dtRation.DefaultView(J).Row, clTempRow, ColBegin, strhead, intNumDig, priceId)

                                            '------------------2007,6,20 修改原因：报表中出现序号@#￥等特殊符号
                                            If FormulaType <> CStr(16) Then
                                                [iN] = [iN] + 1
                                                Select Case numbstyle
                                                    ' Style 10 writes nothing in this list, so column 1
                                                    ' keeps what FillCellData put there.
                                                    Case 10

                                                    Case 20
                                                        mystr = [iN].ToString
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    Case 30
                                                        mystr = "(" & [iN].ToString & ")"
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    Case 40
                                                        mystr = [iN].ToString & ")"
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                    Case 50
                                                        If UBound(txtXH) >= [iN] + 1 Then mystr = txtXH([iN] - 1)
                                                        cell.SetCellString(1, clTempRow, icurrentsheet, mystr)
                                                End Select
                                            End If
                                            clTempRow = clTempRow + 1
                                        Next
                                    End If

                                End If

                            End If
                        Next

                        ' The two end flags choose the closing lines. Neither flag, or CkbPriceEnd
                        ' alone, adds nothing; CkbEnd alone moves the total to a single "合计" line;
                        ' both together add "合计" plus a per-unit "单价" line.
                        If (Not CkbEnd) And (Not CkbPriceEnd) Then

                        ElseIf CkbEnd And (Not CkbPriceEnd) Then
                            '只出来合计行，不出单价行
                            Dim totle As Double = 0
                            ' Searches upward, from the first footer row to the first data row,
                            ' for a line whose column 2 reads 合计, 单价合计, 建筑工程单价 or 安装工程单价 (spaces
                            ' ignored). It takes that line's TOTAL value and clears the line; if
                            ' no line is found the total stays 0.
                            For j As Integer = num1 * RowPageCount + iRowDataBegin + RowTextCount To num1 * RowPageCount + iRowDataBegin Step -1
                                If cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("安装工程单价") Then
                                    totle = cell.GetCellDouble(intPriceFeeOne, j, icurrentsheet)
                                    cell.ClearArea(0, j, cell.GetCols(icurrentsheet), j, icurrentsheet, 1)
                                    Exit For
                                End If
                            Next
                            ' The total is rewritten on the current page's last data row, row 75
                            ' with the example geometry.
                            cell.SetCellDouble(intPriceFeeOne, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, totle)
                            cell.SetCellString(2, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, "合计")
                        ElseIf (Not CkbEnd) And CkbPriceEnd Then

                        ElseIf CkbEnd And CkbPriceEnd Then
                            ' When the item ended with room left on its page, the summary goes on
                            ' the last two data rows, rows 74 and 75 in the example.
                            If clTempRow <= num1 * RowPageCount + iRowDataBegin + RowTextCount - 1 Then
                                Dim totle As Double = 0
                                For j As Integer = num1 * RowPageCount + iRowDataBegin + RowTextCount - 1 To num1 * RowPageCount + iRowDataBegin Step -1
                                    If cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("安装工程单价") Then
                                        totle = cell.GetCellDouble(intPriceFeeOne, j, icurrentsheet)
                                        cell.ClearArea(0, j, cell.GetCols(icurrentsheet), j, icurrentsheet, 1)
                                        Exit For
                                    End If
                                Next
                                ' The per-unit value divides the total by the unit prefix number
                                ' of Deunit, e.g. 1250 / 100 = 12.5.
                                Dim part As Double = totle / decimalamount
                                ' Any existing "单价" line is cleared, so only the one written below
                                ' remains.
                                For j As Integer = num1 * RowPageCount + iRowDataBegin + RowTextCount - 1 To num1 * RowPageCount + iRowDataBegin Step -1
                                    If cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("单价") Then
                                        cell.ClearArea(0, j, cell.GetCols(icurrentsheet), j, icurrentsheet, 1)
                                        Exit For
                                    End If
                                Next
                                ' These writes go to fixed rows and overwrite any text already in
                                ' column 2 and the TOTAL column there.
                                cell.SetCellDouble(intPriceFeeOne, num1 * RowPageCount + iRowDataBegin + RowTextCount - 2, icurrentsheet, totle)
                                cell.SetCellString(2, num1 * RowPageCount + iRowDataBegin + RowTextCount - 2, icurrentsheet, "合计")
                                cell.SetCellDouble(intPriceFeeOne, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, part)
                                cell.SetCellString(2, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, "单价")
                            ElseIf clTempRow = num1 * RowPageCount + iRowDataBegin + RowTextCount Then
                                Dim totle As Double = 0
                                For j As Integer = num1 * RowPageCount + iRowDataBegin + RowTextCount To num1 * RowPageCount + iRowDataBegin Step -1
                                    If cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("单价合计") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("建筑工程单价") Or cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("安装工程单价") Then
                                        totle = cell.GetCellDouble(intPriceFeeOne, j, icurrentsheet)
                                        cell.ClearArea(0, j, cell.GetCols(icurrentsheet), j, icurrentsheet, 1)
                                        Exit For
                                    End If
                                Next
                                Dim part As Double = totle / decimalamount
                                For j As Integer = num1 * RowPageCount + iRowDataBegin + RowTextCount To num1 * RowPageCount + iRowDataBegin Step -1
                                    If cell.GetCellString(2, j, icurrentsheet).Replace(" ", "").Equals("单价") Then
                                        cell.ClearArea(0, j, cell.GetCols(icurrentsheet), j, icurrentsheet, 1)
                                        Exit For
                                    End If
                                Next
                                ' The unqualified InsertCopy resolves to this class's private
                                ' version. Because clTempRow lies past the last data row, it adds
                                ' the page and advances num1 before the rows below are computed.
                                InsertCopy(cell, icurrentsheet, num1, clTempRow, RowPageCount, RowTextCount, iRowDataBegin, ColBegin, False)
                                cell.SetCellDouble(intPriceFeeOne, num1 * RowPageCount + iRowDataBegin + RowTextCount - 2, icurrentsheet, totle)
                                cell.SetCellString(2, num1 * RowPageCount + iRowDataBegin + RowTextCount - 2, icurrentsheet, "合计")
                                cell.SetCellDouble(intPriceFeeOne, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, part)
                                cell.SetCellString(2, num1 * RowPageCount + iRowDataBegin + RowTextCount - 1, icurrentsheet, "单价")
                            End If


                        End If

                        clTempRow = clTempRow + 1
                    End If

                Next

            End With
        Catch ex As Exception
            ' priceRow still holds the item being handled when the error occurred, so the message
            ' names it. Pages already written stay in the sheet, and the finishing steps below
            ' still run.
            System.Windows.Forms.MessageBox.Show("单价生成错误，错误位置在清单项【" & priceRow.Item("code") & "  " & priceRow.Item("name") & "】！", "报表信息", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        Finally

        End Try

        Dim psp As New SetPage
        ' Page setup is applied from the final page count num1 and the page height.
        SetPage.setP(cell, num1, RowPageCount)

        ' The first RowPageCount rows are the template page. When num1 shows that pages were
        ' added, those rows are deleted so the printed report begins with the first added page.
        If num1 > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        WriteWorkSheet = True
        Proc001.Close()
        Proc001 = Nothing

    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Fills frmReportProjPrice1 from the saved option string and shows it. If the dialog's result
    ''' string is Nothing or differs from the saved one, it is saved and the function returns True;
    ''' otherwise the function ends without a Return and yields False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As String
        ' If loading fails, strOption stays Nothing and the dialog opens with its own defaults.
        Try
            strOption = LoadOption()
        Catch ex As Exception
        End Try

        With New frmReportProjPrice1
            If Not strOption Is Nothing Then
                Try
                    Dim re() As String = strOption.Split("@"c)
                    ' Field 0 sets CheckBox1 either way. Field 1 maps to CheckBoxGlj, 4 to
                    ' checkGljDetail, 5 to CheckNotShowFeeBase, 6 to CheckBoxChange and 7 to
                    ' CheckBoxContinues, and these can only switch their boxes on. Field 2 picks
                    ' one of five numbering buttons, with field 3 giving the label text for style
                    ' 50.
                    If re(0) = "1" Then .CheckBox1.Checked = True Else .CheckBox1.Checked = False
                    If re(1) = "1" Then .CheckBoxGlj.Checked = True
                    If re(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf re(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf re(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf re(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf re(2) = "50" Then

                        .btn5.Checked = True
                        .TextBoxSplit.Text = re(3)
                    End If
                    If re(4) = "1" Then .checkGljDetail.Checked = True
                    If re(5) = "1" Then .CheckNotShowFeeBase.Checked = True '2006.8.31
                    If re(6) = "1" Then .CheckBoxChange.Checked = True
                    If re(7) = "1" Then .CheckBoxContinues.Checked = True
                    ' The end checkboxes are set only when there are at least 10 fields; otherwise
                    ' they keep the dialog defaults.
                    If re.Length >= 10 Then
                        If re(8) = "1" Then .CkbTotalEnd.Checked = True Else .CkbTotalEnd.Checked = False
                        If re(9) = "1" Then .CkbPriceEnd.Checked = True Else .CkbPriceEnd.Checked = False
                    End If

                Catch ex As Exception
                End Try
            End If
            .ShowDialog()
            ' A result of Nothing is also passed to SaveOption.
            If .st Is Nothing OrElse (Not .st.Equals(strOption)) Then
                SaveOption(.st)
                Return True
            End If
        End With

    End Function


    ''' <summary>
    ''' Starts a new page when curRow is -1 or has run past the data area of page iPageCount, then
    ''' advances iPageCount and curRow by reference; otherwise it changes nothing. Any error is
    ''' swallowed.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                ' With RowPageCount 40, RowBegin 6, RowTextCount 30 and iPageCount 1, the last
                ' data row is 75, so curRow 76 triggers a new page.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    If newPrice Then
                        ' newPrice copies the template page (rows 1 to RowPageCount); otherwise
                        ' the current page is copied, so a continuation page keeps that page's
                        ' filled header and footer.
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        ' The block is added at the end of the sheet. A failed insert is ignored,
                        ' and the page break and paste still run on the existing rows.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception
                    End Try
                    ' Sets the page break at the first row of the new block, which starts at the
                    ' row count minus RowPageCount.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)   '插入分页符
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    ' curRow becomes the new page's first data row, 86 in the example, and that
                    ' data area, rows 86 to 115, is cleared of the copied contents.
                    curRow = iPageCount * RowPageCount + RowBegin  '清空当前行的数据
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With

        Catch ex As Exception

        End Try



    End Function



    ''' <summary>
    ''' Replaces placeholders in one page's header rows (RowHeadBegin to RowHeadEnd) and footer rows
    ''' (RowBottonBegin to RowBottonEnd), across columns 1 to the column count minus 1. Any error
    ''' ends the pass silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            With cell
                Dim r As Integer, c As Integer
                For r = RowHeadBegin To RowBottonEnd
                    ' Jumping r from the row after the header to the footer's first row skips the
                    ' data area.
                    If r = RowHeadEnd + 1 Then r = RowBottonBegin
                    For c = 1 To .GetCols(curSheet) - 1
                        Dim sString As String = .GetCellString(c, r, curSheet) & ""
                        Dim strstring As String = sString
                        ' Only the first "{...}" in a cell is handled: s runs from the first "{"
                        ' to the first "}", braces included. A cell with no "}", or with the first
                        ' "}" before the first "{", is left alone.
                        If InStr(sString, "{") > 0 And InStr(sString, "}") > 0 And InStr(sString, "{") < InStr(sString, "}") Then

                            Dim s As String = sString.Substring(InStr(sString, "{") - 1, InStr(sString, "}") - InStr(sString, "{") + 1)

                            ' {deunit}, in any letter case, is replaced by the row's field named
                            ' by the text between the braces.
                            If s.ToUpper = "{deunit}".ToUpper Then
                                sString = Replace(sString, s, dtRow(s.Substring(1, s.Length - 2)))

                            ElseIf s.ToUpper = "{DECODE}" Then
                                Dim strConsos As String
                                Dim dtConsos As DataTable

                                strConsos = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")

                                dtConsos = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strConsos).Tables(0)
                                Dim strstocksum2 As String = ""
                                For Each drr As DataRow In dtConsos.Rows
                                    Dim s2 As String = Trim(drr.Item(0))

                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters: "AB1001" becomes "1001" and "X12"
                                    ' becomes "12", while "AB" is kept as is.
                                    If s2.Length > 2 Then
                                        If (Left(s2, 1) <> "0") And (Left(s2, 1) <> "1") And (Left(s2, 1) <> "2") And (Left(s2, 1) <> "3") And (Left(s2, 1) <> "4") And (Left(s2, 1) <> "5") And (Left(s2, 1) <> "6") And (Left(s2, 1) <> "7") And (Left(s2, 1) <> "8") And (Left(s2, 1) <> "9") Then
                                            s2 = Right(s2, s2.Length - 1)
                                            If (Left(s2, 1) <> "0") And (Left(s2, 1) <> "1") And (Left(s2, 1) <> "2") And (Left(s2, 1) <> "3") And (Left(s2, 1) <> "4") And (Left(s2, 1) <> "5") And (Left(s2, 1) <> "6") And (Left(s2, 1) <> "7") And (Left(s2, 1) <> "8") And (Left(s2, 1) <> "9") Then
                                                s2 = Right(s2, s2.Length - 1)
                                            End If
                                        End If

                                    End If
                                    strstocksum2 += "," + s2
                                Next
                                '------------------2007,6,20 修改原因：截取（1-20）左边的数字
                                If strstocksum2.Length > 0 Then
                                    ' Removes the leading comma, so ",1001,2002" becomes
                                    ' "1001,2002"; with no rations the placeholder becomes empty.
                                    strstocksum2 = Right(strstocksum2, strstocksum2.Length - 1)
                                End If

                                sString = Replace(sString, s, strstocksum2)
                            ElseIf s = "{DECODEANDNUM}" Then
                                Dim strConsos As String
                                Dim dtConsos As DataTable

                                strConsos = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")

                                dtConsos = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strConsos).Tables(0)
                                Dim strstocksum2 As String = ""
                                For Each drr As DataRow In dtConsos.Rows
                                    Dim s2 As String = Trim(drr.Item(0))
                                    If s2.Length > 2 Then
                                        If (Left(s2, 1) <> "0") And (Left(s2, 1) <> "1") And (Left(s2, 1) <> "2") And (Left(s2, 1) <> "3") And (Left(s2, 1) <> "4") And (Left(s2, 1) <> "5") And (Left(s2, 1) <> "6") And (Left(s2, 1) <> "7") And (Left(s2, 1) <> "8") And (Left(s2, 1) <> "9") Then
                                            s2 = Right(s2, s2.Length - 1)
                                            If (Left(s2, 1) <> "0") And (Left(s2, 1) <> "1") And (Left(s2, 1) <> "2") And (Left(s2, 1) <> "3") And (Left(s2, 1) <> "4") And (Left(s2, 1) <> "5") And (Left(s2, 1) <> "6") And (Left(s2, 1) <> "7") And (Left(s2, 1) <> "8") And (Left(s2, 1) <> "9") Then
                                                s2 = Right(s2, s2.Length - 1)
                                            End If
                                        End If
                                    End If
                                    strstocksum2 += "," + s2 + "*" + Val(Trim(drr.Item(1) & "")).ToString
                                Next
                                '------------------2007,6,20 修改原因：截取（1-20）左边的数字
                                If strstocksum2.Length > 0 Then strstocksum2 = Right(strstocksum2, strstocksum2.Length - 1)
                                sString = Replace(sString, s, strstocksum2)

                            ElseIf InStr(s, "{主材}") > 0 Then
                                sString = Replace(sString, s, strZC)
                            ElseIf InStr(s, "{主材/单位}") > 0 Then
                                sString = Replace(sString, s, strZcUnit)
                            ElseIf InStr(s, "{业主供材}") > 0 Then
                                sString = Replace(sString, s, strYZGC)
                            ElseIf InStr(s, "{业主供材/单位}") > 0 Then
                                sString = Replace(sString, s, strYzgcUnit)
                            End If
                        End If
                        ' A cell is written back only when a replacement changed its text.
                        If strstring <> sString Then
                            .SetCellString(c, r, curSheet, sString)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Writes one data row onto sheet row curRow, with column i taking the field named by header
    ''' key i minus its brackets. A column whose key is too short, or whose field the row lacks, is
    ''' skipped, because each column's error is swallowed.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim strKey As String
        Try
            Dim decData As Decimal
            Dim strData As String
            With cell
                For i As Integer = 1 To ColCount
                    Try
                        ' Keys are stored as "[name]"; a length over 2 means the brackets hold at
                        ' least one character.
                        If strFiled(i).Length > 2 Then
                            strKey = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If strKey = "memo" Then
                                ' The memo table covers all prices and is loaded once per
                                ' WriteWorkSheet run. Names come from the union of the manual,
                                ' material, machine, assort and semi-price tables, and only
                                ' non-blank memos are kept.
                                If dtMemo Is Nothing Then
                                    Dim strSqlMemo As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                     " , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial " & _
                                    " union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C" & _
                                     " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSqlMemo).Tables(0)
                                End If
                                ' Matches the memo by price id and by the row's name, with quotes
                                ' doubled. When several memos match, the first in view order is
                                ' used.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & CStr(DtRow!name & "").Replace("'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row!memo)
                                End If

                            ElseIf DtRow(strKey) IsNot DBNull.Value Then
                                ' A "usercode" field is written as text, so a code like "01" keeps
                                ' its leading zero instead of going through the numeric branch;
                                ' this key match is case-sensitive.
                                If strKey = "usercode" Then       '暂时解决此问题
                                    strData = CStr(DtRow(strKey))

                                    .SetCellString(i, curRow, curSheet, strData)
                                ElseIf IsNumeric(DtRow(strKey)) Then
                                    decData = DtRow(strKey)
                                    ' Numeric zeros are not written, so the cell stays blank.
                                    If decData <> 0 Then
                                        .SetCellDouble(i, curRow, curSheet, decData)
                                    End If
                                Else
                                    strData = CStr(DtRow(strKey))
                                    .SetCellString(i, curRow, curSheet, strData)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("出错了3   " & ControlChars.Cr & "出错了3   " + ControlChars.Cr + "出错了3   " + ControlChars.Cr + "出错了3   " & ControlChars.Cr + "出错了3   " + ControlChars.Cr + "出错了3   " + ControlChars.Cr + "出错了3   " & ControlChars.Cr + "出错了3   " + ControlChars.Cr + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shared across every instance and call. WriteWorkSheet clears them for each item, and
    ''' ReportFillHeadBottonOther reads them for the {主材}, {主材/单位}, {业主供材} and {业主供材/单位}
    ''' placeholders.
    ''' </summary>
    Public Shared strZC As String
    Public Shared strZcUnit As String
    Public Shared strYZGC As String
    Public Shared strYzgcUnit As String
End Class
