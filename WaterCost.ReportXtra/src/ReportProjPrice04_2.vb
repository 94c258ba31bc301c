' Builds a unit-price analysis worksheet in a Cell control. For each priced item from a stored
' procedure it appends a copy of the template page, fills header and footer placeholders, writes
' resource and fee rows, and then writes a grid of main materials four to a row. Two saved option
' strings drive the layout: the "@"-separated one read by LoadOption and the "%@*"-separated one
' read by GeteOptionAddPar. SetReportFormat edits both through dialogs. InsertCopy does the
' paging, FillCellData maps template field names onto row columns, and the mainMaterialMemo and
' dtMemo fields carry state between these methods during a run.
Imports WaterCost.Module
Imports WaterCost.Report

Public Class ReportProjPrice04_2
    Inherits WaterCost.Report.ReportBase

    ''' <summary>
    ''' Text of the optional full-width row printed above each main-material grid. WriteWorkSheet
    ''' sets it from the saved secondary option or from its dialog, and SetReportFormat sets it the
    ''' same way before saving it.
    ''' </summary>
    Private mainMaterialMemo As String

    ''' <summary>
    ''' Cache of ration-detail memos for all prices, used by FillCellData for "memo" fields. It is
    ''' loaded by one query on first use, and WriteWorkSheet resets it to Nothing so each run
    ''' queries again.
    ''' </summary>
    Private dtMemo As DataTable

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B05-2、表尾增加主材列表(格式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(单列主材2).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Writes every selected price onto sheet beginSheetIndex, one new page per printed price, with
    ''' overflow pages added as rows run out. Every path that finishes returns True, including the
    ''' early exit for a bad fee method. endSheetIndex is not read here.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim dtp As DataRow
        Dim strPoint() As String
        Dim dr As DataRow
        Dim t() As String

        Dim curPageCount As Integer, curRow As Integer
        Dim k As Integer
        Dim pageRowCount As Integer, PageRowTextCount As Integer, PageRowBegin As Integer, ColCount As Integer
        Dim intPointLast() As Integer
        Dim strLast As String = ""
        Dim reportGLJDetail As Integer = 0
        Dim reportIsChange As Boolean = False
        Dim reportNotShowFeeBase As Boolean = True
        Dim reportNotShowPrice As Boolean = False
        ' Clears the memo cache so this run does not reuse memos loaded by an earlier run.
        dtMemo = Nothing
        Dim reportPriceZcKhType As String = Me.LoadOption
        '记录所有的项目报表过的单价id，防止重复
        Dim strReportPriceList As ArrayList
        Dim isOnlyOnePrice As Boolean
        Dim strArgs() As String
        Dim reportPriceZcKhEndNumber As Integer
        Dim reportPriceDetail As Integer
        ' Expected layout is seven "@" fields, for example "1@0@30@@1@0@0": GLJ detail flag,
        ' change flag, numbering style, custom labels (read only when the style is 50), detail
        ' mode, fee-base flag and price flag. The first missing or non-numeric field raises and
        ' ends parsing, so the fields already read keep their values and the rest keep the
        ' defaults set above.
        Try
            strArgs = reportPriceZcKhType.Split("@")
            If strArgs(0) = "1" Then
                reportGLJDetail = 1
            End If
            If strArgs(1) = "1" Then
                reportIsChange = True
            End If
            reportPriceZcKhEndNumber = Int(strArgs(2))
            If strArgs(2) = "50" Then
                t = strArgs(3).Split(" ")
            End If
            reportPriceDetail = Int(strArgs(4))
            If strArgs(5) = "1" Then
                reportNotShowFeeBase = False
            End If
            If strArgs(6) = "1" Then
                reportNotShowPrice = True
            End If
        Catch ex As Exception
            '如果有错误，则按照默认显示
        End Try

        ' A batch run starts from tree id 0 and leaves j at 0. Otherwise the selection dialog
        ' supplies both values, which are passed to the stored procedure.
        Dim beginTreeID As Integer
        If Me.ReportIsBatchCreate Then
            beginTreeID = 0
        Else
            Dim fs As New frmTableSortSel
            With fs
                .SQLCON = Me._item.Connection
                .ShowDialog()
                beginTreeID = .lX
                j = .iD
            End With
            fs.Close()
        End If

        Dim sql As String = " exec PR_Report_ProjPrice  " & reportGLJDetail & ", " & beginTreeID & "," & j & " "

        Dim dtPrice As DataTable
        dtPrice = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, sql).Tables(0)

        ' Master list of main materials: unit 't' is shown as 'kg', the price falls back to price
        ' when limitprice is 0, and Amount and total start at zero. Each price later works on a
        ' copy, so this table keeps its original names and zero amounts.
        Dim dtMain As DataTable = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, "select Materialcode as code ,Name,case Unit when 't' then 'kg' else Unit end as unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)

        '初始化当前单价未生成的新列
        dtPrice.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtPrice.Columns.Add(New DataColumn("SortCode", GetType(String)))
        Dim frs As New frmReportPB


        frs.Show()


        curRow = 1
        ' Project setup row passed to ReportFillHeadBotton for the fixed header and footer fields.
        dr = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Try
            With cell
                k = beginSheetIndex
                ' Reads the template's page geometry and its per-column field names and decimals
                ' into the locals after k. All later row arithmetic relies on these values, so
                ' they must be set before the first InsertCopy.
                ReportCommon.ReportGetTableProperty(cell, k, pageRowCount, PageRowTextCount, ColCount, PageRowBegin, strPoint, intPointLast, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, k, strPoint, PageRowBegin, PageRowTextCount, ColCount)
                frs.setPB(dtPrice.Rows.Count, 0, Me.ReportName)
                '记录所有的项目报表过的单价id，防止重复
                strReportPriceList = New ArrayList
                isOnlyOnePrice = True
                mainMaterialMemo = ""
                Dim onlyShowZCZCL As Boolean = True
                Dim ckbShowOtherrow As Boolean = False
                Dim ckbDYGCHL As String = Me.GeteOptionAddPar
                Dim sp As String = "%@*"
                ' The secondary option holds five "%@*"-separated parts: memo text, then four
                ' "1"/"0" flags. For example "X%@*0%@*1%@*1%@*0" gives memo X, with the other-row
                ' flag and the only-used flag on. Fewer than five parts means nothing usable is
                ' saved yet, so the dialog is shown and its result is saved, and later runs skip
                ' the dialog.
                Dim aryPars As String() = Split(ckbDYGCHL, sp)
                Dim isHoubeizhu As Boolean
                Dim isShowMemo As Boolean
                If aryPars.Length < 5 Then
                    Dim str As String = ""
                    Dim frmP As New frmPriceZCSetup()
                    With frmP
                        .CheckMemo.Enabled = False
                        .CheckBox1.Enabled = False
                        .CkbOtherRow.Checked = True
                        .TextBox1.Text = "材料单位工程耗量："
                        .ShowDialog()
                        mainMaterialMemo = .TextBox1.Text
                        isHoubeizhu = .CheckBox1.Checked
                        ckbShowOtherrow = .CkbOtherRow.Checked
                        onlyShowZCZCL = .CkbOnlyUsed.Checked
                        isShowMemo = .CheckMemo.Checked
                    End With
                    frmP.Close()
                    str = mainMaterialMemo
                    If isHoubeizhu Then
                        str += sp + "1"
                    Else
                        str += sp + "0"
                    End If
                    If ckbShowOtherrow Then
                        str += sp + "1"
                    Else
                        str += sp + "0"
                    End If
                    If onlyShowZCZCL Then
                        str += sp + "1"
                    Else
                        str += sp + "0"
                    End If
                    If isShowMemo Then
                        str += sp + "1"
                    Else
                        str += sp + "0"
                    End If
                    Me.SaveOptionAddPar(str)
                Else
                    mainMaterialMemo = aryPars(0)

                    If aryPars(1) = "1" Then
                        isHoubeizhu = True
                    Else
                        isHoubeizhu = False
                    End If

                    If aryPars(2) = "1" Then
                        ckbShowOtherrow = True
                    Else
                        ckbShowOtherrow = False
                    End If

                    If aryPars(3) = "1" Then
                        onlyShowZCZCL = True
                    Else
                        onlyShowZCZCL = False
                    End If

                    If aryPars(4) = "1" Then
                        isShowMemo = True
                    Else
                        isShowMemo = False
                    End If

                End If

                ' When PBAdd returns True the loop is abandoned by jumping to ErrorA. Pages
                ' already written stay, and page setup still runs.
                For Each dtp In dtPrice.Rows
                    If frs.PBAdd(1) Then
                        GoTo ErrorA
                    End If
                    Dim priceID As Integer = dtp("priceid")
                    ' Without GLJ detail, a priceID seen earlier is marked as not to be printed
                    ' again, although its sort columns are still filled. With detail on, every row
                    ' is printed even if the id repeats.
                    If reportGLJDetail = 0 Then
                        If strReportPriceList.Contains(priceID) Then
                            isOnlyOnePrice = False
                        Else
                            strReportPriceList.Add(priceID)
                            isOnlyOnePrice = True
                        End If
                    Else
                        isOnlyOnePrice = True
                    End If
                    '替换正确的分部分项大类
                    Dim strCode As String = ""
                    Dim strName As String = ""
                    Dim TableSortID As Object
                    TableSortID = dtp("SortID")
                    Dim dtPriceSortName As DataTable
                    ' Looks up the sort name and code for this price and its SortID. Only an exact
                    ' single row is used, so no match leaves both values empty.
                    Dim strsql As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & CInt(TableSortID) & " order by B.sortid ", priceID)
                    dtPriceSortName = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, strsql).Tables(0)
                    If dtPriceSortName.Rows.Count = 1 Then
                        strName = dtPriceSortName.Rows(0)("SortName")
                        strCode = dtPriceSortName.Rows(0)("SortCode")
                    End If
                    dtp("SortName") = strName
                    dtp("SortCode") = strCode
                    If isOnlyOnePrice Then
                        Dim numIndex As Integer = 0
                        Dim FeeSortID As Integer = dtp("FeesortId")
                        ' A negative fee method stops the whole report at once. The progress form
                        ' is closed and True is returned without page setup or deletion of the
                        ' template page.
                        If FeeSortID < 0 Then
                            MessageBox.Show("清单项【" & dtp("code") & "  " & dtp("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frs.Close()
                            frs = Nothing
                            Return True
                        End If
                        Dim objFee As ProjFee = ProjFee.GetProjFee(Me._item.Connection, FeeSortID)
                        Dim dtPriceGLJ As DataTable
                        Dim dtPriceSummary As DataTable
                        ' Populates the resource table and the fee summary table for this price,
                        ' which are used by all the row writing below.
                        objFee.GetReportPriceFee(priceID, dtPriceGLJ, dtPriceSummary, Nothing)
                        ' Passing -1 with newPrice True always appends a fresh copy of page 1 and
                        ' advances curPageCount, so each printed price starts on its own page. The
                        ' -1 is a literal, so the updated row that InsertCopy writes back is
                        ' discarded, and the start row is computed again below.
                        ReportCommon.InsertCopy(cell, k, curPageCount, -1, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, True)
                        ' Bounds are header start, header end, footer start and page end. For
                        ' example, with 40 rows per page, PageRowBegin 5, PageRowTextCount 30 and
                        ' curPageCount 1, they are 41, 45, 75 and 80.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, k, dtp, (curPageCount) * pageRowCount + 1, (curPageCount) * pageRowCount + PageRowBegin, (curPageCount) * pageRowCount + PageRowBegin + PageRowTextCount, (curPageCount + 1) * pageRowCount, reportGLJDetail <> 0)

                        Call ReportFillHeadBottonOther(_item, cell, k, dtp, (curPageCount) * pageRowCount + 1, (curPageCount) * pageRowCount + PageRowBegin, (curPageCount) * pageRowCount + PageRowBegin + PageRowTextCount, (curPageCount + 1) * pageRowCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, k, dtp, (curPageCount) * pageRowCount + 1, (curPageCount) * pageRowCount + PageRowBegin, (curPageCount) * pageRowCount + PageRowBegin + PageRowTextCount, (curPageCount + 1) * pageRowCount, dr)

                        '循环输入单价中的数据
                        Dim rowMergecurRow As Integer = curPageCount * pageRowCount + PageRowBegin
                        .ClearArea(1, rowMergecurRow, ColCount, rowMergecurRow + PageRowTextCount - 1, k, 1)
                        For Each dtCLFX As DataRow In dtPriceGLJ.Rows
                            ' Percent rows are adjusted in order. When the fee base is shown, the
                            ' price moves into amount and price becomes 0. The swap that follows
                            ' can then move it back, for example amount a and price p become p and
                            ' 0, then 0 and p.
                            If Not reportNotShowFeeBase AndAlso (dtCLFX.Item("unit") = "%" And Not (dtCLFX.Item("price") Is System.DBNull.Value)) Then
                                dtCLFX.Item("amount") = dtCLFX.Item("price")
                                dtCLFX.Item("price") = 0
                            End If
                            If reportNotShowPrice AndAlso (dtCLFX.Item("unit") = "%" And Not (dtCLFX.Item("price") Is System.DBNull.Value)) Then
                                Dim tempPrice As Object
                                tempPrice = dtCLFX.Item("amount")
                                dtCLFX.Item("amount") = dtCLFX.Item("price")
                                dtCLFX.Item("price") = tempPrice
                            End If

                            ' The change option moves price into amount for every row, whatever
                            ' its unit, after the percent handling above.
                            If reportIsChange Then
                                dtCLFX.Item("amount") = dtCLFX.Item("price")
                                dtCLFX.Item("price") = 0
                            End If


                            ' The formula type of the row's third column is a GljSort list, used
                            ' below as an "in (...)" filter. Type "16" rows are not printed
                            ' themselves; only their summary rows appear.
                            Dim strGljsort As String = objFee.GetFormulaType(dtCLFX(2))
                            If Not strGljsort = "16" Then
                                '插入清单项
                                ReportCommon.InsertCopy(cell, k, curPageCount, rowMergecurRow, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, False)
                                ReportCommon.FillCellData(cell, k, dtCLFX, rowMergecurRow, ColCount, strPoint, intPointLast)

                                cell.MergeCells(2, rowMergecurRow, 4, rowMergecurRow)
                                rowMergecurRow = rowMergecurRow + 1
                            End If
                            '有可能出现多业主清单的情况
                            Dim usercodes As String() = Nothing
                            If strGljsort = "16" Then
                                ' User codes are matched to filtered summary rows by position.
                                ' Summary rows beyond the list keep their own UserCode.
                                usercodes = CStr(dtCLFX("UserCode")).Split(" ")
                            End If
                            '1、插入单价的取费信息，且按照取费方式生成
                            If reportPriceDetail = 1 And Not strGljsort = "" Then
                                dtPriceSummary.DefaultView.RowFilter = "GljSort in (" & strGljsort & ")"
                                For i = 0 To dtPriceSummary.DefaultView.Count - 1
                                    If strGljsort = "16" Then
                                        If i < usercodes.Length Then dtPriceSummary.DefaultView.Item(i).Row("UserCode") = usercodes(i)
                                        ReportCommon.InsertCopy(cell, k, curPageCount, rowMergecurRow, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, False)
                                        Me.FillCellData(cell, k, dtPriceSummary.DefaultView.Item(i).Row, rowMergecurRow, ColCount, strPoint, intPointLast, priceID)
                                        rowMergecurRow = rowMergecurRow + 1
                                    End If
                                Next
                            End If

                            '2、插入清单分析的材料单价，且按照输入材料的方式生成
                            If reportPriceDetail <> 1 And Not strGljsort = "" Then
                                dtPriceSummary.DefaultView.RowFilter = "GljSort in (" & strGljsort & ")"
                                ' Numbering restarts for each resource row unless the change
                                ' option is set, in which case it continues across all groups of
                                ' this price. numIndex is reset to 0 for each price.
                                If Not reportIsChange Then numIndex = 0
                                For i = 0 To dtPriceSummary.DefaultView.Count - 1
                                    ' When the fee base is shown, percent summary rows print as 0
                                    ' with unit "元".
                                    If Not reportNotShowFeeBase AndAlso (dtPriceSummary.DefaultView.Item(i).Row("unit") = "%") Then
                                        dtPriceSummary.DefaultView.Item(i).Row("price") = 0
                                        dtPriceSummary.DefaultView.Item(i).Row("amount") = 0
                                        dtPriceSummary.DefaultView.Item(i).Row("unit") = "元"
                                    End If
                                    If strGljsort = "16" Then
                                        If i < usercodes.Length Then dtPriceSummary.DefaultView.Item(i).Row("UserCode") = usercodes(i)
                                    End If

                                    InsertCopy(cell, k, curPageCount, rowMergecurRow, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, False)
                                    Me.FillCellData(cell, k, dtPriceSummary.DefaultView.Item(i).Row, rowMergecurRow, ColCount, strPoint, intPointLast, priceID)
                                    cell.MergeCells(2, rowMergecurRow, 4, rowMergecurRow)
                                    '主要材料换序号的列
                                    If Not strGljsort = "16" Then
                                        numIndex = numIndex + 1
                                        ' Style 10 writes no number. Style 20 gives "1", 30 gives
                                        ' "(1)" and 40 gives "1)". Style 50 uses the
                                        ' space-separated custom labels. Once the labels run out,
                                        ' strLast keeps the last label written, so with labels "a
                                        ' b" a third row shows "b" again.
                                        Select Case reportPriceZcKhEndNumber
                                            Case 10
                                            Case 20
                                                strLast = numIndex.ToString()
                                                cell.SetCellString(1, rowMergecurRow, k, strLast)
                                            Case 30
                                                strLast = "(" + numIndex.ToString() + ")"
                                                cell.SetCellString(1, rowMergecurRow, k, strLast)
                                            Case 40
                                                strLast = numIndex.ToString() + ")"
                                                cell.SetCellString(1, rowMergecurRow, k, strLast)
                                            Case 50
                                                If UBound(t) >= numIndex - 1 Then strLast = t(numIndex - 1)
                                                cell.SetCellString(1, rowMergecurRow, k, strLast)
                                        End Select
                                    End If
                                    rowMergecurRow = rowMergecurRow + 1
                                Next
                            End If
                        Next

                        '3、插入单价的主材及机械材料
                        Dim aaa As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), priceID, 1)
                        Dim tmpdtM As DataTable = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, aaa).Tables(0)
                        Dim dtmain2 As DataTable, dtmain3 As DataTable


                        dtmain2 = dtMain.Copy
                        dtmain3 = tmpdtM
                        ' When not limited to used materials, every main material is listed from
                        ' the fresh copy. Its Amount is taken from the price's rows with the same
                        ' Name, the last match winning, and the unit is appended to the name in
                        ' full-width parentheses. Unmatched materials keep 0, and their amount
                        ' cell is left blank.
                        If Not onlyShowZCZCL Then

                            For jg As Integer = 0 To dtmain2.Rows.Count - 1
                                For ig As Integer = 0 To dtmain3.Rows.Count - 1
                                    If dtmain3.Rows(ig)("Name") = dtmain2.Rows(jg)("Name") Then
                                        dtmain2.Rows(jg)("Amount") = dtmain3.Rows(ig)("Amount")

                                    End If

                                Next
                                dtmain2.Rows(jg)("Name") = dtmain2.Rows(jg)("Name") + "（" + dtmain2.Rows(jg)("unit") + "）"
                            Next
                            dtmain3 = dtmain2

                        End If

                        '增加材料单位工程耗量
                        If ckbShowOtherrow Then
                            InsertCopy(cell, k, curPageCount, rowMergecurRow, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, False)
                            cell.MergeCells(1, rowMergecurRow, ColCount, rowMergecurRow)
                            cell.SetCellString(1, rowMergecurRow, 0, mainMaterialMemo)
                            rowMergecurRow = rowMergecurRow + 1

                        End If


                        ' Four materials share a row: name in merged columns 1-2 with amount in 3,
                        ' then 4/5, 6/7 and 8/9. The row advances only after the fourth item, and
                        ' the increment after the loop closes a partial row. For example, 6
                        ' materials fill rows r and r+1 and end at r+2, while 8 materials end at
                        ' r+3, leaving one blank row.
                        Dim ii As Integer = 0
                        For i = 0 To dtmain3.Rows.Count - 1
                            ii = ii + 1
                            ' A new grid row may need a new page. Columns 1-2 are merged for every
                            ' remaining text row of the current page, so later grid rows on this
                            ' page need no merge of their own.
                            If ii Mod 4 = 1 Then
                                InsertCopy(cell, k, curPageCount, rowMergecurRow, pageRowCount, PageRowTextCount, PageRowBegin, ColCount, False)
                                For jj As Integer = rowMergecurRow To (curPageCount) * pageRowCount + PageRowBegin + PageRowTextCount - 1
                                    cell.MergeCells(1, jj, 2, jj)
                                Next
                            End If
                            If ii Mod 4 = 1 Then
                                cell.SetCellString(1, rowMergecurRow, 0, dtmain3.Rows(i)("name") & "")
                                ' Zero amounts leave the amount cell blank rather than printing 0.
                                If dtmain3.Rows(i)("amount") <> 0 Then
                                    cell.SetCellString(3, rowMergecurRow, 0, dtmain3.Rows(i)("amount") & "")
                                End If
                                cell.SetCellAlign(1, rowMergecurRow, 0, 33)
                                cell.SetCellAlign(3, rowMergecurRow, 0, 34)
                            ElseIf ii Mod 4 = 2 Then
                                cell.SetCellString(4, rowMergecurRow, 0, dtmain3.Rows(i)("name") & "")
                                If dtmain3.Rows(i)("amount") <> 0 Then cell.SetCellString(5, rowMergecurRow, 0, dtmain3.Rows(i)("amount") & "")
                                cell.SetCellAlign(4, rowMergecurRow, 0, 33)
                                cell.SetCellAlign(5, rowMergecurRow, 0, 34)

                            ElseIf ii Mod 4 = 3 Then
                                cell.SetCellString(6, rowMergecurRow, 0, dtmain3.Rows(i)("name") & "")
                                If dtmain3.Rows(i)("amount") <> 0 Then cell.SetCellString(7, rowMergecurRow, 0, dtmain3.Rows(i)("amount") & "")

                                cell.SetCellAlign(6, rowMergecurRow, 0, 33)
                                cell.SetCellAlign(7, rowMergecurRow, 0, 34)

                            ElseIf ii Mod 4 = 0 Then
                                cell.SetCellString(8, rowMergecurRow, 0, dtmain3.Rows(i)("name") & "")
                                If dtmain3.Rows(i)("amount") <> 0 Then cell.SetCellString(9, rowMergecurRow, 0, dtmain3.Rows(i)("amount") & "")

                                cell.SetCellAlign(8, rowMergecurRow, 0, 33)
                                cell.SetCellAlign(9, rowMergecurRow, 0, 34)
                                rowMergecurRow = rowMergecurRow + 1
                            End If

                            numIndex = numIndex + 1
                        Next
                        rowMergecurRow = rowMergecurRow + 1
                    End If
                Next
