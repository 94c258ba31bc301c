Imports System.data.sqlclient
Imports System.windows.forms
Imports WaterCost.Module

''' <summary>
''' Fills unit price analysis pages on an AxCell sheet, one block of pages per bill item. W01 to W05
''' share one flow: load the items, start a page per item, fill head and bottom, and list fee rows
''' with the resource rows of each fee type under them. A new page starts whenever the detail area
''' is full. The methods differ in how resource rows are built and in whether a total and unit price
''' are placed at the end.
''' </summary>
Public Class ReportWritePrice

#Region "成员变量"
    ''' <summary>
    ''' When False, fee rows of type "2" or "8" are not written in any of the reports. The resource
    ''' rows under them are still listed.
    ''' </summary>
    Dim showCLFandWJJ As Boolean  '是否显示材料费单价
    ''' <summary>
    ''' Set once by the constructor and never replaced. Every W method takes its connection for all
    ''' of its queries, and FillCellData uses it to load dtMemo, so all reports run on one instance
    ''' read the same database.
    ''' </summary>
    Dim _item As WaterCost.Module.ItemModule
    ''' <summary>
    ''' Memo lookup table. FillCellData loads it on first use, and it is kept for the life of this
    ''' instance.
    ''' </summary>
    Dim dtMemo As DataTable = Nothing
#End Region

    ''' <summary>
    ''' item supplies the connection used by every query in this class.
    ''' </summary>
    Sub New(ByVal item As WaterCost.Module.ItemModule, ByVal _showCLFandWJJ As Boolean)
        ' item is stored as given and is not checked here, so a Nothing item only fails at the
        ' first query of a report, which runs outside the Try and raises to the caller.
        _item = item
        ' The flag is read for every fee row in all five reports and cannot be changed after
        ' construction, so a caller that needs the other setting builds a new instance.
        showCLFandWJJ = _showCLFandWJJ
    End Sub

#Region "打印综合价格计算表"
    ''' <summary>
    ''' Writes one block of pages per item with fee rows and resource rows under each fee row.
    ''' Depending on blnTotalEnd and blnPriceEnd, it also writes the total and unit price at the
    ''' bottom. Main materials carry their amount as a percentage memo. isshowMemoSpecial decides
    ''' whether resource rows show their own memo or the one looked up from ration details. Every
    ''' return gives True.
    ''' </summary>
    Public Function W01(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer, _
         ByVal intSum As Integer, _
         ByVal intGljCode As Integer, _
         ByVal intGljDetail As Integer, _
         ByVal intReport As Integer, _
         ByVal intUnit As Integer, _
         ByVal blnReportContinuous As Boolean, _
         ByVal GljcodeUsered() As String, _
         ByVal blnShowFeeBase As Boolean, _
         ByVal blnChangeFeeBase As Boolean, _
         ByVal LX As Integer, _
         ByVal ID As Integer, _
         ByVal SheetCur As Integer, _
         ByVal blnTotalEnd As Boolean, _
         ByVal blnPriceEnd As Boolean, _
         Optional ByVal isshowMemoSpecial As Boolean = False) As Boolean
        ' PR_Report_ProjPrice returns one row per item for intReport, LX and ID. Its rows drive
        ' the loop and the progress count. The loop reads priceid, FeesortId, SortID, Deunit,
        ' unit, code and name from them.
        Dim sqlFee As String = " exec PR_Report_ProjPrice  " & intReport & ", " & LX & "," & ID & " "
        Dim dtFee As DataTable
        ' Only the first result table is used. The three columns added below are filled on these
        ' same DataRow objects, which are then passed to the head and bottom fills, so each fill
        ' sees the sort names of its own item.
        dtFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlFee).Tables(0)
        ' Main-material codes, used only for the percentage memo below.
        Dim sqlZcf As String = "  select MaterialCode from dbo.PriceMaterial where IsMainMaterial=1"
        Dim dtZcf As DataTable
        ' Read once per call. Each resource row of each item is compared with every code in this
        ' table, so the memo step makes items times resource rows times main materials
        ' comparisons.
        dtZcf = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlZcf).Tables(0)


        ' Page counter for the whole call, starting at 0. The InsertCopy calls advance it by
        ' reference when they add a page, and both the row arithmetic below and the page finishing
        ' after the loop read its current value.
        Dim icm As Integer
        ' Holds the serial text last written in column 1. In mode 50 it is reassigned only while
        ' GljcodeUsered has an entry for intUno; otherwise the text it already holds is written
        ' again.
        Dim strM As String = ""

        ' blnDe decides for each fee row whether the row itself is written. blnResult is only set
        ' to True just before each return.
        Dim blnDe, blnResult As Boolean
        Dim i As Integer
        Dim FeeRow As DataRow
        ' Declared outside the Try because the page finishing after it reads the page height. It
        ' stays 0 if the Try fails before the table properties are read.
        Dim RowPageCount As Integer

        Dim frmPb As New frmReportPB
        ' The window stays open for the whole run. It is closed either by the early return for a
        ' negative FeesortId or after page finishing at the end.
        frmPb.Show()
        ' Running serial for resource rows. It is set to 0 before each reported item is built, and
        ' again for each fee row when blnReportContinuous is False, so this initial 1 is never
        ' written.
        Dim intUno As Integer = 1
        ' These columns are filled for each row below, before the row is passed to the head and
        ' bottom fills.
        dtFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtFee.Columns.Add(New DataColumn("SortCode", GetType(String)))
        dtFee.Columns.Add(New DataColumn("FeeSortName", GetType(String)))

        ' Only the first ItemSetup row is used. This runs outside the Try, so an empty ItemSetup
        ' raises to the caller.
        Dim dtSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        Dim rowSet As DataRow
        ' rowSet is passed unchanged to ReportCommon.ReportFillHeadBotton for every item of this
        ' call, so all pages share one set of ItemSetup values.
        rowSet = dtSet.Rows(0)
        Try
            ' All sheet work runs inside With cell, so the calls starting with a dot, such as
            ' .ClearArea and .GetCellString, act on the AxCell passed in.
            With cell
                Dim curSheet As Integer = SheetCur
                Dim ColumnCount As Integer
                Dim ColCount As Integer, RowTextCount As Integer
                ' strFiled and intNumDigital are indexed by column number. Both are passed
                ' unchanged to ReportCommon.FillCellData for fee rows and to this class's
                ' FillCellData for resource rows, and strFiled is also searched for the TOTAL
                ' column.
                Dim strFiled() As String, intNumDigital() As Integer

                ' The page layout is read once per call, so every item of this report uses the
                ' same page height, head height and detail area height.
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColumnCount, ColCount, strFiled, intNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, ColCount, RowTextCount, ColumnCount)

                ' The bar's range is the number of returned rows. Each row advances it by one,
                ' including rows that intReport 0 skips as repeats.
                frmPb.setPB(dtFee.Rows.Count, 0, "单价分析表")
                ' Holds the priceid values already reported in this call. Contains compares the
                ' boxed Integers by value, so a repeated priceid is found in whatever order the
                ' rows arrive.
                Dim priceids As New ArrayList
                Dim blnNeedreportPricefee As Boolean = True

                ' Each dtFee row makes one pass. Repeats under intReport 0 only get their sort
                ' names filled and then move on to the next row.
                For Each FeeRow In dtFee.Rows
                    ' Reset to 1 for every row, so a failed lookup for one item never carries over
                    ' the previous item's value.
                    Dim deNum As Double = 1
                    Try
                        ' deNum is the first column returned, dbo.FUN_GetUnitPreNum of the item's
                        ' Deunit; the other two columns are not read. Any failure, including a
                        ' null that cannot convert to Double, leaves deNum at 1. Quotes are
                        ' doubled so the unit text can contain apostrophes.
                        deNum = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", CStr(FeeRow("Deunit") & "").Replace("'", "''"), CStr(FeeRow("unit") & "").Replace("'", "''"))).Tables(0).Rows(0).Item(0)
                    Catch ex As Exception

                    End Try


                    ' When PBAdd returns True, the remaining items are skipped. Pages already
                    ' built are kept, and the page finishing after the Try still runs.
                    If frmPb.PBAdd(1) Then GoTo lab
                    Dim priceId As Integer, sortId As Integer
                    ' A null or non-numeric priceid raises here into the outer Catch, which names
                    ' the item and ends the loop.
                    priceId = CInt(FeeRow.Item("priceid"))
                    Dim sortname As String = ""
                    ' A null FeesortId cannot convert to Integer and raises here into the outer
                    ' Catch, before the negative check further down is reached. Here the value
                    ' only selects the fee-sort name.
                    sortId = FeeRow.Item("FeesortId")


                    ' FeeSortName stays empty unless exactly one ItemFetchFeeSort row matches.
                    Dim feeSort As String = String.Format("select FeeSort  from dbo.ItemFetchFeeSort where FeeSortID={0} ", sortId)
                    ' sortId is an Integer formatted straight into the SQL text, so that text
                    ' holds only digits and possibly a minus sign.
                    Dim feeSortTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, feeSort).Tables(0)
                    Dim feeSortName As String = ""
                    ' Zero matching rows, or more than one, leave the name empty.
                    If feeSortTable.Rows.Count = 1 Then
                        feeSortName = feeSortTable.Rows(0).Item("FeeSort")
                    End If

                    ' Kept as Object and concatenated into the SQL below, so its text form is used
                    ' exactly as it appears in the result row.
                    Dim sortnum As Object = FeeRow("SortID")
                    ' Sort name and code stay empty unless the query returns a row.
                    Dim sqlsortinfo As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortnum & "  order by B.sortid ", priceId)
                    ' top 1 returns at most one row, so the Count = 1 test below fails only when
                    ' nothing matches.
                    Dim dtSortInfo As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsortinfo).Tables(0)
                    Dim sortcode As String = ""
                    If dtSortInfo.Rows.Count = 1 Then
                        sortname = dtSortInfo.Rows(0).Item("SortName")
                        sortcode = dtSortInfo.Rows(0).Item("SortCode")
                    End If
                    ' These three assignments run for every row, including repeats that are not
                    ' reported, so each row in dtFee carries its own sort names.
                    FeeRow("SortName") = sortname
                    FeeRow("SortCode") = sortcode
                    FeeRow("FeeSortName") = feeSortName
                    ' With intReport 0, each priceid is reported once. Later rows with a priceid
                    ' already seen only get their sort columns filled. Any other intReport reports
                    ' every row.
                    If intReport = 0 Then
                        ' A repeat adds no page and no detail rows. It has still advanced the
                        ' progress bar above.
                        If priceids.Contains(priceId) Then
                            blnNeedreportPricefee = False
                        Else
                            priceids.Add(priceId)
                            blnNeedreportPricefee = True
                        End If
                    Else
                        blnNeedreportPricefee = True
                    End If
                    ' Everything from here to lab1 builds the pages of one item. None of it runs
                    ' for a repeated priceid.
                    If blnNeedreportPricefee Then
                        ' Numbering starts again for each reported item.
                        intUno = 0
                        Dim FeeSortId As Integer = CInt(FeeRow("FeesortId"))

                        ' A negative FeesortId stops the whole report at this item. The warning is
                        ' shown, the progress window is closed, and True is returned at once
                        ' without the page finishing after the Try.
                        If FeeSortId < 0 Then
                            ' Only the first item with a negative FeesortId is named. Pages
                            ' already built for earlier items stay on the sheet, and the SetPage
                            ' call and row deletion after the Try are not run.
                            MessageBox.Show("清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPb.Close()
                            frmPb = Nothing
                            blnResult = True
                            Return blnResult
                        End If

                        ' GetReportPriceFee fills FeeBase with the fee rows and dtMain with the
                        ' resource rows that are listed under them by GljSort.
                        Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortId)
                        Dim dtHuizong As DataTable = Nothing
                        Dim dtMain As DataTable
                        Dim FeeBase As DataTable
                        ' FeeBase and dtMain come back through reference arguments and are edited
                        ' in place below: columns are added, prices are rescaled, and cell values
                        ' change before the rows are written.
                        fee.GetReportPriceFee(priceId, FeeBase, dtMain, dtHuizong)

                        ' Page icm covers rows icm * RowPageCount + 1 to (icm + 1) * RowPageCount.
                        ' ColCount is passed where InsertCopy takes the row offset of the detail
                        ' area, and ColumnCount where it takes the column count. In these methods
                        ' ColCount is therefore a row offset and ColumnCount a number of columns.
                        ' With RowPageCount 40, ColCount 6, RowTextCount 30 and icm 2, the head
                        ' runs from row 81 to 86, detail rows start at 86, and the bottom runs
                        ' from 116 to 120. Every row number for this item is computed from icm as
                        ' it stands after this call.
                        ReportCommon.InsertCopy(cell, curSheet, icm, -1, RowPageCount, RowTextCount, ColCount, ColumnCount, True)
                        ' ReportFillHeadBottonOther runs between the two ReportCommon fills, so it
                        ' works on the cells as the first fill left them, and the last fill sees
                        ' its replacements. The last argument tells the first fill whether
                        ' intReport is non-zero.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, intReport <> 0)
                        ' ReportFillHeadBottonOther, defined below, handles only "{deunit}",
                        ' "{DECODE}" and "{DECODEANDNUM}".
                        ReportFillHeadBottonOther(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, rowSet)

                        ' Next detail row to write. It moves down after each written row, and the
                        ' InsertCopy calls may move it to the first detail row of a newly added
                        ' page.
                        Dim curRowPrice As Integer = icm * RowPageCount + ColCount
                        ' Clears the new page's detail area, columns 1 to ColumnCount over
                        ' RowTextCount rows, so copied rows do not show where fewer detail rows
                        ' are written.
                        .ClearArea(1, curRowPrice, ColumnCount, curRowPrice + RowTextCount - 1, curSheet, 1)
                        ' Receives the percentage memo of main materials.
                        dtMain.Columns.Add(New DataColumn("memo", GetType(String)))
                        '获取配比信息
                        Dim MainDr As DataRow
                        ' Every resource row is rescaled and checked for a main-material memo
                        ' here, before anything is written, so the listing below shows the
                        ' rescaled prices.
                        For Each MainDr In dtMain.Rows
                            ' By the end, ChangeZcfdBiLi holds the leading number of unit, unit
                            ' holds the leading number of sunit, and aprice holds the divisor
                            ' applied to both prices.
                            Dim ChangeZcfdBiLi As Decimal
                            Dim aprice As Decimal
                            Dim unit As Decimal


                            ChangeZcfdBiLi = 0
                            ' Val reads leading digits and stops at the first other character, so
                            ' "100m3" gives 100 and "m3" gives 0, which the next test turns into
                            ' 1.
                            ChangeZcfdBiLi = Val(MainDr.Item("unit"))
                            If ChangeZcfdBiLi = 0 Then
                                ChangeZcfdBiLi = 1
                            End If
                            unit = 0
                            ' sunit is read the same way, and its leading number becomes the
                            ' numerator of the divisor.
                            unit = Val(MainDr.Item("sunit"))
                            If unit = 0 Then
                                unit = 1
                            End If

                            ' Prices are rescaled from unit to sunit using the leading number Val
                            ' reads from each string, and a 0 (no leading number) is taken as 1.
                            ' For unit "100m3" and sunit "m3" the divisor is 1 / 100, so an Aprice
                            ' of 12 becomes 1200. When unit is not "t" but sunit is, the divisor
                            ' is fixed at 1000, so 3500 becomes 3.5. When neither string starts
                            ' with a number the divisor is 1 and prices are unchanged. Aprice and
                            ' Lprice are divided in place, so running this over the same dtMain
                            ' twice rescales twice.
                            aprice = unit / ChangeZcfdBiLi
                            If (MainDr.Item("unit") <> "t") And (MainDr.Item("sunit") = "t") Then
                                aprice = 1000
                            End If
                            MainDr.Item("Aprice") = MainDr.Item("Aprice") / aprice
                            MainDr.Item("Lprice") = MainDr.Item("Lprice") / aprice
                            ' The whole main-material list is scanned with no early exit. A later
                            ' match only writes the same memo again.
                            For i = 0 To dtZcf.Rows.Count - 1
                                ' Main materials, as flagged by IsMainMaterial, get a memo of
                                ' amount / 100 rounded to 2 places followed by "%". An amount of
                                ' 105 gives "1.05%". The match uses String.Equals, so it is
                                ' case-sensitive and succeeds only when gljcode holds a string.
                                If CStr(dtZcf.Rows(i).Item("materialcode")).Equals(MainDr.Item("gljcode")) Then ''主材用量
                                    ' The amount is divided by 100 before rounding to two places,
                                    ' so 33.336 gives 0.33336 and then "0.33%".
                                    MainDr.Item("memo") = Math.Round(CDbl(MainDr.Item("amount") / 100), 2) & "%"
                                End If
                            Next
                        Next
                        ' Receives the text split off the name below.
                        FeeBase.Columns.Add(New DataColumn("memo", GetType(String)))
                        Dim Drfee As DataRow
                        ' Fee rows are handled in FeeBase order. For each one the display values
                        ' are adjusted, the row is written if shown, and its resource rows follow
                        ' directly beneath it.
                        For Each Drfee In FeeBase.Rows
                            '分别显示预算价 、合计价，实则只显示价格不显示合计，其他显示合计
                            If Not blnShowFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = 0
                            End If

                            Try
                                ' A name containing "____" is split. The text before the first
                                ' marker becomes the name and the text after it goes to memo;
                                ' anything after a second marker is dropped. An error here only
                                ' shows a message box, and the row is still processed.
                                Dim str As String() = Split(Drfee.Item("name").ToString, "____")
                                ' A name without the marker splits into one part, so the name and
                                ' memo are left as they were.
                                If str.Length > 1 Then
                                    Drfee.Item("name") = str(0) & ""
                                    Drfee.Item("memo") = str(1) & ""
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try


                            ' Swaps amount and price on percentage rows that have a price.
                            If blnChangeFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = Drfee.Item("amount")
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = tempObj
                            End If

                            '取费显示类型
                            Dim typeName As String
                            ' GetFormulaType is given the fee row's third column. Its result is
                            ' used as an exact code: "16" marks custom rows, and "2" and "8" are
                            ' the types hidden when showCLFandWJJ is False. It is also used inside
                            ' "GljSort in (...)", so it must be empty or a list RowFilter can
                            ' parse. An empty value lists no resource rows under this fee row.
                            typeName = fee.GetFormulaType(Drfee.Item(2))

                            '判断是否为空行
                            If typeName <> CStr(16) Then
                                ' blnDe starts True for every non-custom fee row and is cleared
                                ' only by the showCLFandWJJ rule.
                                blnDe = True
                                If Not showCLFandWJJ AndAlso (typeName = CStr(2) Or typeName = CStr(8)) Then
                                    blnDe = False
                                End If
                                If blnDe Then
                                    ' Called before each written row, so a full detail area moves
                                    ' output to a new page first. The ReportCommon version is used
                                    ' here, with the same arguments the class's own InsertCopy
                                    ' gets below.
                                    ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                    ' Fee rows go through ReportCommon.FillCellData, which takes
                                    ' no priceid or memo flag. Resource rows below use this
                                    ' class's FillCellData.
                                    ReportCommon.FillCellData(cell, curSheet, Drfee, curRowPrice, ColumnCount, strFiled, intNumDigital)
                                    curRowPrice += 1
                                End If
                            End If
                            Dim usercodes() As String = Nothing
                            If typeName = CStr(16) Then
                                ' Splitting on a single space keeps empty entries, so "A1  B2"
                                ' gives "A1", "" and "B2", and the second custom row gets an empty
                                ' UserCode.
                                usercodes = CStr(Drfee.Item("UserCode")).Split(" "c)
                            End If
                            ' In detail mode 1 only custom rows (type "16") are listed under a fee
                            ' row, and rows of other sorts are left out. Custom rows take their
                            ' UserCode by position from the fee row's UserCode split on spaces.
                            ' Rows past the end of that list keep their own code.
                            If intGljDetail = 1 Then
                                If typeName <> "" Then
                                    ' The filter is set on dtMain.DefaultView, which is shared, so
                                    ' it stays in place until the next fee row sets its own.
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        ' In this mode, rows of other sorts pass the filter but
                                        ' are not written, and they do not move curRowPrice.
                                        If typeName = CStr(16) Then ''自定义行
                                            ' usercodes is set only for type "16", which is the
                                            ' case tested just above, so it is never Nothing here.
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                            ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                            FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, isshowMemoSpecial)
                                            curRowPrice += 1
                                        End If
                                    Next
                                End If
                            End If
                            ' Otherwise every resource row of the listed sorts is written under
                            ' its fee row and numbered in column 1 according to intGljCode. 10
                            ' writes nothing, 20 writes "3", 30 writes "(3)", 40 writes "3)", and
                            ' 50 takes the text from GljcodeUsered. Custom rows are written but
                            ' not numbered.
                            If intGljDetail <> 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    ' With blnReportContinuous False, numbering restarts at 1 for
                                    ' each fee row. With True it runs on across fee rows, but it
                                    ' is still reset for each item.
                                    If blnReportContinuous = False Then
                                        intUno = 0
                                    End If

                                    ' The view follows the filter, so i indexes only the rows of
                                    ' the listed sorts, in the view's order.
                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        ' This edits dtMain itself, so the zeroed price and amount
                                        ' and the unit "元" stay on the row if a later fee row
                                        ' selects it again.
                                        If Not blnShowFeeBase AndAlso dtMain.DefaultView(i).Row.Item("unit") = "%" Then
                                            dtMain.DefaultView(i).Row.Item("price") = 0
                                            dtMain.DefaultView(i).Row.Item("amount") = 0
                                            dtMain.DefaultView(i).Row.Item("unit") = "元"
                                        End If
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                ' The assigned UserCode stays on the dtMain row, so
                                                ' a later fee row that lists the same row shows it
                                                ' too.
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                        End If
                                        ' This is the class's own InsertCopy, defined below, while
                                        ' fee rows use ReportCommon.InsertCopy.
                                        InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                        ' isshowMemoSpecial is passed on. True writes each row's
                                        ' memo column, which holds the main-material percentage
                                        ' where one was set; False looks the memo up by priceid
                                        ' and name.
                                        FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, isshowMemoSpecial)

                                        ' Only the serial is handled by these branches. The row
                                        ' itself has already been written above.
                                        If typeName <> CStr(16) Then '自定义行没有序号
                                            intUno = intUno + 1
                                            ' Besides 10, any value not listed below also writes
                                            ' nothing, though intUno still counts the row.
                                            If intGljCode <> 10 Then
                                                If intGljCode = 20 Then
                                                    ' Mode 20 writes the bare serial, so the third
                                                    ' listed row shows 3.
                                                    strM = intUno.ToString
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 30 Then
                                                    strM = "(" & intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 40 Then
                                                    strM = intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 50 Then
                                                    ' With intUno 3, GljcodeUsered needs an upper bound
                                                    ' of at least 2 to supply entry 2. A Nothing array
                                                    ' makes UBound raise, which ends in the outer Catch.
                                                    If UBound(GljcodeUsered) >= intUno - 1 Then
                                                        strM = GljcodeUsered(intUno - 1)
                                                    End If
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                End If
                                            End If
                                        End If
                                        ' Advanced for every listed row, whether it was numbered
                                        ' or not.
                                        curRowPrice += 1
                                    Next
                                End If
                            End If
                        Next

                        ' Leaves one empty row after the item's last detail row. The total
                        ' placement below compares curRowPrice with this row already counted.
                        curRowPrice += 1

                        ' The TOTAL column is found by field name with brackets removed, ignoring
                        ' case, so "[total]" matches. strFiled is indexed by column number.
                        ' Without such a field, intCols stays at the sheet's column count.
                        Dim intCols As Integer = .GetCols(curSheet)
                        For i = 0 To strFiled.Length - 1
                            If Not strFiled(i) Is Nothing Then
                                ' The loop starts at index 0 and stops at the first match, so the
                                ' lowest-numbered matching column wins.
                                If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    intCols = i
                                    Exit For
                                End If
                            End If
                        Next
                        '设置单价值
                        If (blnTotalEnd = False) And (blnPriceEnd = False) Then
                            GoTo lab1
                        End If

                        ' The placement cases are tested one after another. The first two end with
                        ' GoTo lab1, so at most one of the three places values.
                        If (blnTotalEnd = True) Then
                            If (blnPriceEnd = False) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    ' Only column 2 is compared, with spaces removed, against four
                                    ' labels. Any other text in that column is passed over.
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        ' The value is read from the TOTAL column of the matched
                                        ' row. With no match, total stays 0 and 0 is still written
                                        ' below.
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        ' The whole matched row is cleared from column 0, so its
                                        ' label does not appear twice once the value is written at
                                        ' B - 1.
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, total)
                                ' The label written is always "合计", whichever of the four labels
                                ' was matched.
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "合计")
                                GoTo lab1
                            End If
                        End If
                        If (blnPriceEnd = True) Then
                            If (blnTotalEnd = False) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        ' Unlike the total-only case, the matched row is not
                                        ' cleared here. Its label and value stay where they were
                                        ' found unless that row is B - 1.
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        Exit For
                                    End If
                                Next
                                ' With deNum 100 and a total of 2500 the price is 25. When the
                                ' deNum lookup failed, deNum is 1 and the price equals the total.
                                price = total / deNum
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                                GoTo lab1
                            End If
                        End If
                        ' When the last detail row is B - 1 itself, curRowPrice is B + 1 here, and
                        ' neither branch below places a total or price.
                        If (blnTotalEnd = True And blnPriceEnd = True) Then
                            ' This branch needs at least one detail row still free after the empty
                            ' row, and its searches start at B - 1 rather than B.
                            If curRowPrice <= (icm * RowPageCount + ColCount + RowTextCount - 1) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, "合计")
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            ElseIf curRowPrice = (icm * RowPageCount + ColCount + RowTextCount) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                          .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '自动加行
                                InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, "合计")
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            End If
                        End If
