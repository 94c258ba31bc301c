' Builds a unit-price analysis report in a Cell spreadsheet control, one page block per priced
' item. WriteWorkSheet reads a "@"-separated option string and runs PR_Report_ProjPrice to get the
' item list. For each item it appends a page copied from the template block and fills header and
' footer placeholders. It then writes ration and fee rows, detail rows, price differences and
' optional sequence numbers, and can finish the page with total and unit-price rows. InsertCopy
' appends a new page block whenever the write row passes the body area. The shared material
' strings are rebuilt for each item before ReportFillHeadBottonOther reads them. The dtMemo cache
' is cleared at the start of each run and loaded lazily by FillCellData.
Imports WaterCost.[Module]
Imports WaterCost.Report

''' <summary>
''' A ReportBase subclass that supplies the report's names and template file, writes the worksheet,
''' and shows and saves the option form.
''' </summary>
Public Class ReportProjPrice_JC
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub
    ''' <summary>
    ''' Memo rows cached for the whole run. FillCellData loads them the first time it meets a memo
    ''' column. WriteWorkSheet resets the cache to Nothing so each run queries again.
    ''' </summary>
    Private dtMemo As DataTable
    ''' <summary>
    ''' Main-material text for the current item, built in WriteWorkSheet as "name amount unit"
    ''' entries joined by "；". The Unit variant divides each amount by the ration unit quantity.
    ''' These are Shared, so every instance and the Shared ReportFillHeadBottonOther see the same
    ''' values.
    ''' </summary>
    Public Shared strZC, strZcUnit As String

    ''' <summary>
    ''' Owner-supplied material text, built the same way as the main-material pair and read by the
    ''' same placeholder filler.
    ''' </summary>
    Public Shared strYZGC, strYzgcUnit As String


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Also used as the progress window caption when WriteWorkSheet starts.
            Return "B06、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式1"
        End Get
    End Property


#Region "基本信息"
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(主材价差).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
#End Region


