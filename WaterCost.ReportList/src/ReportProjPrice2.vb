Imports WaterCost.Module
Imports WaterCost.Module.ItemProperty
Imports WaterCost.Report
Imports AxCELL50Lib
Imports WaterCost.ReportOption
''' <summary>
''' Builds a unit-price analysis report in a Cell control sheet. For each bill item returned by the
''' PR_Report_ProjPrice procedure it starts a new page block, fills header and footer placeholders,
''' and writes the item's fee-component rows followed by their resource rows. It then rewrites the
''' total and unit-price lines according to an "@"-separated options string from LoadOption, which
''' SetReportFormat edits through a dialog. WriteWorkSheet drives everything: InsertCopy appends a
''' page block whenever the write row passes the body area, and FillCellData writes single resource
''' rows. FillCellData loads the remark table in dtMemo on first use, and WriteWorkSheet resets it
''' at the start of every run.
''' </summary>
Public Class ReportProjPrice2
    Inherits ReportBase
    ''' <summary>
    ''' 单价分析表报表
    ''' </summary>
    '''    <remarks></remarks>
#Region "属性"
    ''' <summary>
    ''' Remark lookup for resources, keyed by price id and resource name. FillCellData loads it
    ''' lazily the first time a "memo" column appears, and WriteWorkSheet sets it to Nothing at the
    ''' start of each run so remarks are reloaded for every report.
    ''' </summary>
    Private dtMemo As DataTable
#End Region
#Region "基础"
    ''' <summary>
    ''' The base class receives the item; its _item.Connection is used by every query in this class.
    ''' </summary>
    Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-17、单价分析表(1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_单价分析表(1).cll"

        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Returns False without touching the sheet when m_ItemType_ADll is not 2. Otherwise it returns
    ''' True, including when it stops early on an item with no valid fee method. Page geometry comes
    ''' from the template through ReportGetTableProperty, and all row positions below are offsets
    ''' inside page block iPageCount.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        If m_ItemType_ADll = 2 Then
            WriteWorkSheet = True
        Else
            WriteWorkSheet = False
            Exit Function
        End If
        Dim s As String = ""
        Dim Index As Integer = 0
        Dim isSort As Boolean = False
        ' Defaults apply whenever the options string is missing or short: GljDetail stays True,
        ' and both total and unit-price lines are shown (54, 55) unless fields 7 and 8 say
        ' otherwise.
        Dim GljDetail As Boolean = True
        Dim isShowFeeBase As Boolean = False
        Dim isShowChangeOther As Boolean = True
        Dim isShowChangeOtherprice As Boolean = True
        Dim FFF As Integer
        Dim GLJCOUNT As Integer
        Dim strSplit() As String
        Dim dtGcl As DataTable
        Dim dtGlj As DataTable
        Dim FeesortId As Integer
        dtMemo = Nothing
        ' Options fields by position: 0 index mode, 1 continuous numbering, 2 numbering style
        ' (10/20/30/40/50), 3 space-separated custom labels, 4 GLJCOUNT, 5 hide percentage detail,
        ' 6 show fee base, 7 show total, 8 show unit price.
        Dim strOption As String = CType(LoadOption(), String)
        ' Any exception ends parsing silently. Fields already read keep their values and the rest
        ' keep their defaults. A Nothing options string throws on Split, so every default remains
        ' and FFF and GLJCOUNT stay 0.
        Try
            Dim arrtemp() As String = strOption.Split("@")
            If arrtemp(0) = "1" Then
                Index = 1
            End If
            If arrtemp(1) = "1" Then
                isSort = True
            End If
            ' Int converts the text to a number. Non-numeric text throws here, and the catch then
            ' skips every later field.
            FFF = Int(arrtemp(2))
            ' strSplit is filled only for style 50, which is the only style that reads it.
            If arrtemp(2) = "50" Then
                strSplit = arrtemp(3).Split(" ")
            End If
            GLJCOUNT = Int(arrtemp(4))
            If arrtemp(5) = "1" Then
                GljDetail = False
            End If
            If arrtemp(6) = "1" Then
                isShowFeeBase = True
            End If
            ' Fields 7 and 8 are read only when at least nine fields exist, so older option
            ' strings keep both lines visible.
            If arrtemp.Length >= 9 Then
                If arrtemp(7) = "1" Then
                    isShowChangeOther = True
                Else
                    isShowChangeOther = False
                End If
                If arrtemp(8) = "1" Then
                    isShowChangeOtherprice = True
                Else
                    isShowChangeOtherprice = False
                End If
            End If
        Catch ex As Exception

        End Try
        Dim RdataTable As Integer
        Dim intProj As Integer
        ' Batch creation uses project 0 and leaves RdataTable at 0. Interactive runs take both
        ' values from the selection dialog's lX and iD.
        If Me.ReportIsBatchCreate = True Then
            intProj = 0
        Else
            Dim frmsel As New frmTableSortSel
            With frmsel
                .SQLCON = _item.Connection
                .ShowDialog()

                intProj = .lX
                RdataTable = .iD

            End With
            frmsel.Close()
        End If

        ' Index, intProj and RdataTable are concatenated as integers. The first table of the
        ' result gives one row per item, or per item occurrence.
        Dim sql As String = " exec PR_Report_ProjPrice  " & Index & ", " & intProj & "," & RdataTable & " "
        Dim dtable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        ' These columns receive each row's sort name and code before the row is handed to the
        ' header fill routines.
        dtable.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtable.Columns.Add(New DataColumn("SortCode", GetType(String)))

        ' The progress form is advanced once per item. When PBAdd returns True the item loop ends,
        ' but page setup and template removal still run.
        Dim Pb As New frmReportPB
        Pb.Show()

        Dim ColCount As Integer
        Dim RowCount As Integer = 1
        Dim RowPageCount As Integer
        Dim RowTextCount As Integer
        Dim strFiled() As String
        Dim intNumDigital() As Integer

        Dim RowBegin As Integer
        Dim ReportPrintRowEnd As Integer
        Dim ReportPrintRowstart As Integer
        Dim iPageCount As Integer
        Dim dtRow As DataRow
        Try
            With cell
                Dim sheet As Integer
                sheet = beginSheetIndex
                ' The print bottom-title row range is read here and passed on to
                ' ReportFillHeadAndBootom for each item.
                .PrintGetBottomTitle(ReportPrintRowstart, ReportPrintRowEnd)
                ' Fills the page geometry by reference: RowPageCount rows per page block,
                ' RowTextCount header rows, RowBegin body rows, ColCount columns, and per-column
                ' field names (strFiled) with digit counts.
                Call ReportGetTableProperty(cell, sheet, RowPageCount, RowBegin, ColCount, RowTextCount, strFiled, intNumDigital, True)
                Call ReportSetcolumNumdig(_item, cell, sheet, strFiled, RowTextCount, RowBegin, ColCount)
                Pb.setPB(dtable.Rows.Count, 0, ReportName)

                ' When Index is 0, records the price ids that already have a page, so repeated
                ' rows for the same price add no second block.
                Dim arrPricesid As New System.Collections.ArrayList
                Dim isAddHead As Boolean = True
                For Each dtRow In dtable.Rows
                    ' Divisor for the unit-price line, taken from the first column (the Deunit
                    ' conversion). It stays 1 if the lookup fails. Example: a total of 5000 with
                    ' deNum 100 gives a unit price of 50.
                    Dim deNum As Double = 1
                    Try
                        deNum = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", dtRow.Item("Deunit").ToString.Replace("'", "''"), dtRow.Item("unit").ToString.Replace("'", "''"))).Tables(0).Rows(0).Item(0)

                    Catch ex As Exception
                    End Try
                    If Pb.PBAdd(1) = True Then
                        Exit For
                    End If

                    Dim intPricesid As Integer = dtRow.Item("priceid")
                    Dim FirstSortname As String = ""
                    Dim FirstSortCode As String = ""
                    Dim str As String
                    Dim sortID = dtRow.Item("SortID")
                    ' Fetches the sort matching both this price and the row's SortID. With "top 1"
                    ' there is at most one row, and the name and code stay empty when none
                    ' matches.
                    str = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & CInt(sortID) & "  order by B.sortid ", intPricesid)
                    Dim dtFinalSort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, str).Tables(0)
                    If dtFinalSort.Rows.Count = 1 Then
                        FirstSortname = dtFinalSort.Rows(0).Item("SortName")
                        FirstSortCode = dtFinalSort.Rows(0).Item("SortCode")
                    End If
                    dtRow("SortName") = FirstSortname
                    dtRow("SortCode") = FirstSortCode
                    ' With Index 0 only the first row per price id gets a block. Any other index
                    ' gives every row its own block.
                    If (Index = 0) Then
                        If (arrPricesid.Contains(intPricesid)) Then
                            isAddHead = False
                        Else
                            arrPricesid.Add(intPricesid)
                            isAddHead = True
                        End If
                    Else
                        isAddHead = True
                    End If
                    If (isAddHead = True) Then
                        Dim FeeCode As Integer
                        Dim SortNum As Integer = 0
                        FeeCode = dtRow.Item("FeesortId")
                        ' A negative fee method aborts the whole report after a warning and
                        ' returns True. Pages already written stay, and the page setup and
                        ' template-row removal at the end are skipped.
                        If FeeCode < 0 Then
                            MessageBox.Show("清单项【" & dtRow.Item("code") & "  " & dtRow.Item("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Pb.Close()
                            Pb = Nothing
                            WriteWorkSheet = True
                            Exit Function
                        End If
                        Dim ProjFee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeCode)
                        ' Fills dtGcl with this price's fee-component rows and dtGlj with the
                        ' resource rows that the components refer to by GljSort.
                        Call ProjFee.GetReportPriceFee(intPricesid, dtGcl, dtGlj, Nothing)
                        ' The -1 row starts a fresh page block for this item. The header and
                        ' footer ranges below are computed from iPageCount after this call.
                        Call ReportCommon.InsertCopy(cell, sheet, iPageCount, -1, RowPageCount, RowBegin, RowTextCount, ColCount, True)
                        ' Example with RowPageCount 40, RowTextCount 5, RowBegin 30 and iPageCount
                        ' 2: the header range is rows 81–85, and the footer range runs from 115 to
                        ' 120.
                        Call ReportFillHeadBotton_20121119(_item, cell, sheet, dtRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, iPageCount * RowPageCount + RowTextCount + RowBegin, (iPageCount + 1) * RowPageCount, Index <> 0)

                        Call ReportFillHeadBottonOther(_item, cell, sheet, dtRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, iPageCount * RowPageCount + RowTextCount + RowBegin, (iPageCount + 1) * RowPageCount)
                        Call ReportFillHeadBotton(_item, cell, sheet, dtRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, iPageCount * RowPageCount + RowTextCount + RowBegin, (iPageCount + 1) * RowPageCount)
                        ' Kp is the next body row to write, starting just after the header offset.
                        ' With the numbers above it is 85, and the cleared body spans 85–114.
                        Dim Kp As Integer = iPageCount * RowPageCount + RowTextCount
                        .ClearArea(1, Kp, ColCount, Kp + RowBegin - 1, sheet, 1)
                        Dim rwgljhead As DataRow
                        For Each rwgljhead In dtGcl.Rows
                            ' With detail hidden, a percentage component shows its rate in the
                            ' amount column and a zero price.
                            If GljDetail = False Then
                                If rwgljhead("unit") = "%" And Not rwgljhead("price") Is DBNull.Value Then
                                    rwgljhead("amount") = rwgljhead("price")
                                    rwgljhead("price") = 0
                                End If
                            End If
                            ' Swaps price and amount for percentage rows. If detail is also
                            ' hidden, price 12 and amount 300 first become amount 12 and price 0,
                            ' then swap back to amount 0 and price 12.
                            If isShowFeeBase = True Then
                                If rwgljhead("unit") = "%" And Not rwgljhead("price") Is DBNull.Value Then
                                    Dim dbl As Object
                                    dbl = rwgljhead("amount")
                                    rwgljhead("amount") = rwgljhead("price")
                                    rwgljhead("price") = dbl
                                End If
                            End If

                            ' The third column gives a GljSort list used in the "in (...)" filter
                            ' below. Type "16" components get no line of their own; their
                            ' resources are listed instead, taking UserCode from the component's
                            ' space-separated codes.
                            Dim xlcode As String = ProjFee.GetFormulaType(rwgljhead(2))

                            If xlcode <> "16" Then
                                Call ReportCommon.InsertCopy(cell, sheet, iPageCount, Kp, RowPageCount, RowBegin, RowTextCount, ColCount, False)
                                Call ReportCommon.FillCellData(cell, sheet, rwgljhead, Kp, ColCount, strFiled, intNumDigital)
                                Kp = Kp + 1
                            End If

                            Dim spushGLJCode() As String = Nothing
                            If (xlcode = "16") Then
                                spushGLJCode = CStr(rwgljhead.Item("UserCode")).Split(" ")
                            End If
                            ' With GLJCOUNT 1, only type "16" components expand into resource
                            ' lines, and those lines are unnumbered.
                            If GLJCOUNT = 1 Then
                                If xlcode <> "" Then
                                    dtGlj.DefaultView.RowFilter = "GljSort in (" & xlcode & ")"
                                    For FeesortId = 0 To dtGlj.DefaultView.Count - 1
                                        If (xlcode = "16") Then
                                            If FeesortId < spushGLJCode.Length Then
                                                dtGlj.DefaultView(FeesortId).Row.Item("UserCode") = spushGLJCode(FeesortId)
                                            End If
                                            Call ReportCommon.InsertCopy(cell, sheet, iPageCount, Kp, RowPageCount, RowBegin, RowTextCount, ColCount, False)
                                            Call FillCellData(cell, sheet, dtGlj.DefaultView(FeesortId).Row, Kp, ColCount, strFiled, intNumDigital, intPricesid)
                                            Kp = Kp + 1
                                        End If
                                    Next
                                End If
                            End If
                            ' Any other GLJCOUNT lists every matching resource under its component
                            ' and numbers the lines that do not come from type "16".
                            If GLJCOUNT <> 1 Then
                                If xlcode <> "" Then
                                    dtGlj.DefaultView.RowFilter = "GljSort in (" & xlcode & ")"
                                    ' Without continuous numbering the count restarts for each
                                    ' component. SortNum is declared per item, so it never carries
                                    ' across items.
                                    If isSort = False Then
                                        SortNum = 0
                                    End If
                                    For FeesortId = 0 To dtGlj.DefaultView.Count - 1
                                        ' Hidden detail rewrites the dtGlj row itself: a
                                        ' percentage resource gets zero price and amount and the
                                        ' unit "元".
                                        If GljDetail = False Then
                                            If ((dtGlj.DefaultView(FeesortId).Row.Item("unit")) = "%") Then
                                                dtGlj.DefaultView(FeesortId).Row.Item("price") = 0
                                                dtGlj.DefaultView(FeesortId).Row.Item("amount") = 0
                                                dtGlj.DefaultView(FeesortId).Row.Item("unit") = "元"
                                            End If
                                        End If

                                        If (xlcode = "16") Then
                                            ' Codes are assigned by position. Resources beyond the
                                            ' number of codes keep their own UserCode.
                                            If FeesortId < spushGLJCode.Length Then
                                                dtGlj.DefaultView(FeesortId).Row.Item("UserCode") = spushGLJCode(FeesortId)
                                            End If
                                        End If

                                        Call InsertCopy(cell, sheet, iPageCount, Kp, RowPageCount, RowBegin, RowTextCount, ColCount, False)
                                        Call FillCellData(cell, sheet, dtGlj.DefaultView(FeesortId).Row, Kp, ColCount, strFiled, intNumDigital, intPricesid)
                                        ' Writes the line number into column 1 in the chosen
                                        ' style. Style 10 writes nothing, 20 gives "3", 30 "(3)",
                                        ' 40 "3)", and 50 a custom label.
                                        If (xlcode <> "16") Then
                                            SortNum = SortNum + 1
                                            If FFF = 10 Then
                                            ElseIf FFF = 20 Then
                                                s = SortNum.ToString
                                                .SetCellString(1, Kp, sheet, s)
                                            ElseIf FFF = 30 Then
                                                s = "(" & SortNum.ToString & ")"
                                                .SetCellString(1, Kp, sheet, s)
                                            ElseIf FFF = 40 Then
                                                s = SortNum.ToString & ")"
                                                .SetCellString(1, Kp, sheet, s)
                                            ElseIf FFF = 50 Then
                                                ' When labels run out, s keeps the last label
                                                ' written. With labels "a b", the third line shows
                                                ' "b" again.
                                                If UBound(strSplit, 1) >= SortNum - 1 Then
                                                    s = strSplit(SortNum - 1)
                                                End If
                                                .SetCellString(1, Kp, sheet, s)
                                            End If
                                        End If
                                        Kp = Kp + 1
                                    Next
                                End If
                            End If

                        Next


                        ' Defaults to the sheet's column count. It is replaced by the column whose
                        ' field is [TOTAL], ignoring case, and strFiled indexes match column
                        ' numbers.
                        Dim intColSum As Integer
                        intColSum = .GetCols(sheet)

                        ' Finds the first column whose field name, with brackets removed, equals
                        ' TOTAL.
                        For i As Integer = 0 To strFiled.Length - 1
                            If strFiled(i) IsNot Nothing Then
                                If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    intColSum = i
                                    Exit For
                                End If
                            End If
                        Next

                        ' Four display modes; when both flags are False the template's own total
                        ' line is left as written.
                        If isShowChangeOther = False And isShowChangeOtherprice = False Then

                        ElseIf isShowChangeOther = True And isShowChangeOtherprice = False Then
                            ' Total only: scans upward from the footer start for a 合计, 单价合计,
                            ' 建筑工程单价 or 安装工程单价 label in column 2, ignoring spaces. It takes that
                            ' row's TOTAL value and clears the row, then rewrites the value as 合计
                            ' on the last body row. The value is 0 when no label is found.
                            Dim price As Double = 0
                            For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin To iPageCount * RowPageCount + RowTextCount Step -1
                                If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("安装工程单价")) Then
                                    price = .GetCellDouble(intColSum, cflag, sheet)
                                    .ClearArea(0, cflag, .GetCols(sheet), cflag, sheet, 1)
                                    Exit For
                                End If
                            Next
                            .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, price)
                            .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, "合计")
                        ElseIf isShowChangeOther = False And isShowChangeOtherprice = True Then
                            ' Unit price only: the found row is not cleared. The last body row is
                            ' labelled 单价 and receives the total divided by deNum.
                            Dim price As Double = 0
                            For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin To iPageCount * RowPageCount + RowTextCount Step -1
                                If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("安装工程单价")) Then
                                    price = .GetCellDouble(intColSum, cflag, sheet)
                                    Exit For
                                End If
                            Next
                            Dim ht As Double
                            ht = price / deNum
                            .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, ht)
                            .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, "单价")
                        ElseIf isShowChangeOther = True And isShowChangeOtherprice = True Then
                            ' Both lines: when the body still has room, the old total row and any
                            ' old 单价 row are cleared. The total then goes on the second-to-last
                            ' body row and the unit price on the last.
                            If (Kp <= iPageCount * RowPageCount + RowTextCount + RowBegin - 1) Then
                                Dim price As Double = 0
                                For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin - 1 To iPageCount * RowPageCount + RowTextCount Step -1
                                    If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("安装工程单价")) Then
                                        price = .GetCellDouble(intColSum, cflag, sheet)
                                        .ClearArea(0, cflag, .GetCols(sheet), cflag, sheet, 1)
                                        Exit For
                                    End If
                                Next
                                Dim ht As Double
                                ht = price / deNum
                                For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin - 1 To iPageCount * RowPageCount + RowTextCount Step -1
                                    If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价")) Then
                                        .ClearArea(0, cflag, .GetCols(sheet), cflag, sheet, 1)
                                        Exit For
                                    End If
                                Next
                                .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 2, sheet, price)
                                .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 2, sheet, "合计")
                                .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, ht)
                                .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, "单价")
                            ElseIf (Kp = iPageCount * RowPageCount + RowTextCount + RowBegin) Then
                                Dim price As Double = 0
                                For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin To iPageCount * RowPageCount + RowTextCount Step -1
                                    If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, cflag, sheet).Replace(" ", "").Equals("安装工程单价")) Then
                                        price = .GetCellDouble(intColSum, cflag, sheet)
                                        .ClearArea(0, cflag, .GetCols(sheet), cflag, sheet, 1)
                                        Exit For
                                    End If
                                Next
                                Dim ht As Double
                                ht = price / deNum
                                For cflag As Integer = iPageCount * RowPageCount + RowTextCount + RowBegin To iPageCount * RowPageCount + RowTextCount Step -1
                                    If (.GetCellString(2, cflag, sheet).Replace(" ", "").Equals("单价")) Then
                                        .ClearArea(0, cflag, .GetCols(sheet), cflag, sheet, 1)
                                        Exit For
                                    End If
                                Next
                                Call InsertCopy(cell, sheet, iPageCount, Kp, RowPageCount, RowBegin, RowTextCount, ColCount, False)
                                .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 2, sheet, price)
                                .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 2, sheet, "合计")
                                .SetCellDouble(intColSum, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, ht)
                                .SetCellString(2, iPageCount * RowPageCount + RowTextCount + RowBegin - 1, sheet, "单价")
                            End If
                        End If
                    End If
                    ' Runs for every result row, including rows that were given no block of their
                    ' own.
                    Call ReportFillHeadAndBootom(_item, cell, sheet, dtable, RowPageCount, RowBegin, ColCount, iPageCount, ReportPrintRowEnd, ReportPrintRowstart, RowTextCount, True)
                Next
                ' Blanks column 1 of the first row of blocks 2 through iPageCount+1 on sheet 0,
                ' counting the template block as block 0.
                For i As Integer = 1 To iPageCount
                    .SetCellString(1, (i + 1) * RowPageCount + 1, 0, "")
                Next

            End With
        Catch ex As Exception
            ' Reports the item that was being processed when an exception escaped. Nothing further
            ' is written for later items.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & dtRow.Item("code") & "  " & dtRow.Item("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
        End Try
        Dim sp As New SetPage
        ' Page setup uses the final block count and rows per block.
        SetPage.setP(cell, iPageCount, RowPageCount)
        If (iPageCount > 0) Then
            ' When any block was appended, deletes the first RowPageCount rows. These are the
            ' block that each new item page is copied from, so only generated pages remain.
            cell.DeleteRow(1, RowPageCount, 0)
        End If
        WriteWorkSheet = True
        Pb.Close()
        Pb = Nothing


    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Loads the saved options, preloads the dialog's controls from them, and saves the dialog's
    ''' result. It returns True only when something was saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As String
        ' st is compared with form.st after the dialog closes.
        Dim st As Integer
        Try
            strOption = CType(LoadOption(), String)
        Catch ex As Exception

        End Try

        ' Field mapping here: 0 CheckBox1, 1 CheckBoxGlj, 2 style buttons btn1–btn5 with 3 as the
        ' label text, 4 checkGljDetail, 5 CheckNotShowFeeBase, 6 CheckBoxChange.
        Dim form As New frmReportProjPrice
        With form
            ' The form is prefilled only when options were loaded. A parse error leaves the
            ' remaining controls at their designer defaults.
            If (Not strOption Is Nothing) Then
                Try
                    Dim arrtemp() As String = strOption.Split("@")
                    If arrtemp(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If arrtemp(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If
                    If arrtemp(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf arrtemp(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf arrtemp(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf arrtemp(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf arrtemp(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = arrtemp(3)
                    End If
                    If arrtemp(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If arrtemp(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If

                    If arrtemp(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If

                Catch ex As Exception

                End Try
            End If

        End With
        ' Modal; form.st is read only after the dialog returns.
        form.ShowDialog()

        ' Saves form.st when it is Nothing or differs from st, then returns True. Otherwise the
        ' result stays False and nothing is saved.
        If form.st Is Nothing OrElse Not form.st.Equals(st) Then
            Call SaveOption(form.st)
            SetReportFormat = True
        Else
            form = Nothing
        End If

    End Function
    ''' <summary>
    ''' Appends a page block at the end of the sheet when curRow is past the current block's body or
    ''' is -1. Callers pass the header row count in the RowBegin slot and the body row count in the
    ''' RowTextCount slot, so here RowBegin is the header height and RowTextCount the body height.
    ''' Every error is swallowed.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                ' Example: RowPageCount 40, header 5, body 30, iPageCount 2 gives a limit of 114.
                ' Row 115 triggers a new block, and curRow becomes 125 with rows 125–154 cleared.
                If (curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1)) Or curRow = -1 Then

                    If newPrice = True Then
                        ' A new item copies the first block, which is the template.
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        ' A continuing item copies its current block, so the header already filled
                        ' for this item is repeated.
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        ' Inserting at the current row count appends RowPageCount rows. A failure
                        ' is ignored and the paste still runs.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try
                    ' A page break goes at the first appended row, and the copied block is pasted
                    ' there.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    ' Moves curRow by reference to the first body row of the new block. It is
                    ' computed from the already incremented iPageCount.
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Replaces one brace placeholder per cell in the header rows and the footer rows. {deunit}
    ''' becomes the row's Deunit value, {DECODE} the comma-joined ration codes of the price, and
    ''' {DECODEANDNUM} those codes each followed by "*amount". Only the first brace pair in a cell
    ''' is handled, and any error ends the scan silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim row As Integer
            Dim Col As Integer
            Dim old_Data As String
            Dim new_Data As String
            Dim Deode_Data As String = ""
            With cell
                ' Covers header rows, then jumps to the footer. With header 81–85 and footer
                ' 115–120, row 86 is reassigned to 115, so the body is never scanned.
                For row = RowHeadBegin To RowBottonEnd
                    If row = RowHeadEnd + 1 Then
                        row = RowBottonBegin
                    End If
                    ' The sheet's last column is not scanned.
                    For Col = 1 To .GetCols(curSheet) - 1
                        Dim s As String

                        s = .GetCellString(Col, row, curSheet) & ""

                        new_Data = s
                        '取出其中的{}
                        If ((InStr(s, "{") > 0) And (InStr(s, "}") > 0) And (InStr(s, "{") < InStr(s, "}"))) Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. For
                            ' "定额{DECODE}", InStr gives 3 and 10, and Substring(2, 8) yields
                            ' "{DECODE}".
                            old_Data = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
                            ' Compared without regard to case. The column name is the text inside
                            ' the braces, so the row must have a deunit column.
                            If old_Data.ToUpper = "{deunit}".ToUpper Then
                                s = Replace(s, old_Data, CType(dtRow(old_Data.Substring(1, old_Data.Length - 2)), String))
                            ElseIf old_Data.ToUpper = "{DECODE}" Then
                                Dim str As String
                                ' The {DECODE} test is case-insensitive, while {DECODEANDNUM}
                                ' (542) must match its case exactly.
                                str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dataTalbe As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, str).Tables(0)
                                Dim dtRow1 As DataRow
                                Dim str1 As String
                                For Each dtRow1 In dataTalbe.Rows
                                    str1 = Trim(dtRow1(0))
                                    If str1.Length > 2 Then
                                        ' Codes longer than two characters lose up to two leading
                                        ' non-digit characters. "AB1-2" becomes "1-2", and "ABC5"
                                        ' becomes "C5".
                                        If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                            str1 = Right(str1, str1.Length - 1)
                                            If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                                str1 = Right(str1, str1.Length - 1)
                                            End If
                                        End If
                                    End If
                                    Deode_Data = Deode_Data & "," & str1
                                Next
                                If (Deode_Data.Length > 0) Then
                                    Deode_Data = Right(Deode_Data, Deode_Data.Length - 1)
                                End If
                                s = Replace(s, old_Data, Deode_Data) '替换字符串
                                ' Reset because Deode_Data is declared outside the cell loops and
                                ' would otherwise carry into the next {DECODE} cell.
                                Deode_Data = ""
                            ElseIf old_Data = "{DECODEANDNUM}" Then

                                Dim Str As String
                                ' The same ration query and code trimming as {DECODE}, with each
                                ' amount appended.
                                Str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dataTalbe As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, Str).Tables(0)
                                Dim dtRow1 As DataRow
                                Dim str1 As String
                                Dim DecodeAndNum As String = ""
                                For Each dtRow1 In dataTalbe.Rows
                                    str1 = Trim(dtRow1(0))
                                    If str1.Length > 2 Then
                                        If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                            str1 = Right(str1, str1.Length - 1)
                                            If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                                str1 = Right(str1, str1.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Val turns an empty or non-numeric amount into 0, giving for
                                    ' example "12*2.5" or "12*0".
                                    DecodeAndNum = DecodeAndNum & "," & str1 & "*" & Val(Trim(dtRow1(1) & ""))
                                Next
                                If (DecodeAndNum.Length > 0) Then
                                    DecodeAndNum = Right(DecodeAndNum, DecodeAndNum.Length - 1)
                                End If
                                s = Replace(s, old_Data, DecodeAndNum) '替换字符串
                            End If

                        End If
                        ' Only changed cells are written back.
                        If new_Data <> s Then
                            .SetCellString(Col, row, curSheet, s)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes one resource row into sheet row curRow. Each column's field name comes from strFiled,
    ''' with its first and last characters stripped. An error in one column is caught so the other
    ''' columns still fill.
    ''' </summary>
    Public Overloads Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try

            With cell
                Dim sfield As String

                Dim cols As Integer
                For cols = 1 To ColCount
                    Try
                        Dim val As Decimal
                        Dim str As String
                        ' "[name]" gives "name". Fields of two characters or fewer are skipped,
                        ' and a Nothing entry throws into the per-column catch.
                        If strFiled(cols).Length > 2 Then

                            sfield = strFiled(cols).Substring(1, strFiled(cols).Length - 2)
                            If sfield = "memo" Then
                                ' Loaded once per report run: every non-empty remark for a ration
                                ' resource, joined with resource names drawn from five price
                                ' tables.
                                If dtMemo Is Nothing Then
                                    Dim strsql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strsql).Tables(0)
                                End If
                                '说明列，查询工料机的备注，显示到说明列中
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & DtRow.Item("name").ToString.Replace("'", "''") & "'"
                                ' Only the first matching remark is shown. Matching is by price id
                                ' and resource name, not code.
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(cols, curRow, curSheet, dtMemo.DefaultView.Item(0).Row.Item("memo"))
                                End If
                            ElseIf DtRow(sfield) Is DBNull.Value Then
                            ElseIf sfield = "usercode" Then

                                ' UserCode is always written as text, even when it looks numeric.
                                str = DtRow(sfield)
                                .SetCellString(cols, curRow, curSheet, str)
                            ElseIf IsNumeric(DtRow(sfield)) = True Then
                                ' A numeric zero leaves the cell blank. Non-zero values are
                                ' written as numbers so the template's digit settings apply.
                                val = DtRow(sfield)
                                If val <> 0 Then
                                    .SetCellDouble(cols, curRow, curSheet, val)
                                End If

                            Else

                                str = DtRow(sfield)
                                .SetCellString(cols, curRow, curSheet, str)

                            End If
                            '报表中第一个栏，可以是空的
                        End If

                    Catch ex As Exception
                    End Try

                Next
            End With
        Catch ex As Exception
            ' Reached only for failures outside the per-column handler, such as in the With setup.
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        End Try

    End Function
#End Region

End Class
