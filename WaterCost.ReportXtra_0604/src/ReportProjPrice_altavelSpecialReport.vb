' Builds a unit-price analysis report in a cell-control worksheet. For each bill item that a
' stored procedure returns, WriteWorkSheet places a page block, fills the header and footer
' placeholders, and writes one row per linked ration with labour, material, machine and remainder
' costs computed by the ProjFee engine, then totals and a main-material list at fixed page
' offsets. SetReportFormat loads an '@'-separated option string into a settings form and saves
' what the form returns. ReportFillHeadBottonOther and FillCellData fill template cells, using the
' shared placeholder strings and a memo table in dtMemo that WriteWorkSheet clears at the start of
' each run.
Imports WaterCost.Module
Imports WaterCost.Win
Imports AxCELL50Lib

''' <summary>
''' Report subclass that supplies its display names, its template file and its own sheet-writing and
''' option logic to Report.ReportBase.
''' </summary>
Public Class ReportProjPrice_altavelSpecialReport
    Inherits Report.ReportBase

    ''' <summary>
    ''' _item, whose Connection every query in this class uses, is not declared here, so it is
    ''' inherited from the base class that receives item.
    ''' </summary>
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B10、单价分析表(定额单列，主材单列)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(定额主材单列).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Fills the sheet starting at beginSheetIndex. It returns True after the page setup at the
    ''' end, and also when it stops early on an item with an invalid fee method; errors inside the
    ''' main Try are reported and then the page setup still runs.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim row As DataRow

        Dim intPBText As String = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'intPBType:参数类型标识：=0 清单单价表标记
        '                      =1 定额单价分析表标记
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim intPBType As Integer = 0
        Dim blnDetailNumber As Boolean = False
        Dim blnShowDetail As Boolean = True
        Dim blnRationStandPage As Boolean = False
        Dim blnRationUseGlj As Boolean = False
        Dim blnMainMaterial As Boolean = True
        Dim blnIsRationPrice As Boolean = True

        Dim dtOptionSheet As DataTable
        Dim dtDetail As DataTable

        Dim frmPB As frmReportPB
        Dim RationID As Integer
        Dim i, iCount As Integer
        Dim SortTable As DataTable
        Dim SqlText As String

        Dim RowPageCount, RowFeeCount, intColCount, RowBegin As Integer
        Dim strFiledName() As String
        Dim arrRowProperty() As Integer
        Dim CurrentRow As Integer
        Dim FeeBaseTable, FeeItemTable As DataTable

        ' Cleared so that FillCellData reloads the memo table on its first memo field in this run.
        dtMemo = Nothing

        ' Batch creation passes 0 as the first procedure argument and leaves iCount at 0.
        ' Interactively, both values come from the sort-selection dialog's lX and iD after it
        ' closes.
        If ReportIsBatchCreate Then
            i = 0
        Else
            Dim sortsel As New frmTableSortSel
            With sortsel
                .SQLCON = _item.Connection
                .ShowDialog()
                i = .lX
                iCount = .iD
            End With
            sortsel.Close()
        End If

        ' With intPBType 0 in batch mode this sends "exec PR_Report_ProjPrice 0, 0,0".
        SqlText = " exec PR_Report_ProjPrice  " & intPBType & ", " & i & "," & iCount & " "
        dtOptionSheet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)


        ' Added so that each row can carry its sort name and code (set below) when it is passed to
        ' the header and footer fillers.
        dtOptionSheet.Columns.Add(New DataColumn("SortName", GetType(System.String)))
        dtOptionSheet.Columns.Add(New DataColumn("SortCode", GetType(System.String)))

        ' Main materials. The price is the limit price unless that is 0, in which case the
        ' ordinary price is used: limitprice 0 with price 12.5 gives 12.5.
        dtDetail = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)


        ' Progress form shown without blocking. It is closed either on the early return for a bad
        ' fee method or at the end.
        frmPB = New frmReportPB
        frmPB.Show()

        Dim RowPage As Integer = 1
        Dim FeeSortTable As DataTable
        Dim priceRow As DataRow
        Dim SubSortTable As DataTable

        FeeSortTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)

        ' First row of ItemSetup, passed to ReportFillHeadBotton. An empty ItemSetup table fails
        ' here, before the Try.
        priceRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Try
            ' Fills the page-layout variables (rows per page, first body row, column count, field
            ' names) from the template sheet.
            ReportCommon_Temp.ReportGetTableProperty(cell, beginSheetIndex, RowPageCount, RowFeeCount, intColCount, RowBegin, strFiledName, arrRowProperty, True)
            ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, beginSheetIndex, strFiledName, RowBegin, RowFeeCount, intColCount)
            ' Overrides the body height so that the footer passed to the fillers always begins ten
            ' rows after RowBegin.
            RowFeeCount = 10
            frmPB.setPB(dtOptionSheet.Rows.Count, 0, ReportName)

            Dim intLie As Integer
            Dim blnUnitPreNum As Boolean = True
            ' Price IDs already written. The procedure can return the same price ID in several
            ' rows, and only the first of them gets a page.
            Dim arrPricell As New ArrayList
            Dim blnStartNewPrice As Boolean = True

            For Each row In dtOptionSheet.Rows
                ' Falls back to 1 when the unit query fails, because the exception is swallowed.
                Dim UnitPreNum As Double = 1
                Try
                    UnitPreNum = CType(SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", row("Deunit"), row("unit"))).Tables(0).Rows(0).Item(0), Double)
                Catch ex As Exception
                End Try



                ' When PBAdd returns True the loop is left, but the page setup and cleanup after
                ' the Try still run.
                If frmPB.PBAdd(1) Then GoTo ExitMe

                RationID = CInt(row("priceid"))
                Dim strSmSortName, strSmSortCode As String
                strSmSortName = ""
                strSmSortCode = ""

                Dim arr As Object = row("SortID")
                ' Looks up the sort row for this price and its SortID. dtn is kept and reused
                ' later for the item's total price (ttPrice).
                Dim strSQL As String = String.Format("select top 1 A.price as ttPrice, B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & arr & "  order by B.sortid ", RationID)


                Dim dtn As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)
                ' Only an exact single match sets the names; otherwise SortName and SortCode stay
                ' empty strings.
                If dtn.Rows.Count = 1 Then
                    strSmSortName = CStr(dtn.Rows.Item(0).Item("SortName"))
                    strSmSortCode = CStr(dtn.Rows.Item(0).Item("SortCode"))
                End If
                row("SortName") = strSmSortName
                row("SortCode") = strSmSortCode

                ' For example, rows with price IDs 7, 7, 9 produce pages for the first 7 and for 9
                ' only.
                If intPBType = 0 Then

                    If arrPricell.Contains(RationID) Then
                        blnStartNewPrice = False
                    Else
                        arrPricell.Add(RationID)
                        blnStartNewPrice = True
                    End If

                Else
                    blnStartNewPrice = True
                End If

                If blnStartNewPrice Then


                    Dim intFetch As Integer
                    Dim Fetch_TableCode As Integer
                    Dim SubFeeBaseTable As DataTable


                    intFetch = 0

                    ''--读入费用表 
                    Fetch_TableCode = CInt(row("FeesortId"))

                    ' A negative fee-table code shows a warning that names the item's code and
                    ' name, closes the progress form and returns at once, so the remaining items
                    ' and the final page setup are skipped.
                    If Fetch_TableCode < 0 Then
                        MessageBox.Show("清单项【" & row("code") & "  " & row("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        frmPB.Close()
                        frmPB = Nothing
                        Return True
                    End If

                    ' Main materials used by this price, with total = LimitPrice × Amount. They
                    ' are written from page offset 21 down.
                    SqlText = String.Format("select   PD.gljcode,PD.unit,PD.LimitPrice as Price, PD.Amount ,M.NameNew, M.NameSort,PD.LimitPrice* PD.Amount as total from  dbo.ProjPriceDetail PD ,dbo.PriceMaterial M  where PD.gljcode=M.MaterialCode and PD.PriceID={0} and M.IsMainMaterial=1 order by M.memo", RationID)
                    Dim dtTest As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText)
                    SortTable = dtTest.Tables(0)

                    ' Val reads the leading number, so "100m3" gives 100. An empty, null or
                    ' non-numeric unit gives 0, which becomes 1.
                    Dim dunitpr As Integer = CInt(Val(row("DEunit") & " "))
                    If dunitpr = 0 Then
                        dunitpr = 1
                    End If

                    ReportCommon_Temp.InsertCopy(cell, beginSheetIndex, CurrentRow, -1, RowPageCount, RowFeeCount, RowBegin, intColCount, True)
                    ' Header rows run from CurrentRow*RowPageCount+1 to +RowBegin, and footer rows
                    ' from +RowBegin+RowFeeCount to the page end. For example, RowPageCount 40,
                    ' RowBegin 5 and CurrentRow 1 give header 41–45 and footer 55–80.
                    ReportCommon_Temp.ReportFillHeadBotton_20121119(_item, cell, beginSheetIndex, row, CurrentRow * RowPageCount + 1, CurrentRow * RowPageCount + RowBegin, CurrentRow * RowPageCount + RowBegin + RowFeeCount, (CurrentRow + 1) * RowPageCount, (intPBType <> 0))
                    ReportFillHeadBottonOther(_item, cell, beginSheetIndex, row, CurrentRow * RowPageCount + 1, CurrentRow * RowPageCount + RowBegin, CurrentRow * RowPageCount + RowBegin + RowFeeCount, (CurrentRow + 1) * RowPageCount)
                    ReportCommon_Temp.ReportFillHeadBotton(_item, cell, beginSheetIndex, row, CurrentRow * RowPageCount + 1, CurrentRow * RowPageCount + RowBegin, CurrentRow * RowPageCount + RowBegin + RowFeeCount, (CurrentRow + 1) * RowPageCount, priceRow)

                    ' First body row of this page, advanced once per ration.
                    intLie = CurrentRow * RowPageCount + RowBegin

                    ' Distinct prices of GljSort=1 resources across all rations of this price.
                    ' They are joined into one text line further down.
                    SqlText = "select distinct price,gljcode from dbo.ProjRationDetail where    GljSort=1 and RationID in (select rationid from dbo.ProjPriceAndRation where priceid={0}) order by gljcode"
                    SqlText = String.Format(SqlText, RationID)

                    SubSortTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)

                    ' Rations linked to the price with their quantities, one body row each, in
                    ' ration ID order.
                    SqlText = "select R.rationid,R.RationCode, R.Name,  R.Unit,   R.RationSumFee, PR.Amount from dbo.ProjPriceAndRation PR,dbo.ProjRation R where PR.RationID=R.RationID and PR.PriceID={0} order by R.RationID"
                    SqlText = String.Format(SqlText, RationID)
                    SubFeeBaseTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)

                    Dim intLieTotal As Double
                    ' Running page totals: P1 labour, P2 material, P3 machine, P4 remainder, P5
                    ' the unpriced part.
                    Dim intLieP1Total As Double = 0
                    Dim intLieP2Total As Double = 0
                    Dim intLieP3Total As Double = 0
                    Dim intLieP4Total As Double = 0
                    Dim intLieP5Total As Double = 0


                    '--定额号
                    '--名称
                    '--人工费
                    '--材料费 
                    '--其中主材费
                    '--机械费
                    '--其他直接费
                    '--合计
                    For i = 0 To SubFeeBaseTable.Rows.Count - 1
                        Dim FeeRationID As Integer = CType(SubFeeBaseTable.Rows(i).Item("rationid"), Integer)
                        Dim FeeRationAmount As Double = CType(SubFeeBaseTable.Rows(i).Item("amount"), Double)
                        ' Unit price of the ration: RationSumFee 500 with amount 2.5 gives 200.
                        Dim FeeRationPrice As Double = CType(SubFeeBaseTable.Rows(i).Item("RationSumFee") / FeeRationAmount, Double)

                        ' A fresh fee engine per ration. LoadRationFee must fill FeeBaseTable for
                        ' this price and ration before the constants are reset and the fee is
                        ' computed, since the loops below read that table.
                        Dim ProjFeeModule As ProjFee = ProjFee.GetProjFee(_item.Connection, Fetch_TableCode)
                        ProjFeeModule.LoadRationFee(RationID, FeeRationID, FeeBaseTable, FeeItemTable, Nothing)
                        ProjFeeModule.ResetConstValues()
                        ProjFeeModule.ComputeFee()
                        For j As Integer = 0 To FeeBaseTable.Rows.Count - 1
                            ' Column 5 of each base row receives the computed value of the item
                            ' named in column 1.
                            FeeBaseTable.Rows(j)(5) = ProjFeeModule.TheValue(FeeBaseTable.Rows(j)(1))
                        Next
                        Dim rgf As Double = 0
                        Dim clf As Double = 0
                        Dim jxf As Double = 0
                        Dim qtf As Double = 0
                        Dim qtzjf As Double = 0
                        ' Matches rows by name prefix (labour, material, machine, unpriced). A
                        ' later row with the same prefix overwrites an earlier one, and rows with
                        ' a null total are skipped.
                        For j As Integer = 0 To FeeBaseTable.Rows.Count - 1
                            If Not FeeBaseTable.Rows(j).Item("total") Is DBNull.Value Then
                                If CType(FeeBaseTable.Rows(j).Item("Name"), String).StartsWith("人工") Then
                                    rgf = CType(FeeBaseTable.Rows(j).Item("total"), Double)
                                ElseIf CType(FeeBaseTable.Rows(j).Item("Name"), String).StartsWith("材料") Then
                                    clf = CType(FeeBaseTable.Rows(j).Item("total"), Double)
                                ElseIf CType(FeeBaseTable.Rows(j).Item("Name"), String).StartsWith("机械") Then
                                    jxf = CType(FeeBaseTable.Rows(j).Item("total"), Double)
                                ElseIf CType(FeeBaseTable.Rows(j).Item("Name"), String).StartsWith("未计价") Then
                                    qtzjf = CType(FeeBaseTable.Rows(j).Item("total"), Double)
                                End If
                            End If
                        Next
                        ' Remainder of the unit price: 200 − (50 + 80 + 30 + 10) = 30. It goes
                        ' negative when the matched parts exceed the price.
                        qtf = FeeRationPrice - (rgf + clf + jxf + qtzjf)


                        ' Columns 1–4 hold code, name, unit and amount. Columns 5–8 hold per-unit
                        ' costs, and columns 9–12 the same costs multiplied by the amount.
                        cell.SetCellString(1, intLie, 0, SubFeeBaseTable.Rows(i).Item("RationCode"))
                        cell.SetCellString(2, intLie, 0, SubFeeBaseTable.Rows(i).Item("Name"))
                        cell.SetCellString(3, intLie, 0, SubFeeBaseTable.Rows(i).Item("unit"))
                        cell.SetCellDouble(4, intLie, 0, FeeRationAmount)

                        cell.SetCellDouble(5, intLie, 0, rgf)
                        cell.SetCellDouble(6, intLie, 0, clf)
                        cell.SetCellDouble(7, intLie, 0, jxf)
                        cell.SetCellDouble(8, intLie, 0, qtf)

                        cell.SetCellDouble(9, intLie, 0, rgf * FeeRationAmount)
                        cell.SetCellDouble(10, intLie, 0, clf * FeeRationAmount)
                        cell.SetCellDouble(11, intLie, 0, jxf * FeeRationAmount)
                        cell.SetCellDouble(12, intLie, 0, qtf * FeeRationAmount)

                        intLieP1Total = intLieP1Total + rgf * FeeRationAmount
                        intLieP2Total = intLieP2Total + clf * FeeRationAmount
                        intLieP3Total = intLieP3Total + jxf * FeeRationAmount
                        intLieP4Total = intLieP4Total + qtf * FeeRationAmount
                        ' The unpriced part is summed for the footer but has no per-row column.
                        intLieP5Total = intLieP5Total + qtzjf * FeeRationAmount


                        intLie += 1
                    Next


                    ' The footer rows sit at fixed template offsets (17, 18, 19, then 21 to 38 and
                    ' 39) within each page block. Any template change must keep them in line with
                    ' these numbers.
                    intLie = CurrentRow * RowPageCount + 17
                    cell.SetCellDouble(9, intLie, 0, intLieP1Total)
                    cell.SetCellDouble(10, intLie, 0, intLieP2Total)
                    cell.SetCellDouble(11, intLie, 0, intLieP3Total)
                    cell.SetCellDouble(12, intLie, 0, intLieP4Total)
                    intLie += 1

                    cell.SetCellDouble(9, intLie, 0, intLieP5Total)

                    Dim sr As String = ""
                    For i = 0 To SubSortTable.Rows.Count - 1
                        ' Each resource price is followed by a per-workday suffix. The joined text
                        ' goes in column 1 of the same row as the unpriced total.
                        sr = sr & CStr(SubSortTable.Rows(i).Item("price")) & "元/工日  "
                    Next

                    cell.SetCellString(1, intLie, 0, sr)
                    intLie += 1
                    ' The item's total price from the sort lookup, written only when that lookup
                    ' returned a row.
                    If dtn.Rows.Count > 0 Then cell.SetCellDouble(9, intLie, 0, CType(dtn.Rows(0).Item("ttprice"), Double))

                    intLie = CurrentRow * RowPageCount + 21

                    intLieTotal = 0
                    ' Main-material rows start at page offset 21. intLieTotal collects their
                    ' totals for the "other materials" figure.
                    For i = 0 To SortTable.Rows.Count - 1
                        cell.SetCellString(2, intLie, 0, SortTable.Rows(i).Item("NameNew"))
                        cell.SetCellString(3, intLie, 0, SortTable.Rows(i).Item("NameSort"))
                        cell.SetCellString(7, intLie, 0, SortTable.Rows(i).Item("unit"))
                        cell.SetCellDouble(8, intLie, 0, SortTable.Rows(i).Item("amount"))
                        cell.SetCellDouble(9, intLie, 0, SortTable.Rows(i).Item("price"))
                        cell.SetCellDouble(10, intLie, 0, SortTable.Rows(i).Item("total"))
                        intLieTotal = intLieTotal + SortTable.Rows(i).Item("total")
                        intLie += 1
                    Next
                    intLie = CurrentRow * RowPageCount + 38
                    ' Other materials are the material total minus the main materials, clamped at
                    ' zero: 1000 − 800 gives 200, and 700 − 800 gives 0.
                    Dim other1 As Double = intLieP2Total - intLieTotal
                    If other1 <= 0 Then
                        other1 = 0
                    End If

                    cell.SetCellDouble(9, intLie, 0, other1)
                    intLie += 1
                    cell.SetCellDouble(9, intLie, 0, intLieP2Total)
                End If


            Next

