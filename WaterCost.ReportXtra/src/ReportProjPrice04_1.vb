' Builds a unit-price analysis worksheet in a Cell grid control: one page block per price item,
' listing its fee lines and their detail rows, followed by a two-column list of main materials.
' WriteWorkSheet reads two saved option strings, one split on "@" from LoadOption and one split on
' "%@*" from GeteOptionAddPar. It runs PR_Report_ProjPrice for the item list and, for each item to
' print, starts a new copy of the template page, fills header and footer placeholders, writes the
' fee and detail rows, then the material list. InsertCopy appends another page block whenever the
' write row passes the body area of the current one, so every row number is an offset from
' iPageCount * RowPageCount. SetReportFormat edits and saves both option strings through dialogs,
' and the dtMemo field caches the memo lookup that FillCellData uses during one run.
Imports WaterCost.Module

''' <summary>
''' Report class whose page layout comes from the template sheet; the base class supplies _item and
''' the option load and save calls used below.
''' </summary>
Public Class ReportProjPrice04_1
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B05-1、表尾增加主材列表"

        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(单列主材1).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Caption written into both header cells of the main-material list; set from the saved "%@*"
    ''' option string or from its dialog, in both WriteWorkSheet and SetReportFormat.
    ''' </summary>
    Dim mainMaterialMemo As String
    ''' <summary>
    ''' Memo lookup table shared by FillCellData across all items of one run; cleared at the start
    ''' of WriteWorkSheet and loaded on first use of a "memo" column.
    ''' </summary>
    Dim dtMemo As DataTable
    ''' <summary>
    ''' Returns True from both of its Return statements: the normal end and the stop on an item
    ''' without a fee method. Errors raised before the inner Try, such as a failing query or an
    ''' empty ItemSetup table, leave the method as exceptions.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
            ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim SQLStr As String
        Dim dtMain1 As DataTable
        Dim dtMain2 As DataTable
        Dim dtMain3 As DataTable
        Dim dr As DataRow
        Dim addStr As String = ""
        ' Labels for numbering style 50, split on spaces from option field 3; filled only when
        ' field 2 is exactly "50".
        Dim TZYsUser() As String '调增用
        Dim iType As Integer
        Dim BoolGLj As Boolean = False
        Dim IsNOTBase As Boolean = True
        Dim bUseMoneyUnit As Boolean = False
        Dim IsNotShowMemo As Boolean
        Dim i As Integer
        Dim YSAType As Integer = 0
        Dim YS As Integer
        Dim iPageCount As Integer
        Dim RowPageCount As Integer
        Dim addflag As Boolean
        dtMemo = Nothing
        ' Fields of the "@" option string by position: 0 YSAType, 1 BoolGLj, 2 numbering style, 3
        ' space-separated labels, 4 YS, 5 IsNOTBase (a "1" clears it), 6 bUseMoneyUnit. For
        ' example "0@1@30@@0@1@0" gives BoolGLj True, style 30, YS 0 and IsNOTBase False.
        Dim SaveStr As String = CStr(LoadOption())
        ' A missing or non-numeric field raises an exception that stops parsing there; settings
        ' already read stay, and the rest keep the defaults above. With iType left at 0, no
        ' numbering case below matches and the first column is left as filled.
        Try
            Dim addStrs() As String = SaveStr.Split("@"c)
            If addStrs(0) = "1" Then
                YSAType = 1
            End If
            If addStrs(1) = "1" Then
                BoolGLj = True
            End If
            iType = CType(Int(addStrs(2)), Integer)
            If addStrs(2) = "50" Then ' HTml分隔
                TZYsUser = addStrs(3).Split(" "c)
            End If
            YS = CType(Int(addStrs(4)), Integer)
            If addStrs(5) = "1" Then
                IsNOTBase = False
            End If
            If addStrs(6) = "1" Then
                bUseMoneyUnit = True
            End If

        Catch ex As Exception

        End Try
        Dim sortSelect As Integer
        Dim sortValue As Integer
        ' A batch run shows no dialog, so sortValue stays 0 and sortSelect is 0.
        If ReportIsBatchCreate Then '判断是否是批量打印报表
            sortSelect = 0 '10按分部分项表格顺序,0按标准定额顺序
        Else
            Dim f As New frmTableSortSel
            With f
                .SQLCON = _item.Connection
                .ShowDialog()
                sortSelect = .lX
                sortValue = .iD
            End With
            f.Close()
        End If

        ' Item rows come back in the chosen order; the same priceid can occur on several rows,
        ' which the loop below handles according to YSAType.
        SQLStr = " exec PR_Report_ProjPrice  " & YSAType & ", " & sortSelect & "," & sortValue & " "
        dtMain1 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SQLStr).Tables(0)
        ' Template list of every main material, priced from limitprice unless that is 0, with
        ' Amount and total set to zero; each item gets its own copy further down.
        dtMain2 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, " & _
            "case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo" & _
            " from pricematerial where isMainMaterial=1 order by Memo").Tables(0)
        ' Filled per item before the header is written, so header and footer placeholders can use
        ' them.
        dtMain1.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtMain1.Columns.Add(New DataColumn("SortCode", GetType(String)))
        ' Progress window; it is closed before every return.
        Dim frm As New frmReportPB
        frm.Show()
        Dim IsRowTextExcedc As Integer = 1
        ' Header and footer filling reads the first ItemSetup row, so that table must hold at
        ' least one row.
        Dim drItem As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Try
            Dim cel As AxCELL50Lib.AxCell = cell
            Dim currSheetindex As Integer = beginSheetIndex
            Dim DigitStr() As String
            Dim ColCount As Integer
            Dim RowTextCount As Integer
            Dim RowHeadBottomCount As Integer
            Dim GLJChangeOrderIdex() As Integer '定位换行开始的列
            ' Reads the page geometry from the template: RowPageCount rows per block, header rows
            ' 1 to RowTextCount, body rows starting at RowTextCount for RowHeadBottomCount rows,
            ' and footer rows after them. With 40, 5 and 30, block 0 has body rows 5 to 34 and
            ' footer rows 35 to 40.
            ReportCommon.ReportGetTableProperty(cell, currSheetindex, RowPageCount, RowHeadBottomCount, ColCount, RowTextCount, _
                                                DigitStr, GLJChangeOrderIdex, True)
            '设置工料机数字格式
            ReportCommon.ReportSetcolumNumdig(_item, cell, currSheetindex, DigitStr, RowTextCount, RowHeadBottomCount, ColCount)

            ' The progress maximum is the number of rows in the item list, so skipped rows still
            ' advance it.
            frm.setPB(dtMain1.Rows.Count, 0, ReportName)
            ' Price IDs already printed; it only matters when YSAType is 0.
            Dim Price As New ArrayList
            Dim PrintPriceID As Boolean = True
            mainMaterialMemo = ""
            Dim bool01 As Boolean = True
            Dim bOtherRow As Boolean = False
            ' Fields of the "%@*" option string: 0 caption, 1 addflag, 2 bOtherRow, 3 bool01 (only
            ' materials the item uses), 4 IsNotShowMemo. For example "Main%@*0%@*1%@*1%@*0".
            Dim mainMaterialAddItem As String = GeteOptionAddPar()
            Dim splitstr() As String
            Dim splitstr01 As String = "%@*"
            splitstr = Split(mainMaterialAddItem, splitstr01)
            ' With fewer than five fields the dialog is shown once and its answers are saved, so
            ' later runs, batch runs included, read them without asking.
            If splitstr.Length < 5 Then
                Dim retOption As String = ""
                Dim tfrm As New frmPriceZCSetup
                With tfrm
                    .ShowDialog()
                    mainMaterialMemo = .TextBox1.Text
                    addflag = .CheckBox1.Checked
                    bOtherRow = .CkbOtherRow.Checked
                    bool01 = .CkbOnlyUsed.Checked
                    IsNotShowMemo = .CheckMemo.Checked
                End With
                tfrm.Close()
                ' Rebuilt in the same field order that the Else branch parses; a caption
                ' containing "%@*" would split into extra fields on the next read and shift the
                ' flags.
                retOption = mainMaterialMemo
                If addflag Then
                    retOption = retOption & splitstr01 & "1"
                Else
                    retOption = retOption & splitstr01 & "0"
                End If
                If bOtherRow Then
                    retOption = retOption & splitstr01 & "1"
                Else
                    retOption = retOption & splitstr01 & "0"
                End If
                If bool01 Then
                    retOption = retOption & splitstr01 & "1"
                Else
                    retOption = retOption & splitstr01 & "0"
                End If
                If IsNotShowMemo Then
                    retOption = retOption & splitstr01 & "1"
                Else
                    retOption = retOption & splitstr01 & "0"
                End If
                Call SaveOptionAddPar(retOption)
            Else
                mainMaterialMemo = splitstr(0)
                If splitstr(1) = "1" Then
                    addflag = True
                Else
                    addflag = False
                End If
                If splitstr(2) = "1" Then
                    bOtherRow = True
                Else
                    bOtherRow = False
                End If
                If splitstr(3) = "1" Then
                    bool01 = True
                Else
                    bool01 = False
                End If
                If splitstr(4) = "1" Then
                    IsNotShowMemo = True
                Else
                    IsNotShowMemo = False
                End If

            End If

            ' One pass per item row; a page block is written only when PrintPriceID is True.
            For Each dr In dtMain1.Rows
                ' A True result ends the loop; the page setup after the Try still runs on the
                ' blocks already written.
                If frm.PBAdd(1) Then
                    Exit For
                End If
                Dim PriceID As Integer = dr("priceid")
                ' With YSAType 0 only the first row for each priceid is printed, and repeats are
                ' skipped. With YSAType 1 every row gets its own block. SortName and SortCode are
                ' filled in either case.
                If YSAType = 0 Then
                    If Price.Contains(PriceID) Then
                        PrintPriceID = False
                    Else
                        Price.Add(PriceID)
                        PrintPriceID = True
                    End If
                Else
                    PrintPriceID = True
                End If
                Dim tempName As String = ""
                Dim tempCode As String = ""
                Dim sortId As Object = dr("SortID")
                ' Looks up the sort row that links this price to the row's SortID; unless exactly
                ' one row comes back, both names stay empty.
                Dim Sql As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C " & _
                                                " where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0}" & _
                                                " and b.sortid=" & sortId & " order by B.sortid ", PriceID)
                Dim dtsort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Sql).Tables(0)
                If dtsort.Rows.Count = 1 Then
                    tempName = dtsort.Rows(0)("SortName")
                    tempCode = dtsort.Rows(0)("SortCode")
                End If

                dr("SortName") = tempName
                dr("SortCode") = tempCode
                If PrintPriceID Then
                    Dim i的 As Int32 = 0
                    Dim FeeSortID As Integer = dr("FeesortId") '更换取费方式
                    ' Stops the whole report here: the blocks already built stay on the sheet, but
                    ' the page setup and template removal at the end do not run.
                    If FeeSortID < 0 Then ' 这里进行限制，没有选择正确的取费方式，同时执行不完数据。
                        MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", _
                                            "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        frm.Close()
                        frm = Nothing
                        Return True
                    End If
                    ' GetReportPriceFee fills dtPriceInfo with the item's fee lines and
                    ' dtPriceGLJInfo with the detail rows they draw on.
                    Dim ProjFeeClass As WaterCost.Module.ProjFee = WaterCost.Module.ProjFee.GetProjFee(_item.Connection, FeeSortID)

                    Dim dtPriceInfo As DataTable
                    Dim dtPriceGLJInfo As DataTable
                    ProjFeeClass.GetReportPriceFee(PriceID, dtPriceInfo, dtPriceGLJInfo, Nothing)

                    ' Passing -1 with newPrice True always appends a fresh copy of the template
                    ' rows 1 to RowPageCount and advances iPageCount. Block 0 therefore stays the
                    ' template, and the first item is written in block 1.
                    ReportCommon.InsertCopy(cell, currSheetindex, iPageCount, -1, RowPageCount, _
                        RowHeadBottomCount, RowTextCount, ColCount, True)

                    ' The three fill passes work on the same header rows (page base + 1 to +
                    ' RowTextCount) and footer rows (base + RowTextCount + RowHeadBottomCount to
                    ' the block end). ReportFillHeadBottonOther handles the {deunit}, {DECODE} and
                    ' {DECODEANDNUM} tokens.
                    ReportCommon.ReportFillHeadBotton_20121119(_item, cell, currSheetindex, dr, _
                        iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, _
                        iPageCount * RowPageCount + RowTextCount + RowHeadBottomCount, _
                        (iPageCount + 1) * RowPageCount, YSAType)

                    ReportFillHeadBottonOther(_item, cell, currSheetindex, dr, _
                        iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, _
                        iPageCount * RowPageCount + RowTextCount + RowHeadBottomCount, _
                        (iPageCount + 1) * RowPageCount)

                    ReportCommon.ReportFillHeadBotton(_item, cell, currSheetindex, dr, _
                        iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowTextCount, _
                        iPageCount * RowPageCount + RowTextCount + RowHeadBottomCount, _
                        (iPageCount + 1) * RowPageCount, drItem)
                    ' First body row of the block; every write below advances it, and InsertCopy
                    ' may move it into a later block.
                    Dim currpriceIDRow As Integer = iPageCount * RowPageCount + RowTextCount

                    ' Removes the body contents copied from the template before any line is
                    ' written.
                    cel.ClearArea(1, currpriceIDRow, ColCount, currpriceIDRow + RowHeadBottomCount - 1, _
                                  currSheetindex, 1)

                    For Each drItemGLJ As DataRow In dtPriceInfo.Rows
                        ' The three adjustments run in order on the same row. A "%" row with price
                        ' 12 and amount 3 becomes amount 12 and price 0 under IsNOTBase False;
                        ' bUseMoneyUnit then swaps it back to amount 0 and price 12; BoolGLj
                        ' finally moves price into amount for every row.
                        If IsNOTBase = False AndAlso (drItemGLJ("unit") = "%" _
                                And drItemGLJ("price") IsNot DBNull.Value) Then
                            drItemGLJ("amount") = drItemGLJ("price")
                            drItemGLJ("price") = 0
                        End If
                        If bUseMoneyUnit AndAlso (drItemGLJ("unit") = "%" And drItemGLJ("price") IsNot DBNull.Value) Then
                            Dim col23 As Object = drItemGLJ("amount")
                            drItemGLJ("amount") = drItemGLJ("price")
                            drItemGLJ("price") = col23

                        End If
                        If BoolGLj Then
                            drItemGLJ("amount") = drItemGLJ("price")
                            drItemGLJ("price") = 0
                        End If
                        ' The formula type for the fee line's third column chooses the detail
                        ' rows: "16" is a special case, an empty value means no detail, and any
                        ' other value is a comma list used in an "in" filter. For example "1,3"
                        ' gives GljSort in (1,3).
                        Dim FormulaType As String = ProjFeeClass.GetFormulaType(drItemGLJ(2))
                        ' InsertCopy is called before each write so that the row is inside the
                        ' current block. If it is not, the current block, with its filled header
                        ' and footer, is copied as a continuation page and the write moves into
                        ' the new body.
                        If FormulaType <> "16" Then
                            ReportCommon.InsertCopy(cell, currSheetindex, iPageCount, currpriceIDRow, RowPageCount, _
                                RowHeadBottomCount, RowTextCount, ColCount, False)
                            ' The fee line goes through the shared ReportCommon writer; detail
                            ' rows further down use this class's FillCellData, which can also fill
                            ' the memo column.
                            ReportCommon.FillCellData(cell, currSheetindex, drItemGLJ, currpriceIDRow, ColCount, DigitStr, GLJChangeOrderIdex)
                            cel.MergeCells(2, currpriceIDRow, 3, currpriceIDRow)
                            currpriceIDRow += 1
                        End If
                        Dim strTemp() As String = Nothing
                        ' For type "16", the fee line's UserCode holds space-separated labels
                        ' given to its detail rows by position. "A B" over three detail rows
                        ' relabels the first two and leaves the third unchanged.
                        If FormulaType = "16" Then
                            strTemp = CStr(drItemGLJ.Item("UserCode")).Split(" "c)
                        End If

                        ' With YS = 1 only type "16" lines get detail rows; all other fee lines
                        ' are written without detail.
                        If YS = 1 AndAlso FormulaType <> "" Then
                            ' The shared DefaultView filter is reset for each fee line, so index i
                            ' always refers to this line's detail rows.
                            dtPriceGLJInfo.DefaultView.RowFilter = "GljSort in (" & FormulaType & ")"

                            For i = 0 To dtPriceGLJInfo.DefaultView.Count - 1

                                If FormulaType = "16" Then
                                    If i < strTemp.Length Then
                                        dtPriceGLJInfo.DefaultView(i).Row("UserCode") = strTemp(i)
                                    End If
                                    ReportCommon.InsertCopy(cell, currSheetindex, iPageCount, currpriceIDRow, RowPageCount, _
                                        RowHeadBottomCount, RowTextCount, ColCount, False)
                                    ' This unqualified call reaches this class's FillCellData,
                                    ' which receives PriceID for the memo lookup.
                                    FillCellData(cell, currSheetindex, dtPriceGLJInfo.DefaultView(i).Row, currpriceIDRow, ColCount, DigitStr, GLJChangeOrderIdex, PriceID)
                                    currpriceIDRow += 1
                                End If

                            Next
                        End If
                        If YS <> 1 AndAlso FormulaType <> "" Then
                            dtPriceGLJInfo.DefaultView.RowFilter = "GljSort in (" & FormulaType & ")"
                            ' The numbering counter restarts for each fee line unless BoolGLj is
                            ' set. With BoolGLj, a line with three detail rows numbers them 1 to
                            ' 3, and the next line continues at 4 across the whole item.
                            If BoolGLj = False Then
                                i的 = 0
                            End If
                            For i = 0 To dtPriceGLJInfo.DefaultView.Count - 1
                                ' Changes the detail row inside dtPriceGLJInfo itself, so a later
                                ' fee line that filters the same row sees it already zeroed with
                                ' its unit changed.
                                If IsNOTBase = False AndAlso dtPriceGLJInfo.DefaultView.Item(i).Row("unit") = "%" Then
                                    dtPriceGLJInfo.DefaultView(i).Row("price") = 0
                                    dtPriceGLJInfo.DefaultView(i).Row("amount") = 0
                                    dtPriceGLJInfo.DefaultView(i).Row("unit") = "元"
                                End If
                                If FormulaType = "16" Then
                                    If i < strTemp.Length Then
                                        dtPriceGLJInfo.DefaultView(i).Row("UserCode") = strTemp(i)
                                    End If
                                End If
                                InsertCopy(cell, currSheetindex, iPageCount, currpriceIDRow, RowPageCount, _
                                    RowHeadBottomCount, RowTextCount, ColCount, False)
                                FillCellData(cell, currSheetindex, dtPriceGLJInfo.DefaultView(i).Row, currpriceIDRow, ColCount, DigitStr, GLJChangeOrderIdex, PriceID)
                                cel.MergeCells(2, currpriceIDRow, 3, currpriceIDRow)

                                ' Type "16" rows keep the labels set above and take no number;
                                ' other rows overwrite column 1 in the chosen style. For example
                                ' style 30 writes "(1)", "(2)" and so on.
                                If FormulaType <> "16" Then
                                    i的 = i的 + 1
                                    Select Case iType
                                        Case 10 ' 不调整
                                        Case 20 ' 1,2,3......
                                            addStr = i的.ToString
                                            cell.SetCellString(1, currpriceIDRow, currSheetindex, addStr)

                                        Case 30 '(1),(2),(3)........
                                            addStr = "(" & i的.ToString & ")"
                                            cell.SetCellString(1, currpriceIDRow, currSheetindex, addStr)
                                        Case 40 '1),2),3).......
                                            addStr = i的.ToString & ")"
                                            cell.SetCellString(1, currpriceIDRow, currSheetindex, addStr)

                                        Case 50 'html 分行1
                                            ' Past the end of the label list, addStr keeps the
                                            ' last label written. With labels "a b", the third row
                                            ' also shows "b".
                                            If UBound(TZYsUser, 1) >= i的 - 1 Then
                                                addStr = TZYsUser(i的 - 1)
                                            End If
                                            cell.SetCellString(1, currpriceIDRow, currSheetindex, addStr)


                                    End Select
                                End If
                                currpriceIDRow += 1

                            Next
                        End If
                    Next
                    ' Main materials used by this item, read through a query kept in the Resource
                    ' table and formatted with the price id and 1.
                    SQLStr = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), PriceID, 1)
                    Dim dtPriceGLJ2 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SQLStr).Tables(0)
                    ' A fresh copy for each item, so amounts matched for one item never carry over
                    ' to the next.
                    dtMain3 = dtMain2.Copy
                    Dim dtMain31 As DataTable
                    dtMain31 = dtPriceGLJ2

                    ' With bool01 False every main material is listed. Amount is copied from the
                    ' item's rows with the same Name, where the last match wins. Unmatched
                    ' materials keep 0, which leaves their quantity cell blank below.
                    If Not bool01 Then
                        Dim n As Integer
                        For n = 0 To dtMain3.Rows.Count - 1
                            Dim j As Integer
                            For j = 0 To dtPriceGLJ2.Rows.Count - 1
                                If dtPriceGLJ2.Rows(j)("Name") = dtMain3.Rows(n)("Name") Then
                                    dtMain3.Rows(n)("Amount") = dtPriceGLJ2.Rows(j)("Amount")
                                End If
                            Next
                        Next
                        dtMain31 = dtMain3
                    End If

                    ' Header row of the two-column list: name caption, unit and quantity in
                    ' columns 1 to 4 and again in columns 5 to 8, at twice the current row height.
                    ' It is written on sheet 0.
                    If dtMain31.Rows.Count > 0 Then
                        ReportCommon.InsertCopy(cell, currSheetindex, iPageCount, currpriceIDRow, RowPageCount, _
                       RowHeadBottomCount, RowTextCount, ColCount, False)
                        cel.MergeCells(1, currpriceIDRow, 2, currpriceIDRow)
                        cel.SetCellString(1, currpriceIDRow, 0, mainMaterialMemo)
                        cel.SetCellTextStyle(1, currpriceIDRow, 0, 2)
                        cel.SetCellString(3, currpriceIDRow, 0, "单位")
                        cel.SetCellString(4, currpriceIDRow, 0, "数量")
                        cel.MergeCells(5, currpriceIDRow, 6, currpriceIDRow)
                        cel.SetCellString(5, currpriceIDRow, 0, mainMaterialMemo)
                        cel.SetCellTextStyle(5, currpriceIDRow, 0, 2)
                        cel.SetCellString(7, currpriceIDRow, 0, "单位")
                        cel.SetCellString(8, currpriceIDRow, 0, "数量")
                        cel.SetRowHeight(0, 2 * cel.GetRowHeight(0, currpriceIDRow, 0), currpriceIDRow, 0)


                        cel.SetCellAlign(3, currpriceIDRow, 0, 36)
                        cel.SetCellAlign(4, currpriceIDRow, 0, 36)
                        cel.SetCellAlign(5, currpriceIDRow, 0, 36)
                        cel.SetCellAlign(6, currpriceIDRow, 0, 36)
                        cel.SetCellAlign(7, currpriceIDRow, 0, 36)
                        cel.SetCellAlign(8, currpriceIDRow, 0, 36)

                        currpriceIDRow += 1
                    End If

                    ' Odd entries (1st, 3rd, and so on) take a new row on the left half, columns 1
                    ' to 4; even entries fill the right half, columns 5 to 8, of the same row, and
                    ' only then does the row advance. For three materials: row r holds 1 and 2,
                    ' row r+1 holds 3, and currpriceIDRow ends on r+1.
                    Dim m_TZCount As Integer = 0
                    Dim m_TZCount01 As Integer = 0
                    Dim m_TZCount02 As Integer
                    m_TZCount02 = currpriceIDRow + 1
                    Dim row As Integer
                    ' Pre-merges name columns 1 to 2 and 5 to 6 for the rest of the current
                    ' block's body. Rows on continuation blocks were unmerged by InsertCopy and
                    ' are merged one by one below.
                    For row = currpriceIDRow + 1 To iPageCount * RowPageCount + RowTextCount + RowHeadBottomCount - 1
                        cel.MergeCells(1, row, 2, row)
                        cel.MergeCells(5, row, 6, row)
                    Next
                    For row = 0 To dtMain31.Rows.Count - 1
                        m_TZCount01 = m_TZCount01 + 1
                        If m_TZCount01 Mod 2 = 1 Then
                            InsertCopy(cell, currSheetindex, iPageCount, currpriceIDRow, RowPageCount, _
                                RowHeadBottomCount, RowTextCount, ColCount, False)
                        End If
                        If m_TZCount01 Mod 2 = 0 Then
                            cel.SetCellString(5, currpriceIDRow, 0, dtMain31.Rows(row)("name") & "")
                            cel.SetCellString(7, currpriceIDRow, 0, dtMain31.Rows(row)("unit") & "")
                            ' A zero amount leaves the quantity cell empty.
                            If dtMain31.Rows(row)("amount") <> 0 Then
                                cel.SetCellString(8, currpriceIDRow, 0, dtMain31.Rows(row)("amount") & "")
                            End If
                            cel.SetCellAlign(5, currpriceIDRow, 0, 33)
                            cel.SetCellAlign(7, currpriceIDRow, 0, 36)
                            cel.SetCellAlign(8, currpriceIDRow, 0, 34)
                            cel.MergeCells(5, currpriceIDRow, 6, currpriceIDRow)
                        ElseIf m_TZCount01 Mod 2 = 1 Then
                            cel.SetCellString(1, currpriceIDRow, 0, dtMain31.Rows(row)("name") & "")
                            cel.SetCellString(3, currpriceIDRow, 0, dtMain31.Rows(row)("unit") & "")
                            If dtMain31.Rows(row)("amount") <> 0 Then
                                cel.SetCellString(4, currpriceIDRow, 0, dtMain31.Rows(row)("amount") & "")
                            End If
                            cel.SetCellAlign(1, currpriceIDRow, 0, 33)
                            cel.SetCellAlign(3, currpriceIDRow, 0, 36)
                            cel.SetCellAlign(4, currpriceIDRow, 0, 34)
                            cel.MergeCells(1, currpriceIDRow, 2, currpriceIDRow)
                        End If
                        ' With bOtherRow, column 1 is overwritten with the 1-based entry number in
                        ' place of the left name. When addflag is also off, columns 5 to 7 are
                        ' merged and take the entry's Memo, replacing what the right half held.
                        If bOtherRow Then
                            cel.SetCellString(1, currpriceIDRow, 0, 1 + row)
                            If Not addflag Then
                                cel.MergeCells(5, currpriceIDRow, 7, currpriceIDRow)
                                cel.SetCellString(5, currpriceIDRow, 0, dtMain31.Rows(row)("Memo") & "")
                                cel.SetCellAlign(5, currpriceIDRow, 0, 33)
                            End If

                        End If

                        m_TZCount = m_TZCount + 1
                        If m_TZCount01 Mod 2 = 0 Then
                            currpriceIDRow = currpriceIDRow + 1
                        End If
                    Next

                    ' Extends the 5 to 7 merge to the remaining body rows of the block where the
                    ' last entry ended.
                    For row = currpriceIDRow To iPageCount * RowPageCount + RowHeadBottomCount + RowTextCount - 1
                        If bOtherRow And Not addflag Then
                            cel.MergeCells(5, row, 7, row)
                        End If
                    Next
                    ' The next item starts a new block through InsertCopy with -1, so this row
                    ' value is not reused.
                    currpriceIDRow += 1

                End If
            Next
            cel = Nothing
        Catch ex As Exception
            ' Any error ends the loop at the current item, which dr still refers to once the loop
            ' has started. The page setup below still runs.
            If dr IsNot Nothing Then
                MessageBox.Show("单价生成错误，错误位置在清单项【" & dr("code") & "  " & dr("name") & "】！", _
                                                "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误！", _
                                                "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally

        End Try

' Reached after the item loop ends, finishes early or fails.
SetPageProp:
        Dim tempCon As SetPage = New WaterCost.ReportXtra.SetPage
        ' Page settings are applied with the final page count and block height.
        SetPage.setP(cell, iPageCount, RowPageCount)
        ' Removes block 0, the template every copy was taken from, so only generated blocks
        ' remain. With no block generated, the template is kept.
        If iPageCount > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If
        frm.Close()
        frm = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Always True, so the format settings below apply to this report.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the "@" option dialog, preset from the saved string, and then the main-material
    ''' dialog. The "%@*" string is saved on every call, and the "@" string only when the first
    ''' dialog produced a different value. The result is True only in that second case.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim AddfpList As String
        Try
            AddfpList = LoadOption()

        Catch
        End Try
        Dim frmprice As frmReportProjPrice
        frmprice = New frmReportProjPrice()
        With frmprice
            ' Maps the same field positions WriteWorkSheet reads onto the controls: fields 1, 4, 5
            ' and 6 can only turn their boxes on, field 3 is shown only with style 50, and fields
            ' 7 and 8 are read only when there are at least nine fields. A malformed string stops
            ' the mapping at the failing field.
            If AddfpList IsNot Nothing Then
                Try
                    Dim strs() As String = AddfpList.Split("@"c)
                    If strs(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If strs(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If
                    If strs(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf strs(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf strs(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf strs(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf strs(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = strs(3)
                    End If
                    If strs(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If strs(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If strs(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If strs.Length >= 9 Then
                        If strs(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False

                        End If
                        If strs(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try

            End If
            ' Replaces the CheckBoxGlj caption before the dialog is shown.
            .CheckBoxGlj.Text = "不打印取费基础"
            .ShowDialog()
        End With

        Dim PrintMainMaterialFlag As Boolean
        Dim IsNotShowMemo As Boolean

        Dim bOtherRow As Boolean = False

        Dim bool01 As Boolean = True
        ' Same "%@*" layout as WriteWorkSheet. Here the dialog always appears, either blank when
        ' nothing is saved or preset with the saved values.
        Dim mainMaterialAddItem As String = GeteOptionAddPar()
        Dim splitstr() As String
        Dim splitstr01 As String = "%@*"
        splitstr = Split(mainMaterialAddItem, splitstr01)
        Dim retOption As String = ""
        If splitstr.Length < 5 Then
            Dim frmFrorMainMaterial As New frmPriceZCSetup
            With frmFrorMainMaterial
                .ShowDialog()
                ' Also updates the mainMaterialMemo field of this instance, not only the saved
                ' string.
                mainMaterialMemo = .TextBox1.Text
                PrintMainMaterialFlag = .CheckBox1.Checked
                bOtherRow = .CkbOtherRow.Checked
                bool01 = .CkbOnlyUsed.Checked
                IsNotShowMemo = .CheckMemo.Checked
            End With
            frmFrorMainMaterial.Close()
        Else
            mainMaterialMemo = splitstr(0)
            If splitstr(1) = "1" Then
                PrintMainMaterialFlag = True
            Else
                PrintMainMaterialFlag = False
            End If
            If splitstr(2) = "1" Then
                bOtherRow = True
            Else
                bOtherRow = False
            End If
            If splitstr(3) = "1" Then
                bool01 = True
            Else
                bool01 = False
            End If
            If splitstr(4) = "1" Then
                IsNotShowMemo = True
            Else
                IsNotShowMemo = False
            End If
            Dim frmReadly As New frmPriceZCSetup
            With frmReadly
                .TextBox1.Text = mainMaterialMemo
                .CheckBox1.Checked = PrintMainMaterialFlag
                .CkbOtherRow.Checked = bOtherRow
                .CkbOnlyUsed.Checked = bool01
                .CheckMemo.Checked = IsNotShowMemo
                .ShowDialog()
                mainMaterialMemo = .TextBox1.Text
                PrintMainMaterialFlag = .CheckBox1.Checked
                bOtherRow = .CkbOtherRow.Checked
                bool01 = .CkbOnlyUsed.Checked
                IsNotShowMemo = .CheckMemo.Checked
            End With
            frmReadly.Close()
        End If
        ' Joined in the field order WriteWorkSheet parses. For example caption "Main" with flags
        ' True, False, True, False gives "Main%@*1%@*0%@*1%@*0".
        retOption = mainMaterialMemo
        If PrintMainMaterialFlag Then
            retOption = retOption & splitstr01 & "1"
        Else
            retOption = retOption & splitstr01 & "0"
        End If
        If bOtherRow Then
            retOption = retOption & splitstr01 & "1"
        Else
            retOption = retOption & splitstr01 & "0"
        End If
        If bool01 Then
            retOption = retOption & splitstr01 & "1"
        Else
            retOption = retOption & splitstr01 & "0"
        End If
        If IsNotShowMemo Then
            retOption = retOption & splitstr01 & "1"
        Else
            retOption = retOption & splitstr01 & "0"
        End If
        Call SaveOptionAddPar(retOption)

        ' The options are saved and True is returned when st is set and differs from AddfpList;
        ' otherwise nothing is saved and False is returned.
        If frmprice.st IsNot Nothing AndAlso Not frmprice.st.Equals(AddfpList) = True Then
            SaveOption(frmprice.st)
            Return True
        Else
            frmprice = Nothing
            Return False
        End If
    End Function

    ''' <summary>
    ''' Makes sure curRow falls inside the body of the current block, or appends a new block and
    ''' moves curRow into it. Here RowBegin is the offset of the first body row and RowTextCount the
    ''' number of body rows: callers pass their RowTextCount and RowHeadBottomCount in those two
    ''' slots. Errors are swallowed, and both ByRef values stay unchanged if the failure comes
    ''' before they are updated.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, _
    ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, _
    ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, _
    ByVal RowBegin As Integer, ByVal ColCount As Integer, Optional ByVal newPrice As Boolean = False)
        Try
            Dim i As Integer
            Dim cel As AxCELL50Lib.AxCell = cell
            ' The last body row is iPageCount * RowPageCount + RowBegin + RowTextCount - 1. With
            ' 1, 40, 5 and 30 that is 74, so row 75 opens block 2 and curRow becomes 85. A value
            ' of -1 always opens a new block.
            If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                ' newPrice copies the template block at rows 1 to RowPageCount; otherwise the
                ' current block is copied, so its filled header and footer repeat on the
                ' continuation page.
                If newPrice Then
                    cel.CopyRange(1, 1, ColCount, RowPageCount)
                Else
                    cel.CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                End If
                cel.ReDraw()

                Try
                    ' Adds RowPageCount empty rows at the end of the sheet and pastes the copied
                    ' block into them, with a page break at the first new row.
                    cel.InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                Catch ex As Exception

                End Try
                cel.SetRowPageBreak(cel.GetRows(curSheet) - RowPageCount, 1)
                cel.Paste(1, cel.GetRows(curSheet) - RowPageCount, 0, 1, 0)
                iPageCount = iPageCount + 1
                curRow = iPageCount * RowPageCount + RowBegin
                ' Clears the new body and gives every body row the height of its first row, with
                ' all merges undone, so callers can merge row by row.
                cel.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                Dim cellRowHeight As Integer = cel.GetRowHeight(0, curRow, curSheet)
                For i = curRow To curRow + RowTextCount - 1
                    cel.SetRowHeight(0, cellRowHeight, i, curSheet)
                    Dim j As Integer
                    For j = 1 To cel.GetCols(curSheet)
                        cel.UnmergeCells(j, i, j, i)
                    Next
                Next

            End If
            cel = Nothing
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Replaces placeholders in the header rows (RowHeadBegin to RowHeadEnd) and footer rows
    ''' (RowBottonBegin to RowBottonEnd) of one block, skipping the body between them. It reads
    ''' columns 1 to one less than the sheet's column count. Only the first brace pair in a cell is
    ''' handled, and errors end the scan silently.
    ''' </summary>
    Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, _
    ByVal curSheet As Integer, ByVal dtRow As DataRow, _
    ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
    ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim cellValue As String
        Dim cellValueTemp As String
        Dim fildTemp As String
        Dim sqlstr As String
        Dim dtTemp As DataTable
        Dim RationCodeTemp As String = ""

        Dim drTemp As DataRow
        Dim dtNum As DataTable
        Dim dgjamount As String = ""
        Dim dgjcode As String

        Try
            Dim cel As AxCELL50Lib.AxCell = cell

            For i = RowHeadBegin To RowBottonEnd
                ' Jumps over the body. With RowHeadEnd 5 and RowBottonBegin 35, the row after 5 is
                ' 35.
                If i = RowHeadEnd + 1 Then
                    i = RowBottonBegin
                End If
                For j = 1 To cel.GetCols(curSheet) - 1
                    cellValue = cel.GetCellString(j, i, curSheet) & ""
                    cellValueTemp = cellValue
                    If InStr(cellValue, "{") > 0 And _
                        InStr(cellValue, "}") > 0 And _
                        InStr(cellValue, "{") < InStr(cellValue, "}") Then
                        ' InStr is 1-based and Substring 0-based. For "Code:{DECODE}" the braces
                        ' sit at 6 and 13, so Substring(5, 8) gives "{DECODE}".
                        fildTemp = cellValue.Substring(InStr(cellValue, "{") - 1, ((InStr(cellValue, "}") - InStr(cellValue, "{")) + 1))
                        ' {deunit} and {DECODE} match in any letter case; {DECODEANDNUM} must
                        ' match exactly in upper case.
                        If fildTemp.ToUpper = "{deunit}".ToUpper Then
                            cellValue = Replace(cellValue, fildTemp, CType(dtRow.Item(fildTemp.Substring(1, fildTemp.Length - 2)), String))
                        ElseIf fildTemp.ToUpper = "{DECODE}" Then
                            ' Ration codes and amounts linked to this row's price id.
                            sqlstr = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and " & _
                            " B.priceid=" & dtRow("priceId")
                            dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)
                            RationCodeTemp = ""
                            For Each dr As DataRow In dtTemp.Rows
                                Dim rationCode As String = Trim(dr(0))
                                ' Codes longer than two characters lose up to two leading
                                ' non-digit characters: "AB1-2" becomes "1-2" and "A12" becomes
                                ' "12". Shorter codes are kept as they are.
                                If rationCode.Length > 2 Then
                                    If Not Left(rationCode, 1) = "0" And _
                                    Not Left(rationCode, 1) = "1" And _
                                    Not Left(rationCode, 1) = "2" And _
                                    Not Left(rationCode, 1) = "3" And _
                                    Not Left(rationCode, 1) = "4" And _
                                    Not Left(rationCode, 1) = "5" And _
                                    Not Left(rationCode, 1) = "6" And _
                                    Not Left(rationCode, 1) = "7" And _
                                    Not Left(rationCode, 1) = "8" And _
                                    Not Left(rationCode, 1) = "9" Then
                                        rationCode = Right(rationCode, rationCode.Length - 1)
                                        If Not Left(rationCode, 1) = "0" And _
                                        Not Left(rationCode, 1) = "1" And _
                                        Not Left(rationCode, 1) = "2" And _
                                        Not Left(rationCode, 1) = "3" And _
                                        Not Left(rationCode, 1) = "4" And _
                                        Not Left(rationCode, 1) = "5" And _
                                        Not Left(rationCode, 1) = "6" And _
                                        Not Left(rationCode, 1) = "7" And _
                                        Not Left(rationCode, 1) = "8" And _
                                        Not Left(rationCode, 1) = "9" Then
                                            rationCode = Right(rationCode, rationCode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' Builds ",c1,c2" and then drops the leading comma. With no
                                ' rations the token becomes an empty string.
                                RationCodeTemp = RationCodeTemp & "," & rationCode
                            Next
                            If RationCodeTemp.Length > 0 Then
                                RationCodeTemp = Right(RationCodeTemp, RationCodeTemp.Length - 1)
                            End If
                            cellValue = Replace(cellValue, fildTemp, RationCodeTemp)

                        ElseIf fildTemp = "{DECODEANDNUM}" Then
                            sqlstr = "select A.rationcode , B.amount " & _
                            " from ProjRation A, ProjPriceAndRation B " & _
                            " where   a.rationid=B.rationid and " & _
                            " B.priceid=" & dtRow("priceId")
                            dtNum = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)

                            dgjamount = ""
                            For Each drTemp In dtNum.Rows
                                dgjcode = Trim(drTemp(0))
                                If dgjcode.Length > 2 Then
                                    If Not Left(dgjcode, 1) = "0" And _
                                    Not Left(dgjcode, 1) = "1" And _
                                    Not Left(dgjcode, 1) = "2" And _
                                    Not Left(dgjcode, 1) = "3" And _
                                    Not Left(dgjcode, 1) = "4" And _
                                    Not Left(dgjcode, 1) = "5" And _
                                    Not Left(dgjcode, 1) = "6" And _
                                    Not Left(dgjcode, 1) = "7" And _
                                    Not Left(dgjcode, 1) = "8" And _
                                    Not Left(dgjcode, 1) = "9" Then
                                        dgjcode = Right(dgjcode, dgjcode.Length - 1)
                                        If Not Left(dgjcode, 1) = "0" And _
                                        Not Left(dgjcode, 1) = "1" And _
                                        Not Left(dgjcode, 1) = "2" And _
                                        Not Left(dgjcode, 1) = "3" And _
                                        Not Left(dgjcode, 1) = "4" And _
                                        Not Left(dgjcode, 1) = "5" And _
                                        Not Left(dgjcode, 1) = "6" And _
                                        Not Left(dgjcode, 1) = "7" And _
                                        Not Left(dgjcode, 1) = "8" And _
                                        Not Left(dgjcode, 1) = "9" Then
                                            dgjcode = Right(dgjcode, dgjcode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' Each entry is code*amount, with the amount read by Val, so text
                                ' that is not a number gives 0. For example "A1-2" with amount 1.5
                                ' gives "1-2*1.5".
                                dgjamount = dgjamount & "," & dgjcode & "*" & (Val(Trim(drTemp.Item(1) & "")))
                            Next
                            If dgjamount.Length > 0 Then
                                dgjamount = Right(dgjamount, dgjamount.Length - 1)
                            End If
                            cellValue = Replace(cellValue, fildTemp, dgjamount)
                        End If
                    End If
                    ' Writes the cell back only when a token was replaced.
                    If cellValueTemp <> cellValue Then
                        cel.SetCellString(j, i, curSheet, cellValue)
                    End If
                Next
            Next
            cel = Nothing
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount. strFiled(i) holds the field for column i
    ''' wrapped in one character on each side, such as "{price}", and entries of two characters or
    ''' fewer are skipped. Each column has its own Try, so a missing field leaves just that cell
    ''' empty.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
                            ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, Optional ByVal PriceID As Integer = 0)
        Try
            Dim i As Integer
            Dim cel As AxCELL50Lib.AxCell = cell
            Dim filedstr As String
            Dim valueDec As Decimal
            Dim valueStr As String
            For i = 1 To ColCount
                Try

                    If strFiled(i).Length > 2 Then
                        filedstr = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If filedstr = "memo" Then
                            ' Loaded once per WriteWorkSheet run: every non-blank ration detail
                            ' memo with its price id and the resource name, matched by code across
                            ' the five code tables.
                            If dtMemo Is Nothing Then
                                Dim sqlstr1 As String = "select b.priceID,a.gljcode,c.name,a.memo " & _
                        "from ProjRationDetail A  , " & _
                        "ProjPriceAndRation B ," & _
                        " (select manualcode gljcode,name from PriceManual " & _
                        " union" & _
                        " select materialcode gljcode,name from priceMaterial " & _
                        " union" & _
                        " select machinecode gljcode,name from pricemachine " & _
                        " union" & _
                        " select assortcode gljcode,name from priceassort" & _
                        " union" & _
                        " select Pricecode gljcode,name from ProjSemiPrice) as C" & _
                        " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>''" & _
                        " and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr1).Tables(0)
                            End If
                            ' Picks the memo for this price and this row's name, with single
                            ' quotes doubled for the filter syntax ("2'x" becomes '2''x'); the
                            ' first match is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                cel.SetCellString(i, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If
                        Else
                            ' DBNull leaves the cell empty; usercode is always written as text,
                            ' even when it looks numeric.
                            If Not DtRow(filedstr) Is DBNull.Value Then
                                If filedstr = "usercode" Then
                                    valueStr = DtRow(filedstr)
                                    cel.SetCellString(i, curRow, curSheet, valueStr)
                                Else
                                    ' Numeric values, numeric text included, are written as
                                    ' numbers, and a value of 0 leaves the cell blank.
                                    If IsNumeric(DtRow(filedstr)) Then
                                        valueDec = DtRow(filedstr)
                                        If valueDec <> 0 Then

                                            cel.SetCellDouble(i, curRow, curSheet, valueDec)

                                        End If
                                    Else
                                        valueStr = DtRow(filedstr)
                                        cel.SetCellString(i, curRow, curSheet, valueStr)

                                    End If

                                End If

                            End If
                        End If

                    End If

                Catch ex As Exception

                End Try

            Next
            cel = Nothing
        Catch ex As Exception

        End Try
    End Function

End Class
