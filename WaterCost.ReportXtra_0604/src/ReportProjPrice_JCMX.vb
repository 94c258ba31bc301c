' Builds a unit-price analysis report that lists price differences, writing it into an AxCell
' sheet. WriteWorkSheet first parses the "@"-separated LoadOption and picks a sort. It then runs a
' stored procedure to get the list items. For each item it copies the template page block, fills
' the header and footer placeholders, and writes fee rows followed by their material or detail
' rows. It closes each block with total and unit-price lines. SetReportFormat loads the same
' option string into a settings dialog and saves what the user chooses. InsertCopy adds a page
' block whenever the rows overflow, and FillCellData writes one DataRow across a sheet row using
' the template's field names.
Imports WaterCost.[Module]
Imports WaterCost.Report
Imports AxCELL50Lib
Imports System.Windows.Forms

Public Class ReportProjPrice_JCMX
    Inherits ReportBase

    Public Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B04、价差明细"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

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

    ''' <summary>
    ''' Cache of memo rows that FillCellData loads on the first "memo" column it meets.
    ''' WriteWorkSheet sets it back to Nothing at the start of each run, so every run queries the
    ''' data again.
    ''' </summary>
    Private dtMemo As DataTable

    ''' <summary>
    ''' Returns True both at the normal end and on the early exit for an item with a negative fee
    ''' type. The early exit skips the page setup and the removal of the template block at the end.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
    ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim CodeIndex As Integer
        Dim ReportSplit As Integer
        ' Both end flags stay True unless the option string has at least ten fields.
        Dim ReportTotalEnd As Boolean = True
        Dim ReportPriceEnd As Boolean = True

        ' True unless option field 5 is "1". Turning it off enables the percent-row move in the
        ' fee loop.
        Dim HideZeroNo As Boolean = True
        Dim PriceReplace As Boolean = False
        Dim PriceReplaceCheckDetail As Boolean = False

        dtMemo = Nothing
        Dim LoadOption As String = CType(Me.LoadOption, String)
        Dim CodeArray() As String
        Dim TextCodeArray() As String

        Dim CodeCount As Integer = 0
        Dim reCount As Integer

        Dim bFirstPriceCal As Boolean = False
        Try
            ' Option fields by index: 0 CodeCount, 1 bFirstPriceCal, 2 CodeIndex, 3
            ' space-separated labels, 4 ReportSplit, 5 to 7 flags, 8 and 9 end flags. For example
            ' "0@1@20@@0@0@0@0@1@1" gives CodeCount 0, bFirstPriceCal True, CodeIndex 20 and both
            ' end flags True. A missing field or a Nothing string throws into the empty Catch, so
            ' every value not yet parsed keeps its default.
            CodeArray = LoadOption.Split("@")
            If CodeArray(0) = "1" Then
                CodeCount = 1
            End If
            If CodeArray(1) = "1" Then
                bFirstPriceCal = True
            End If
            CodeIndex = Int(CodeArray(2))
            If CodeArray(2) = "50" Then
                ' TextCodeArray is filled only for code style 50 and otherwise stays Nothing. The
                ' style-50 numbering branches are the only code that reads it.
                TextCodeArray = CodeArray(3).Split(" ")
            End If
            ReportSplit = Int(CodeArray(4))
            If CodeArray(5) = "1" Then
                HideZeroNo = False
            End If
            If CodeArray(6) = "1" Then
                PriceReplace = True
            End If
            If CodeArray(7) = "1" Then
                PriceReplaceCheckDetail = True
            End If
            ' Shorter option strings leave ReportTotalEnd and ReportPriceEnd at True.
            If CodeArray.Length >= 10 Then
                If CodeArray(8) = "1" Then
                    ReportTotalEnd = True
                Else
                    ReportTotalEnd = False
                End If
                If CodeArray(9) = "1" Then
                    ReportPriceEnd = True
                Else
                    ReportPriceEnd = False
                End If
            End If
        Catch ex As Exception
        End Try
        Dim ReportIdArray As Integer
        Dim SortLX As Integer
        ' In batch mode no dialog is shown, so SortLX is 0 and ReportIdArray keeps its default of
        ' 0.
        If ReportIsBatchCreate Then
            SortLX = 0
        Else
            Dim frmSort As New frmTableSortSel
            With frmSort
                .SQLCON = _item.Connection
                .ShowDialog()
                SortLX = .lX
                ReportIdArray = .iD
            End With
            frmSort.Close()
        End If

        ' The numeric options are concatenated straight into the exec text. The first result table
        ' drives the per-item loop below.
        Dim PriceSql As String = " exec PR_Report_ProjPrice  " & CodeCount & ", " & SortLX & "," & ReportIdArray & " "
        Dim dtb As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, PriceSql).Tables(0)


        ' Extra columns so the loop can store each row's resolved sort name and code.
        dtb.Columns.Add(New DataColumn("SortName", GetType(System.String)))
        dtb.Columns.Add(New DataColumn("SortCode", GetType(System.String)))
        Dim frm As New frmReportPB
        frm.Show()

        Dim i As Integer = 1

        ' Fee definitions are loaded once. Later each fee row filters this view by treeid to read
        ' its calbase formula.
        Dim dtFee As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        ' Needs at least one ItemSetup row, because Rows(0) is read outside the Try block.
        Dim rowSetup As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Dim ColCount As Integer
        Dim dr As DataRow
        Try
            Dim c As AxCell
            c = cell

            Dim reportTotalCol As Integer

            Dim reportPriceCol As Integer

            Dim sheetIndex As Integer

            sheetIndex = beginSheetIndex

            Dim PrintColCount As Integer
            Dim RowTextCount As Integer
            Dim ColTextCount As Integer
            Dim strFields() As String
            Dim intNumDigital() As Integer
            Dim Num As Integer
            ' Going by how the values are used: ColCount is the height in rows of one page block,
            ' RowTextCount the number of header rows, ColTextCount the number of body rows, and
            ' PrintColCount the number of printed columns. strFields holds the bracketed field
            ' name for each column.
            ReportCommon_Temp.ReportGetTableProperty(cell, sheetIndex, ColCount, ColTextCount, _
           PrintColCount, RowTextCount, strFields, intNumDigital, True)
            ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, sheetIndex, strFields, RowTextCount, ColTextCount, PrintColCount)

            frm.setPB(dtb.Rows.Count, 0, ReportName)

            Dim STR As String = ""
            Dim UnitScale As Double
            Dim arrPriceID As ArrayList = New ArrayList
            Dim PriceIDCanAdd As Boolean = True
            Dim SortID As Object
            Dim sp As String

            Dim MaterialQuestion As String = "设置单价分析表材料价差格式：" & System.Environment.NewLine & "  选【是】则列出全部限价材料 ，" & System.Environment.NewLine & "  选【否】则仅列出当前单价材料。"
            ' Asked once per run, before the loop. Yes lists every material that has a limit
            ' price, and No lists only the materials of the current price.
            Dim ListAllMaterial As DialogResult = MessageBox.Show(MaterialQuestion, "报表设置", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            ' Defaults to the sheet's column count when no field named TOTAL exists. The match
            ' strips brackets and ignores case, so "[total]" matches. FillCellData writes
            ' strFields(i) into column i, so the index found is also the sheet column.
            reportTotalCol = c.GetCols(sheetIndex)
            For colTotal As Integer = 0 To strFields.Length - 1
                If strFields(colTotal) IsNot Nothing AndAlso strFields(colTotal).Replace("[", "").Replace("]", "").ToUpper().Equals("TOTAL") Then
                    reportTotalCol = colTotal
                    Exit For
                End If
            Next

            reportPriceCol = c.GetCols(sheetIndex)
            For colPrice As Integer = 0 To strFields.Length - 1
                If strFields(colPrice) IsNot Nothing AndAlso strFields(colPrice).Replace("[", "").Replace("]", "").ToUpper().Equals("PRICE") Then
                    reportPriceCol = colPrice
                    Exit For
                End If
            Next

            For Each dr In dtb.Rows
                ' UnitScale stays 1 if the query fails, and only the first returned value is used.
                ' It later divides the total, so a scale of 100 turns a total of 2500 into a unit
                ' price of 25.
                UnitScale = 1
                Try
                    UnitScale = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", Replace(dr("Deunit") & "", "'", "''"), Replace(dr("unit") & "", "'", "''"))).Tables(0).Rows(0)(0)
                Catch ex As Exception
                End Try

                ' PBAdd advances the bar by one step; when it returns True the whole item loop
                ' stops.
                If frm.PBAdd(1) Then
                    Exit For
                End If
                Dim PriceID As Integer = dr("priceid")

                ' With CodeCount 0, only the first row for each priceid is printed. Later
                ' duplicates still get their sort name and code filled in before they are skipped.
                If CodeCount = 0 Then
                    If arrPriceID.Contains(PriceID) Then
                        PriceIDCanAdd = False
                    Else
                        arrPriceID.Add(PriceID)
                        PriceIDCanAdd = True
                    End If
                Else
                    PriceIDCanAdd = True
                End If

                Dim sortName As String = ""
                Dim sortCode As String = ""
                SortID = dr("SortID")
                ' Looks up the sort that matches both this PriceID and the row's SortID. Unless
                ' exactly one row comes back, the sort name and code stay blank.
                sp = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & SortID & "  order by B.sortid ", PriceID)

                Dim ds As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sp).Tables(0)
                If ds.Rows.Count = 1 Then
                    sortName = ds.Rows(0)("SortName")
                    sortCode = ds.Rows(0)("SortCode")
                End If

                dr("SortName") = sortName
                dr("SortCode") = sortCode


                If Not PriceIDCanAdd Then
                    Continue For
                End If
                Num = 0
                Dim fTypeid As Integer = dr("FeesortId")
                ' A negative fee type shows a warning and stops the whole report. Blocks already
                ' written stay on the sheet.
                If fTypeid < 0 Then
                    MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    frm.Close()
                    frm = Nothing
                    Return True
                End If

                ' The resource SQL template is formatted with PriceID and 1. Its fourth table
                ' holds this price's material rows with gljcode, unit, amount, price and total.
                Dim stringPrice As String = Resource.Items("Report_ProjPrice_SumMaterialOld_Allmaterial")
                Dim sp2 As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(stringPrice, PriceID, 1))
                Dim dt2 As DataTable = sp2.Tables(3)

                Dim dt As DataTable
                ' Loads every material that has a limit price, using price minus limitPrice as the
                ' difference and zero amount and total. It then overlays unit, amount, price and
                ' total from the first dt2 row with the same gljcode. Materials this price does
                ' not use therefore print with zero amount and total.
                If ListAllMaterial = DialogResult.Yes Then
                    Dim sData As String = "select memo as code,   name , case unit when 't' then 'kg' else unit end as unit , cast( 0 as decimal(18,4)) as amount  ,(price-limitPrice)   as Price , cast(0 as decimal(18,4)) as total, materialcode as  gljcode from  dbo.PriceMaterial where   limitPrice<>0    order by memo"
                    dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sData).Tables(0)
                    Dim iIndex As Integer
                    Dim sGLjcode As String
                    For iIndex = 0 To dt.Rows.Count - 1
                        sGLjcode = dt.Rows(iIndex)("gljcode")
                        Dim iIndex2 As Integer
                        For iIndex2 = 0 To dt2.Rows.Count - 1
                            If sGLjcode = CStr(dt2.Rows(iIndex2)("gljcode")) Then
                                dt.Rows(iIndex)("unit") = dt2.Rows(iIndex2)("unit")
                                dt.Rows(iIndex)("amount") = dt2.Rows(iIndex2)("amount")
                                dt.Rows(iIndex)("price") = dt2.Rows(iIndex2)("price")
                                dt.Rows(iIndex)("total") = dt2.Rows(iIndex2)("total")
                                Exit For
                            End If
                        Next
                    Next

                Else
                    ' Without the full list, the price's own material table is printed as it is.
                    dt = sp2.tables(3)
                End If


                ' The shared placeholder strings are cleared before each item's header and footer
                ' are filled, so those tokens in the template render from these values.
                strZC = ""
                strZcUnit = ""
                strYZGC = ""
                strYzgcUnit = ""
                ' Val reads the leading number, so "100m" gives 100. Zero or non-numeric text
                ' becomes 1.
                Dim UnitAmount As Integer = Val(dr("DEunit") & " ")
                If UnitAmount = 0 Then
                    UnitAmount = 1
                End If
                ' The fee object for this item's fee type yields the header fee rows (rowHead) and
                ' the detail rows tagged by GljSort (rowBotton).
                Dim pf As ProjFee = ProjFee.GetProjFee(_item.Connection, fTypeid)

                Dim rowHead As DataTable
                Dim rowBotton As DataTable
                pf.GetReportPriceFee(PriceID, rowHead, rowBotton, Nothing)

                ' Passing -1 as the row always adds a new block copied from the template block in
                ' rows 1 to ColCount, and raises reCount by one.
                ReportCommon_Temp.InsertCopy(cell, sheetIndex, reCount, -1, ColCount, ColTextCount, RowTextCount, PrintColCount, True)

                ' All three fillers get the same block bounds. For example, with ColCount 40,
                ' RowTextCount 5, ColTextCount 30 and reCount 1, the header runs from row 41 to
                ' 45, the footer from row 75 to 80, and the body starts at row 45.
                ReportFillHeadBotton_20121119(_item, cell, sheetIndex, dr, reCount * ColCount + 1, _
                   reCount * ColCount + RowTextCount, reCount * ColCount + RowTextCount + ColTextCount, (reCount + 1) * ColCount, CodeCount)
                ReportFillHeadBottonOther(_item, cell, sheetIndex, dr, reCount * ColCount + 1, _
                  reCount * ColCount + RowTextCount, reCount * ColCount + RowTextCount + ColTextCount, (reCount + 1) * ColCount)
                ReportFillHeadBotton(_item, cell, sheetIndex, dr, reCount * ColCount + 1, _
                   reCount * ColCount + RowTextCount, reCount * ColCount + RowTextCount + ColTextCount, (reCount + 1) * ColCount, rowSetup)

                Dim PrintTextBegin As Integer = reCount * ColCount + RowTextCount '基数输出起始行

                ' Clears the body rows copied from the template before any fee rows are written.
                c.ClearArea(1, PrintTextBegin, PrintColCount, PrintTextBegin + ColTextCount - 1, sheetIndex, 1)


                For Each dr1 As DataRow In rowHead.Rows
                    ' Moves a percent row's rate from price into amount and zeroes price. For
                    ' example, amount 100 and price 5 become amount 5 and price 0.
                    If HideZeroNo = False AndAlso (dr1("unit") = "%" And dr1("price") IsNot DBNull.Value) Then
                        dr1("amount") = dr1("price")
                        dr1("price") = 0
                    End If

                    ' Runs after the previous step. With both options on, amount 5 and price 0
                    ' swap back to amount 0 and price 5.
                    If PriceReplace AndAlso (dr1("unit") = "%" And dr1("price") IsNot DBNull.Value) Then
                        Dim t1 As Object = dr1("amount")
                        dr1("amount") = dr1("price")
                        dr1("price") = t1
                    End If

                    ' The formula type is used as a comma list of GljSort values in the detail
                    ' filter, or as "". Rows of type "16" are not printed themselves; only their
                    ' detail rows are.
                    Dim bytFeeSort As String = pf.GetFormulaType(dr1(2))
                    If bytFeeSort <> "16" Then
                        ' With newPrice False, a new block copied from the current one is added
                        ' only when PrintTextBegin has passed the last body row. PrintTextBegin is
                        ' updated by reference.
                        ReportCommon_Temp.InsertCopy(cell, sheetIndex, reCount, PrintTextBegin, ColCount, ColTextCount, RowTextCount, PrintColCount, False)
                        ReportCommon_Temp.FillCellData(cell, sheetIndex, dr1, PrintTextBegin, PrintColCount, strFields, intNumDigital)
                        PrintTextBegin += 1
                    End If
                    Dim strCodes() As String = Nothing
                    If bytFeeSort = "16" Then
                        ' The i-th space-separated code is later given to the i-th filtered detail
                        ' row.
                        strCodes = CStr(dr1("UserCode")).Split(" ")
                    End If
                    With dtFee.DefaultView
                        ' Assumes a fee definition with this treeid exists, because Item(0) is
                        ' read without a count check.
                        .RowFilter = "treeid=" & dr1(0)
                        ' The calbase contains "{价差}" exactly when removing that token changes the
                        ' text. That marks the line after which the difference materials are
                        ' listed.
                        If Replace(.Item(0).Row("calbase"), "{价差}", "") <> .Item(0).Row("calbase") Then
                            Dim sub_total As Decimal
                            ' Writes the last printed row's total back unchanged and turns on
                            ' hide-zero, so a zero total shows as a blank cell.
                            sub_total = c.GetCellDouble(reportTotalCol, PrintTextBegin - 1, sheetIndex)
                            c.SetCellDouble(reportTotalCol, PrintTextBegin - 1, sheetIndex, CDbl(sub_total))
                            c.SetCellHideZero(reportTotalCol, PrintTextBegin - 1, sheetIndex, 1)
                            Num = 0
                            ' In split mode only type-"16" lines print detail here, with each row
                            ' taking its matching user code.
                            If ReportSplit = 1 AndAlso bytFeeSort <> "" Then
                                '输出每个ProjFeeSort的GljSort
                                rowBotton.DefaultView.RowFilter = "GljSort in (" & bytFeeSort & ")"
                                For i = 0 To rowBotton.DefaultView.Count - 1
                                    If bytFeeSort = "16" Then
                                        If i < strCodes.Length Then
                                            rowBotton.DefaultView(i).Row("UserCode") = strCodes(i)
                                        End If
                                        ReportCommon_Temp.InsertCopy(cell, sheetIndex, reCount, PrintTextBegin, ColCount, ColTextCount, RowTextCount, PrintColCount, False)
                                        FillCellData(cell, sheetIndex, rowBotton.DefaultView(i).Row, PrintTextBegin, PrintColCount, strFields, intNumDigital, PriceID)
                                        PrintTextBegin += 1
                                    End If
                                Next

                            End If
                            '输出主材辅材
                            If ReportSplit <> 1 Then


                                If PriceReplaceCheckDetail = False Then
                                    Num = 0
                                End If

                                ' Each material row may add a page block first, then fills the row
                                ' and writes a sequence label in column 1.
                                For i = 0 To dt.Rows.Count - 1
                                    InsertCopy(cell, sheetIndex, reCount, PrintTextBegin, ColCount, ColTextCount, RowTextCount, PrintColCount, False)
                                    FillCellData(cell, sheetIndex, dt.Rows(i), PrintTextBegin, PrintColCount, strFields, intNumDigital, PriceID)

                                    ' Column 1 label by CodeIndex: 10 writes the row's own code
                                    ' when it is not empty, 20 writes "3", 30 writes "(3)", 40
                                    ' writes "3)" (shown for Num 3), and 50 takes a label from the
                                    ' typed list.
                                    If bytFeeSort <> "16" Then
                                        Num = Num + 1
                                        If CodeIndex = 10 Then
                                            If dt.Rows(i)("code") <> "" Then
                                                cell.SetCellString(1, PrintTextBegin, sheetIndex, dt.Rows(i)("code"))
                                            End If

                                        ElseIf CodeIndex = 20 Then
                                            STR = Num.ToString
                                            cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                        ElseIf CodeIndex = 30 Then
                                            STR = "(" & Num.ToString & ")"
                                            cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                        ElseIf CodeIndex = 40 Then
                                            STR = Num.ToString & ")"
                                            cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                        ElseIf CodeIndex = 50 Then
                                            ' A label is taken while TextCodeArray holds one for
                                            ' Num. Otherwise STR keeps the text written on the
                                            ' previous row.
                                            If UBound(TextCodeArray) >= (Num - 1) Then
                                                STR = TextCodeArray(Num - 1)
                                            End If

                                            cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                        End If

                                    End If
                                    PrintTextBegin += 1

                                Next
                            End If
                        ElseIf bytFeeSort <> "" Then
                            rowBotton.DefaultView.RowFilter = "GljSort in (" & bytFeeSort & ")"
                            ' Numbering carries over from the previous group only when the type is
                            ' "32" and PriceReplaceCheckDetail is on. For example, a second "32"
                            ' group that follows three numbered rows starts at 4.
                            If bytFeeSort <> "32" Then
                                Num = 0
                            End If
                            If PriceReplaceCheckDetail = False Then
                                Num = 0

                            End If
                            For i = 0 To rowBotton.DefaultView.Count - 1
                                ' Percent detail rows are zeroed and relabelled "元" on the row
                                ' itself, so later filters of the same item also see the change.
                                If bFirstPriceCal AndAlso rowBotton.DefaultView.Item(i).Row("unit") = "%" Then
                                    rowBotton.DefaultView.Item(i).Row("price") = 0
                                    rowBotton.DefaultView.Item(i).Row("amount") = 0
                                    rowBotton.DefaultView.Item(i).Row("unit") = "元"
                                End If

                                ' AndAlso keeps strCodes, which is Nothing for other types, from
                                ' being read.
                                If bytFeeSort = "16" AndAlso i < strCodes.Length Then
                                    rowBotton.DefaultView.Item(i).Row("UserCode") = strCodes(i)
                                End If
                                InsertCopy(cell, sheetIndex, reCount, PrintTextBegin, ColCount, ColTextCount, RowTextCount, PrintColCount, False)
                                FillCellData(cell, sheetIndex, rowBotton.DefaultView.Item(i).Row, PrintTextBegin, PrintColCount, strFields, intNumDigital, PriceID)
                                If bytFeeSort <> "16" Then
                                    Num = Num + 1
                                    ' Style 10 writes nothing more here; column 1 keeps whatever
                                    ' FillCellData put there.
                                    If CodeIndex = 10 Then

                                    ElseIf CodeIndex = 20 Then
                                        STR = Num.ToString
                                        cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                    ElseIf CodeIndex = 30 Then
                                        STR = "(" & Num.ToString & ")"
                                        cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                    ElseIf CodeIndex = 40 Then
                                        STR = Num.ToString & ")"
                                        cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                    ElseIf CodeIndex = 50 Then
                                        If UBound(TextCodeArray) >= (Num - 1) Then
                                            STR = TextCodeArray(Num - 1)
                                        End If
                                        cell.SetCellString(1, PrintTextBegin, sheetIndex, STR)
                                    End If
                                End If

                                PrintTextBegin += 1
                            Next
                        End If
                    End With
                Next


                ' Only the two cases with ReportTotalEnd True change the block; the other two
                ' leave it as filled.
                If ReportTotalEnd = False And ReportPriceEnd = False Then


                ElseIf ReportTotalEnd = True And ReportPriceEnd = False Then

                    Dim dbltotal As Double
                    dbltotal = 0


                    ' Scans upward from the first footer row to the last header row for a column-2
                    ' label among the four total names. It keeps that row's total and clears the
                    ' row. With the numbers above, the scan runs from row 75 down to 45 and the
                    ' total is rewritten on row 74.
                    For rowtemp As Integer = reCount * ColCount + RowTextCount + ColTextCount To reCount * ColCount + RowTextCount Step -1

                        If c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("单价合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                            dbltotal = c.GetCellDouble(reportTotalCol, rowtemp, sheetIndex)
                            c.ClearArea(0, rowtemp, c.GetCols(sheetIndex), rowtemp, sheetIndex, 1)
                            Exit For
                        End If
                    Next

                    c.SetCellDouble(reportTotalCol, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, dbltotal)
                    c.SetCellString(2, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, "合计")

                ElseIf ReportTotalEnd = False And ReportPriceEnd = True Then

                ElseIf ReportTotalEnd = True And ReportPriceEnd = True Then


                    ' Used when the body still has room. The total goes on the second-to-last body
                    ' row and the unit price on the last (rows 73 and 74 in the example). The
                    ' label rows found in the scans are cleared first.
                    If PrintTextBegin <= (reCount * ColCount + RowTextCount + ColTextCount - 1) Then


                        Dim dbltotal As Double
                        Dim dblprice As Double
                        dbltotal = 0
                        For rowtemp As Integer = reCount * ColCount + RowTextCount + ColTextCount - 1 To reCount * ColCount + RowTextCount Step -1

                            If c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("单价合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                dbltotal = c.GetCellDouble(reportTotalCol, rowtemp, sheetIndex)
                                c.ClearArea(0, rowtemp, c.GetCols(sheetIndex), rowtemp, sheetIndex, 1)
                                Exit For
                            End If
                        Next

                        ' For example, a total of 2500 with a unit scale of 100 gives a unit price
                        ' of 25.
                        dblprice = dbltotal / UnitScale
                        For rowtemp As Integer = reCount * ColCount + RowTextCount + ColTextCount - 1 To reCount * ColCount + RowTextCount Step -1

                            If c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("单价") Then
                                c.ClearArea(0, rowtemp, c.GetCols(sheetIndex), rowtemp, sheetIndex, 1)
                                Exit For
                            End If
                        Next

                        c.SetCellDouble(reportTotalCol, reCount * ColCount + RowTextCount + ColTextCount - 2, sheetIndex, dbltotal)
                        c.SetCellString(2, reCount * ColCount + RowTextCount + ColTextCount - 2, sheetIndex, "合计")


                        c.SetCellDouble(reportTotalCol, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, dblprice)
                        c.SetCellString(2, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, "单价")
                    ElseIf PrintTextBegin = (reCount * ColCount + RowTextCount + ColTextCount) Then

                        Dim dbltotal As Double
                        Dim dblprice As Double
                        dbltotal = 0
                        For rowtemp As Integer = reCount * ColCount + RowTextCount + ColTextCount To reCount * ColCount + RowTextCount Step -1
                            If c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("单价合计") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                dbltotal = c.GetCellDouble(reportTotalCol, rowtemp, sheetIndex)
                                c.ClearArea(0, rowtemp, c.GetCols(sheetIndex), rowtemp, sheetIndex, 1)
                                Exit For
                            End If
                        Next

                        dblprice = dbltotal / UnitScale
                        For rowtemp As Integer = reCount * ColCount + RowTextCount + ColTextCount To reCount * ColCount + RowTextCount Step -1
                            If c.GetCellString(2, rowtemp, sheetIndex).Replace(" ", "").Equals("单价") Then
                                c.ClearArea(0, rowtemp, c.GetCols(sheetIndex), rowtemp, sheetIndex, 1)
                                Exit For
                            End If
                        Next

                        InsertCopy(cell, sheetIndex, reCount, PrintTextBegin, ColCount, ColTextCount, RowTextCount, PrintColCount, False)
                        c.SetCellDouble(reportTotalCol, reCount * ColCount + RowTextCount + ColTextCount - 2, sheetIndex, dbltotal)
                        c.SetCellString(2, reCount * ColCount + RowTextCount + ColTextCount - 2, sheetIndex, "合计")


                        c.SetCellDouble(reportTotalCol, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, dblprice)
                        c.SetCellString(2, reCount * ColCount + RowTextCount + ColTextCount - 1, sheetIndex, "单价")

                    End If

                End If

                PrintTextBegin += 1

            Next
            c = Nothing
        Catch ex As Exception
            ' Names the item being processed when the error occurred. Processing stops, but page
            ' setup and cleanup below still run.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & dr("code") & "  " & dr("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Finally

        End Try


        Dim SetPage1 As New SetPage
        SetPage1.setP(cell, reCount, ColCount)
        ' The first block is the template itself. It is deleted once at least one item block has
        ' been added, which moves every printed block up by ColCount rows.
        If reCount > 0 Then
            cell.DeleteRow(1, ColCount, 0)
        End If
        WriteWorkSheet = True
        frm.Close()
        frm = Nothing
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Restores the saved options into the dialog, using the same field order as WriteWorkSheet,
    ''' and stores the dialog's result as the new option string.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim SetFormat As String = ""
        Dim bPrint As Integer

        Try
            ' If the conversion fails, SetFormat keeps "".
            SetFormat = CType(MyBase.LoadOption, String)
        Catch ex As Exception

        End Try
        Dim frm As New frmReportProjPrice1
        With frm


            ' A missing field throws into the empty Catch, so that control and every control after
            ' it keep their defaults. Only CheckBox1 and the two end boxes are ever set to
            ' unchecked; the other boxes are only ever checked.
            If Not SetFormat Is Nothing Then
                Try
                    Dim CodeArray() As String
                    CodeArray = SetFormat.Split("@")
                    If CodeArray(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If

                    If CodeArray(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If

                    ' Styles 10 to 50 map to btn1 to btn5. Style 50 also restores the typed label
                    ' list.
                    If CodeArray(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf CodeArray(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf CodeArray(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf CodeArray(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf CodeArray(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = CodeArray(3)
                    End If
                    ' Fields 4 to 7 feed ReportSplit, the HideZeroNo switch, PriceReplace and
                    ' PriceReplaceCheckDetail in WriteWorkSheet.
                    If CodeArray(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If CodeArray(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If CodeArray(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If CodeArray(7) = "1" Then
                        .CheckBoxContinues.Checked = True
                    End If
                    ' With ten or more fields, CkbTotalEnd follows field 8 and CkbPriceEnd
                    ' follows field 9.
                    If CodeArray.Length >= 10 Then
                        If CodeArray(8) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If CodeArray(9) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If

            .ShowDialog()

            ' bPrint is never assigned, so it is 0. The option is saved and True returned when st
            ' is Nothing or differs from 0. Otherwise the function falls through and returns
            ' False, the Boolean default.
            If .st Is Nothing OrElse Not .st.Equals(bPrint) Then
                MyBase.SaveOption(.st)
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Shared by all instances. WriteWorkSheet clears them per item, and ReportFillHeadBottonOther
    ''' substitutes them for the material placeholders.
    ''' </summary>
    Public Shared strZC As String
    Public Shared strZcUnit As String
    Public Shared strYZGC As String
    Public Shared strYzgcUnit As String

    ''' <summary>
    ''' Parameters as called: iPageCount is the block count, curRow the next body row, RowPageCount
    ''' the block height, RowTextCount the body length, RowBegin the header length, and ColCount the
    ''' printed width. Both ByRef values are advanced when a block is added. All errors are
    ''' swallowed.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            Dim cell1 As AxCELL50Lib.AxCell
            cell1 = cell

            ' For example, with iPageCount 1, RowPageCount 40, RowBegin 5 and RowTextCount 30, the
            ' limit is row 74. A curRow of 75 adds a block, leaving iPageCount 2 and curRow 85.
            If (curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1) Then
                If newPrice Then
                    ' A new price copies the template block in rows 1 to RowPageCount, while a
                    ' continuation copies the current block so its header and footer repeat.
                    cell1.CopyRange(1, 1, ColCount, RowPageCount)
                Else
                    cell1.CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                End If

                cell1.ReDraw()
                Try
                    ' The rows are inserted at the end of the sheet, and a failed insert is
                    ' ignored.
                    cell1.InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                Catch ex As Exception
                End Try
                ' GetRows is read again after the insert, so the page break and paste target the
                ' first row of the new block.
                cell1.SetRowPageBreak(cell1.GetRows(curSheet) - RowPageCount, 1)
                cell1.Paste(1, cell1.GetRows(curSheet) - RowPageCount, 0, 1, 0)
                iPageCount = iPageCount + 1
                curRow = iPageCount * RowPageCount + RowBegin
                ' Empties the new block's body rows so only its header and footer remain filled.
                cell1.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
            End If
            cell1 = Nothing
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Walks the header rows, then jumps to the footer rows. In each cell it replaces the first {…}
    ''' token with item data or with the shared material strings, and writes the cell back only when
    ''' its text changed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.[Module].ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
    ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim RowIndex As Integer
            Dim ColIndex As Integer
            Dim strValue As String
            Dim strBeforeDecode As String
            Dim CodeStr As String
            Dim cc As AxCELL50Lib.AxCell
            Dim dtCode As DataTable
            Dim strsqlCode As String
            Dim strcode As String
            Dim strDE As String
            Dim strQC As String


            cc = cell
            For RowIndex = RowHeadBegin To RowBottonEnd
                ' Skips the body rows in one jump, from the row after the header straight to the
                ' first footer row.
                If RowIndex = RowHeadEnd + 1 Then
                    RowIndex = RowBottonBegin
                End If
                For ColIndex = 1 To cc.GetCols(curSheet) - 1
                    strValue = cc.GetCellString(ColIndex, RowIndex, curSheet) & ""
                    strBeforeDecode = strValue
                    ' InStr is 1-based, so it is shifted for Substring. In "编号{DECODE}" the braces
                    ' are at 3 and 10, giving Substring(2, 8) = "{DECODE}". Only the first token
                    ' in a cell is handled.
                    If InStr(strValue, "{") > 0 And InStr(strValue, "}") > 0 And InStr(strValue, "{") < InStr(strValue, "}") Then
                        CodeStr = strValue.Substring(InStr(strValue, "{") - 1, InStr(strValue, "}") - InStr(strValue, "{") + 1)
                        If CodeStr.ToUpper = "{deunit}".ToUpper Then
                            strValue = Replace(strValue, CodeStr, dtRow(CodeStr.Substring(1, CodeStr.Length - 2)))
                        ElseIf CodeStr.ToUpper = "{DECODE}" Then
                            strsqlCode = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                            dtCode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsqlCode).Tables(0)
                            strDE = ""
                            For Each RowCode As DataRow In dtCode.Rows
                                strcode = Trim(RowCode(0))
                                If strcode.Length > 2 AndAlso (Left(strcode, 1) <> "0" And _
                                Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And _
                                Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And _
                                Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9") Then
                                    strcode = Right(strcode, strcode.Length - 1)
                                    ''定额上添加时用F号 U号 R号
                                    If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And _
                           Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And _
                           Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                        strcode = Right(strcode, strcode.Length - 1)
                                    End If
                                End If
                                strDE = strDE & "," & strcode
                            Next
                            ' Drops the leading comma, turning ",1-2,3-4" into "1-2,3-4".
                            If strDE.Length > 0 Then
                                strDE = Right(strDE, strDE.Length - 1)

                            End If
                            strValue = Replace(strValue, CodeStr, strDE)

                        ElseIf CodeStr = "{DECODEANDNUM}" Then
                            strsqlCode = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                            dtCode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsqlCode).Tables(0)
                            strQC = ""
                            For Each RowCode As DataRow In dtCode.Rows
                                strcode = Trim(RowCode(0))
                                If strcode.Length > 2 AndAlso (Left(strcode, 1) <> "0" And _
                                Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And _
                                Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And _
                                Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9") Then
                                    strcode = Right(strcode, strcode.Length - 1)
                                    ''定额上添加时用F号 U号 R号
                                    If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And _
                           Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And _
                           Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                        strcode = Right(strcode, strcode.Length - 1)
                                    End If
                                End If
                                strQC = strQC & "," & strcode & "*" & Val(Trim(RowCode(1) & ""))

                            Next

                            If strQC.Length > 0 Then
                                strQC = Right(strQC, strQC.Length - 1)
                            End If
                            strValue = Replace(strValue, CodeStr, strQC)
                        ElseIf InStr(CodeStr, "{主材}") > 0 Then
                            strValue = Replace(strValue, CodeStr, strZC)
                        ElseIf InStr(CodeStr, "{主材/单位}") > 0 Then
                            strValue = Replace(strValue, CodeStr, strZcUnit)
                        ElseIf InStr(CodeStr, "{业主供材}") > 0 Then
                            strValue = Replace(strValue, CodeStr, strYZGC)
                        ElseIf InStr(CodeStr, "{业主供材/单位}") > 0 Then
                            strValue = Replace(strValue, CodeStr, strYzgcUnit)
                        End If

                    End If

                    If strBeforeDecode <> strValue Then
                        cc.SetCellString(ColIndex, RowIndex, curSheet, strValue)
                    End If
                Next
            Next
            cc = Nothing

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes row values into columns 1 to ColCount, taking each field name from its bracketed
    ''' template entry. Entries of two characters or fewer are skipped. An error in one cell, such
    ''' as a missing column, is swallowed and the next column is still written.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try
            Dim cc As AxCell
            Dim cTemp As String
            Dim curField As String
            cc = cell
            Dim i As Integer
            For i = 1 To ColCount
                Try
                    If strFiled(i).Length > 2 Then
                        curField = strFiled(i).Substring(1, strFiled(i).Length - 2)

                        ' A memo column loads the memo cache once per run. It then takes the first
                        ' memo for this PriceID whose resource name equals the row's name, with
                        ' quotes doubled for the filter.
                        If curField = "memo" Then
                            If dtMemo Is Nothing Then
                                Dim MemoStr As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                           " , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual " &
                                           " union select materialcode gljcode,name from priceMaterial " &
                            " union select machinecode gljcode,name from pricemachine " &
                            " union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C " & _
                            "where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, MemoStr).Tables(0)
                            End If

                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                cc.SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If

                        ElseIf DtRow(curField) IsNot System.DBNull.Value Then
                            ' usercode is always written as text, so a code such as "001" keeps
                            ' its zeros instead of becoming the number 1.
                            If curField = "usercode" Then
                                cTemp = CStr(DtRow(curField))
                                cc.SetCellString(i, curRow, curSheet, cTemp)

                            ElseIf IsNumeric(DtRow(curField)) Then
                                ' A numeric zero is not written, which leaves the cell blank.
                                Dim decTemp As Decimal = DtRow(curField)
                                If decTemp <> 0 Then
                                    cc.SetCellDouble(i, curRow, curSheet, decTemp)
                                End If


                            Else
                                cTemp = CStr(DtRow(curField))
                                cc.SetCellString(i, curRow, curSheet, cTemp)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

            cc = Nothing
        Catch ex As Exception
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & _
                            "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        End Try
    End Function




End Class