' Target of the GoTo jumps above. The item ends here and the loop moves to the next row.
lab1:
                    End If
                Next
' Reached when PBAdd returns True. The rest of the With block is skipped and page finishing
' follows.
lab:
            End With
        Catch ex As System.Exception
            ' Any other error names the item being processed, leaves the loop and still falls
            ' through to page finishing. The method returns True either way.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
        ' This runs after a stop, after an error caught above, and after a normal end, but not
        ' after the negative-FeesortId return.
        Dim objSetPage As New SetPage()
        objSetPage.setP(cell, icm, RowPageCount) '设置每页最后的grid
        If icm > 0 Then
            ' RowPageCount rows are deleted from row 1 only when icm is above 0. When no page was
            ' produced, those rows remain.
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        blnResult = True
        frmPb.Close()
        frmPb = Nothing
        Return blnResult
    End Function

#End Region

#Region "单位人工、材料预算价格分析表 "
    ''' <summary>
    ''' Like W01, but machine rows are broken into their components. Labour and material component
    ''' costs are shifted from the machine fee row into the labour and material fee rows. No total
    ''' or unit price is placed.
    ''' </summary>
    Public Function W02(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer, _
            ByVal intSum As Integer, _
            ByVal intGljCode As Integer, _
            ByVal intGljDetail As Integer, _
            ByVal intReport As Integer, _
            ByVal intUnit As Integer, _
            ByVal blnReportContinuous As Boolean, _
            ByVal GljcodeUsered() As String, _
            ByVal blnShowFeeBase As Boolean, _
            ByVal blnChangeFeeBase As Boolean, _
            ByVal LX As Integer, _
            ByVal ID As Integer, _
            ByVal SheetCur As Integer) As Boolean

        ' W02 places no total or unit price, so unlike W01 it does not look up deNum.
        Dim sqlFee As String = " exec PR_Report_ProjPrice  " & intReport & ", " & LX & "," & ID & " "
        Dim dtFee As DataTable
        dtFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlFee).Tables(0)


        Dim icm As Integer
        Dim strM As String = ""

        Dim blnDe, blnResult As Boolean
        Dim i As Integer
        Dim FeeRow As DataRow
        Dim RowPageCount As Integer

        Dim frmPb As New frmReportPB
        frmPb.Show()
        Dim intUno As Integer = 1
        ' Unlike W01, no FeeSortName column is added or filled here.
        dtFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtFee.Columns.Add(New DataColumn("SortCode", GetType(String)))

        Dim dtSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        Dim rowSet As DataRow
        rowSet = dtSet.Rows(0)
        Try
            With cell
                Dim curSheet As Integer = SheetCur
                Dim ColumnCount As Integer
                Dim ColCount As Integer, RowTextCount As Integer
                Dim strFiled() As String, intNumDigital() As Integer

                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColumnCount, ColCount, strFiled, intNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, ColCount, RowTextCount, ColumnCount)

                frmPb.setPB(dtFee.Rows.Count, 0, "单价分析表")
                Dim priceids As New ArrayList
                Dim blnNeedreportPricefee As Boolean = True

                For Each FeeRow In dtFee.Rows
                    ' The stop is checked before any query for the row, so it takes effect without
                    ' another lookup.
                    If frmPb.PBAdd(1) Then GoTo lab
                    Dim priceId As Integer
                    priceId = CInt(FeeRow.Item("priceid"))
                    Dim sortname As String = ""
                    Dim sortnum As Object = FeeRow("SortID")
                    Dim sqlsortinfo As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortnum & "  order by B.sortid ", priceId)
                    Dim dtSortInfo As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsortinfo).Tables(0)
                    Dim sortcode As String = ""
                    If dtSortInfo.Rows.Count = 1 Then
                        sortname = dtSortInfo.Rows(0).Item("SortName")
                        sortcode = dtSortInfo.Rows(0).Item("SortCode")
                    End If
                    FeeRow("SortName") = sortname
                    FeeRow("SortCode") = sortcode
                    If intReport = 0 Then
                        If priceids.Contains(priceId) Then
                            blnNeedreportPricefee = False
                        Else
                            priceids.Add(priceId)
                            blnNeedreportPricefee = True
                        End If
                    Else
                        blnNeedreportPricefee = True
                    End If
                    If blnNeedreportPricefee Then
                        intUno = 0
                        Dim FeeSortId As Integer = CInt(FeeRow("FeesortId"))

                        ' As in W01, a negative FeesortId ends the whole report here and returns
                        ' True.
                        If FeeSortId < 0 Then
                            MessageBox.Show("清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPb.Close()
                            frmPb = Nothing
                            blnResult = True
                            Return blnResult
                        End If

                        Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortId)
                        Dim dtHuizong As DataTable = Nothing
                        Dim dtMain As DataTable
                        Dim FeeBase As DataTable
                        fee.GetReportPriceFee(priceId, FeeBase, dtMain, dtHuizong)


                        ReportCommon.InsertCopy(cell, curSheet, icm, -1, RowPageCount, RowTextCount, ColCount, ColumnCount, True)
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, intReport <> 0)
                        ReportFillHeadBottonOther(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, rowSet)

                        Dim curRowPrice As Integer = icm * RowPageCount + ColCount
                        .ClearArea(1, curRowPrice, ColumnCount, curRowPrice + RowTextCount - 1, curSheet, 1)
                        ' memo is reused below to hold the full text of the expansion query, not a
                        ' memo value.
                        Dim memo As String = ""
                        ' Collects one _T select for each machine row.
                        Dim Sql As String = ""
                        ' Only machine rows (GljSort 4) are expanded. The filter stays on until
                        ' the merge below replaces it.
                        dtMain.DefaultView.RowFilter = "GljSort =4 "
                        ' The expansion query sums each component's Amount = NewAmount * machine
                        ' amount and Total = LPrice * NewAmount * machine amount. Total is cast to
                        ' 2 decimals when ItemSetup.PRICEDIG is 2 and to a whole number otherwise.
                        ' For a machine amount of 2.5, NewAmount 1.2 and LPrice 8, that gives
                        ' Amount 3 and Total 24.00, or 24.
                        Dim _SelSql As String = " declare @DigNum as int  SELECT @DigNum=PRICEDIG   FROM DBO.ITEMSETUP  select   -1 AS ID, '' AS UserCode,Name,unit,Lprice as Price ,sum(Amount) as Amount,sum(total) as total,CAST(0 AS BIT) AS Custom,GljSort,Gljcode,Aprice,Lprice, Sunit, NameNew, NameSort  from (select  B.Name,A.Sunit as Unit,A.NewAmount * A.Amount as Amount, Total =	CASE @DigNum 	WHEN 2 THEN CAST(A.LPrice*A.NewAmount* A.Amount as numeric(18, 2))ELSE CAST(A.LPrice*A.NewAmount* A.Amount as numeric(18, 0))END,	 B.GljSort  ,A.Gljcode,A.Aprice,A.Lprice,A.Sunit,B.NameNew,B.NameSort  from ("
                        ' One select per machine code. Detail rows of type 1 are left out, and
                        ' LPrice is LimitPrice unless that is 0, in which case Price is used.
                        Dim _T As String = "select DetailCode as Gljcode,Unit as Sunit,price as Aprice,case LimitPrice when 0 then  Price else  LimitPrice end as LPrice, NewAmount ,{0} as Amount  from  dbo.PriceMachineDetail where type<>1 and  MachineCode ='{1}'"
                        ' Component names and sorts come from machines (4), labour (1) and
                        ' materials (2). A code found in none of them gets a null name and sort.
                        Dim _SelT As String = " )A left join  (select MachineCode as gljcode,Name,4 as GljSort,case GGName when '' then Name else GGName end as NameNew,GGNumberName as NameSort from dbo.PriceMachine  union select ManualCode as gljcode,Name ,1 as GljSort,Name as NameNew,'' as NameSort from  dbo.PriceManual  union select MaterialCode as gljcode,Name ,2 as GljSort,case NameNew when '' then Name else NameNew end  as   NameNew,NameSort as NameSort from  dbo.PriceMaterial) B on  A.Gljcode=B.Gljcode )  X group by  Name, unit,GljSort,Gljcode,Aprice,Lprice, Sunit, NameNew, NameSort "

                        ' Sqltotal receives the full price query, and Sqlprice collects one
                        ' _Ttotal select for each machine row.
                        Dim Sqltotal As String = ""
                        Dim Sqlprice As String = ""

                        ' The second query gives each machine's own price, OneTotolLimit, and
                        ' total = machine amount * OneTotolLimit, rounded as above. Machines with
                        ' unit "%" are left out.
                        Dim _SelSqltotal As String = "  declare @DigNum as int  SELECT @DigNum=PRICEDIG   FROM DBO.ITEMSETUP   select A.gljcode, A.price,CASE @DigNum 	WHEN 2 THEN CAST(A.total as numeric(18, 2))ELSE CAST(A.total as numeric(18, 0))END as total   from ("
                        Dim _Ttotal As String = "select machinecode as gljcode , OneTotolLimit as price, 	{0}*OneTotolLimit as total from  PriceMachine  where unit<>'%' and   MachineCode ='{1}'  "
                        Dim _SelTtotal As String = ") A "

                        ' Walks the machine rows of the filtered view in order. The method-wide i
                        ' is reused by the later loops once this one ends.
                        For i = 0 To dtMain.DefaultView.Count - 1
                            ' The machine's code and amount come from the filtered view. Both are
                            ' placed into each select, the code with its apostrophes doubled.
                            Dim __glj As String = dtMain.DefaultView(i).Row("gljcode")
                            ' A null amount cannot convert to Double and raises into the outer
                            ' Catch.
                            Dim __Amount As Double = dtMain.DefaultView(i).Row("amount")

                            ' The per-machine selects are joined with " union ", with none after
                            ' the last.
                            If i = dtMain.DefaultView.Count - 1 Then
                                Sql = Sql & String.Format(_T, __Amount, __glj.Replace("'", "''"))
                                Sqlprice = Sqlprice & String.Format(_Ttotal, __Amount, __glj.Replace("'", "''"))
                            Else
                                Sql = Sql & String.Format(_T, __Amount, __glj.Replace("'", "''")) & " union "
                                Sqlprice = Sqlprice & String.Format(_Ttotal, __Amount, __glj.Replace("'", "''")) & " union "
                            End If
                        Next
                        ' zzf and zcf start at 0 for each item, so one item's component costs
                        ' never move into another item's fee rows.
                        Dim zzf As Double = 0
                        Dim zcf As Double = 0
                        ' With no machine rows, no query runs and zzf and zcf stay 0.
                        If dtMain.DefaultView.Count > 0 Then

                            ' Both queries are built only now, once every machine row has added
                            ' its select.
                            memo = _SelSql & Sql & _SelT
                            Sqltotal = _SelSqltotal & Sqlprice & _SelTtotal
                            ' _dt has one row for each group of name, unit, sort, code and prices,
                            ' carrying its summed amount and total.
                            Dim _dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, memo).Tables(0)
                            ' Both queries run one after the other on the same connection.
                            Dim _dtPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Sqltotal).Tables(0)
                            ' total and amount stay 0 when the value is null or not numeric.
                            For j As Integer = 0 To _dt.Rows.Count - 1
                                Dim total As Double = 0
                                Try
                                    total = CDbl(_dt.Rows(j).Item("total"))
                                Catch ex As Exception
                                End Try
                                Dim amount As Double = 0
                                Try
                                    amount = CDbl(_dt.Rows(j).Item("amount"))
                                Catch ex As Exception
                                End Try

                                ' The component code is the key used below to merge into dtMain.
                                Dim _gljcode As String = CStr(_dt.Rows(j).Item("gljcode"))
                                ' Labour components add to zzf and material components to zcf.
                                ' Both are moved into the labour and material fee rows below.
                                If _dt.Rows(j).Item("gljsort") = 1 Then
                                    ' total is 0 when it could not be read, so such a component
                                    ' adds nothing to either sum.
                                    zzf += total

                                End If
                                If _dt.Rows(j).Item("gljsort") = 2 Then
                                    zcf += total

                                End If

                                ' A component already in dtMain has its amount and total added to
                                ' that row. Otherwise a new row is inserted before the current
                                ' last row, so that row stays last. This replaces the GljSort
                                ' filter on dtMain.DefaultView.
                                dtMain.DefaultView.RowFilter = String.Format("gljcode ='{0}'", _gljcode)
                                ' More than one match is possible when dtMain holds the same code
                                ' twice. Only the first match receives the amount and total.
                                If dtMain.DefaultView.Count >= 1 Then
                                    dtMain.DefaultView(0).Item("amount") = dtMain.DefaultView(0).Item("amount") + amount
                                    dtMain.DefaultView(0).Item("total") = dtMain.DefaultView(0).Item("total") + total
                                Else
                                    Dim MainDrt As DataRow
                                    ' Every field of the new row comes from the query, where ID is
                                    ' -1, UserCode is empty and Custom is 0. Other dtMain columns
                                    ' keep their defaults.
                                    MainDrt = dtMain.NewRow
                                    MainDrt.Item("ID") = _dt.Rows(j).Item("ID")
                                    MainDrt.Item("UserCode") = _dt.Rows(j).Item("UserCode")
                                    MainDrt.Item("Name") = _dt.Rows(j).Item("Name")
                                    MainDrt.Item("Amount") = _dt.Rows(j).Item("Amount")
                                    MainDrt.Item("total") = _dt.Rows(j).Item("total")
                                    MainDrt.Item("Custom") = _dt.Rows(j).Item("Custom")
                                    MainDrt.Item("GljSort") = _dt.Rows(j).Item("GljSort")
                                    MainDrt.Item("Aprice") = _dt.Rows(j).Item("Aprice")
                                    MainDrt.Item("Lprice") = _dt.Rows(j).Item("Lprice")
                                    MainDrt.Item("Gljcode") = _dt.Rows(j).Item("Gljcode")
                                    MainDrt.Item("Sunit") = _dt.Rows(j).Item("Sunit")
                                    MainDrt.Item("NameNew") = _dt.Rows(j).Item("NameNew")
                                    MainDrt.Item("NameSort") = _dt.Rows(j).Item("NameSort")
                                    MainDrt.Item("unit") = _dt.Rows(j).Item("unit")
                                    MainDrt.Item("price") = _dt.Rows(j).Item("price")
                                    ' dtMain holds at least the machine rows at this point, so
                                    ' Count - 1 is never negative. With 5 rows the new row takes
                                    ' index 4 and the old last row moves to 5.
                                    dtMain.Rows.InsertAt(MainDrt, dtMain.Rows.Count - 1)
                                End If
                            Next

                            ' Rows whose code is a machine then take price and total from the
                            ' second query, replacing the values from GetReportPriceFee.
                            For Each MainDrt As DataRow In dtMain.Rows
                                For k As Integer = 0 To _dtPrice.Rows.Count - 1
                                    ' Every dtMain row is compared with every price row. A code
                                    ' that matches no machine keeps its values.
                                    If MainDrt.Item("gljcode") = _dtPrice.Rows(k).Item("gljcode") Then
                                        MainDrt.Item("price") = _dtPrice.Rows(k).Item("price")
                                        ' This loop runs after the merge, so when a code appears
                                        ' in both queries the price query's total replaces the
                                        ' merged one.
                                        MainDrt.Item("total") = _dtPrice.Rows(k).Item("total")
                                    End If
                                Next
                            Next
                        End If
                        ' Component rows inserted above take both unit and Sunit from the detail's
                        ' Unit, so their divisor works out to 1 and their prices are not rescaled.
                        For Each MainDr As DataRow In dtMain.Rows
                            Dim ChangeZcfdBiLi As Decimal
                            Dim aprice As Decimal
                            Dim unit As Decimal


                            ChangeZcfdBiLi = 0
                            ChangeZcfdBiLi = Val(MainDr.Item("unit"))
                            If ChangeZcfdBiLi = 0 Then
                                ChangeZcfdBiLi = 1
                            End If
                            unit = 0
                            unit = Val(MainDr.Item("sunit"))
                            If unit = 0 Then
                                unit = 1
                            End If

                            aprice = unit / ChangeZcfdBiLi
                            If (MainDr.Item("unit") <> "t") And (MainDr.Item("sunit") = "t") Then
                                aprice = 1000
                            End If
                            MainDr.Item("Aprice") = MainDr.Item("Aprice") / aprice
                            MainDr.Item("Lprice") = MainDr.Item("Lprice") / aprice
                        Next
                        FeeBase.Columns.Add(New DataColumn("memo", GetType(String)))
                        Dim Drfee As DataRow
                        For Each Drfee In FeeBase.Rows
                            If Not blnShowFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = 0
                            End If

                            Try
                                Dim str As String() = Split(Drfee.Item("name").ToString, "____")
                                If str.Length > 1 Then
                                    Drfee.Item("name") = str(0) & ""
                                    Drfee.Item("memo") = str(1) & ""
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try


                            If blnChangeFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = Drfee.Item("amount")
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = tempObj
                            End If

                            '取费显示类型
                            Dim typeName As String
                            typeName = fee.GetFormulaType(Drfee.Item(2))

                            ' Component costs move from the machine line to the labour and
                            ' material lines, so the sum over the three is unchanged. With zzf 30
                            ' and zcf 50, a type "1" row of 200 becomes 230 and a type "2" row of
                            ' 400 becomes 450. A row whose type list contains "4" drops from 900
                            ' to 820. Types "1" and "2" must match exactly, while "4" is found
                            ' anywhere in the comma list. A type "2" row is adjusted even when
                            ' showCLFandWJJ keeps it from being written.
                            If typeName = CStr(1) Then
                                ' The total is changed before the row is written, so the fee row
                                ' written below shows the adjusted value.
                                Drfee.Item("total") = Drfee.Item("total") + zzf
                            ElseIf typeName = CStr(2) Then
                                Drfee.Item("total") = Drfee.Item("total") + zcf
                            End If
                            If Array.IndexOf(typeName.Split(","c), CStr(4)) >= 0 Then
                                Drfee.Item("total") = Drfee.Item("total") - zcf - zzf
                            End If
                            '判断是否为空行
                            If typeName <> CStr(16) Then
                                blnDe = True
                                If Not showCLFandWJJ AndAlso (typeName = CStr(2) Or typeName = CStr(8)) Then
                                    blnDe = False
                                End If
                                If blnDe Then
                                    ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                    ReportCommon.FillCellData(cell, curSheet, Drfee, curRowPrice, ColumnCount, strFiled, intNumDigital)
                                    curRowPrice += 1
                                End If
                            End If
                            Dim usercodes() As String = Nothing
                            If typeName = CStr(16) Then
                                usercodes = CStr(Drfee.Item("UserCode")).Split(" "c)
                            End If
                            If intGljDetail = 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                            ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                            ' Both detail modes pass False here, so resource memos
                                            ' in this report always come from the ration-detail
                                            ' lookup.
                                            FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                            curRowPrice += 1
                                        End If
                                    Next
                                End If
                            End If
                            If intGljDetail <> 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    If blnReportContinuous = False Then
                                        intUno = 0
                                    End If

                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If Not blnShowFeeBase AndAlso dtMain.DefaultView(i).Row.Item("unit") = "%" Then
                                            dtMain.DefaultView(i).Row.Item("price") = 0
                                            dtMain.DefaultView(i).Row.Item("amount") = 0
                                            dtMain.DefaultView(i).Row.Item("unit") = "元"
                                        End If
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                        End If
                                        InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                        FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                        If typeName <> CStr(16) Then '自定义行没有序号
                                            intUno = intUno + 1
                                            If intGljCode <> 10 Then
                                                If intGljCode = 20 Then
                                                    strM = intUno.ToString
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 30 Then
                                                    strM = "(" & intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 40 Then
                                                    strM = intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 50 Then
                                                    If UBound(GljcodeUsered) >= intUno - 1 Then
                                                        strM = GljcodeUsered(intUno - 1)
                                                    End If
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                End If
                                            End If
                                        End If
                                        curRowPrice += 1
                                    Next
                                End If
                            End If
                        Next
                        ' Only an empty row follows each item; no total or unit price is placed.
                        curRowPrice += 1
                    End If
                Next
lab:
            End With
        Catch ex As System.Exception
            MessageBox.Show("单价生成错误，错误位置在清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
        Dim objSetPage As New SetPage()
        objSetPage.setP(cell, icm, RowPageCount) '设置每页最后的grid
        If icm > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        blnResult = True
        frmPb.Close()
        frmPb = Nothing
        Return blnResult
    End Function

#End Region

#Region "合一预算价格分析表 "
    ''' <summary>
    ''' Like W02, but only main-material, "A" and "J" components are taken from machines. Labour
    ''' components are merged as in W02, and main materials are listed under the fee row "机械燃油费".
    ''' </summary>
    Public Function W03(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer, _
            ByVal intSum As Integer, _
            ByVal intGljCode As Integer, _
            ByVal intGljDetail As Integer, _
            ByVal intReport As Integer, _
            ByVal intUnit As Integer, _
            ByVal blnReportContinuous As Boolean, _
            ByVal GljcodeUsered() As String, _
            ByVal blnShowFeeBase As Boolean, _
            ByVal blnChangeFeeBase As Boolean, _
            ByVal LX As Integer, _
            ByVal ID As Integer, _
            ByVal SheetCur As Integer) As Boolean

        Dim sqlFee As String = " exec PR_Report_ProjPrice  " & intReport & ", " & LX & "," & ID & " "
        Dim dtFee As DataTable
        dtFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlFee).Tables(0)


        Dim icm As Integer
        Dim strM As String = ""

        Dim blnDe, blnResult As Boolean
        Dim i As Integer
        Dim FeeRow As DataRow
        Dim RowPageCount As Integer

        Dim frmPb As New frmReportPB
        frmPb.Show()
        Dim intUno As Integer = 1
        dtFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtFee.Columns.Add(New DataColumn("SortCode", GetType(String)))

        Dim dtSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        Dim rowSet As DataRow
        rowSet = dtSet.Rows(0)
        Try
            With cell
                Dim curSheet As Integer = SheetCur
                Dim ColumnCount As Integer
                Dim ColCount As Integer, RowTextCount As Integer
                Dim strFiled() As String, intNumDigital() As Integer

                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColumnCount, ColCount, strFiled, intNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, ColCount, RowTextCount, ColumnCount)

                frmPb.setPB(dtFee.Rows.Count, 0, "单价分析表")
                Dim priceids As New ArrayList
                Dim blnNeedreportPricefee As Boolean = True

                For Each FeeRow In dtFee.Rows
                    If frmPb.PBAdd(1) Then GoTo lab
                    Dim priceId As Integer
                    priceId = CInt(FeeRow.Item("priceid"))
                    Dim sortname As String = ""
                    Dim sortnum As Object = FeeRow("SortID")
                    Dim sqlsortinfo As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortnum & "  order by B.sortid ", priceId)
                    Dim dtSortInfo As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsortinfo).Tables(0)
                    Dim sortcode As String = ""
                    If dtSortInfo.Rows.Count = 1 Then
                        sortname = dtSortInfo.Rows(0).Item("SortName")
                        sortcode = dtSortInfo.Rows(0).Item("SortCode")
                    End If
                    FeeRow("SortName") = sortname
                    FeeRow("SortCode") = sortcode
                    If intReport = 0 Then
                        If priceids.Contains(priceId) Then
                            blnNeedreportPricefee = False
                        Else
                            priceids.Add(priceId)
                            blnNeedreportPricefee = True
                        End If
                    Else
                        blnNeedreportPricefee = True
                    End If
                    If blnNeedreportPricefee Then
                        intUno = 0
                        Dim FeeSortId As Integer = CInt(FeeRow("FeesortId"))

                        ' As in W01, a negative FeesortId ends the whole report here and returns
                        ' True.
                        If FeeSortId < 0 Then
                            MessageBox.Show("清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPb.Close()
                            frmPb = Nothing
                            blnResult = True
                            Return blnResult
                        End If

                        Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortId)
                        Dim dtHuizong As DataTable = Nothing
                        Dim dtMain As DataTable
                        Dim FeeBase As DataTable
                        fee.GetReportPriceFee(priceId, FeeBase, dtMain, dtHuizong)


                        ReportCommon.InsertCopy(cell, curSheet, icm, -1, RowPageCount, RowTextCount, ColCount, ColumnCount, True)
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, intReport <> 0)
                        ReportFillHeadBottonOther(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, rowSet)

                        Dim curRowPrice As Integer = icm * RowPageCount + ColCount
                        .ClearArea(1, curRowPrice, ColumnCount, curRowPrice + RowTextCount - 1, curSheet, 1)
                        ' As in W02, memo holds the text of the expansion query.
                        Dim memo As String = ""
                        Dim Sql As String = ""
                        dtMain.DefaultView.RowFilter = "GljSort =4 "
                        Dim _SelSql As String = " declare @DigNum as int  SELECT @DigNum=PRICEDIG   FROM DBO.ITEMSETUP  select   -1 AS ID, '' AS UserCode,Name,unit,Lprice as Price ,sum(Amount) as Amount,sum(total) as total,CAST(0 AS BIT) AS Custom,GljSort,Gljcode,Aprice,Lprice, Sunit, NameNew, NameSort  from (select  B.Name,A.Sunit as Unit,A.NewAmount * A.Amount as Amount, Total =	CASE @DigNum 	WHEN 2 THEN CAST(A.LPrice*A.NewAmount* A.Amount as numeric(18, 2))ELSE CAST(A.LPrice*A.NewAmount* A.Amount as numeric(18, 0))END,	 B.GljSort  ,A.Gljcode,A.Aprice,A.Lprice,A.Sunit,B.NameNew,B.NameSort  from ("
                        ' Only components that are main materials, or whose code starts with "A"
                        ' or "J", are expanded. MachineCode is selected as well, so the same
                        ' component under two machines is not merged by the union before the sums.
                        Dim _T As String = "select MachineCode,DetailCode as Gljcode,Unit as Sunit,price as Aprice,case LimitPrice when 0 then  Price else  LimitPrice end as LPrice, NewAmount ,{0} as Amount  from  dbo.PriceMachineDetail where type<>1 and  MachineCode ='{1}' and ( DetailCode in(select MaterialCode from PriceMaterial where  IsMainMaterial=1) OR DetailCode like  'A%' OR DetailCode like  'J%')"
                        ' Main materials are tagged GljSort 128 and labour 1. Rows of any other
                        ' sort from this query are read but never added to dtMain below.
                        Dim _SelT As String = " )A left join  (select MachineCode as gljcode,Name,4 as GljSort,case GGName when '' then Name else GGName end as NameNew,GGNumberName as NameSort from dbo.PriceMachine  union select ManualCode as gljcode,Name ,1 as GljSort,Name as NameNew,'' as NameSort from  dbo.PriceManual  union select MaterialCode as gljcode,Name ,128 as GljSort,case NameNew when '' then Name else NameNew end  as   NameNew,NameSort as NameSort from  dbo.PriceMaterial where IsMainMaterial=1) B on  A.Gljcode=B.Gljcode )  X group by  Name, unit,GljSort,Gljcode,Aprice,Lprice, Sunit, NameNew, NameSort "

                        Dim Sqltotal As String = ""
                        Dim Sqlprice As String = ""

                        Dim _SelSqltotal As String = "  declare @DigNum as int  SELECT @DigNum=PRICEDIG   FROM DBO.ITEMSETUP   select A.gljcode, A.price,CASE @DigNum 	WHEN 2 THEN CAST(A.total as numeric(18, 2))ELSE CAST(A.total as numeric(18, 0))END as total   from ("
                        ' Here the machine price is the sum of LimitPrice * NewAmount over
                        ' components that are not main materials and whose code does not start
                        ' with "A", cast to 2 decimals. Components 10 * 0.5 and 4 * 2 give 13.00,
                        ' and a machine amount of 3 gives a total of 39.00 before the PRICEDIG
                        ' cast. This sum uses LimitPrice even when it is 0 and includes type 1
                        ' components. A machine with no such components returns no row and keeps
                        ' its price from GetReportPriceFee.
                        Dim _Ttotal As String = " select MachineCode as gljcode , isnull(cast(sum(LimitPrice*Newamount) as numeric(18, 2)),0) as price,  {0}*isnull(cast(sum(LimitPrice*Newamount) as numeric(18, 2)),0) as Total from dbo.PriceMachineDetail where   MachineCode='{1}' and DetailCode not in(select MaterialCode from PriceMaterial where  IsMainMaterial=1) and DetailCode not like 'A%' group by MachineCode   "
                        Dim _SelTtotal As String = ") A "

                        For i = 0 To dtMain.DefaultView.Count - 1
                            Dim __glj As String = dtMain.DefaultView(i).Row("gljcode")
                            Dim __Amount As Double = dtMain.DefaultView(i).Row("amount")

                            If i = dtMain.DefaultView.Count - 1 Then
                                Sql = Sql & String.Format(_T, __Amount, __glj.Replace("'", "''"))
                                Sqlprice = Sqlprice & String.Format(_Ttotal, __Amount, __glj.Replace("'", "''"))
                            Else
                                Sql = Sql & String.Format(_T, __Amount, __glj.Replace("'", "''")) & " union "
                                Sqlprice = Sqlprice & String.Format(_Ttotal, __Amount, __glj.Replace("'", "''")) & " union "
                            End If
                        Next
                        ' zzf sums the labour components and zcf the main-material components
                        ' found under this item's machines.
                        Dim zzf As Double = 0
                        Dim zcf As Double = 0
                        If dtMain.DefaultView.Count > 0 Then

                            memo = _SelSql & Sql & _SelT
                            Sqltotal = _SelSqltotal & Sqlprice & _SelTtotal
                            Dim _dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, memo).Tables(0)
                            Dim _dtPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Sqltotal).Tables(0)
                            For j As Integer = 0 To _dt.Rows.Count - 1
                                Dim total As Double = 0
                                Try
                                    total = CDbl(_dt.Rows(j).Item("total"))
                                Catch ex As Exception
                                End Try
                                Dim amount As Double = 0
                                Try
                                    amount = CDbl(_dt.Rows(j).Item("amount"))
                                Catch ex As Exception
                                End Try

                                Dim _gljcode As String = CStr(_dt.Rows(j).Item("gljcode"))
                                If _dt.Rows(j).Item("gljsort") = 1 Then
                                    ' Labour totals collected here are moved into the type "1" fee
                                    ' rows below.
                                    zzf += total

                                End If
                                ' Main-material components add to zcf.
                                If _dt.Rows(j).Item("gljsort") = 128 Then
                                    zcf += total

                                End If

                                dtMain.DefaultView.RowFilter = String.Format("gljcode ='{0}'", _gljcode)
                                ' Labour components merge with an existing row of the same code as
                                ' in W02. Main-material components are always added as new rows,
                                ' even when the code is already in dtMain.
                                If _dt.Rows(j).Item("gljsort") = 1 Then
                                    If dtMain.DefaultView.Count >= 1 Then
                                        dtMain.DefaultView(0).Item("amount") = dtMain.DefaultView(0).Item("amount") + amount
                                        dtMain.DefaultView(0).Item("total") = dtMain.DefaultView(0).Item("total") + total
                                    Else
                                        Dim MainDrt As DataRow
                                        MainDrt = dtMain.NewRow
                                        MainDrt.Item("ID") = _dt.Rows(j).Item("ID")
                                        MainDrt.Item("UserCode") = _dt.Rows(j).Item("UserCode")
                                        MainDrt.Item("Name") = _dt.Rows(j).Item("Name")
                                        MainDrt.Item("Amount") = _dt.Rows(j).Item("Amount")
                                        MainDrt.Item("total") = _dt.Rows(j).Item("total")
                                        MainDrt.Item("Custom") = _dt.Rows(j).Item("Custom")
                                        MainDrt.Item("GljSort") = _dt.Rows(j).Item("GljSort")
                                        MainDrt.Item("Aprice") = _dt.Rows(j).Item("Aprice")
                                        MainDrt.Item("Lprice") = _dt.Rows(j).Item("Lprice")
                                        MainDrt.Item("Gljcode") = _dt.Rows(j).Item("Gljcode")
                                        MainDrt.Item("Sunit") = _dt.Rows(j).Item("Sunit")
                                        MainDrt.Item("NameNew") = _dt.Rows(j).Item("NameNew")
                                        MainDrt.Item("NameSort") = _dt.Rows(j).Item("NameSort")
                                        MainDrt.Item("unit") = _dt.Rows(j).Item("unit")
                                        MainDrt.Item("price") = _dt.Rows(j).Item("price")
                                        ' New labour rows go in before the current last row, as in
                                        ' W02.
                                        dtMain.Rows.InsertAt(MainDrt, dtMain.Rows.Count - 1)
                                    End If
                                ElseIf _dt.Rows(j).Item("gljsort") = 128 Then
                                    Dim MainDrt As DataRow
                                    MainDrt = dtMain.NewRow
                                    MainDrt.Item("ID") = _dt.Rows(j).Item("ID")
                                    MainDrt.Item("UserCode") = _dt.Rows(j).Item("UserCode")
                                    MainDrt.Item("Name") = _dt.Rows(j).Item("Name")
                                    MainDrt.Item("Amount") = _dt.Rows(j).Item("Amount")
                                    MainDrt.Item("total") = _dt.Rows(j).Item("total")
                                    MainDrt.Item("Custom") = _dt.Rows(j).Item("Custom")
                                    MainDrt.Item("GljSort") = _dt.Rows(j).Item("GljSort")
                                    MainDrt.Item("Aprice") = _dt.Rows(j).Item("Aprice")
                                    MainDrt.Item("Lprice") = _dt.Rows(j).Item("Lprice")
                                    MainDrt.Item("Gljcode") = _dt.Rows(j).Item("Gljcode")
                                    MainDrt.Item("Sunit") = _dt.Rows(j).Item("Sunit")
                                    MainDrt.Item("NameNew") = _dt.Rows(j).Item("NameNew")
                                    MainDrt.Item("NameSort") = _dt.Rows(j).Item("NameSort")
                                    MainDrt.Item("unit") = _dt.Rows(j).Item("unit")
                                    MainDrt.Item("price") = _dt.Rows(j).Item("price")
                                    ' Main-material rows are placed the same way, before the
                                    ' current last row, one row for each grouped component.
                                    dtMain.Rows.InsertAt(MainDrt, dtMain.Rows.Count - 1)
                                End If
                            Next

                            ' As in W02, machine rows take the price and total from the second
                            ' query.
                            For Each MainDrt As DataRow In dtMain.Rows
                                For k As Integer = 0 To _dtPrice.Rows.Count - 1
                                    If MainDrt.Item("gljcode") = _dtPrice.Rows(k).Item("gljcode") Then
                                        MainDrt.Item("price") = _dtPrice.Rows(k).Item("price")
                                        MainDrt.Item("total") = _dtPrice.Rows(k).Item("total")
                                    End If
                                Next
                            Next
                        End If
                        ' As in W02, inserted component rows carry equal unit and Sunit and keep a
                        ' divisor of 1.
                        For Each MainDr As DataRow In dtMain.Rows
                            Dim ChangeZcfdBiLi As Decimal
                            Dim aprice As Decimal
                            Dim unit As Decimal


                            ChangeZcfdBiLi = 0
                            ChangeZcfdBiLi = Val(MainDr.Item("unit"))
                            If ChangeZcfdBiLi = 0 Then
                                ChangeZcfdBiLi = 1
                            End If
                            unit = 0
                            unit = Val(MainDr.Item("sunit"))
                            If unit = 0 Then
                                unit = 1
                            End If

                            aprice = unit / ChangeZcfdBiLi
                            If (MainDr.Item("unit") <> "t") And (MainDr.Item("sunit") = "t") Then
                                aprice = 1000
                            End If
                            MainDr.Item("Aprice") = MainDr.Item("Aprice") / aprice
                            MainDr.Item("Lprice") = MainDr.Item("Lprice") / aprice
                        Next
                        FeeBase.Columns.Add(New DataColumn("memo", GetType(String)))
                        Dim Drfee As DataRow
                        For Each Drfee In FeeBase.Rows
                            '分别显示预算价 、合计价，实则只显示价格不显示合计，其他显示合计
                            If Not blnShowFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = 0
                            End If

                            Try
                                Dim str As String() = Split(Drfee.Item("name").ToString, "____")
                                If str.Length > 1 Then
                                    Drfee.Item("name") = str(0) & ""
                                    Drfee.Item("memo") = str(1) & ""
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try


                            If blnChangeFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = Drfee.Item("amount")
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = tempObj
                            End If

                            '取费显示类型
                            Dim typeName As String
                            typeName = fee.GetFormulaType(Drfee.Item(2))

                            ' The fee row whose name is exactly "机械燃油费" after the "____" split is
                            ' forced to type "128". It therefore lists the main-material
                            ' components, and its total becomes their sum zcf. Type "2" rows get
                            ' nothing added here. With zzf 30 and zcf 50, the fuel row shows 50, a
                            ' labour row of 200 shows 230, and a row containing type "4" drops
                            ' from 900 to 820.
                            If Drfee.Item("Name") = "机械燃油费" Then
                                ' Type "128" is neither "2" nor "8", so this row is written
                                ' whatever showCLFandWJJ says.
                                typeName = CStr(128)
                                ' The row's own total is replaced, not added to. With no machine
                                ' rows zcf stays 0 and the row shows 0.
                                Drfee.Item("total") = zcf
                            End If
                            If typeName = CStr(1) Then
                                ' Labour fee rows gain zzf, as in W02.
                                Drfee.Item("total") = Drfee.Item("total") + zzf
                            ElseIf typeName = CStr(2) Then
                            End If
                            If Array.IndexOf(typeName.Split(","c), CStr(4)) >= 0 Then
                                Drfee.Item("total") = Drfee.Item("total") - zcf - zzf
                            End If
                            '判断是否为空行
                            If typeName <> CStr(16) Then
                                blnDe = True
                                If Not showCLFandWJJ AndAlso (typeName = CStr(2) Or typeName = CStr(8)) Then
                                    blnDe = False
                                End If
                                If blnDe Then
                                    ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                    ReportCommon.FillCellData(cell, curSheet, Drfee, curRowPrice, ColumnCount, strFiled, intNumDigital)
                                    curRowPrice += 1
                                End If
                            End If
                            Dim usercodes() As String = Nothing
                            If typeName = CStr(16) Then
                                usercodes = CStr(Drfee.Item("UserCode")).Split(" "c)
                            End If
                            If intGljDetail = 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                            ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                            FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                            curRowPrice += 1
                                        End If
                                    Next
                                End If
                            End If
                            If intGljDetail <> 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    If blnReportContinuous = False Then
                                        intUno = 0
                                    End If

                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If Not blnShowFeeBase AndAlso dtMain.DefaultView(i).Row.Item("unit") = "%" Then
                                            dtMain.DefaultView(i).Row.Item("price") = 0
                                            dtMain.DefaultView(i).Row.Item("amount") = 0
                                            dtMain.DefaultView(i).Row.Item("unit") = "元"
                                        End If
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                        End If
                                        InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                        FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                        If typeName <> CStr(16) Then '自定义行没有序号
                                            intUno = intUno + 1
                                            If intGljCode <> 10 Then
                                                If intGljCode = 20 Then
                                                    strM = intUno.ToString
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 30 Then
                                                    strM = "(" & intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 40 Then
                                                    strM = intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 50 Then
                                                    If UBound(GljcodeUsered) >= intUno - 1 Then
                                                        strM = GljcodeUsered(intUno - 1)
                                                    End If
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                End If
                                            End If
                                        End If
                                        curRowPrice += 1
                                    Next
                                End If
                            End If
                        Next
                        curRowPrice += 1

                    End If
                Next
lab:
            End With
        Catch ex As System.Exception
            MessageBox.Show("单价生成错误，错误位置在清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
        Dim objSetPage As New SetPage()
        objSetPage.setP(cell, icm, RowPageCount) '设置每页最后的grid
        If icm > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        blnResult = True
        frmPb.Close()
        frmPb = Nothing
        Return blnResult
    End Function

#End Region

#Region "单位人工、材料预算价格分析表(英委)"
    ''' <summary>
    ''' Like W01, but a "{价差}" fee row is replaced by totals from the resource query. In price-only
    ''' mode nothing is placed.
    ''' </summary>
    Public Function W04(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer, _
            ByVal intSum As Integer, _
            ByVal intGljCode As Integer, _
            ByVal intGljDetail As Integer, _
            ByVal intReport As Integer, _
            ByVal intUnit As Integer, _
            ByVal blnReportContinuous As Boolean, _
            ByVal GljcodeUsered() As String, _
            ByVal blnShowFeeBase As Boolean, _
            ByVal blnChangeFeeBase As Boolean, _
            ByVal LX As Integer, _
            ByVal ID As Integer, _
            ByVal SheetCur As Integer, _
             ByVal blnTotalEnd As Boolean, _
             ByVal blnPriceEnd As Boolean) As Boolean
        Dim sqlFee As String = " exec PR_Report_ProjPrice  " & intReport & ", " & LX & "," & ID & " "
        Dim dtFee As DataTable
        dtFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlFee).Tables(0)


        Dim icm As Integer
        Dim strM As String = ""

        Dim blnDe, blnResult As Boolean
        Dim i As Integer
        Dim FeeRow As DataRow
        Dim RowPageCount As Integer
        Dim frmPb As New frmReportPB
        frmPb.Show()
        Dim intUno As Integer = 1
        dtFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtFee.Columns.Add(New DataColumn("SortCode", GetType(String)))
        Dim dtSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        Dim rowSet As DataRow
        rowSet = dtSet.Rows(0)
        ' Gives each fee row's calbase, looked up by treeid in the fee row's first column.
        Dim dtFeeChaList As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)

        Try
            With cell
                Dim curSheet As Integer = SheetCur
                Dim ColumnCount As Integer
                Dim ColCount As Integer, RowTextCount As Integer
                Dim strFiled() As String, intNumDigital() As Integer

                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColumnCount, ColCount, strFiled, intNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, ColCount, RowTextCount, ColumnCount)

                frmPb.setPB(dtFee.Rows.Count, 0, "单价分析表")
                Dim priceids As New ArrayList
                Dim blnNeedreportPricefee As Boolean = True

                For Each FeeRow In dtFee.Rows
                    ' The stop is checked before the deNum lookup here, the reverse of W01's
                    ' order.
                    If frmPb.PBAdd(1) Then GoTo lab
                    ' deNum is only used for the price written in the combined total-and-price
                    ' case below.
                    Dim deNum As Double = 1
                    Try
                        deNum = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", CStr(FeeRow("Deunit") & "").Replace("'", "''"), CStr(FeeRow("unit") & "").Replace("'", "''"))).Tables(0).Rows(0).Item(0)
                    Catch ex As Exception

                    End Try
                    Dim priceId As Integer
                    priceId = CInt(FeeRow.Item("priceid"))
                    Dim sortname As String = ""
                    Dim sortnum As Object = FeeRow("SortID")
                    Dim sqlsortinfo As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortnum & "  order by B.sortid ", priceId)
                    Dim dtSortInfo As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsortinfo).Tables(0)
                    Dim sortcode As String = ""
                    If dtSortInfo.Rows.Count = 1 Then
                        sortname = dtSortInfo.Rows(0).Item("SortName")
                        sortcode = dtSortInfo.Rows(0).Item("SortCode")
                    End If
                    FeeRow("SortName") = sortname
                    FeeRow("SortCode") = sortcode
                    If intReport = 0 Then
                        If priceids.Contains(priceId) Then
                            blnNeedreportPricefee = False
                        Else
                            priceids.Add(priceId)
                            blnNeedreportPricefee = True
                        End If
                    Else
                        blnNeedreportPricefee = True
                    End If
                    If blnNeedreportPricefee Then
                        '取材料取价
                        Dim strSql As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterialOld_Allmaterial"), priceId, 1)
                        Dim ds1 As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql)
                        ' Only the fourth result table is read. A result with fewer tables raises
                        ' into the outer Catch.
                        Dim dt1 As DataTable = ds1.Tables(3)
                        ' Both sums start at 0 for each item, so an empty fourth table leaves 0 on
                        ' the two rows after the "{价差}" row.
                        Dim zcfprice As Double = 0
                        Dim rgfprice As Double = 0
                        ' Rows of type 1 add to zcfprice and all others to rgfprice. Totals of 100
                        ' and 40 with type 1 and 25 with type 2 give 140 and 25.
                        If dt1.Rows.Count > 0 Then
                            For i = 0 To dt1.Rows.Count - 1
                                If dt1.Rows(i).Item("type") = 1 Then
                                    ' A null total cannot be added and raises into the outer
                                    ' Catch.
                                    zcfprice += dt1.Rows(i).Item("total")
                                Else
                                    rgfprice += dt1.Rows(i).Item("total")
                                End If
                            Next
                        End If

                        intUno = 0
                        Dim FeeSortId As Integer

                        FeeSortId = CInt(FeeRow("FeesortId"))

                        ' As in W01, a negative FeesortId ends the whole report here and returns
                        ' True.
                        If FeeSortId < 0 Then
                            MessageBox.Show("清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPb.Close()
                            frmPb = Nothing
                            blnResult = True
                            Return blnResult
                        End If

                        Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortId)
                        Dim dtHuizong As DataTable = Nothing
                        Dim dtMain As DataTable
                        Dim FeeBase As DataTable
                        fee.GetReportPriceFee(priceId, FeeBase, dtMain, dtHuizong)
                        ' The last fee row whose calbase equals "{价差}" exactly is removed. The two
                        ' fee rows after it take zcfprice and rgfprice as their totals. A fee row
                        ' whose treeid is missing from ItemFetchFee raises into the outer Catch
                        ' and ends the report.
                        Dim i_del As Integer = -1
                        For k As Integer = 0 To FeeBase.Rows.Count - 1
                            ' The filter on the shared DefaultView of dtFeeChaList is replaced for
                            ' each fee row.
                            dtFeeChaList.DefaultView.RowFilter = "treeid=" & FeeBase.Rows(k).Item(0)
                            If dtFeeChaList.DefaultView(0).Item("calbase") = "{价差}" Then
                                i_del = k
                            End If
                        Next
                        ' Errors here are ignored. Any assignment made before the error stays, and
                        ' the row is then not removed.
                        If i_del >= 0 Then
                        Try
                            ' With i_del 3, rows 4 and 5 take the two totals and row 3 is then
                            ' removed, so they move up to indexes 3 and 4.
                            FeeBase.Rows(i_del + 1).Item("total") = zcfprice
                            FeeBase.Rows(i_del + 2).Item("total") = rgfprice
                            FeeBase.Rows.Remove(FeeBase.Rows(i_del))
                        Catch ex As Exception
                        End Try
                        End If

                        ReportCommon.InsertCopy(cell, curSheet, icm, -1, RowPageCount, RowTextCount, ColCount, ColumnCount, True)
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, intReport <> 0)
                        ReportFillHeadBottonOther(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, rowSet)

                        Dim curRowPrice As Integer = icm * RowPageCount + ColCount
                        .ClearArea(1, curRowPrice, ColumnCount, curRowPrice + RowTextCount - 1, curSheet, 1)
                        ' W04 adds no memo column to dtMain and computes no main-material memo.
                        Dim MainDr As DataRow
                        For Each MainDr In dtMain.Rows
                            Dim ChangeZcfdBiLi As Decimal
                            Dim aprice As Decimal
                            Dim unit As Decimal

                            ChangeZcfdBiLi = 0
                            ChangeZcfdBiLi = Val(MainDr.Item("unit"))
                            If ChangeZcfdBiLi = 0 Then
                                ChangeZcfdBiLi = 1
                            End If
                            unit = 0
                            unit = Val(MainDr.Item("sunit"))
                            If unit = 0 Then
                                unit = 1
                            End If

                            aprice = unit / ChangeZcfdBiLi
                            If (MainDr.Item("unit") <> "t") And (MainDr.Item("sunit") = "t") Then
                                aprice = 1000
                            End If
                            MainDr.Item("Aprice") = MainDr.Item("Aprice") / aprice
                            MainDr.Item("Lprice") = MainDr.Item("Lprice") / aprice
                        Next
                        FeeBase.Columns.Add(New DataColumn("memo", GetType(String)))
                        Dim Drfee As DataRow
                        For Each Drfee In FeeBase.Rows
                            '分别显示预算价 、合计价，实则只显示价格不显示合计，其他显示合计
                            If Not blnShowFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = 0
                            End If

                            Try
                                Dim str As String() = Split(Drfee.Item("name").ToString, "____")
                                If str.Length > 1 Then
                                    Drfee.Item("name") = str(0) & ""
                                    Drfee.Item("memo") = str(1) & ""
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try


                            If blnChangeFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = Drfee.Item("amount")
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = tempObj
                            End If

                            '取费显示类型
                            Dim typeName As String
                            typeName = fee.GetFormulaType(Drfee.Item(2))

                            '判断是否为空行
                            If typeName <> CStr(16) Then
                                blnDe = True
                                If Not showCLFandWJJ AndAlso (typeName = CStr(2) Or typeName = CStr(8)) Then
                                    blnDe = False
                                End If
                                If blnDe Then
                                    ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                    ReportCommon.FillCellData(cell, curSheet, Drfee, curRowPrice, ColumnCount, strFiled, intNumDigital)
                                    curRowPrice += 1
                                End If
                            End If
                            Dim usercodes() As String = Nothing
                            If typeName = CStr(16) Then
                                usercodes = CStr(Drfee.Item("UserCode")).Split(" "c)
                            End If
                            If intGljDetail = 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                            ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                            FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                            curRowPrice += 1
                                        End If
                                    Next
                                End If
                            End If
                            If intGljDetail <> 1 Then
                                If typeName <> "" Then
                                    dtMain.DefaultView.RowFilter = "GljSort in (" & typeName & ")"
                                    If blnReportContinuous = False Then
                                        intUno = 0
                                    End If

                                    For i = 0 To dtMain.DefaultView.Count - 1
                                        If Not blnShowFeeBase AndAlso dtMain.DefaultView(i).Row.Item("unit") = "%" Then
                                            dtMain.DefaultView(i).Row.Item("price") = 0
                                            dtMain.DefaultView(i).Row.Item("amount") = 0
                                            dtMain.DefaultView(i).Row.Item("unit") = "元"
                                        End If
                                        If typeName = CStr(16) Then ''自定义行
                                            If i < usercodes.Length Then
                                                dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                            End If
                                        End If
                                        InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                        FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)

                                        If typeName <> CStr(16) Then '自定义行没有序号
                                            intUno = intUno + 1
                                            If intGljCode <> 10 Then
                                                If intGljCode = 20 Then
                                                    strM = intUno.ToString
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 30 Then
                                                    strM = "(" & intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 40 Then
                                                    strM = intUno.ToString & ")"
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                ElseIf intGljCode = 50 Then
                                                    If UBound(GljcodeUsered) >= intUno - 1 Then
                                                        strM = GljcodeUsered(intUno - 1)
                                                    End If
                                                    cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                End If
                                            End If
                                        End If
                                        curRowPrice += 1
                                    Next
                                End If
                            End If
                        Next
                        '英委需要的取费基础上的结尾处的的大总计的消失。然后转换为单价
                        Dim intCols As Integer = .GetCols(curSheet)
                        For i = 0 To strFiled.Length - 1
                            If Not strFiled(i) Is Nothing Then
                                If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    intCols = i
                                    Exit For
                                End If
                            End If
                        Next
                        ' iszj keeps the label of the matched total row, so a label such as
                        ' "建筑工程单价" is written back as it was. It is reset to "合计" after each row
                        ' that does not match, so "合计" is written when nothing matches.
                        Dim iszj As String = "合计"
                        '设置单价值
                        If (blnTotalEnd = False) And (blnPriceEnd = False) Then
                            GoTo lab1
                        End If


                        If (blnTotalEnd = True) Then
                            If (blnPriceEnd = False) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    iszj = .GetCellString(2, k, curSheet)
                                    iszj = iszj.Replace(" ", "")
                                    If iszj.Equals("合计") Or iszj.Equals("单价合计") Or iszj.Equals("建筑工程单价") Or iszj.Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                    iszj = "合计"
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, total)
                                ' The label found is written back, so a matched "单价合计" reappears
                                ' as "单价合计" at B - 1.
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, iszj)
                                GoTo lab1
                            End If
                        End If
                        ' Price-only mode writes nothing in this report.
                        If (blnPriceEnd = True) Then
                            If (blnTotalEnd = False) Then
                                GoTo lab1
                            End If
                        End If
                        If (blnTotalEnd = True And blnPriceEnd = True) Then
                            ' Here curRowPrice is still the row right after the last detail row.
                            ' When every written row went through InsertCopy without error it is
                            ' at most B, so one of these two branches runs.
                            If curRowPrice <= (icm * RowPageCount + ColCount + RowTextCount - 1) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    iszj = .GetCellString(2, k, curSheet)
                                    iszj = iszj.Replace(" ", "")
                                    If iszj.Equals("合计") Or iszj.Equals("单价合计") Or iszj.Equals("建筑工程单价") Or iszj.Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                    iszj = "合计"
                                Next
                                ' deNum was looked up for this item at the top of the loop. A
                                ' failed lookup leaves 1, and the price then equals the total.
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                ' The matched label, or "合计" when nothing matched, goes on the
                                ' total row.
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, iszj)
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            ElseIf curRowPrice = (icm * RowPageCount + ColCount + RowTextCount) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    iszj = .GetCellString(2, k, curSheet)
                                    iszj = iszj.Replace(" ", "")
                                    If iszj.Equals("合计") Or iszj.Equals("单价合计") Or iszj.Equals("建筑工程单价") Or iszj.Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCols, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                    iszj = "合计"
                                Next
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '自动加行
                                InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                '复制粘贴单价
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, iszj)
                                .SetCellDouble(intCols, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            End If
                        End If
' The empty row after the item is added here, after the totals, so the free-row checks above count
' from the row right after the last detail row.
lab1:
                        curRowPrice += 1
                    End If
                Next
lab:
            End With
        Catch ex As System.Exception
            MessageBox.Show("单价生成错误，错误位置在清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
        Dim objSetPage As New SetPage()
        objSetPage.setP(cell, icm, RowPageCount) '设置每页最后的grid
        If icm > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        blnResult = True
        frmPb.Close()
        frmPb = Nothing
        Return blnResult
    End Function

#End Region

#Region "单位人工、机械、材料预算价格分析表"
    ''' <summary>
    ''' Like W01, but each resource row carries its ratio to the ration quantity, and fee-row memos
    ''' can come from UserCode. "{价差}" fee rows list the resource query's rows, numbered from the
    ''' fee row's serial.
    ''' </summary>
    Public Function W05(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer, _
            ByVal intSum As Integer, _
            ByVal intGljCode As Integer, _
            ByVal intGljDetail As Integer, _
            ByVal intReport As Integer, _
            ByVal intUnit As Integer, _
            ByVal blnReportContinuous As Boolean, _
            ByVal GljcodeUsered() As String, _
            ByVal blnShowFeeBase As Boolean, _
            ByVal blnChangeFeeBase As Boolean, _
            ByVal LX As Integer, _
            ByVal ID As Integer, _
            ByVal SheetCur As Integer, _
            ByVal blnTotalEnd As Boolean, _
            ByVal blnPriceEnd As Boolean) As Boolean

        Dim sqlFee As String = " exec PR_Report_ProjPrice  " & intReport & ", " & LX & "," & ID & " "
        Dim dtFee As DataTable
        dtFee = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlFee).Tables(0)

        ' RationOldNum is, per priceid and resource code, the sum of ration amount * oldAmount at
        ' 4 decimals. It is loaded once for all items.
        Dim sqlRatio As String = "select PR.PriceID, RD.gljcode,sum(cast(PR.amount*RD.oldAmount as decimal(18,4)))as RationOldNum  from ProjRationDetail RD ,ProjPriceAndRation PR where PR.RationId=RD.RationID  group by  RD.gljcode,PR.PriceID"
        ' Loaded once for all items and filtered below for each resource row by priceid and
        ' gljcode.
        Dim dtRatio As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlRatio).Tables(0)
        Dim hasSeeFee As Boolean = False
        Dim icm As Integer
        Dim strM As String = ""

        Dim blnResult As Boolean
        Dim i As Integer
        Dim FeeRow As DataRow
        Dim RowPageCount As Integer

        Dim frmPb As New frmReportPB
        frmPb.Show()
        Dim intUno As Integer = 1
        dtFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtFee.Columns.Add(New DataColumn("SortCode", GetType(String)))
        dtFee.Columns.Add(New DataColumn("FeeSortName", GetType(String)))

        Dim dtSet As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        Dim rowSet As DataRow
        rowSet = dtSet.Rows(0)
        Dim dtFeeChaList As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        Try
            With cell
                Dim curSheet As Integer = SheetCur
                Dim ColumnCount As Integer
                Dim ColCount As Integer, RowTextCount As Integer
                Dim strFiled() As String, intNumDigital() As Integer

                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColumnCount, ColCount, strFiled, intNumDigital, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, ColCount, RowTextCount, ColumnCount)

                frmPb.setPB(dtFee.Rows.Count, 0, "单价分析表")
                Dim priceids As New ArrayList
                Dim blnNeedreportPricefee As Boolean = True
                ' intCol, the TOTAL column, is used for the "{价差}" rows and for the totals below.
                Dim intCol As Integer = .GetCols(curSheet)
                For i = 0 To strFiled.Length - 1
                    If Not strFiled(i) Is Nothing Then
                        If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                            intCol = i
                            Exit For
                        End If
                    End If
                Next
                Dim intCols As Integer = .GetCols(curSheet)
                For i = 0 To strFiled.Length - 1
                    If Not strFiled(i) Is Nothing Then
                        If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("PRICE") Then
                            intCols = i
                            Exit For
                        End If
                    End If
                Next
                For Each FeeRow In dtFee.Rows
                    ' Reset for each row, as in W01.
                    Dim deNum As Double = 1
                    Try
                        deNum = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", CStr(FeeRow("Deunit") & "").Replace("'", "''"), CStr(FeeRow("unit") & "").Replace("'", "''"))).Tables(0).Rows(0).Item(0)
                    Catch ex As Exception

                    End Try


                    ' Checked after the deNum lookup, so one more query runs before a stop takes
                    ' effect.
                    If frmPb.PBAdd(1) Then GoTo lab
                    Dim priceId As Integer, sortId As Integer
                    priceId = CInt(FeeRow.Item("priceid"))
                    Dim sortname As String = ""
                    sortId = FeeRow.Item("FeesortId")

                    Dim feeSort As String = String.Format("select FeeSort  from dbo.ItemFetchFeeSort where FeeSortID={0} ", sortId)
                    Dim feeSortTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, feeSort).Tables(0)
                    Dim feeSortName As String = ""
                    If feeSortTable.Rows.Count = 1 Then
                        feeSortName = feeSortTable.Rows(0).Item("FeeSort")
                    End If

                    Dim sortnum As Object = FeeRow("SortID")
                    Dim sqlsortinfo As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortnum & "  order by B.sortid ", priceId)
                    Dim dtSortInfo As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsortinfo).Tables(0)
                    Dim sortcode As String = ""
                    If dtSortInfo.Rows.Count = 1 Then
                        sortname = dtSortInfo.Rows(0).Item("SortName")
                        sortcode = dtSortInfo.Rows(0).Item("SortCode")
                    End If
                    FeeRow("SortName") = sortname
                    FeeRow("SortCode") = sortcode
                    FeeRow("FeeSortName") = feeSortName
                    If intReport = 0 Then
                        If priceids.Contains(priceId) Then
                            blnNeedreportPricefee = False
                        Else
                            priceids.Add(priceId)
                            blnNeedreportPricefee = True
                        End If
                    Else
                        blnNeedreportPricefee = True
                    End If
                    If blnNeedreportPricefee Then
                        intUno = 0
                        Dim FeeSortId As Integer = CInt(FeeRow("FeesortId"))

                        ' As in W01, a negative FeesortId ends the whole report here and returns
                        ' True.
                        If FeeSortId < 0 Then
                            MessageBox.Show("清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPb.Close()
                            frmPb = Nothing
                            blnResult = True
                            Return blnResult
                        End If

                        ' Here the resource query runs after the negative FeesortId check, so a
                        ' rejected item does not run it.
                        Dim strSql As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterialOld_Allmaterial"), priceId, 1)
                        Dim ds1 As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql)
                        Dim dt1 As DataTable = ds1.Tables(1)
                        ' dt3, the fourth result table, supplies the rows that "{价差}" fee rows
                        ' list outside detail mode 1.
                        Dim dt3 As DataTable = ds1.Tables(3)

                        Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortId)
                        Dim dtHuizong As DataTable = Nothing
                        Dim dtMain As DataTable
                        Dim FeeBase As DataTable
                        fee.GetReportPriceFee(priceId, FeeBase, dtMain, dtHuizong)


                        ReportCommon.InsertCopy(cell, curSheet, icm, -1, RowPageCount, RowTextCount, ColCount, ColumnCount, True)
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, intReport <> 0)
                        ReportFillHeadBottonOther(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, FeeRow, icm * RowPageCount + 1, icm * RowPageCount + ColCount, icm * RowPageCount + ColCount + RowTextCount, (icm + 1) * RowPageCount, rowSet)

                        Dim curRowPrice As Integer = icm * RowPageCount + ColCount
                        .ClearArea(1, curRowPrice, ColumnCount, curRowPrice + RowTextCount - 1, curSheet, 1)
                        ' memo, DeAmount and Num are added to dtMain so FillCellData can write
                        ' them when the sheet names those fields.
                        dtMain.Columns.Add(New DataColumn("memo", GetType(String)))
                        dtMain.Columns.Add(New DataColumn("DeAmount", GetType(Double)))
                        dtMain.Columns.Add(New DataColumn("Num", GetType(Double)))
                        ' DeAmount is the ration quantity from dtRatio, or 0 when there is none.
                        ' Num = amount / DeAmount at 4 places, so 12.5 over 10 gives 1.25. Num is
                        ' 0 when DeAmount is 0.
                        For Each MainDr As DataRow In dtMain.Rows
                            Dim Amount As Decimal = 0
                            Dim DeAmount As Decimal = 0
                            Amount = MainDr("amount")
                            ' A new view for each resource row keeps this filter apart from
                            ' dtRatio's DefaultView.
                            Dim dv As New DataView(dtRatio)
                            ' The code is placed in quotes as read. priceid is an Integer.
                            dv.RowFilter = String.Format("priceid={0} and gljcode='{1}'", priceId, MainDr("gljcode"))
                            If dv.Count > 0 Then
                                ' Only the first matching row is read. The query groups by priceid
                                ' and gljcode, so at most one row matches.
                                DeAmount = dv(0)("RationOldNum")
                            End If
                            MainDr("DeAmount") = DeAmount
                            If DeAmount = 0 Then
                                MainDr("Num") = 0
                            Else
                                ' Decimal.Round rounds a midpoint to the even digit, so 1.23455
                                ' becomes 1.2346 and 1.23445 becomes 1.2344.
                                MainDr("Num") = Decimal.Round(Amount / DeAmount, 4)
                            End If

                            ' Num is worked out before this rescaling, which changes only Aprice
                            ' and Lprice, so Num is not affected.
                            Dim ChangeZcfdBiLi As Decimal
                            Dim aprice As Decimal
                            Dim unit As Decimal


                            ChangeZcfdBiLi = 0
                            ChangeZcfdBiLi = Val(MainDr.Item("unit"))
                            If ChangeZcfdBiLi = 0 Then
                                ChangeZcfdBiLi = 1
                            End If
                            unit = 0
                            unit = Val(MainDr.Item("sunit"))
                            If unit = 0 Then
                                unit = 1
                            End If

                            aprice = unit / ChangeZcfdBiLi
                            If (MainDr.Item("unit") <> "t") And (MainDr.Item("sunit") = "t") Then
                                aprice = 1000
                            End If
                            MainDr.Item("Aprice") = MainDr.Item("Aprice") / aprice
                            MainDr.Item("Lprice") = MainDr.Item("Lprice") / aprice
                        Next

                        FeeBase.Columns.Add(New DataColumn("memo", GetType(String)))
                        Dim Drfee As DataRow
                        For Each Drfee In FeeBase.Rows
                            ' UserCode text of the form "code&memo" is split into UserCode and
                            ' Memo, and a third part is dropped. Without "&", Memo is cleared. The
                            ' "____" split of the name below can still overwrite Memo.
                            Dim memo As String = CStr(Drfee.Item("UserCode") & "")

                            ' For "A3&note", UserCode becomes "A3" and Memo "note". DataRow looks
                            ' up column names without regard to case when there is no exact match,
                            ' so "Memo" here and "memo" below address the column added just above.
                            If memo.Split("&"c).Length > 1 Then
                                Drfee.Item("UserCode") = memo.Split("&"c)(0)
                                Drfee.Item("Memo") = memo.Split("&"c)(1)
                            Else
                                Drfee.Item("Memo") = ""
                            End If
                            '分别显示预算价 、合计价，实则只显示价格不显示合计，其他显示合计
                            If Not blnShowFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = 0
                            End If

                            Try
                                Dim str As String() = Split(Drfee.Item("name").ToString, "____")
                                If str.Length > 1 Then
                                    Drfee.Item("name") = str(0) & ""
                                    Drfee.Item("memo") = str(1) & ""
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try


                            If blnChangeFeeBase AndAlso (Drfee.Item("unit") = "%" And Drfee.Item("price") IsNot System.DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = Drfee.Item("amount")
                                Drfee.Item("amount") = Drfee.Item("price")
                                Drfee.Item("price") = tempObj
                            End If

                            '取费显示类型
                            Dim _TyPeName As String = fee.GetFormulaType(Drfee.Item(2))

                            '判断是否为空行
                            If Not _TyPeName = CStr(16) Then
                                ' _flag plays the part that blnDe plays in the other reports.
                                Dim _flag As Boolean = True
                                If Not showCLFandWJJ AndAlso (_TyPeName = CStr(2) Or _TyPeName = CStr(8)) Then
                                    _flag = False
                                End If
                                If _flag Then
                                    ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                    ReportCommon.FillCellData(cell, curSheet, Drfee, curRowPrice, ColumnCount, strFiled, intNumDigital)
                                    curRowPrice += 1
                                End If
                            End If

                            Dim usercodes() As String = Nothing
                            If _TyPeName = CStr(16) Then
                                usercodes = CStr(Drfee.Item("UserCode")).Split(" "c)
                            End If
                            ' For a fee row whose calbase contains "{价差}" anywhere (W04 needs an
                            ' exact match), the row just above curRowPrice is adjusted. Its TOTAL
                            ' cell is rewritten with its own value and set to hide zero. A trailing
                            ' "." is removed from its column 1 serial, or every "*" when it ends in
                            ' "*". The cell after TOTAL is cleared.
                            Dim dvFee As DataView = dtFeeChaList.DefaultView
                            ' A treeid with no ItemFetchFee row makes dvFee(0) raise into the
                            ' outer Catch.
                            dvFee.RowFilter = "treeid=" & Drfee.Item(0)
                            If Replace(CStr(dvFee(0).Row("calbase")), "{价差}", "") <> dvFee(0).Row("calbase") Then
                                ' curRowPrice - 1 is the fee row just written when that row was
                                ' shown. When the fee row was hidden or is of type "16", it is
                                ' whatever row was written before it.
                                Dim cellTotal As Decimal = .GetCellDouble(intCol, curRowPrice - 1, curSheet)
                                .SetCellDouble(intCol, curRowPrice - 1, curSheet, CDbl(cellTotal))
                                ' With zero hidden, a zero total on this row shows as an empty
                                ' cell.
                                .SetCellHideZero(intCol, curRowPrice - 1, curSheet, 1)
                                Dim serial As String = .GetCellString(1, curRowPrice - 1, curSheet)
                                ' Both tests read serial as it was before either change, so a
                                ' serial ending in "." is trimmed only once.
                                If serial.EndsWith(".") Then
                                    .SetCellString(1, curRowPrice - 1, curSheet, serial.Substring(0, serial.Length - 1))
                                End If
                                If serial.EndsWith("*") Then
                                    .SetCellString(1, curRowPrice - 1, curSheet, serial.Replace("*", ""))
                                End If
                                ' Memo was always set by the UserCode split above, and possibly
                                ' again by the name split, so it holds a string here.
                                Dim feeMemo As String = CStr(Drfee.Item("memo"))
                                ' The column right after TOTAL is emptied on the fee row itself.
                                ' feeMemo is carried down to the listed rows instead.
                                .SetCellString(intCol + 1, curRowPrice - 1, curSheet, "")
                                ' Numbering restarts for every "{价差}" fee row, whatever
                                ' blnReportContinuous says.
                                intUno = 0
                                If intGljDetail = 1 Then
                                    If _TyPeName <> "" Then
                                        dtMain.DefaultView.RowFilter = "GljSort in (" & _TyPeName & ")"
                                        For i = 0 To dtMain.DefaultView.Count - 1
                                            ' The memo is set on every dtMain row of these sorts,
                                            ' although only type "16" rows are written. It stays
                                            ' on those rows for later fee rows.
                                            dtMain.DefaultView(i).Row.Item("memo") = feeMemo
                                            If _TyPeName = CStr(16) Then ''自定义行
                                                If i < usercodes.Length Then
                                                    dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                                End If
                                                ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                                ' True makes FillCellData write the row's memo
                                                ' column directly, so each custom row shows its fee
                                                ' row's memo.
                                                FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, True)
                                                curRowPrice += 1
                                            End If
                                        Next
                                    End If
                                End If
                                If intGljDetail <> 1 Then
                                    If Not hasSeeFee Then
                                        intUno = 0
                                    End If

                                    ' Outside detail mode 1, the rows listed come from dt3, the
                                    ' fourth table of the resource query, not from dtMain. The
                                    ' same rows are therefore listed under every "{价差}" fee row of
                                    ' the item. Each takes that fee row's memo, which FillCellData
                                    ' shows as it is because isshowSpecial is True.
                                    For i = 0 To dt3.Rows.Count - 1
                                        ' dt3 must have a memo column. The value is overwritten
                                        ' for each "{价差}" fee row, so each listing shows the memo
                                        ' of its own fee row.
                                        dt3.Rows(i).Item("memo") = feeMemo
                                        InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                        FillCellData(cell, curSheet, dt3.Rows(i), curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, True)

                                        If Not _TyPeName = CStr(16) Then '自定义行没有序号
                                            ' intUno counts only the dt3 rows of this fee row,
                                            ' since it was reset to 0 above.
                                            intUno = intUno + 1

                                            ' intGljCode 10 writes dt3's own code when it is not
                                            ' empty. The other values number the rows as in W01.
                                            If intGljCode = 10 Then
                                                If Not dt3.Rows(i).Item("code") = "" Then
                                                    cell.SetCellString(1, curRowPrice, curSheet, dt3.Rows(i).Item("code"))
                                                End If
                                            ElseIf intGljCode = 20 Then
                                                strM = intUno.ToString
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            ElseIf intGljCode = 30 Then
                                                strM = "(" & intUno.ToString & ")"
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            ElseIf intGljCode = 40 Then
                                                strM = intUno.ToString & ")"
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            ElseIf intGljCode = 50 Then
                                                If UBound(GljcodeUsered) >= intUno - 1 Then
                                                    strM = GljcodeUsered(intUno - 1)
                                                End If
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            End If
                                            ' The fee row's serial, as read before it was
                                            ' stripped, overrides the numbering above. A serial
                                            ' ending in "." is used as a prefix, so "3." gives
                                            ' "3.1", "3.2". A serial ending in "*" gives plain
                                            ' "1", "2".
                                            If serial.EndsWith(".") Then
                                                strM = serial & intUno.ToString
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            End If
                                            If serial.EndsWith("*") Then
                                                strM = intUno.ToString
                                                cell.SetCellString(1, curRowPrice, curSheet, strM)
                                            End If
                                        End If
                                        curRowPrice += 1
                                    Next
                                End If
                            Else
                                ' Fee rows without "{价差}" list rows from dtMain as in W01.
                                If intGljDetail = 1 Then
                                    If _TyPeName <> "" Then
                                        dtMain.DefaultView.RowFilter = "GljSort in (" & _TyPeName & ")"
                                        For i = 0 To dtMain.DefaultView.Count - 1
                                            If _TyPeName = CStr(16) Then ''自定义行
                                                If i < usercodes.Length Then
                                                    dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                                End If
                                                ReportCommon.InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                                FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)
                                                curRowPrice += 1
                                            End If
                                        Next
                                    End If
                                End If
                                If intGljDetail <> 1 Then
                                    If _TyPeName <> "" Then
                                        dtMain.DefaultView.RowFilter = "GljSort in (" & _TyPeName & ")"
                                        If blnReportContinuous = False Then
                                            intUno = 0
                                        End If

                                        For i = 0 To dtMain.DefaultView.Count - 1
                                            If Not blnShowFeeBase AndAlso dtMain.DefaultView(i).Row.Item("unit") = "%" Then
                                                dtMain.DefaultView(i).Row.Item("price") = 0
                                                dtMain.DefaultView(i).Row.Item("amount") = 0
                                                dtMain.DefaultView(i).Row.Item("unit") = "元"
                                            End If
                                            If _TyPeName = CStr(16) Then ''自定义行
                                                If i < usercodes.Length Then
                                                    dtMain.DefaultView(i).Row.Item("UserCode") = usercodes(i)
                                                End If
                                            End If
                                            InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)
                                            ' Fee rows without "{价差}" pass False, so their
                                            ' resource memos come from the ration-detail lookup.
                                            FillCellData(cell, curSheet, dtMain.DefaultView(i).Row, curRowPrice, ColumnCount, strFiled, intNumDigital, priceId, False)

                                            If Not _TyPeName = CStr(16) Then '自定义行没有序号
                                                intUno = intUno + 1
                                                If intGljCode <> 10 Then
                                                    If intGljCode = 20 Then
                                                        strM = intUno.ToString
                                                        cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                    ElseIf intGljCode = 30 Then
                                                        strM = "(" & intUno.ToString & ")"
                                                        cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                    ElseIf intGljCode = 40 Then
                                                        strM = intUno.ToString & ")"
                                                        cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                    ElseIf intGljCode = 50 Then
                                                        If UBound(GljcodeUsered) >= intUno - 1 Then
                                                            strM = GljcodeUsered(intUno - 1)
                                                        End If
                                                        cell.SetCellString(1, curRowPrice, curSheet, strM)
                                                    End If
                                                End If
                                            End If
                                            curRowPrice += 1
                                        Next
                                    End If
                                End If
                            End If

                        Next
                        ' Leaves one empty row. Totals are then placed as in W01, using intCol.
                        curRowPrice += 1

                        '设置单价值
                        If (blnTotalEnd = False) And (blnPriceEnd = False) Then
                            GoTo lab1
                        End If

                        If (blnTotalEnd = True) Then
                            If (blnPriceEnd = False) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCol, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "合计")
                                GoTo lab1
                            End If
                        End If
                        If (blnPriceEnd = True) Then
                            If (blnTotalEnd = False) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCol, k, curSheet)
                                        Exit For
                                    End If
                                Next
                                ' deNum was looked up for this item before the progress check.
                                price = total / deNum
                                '复制粘贴单价
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                                GoTo lab1
                            End If
                        End If
                        If (blnTotalEnd = True) And (blnPriceEnd = True) Then
                            If curRowPrice <= (icm * RowPageCount + ColCount + RowTextCount - 1) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                         .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                         .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCol, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount - 1 To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '复制粘贴单价
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, "合计")
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            ElseIf curRowPrice = (icm * RowPageCount + ColCount + RowTextCount) Then
                                'set合计的值为单价合计值
                                Dim total As Double = 0
                                Dim price As Double = 0
                                '搜寻单价Total所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("合计") Or _
                                         .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价合计") Or _
                                         .GetCellString(2, k, curSheet).Replace(" ", "").Equals("建筑工程单价") Or _
                                        .GetCellString(2, k, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        total = .GetCellDouble(intCol, k, curSheet)
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                price = total / deNum
                                '搜寻单价所在行
                                For k As Integer = icm * RowPageCount + ColCount + RowTextCount To icm * RowPageCount + ColCount Step -1
                                    If .GetCellString(2, k, curSheet).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, k, .GetCols(curSheet), k, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                '自动加行
                                InsertCopy(cell, curSheet, icm, curRowPrice, RowPageCount, RowTextCount, ColCount, ColumnCount, False)

                                '复制粘贴单价
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, total)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 2, curSheet, "合计")
                                .SetCellDouble(intCol, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, price)
                                .SetCellString(2, icm * RowPageCount + ColCount + RowTextCount - 1, curSheet, "单价")
                            End If
                        End If