' Jump target used when the progress form cancels, skipping the remaining prices.
ErrorA:
            End With
        Catch ex As Exception
            ' Any error stops the loop and names the row being processed, once there is one.
            ' Page setup still runs and True is still returned.
            If dtp Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & dtp("code") & "  " & dtp("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
        '设置页眉页脚
        Dim objSetPage As New SetPage
        ' Page setup uses the final page count, including the template page that is removed below.
        objSetPage.setP(cell, curPageCount, pageRowCount)

        '删除最前面的第一行
        If curPageCount > 0 Then
            cell.DeleteRow(1, pageRowCount, 0)
        End If
        WriteWorkSheet = True
        frs.Close()
        frs = Nothing
    End Function
    ''' <summary>
    ''' True makes the host offer SetReportFormat before generation.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Loads the main option into the format form and shows it. It then always shows the material
    ''' dialog and saves the secondary option. The main option is saved only when the form's st is
    ''' set and differs from what was loaded, and only then does the function return True; otherwise
    ''' it returns the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim aa As String
        Try
            aa = Me.LoadOption
        Catch ex As Exception

        End Try
        Dim f As New frmReportProjPrice
        With f
            If Not aa Is Nothing Then
                Try
                    ' Each field sets one control in turn. The first missing field raises and
                    ' leaves the later controls at their form defaults. Fields 7 and 8 are read
                    ' only when at least nine fields exist.
                    Dim t() As String = aa.Split("@")
                    If t(0) = "1" Then .CheckBox1.Checked = True Else .CheckBox1.Checked = False
                    If t(1) = "1" Then .CheckBoxGlj.Checked = True
                    If t(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf t(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf t(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf t(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf t(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = t(3)
                    End If
                    If t(4) = "1" Then .checkGljDetail.Checked = True
                    If t(5) = "1" Then .CheckNotShowFeeBase.Checked = True
                    If t(6) = "1" Then .CheckBoxChange.Checked = True
                    If t.Length >= 9 Then
                        If t(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If t(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If

                    End If
                Catch ex As Exception

                End Try
            End If

            .CheckBoxGlj.Text = "不打印取费基础"
            .ShowDialog()

            Dim onlyShowZCZCL As Boolean = True
            Dim ckbShowOtherrow As Boolean = False
            Dim ckbDYGCHL As String = Me.GeteOptionAddPar
            Dim sp As String = "%@*"

            Dim aryPars As String() = Split(ckbDYGCHL, sp)
            Dim isHoubeizhu As Boolean
            Dim isShowMemo As Boolean
            Dim str As String = ""
            ' Without a complete saved secondary option the dialog opens with defaults. Otherwise
            ' it opens prefilled with the saved values, so the user can change them.
            If aryPars.Length < 5 Then
                Dim frmP As New frmPriceZCSetup()
                With frmP
                    .CheckMemo.Enabled = False
                    .CheckBox1.Enabled = False
                    .CkbOtherRow.Checked = True
                    .TextBox1.Text = "材料单位工程耗量："
                    .ShowDialog()
                    mainMaterialMemo = .TextBox1.Text
                    isHoubeizhu = .CheckBox1.Checked
                    ckbShowOtherrow = .CkbOtherRow.Checked
                    onlyShowZCZCL = .CkbOnlyUsed.Checked
                    isShowMemo = .CheckMemo.Checked
                End With
                frmP.Close()
            Else
                mainMaterialMemo = aryPars(0)

                If aryPars(1) = "1" Then
                    isHoubeizhu = True
                Else
                    isHoubeizhu = False
                End If

                If aryPars(2) = "1" Then
                    ckbShowOtherrow = True
                Else
                    ckbShowOtherrow = False
                End If

                If aryPars(3) = "1" Then
                    onlyShowZCZCL = True
                Else
                    onlyShowZCZCL = False
                End If

                If aryPars(4) = "1" Then
                    isShowMemo = True
                Else
                    isShowMemo = False
                End If

                Dim frmP As New frmPriceZCSetup()

                With frmP
                    .TextBox1.Text = mainMaterialMemo
                    .CheckBox1.Checked = isHoubeizhu
                    .CkbOtherRow.Checked = ckbShowOtherrow
                    .CkbOnlyUsed.Checked = onlyShowZCZCL
                    .CheckMemo.Checked = isShowMemo
                    .ShowDialog()

                    mainMaterialMemo = .TextBox1.Text
                    isHoubeizhu = .CheckBox1.Checked
                    ckbShowOtherrow = .CkbOtherRow.Checked
                    onlyShowZCZCL = .CkbOnlyUsed.Checked
                    isShowMemo = .CheckMemo.Checked
                End With
                frmP.Close()

            End If

            ' Rebuilt in the same five-part "%@*" layout that WriteWorkSheet parses, with each
            ' flag written as "1" or "0".
            str = mainMaterialMemo
            If isHoubeizhu Then
                str += sp + "1"
            Else
                str += sp + "0"
            End If
            If ckbShowOtherrow Then
                str += sp + "1"
            Else
                str += sp + "0"
            End If
            If onlyShowZCZCL Then
                str += sp + "1"
            Else
                str += sp + "0"
            End If
            If isShowMemo Then
                str += sp + "1"
            Else
                str += sp + "0"
            End If
            Me.SaveOptionAddPar(str)
        End With

        ' The comparison with the loaded string keeps an unchanged format from being saved again.
        If Not f.st Is Nothing AndAlso Not f.st.Equals(aa) Then
            Me.SaveOption(f.st)
            SetReportFormat = True
        End If

    End Function

    ''' <summary>
    ''' Adds one page when curRow has passed the current page's last text row or is -1. newPrice
    ''' copies page 1; otherwise the current page is copied. For example, with 40 rows per page,
    ''' RowBegin 5, RowTextCount 30 and iPageCount 1, the last text row is 74, so curRow 75
    ''' triggers. iPageCount then becomes 2, and curRow comes back as 85. Errors are swallowed.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If
                    .ReDraw()
                    Try
                        ' Appends RowPageCount rows at the sheet's end, and the copied page is
                        ' pasted into them below. Failures are ignored, so paste and paging still
                        ' run.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try

                    ' A page break goes at the first appended row, so each copied page prints as
                    ' its own sheet page.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                    Dim i As Integer, j As Integer, k As Integer
                    ' The text rows take the height of the first text row and have every merge
                    ' removed. This undoes the merges that the copy brought in from earlier filled
                    ' rows.
                    k = .GetRowHeight(0, curRow, curSheet)
                    For i = curRow To curRow + RowTextCount - 1
                        .SetRowHeight(0, k, i, curSheet)
                        For j = 1 To .GetCols(curSheet)
                            .UnmergeCells(j, i, j, i)
                        Next
                    Next
                End If
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Scans only the header rows and the footer rows. When i reaches the row after the header it
    ''' jumps to the footer start, skipping the text area. Only the first {...} token in each cell
    ''' is replaced, and a cell is rewritten only when its text changed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            With cell
                For i As Integer = RowHeadBegin To RowBottonEnd
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For j As Integer = 1 To .GetCols(curSheet) - 1
                        Dim str As String = .GetCellString(j, i, curSheet) & ""
                        Dim old As String = str
                        If InStr(str, "{") > 0 And InStr(str, "}") > 0 And InStr(str, "{") < InStr(str, "}") Then
                            Dim temp As String = str.Substring(InStr(str, "{") - 1, InStr(str, "}") - InStr(str, "{") + 1)
                            If temp.ToUpper = "{deunit}".ToUpper Then
                                ' {deunit}, matched in any case, is replaced by the dtRow column
                                ' named by the token without its braces, so the column name
                                ' follows the cell's spelling.
                                str = Replace(str, temp, dtRow(temp.Substring(1, temp.Length - 2)))
                            ElseIf temp.ToUpper = "{DECODE}" Then

                                ' {DECODE}, matched in any case, becomes a comma-joined list of
                                ' this price's ration codes. It is empty when the price has no
                                ' rations.
                                Dim strSqlSW As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtsw As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSqlSW).Tables(0)
                                Dim dtswRow As DataRow
                                Dim StrCode As String = ""
                                Dim strO As String
                                For Each dtswRow In dtsw.Rows
                                    strO = Trim(dtswRow(0))
                                    ' Codes longer than 2 characters lose up to two leading
                                    ' non-digit characters. "AB1234" becomes "1234", "A12" becomes
                                    ' "12", "ABC12" becomes "C12", and "XY" stays as it is.
                                    If strO.Length > 2 Then
                                        If Not Left(strO, 1) = "0" And Not Left(strO, 1) = "1" And Not Left(strO, 1) = "2" And Not Left(strO, 1) = "3" And Not Left(strO, 1) = "4" And Not Left(strO, 1) = "5" And Not Left(strO, 1) = "6" And Not Left(strO, 1) = "7" And Not Left(strO, 1) = "8" And Not Left(strO, 1) = "9" Then
                                            strO = Right(strO, strO.Length - 1)
                                            If Not Left(strO, 1) = "0" And Not Left(strO, 1) = "1" And Not Left(strO, 1) = "2" And Not Left(strO, 1) = "3" And Not Left(strO, 1) = "4" And Not Left(strO, 1) = "5" And Not Left(strO, 1) = "6" And Not Left(strO, 1) = "7" And Not Left(strO, 1) = "8" And Not Left(strO, 1) = "9" Then
                                                strO = Right(strO, strO.Length - 1)
                                            End If
                                        End If
                                    End If
                                    StrCode = StrCode & "," & strO
                                Next
                                If StrCode.Length > 0 Then StrCode = Right(StrCode, StrCode.Length - 1)
                                str = Replace(str, temp, StrCode)
                            ElseIf temp = "{DECODEANDNUM}" Then
                                Dim strSqlSW As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtsw As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSqlSW).Tables(0)
                                Dim dtswRow As DataRow
                                Dim StrAmount As String = ""
                                Dim strO As String
                                For Each dtswRow In dtsw.Rows
                                    strO = Trim(dtswRow(0))
                                    If strO.Length > 2 Then
                                        If Not Left(strO, 1) = "0" And Not Left(strO, 1) = "1" And Not Left(strO, 1) = "2" And Not Left(strO, 1) = "3" And Not Left(strO, 1) = "4" And Not Left(strO, 1) = "5" And Not Left(strO, 1) = "6" And Not Left(strO, 1) = "7" And Not Left(strO, 1) = "8" And Not Left(strO, 1) = "9" Then
                                            strO = Right(strO, strO.Length - 1)
                                            If Not Left(strO, 1) = "0" And Not Left(strO, 1) = "1" And Not Left(strO, 1) = "2" And Not Left(strO, 1) = "3" And Not Left(strO, 1) = "4" And Not Left(strO, 1) = "5" And Not Left(strO, 1) = "6" And Not Left(strO, 1) = "7" And Not Left(strO, 1) = "8" And Not Left(strO, 1) = "9" Then
                                                strO = Right(strO, strO.Length - 1)
                                            End If
                                        End If
                                    End If
                                    StrAmount = StrAmount & "," & strO & "*" & Val(Trim(dtswRow(1) & ""))
                                Next
                                If StrAmount.Length > 0 Then StrAmount = Right(StrAmount, StrAmount.Length - 1)
                                str = Replace(str, temp, StrAmount)
                            End If
                        End If
                        If old <> str Then
                            .SetCellString(j, i, curSheet, str)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Fills row curRow from DtRow column by column. Each template field name is stripped of its
    ''' single delimiter character on each side, for example "{name}" to "name", and fields of 2
    ''' characters or fewer are skipped. Each column's error is swallowed on its own, so one missing
    ''' column does not stop the others.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try
            Dim strVal As String
            With cell
                For i As Integer = 1 To ColCount
                    Try
                        If strFiled(i).Length > 2 Then
                            strVal = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If strVal = "memo" Then
                                If dtMemo Is Nothing Then
                                    Dim strSqlVal As String
                                    ' Memos for all prices at once: each ration detail's resource
                                    ' code is joined to a union of codes and names from five price
                                    ' tables, keeping only non-blank memos.
                                    strSqlVal = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  " _
                                             & ", ProjPriceAndRation B " &
                                             ", (select manualcode gljcode,name from PriceManual " & _
                                             " union " & _
                                             "select materialcode gljcode,name from priceMaterial " & _
                                             " union select machinecode gljcode,name from pricemachine  " & _
                                             "union select assortcode gljcode,name from priceassort" &
                                             " union select Pricecode gljcode,name from ProjSemiPrice" &
                                             ") as C" & _
                                             " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, strSqlVal).Tables(0)
                                End If
                                ' Picks this price's memo by resource name. Single quotes in the
                                ' name are doubled so the filter parses, and the first match is
                                ' written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"

                                If dtMemo.DefaultView.Count >= 1 Then .SetCellString(i, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))


                            Else
                                ' Null values leave the cell blank. usercode is always written as
                                ' text. Other numeric values are written as numbers, except zero,
                                ' which stays blank; anything else is written as text.
                                If Not DtRow(strVal) Is System.DBNull.Value Then

                                    If strVal = "usercode" Then
                                        Dim s As String = DtRow(strVal)
                                        .SetCellString(i, curRow, curSheet, s)
                                    ElseIf (IsNumeric(DtRow(strVal))) Then
                                        Dim a As Decimal = CType(DtRow(strVal), Decimal)
                                        If Not a = 0 Then .SetCellDouble(i, curRow, curSheet, a)
                                    Else
                                        Dim s As String = DtRow(strVal)
                                        .SetCellString(i, curRow, curSheet, s)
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
End Class
