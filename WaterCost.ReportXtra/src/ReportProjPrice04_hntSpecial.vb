' Builds a unit-price analysis report in a Cell spreadsheet control: for each bill item returned
' by a stored procedure it copies a template page block, fills that page's head and foot
' placeholders, lists the item's fee rows with their resource detail rows, and then appends a
' main-material table. WriteWorkSheet drives the run. It calls InsertCopy, either this class's
' shared version or ReportCommon's, whenever the current body area overflows and a new page is
' needed. It calls ReportFillHeadBottonOther to expand ration-code placeholders and FillCellData
' to write a data row column by column. Layout and numbering come from an "@"-separated option
' string and a "%@*"-separated main-material string; SetReportFormat edits and saves both, and
' WriteWorkSheet prompts for the second when it is missing. The memo cache dtMemo and the heading
' text mainMaterialMemo are instance state shared by these methods.
Imports WaterCost.Module
Imports WaterCost.Report
Imports WaterCost.Win
Public Class ReportProjPrice04_hntSpecial
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B05、表尾增加主材列表(混凝土拌合物特殊格式)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Template workbook whose first page block, rows 1 to one page height, is copied for every
    ''' bill item and deleted at the end of WriteWorkSheet.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(单列主材).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Heading printed above the main-material table. It comes from the first "%@*" part of the
    ''' saved add-on option or from the text typed in frmPriceZCSetup, and both WriteWorkSheet and
    ''' SetReportFormat overwrite it.
    ''' </summary>
    Dim mainMaterialMemo As String
    ''' <summary>
    ''' Cache of ration-detail memos read by FillCellData. It is loaded when the first memo column
    ''' is written and set to Nothing at the start of each WriteWorkSheet run, so every run queries
    ''' current data once.
    ''' </summary>
    Dim dtMemo As DataTable
    ''' <summary>
    ''' Every return path gives True, including the early exit for a bad fee method; errors inside
    ''' the main loop are shown in a message box instead. Pages are appended after the template
    ''' block, which counts as page 0. rowNum counts the pages added and is advanced by InsertCopy
    ''' through its ByRef argument. A page of height rowTitle spans rows rowNum*rowTitle+1 to
    ''' (rowNum+1)*rowTitle, and its body starts RowHead rows in and is RowText rows long.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
            ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim da As DataRow

        Dim endcol As Integer
        Dim rowTitle As Integer
        Dim RowHead As Integer
        Dim ColName() As String
        Dim RowText As Integer
        Dim colWidth() As Integer

        Dim rowNum As Integer
        Dim i As Integer

        Dim showMum As Integer
        Dim sortByRatoinID As Integer
        Dim nlb As Integer
        Dim intGljDetail As Integer
        Dim intNo As Integer
        Dim priceId As Integer
        Dim strqueyao As String = ""

        Dim priceType As Integer = 0
        Dim blnPrice As Boolean = False
        Dim blnIsput As Boolean = False
        Dim blnNotShowFeeBase As Boolean = True

        Dim strPrice As String
        Dim splitNum() As String
        Dim str() As String
        Me.dtMemo = Nothing
        Dim strOption As String = Me.LoadOption()
        Try

            ' Option fields: 0 is the price type (1 or else 0); 1 copies price into quantity on
            ' every fee row; 2 is the numbering style 10/20/30/40/50; 3 holds space-separated
            ' custom labels, read only for style 50; 4 is detail mode; 5 equal to 1 shows the fee
            ' base; 6 swaps percent rows. A short string throws into the empty handler, so fields
            ' read earlier keep their values. For example, "0@1@20" sets blnPrice and nlb 20, then
            ' fails at field 4, leaving intGljDetail 0, blnNotShowFeeBase True and blnIsput False.
            str = strOption.Split("@")

            If str(0) = "1" Then priceType = 1
            If str(1) = "1" Then blnPrice = True
            nlb = Int(str(2))
            If str(2) = "50" Then '特殊的分隔符
                splitNum = str(3).Split(" ")
            End If
            intGljDetail = Int(str(4))


            If str(5) = "1" Then blnNotShowFeeBase = False
            If str(6) = "1" Then blnIsput = True
        Catch ex As Exception

        End Try


        ' Batch runs skip the sort dialog and pass sort 0 with showMum at its default 0. Otherwise
        ' both values are read from frmTableSortSel after its modal dialog closes.
        If ReportIsBatchCreate Then
            sortByRatoinID = 0
        Else
            Dim sel As New frmTableSortSel()
            With sel
                .SQLCON = _item.Connection
                .ShowDialog()
                sortByRatoinID = .lX
                showMum = .iD

            End With
            sel.Close()
        End If


        Dim strTempGLJ As String
        ' The three numbers are concatenated into the EXEC text. Each row of the first result
        ' table is read below by priceid, SortID, FeesortId, code and name.
        Dim sql1 As String = " exec PR_Report_ProjPrice  " & priceType & ", " & sortByRatoinID & "," & showMum & " "

        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql1).Tables(0)

        ' Every main material is listed, using the limit price unless that is 0. Amount and total
        ' are zero columns typed as four-decimal numbers, so they can later take quantities from
        ' the per-item query. The table is copied per bill item when unused materials must also be
        ' listed.
        Dim dtMainMate As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)

        ' Each row gets these columns filled in the loop below, so it carries SortName and
        ' SortCode when it is handed to the head and foot fill routines.
        dt.Columns.Add(New DataColumn("SortName", GetType(String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(String)))

        Dim fpb As New frmReportPB
        fpb.Show()

        Dim strsortname As String = ""
        Dim SortID As Object
        Dim BlendCode As String = ""
        Dim j As Integer
        ' First ItemSetup row, passed to ReportCommon.ReportFillHeadBotton for every page.
        Dim drSet As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        ' Fee-method tree rows, filtered below by treeid to find the fee row whose calculation
        ' base is {价差}.
        Dim dtTreeCode As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        Try

            With cell
                ' rowTitle, RowText, endcol, RowHead, ColName and colWidth are assigned nowhere
                ' else in this method, so all page arithmetic below depends on the values this
                ' call supplies.
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, rowTitle, RowText, endcol, RowHead, ColName, colWidth, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, beginSheetIndex, ColName, RowHead, RowText, endcol)

                ' The progress maximum is the procedure's full row count, including duplicate
                ' items that print no page.
                fpb.setPB(dt.Rows.Count, 0, ReportName)
                Dim strRartcode As New ArrayList
                Dim blnAdd As Boolean = True
                Me.mainMaterialMemo = ""
                Dim onlyExistMain As Boolean = True
                Dim hasOtherMainRow As Boolean = False
                Dim blnBasePrice As Boolean
                Dim blnCheckMemo As Boolean
                ' The add-on option has five "%@*" parts: heading text, then 1/0 flags for
                ' printing price and total, an extra title row, listing only used materials, and a
                ' memo column. For example, "Main%@*1%@*0%@*1%@*0" prints prices and lists only
                ' used materials, without a title row or memo.
                Dim strGeteOptionAddPar() As String = Split(Me.GeteOptionAddPar(), "%@*")
                Dim strAddpar As String = ""
                ' With fewer than five parts the settings are asked for in frmPriceZCSetup and
                ' saved in the same layout, so later runs read them without the dialog.
                If strGeteOptionAddPar.Length < 5 Then  '少于5项说明没有保存过主材列表
                    strAddpar = ""
                    Dim sel As New frmPriceZCSetup
                    With sel
                        .ShowDialog()
                        Me.mainMaterialMemo = .TextBox1.Text
                        blnBasePrice = .CheckBox1.Checked
                        hasOtherMainRow = .CkbOtherRow.Checked
                        onlyExistMain = .CkbOnlyUsed.Checked
                        blnCheckMemo = .CheckMemo.Checked
                    End With
                    sel.Close()
                    strAddpar = Me.mainMaterialMemo
                    If blnBasePrice Then
                        strAddpar = strAddpar & "%@*" & "1"
                    Else
                        strAddpar = strAddpar & "%@*" & "0"
                    End If

                    If hasOtherMainRow Then
                        strAddpar = strAddpar & "%@*" & "1"
                    Else
                        strAddpar = strAddpar & "%@*" & "0"
                    End If

                    If onlyExistMain Then
                        strAddpar = strAddpar & "%@*" & "1"
                    Else
                        strAddpar = strAddpar & "%@*" & "0"
                    End If

                    If blnCheckMemo Then
                        strAddpar = strAddpar & "%@*" & "1"
                    Else
                        strAddpar = strAddpar & "%@*" & "0"
                    End If
                    Me.SaveOptionAddPar(strAddpar)
                Else
                    ' Any part other than exactly "1" counts as off.
                    mainMaterialMemo = strGeteOptionAddPar(0)
                    If strGeteOptionAddPar(1) <> "1" Then
                        blnBasePrice = False
                    Else
                        blnBasePrice = True
                    End If

                    If strGeteOptionAddPar(2) <> "1" Then
                        hasOtherMainRow = False
                    Else
                        hasOtherMainRow = True
                    End If
                    If strGeteOptionAddPar(3) <> "1" Then
                        onlyExistMain = False
                    Else
                        onlyExistMain = True
                    End If
                    If strGeteOptionAddPar(4) <> "1" Then
                        blnCheckMemo = False
                    Else
                        blnCheckMemo = True
                    End If
                End If

                ' Each result row is one bill item. A True result from PBAdd ends the loop early,
                ' and the pages already written are kept.
                For Each da In dt.Rows
                    If fpb.PBAdd(1) Then Exit For
                    priceId = da.Item("priceid")
                    ' With price type 0, a priceid already seen gets no page of its own, so an
                    ' item returned in several rows prints once; ArrayList.Contains compares the
                    ' boxed integers by value. Other price types print every row.
                    If priceType = 0 Then

                        If strRartcode.Contains(priceId) Then
                            blnAdd = False
                        Else
                            strRartcode.Add(priceId)
                            blnAdd = True
                        End If
                    Else
                        blnAdd = True
                    End If


                    strsortname = ""
                    BlendCode = ""
                    SortID = da.Item("SortID")
                    ' TOP 1 limits the result to 0 or 1 rows. SortName and SortCode stay empty
                    ' unless this priceid has a ProjTable row with this SortID.
                    Dim sql As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & SortID & "  order by B.sortid ", priceId)
                    Dim DTsort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
                    If DTsort.Rows.Count = 1 Then '有且只有一个换算子目时
                        strsortname = DTsort.Rows(0).Item("SortName")
                        BlendCode = DTsort.Rows(0).Item("SortCode")
                    End If
                    ' These are set even for duplicate rows that print no page.
                    da.Item("SortName") = strsortname
                    da.Item("SortCode") = BlendCode

                    If blnAdd Then
                        ' Detail-row numbering restarts at each bill item.
                        intNo = 0
                        Dim fee As ProjFee
                        Dim treeId As Integer = da.Item("FeesortId")
                        ' A negative fee method stops the report. The progress form is closed and
                        ' the method returns before page setup and before the template block is
                        ' removed, leaving any pages already made in the sheet.
                        If treeId < 0 Then
                            MessageBox.Show("清单项【" & da.Item("code") & "  " & da.Item("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            fpb.Close()
                            fpb = Nothing
                            Return True
                        End If
                        fee = ProjFee.GetProjFee(_item.Connection, treeId)
                        Dim dtGLJ As DataTable, dtRationDetail As DataTable
                        ' dtGLJ and dtRationDetail are assigned only through this call. dtGLJ
                        ' supplies the fee rows printed in order, and dtRationDetail the resource
                        ' rows filtered by GljSort below.
                        fee.GetReportPriceFee(priceId, dtGLJ, dtRationDetail, Nothing)

                        ' Added so the {价差} row and the row after it can carry the fixed memo
                        ' texts set below.
                        dtGLJ.Columns.Add(New DataColumn("memo", GetType(String)))

                        ' Opens this item's page. The value -1 forces a copy of the template block
                        ' (rows 1 to rowTitle) to the sheet end and advances rowNum by one.
                        ' Because a literal is passed, no curRow comes back, so the body start is
                        ' recomputed just below.
                        ReportCommon.InsertCopy(cell, beginSheetIndex, rowNum, -1, rowTitle, RowText, RowHead, endcol, True)

                        ' All three fill routines get the new page's head rows and its foot rows
                        ' after the body. For example, rowTitle 30, RowHead 5 and RowText 20 on
                        ' page 1 give head rows 31 to 35 and foot rows 55 to 60.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, beginSheetIndex, da, rowNum * rowTitle + 1, _
                            rowNum * rowTitle + RowHead, rowNum * rowTitle + RowHead + RowText, _
                            (rowNum + 1) * rowTitle, priceType)
                        ReportFillHeadBottonOther(_item, cell, beginSheetIndex, da, rowNum * rowTitle + 1, _
                            rowNum * rowTitle + RowHead, rowNum * rowTitle + RowHead + RowText, _
                            (rowNum + 1) * rowTitle)
                        ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, da, rowNum * rowTitle + 1, _
                            rowNum * rowTitle + RowHead, rowNum * rowTitle + RowHead + RowText, _
                            (rowNum + 1) * rowTitle, drSet)

                        ' First body row of the new page, 35 in the example above. ClearArea then
                        ' empties the RowText body rows copied from the template.
                        Dim curRow As Integer = rowNum * rowTitle + RowHead
                        .ClearArea(1, curRow, endcol, curRow + RowText - 1, beginSheetIndex, 1)


                        ' i1 ends as the index of the last fee row whose fee base is {价差}, or 0 if
                        ' there is none. A fee row whose treeid has no ItemFetchFee row throws,
                        ' which ends the run through the outer handler.
                        Dim i1 As Integer = 0
                        For i = 0 To dtGLJ.Rows.Count - 1
                            dtTreeCode.DefaultView.RowFilter = "treeid=" & dtGLJ.Rows(i).Item(0)
                            If dtTreeCode.DefaultView(0).Item("calbase") = "{价差}" Then
                                i1 = i
                            End If
                        Next
                        strPrice = Resource.Items("Report_ProjPrice_hntSpecial").Replace("{0}", priceId)

                        Dim DTfla As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strPrice).Tables(0)
                        ' When this per-item query returns rows, its first row overrides the two
                        ' fee rows after the {价差} row. The next row takes total, price and amount;
                        ' the one after takes the limit total and limit price with the same
                        ' amount. Indexes past the table end throw into the empty handler, keeping
                        ' whatever was already assigned.
                        If DTfla.Rows.Count >= 1 Then
                            Try
                                dtGLJ.Rows(i1).Item("memo") = "=5.1-5.2"
                                dtGLJ.Rows(i1 + 1).Item("memo") = "提供子单价分析表，含拌制费"
                                dtGLJ.Rows(i1 + 1).Item("total") = DTfla.Rows(0).Item("total")
                                dtGLJ.Rows(i1 + 1).Item("price") = DTfla.Rows(0).Item("price")
                                dtGLJ.Rows(i1 + 2).Item("total") = DTfla.Rows(0).Item("totalLimit")
                                dtGLJ.Rows(i1 + 2).Item("price") = DTfla.Rows(0).Item("limitprice")
                                dtGLJ.Rows(i1 + 1).Item("amount") = DTfla.Rows(0).Item("amount")
                                dtGLJ.Rows(i1 + 2).Item("amount") = DTfla.Rows(0).Item("amount")
                            Catch ex As Exception

                            End Try

                        End If

                        ' Each fee row can be rewritten by up to three steps, in this order,
                        ' before printing. For a % row with price 5 and amount 100, showing the
                        ' fee base gives amount 5 and price 0. The swap then gives amount 0 and
                        ' price 5. blnPrice finally copies price into amount on every row and
                        ' zeroes the price.
                        For Each dr As DataRow In dtGLJ.Rows
                            If Not blnNotShowFeeBase Then
                                If dr.Item("unit") = "%" And dr.Item("price") IsNot DBNull.Value Then
                                    dr.Item("amount") = dr.Item("price")
                                    dr.Item("price") = 0
                                End If
                            End If

                            '进行了交换
                            If blnIsput Then
                                If dr.Item("unit") = "%" And dr.Item("price") IsNot DBNull.Value Then
                                    Dim intTemp As Object = dr.Item("amount")
                                    dr.Item("amount") = dr.Item("price")
                                    dr.Item("price") = intTemp
                                End If
                            End If

                            '进行了数量不含量的处理
                            If blnPrice Then
                                dr.Item("amount") = dr.Item("price")
                                dr.Item("price") = 0
                            End If

                            ' The formula type is placed inside a RowFilter "in (...)" clause, so
                            ' it lists GljSort values; an empty result means no detail rows. Type
                            ' "16" rows are not printed themselves and are expanded into their
                            ' detail rows instead.
                            strTempGLJ = fee.GetFormulaType(dr(2))

                            ' curRow is passed ByRef. When the body is full, a new page is added
                            ' and curRow moves to its first body row before the fill.
                            If strTempGLJ <> "16" Then
                                ReportCommon.InsertCopy(cell, beginSheetIndex, rowNum, curRow, rowTitle, RowText, RowHead, endcol, False)
                                ReportCommon.FillCellData(cell, beginSheetIndex, dr, curRow, endcol, ColName, colWidth)
                                curRow += 1
                            End If

                            Dim listUserCode() As String = Nothing
                            If strTempGLJ = "16" Then
                                ' The fee row's UserCode holds space-separated codes handed to its
                                ' detail rows in order. When there are fewer codes than detail
                                ' rows, the later rows keep their own UserCode.
                                listUserCode = CType(dr.Item("UserCode"), String).Split(" ")
                            End If


                            ' Detail mode 1 expands only type "16" rows; for other types only the
                            ' fee row itself is printed.
                            If intGljDetail = 1 Then
                                '这里是定额人材机组织
                                If strTempGLJ <> "" Then

                                    dtRationDetail.DefaultView.RowFilter = "GljSort in (" & strTempGLJ & ")"

                                    For j = 0 To dtRationDetail.DefaultView.Count - 1

                                        If strTempGLJ = "16" Then
                                            If j < listUserCode.Length Then
                                                dtRationDetail.DefaultView(j).Row.Item("UserCode") = listUserCode(j)
                                            End If
                                            ReportCommon.InsertCopy(cell, beginSheetIndex, rowNum, curRow, rowTitle, RowText, RowHead, endcol, False)
                                            FillCellData(cell, beginSheetIndex, dtRationDetail.DefaultView(j).Row, curRow, endcol, ColName, colWidth, priceId)
                                            curRow += 1
                                        End If
                                    Next

                                End If

                            Else
                                '这里普通人材机的组织
                                If strTempGLJ <> "" Then

                                    dtRationDetail.DefaultView.RowFilter = "GljSort in (" & strTempGLJ & ")"
                                    ' intNo restarts at 0 for each fee row's detail list. With
                                    ' blnPrice, numbering instead runs on across the whole bill
                                    ' item from the reset made when its page opened.
                                    If Not blnPrice Then
                                        intNo = 0
                                    End If

                                    For j = 0 To dtRationDetail.DefaultView.Count - 1
                                        ' When the fee base is shown, percent detail rows print
                                        ' with zero price and amount and the unit 元. FillCellData
                                        ' leaves those zeros blank.
                                        If Not blnNotShowFeeBase AndAlso (dtRationDetail.DefaultView(j).Row.Item("unit") = "%") Then
                                            dtRationDetail.DefaultView(j).Row.Item("price") = 0
                                            dtRationDetail.DefaultView(j).Row.Item("amount") = 0
                                            dtRationDetail.DefaultView(j).Row.Item("unit") = "元"
                                        End If
                                        '插入子单价前新插入行
                                        If strTempGLJ = "16" Then
                                            If j < listUserCode.Length Then
                                                dtRationDetail.DefaultView(j).Row.Item("UserCode") = listUserCode(j)
                                            End If
                                        End If
                                        ' The unqualified InsertCopy and FillCellData are the ones
                                        ' defined in this class. This FillCellData also fills the
                                        ' memo column from dtMemo.
                                        InsertCopy(cell, beginSheetIndex, rowNum, curRow, rowTitle, RowText, RowHead, endcol, False)
                                        FillCellData(cell, beginSheetIndex, dtRationDetail.DefaultView(j).Row, curRow, endcol, ColName, colWidth, priceId)

                                        ' Numbers go into column 1 and count only non-16 detail
                                        ' rows. Style 10 writes nothing, 20 gives 1, 30 gives (1),
                                        ' 40 gives 1), and 50 takes the intNo-th custom label.
                                        ' Past the last label strqueyao keeps its previous text,
                                        ' so labels "a b" number three rows a, b, b.
                                        If strTempGLJ <> "16" Then
                                            intNo = intNo + 1
                                            If nlb = 10 Then
                                            ElseIf nlb = 20 Then
                                                strqueyao = intNo.ToString
                                                cell.SetCellString(1, curRow, beginSheetIndex, strqueyao)
                                            ElseIf nlb = 30 Then
                                                strqueyao = "(" & intNo.ToString & ")"
                                                cell.SetCellString(1, curRow, beginSheetIndex, strqueyao)
                                            ElseIf nlb = 40 Then
                                                strqueyao = intNo.ToString & ")"
                                                cell.SetCellString(1, curRow, beginSheetIndex, strqueyao)
                                            ElseIf nlb = 50 Then
                                                If UBound(splitNum) >= intNo - 1 Then
                                                    strqueyao = splitNum(intNo - 1)
                                                End If
                                                cell.SetCellString(1, curRow, beginSheetIndex, strqueyao)
                                            End If
                                        End If
                                        curRow += 1
                                    Next

                                End If
                            End If

                        Next
                        ' Leaves one empty row between the fee listing and the main-material
                        ' table.
                        curRow = curRow + 1


                        Dim DtSumMainMaterail As DataTable
                        '查询本清单所使用的相关主材信息
                        strPrice = Resource.Items("Report_ProjPrice_SumMaterial_hntSpecial").Replace("{0}", priceId).Replace("{1}", 1)

                        ' Main materials used by this bill item come from a resource query with
                        ' {0} set to the priceid and {1} set to 1. The rows are read below by
                        ' Name, Unit, Amount, Price, total and Memo.
                        DtSumMainMaterail = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strPrice).Tables(0)
                        Dim dtAllMain As DataTable = dtMainMate.Copy
                        Dim dtresult As DataTable

                        dtresult = DtSumMainMaterail
                        ' To list every main material, a fresh copy of the full list takes amount,
                        ' price, total and unit from used rows with the same Name. Unmatched
                        ' materials keep amount and total 0, and with duplicate names the last
                        ' matching used row wins.
                        If Not onlyExistMain Then
                            For i = 0 To dtAllMain.Rows.Count - 1
                                For j = 0 To DtSumMainMaterail.Rows.Count - 1
                                    If DtSumMainMaterail.Rows(j).Item("Name") = dtAllMain.Rows(i).Item("Name") Then
                                        dtAllMain.Rows(i).Item("Amount") = DtSumMainMaterail.Rows(j).Item("Amount")
                                        dtAllMain.Rows(i).Item("Price") = DtSumMainMaterail.Rows(j).Item("Price")
                                        dtAllMain.Rows(i).Item("total") = DtSumMainMaterail.Rows(j).Item("total")
                                        dtAllMain.Rows(i).Item("unit") = DtSumMainMaterail.Rows(j).Item("unit")
                                    End If
                                Next
                            Next
                            dtresult = dtAllMain
                        End If
                        '增加主材插入行
                        If dtresult.Rows.Count > 0 Then
                            ' The heading is written only when there is at least one material.
                            ' With the extra title row, the heading spans all columns and a
                            ' column-label row follows; otherwise heading and labels share one
                            ' row.
                            ReportCommon.InsertCopy(cell, beginSheetIndex, rowNum, curRow, rowTitle, RowText, RowHead, endcol, False)
                            cell.MergeCells(1, curRow, 2, curRow)
                            If hasOtherMainRow Then   '是否有其他插入行
                                cell.SetCellString(1, curRow, 0, Me.mainMaterialMemo)
                                cell.MergeCells(1, curRow, endcol, curRow)
                                curRow += 1
                                cell.SetCellString(1, curRow, 0, "编号")

                                cell.SetCellString(2, curRow, 0, "名称及规格")
                                cell.SetCellString(3, curRow, 0, "单位")
                                cell.SetCellString(4, curRow, 0, "数量")
                                If blnCheckMemo Then
                                    cell.SetCellString(7, curRow, 0, "备注")
                                End If
                                If blnBasePrice Then
                                    cell.SetCellString(5, curRow, 0, "单价")
                                    cell.SetCellString(6, curRow, 0, "合计")
                                    cell.SetCellString(7, curRow, 0, "备注")
                                Else
                                    ' Without prices, columns 5 to 7 become a single memo cell.
                                    cell.SetCellString(5, curRow, 0, "备注")
                                    cell.MergeCells(5, curRow, 7, curRow)
                                End If

                                cell.SetCellAlign(4, curRow, 0, 36)
                                cell.SetCellAlign(5, curRow, 0, 36)
                                cell.SetCellAlign(6, curRow, 0, 36)
                                cell.SetCellAlign(7, curRow, 0, 36)
                                curRow += 1
                            Else

                                cell.SetCellString(1, curRow, 0, Me.mainMaterialMemo)
                                cell.SetCellString(3, curRow, 0, "单位")
                                cell.SetCellString(4, curRow, 0, "数量")
                                If blnBasePrice Then
                                    cell.SetCellString(5, curRow, 0, "单价")
                                    cell.SetCellString(6, curRow, 0, "合计")
                                End If
                                If blnCheckMemo Then
                                    cell.SetCellString(7, curRow, 0, "备注")
                                End If

                                cell.SetCellAlign(4, curRow, 0, 36)
                                cell.SetCellAlign(5, curRow, 0, 36)
                                cell.SetCellAlign(6, curRow, 0, 36)
                                cell.SetCellAlign(7, curRow, 0, 36)
                                curRow += 1
                            End If
                        End If

                        '插入主材数量
                        intNo = 0
                        ' Material rows go through InsertCopy like fee rows, so a long list
                        ' continues on a new page.
                        For i = 0 To dtresult.Rows.Count - 1
                            Dim strMeo As String = dtresult.Rows(i).Item("Memo") & ""
                            ' Only the tags [01] to [15] are stripped; any other bracketed text
                            ' stays in the printed memo. A null memo prints empty.
                            strMeo = strMeo.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                            dtresult.Rows(i).Item("Memo") = strMeo

                            ' Zeroed price and total print as blank cells, because FillCellData
                            ' skips zero numbers.
                            If Not blnBasePrice Then
                                dtresult.Rows(i).Item("price") = 0
                                dtresult.Rows(i).Item("total") = 0
                            End If
                            InsertCopy(cell, beginSheetIndex, rowNum, curRow, rowTitle, RowText, RowHead, endcol, False)
                            FillCellData(cell, beginSheetIndex, dtresult.Rows(i), curRow, endcol, ColName, colWidth, priceId)
                            ' With the extra title row, column 1 gets a running number starting at
                            ' 1. Without prices, the cleaned memo goes into the merged columns 5
                            ' to 7.
                            If hasOtherMainRow Then
                                cell.SetCellString(1, curRow, 0, 1 + i)
                                If Not blnBasePrice Then
                                    cell.MergeCells(5, curRow, 7, curRow)
                                    cell.SetCellString(5, curRow, 0, dtresult.Rows(i).Item("Memo") & "")
                                    cell.SetCellAlign(5, curRow, 0, 33)
                                End If
                            End If
                            intNo = intNo + 1
                            curRow += 1
                        Next
                        ' The remaining body rows of the last page get the same 5-to-7 merge. The
                        ' upper bound is the last body row of page rowNum.
                        For i = curRow To rowNum * rowTitle + RowText + RowHead - 1
                            If hasOtherMainRow And Not blnBasePrice Then
                                cell.MergeCells(5, i, 7, i)
                            End If
                        Next

                        curRow += 1

                    End If
                Next
            End With
        Catch ex As Exception
            ' Any error stops the loop here, and da, when set, is the bill item that failed. Page
            ' setup and template removal still run afterwards.
            MessageBox.Show("单价生成错误" & If(da Is Nothing, "", "，错误位置在清单项【" & da.Item("code") & "  " & da.Item("name") & "】") & "！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

        End Try

        Dim setpg As New ReportXtra.SetPage()
        ' setP receives the number of pages added and the page height.
        SetPage.setP(cell, rowNum, rowTitle)


        ' The template block occupies rows 1 to rowTitle. It is deleted only when at least one
        ' page was copied from it, so a run that made no page keeps the template.
        If rowNum > 0 Then
            cell.DeleteRow(1, rowTitle, 0)
        End If
        fpb.Close()
        fpb = Nothing
        Return True
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the two option dialogs, each pre-filled from its saved string, and saves both. True is
    ''' returned only when the main option string from frmReportProjPrice is new; otherwise the
    ''' implicit default False is returned. The main-material settings are saved either way.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim option1 As String
        Try
            ' A failing load leaves option1 Nothing, so the dialog opens with its own defaults.
            option1 = Me.LoadOption()
        Catch ex As Exception
        End Try
        Dim dlg As New frmReportProjPrice
        Dim str() As String
        With dlg
            If option1 IsNot Nothing Then
                Try
                    ' Field positions match the parsing in WriteWorkSheet, and a short string
                    ' stops presetting at the first missing field. CheckBox1, CkbTotalEnd and
                    ' CkbPriceEnd are unchecked for other values; the other checkboxes are only
                    ' ever checked.
                    str = option1.Split("@")

                    If str(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If

                    If str(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If
                    If str(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf str(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf str(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf str(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf str(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = str(3)
                    End If

                    If str(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If str(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If str(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If

                    ' Fields 7 and 8 exist only in strings with at least nine parts, and
                    ' WriteWorkSheet does not read them.
                    If str.Length >= 9 Then
                        If str(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If str(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If

                    End If
                Catch ex As Exception

                End Try

            End If
            ' The caption is replaced each time before the dialog opens.
            .CheckBoxGlj.Text = "不打印取费基础"
            .ShowDialog()
        End With

        Dim blnOnlyExistMain As Boolean = True    '只包含已使用的主材料
        Dim blnHasOtherMainRow As Boolean = False  '是否包含其他插入行
        '查找保存的是否包含主材单价信息
        Dim strGeteOptionAddPar() As String = Split(Me.GeteOptionAddPar(), "%@*")
        Dim hasMainMater As Boolean  '是否包含上面主材信息
        Dim blnCheckMemo As Boolean
        Dim strAddpar As String = ""
        ' With no saved main-material string the dialog opens empty. Otherwise it opens pre-filled
        ' from the saved parts, and the edited values replace them.
        If strGeteOptionAddPar.Length < 5 Then  '少于5项说明没有保存过主材列表
            Dim sel As New frmPriceZCSetup
            With sel
                .ShowDialog()
                Me.mainMaterialMemo = .TextBox1.Text
                hasMainMater = .CheckBox1.Checked
                blnHasOtherMainRow = .CkbOtherRow.Checked
                blnOnlyExistMain = .CkbOnlyUsed.Checked
                blnCheckMemo = .CheckMemo.Checked
            End With
            sel.Close()
        Else
            mainMaterialMemo = strGeteOptionAddPar(0)
            If strGeteOptionAddPar(1) <> "1" Then
                hasMainMater = False
            Else
                hasMainMater = True
            End If

            If strGeteOptionAddPar(2) <> "1" Then
                blnHasOtherMainRow = False
            Else
                blnHasOtherMainRow = True
            End If
            If strGeteOptionAddPar(3) <> "1" Then
                blnOnlyExistMain = False
            Else
                blnOnlyExistMain = True
            End If

            If strGeteOptionAddPar(4) <> "1" Then
                blnCheckMemo = False
            Else
                blnCheckMemo = True
            End If
            Dim sel As New frmPriceZCSetup
            With sel
                .TextBox1.Text = mainMaterialMemo
                .CheckBox1.Checked = hasMainMater
                .CkbOtherRow.Checked = blnHasOtherMainRow
                .CkbOnlyUsed.Checked = blnOnlyExistMain
                .CheckMemo.Checked = blnCheckMemo

                .ShowDialog()
                Me.mainMaterialMemo = .TextBox1.Text
                hasMainMater = .CheckBox1.Checked
                blnHasOtherMainRow = .CkbOtherRow.Checked
                blnOnlyExistMain = .CkbOnlyUsed.Checked
                blnCheckMemo = .CheckMemo.Checked
            End With
            sel.Close()
        End If

        ' Rebuilt in the same five-part layout WriteWorkSheet reads, and saved on every call even
        ' when nothing changed.
        strAddpar = Me.mainMaterialMemo
        If hasMainMater Then
            strAddpar = strAddpar & "%@*" & "1"
        Else
            strAddpar = strAddpar & "%@*" & "0"
        End If

        If blnHasOtherMainRow Then
            strAddpar = strAddpar & "%@*" & "1"
        Else
            strAddpar = strAddpar & "%@*" & "0"
        End If

        If blnOnlyExistMain Then
            strAddpar = strAddpar & "%@*" & "1"
        Else
            strAddpar = strAddpar & "%@*" & "0"
        End If

        If blnCheckMemo Then
            strAddpar = strAddpar & "%@*" & "1"
        Else
            strAddpar = strAddpar & "%@*" & "0"
        End If
        Me.SaveOptionAddPar(strAddpar)
        ' The main option is saved, and True returned, only when the dialog result is not Nothing
        ' and differs from the loaded string.
        If dlg.st IsNot Nothing AndAlso Not dlg.st.Equals(option1) Then
            Me.SaveOption(dlg.st)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Starts a new page when curRow has passed the last body row of page iPageCount or equals -1.
    ''' It copies either the template block (newPrice) or the current page, inserts RowPageCount
    ''' rows at the sheet end, sets a page break and pastes there. It then advances iPageCount and
    ''' moves curRow to the new page's first body row, which it clears. Example: RowPageCount 30,
    ''' RowBegin 5, RowTextCount 20 and iPageCount 1 give a last body row of 54, so curRow 55 opens
    ''' page 2 with curRow 65.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer _
                                   , ByRef curRow As Integer, ByVal RowPageCount As Integer, _
                                    ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, _
                                        ByVal newPrice As Boolean)
        Try
            Dim cell1 As AxCELL50Lib.AxCell = cell
            If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                '复制内容到剪贴板
                If newPrice Then
                    cell1.CopyRange(1, 1, ColCount, RowPageCount)
                Else
                    cell1.CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                End If

                cell1.ReDraw()
                '插入行
                Try

                    ' A failing insert is ignored, and the page break and paste still run.
                    cell1.InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                Catch ex As Exception

                End Try

                ' Both positions are computed from the row count after insertion, which is the
                ' first of the RowPageCount new rows.
                cell1.SetRowPageBreak(cell1.GetRows(curSheet) - RowPageCount, 1)
                '粘贴内容
                cell1.Paste(1, cell1.GetRows(curSheet) - RowPageCount, 0, 1, 0)
                iPageCount += 1
                '清空其内容 保留标尺
                curRow = iPageCount * RowPageCount + RowBegin
                cell1.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
            End If
            cell1 = Nothing
        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Replaces the first {...} token in each head and foot cell of one page. {deunit} takes the
    ''' row's deunit column, {DECODE} a comma list of the item's ration codes, and {DECODEANDNUM}
    ''' the same list with each code followed by * and its amount. Columns run from 1 to one less
    ''' than the sheet's column count. Any error ends the scan silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, _
            ByVal curSheet As Integer, ByVal dtRow As DataRow, _
        ByVal RowHeadBegin As Integer, _
        ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim i As Integer
            Dim i1 As Integer
            Dim strFormat As String
            Dim strFill As String
            Dim strSql As String
            Dim strTemp As String = ""
            Dim strDecodeNum As String = ""
            Dim strDecodeCode As String
            Dim dtDecode As DataTable
            Dim strDecodeInfo As String
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    ' Jumps over the body rows between head and foot.
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    For i1 = 1 To .GetCols(curSheet) - 1
                        strFormat = .GetCellString(i1, i, curSheet) & ""
                        strFill = strFormat
                        If InStr(strFormat, "{") > 0 And InStr(strFormat, "}") > 0 And InStr(strFormat, "{") < InStr(strFormat, "}") Then
                            ' Takes the text from the first { to the first } inclusive. A cell
                            ' holding two different tokens has only the first handled, though
                            ' every copy of that token in the cell is replaced.
                            strDecodeCode = strFormat.Substring(InStr(strFormat, "{") - 1, InStr(strFormat, "}") - InStr(strFormat, "{") + 1)
                            ' {deunit} and {DECODE} match in any letter case; {DECODEANDNUM}
                            ' matches only in upper case.
                            If strDecodeCode.ToUpper = "{deunit}".ToUpper Then
                                strFormat = Replace(strFormat, strDecodeCode, dtRow.Item(strDecodeCode.Substring(1, strDecodeCode.Length - 2)))

                            ElseIf strDecodeCode.ToUpper = "{DECODE}" Then
                                strTemp = ""

                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow.Item("priceId"))
                                dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                                For Each dr As DataRow In dtDecode.Rows
                                    strDecodeInfo = Trim(dr.Item(0))
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters: AB1234 and A1234 both become 1234.
                                    ' Codes of two characters or fewer stay whole.
                                    If strDecodeInfo.Length > 2 _
                                    AndAlso Left(strDecodeInfo, 1) <> "0" And Left(strDecodeInfo, 1) <> "1" And Left(strDecodeInfo, 1) <> "2" _
                                    And Left(strDecodeInfo, 1) <> "3" And Left(strDecodeInfo, 1) <> "4" And Left(strDecodeInfo, 1) <> "5" _
                                    And Left(strDecodeInfo, 1) <> "6" And Left(strDecodeInfo, 1) <> "7" And Left(strDecodeInfo, 1) <> "8" _
                                    And Left(strDecodeInfo, 1) <> "9" Then
                                        strDecodeInfo = Microsoft.VisualBasic.Right(strDecodeInfo, strDecodeInfo.Length - 1)
                                        If Left(strDecodeInfo, 1) <> "0" And Left(strDecodeInfo, 1) <> "1" And Left(strDecodeInfo, 1) <> "2" _
                                And Left(strDecodeInfo, 1) <> "3" And Left(strDecodeInfo, 1) <> "4" And Left(strDecodeInfo, 1) <> "5" _
                                And Left(strDecodeInfo, 1) <> "6" And Left(strDecodeInfo, 1) <> "7" And Left(strDecodeInfo, 1) <> "8" _
                                And Left(strDecodeInfo, 1) <> "9" Then
                                            strDecodeInfo = Microsoft.VisualBasic.Right(strDecodeInfo, strDecodeInfo.Length - 1)
                                        End If
                                    End If
                                    strTemp = strTemp & "," & strDecodeInfo
                                Next
                                ' Cuts the comma left by the first append, so codes 1234 and 5678
                                ' give 1234,5678; an item with no rations gives an empty string.
                                If strTemp.Length > 0 Then
                                    strTemp = Microsoft.VisualBasic.Right(strTemp, strTemp.Length - 1)
                                End If
                                strFormat = Replace(strFormat, strDecodeCode, strTemp)

                            ElseIf strDecodeCode = "{DECODEANDNUM}" Then
                                strDecodeNum = ""

                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow.Item("priceId"))
                                dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                                For Each dr As DataRow In dtDecode.Rows
                                    strDecodeInfo = Trim(dr.Item(0))
                                    ' Same prefix trimming as the {DECODE} branch.
                                    If strDecodeInfo.Length > 2 _
                                    AndAlso Left(strDecodeInfo, 1) <> "0" And Left(strDecodeInfo, 1) <> "1" And Left(strDecodeInfo, 1) <> "2" _
                                    And Left(strDecodeInfo, 1) <> "3" And Left(strDecodeInfo, 1) <> "4" And Left(strDecodeInfo, 1) <> "5" _
                                    And Left(strDecodeInfo, 1) <> "6" And Left(strDecodeInfo, 1) <> "7" And Left(strDecodeInfo, 1) <> "8" _
                                    And Left(strDecodeInfo, 1) <> "9" Then
                                        strDecodeInfo = Microsoft.VisualBasic.Right(strDecodeInfo, strDecodeInfo.Length - 1)
                                        If Left(strDecodeInfo, 1) <> "0" And Left(strDecodeInfo, 1) <> "1" And Left(strDecodeInfo, 1) <> "2" _
                                And Left(strDecodeInfo, 1) <> "3" And Left(strDecodeInfo, 1) <> "4" And Left(strDecodeInfo, 1) <> "5" _
                                And Left(strDecodeInfo, 1) <> "6" And Left(strDecodeInfo, 1) <> "7" And Left(strDecodeInfo, 1) <> "8" _
                                And Left(strDecodeInfo, 1) <> "9" Then
                                            strDecodeInfo = Microsoft.VisualBasic.Right(strDecodeInfo, strDecodeInfo.Length - 1)
                                        End If
                                    End If

                                    ' Val reads the amount text as a number, so amount 2.5 for
                                    ' code A1001 gives 1001*2.5, and an empty amount gives 0.
                                    strDecodeNum = strDecodeNum & "," & strDecodeInfo & "*" & Val(Trim(dr.Item(1) & ""))
                                Next
                                If strDecodeNum.Length > 0 Then
                                    strDecodeNum = Microsoft.VisualBasic.Right(strDecodeNum, strDecodeNum.Length - 1)
                                End If

                                strFormat = Replace(strFormat, strDecodeCode, strDecodeNum)

                            End If
                        End If

                        ' Only cells whose text changed are written back; cells without a known
                        ' token are left as they are.
                        If strFormat <> strFill Then .SetCellString(i1, i, curSheet, strFormat)

                    Next

                Next
            End With
        Catch ex As Exception

        End Try

    End Function
    '价格生成时，主材信息的填入
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
            ByVal curSheet As Integer, _
        ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, _
                                    ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        ' Writes one DataRow across columns 1 to ColCount. strFiled(i) names the field with its
        ' first and last characters stripped, so {price} reads column price, and entries of two
        ' characters or fewer are skipped. DBNull values and numeric zeros leave the cell blank,
        ' usercode is always written as text, other numeric values as doubles and everything else
        ' as text. An error in one column is swallowed, and the next column is still written.
        Dim i As Integer
        Dim strField As String
        Dim curdecimal As Decimal
        Dim curString As String
        Dim strSql As String

        Try
            With cell
                For i = 1 To ColCount
                    Try

                        If strFiled(i).Length > 2 Then
                            strField = strFiled(i).Substring(1, strFiled(i).Length - 2)

                            ' The memo column is not read from the row. It is looked up in dtMemo
                            ' by this bill item's PriceID and the row's name, with quotes doubled
                            ' for the filter, and the first match is written.
                            If strField = "memo" Then
                                ' Loaded once per report run. It holds every non-blank
                                ' ration-detail memo, joined to names from the manual, material,
                                ' machine, assort and semi-price tables.
                                If dtMemo Is Nothing Then
                                    strSql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , "
                                    strSql = strSql & "(select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name "
                                    strSql = strSql & "from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode "
                                    strSql = strSql & "gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  "
                                    strSql = strSql & "and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
                                End If
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow.Item("name") & "", "'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row.Item("memo"))
                                End If
                            Else

                                If DtRow.Item(strField) Is DBNull.Value Then

                                Else

                                    ' usercode is written as text even when it looks numeric, so a
                                    ' code like 007 is not written as the number 7.
                                    If strField = "usercode" Then
                                        curString = DtRow.Item(strField)
                                        .SetCellString(i, curRow, curSheet, curString)
                                    Else
                                        If IsNumeric(DtRow.Item(strField)) Then
                                            curdecimal = DtRow.Item(strField)

                                            ' Zero is left blank rather than printed as 0.
                                            If curdecimal <> 0 Then
                                                .SetCellDouble(i, curRow, curSheet, curdecimal)
                                            End If

                                        Else
                                            curString = DtRow.Item(strField)
                                            .SetCellString(i, curRow, curSheet, curString)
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

End Class