lab1:
                    End If
                Next
lab:
            End With
        Catch ex As System.Exception
            MessageBox.Show("单价生成错误，错误位置在清单项【" & FeeRow("code") & "  " & FeeRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
        Dim objSetPage As New SetPage()
        objSetPage.setP(cell, icm, RowPageCount) '设置每页最后的grid
        If icm > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        blnResult = True
        frmPb.Close()
        frmPb = Nothing
        Return blnResult
    End Function

#End Region

#Region "FillCellData"
    ''' <summary>
    ''' Moves output to a fresh page when curRow has run past the last detail row of page
    ''' iPageCount, or when curRow is -1. The limit is iPageCount * RowPageCount + RowBegin +
    ''' RowTextCount - 1. With RowPageCount 40, RowBegin 6 and RowTextCount 30, page 1 holds detail
    ''' rows 46 to 75, so curRow 76 starts page 2 and curRow becomes 86. In every other case nothing
    ''' changes, which is why callers call it before each detail row they write. Both iPageCount and
    ''' curRow are ByRef and are advanced for the caller. Any error is swallowed, and the counters
    ''' are then left as they were when it occurred.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, _
            ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                ' With newPrice True, rows 1 to RowPageCount are copied. With False, the current
                ' page is copied, so a continuation page repeats that page's head and bottom
                ' before its detail area is cleared.
                If curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1 Then
                    If newPrice Then
                        ' ColCount receives the callers' ColumnCount, so the copied block spans
                        ' the report's columns.
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        ' With iPageCount 2 and RowPageCount 40, this copies rows 81 to 120.
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If
                    .ReDraw()
                    Try
                        ' The insert position is read from sheet 0 while the rows go into
                        ' curSheet. A failure of the insert alone is ignored, so the page break
                        ' and paste below still run.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try
                    ' The page break and the paste both address the first of the last RowPageCount
                    ' rows, which after the insert is the new block.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    ' A call adds at most one page. curRow is set from the new count, not from its
                    ' old value, so even a curRow far past the limit lands on the first detail row
                    ' of the next page.
                    iPageCount = iPageCount + 1
                    ' curRow moves to the first detail row of the new page, and that page's detail
                    ' area is cleared so no detail text copied from the source page remains.
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Replaces placeholders in the head rows RowHeadBegin to RowHeadEnd and the bottom rows
    ''' RowBottonBegin to RowBottonEnd, in columns 1 to one less than the sheet's column count. When
    ''' i passes RowHeadEnd it jumps to RowBottonBegin, so the detail rows in between are never
    ''' touched. Only the first "{...}" in a cell is handled, and a cell is written only when its
    ''' text changed. Any error ends the scan silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)

        Try
            With cell
                Dim i, j As Integer
                Dim strData, sql, strC, strF As String
                ' The head rows are scanned first, then the bottom rows. RowHeadEnd is the same
                ' row on which the callers later start writing detail, and it is scanned before
                ' any detail is written there.
                For i = RowHeadBegin To RowBottonEnd
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    ' The sheet's last column is not scanned.
                    For j = 1 To .GetCols(curSheet) - 1
                        strData = .GetCellString(j, i, curSheet) & ""
                        strC = strData
                        ' A closing brace placed before the first opening one fails the third
                        ' test, so "}x{" is left alone.
                        If InStr(strData, "{") > 0 And InStr(strData, "}") > 0 And InStr(strData, "{") < InStr(strData, "}") Then
                            ' For "x{deunit}y", InStr gives 2 and 9, so Substring(1, 8) is
                            ' "{deunit}".
                            strF = strData.Substring(InStr(strData, "{") - 1, InStr(strData, "}") - InStr(strData, "{") + 1)
                            ' "{deunit}" in any letter case is replaced by the dtRow column named
                            ' by the text inside the braces.
                            If strF.ToUpper = "{deunit}".ToUpper Then
                                ' The column name keeps the letter case used in the cell. DataRow
                                ' falls back to a case-insensitive match, so "{DEUNIT}" reads the
                                ' same column. A missing column raises and ends the scan.
                                strData = Replace(strData, strF, dtRow(strF.Substring(1, strF.Length - 2)), 1, -1, CompareMethod.Binary)
                            ElseIf strF.ToUpper = "{DECODE}" Then
                                ' "{DECODE}" in any letter case becomes the item's ration codes
                                ' joined by commas. A code longer than 2 characters loses up to
                                ' two leading non-digit characters: "AB1234" gives "1234", "ABC12"
                                ' gives "C12", and "AB" stays as it is.
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dtRation As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim n1 As String = ""
                                For Each drRation As DataRow In dtRation.Rows
                                    Dim m1 As String = Trim(drRation.Item(0))
                                    ' Codes of 2 characters or fewer are used as they are.
                                    If m1.Length > 2 Then
                                        If Left(m1, 1) <> "0" And Left(m1, 1) <> "1" And Left(m1, 1) <> "2" And Left(m1, 1) <> "3" And Left(m1, 1) <> "4" And Left(m1, 1) <> "5" And Left(m1, 1) <> "6" And Left(m1, 1) <> "7" And Left(m1, 1) <> "8" And Left(m1, 1) <> "9" Then
                                            m1 = Right(m1, m1.Length - 1)
                                            If Left(m1, 1) <> "0" And Left(m1, 1) <> "1" And Left(m1, 1) <> "2" And Left(m1, 1) <> "3" And Left(m1, 1) <> "4" And Left(m1, 1) <> "5" And Left(m1, 1) <> "6" And Left(m1, 1) <> "7" And Left(m1, 1) <> "8" And Left(m1, 1) <> "9" Then
                                                m1 = Right(m1, m1.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each code is prefixed with a comma, so "1234" and "C12"
                                    ' build ",1234,C12" before the first comma is dropped.
                                    n1 = n1 & "," & m1
                                Next
                                ' Drops the leading comma. With no rations the placeholder is
                                ' replaced by an empty string.
                                If n1.Length > 0 Then n1 = Right(n1, n1.Length - 1)
                                strData = Replace(strData, strF, n1, 1, -1, CompareMethod.Binary)
                            ElseIf strF = "{DECODEANDNUM}" Then
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dtRation As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim n As String = ""
                                For Each drRation As DataRow In dtRation.Rows
                                    Dim m1 As String = Trim(drRation.Item(0))
                                    If m1.Length > 2 Then
                                        If Left(m1, 1) <> "0" And Left(m1, 1) <> "1" And Left(m1, 1) <> "2" And Left(m1, 1) <> "3" And Left(m1, 1) <> "4" And Left(m1, 1) <> "5" And Left(m1, 1) <> "6" And Left(m1, 1) <> "7" And Left(m1, 1) <> "8" And Left(m1, 1) <> "9" Then
                                            m1 = Right(m1, m1.Length - 1)
                                            If Left(m1, 1) <> "0" And Left(m1, 1) <> "1" And Left(m1, 1) <> "2" And Left(m1, 1) <> "3" And Left(m1, 1) <> "4" And Left(m1, 1) <> "5" And Left(m1, 1) <> "6" And Left(m1, 1) <> "7" And Left(m1, 1) <> "8" And Left(m1, 1) <> "9" Then
                                                m1 = Right(m1, m1.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each code is joined to its amount as read by Val, so
                                    ' "AB1234" with amount 2.5 gives "1234*2.5", and a null amount
                                    ' gives "1234*0".
                                    n = n & "," & m1 & "*" & Val(Trim(drRation.Item(1) & ""))
                                Next
                                If n.Length > 0 Then n = Right(n, n.Length - 1)
                                strData = Replace(strData, strF, n, 1, -1, CompareMethod.Binary)
                            End If
                        End If

                        ' Cells without a handled placeholder keep their text and are not
                        ' rewritten.
                        If strC <> strData Then .SetCellString(j, i, curSheet, strData)
                    Next
                Next


            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes one DataRow into row curRow, column by column. strFiled(i) names the field for column
    ''' i once one enclosing character is removed from each end, so "[name]" reads column name.
    ''' Names of 2 characters or fewer are skipped. An error in one column, such as a field DtRow
    ''' lacks, only skips that column.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, _
ByVal intNumDigital() As Integer, ByVal PriceID As Integer, Optional ByVal isshowSpecial As Boolean = False)
        Try
            With cell
                Dim strT As String, decVal As Decimal, strV As String, i As Integer
                ' Columns run from 1 to ColCount, and the callers pass ColumnCount, so index 0 of
                ' strFiled is never read here.
                For i = 1 To ColCount
                    Try
                        ' A Nothing entry raises inside the inner Try, so that column is skipped.
                        If strFiled(i).Length > 2 Then
                            ' "[Aprice]" gives "Aprice". A 3-character entry gives a 1-character
                            ' name.
                            strT = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            ' Field names are compared case-sensitively. Only "memo" takes the
                            ' memo path and only "usercode" is always written as text, so a code
                            ' like "001" keeps its zeros. Other spellings of these names go
                            ' through the numeric path.
                            If strT = "memo" Then
                                If isshowSpecial = True Then
                                    ' A row without a memo column raises here, and only this
                                    ' column is skipped.
                                    .SetCellString(i, curRow, curSheet, DtRow("memo"))
                                Else
                                    ' Without isshowSpecial, the memo comes from ration details
                                    ' matched by priceid and resource name, taking the first
                                    ' match. The table is loaded once per ReportWritePrice
                                    ' instance and reused for all later rows and reports, so memo
                                    ' edits made afterwards are not seen.
                                    If dtMemo Is Nothing Then
                                        ' The table covers manual, material, machine, assort and
                                        ' semi-price names joined to ration details that have a
                                        ' non-blank memo.
                                        Dim str1 As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                        dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, str1).Tables(0)
                                    End If
                                    ' The resource name is placed inside quotes as read, and a new
                                    ' filter is built for each row over the cached table.
                                    dtMemo.DefaultView.RowFilter = "priceid = " & "(" & PriceID & ")" & " and name='" & DtRow("name") & "'"
                                    If dtMemo.DefaultView.Count >= 1 Then
                                        ' Only the first matching memo is written. With no match,
                                        ' the cell is not written.
                                        .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                    End If
                                End If
                            Else
                                ' A null value leaves the cell as it was. A numeric zero is not
                                ' written either.
                                If DtRow.Item(strT) IsNot System.DBNull.Value Then
                                    If strT = "usercode" Then
                                        strV = DtRow(strT)
                                        .SetCellString(i, curRow, curSheet, strV)
                                    Else
                                        ' IsNumeric also accepts numeric text, so a text column
                                        ' holding "0025" is written as the number 25.
                                        If IsNumeric(DtRow.Item(strT)) Then
                                            decVal = DtRow.Item(strT)
                                            If decVal <> 0 Then
                                                .SetCellDouble(i, curRow, curSheet, decVal)
                                            End If
                                        Else
                                            ' Values that are not numeric are written as text,
                                            ' unchanged.
                                            strV = DtRow(strT)
                                            .SetCellString(i, curRow, curSheet, strV)
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try
    End Function
#End Region
End Class