' The label is inside the Try, so the GoTo from the loop stays within the block and skips only the
' remaining rows.
ExitMe:

        Catch ex As Exception
            ' When a row was being processed, the message names it. The error
            ' ends all remaining items, but the page setup below still runs.
            If row Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & row("code") & "  " & row("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally
        End Try

        ' Page setup runs with the final CurrentRow. When CurrentRow is above 0, the first
        ' RowPageCount rows are then deleted.
        Dim setp As New SetPage
        setp.setP(cell, CurrentRow, RowPageCount)
        If CurrentRow > 0 Then cell.DeleteRow(1, RowPageCount, 0)

        WriteWorkSheet = True

        ' Closed here on every path that reaches the end, including after an error caught above.
        frmPB.Close()
        frmPB = Nothing


    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Options are stored as one '@'-separated string, for example "1@0@50@3@0@0@0@1@1@1". The
    ''' parts are: checkbox, Glj, split button 10 to 50, split text (read only with 50), Glj
    ''' detail, hide fee base, change, continues, total-end, then price-end. Part 1 can only tick
    ''' CheckBoxGlj, never clear it. The two end parts are read only with ten or more parts. A
    ''' shorter string sets the controls it reaches and leaves
    ''' the rest at their defaults, because the index error is swallowed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As String
        Dim intOption As Integer
        Try
            ' If loading fails, strOption stays Nothing and the form opens with its own defaults.
            strOption = CType(LoadOption(), String)
        Catch ex As Exception
        End Try

        Dim frm As New frmReportProjPrice1
        With frm
            If Not strOption Is Nothing Then
                Try
                    Dim strPara() As String = strOption.Split("@")
                    ' Part 0 is the only one before part 8 that sets both states. The later flags
                    ' only tick their boxes.
                    If strPara(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If strPara(1) = "1" Then .CheckBoxGlj.Checked = True

                    ' A value other than 10, 20, 30, 40 or 50 leaves the split buttons at the
                    ' form's defaults.
                    If strPara(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf strPara(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf strPara(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf strPara(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf strPara(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = strPara(3)
                    End If

                    If strPara(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If strPara(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If strPara(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If strPara(7) = "1" Then
                        .CheckBoxContinues.Checked = True
                    End If
                    If strPara.Length >= 10 Then
                        If strPara(8) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If strPara(9) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            .ShowDialog()
            ' Saves st and returns True when st is Nothing or not equal to intOption. Otherwise
            ' the function ends without a Return, which yields False.
            If .st Is Nothing OrElse Not .st.Equals(intOption) Then
                SaveOption(.st)
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Appends a new page block when the current row has run past the body rows of the current
    ''' page, and moves curRow to the first body row of that new page.
    ''' </summary>
    Private Function InsertCopy( _
      ByVal cell As AxCELL50Lib.AxCell, _
      ByVal curSheet As Integer, _
      ByRef iPageCount As Integer, _
      ByRef curRow As Integer, _
      ByVal RowPageCount As Integer, _
      ByVal RowTextCount As Integer, _
      ByVal RowBegin As Integer, _
      ByVal ColCount As Integer, _
      ByVal newPrice As Boolean)

        Try
            With cell
                ' The last body row is iPageCount*RowPageCount+RowBegin+RowTextCount−1. With 40, 5
                ' and 10 on page 0 that is row 14, so curRow 15, or −1 for a first call, adds a
                ' page.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    ' For a new price the first page block (the template) is copied. Otherwise the
                    ' current page is copied so that its header carries over.
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If
                    .ReDraw()
                    Try
                        ' Adds RowPageCount rows at the sheet's end. A failure here is swallowed,
                        ' and the paste below still runs.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)

                    Catch ex As Exception
                    End Try
                    ' The page break and the paste both target the first row of the block just
                    ' added.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)

                    iPageCount += 1
                    ' For example, page 0 becomes 1 and curRow becomes 40+5 = 45, and then body
                    ' rows 45–54 are cleared.
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Replaces one brace placeholder per cell in the header and footer rows, leaving the body rows
    ''' between them untouched.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther( _
       ByVal item As WaterCost.Module.ItemModule, _
       ByVal cell As AxCELL50Lib.AxCell, _
       ByVal curSheet As Integer, _
       ByVal dtRow As DataRow, _
       ByVal RowHeadBegin As Integer, _
       ByVal RowHeadEnd As Integer, _
       ByVal RowBottonBegin As Integer, _
       ByVal RowBottonEnd As Integer)

        Try
            With cell
                For iIndex As Integer = RowHeadBegin To RowBottonEnd
                    ' Skips the body: with RowHeadEnd 5 and RowBottonBegin 15, the row after 5 is
                    ' 15.
                    If iIndex = RowHeadEnd + 1 Then iIndex = RowBottonBegin
                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim str As String = .GetCellString(iCol, iIndex, curSheet) & ""
                        Dim str2 As String = str
                        ' Only the first "{" and the first "}" count, and only when the "{" comes
                        ' before the "}".
                        If InStr(str, "{") > 0 And InStr(str, "}") > 0 And InStr(str, "{") < InStr(str, "}") Then
                            ' Takes the placeholder with its braces: "a{deunit}b" has "{" at 2 and
                            ' "}" at 9, giving Substring(1, 8) = "{deunit}".
                            Dim strTemp As String = str.Substring(InStr(str, "{") - 1, InStr(str, "}") - InStr(str, "{") + 1)
                            ' The match is case-insensitive, and the placeholder is replaced by
                            ' the row column named between the braces.
                            If strTemp.ToUpper = "{deunit}".ToUpper Then
                                str = Replace(str, strTemp, CType(dtRow(strTemp.Substring(1, strTemp.Length - 2)), String))
                            ElseIf strTemp.ToUpper = "{DECODE}" Then
                                Dim strSQL As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dttt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQL).Tables(0)
                                Dim strcode As String = ""
                                For Each dtr As DataRow In dttt.Rows
                                    Dim ss As String = Trim(dtr.Item(0))
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters: "AB1-2" becomes "1-2", "A12" becomes
                                    ' "12", and "XY" is kept.
                                    If ss.Length > 2 Then
                                        If Left(ss, 1) <> "0" And Left(ss, 1) <> "1" And Left(ss, 1) <> "2" And Left(ss, 1) <> "3" And Left(ss, 1) <> "4" And Left(ss, 1) <> "5" And Left(ss, 1) <> "6" And Left(ss, 1) <> "7" And Left(ss, 1) <> "8" And Left(ss, 1) <> "9" Then
                                            ss = Right(ss, ss.Length - 1)
                                            If Left(ss, 1) <> "0" And Left(ss, 1) <> "1" And Left(ss, 1) <> "2" And Left(ss, 1) <> "3" And Left(ss, 1) <> "4" And Left(ss, 1) <> "5" And Left(ss, 1) <> "6" And Left(ss, 1) <> "7" And Left(ss, 1) <> "8" And Left(ss, 1) <> "9" Then
                                                ss = Right(ss, ss.Length - 1)
                                            End If
                                        End If
                                    End If

                                    strcode = strcode & "," & ss
                                Next
                                ' Drops the leading comma, so codes 12 and 34 give "12,34". With
                                ' no rations the placeholder becomes empty.
                                If strcode.Length > 0 Then strcode = Right(strcode, strcode.Length - 1)
                                str = Replace(str, strTemp, strcode)
                            ElseIf strTemp = "{DECODEANDNUM}" Then
                                Dim strSQL As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dttt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQL).Tables(0)
                                Dim strcode As String = ""
                                For Each dtr As DataRow In dttt.Rows
                                    Dim ss As String = Trim(dtr.Item(0))
                                    If ss.Length > 2 Then
                                        If Left(ss, 1) <> "0" And Left(ss, 1) <> "1" And Left(ss, 1) <> "2" And Left(ss, 1) <> "3" And Left(ss, 1) <> "4" And Left(ss, 1) <> "5" And Left(ss, 1) <> "6" And Left(ss, 1) <> "7" And Left(ss, 1) <> "8" And Left(ss, 1) <> "9" Then
                                            ss = Right(ss, ss.Length - 1)
                                            If Left(ss, 1) <> "0" And Left(ss, 1) <> "1" And Left(ss, 1) <> "2" And Left(ss, 1) <> "3" And Left(ss, 1) <> "4" And Left(ss, 1) <> "5" And Left(ss, 1) <> "6" And Left(ss, 1) <> "7" And Left(ss, 1) <> "8" And Left(ss, 1) <> "9" Then
                                                ss = Right(ss, ss.Length - 1)
                                            End If
                                        End If
                                    End If

                                    ' Adds the quantity after "*", giving for example "12*2.5".
                                    ' Val turns a null or non-numeric quantity into 0.
                                    strcode = strcode & "," & ss & "*" & Val(Trim(dtr.Item(1) & ""))
                                Next
                                If strcode.Length > 0 Then strcode = Right(strcode, strcode.Length - 1)
                                str = Replace(str, strTemp, strcode)
                            ElseIf InStr(strTemp, "{主材}") > 0 Then
                                str = Replace(str, strTemp, strZC)
                            ElseIf InStr(strTemp, "{主材/单位}") > 0 Then
                                str = Replace(str, strTemp, strZcUnit)
                            ElseIf InStr(strTemp, "{业主供材}") > 0 Then
                                str = Replace(str, strTemp, strYZGC)
                            ElseIf InStr(strTemp, "{业主供材/单位}") > 0 Then
                                str = Replace(str, strTemp, strYzgcUnit)

                            End If
                        End If
                        ' Only cells whose text changed are written back. Any exception ends the
                        ' whole scan silently.
                        If str2 <> str Then .SetCellString(iCol, iIndex, curSheet, str)
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes one data row: each field token in strFiled(1..ColCount) has one wrapping character
    ''' stripped from each end, so "{name}" reads column "name".
    ''' </summary>
    Public Function FillCellData( _
    ByVal cell As AxCELL50Lib.AxCell, _
    ByVal curSheet As Integer, _
    ByVal DtRow As DataRow, _
    ByVal curRow As Integer, _
    ByVal ColCount As Integer, _
    ByVal strFiled() As String, _
    ByVal intNumDigital() As Integer, _
    ByVal PriceID As Integer)
        Try
            Dim strString As String
            With cell
                For I As Integer = 1 To ColCount
                    ' Each column has its own Try, so a missing column or a bad value skips only
                    ' that cell.
                    Try
                        If strFiled(I).Length > 2 Then
                            strString = (strFiled(I).Substring(1, strFiled(I).Length - 2))
                            If strString = "memo" Then
                                ' The memo table for all prices is loaded once and then reused
                                ' until WriteWorkSheet clears it.
                                If dtMemo Is Nothing Then

                                    Dim strSql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)

                                End If


                                ' Filters on price and row name. Single quotes are doubled, so
                                ' "O'B" is matched as 'O''B'. The first match is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"

                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(I, curRow, curSheet, CType(dtMemo.DefaultView(0).Row("memo"), String))
                                End If

                            Else
                                ' Null values leave the cell blank.
                                If Not DtRow(strString) Is DBNull.Value Then
                                    ' usercode is always written as text, so a numeric-looking
                                    ' code is not converted to a number.
                                    If strString = "usercode" Then
                                        Dim StrValue As String
                                        StrValue = CStr(DtRow(strString))
                                        .SetCellString(I, curRow, curSheet, StrValue)

                                    ElseIf IsNumeric(DtRow(strString)) Then
                                        Dim DblValue As Decimal
                                        DblValue = CDec(DtRow(strString))
                                        ' A numeric zero leaves the cell blank instead of showing
                                        ' 0.
                                        If DblValue <> 0 Then
                                            .SetCellDouble(I, curRow, curSheet, (DblValue))
                                        End If

                                    Else
                                        Dim StrValue As String
                                        StrValue = CStr(DtRow(strString))
                                        .SetCellString(I, curRow, curSheet, StrValue)
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shared across all instances. ReportFillHeadBottonOther substitutes them for the
    ''' main-material and owner-supplied-material placeholders.
    ''' </summary>
    Public Shared strZC As String
    Public Shared strZcUnit As String
    Public Shared strYZGC As String
    Public Shared strYzgcUnit As String
    Private mainMaterialMemo As String
    ''' <summary>
    ''' Memo cache for FillCellData. It is set to Nothing at the start of WriteWorkSheet and loaded
    ''' when the first memo field is met.
    ''' </summary>
    Private dtMemo As DataTable
End Class