#Region "报表打印 "
    ''' <summary>
    ''' Fills the sheet starting at beginSheetIndex. It returns True both when it stops early on an
    ''' item with a bad fee method and when it finishes normally. Exceptions inside the main loop
    ''' show a message naming the item, then fall through to the page cleanup.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, _
                      ByVal endSheetIndex As Integer) As Boolean
        Dim dr As DataRow
        Dim strTemp As String = ""
        Dim shellSplit As Integer = 0
        Dim beipin As Boolean = False
        Dim showFeeBase As Boolean = True
        ' The next four flags, plus the numbering style and detail flag above, are defaults that
        ' the saved option string may override.
        Dim ChangeOrder As Boolean = False             '更换定额顺序
        Dim ContinuAcount As Boolean = False           '使用连续帐页
        Dim logTotalEnd As Boolean = True
        Dim logFeeEnd As Boolean = True

        Dim RowPageCount As Integer
        Dim RowTextCount As Integer
        Dim RowHead As Integer
        Dim ColCount As Integer
        Dim RowBegin As Integer
        Dim PriceStartRow As Integer
        Dim strNO() As String
        Dim rowShow As Integer
        Dim isDetail As Integer
        Dim isNewfee As Integer
        Dim TotalColNo As Integer
        Dim sortType As Integer
        Dim iPageCount As Integer
        Dim rowIndex As Integer
        Dim _glfy_price As Integer

        Dim strSplit() As String

        ' Clears the memo cache so FillCellData reloads it for this run.
        dtMemo = Nothing

        ' Field layout of the option string: [0] split flag, [1] percentage-zeroing flag, [2]
        ' numbering style, [3] space-separated labels (style 50 only), [4] detail flag, [5] hide
        ' fee base, [6] change order, [7] continuous numbering, [8] total row, [9] unit-price row.
        Dim strOption As String = CStr(LoadOption())
        ' A short or missing option string throws at the first absent index and lands in the empty
        ' Catch. Fields parsed before that point keep their values and the rest keep their
        ' defaults. For example, "1@0@20" sets shellSplit 1 and rowShow 20, then stops at index 4.
        Try
            strSplit = strOption.Split("@"c)
            If strSplit(0) = "1" Then shellSplit = 1
            If strSplit(1) = "1" Then beipin = True
            ' Int converts the text to a number, so "20" gives 20. Non-numeric text throws and
            ' ends option parsing here.
            rowShow = CInt(Int(strSplit(2)))
            If strSplit(2) = "50" Then
                strNO = strSplit(3).Split(" "c)
            End If
            isDetail = CInt(Int(strSplit(4)))
            If strSplit(5) = "1" Then
                showFeeBase = False
            End If

            If strSplit(6) = "1" Then '更换定额顺序
                ChangeOrder = True
            End If

            If strSplit(7) = "1" Then  '使用连续帐页
                ContinuAcount = True
            End If

            ' Option strings with fewer than ten fields leave both end-row flags at True.
            If strSplit.Length >= 10 Then
                If strSplit(8) = "1" Then   '是否在总计下面添加百分比：Total
                    logTotalEnd = True
                Else
                    logTotalEnd = False
                End If

                If strSplit(9) = "1" Then   '是否在价差下面添加百分比：priceEnd
                    logFeeEnd = True

                Else
                    logFeeEnd = False

                End If
            End If

        Catch ex As Exception
            '说明没有参数，都是缺省
        End Try


        ' Batch creation skips the dialog, so sortType is 0 and TotalColNo keeps its default of 0.
        If ReportIsBatchCreate = True Then
            sortType = 0

        Else
            Dim saveForm As frmTableSortSel
            saveForm = New frmTableSortSel
            With saveForm
                .SQLCON = _item.Connection
                .ShowDialog()
                sortType = .lX
                TotalColNo = .iD
            End With
            saveForm.Close()
        End If

        Dim strSQL As String
        ' All three values are integers, so the text is plain numbers, for example " exec
        ' PR_Report_ProjPrice  1, 0,0 ".
        strSQL = " exec PR_Report_ProjPrice  " & shellSplit & ", " & sortType & "," & TotalColNo & " "
        Dim dtTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)


        ' Extra columns filled for each row in the loop below from ProjTableSort, before the
        ' header placeholders are filled.
        dtTable.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtTable.Columns.Add(New DataColumn("SortCode", GetType(String)))


        Dim pb As New frmReportPB()
        pb.Show()

        RowBegin = 1
        Dim dtFeeDs As DataTable
        ' Fee definitions. Each ration row is later matched to one of them by treeid through the
        ' DefaultView filter.
        dtFeeDs = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        ' The first ItemSetup row is passed to the header filler. An empty table throws here,
        ' outside any handler.
        Dim row As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Try
            Dim curSheet As Integer
            Dim ColWidth() As String
            Dim ColField() As Integer

            With cell
                curSheet = beginSheetIndex

                ' Reads the template's geometry: rows per page block, header rows, body rows and
                ' column count. ColWidth receives one bracketed field tag per column, and
                ' FillCellData later reads these as field names.
                ReportCommon_Temp.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowHead, ColWidth, ColField, True)
                ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, curSheet, ColWidth, RowHead, RowTextCount, ColCount)
                pb.setPB(dtTable.Rows.Count, 0, ReportName)
                Dim al As New ArrayList
                Dim Checks As Boolean
                Checks = True
                ' Defaults to the column count when no column is tagged TOTAL.
                Dim ToatlColNo As Integer = .GetCols(curSheet)

                For y As Integer = 0 To ColWidth.Length - 1
                    ' The tag match strips brackets and ignores case, so "[Total]" matches, and
                    ' the first matching column wins.
                    If ColWidth(y) IsNot Nothing AndAlso ColWidth(y).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                        ToatlColNo = y
                        Exit For
                    End If
                Next

                Dim PriceColNo As Integer = .GetCols(curSheet)
                For x As Integer = 0 To ColWidth.Length - 1
                    If ColWidth(x) IsNot Nothing AndAlso ColWidth(x).Replace("[", "").Replace("]", "").ToUpper.Equals("PRICE") Then
                        PriceColNo = x
                        Exit For
                    End If
                Next
                For Each dr In dtTable.Rows
                    Dim BoardWage As Double = 1
                    Try
                        ' Only the first returned column is read. If the query fails, BoardWage
                        ' stays 1, and it later divides the total to give the unit price.
                        BoardWage = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", dr.Item("Deunit"), dr("unit"))).Tables(0).Rows(0)(0)

                    Catch ex As Exception

                    End Try
                    ' The progress step runs before the item is processed, so when PBAdd returns
                    ' True the loop stops before that item.
                    If pb.PBAdd(1) Then
                        Exit For
                    End If
                    Dim priceID As Integer = dr.Item("priceid")
                    Dim sname As String = ""
                    Dim sortCode As String = ""
                    Dim sortid As Object = dr.Item("SortID")
                    ' Looks up the sort name and code for this item. Only exactly one result row
                    ' sets them; otherwise both stay empty.
                    Dim sortSQL As String = String.Format( _
                       "select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & sortid & "  order by B.sortid ", priceID)

                    Dim dtSortID As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sortSQL).Tables(0)

                    If dtSortID.Rows.Count = 1 Then
                        sname = CStr(dtSortID.Rows(0)("SortName"))
                        sortCode = CStr(dtSortID.Rows(0)("SortCode"))
                    End If
                    dr("SortName") = sname
                    dr("SortCode") = sortCode
                    ' With shellSplit 0, each priceID prints once and later rows with the same id
                    ' are skipped through the ArrayList. With shellSplit 1, every row prints.
                    If shellSplit = 0 Then
                        If al.Contains(priceID) Then
                            Checks = False
                        Else
                            al.Add(priceID)
                            Checks = True
                        End If
                    Else
                        Checks = True
                    End If

                    If Checks Then
                        _glfy_price = 0
                        isNewfee = CInt(dr.Item("FeesortId"))
                        ' A negative fee method shows a message, closes the progress window and
                        ' returns at once. Pages already written stay, and the page setup and
                        ' template removal at the end do not run.
                        If isNewfee < 0 Then
                            MessageBox.Show("清单项【" & dr.Item("code") & "  " & dr.Item("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            pb.Close()
                            pb = Nothing

                            Return True
                        End If

                        '定额工料机单价计算
                        strSQL = String.Format(Resource.Items("Report_ProjPrice_SumMaterialOld_Allmaterial"), priceID, 1)
                        Dim objdt As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL)
                        '主材
                        Dim dtRationMainPrice As DataTable = objdt.Tables(0)
                        '业主供材 
                        Dim dtOwnerPrice As DataTable = objdt.Tables(1)
                        Dim dtPriceDiff As DataTable = objdt.Tables(2)
                        '半费拆分的定额和半费
                        Dim dtRationHalfSplit As DataTable = objdt.Tables(3)

                        ' Item price difference. Fee rows whose calculation base contains {价差}
                        ' have it subtracted from their total. The four named price-difference
                        ' rows have it written directly.
                        Dim Price0 As Decimal = dtPriceDiff.Rows(0)(0) & "0"
                        ' Cleared for each item so one item's material text never carries into the
                        ' next item's header.
                        strZC = ""
                        strZcUnit = ""
                        strYZGC = ""
                        strYzgcUnit = ""

                        ' Val reads the leading number of the ration unit, so "100m3" gives 100. A
                        ' unit with no leading number gives 0, which is replaced by 1 so the
                        ' divisions below stay valid.
                        Dim debl As Integer = CInt(Val(dr("DEunit") & " "))

                        If debl = 0 Then
                            debl = 1
                        End If
                        '计算主材
                        For index As Integer = 0 To dtRationMainPrice.Rows.Count - 1
                            Dim newRow As DataRow = dtRationMainPrice.Rows(index)
                            If strZC = "" Then
                                strZC = newRow.Item("name") & " " & Format(newRow.Item("amount"), "0.00") & "" & " " & newRow.Item("unit")

                                strZcUnit = newRow.Item("name") & " " & Format(newRow.Item("amount") / debl, "0.00") & "" & " " & newRow.Item("unit")
                            Else
                                strZC = strZC & "；" & newRow.Item("name") & " " & Format(newRow.Item("amount"), "0.00") & "" & " " & newRow.Item("unit")

                                strZcUnit = strZcUnit & "；" & newRow.Item("name") & " " & Format(newRow.Item("amount") / debl, "0.00") & "" & " " & newRow.Item("unit")

                            End If
                        Next

                        ' Same construction for owner-supplied materials into strYZGC and
                        ' strYzgcUnit.
                        For index As Integer = 0 To dtOwnerPrice.Rows.Count - 1
                            Dim newRow As DataRow = dtOwnerPrice.Rows(index)
                            If strYZGC = "" Then
                                strYZGC = newRow.Item("name") & " " & Format(newRow.Item("amount"), "0.00") & "" & " " & newRow.Item("unit")

                                strYzgcUnit = newRow.Item("name") & " " & Format(newRow.Item("amount") / debl, "0.00") & "" & " " & newRow.Item("unit")
                            Else
                                strYZGC = strYZGC & "；" & newRow.Item("name") & " " & Format(newRow.Item("amount"), "0.00") & "" & " " & newRow.Item("unit")

                                strYzgcUnit = strYzgcUnit & "；" & newRow.Item("name") & " " & Format(newRow.Item("amount") / debl, "0.00") & "" & " " & newRow.Item("unit")

                            End If
                        Next

                        ' Loads the fee method chosen for the item. GetReportPriceFee fills the
                        ' ration and fee rows and the labour, material and machine detail table
                        ' used below.
                        Dim Bill As ProjFee = ProjFee.GetProjFee(_item.Connection, isNewfee)
                        Dim dtReportPrice As DataTable
                        Dim dtGljDetail As DataTable
                        Bill.GetReportPriceFee(priceID, dtReportPrice, dtGljDetail, Nothing)

                        '分页打印值 
                        ReportCommon_Temp.InsertCopy(cell, curSheet, iPageCount, -1, RowPageCount, RowTextCount, RowHead, ColCount, True)

                        ' Header rows span base+1 to base+RowHead and footer rows span
                        ' base+RowHead+RowTextCount to the block end, where base is
                        ' iPageCount*RowPageCount. For example, with 40 rows per page, 5 header
                        ' rows and 30 body rows on page 1, the footer is rows 75 to 80.
                        ReportCommon_Temp.ReportFillHeadBotton_20121119(_item, cell, curSheet, dr, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowHead, iPageCount * RowPageCount + RowHead + RowTextCount, (iPageCount + 1) * RowPageCount, shellSplit)
                        ' Fills the material and ration-code placeholders. It must run after the
                        ' shared material strings above are built.
                        ReportFillHeadBottonOther(_item, cell, curSheet, dr, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowHead, iPageCount * RowPageCount + RowHead + RowTextCount, (iPageCount + 1) * RowPageCount)

                        '填充行头行尾
                        ReportCommon_Temp.ReportFillHeadBotton(_item, cell, curSheet, dr, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowHead, iPageCount * RowPageCount + RowHead + RowTextCount, (iPageCount + 1) * RowPageCount, row)

                        ' The first body row of the new page. The body runs to
                        ' base+RowHead+RowTextCount-1, so in the example above it covers rows 45
                        ' to 74.
                        PriceStartRow = iPageCount * RowPageCount + RowHead
                        .ClearArea(1, PriceStartRow, ColCount, PriceStartRow + RowTextCount - 1, curSheet, 1)
                        '1. 输出 人工 材料 机械单价分析  定额

                        For Each rR As DataRow In dtReportPrice.Rows


                            ' 如果去除定额根据是否取费基础
                            If Not showFeeBase AndAlso (rR.Item("unit") = "%" And Not rR.Item("price") Is DBNull.Value) Then
                                rR.Item("amount") = rR.Item("price")
                                rR.Item("price") = 0
                            End If

                            ' When both options are on, the two moves combine. For example, amount
                            ' 3 and price 12 first become 12 and 0, then are swapped to 0 and 12.
                            If ChangeOrder AndAlso (rR.Item("unit") = "%" And Not rR.Item("price") Is DBNull.Value) Then
                                Dim tmpValue As Object = rR.Item("amount")
                                rR.Item("amount") = rR.Item("price")
                                rR.Item("price") = tmpValue

                            End If

                            ' The formula type of the row's third column. Type "16" rows get no
                            ' line of their own; only their detail rows print, labelled with codes
                            ' taken from UserCode.
                            Dim calcItem As String = Bill.GetFormulaType(rR(2))

                            If calcItem <> "16" Then
                                ' Appends a page first if the write row has passed the body. False
                                ' copies the current page block.
                                ReportCommon_Temp.InsertCopy(cell, curSheet, iPageCount, PriceStartRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                ReportCommon_Temp.FillCellData(cell, curSheet, rR, PriceStartRow, ColCount, ColWidth, ColField)
                                PriceStartRow = PriceStartRow + 1

                            End If

                            '更换定额顺序，把编码拆成数组，一行一行的填充进去
                            Dim arrUserCode() As String = Nothing
                            ' Detail rows receive these space-separated codes by position. Rows
                            ' beyond the code count keep their own UserCode.
                            If calcItem = "16" Then
                                '更换定额编码的原因是：定额工料机  工料机调整时会多加一个定额行，为了不影响统计序号，所以要更换编码
                                arrUserCode = CStr(rR.Item("UserCode")).Split(" "c)
                            End If

                            Dim dv As DataView = dtFeeDs.DefaultView
                            ' Column 0 must match a fee treeid. If there is no match, Item(0)
                            ' throws and the outer handler reports the item.
                            dv.RowFilter = "treeid=" & rR.Item(0)
                            ' Replace-and-compare tests whether the calculation base contains
                            ' {价差}.
                            If Replace(CStr(dv.Item(0).Row.Item("calbase")), "{价差}", "") <> dv.Item(0).Row.Item("calbase") Then

                                ' Works on the row just written (PriceStartRow-1) and removes the
                                ' item price difference from its total. A zero result is then
                                ' hidden.
                                Dim newTotal As Decimal = .GetCellDouble(ToatlColNo, PriceStartRow - 1, curSheet) - Price0
                                .SetCellDouble(ToatlColNo, PriceStartRow - 1, curSheet, newTotal)

                                .SetCellHideZero(ToatlColNo, PriceStartRow - 1, curSheet, 1)

                                _glfy_price = 0

                                ' calcItem is placed in an IN list, so it may hold several
                                ' comma-separated sorts. Only type "16" rows print in this detail
                                ' branch.
                                If isDetail = 1 AndAlso calcItem <> "" Then
                                    dtGljDetail.DefaultView.RowFilter = "GljSort in (" & calcItem & ")"

                                    For rowIndex = 0 To dtGljDetail.DefaultView.Count - 1

                                        If calcItem = "16" Then
                                            If rowIndex < arrUserCode.Length Then
                                                dtGljDetail.DefaultView(rowIndex).Row.Item("UserCode") = arrUserCode(rowIndex)
                                            End If

                                            ReportCommon_Temp.InsertCopy(cell, curSheet, iPageCount, PriceStartRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                            FillCellData(cell, curSheet, dtGljDetail.DefaultView(rowIndex).Row, PriceStartRow, ColCount, ColWidth, ColField, priceID)

                                            PriceStartRow = PriceStartRow + 1
                                        End If

                                    Next

                                End If


                                ' Without detail mode, the half-split rations print under this fee
                                ' row and are numbered by rowShow.
                                If isDetail <> 1 Then
                                    If Not ContinuAcount Then
                                        _glfy_price = 0
                                    End If
                                    For rowIndex = 0 To dtRationHalfSplit.Rows.Count - 1


                                        InsertCopy(cell, curSheet, iPageCount, PriceStartRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                        FillCellData(cell, curSheet, dtRationHalfSplit.Rows(rowIndex), PriceStartRow, ColCount, ColWidth, ColField, priceID)

                                        If calcItem <> "16" Then
                                            _glfy_price = _glfy_price + 1

                                            ' Style 10 prints no number. Style 20 prints "1", 30
                                            ' prints "(1)", 40 prints "1)", and 50 takes labels
                                            ' from strNO.
                                            If rowShow <> 10 Then
                                                If rowShow = 20 Then
                                                    strTemp = _glfy_price.ToString
                                                    cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                                ElseIf rowShow = 30 Then
                                                    strTemp = "(" & _glfy_price.ToString & ")"
                                                    cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                                ElseIf rowShow = 40 Then
                                                    strTemp = _glfy_price.ToString & ")"
                                                    cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                                ElseIf rowShow = 50 Then
                                                    ' When the labels run out, strTemp keeps its
                                                    ' previous text. For example, labels "a b" over
                                                    ' three rows give a, b, b.
                                                    If UBound(strNO, 1) >= _glfy_price - 1 Then
                                                        strTemp = strNO(_glfy_price - 1)
                                                    End If
                                                    cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                                End If
                                            End If

                                        End If
                                        PriceStartRow = PriceStartRow + 1
                                    Next
                                End If


                            ElseIf rR.Item(2) = "电价差" Or rR.Item(2) = "不计费机械燃油价差" Or rR.Item(2) = "油料价差" Or rR.Item(2) = "其他价差" Then
                                ' The four named price-difference rows get the item price
                                ' difference written into the total of the row just written.
                                .SetCellDouble(ToatlColNo, PriceStartRow - 1, curSheet, Price0)

                            ElseIf calcItem <> "" Then

                                dtGljDetail.DefaultView.RowFilter = "GljSort in (" & calcItem & ")"

                                ' Both resets together mean numbering carries across fee rows only
                                ' when calcItem is "32" and continuous numbering is on.
                                If calcItem <> "32" Then
                                    _glfy_price = 0
                                End If


                                If Not ContinuAcount Then
                                    _glfy_price = 0
                                End If


                                For rowIndex = 0 To dtGljDetail.DefaultView.Count - 1
                                    ' This edits the detail table row itself, so later filters on
                                    ' the same table see zero price and amount and the unit 元.
                                    If beipin AndAlso (dtGljDetail.DefaultView(rowIndex).Row.Item("unit") = "%") Then
                                        dtGljDetail.DefaultView(rowIndex).Row.Item("price") = 0
                                        dtGljDetail.DefaultView(rowIndex).Row.Item("amount") = 0
                                        dtGljDetail.DefaultView(rowIndex).Row.Item("unit") = "元"
                                    End If


                                    '更换定额顺序
                                    If calcItem = "16" Then
                                        If rowIndex < arrUserCode.Length Then
                                            dtGljDetail.DefaultView(rowIndex).Row.Item("UserCode") = arrUserCode(rowIndex)
                                        End If
                                    End If
                                    InsertCopy(cell, curSheet, iPageCount, PriceStartRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                    FillCellData(cell, curSheet, dtGljDetail.DefaultView(rowIndex).Row, PriceStartRow, ColCount, ColWidth, ColField, priceID)
                                    If calcItem <> "16" Then
                                        _glfy_price = _glfy_price + 1

                                        If rowShow <> 10 Then
                                            If rowShow = 20 Then
                                                strTemp = _glfy_price.ToString
                                                cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                            ElseIf rowShow = 30 Then
                                                strTemp = "(" & _glfy_price.ToString & ")"
                                                cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                            ElseIf rowShow = 40 Then
                                                strTemp = _glfy_price.ToString & ")"
                                                cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                            ElseIf rowShow = 50 Then
                                                If UBound(strNO, 1) >= _glfy_price - 1 Then
                                                    strTemp = strNO(_glfy_price - 1)
                                                End If
                                                cell.SetCellString(1, PriceStartRow, curSheet, strTemp)
                                            End If
                                        End If
                                    End If
                                    PriceStartRow = PriceStartRow + 1
                                Next

                            End If

                        Next
                        ' Both flags off leaves the page as written.
                        If Not (Not logTotalEnd And Not logFeeEnd) Then
                            ' Totals only: the scan runs upward from the first footer row to the
                            ' body start. It takes the first total-style label in column 2, reads
                            ' its total, and clears that row. The value is rewritten on the last
                            ' body row as 合计. If no label is found, the value written is 0.
                            If logTotalEnd And Not logFeeEnd Then
                                Dim strPrice As Double = 0
                                For rowNo As Integer = iPageCount * RowPageCount + RowHead + RowTextCount To iPageCount * RowPageCount + RowHead Step -1
                                    If .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                        strPrice = .GetCellDouble(ToatlColNo, rowNo, curSheet)
                                        .ClearArea(0, rowNo, .GetCols(curSheet), rowNo, curSheet, 1)
                                        Exit For
                                    End If
                                Next
                                .SetCellDouble(ToatlColNo, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, strPrice)
                                .SetCellString(2, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, "合计")
                            ElseIf logTotalEnd And logFeeEnd Then
                                ' The body still has room, so the total goes on the second-to-last
                                ' body row and total divided by BoardWage goes on the last body
                                ' row. Any existing 单价 row is cleared first. For example, a total
                                ' of 5230 with BoardWage 100 gives 52.3.
                                If PriceStartRow <= iPageCount * RowPageCount + RowHead + RowTextCount - 1 Then
                                    Dim strPrice As Double = 0
                                    Dim priceEnd1 As Double
                                    For rowNo As Integer = iPageCount * RowPageCount + RowHead + RowTextCount - 1 To iPageCount * RowPageCount + RowHead Step -1
                                        If .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                            strPrice = .GetCellDouble(ToatlColNo, rowNo, curSheet)
                                            .ClearArea(0, rowNo, .GetCols(curSheet), rowNo, curSheet, 1)
                                            Exit For
                                        End If
                                    Next
                                    priceEnd1 = strPrice / BoardWage
                                    For rowNo As Integer = iPageCount * RowPageCount + RowHead + RowTextCount - 1 To iPageCount * RowPageCount + RowHead Step -1
                                        If .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("单价") Then
                                            .ClearArea(0, rowNo, .GetCols(curSheet), rowNo, curSheet, 1)
                                            Exit For
                                        End If
                                    Next
                                    .SetCellDouble(ToatlColNo, iPageCount * RowPageCount + RowHead + RowTextCount - 2, curSheet, strPrice)
                                    .SetCellString(2, iPageCount * RowPageCount + RowHead + RowTextCount - 2, curSheet, "合计")
                                    .SetCellDouble(ToatlColNo, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, priceEnd1)
                                    .SetCellString(2, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, "单价")

                                ElseIf PriceStartRow = iPageCount * RowPageCount + RowHead + RowTextCount Then
                                    Dim strPrice As Double = 0
                                    Dim priceEnd As Double
                                    For rowNo As Integer = iPageCount * RowPageCount + RowHead + RowTextCount To iPageCount * RowPageCount + RowHead Step -1
                                        If .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("安装工程单价") Then
                                            strPrice = .GetCellDouble(ToatlColNo, rowNo, curSheet)
                                            .ClearArea(0, rowNo, .GetCols(curSheet), rowNo, curSheet, 1)
                                            Exit For
                                        End If
                                    Next
                                    priceEnd = strPrice / BoardWage
                                    For rowNo As Integer = iPageCount * RowPageCount + RowHead + RowTextCount To iPageCount * RowPageCount + RowHead Step -1
                                        If .GetCellString(2, rowNo, curSheet).Replace(" ", "").Equals("单价") Then
                                            .ClearArea(0, rowNo, .GetCols(curSheet), rowNo, curSheet, 1)
                                            Exit For
                                        End If
                                    Next
                                    InsertCopy(cell, curSheet, iPageCount, PriceStartRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                    .SetCellDouble(ToatlColNo, iPageCount * RowPageCount + RowHead + RowTextCount - 2, curSheet, strPrice)
                                    .SetCellString(2, iPageCount * RowPageCount + RowHead + RowTextCount - 2, curSheet, "合计")
                                    .SetCellDouble(ToatlColNo, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, priceEnd)
                                    .SetCellString(2, iPageCount * RowPageCount + RowHead + RowTextCount - 1, curSheet, "单价")

                                End If
                            End If
                        End If

                        ' Moves past the last row written. The next item's -1 InsertCopy starts a
                        ' new page regardless.
                        PriceStartRow = PriceStartRow + 1
                    End If

                Next
            End With

        Catch ex As Exception
            ' Reports the item being processed when the error struck. Remaining items are not
            ' processed.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & If(dr Is Nothing, "", dr.Item("code") & "  " & dr.Item("name")) & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)


        Finally
        End Try
        ' Applies page setup for the pages created. When at least one page was appended, the
        ' template block at the top of sheet 0 is deleted.
        Dim sp As New SetPage()
        sp.setP(cell, iPageCount, RowPageCount)
        If iPageCount > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If
        WriteWorkSheet = True
        ' Closes the progress window on the normal path. The early return above closes it itself.
        pb.Close()
        pb = Nothing
        Exit Function
    End Function
#End Region

#Region "报表个性格式配置 "

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True

        End Get
    End Property

    ''' <summary>
    ''' Shows the options form preset from the saved string, using the same field positions
    ''' WriteWorkSheet parses, and saves the string the form leaves in st.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim ff As frmReportProjPrice1
        Dim strOption As String, st As Integer
        Dim str() As String


        Dim b As Boolean
        Try
            ' If loading fails, strOption stays Nothing and the form opens with its own defaults.
            strOption = CStr(LoadOption())
        Catch
        End Try
        '创建窗体实例, 直接调用 ShowDialog 显示出窗体
        ff = New frmReportProjPrice1
        If strOption Is Nothing Then
        Else
            ' A short saved string throws at its first missing field. Controls for later fields
            ' keep the form defaults.
            Try

                str = strOption.Split("@"c)
                If str(0) = "1" Then
                    ff.CheckBox1.Checked = True
                Else
                    ff.CheckBox1.Checked = False
                End If

                If str(1) = "1" Then
                    ff.CheckBoxGlj.Checked = True
                End If

                If str(2) = "10" Then
                    ff.btn1.Checked = True
                ElseIf str(2) = "20" Then
                    ff.btn2.Checked = True
                ElseIf str(2) = "30" Then
                    ff.btn3.Checked = True
                ElseIf str(2) = "40" Then
                    ff.btn4.Checked = True
                ElseIf str(2) = "50" Then
                    ff.btn5.Checked = True
                    ' The label text is loaded only for style 50, matching WriteWorkSheet, which
                    ' splits labels only for that style.
                    ff.TextBoxSplit.Text = str(3)
                End If

                If str(4) = "1" Then
                    ff.checkGljDetail.Checked = True
                End If

                If str(5) = "1" Then
                    ff.CheckNotShowFeeBase.Checked = True
                End If

                If str(6) = "1" Then '更换定额顺序
                    ff.CheckBoxChange.Checked = True
                End If

                If str(7) = "1" Then  '使用连续帐页
                    ff.CheckBoxContinues.Checked = True
                End If
                If str.Length >= 10 Then
                    If str(8) = "1" Then   '是否在总计下面添加百分比：Total
                        ff.CkbTotalEnd.Checked = True
                    Else
                        ff.CkbTotalEnd.Checked = False
                    End If

                    If str(9) = "1" Then   '是否在价差下面添加百分比：priceEnd
                        ff.CkbPriceEnd.Checked = True
                    Else
                        ff.CkbPriceEnd.Checked = False

                    End If
                End If

            Catch
            End Try
        End If

        ff.ShowDialog()

        ' Saves the form's option string and reports True.
        If ff.st Is Nothing OrElse (Not ff.st.Equals(st)) Then
            SaveOption(ff.st)
            Return True
        End If
        ff = Nothing

        Return b

    End Function

#End Region
    '检查和插入行,插入行数时先检查有没有插入，插入后按行连接
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, _
                                   ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, _
                                   ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)

        Try
            With cell
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 _
                 Or curRow = -1 Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)

                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)

                    End If
                    .ReDraw()
                    Try
                        ' Inserting at the sheet's row count appends the new block at the end.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try
                    ' The page break goes at the first row of the block just added, so each block
                    ' prints on its own page.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)

                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin


                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With

        Catch ee As Exception
        End Try


    End Function

    ''' <summary>
    ''' Replaces placeholders in the header and footer rows of one page. It scans columns 1 to one
    ''' less than the column count. Only the first {…} token in each cell is handled, and a cell is
    ''' written back only when its text changed. Errors are swallowed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.[Module].ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
                                                     ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                                     ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try

            With cell
                Dim rowBg As Integer
                Dim colInd As Integer
                Dim strValue As String
                Dim strValue_old As String
                Dim strField As String
                Dim strcode As String
                Dim sqls As String
                For rowBg = RowHeadBegin To RowBottonEnd
                    ' Jumping from the row after the header to the footer start leaves body rows
                    ' untouched. For example, header 41–45 and footer 75–80 scan rows 41–45 and
                    ' then 75–80.
                    If rowBg = RowHeadEnd + 1 Then
                        rowBg = RowBottonBegin
                    End If
                    For colInd = 1 To .GetCols(curSheet) - 1
                        strValue = .GetCellString(colInd, rowBg, curSheet) & ""

                        strValue_old = strValue

                        ' InStr is 1-based and Substring is 0-based, hence the -1. For example, in
                        ' "No.{DECODE}" the braces sit at 4 and 11, giving Substring(3, 8) =
                        ' "{DECODE}".
                        If InStr(strValue, "{") > 0 And InStr(strValue, "}") > 0 And InStr(strValue, "{") < InStr(strValue, "}") Then
                            '报表取值
                            strField = strValue.Substring(InStr(strValue, "{") - 1, InStr(strValue, "}") - InStr(strValue, "{") + 1)
                            If strField.ToUpper = "{deunit}".ToUpper Then
                                ' Matches regardless of case. The token without its braces names
                                ' the dtRow column whose value replaces it.
                                strValue = Replace(strValue, strField, dtRow(strField.Substring(1, strField.Length - 2)))
                            ElseIf strField.ToUpper = "{DECODE}" Then
                                Dim dtDecode As DataTable
                                Dim drDecode As DataRow
                                Dim strDecode As String = ""
                                sqls = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqls).Tables(0)
                                For Each drDecode In dtDecode.Rows

                                    strcode = Trim(drDecode(0))
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters. "AB1234" becomes "1234", "ABC12"
                                    ' becomes "C12", and "AB" stays as it is.
                                    If strcode.Length > 2 Then
                                        If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                            strcode = Right(strcode, strcode.Length - 1)
                                            If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                                strcode = Right(strcode, strcode.Length - 1)
                                            End If
                                        End If
                                    End If

                                    strDecode = strDecode & "," & strcode
                                Next
                                If strDecode.Length > 0 Then
                                    ' Removes the leading comma added before the first code.
                                    strDecode = Right(strDecode, strDecode.Length - 1)
                                End If
                                strValue = Replace(strValue, strField, strDecode)
                            ElseIf strField = "{DECODEANDNUM}" Then
                                Dim dtDecode As DataTable
                                Dim drDecode As DataRow
                                Dim strDecodeAndNum As String = ""
                                sqls = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqls).Tables(0)
                                For Each drDecode In dtDecode.Rows
                                    strcode = Trim(drDecode(0))
                                    If strcode.Length > 2 Then
                                        If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                            strcode = Right(strcode, strcode.Length - 1)
                                            If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                                strcode = Right(strcode, strcode.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each entry is code*amount, for example "1234*2.5". Val turns
                                    ' a blank amount into 0.
                                    strDecodeAndNum = strDecodeAndNum & "," & strcode & "*" & Val(Trim(drDecode(1) & ""))
                                Next
                                If strDecodeAndNum.Length > 0 Then
                                    strDecodeAndNum = Right(strDecodeAndNum, strDecodeAndNum.Length - 1)
                                End If

                                strValue = Replace(strValue, strField, strDecodeAndNum)
                            ElseIf InStr(strField, "{主材}") > 0 Then
                                strValue = Replace(strValue, strField, strZC)
                            ElseIf InStr(strField, "{主材/单位}") > 0 Then
                                strValue = Replace(strValue, strField, strZcUnit)
                            ElseIf InStr(strField, "{业主供材}") > 0 Then
                                strValue = Replace(strValue, strField, strYZGC)
                            ElseIf InStr(strField, "{业主供材/单位}") > 0 Then
                                strValue = Replace(strValue, strField, strYzgcUnit)
                            End If

                        End If
                        If strValue_old <> strValue Then
                            .SetCellString(colInd, rowBg, curSheet, strValue)
                        End If
                    Next
                Next
            End With

        Catch ex As Exception

        End Try
    End Function


    '填充单元格数据
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim sFiledName As String, strTmp As String
        Dim decTmp As Decimal
        Dim sqlMemo As String
        Try
            With cell
                For i As Integer = 1 To ColCount
                    Try
                        ' Tags of two characters or fewer, such as "[]", are skipped.
                        If strFiled(i).Length > 2 Then

                            sFiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)

                            '备注特殊处理
                            If sFiledName = "memo" Then
                                If dtMemo Is Nothing Then
                                    ' Takes memo text from ration details and maps each code to a
                                    ' name through the union of five price tables. Only non-blank
                                    ' memos are loaded, and only once per run.
                                    sqlMemo = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                              " , ProjPriceAndRation B , " & _
                                              "(select manualcode gljcode,name from PriceManual " & _
                                              " union select materialcode gljcode,name from priceMaterial " & _
                                              " union select machinecode gljcode,name from pricemachine " & _
                                              " union select assortcode gljcode,name from priceassort" & _
                                            " union select Pricecode gljcode,name from ProjSemiPrice) as C" & _
                                              " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"

                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlMemo).Tables(0)
                                End If

                                ' Matches by price id and row name with apostrophes doubled. For
                                ' example, a name with one quote yields name='O''x'.
                                dtMemo.DefaultView.RowFilter = ("priceid = (" & PriceID) & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"

                                If dtMemo.DefaultView.Count >= 1 Then
                                    ' Only the first matching memo is shown.
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If

                            ElseIf DtRow(sFiledName) Is DBNull.Value = False Then
                                ' usercode is always written as text, so numeric-looking codes
                                ' keep their exact form.
                                If sFiledName = "usercode" Then
                                    strTmp = DtRow(sFiledName)

                                    .SetCellString(i, curRow, curSheet, strTmp)
                                ElseIf IsNumeric(DtRow(sFiledName)) Then
                                    decTmp = DtRow(sFiledName)
                                    ' Zero values are not written and leave the cell blank.
                                    If decTmp <> 0 Then
                                        .SetCellDouble(i, curRow, curSheet, decTmp)
                                    End If
                                Else
                                    strTmp = DtRow(sFiledName)
                                    .SetCellString(i, curRow, curSheet, strTmp)

                                End If
                            End If
                        End If
                    Catch
                    End Try
                Next
            End With

        Catch exp As Exception
            MessageBox.Show("出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + exp.Message)
        End Try

    End Function

End Class
