' Produces a unit-price analysis sheet in an AxCell template. For each bill item returned by
' PR_Report_ProjPrice, it copies a page block and fills the header and footer placeholders. It
' then writes the item's fee lines and their component rows, and can add a main-material list
' after them. Two stored option strings drive the layout: an "@"-separated format string
' (LoadOption/SaveOption) and a "%@*"-separated main-material string
' (GeteOptionAddPar/SaveOptionAddPar). SetReportFormat edits both through dialogs, and
' WriteWorkSheet reads them, asking for the second when it is missing. The fields showZc,
' mainMaterialMemo and dtMemo are shared between WriteWorkSheet, FillCellData and SetReportFormat,
' and InsertZcCopy appends a further page block whenever main-material rows run past the body
' area.
Imports WaterCost.Module
Imports WaterCost.Win

Public Class ReportProjPrice02
    Inherits WaterCost.Report.ReportBase
    ''' <summary>
    ''' Set from the first field of the main-material option string, or from a Yes/No prompt when
    ''' that string is missing. When True, a main-material section is appended after each item's fee
    ''' rows.
    ''' </summary>
    Private showZc As Boolean = True ' 是否列出主材
    ''' <summary>
    ''' Heading text for the main-material section. It is stored as the second field of the
    ''' main-material option string and written into column 1 of the section's first row.
    ''' </summary>
    Private mainMaterialMemo As String '主材列-名称前
    ''' <summary>
    ''' Cache of ration-detail memos for every price, loaded by FillCellData the first time a "memo"
    ''' column is filled and then filtered per price and name. WriteWorkSheet sets it back to
    ''' Nothing at the start, so each run reloads it.
    ''' </summary>
    Private dtMemo As DataTable

    ''' <summary>
    ''' Hands the item module to the base report; the _item used by every query in this class is the
    ''' base report's copy.
    ''' </summary>
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub


    ''' <summary>
    ''' Also used as the caption passed to the progress form in WriteWorkSheet.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B03、设备安装(主材明细)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Template workbook whose first page block is copied for every bill item.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(格式2).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterFileName() As String
        Get
            Return "设备安装工程格式1.txt"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Walks every bill item and, for each one printed, appends a page block, fills the header and
    ''' footer, writes fee lines and component rows into the body, and optionally adds main
    ''' materials. It then runs page setup and removes the first Srow rows. Every return path gives
    ''' True, including the early stop for an item without a valid fee sort. Failures inside the
    ''' fill loop are reported by a message box, while the SQL and dialog steps before it have no
    ''' handler here.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim ItemName As String = ""

        Dim ITEMROW As DataRow
        ' Field 0 of the format string. It is passed to the stored procedure, switches off
        ' duplicate-price suppression when nonzero, and is passed on to both header fillers.
        Dim intZeroBegin As Integer = 0
        ' TemplateType (field 2) picks the numbering style for component rows: 10 none, 20 "3", 30
        ' "(3)", 40 "3)", 50 labels from TemplateSplit. PriceType (field 4) equal to 1 restricts
        ' the output to formula-16 component rows. TemplatePriceType stays 0 in batch mode.
        Dim TemplateType, PriceType, TemplatePriceType As Integer
        ' Space-separated labels from field 3, read only when field 2 is "50"; the Nth numbered
        ' row takes the Nth label.
        Dim TemplateSplit() As String

        Dim showZd As Boolean = False  '计算基础 0 计算基础 是否显示
        Dim showFloat As Boolean = True '人工费+自考单价  是否列出其中浮动
        Dim showBz As Boolean = False '页尾备注是否显示
        dtMemo = Nothing
        ' A short or missing option string raises inside this block and is ignored, so flags
        ' parsed before the failing index keep their new values and the rest keep the defaults
        ' above. For example, "1@0@20@@0@0@0" gives intZeroBegin 1, no calculation base, plain
        ' numbers, PriceType 0, floats shown and no swap.
        Try
            ''''''''''''''''''''''''''''''''''
            'get 取用 报表附加参数
            ''''''''''''''''''''''''''''''''''
            Dim strOptions As String = LoadOption()
            Dim arrOptions() As String
            arrOptions = strOptions.Split("@"c)
            If arrOptions(0) = "1" Then intZeroBegin = 1
            If arrOptions(1) = "1" Then showZd = True
            TemplateType = Int(arrOptions(2))
            If arrOptions(2) = "50" Then
                TemplateSplit = arrOptions(3).Split(" "c)
            End If
            PriceType = Int(arrOptions(4))
            ' Field 5 is a "hide" switch, so "1" turns showFloat off.
            If arrOptions(5) = "1" Then showFloat = False
            If arrOptions(6) = "1" Then showBz = True
        Catch ex As Exception

        End Try

        '单价分析表()
        '显示范围	费用分类	是否列出计算基础	是否列出其中浮动			是否按照细目排列	将定额编号、名称换行	在页尾列出备注信息
        'add :generate report by 清单
        'ReportGenerate with 清单select
        Dim intProjID As Integer 'ProjTable.ProjTableID
        ' Batch generation covers every project (ID 0) without a dialog; otherwise the selection
        ' form supplies the project and the price type passed to the stored procedure.
        If ReportIsBatchCreate Then
            intProjID = 0
        Else
            Dim frmTableSort As New frmTableSortSel
            With frmTableSort
                .SQLCON = _item.Connection
                .ShowDialog()
                intProjID = .ProjectID
                TemplatePriceType = .PriceType
            End With
            ' ShowDialog has returned by now, so the values read from the form above are final
            ' before it is closed.
            frmTableSort.Close()
        End If
        'end add

        Dim strSQL As String = " exec PR_Report_ProjPrice  " & intZeroBegin & ", " & intProjID & "," & TemplatePriceType & " "
        'Get Data
        Dim dtPriceList As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)
        '报表附加主材数据
        Dim dtMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)
        ' These two columns are filled per row in the loop from ProjTableSort, so a {SortName} or
        ' {SortCode} placeholder resolved by ReportFillHeadBotton through dtRow finds a column.
        dtPriceList.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtPriceList.Columns.Add(New DataColumn("SortCode", GetType(String)))
        ' Only the first ItemSetup row is used; it supplies ContractCode and ItemName to
        ' ReportFillHeadBotton. An empty table raises here, before any handler.
        ITEMROW = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        ''''''''''''''''''''''''''''''
        'pb
        Dim frmPB As New frmReportPB
        ' Shown modelessly so the loop keeps running; a True result from PBAdd ends the item loop
        ' early.
        frmPB.Show()
        Dim ReportPriceRow As Integer = 1
        Dim Srow, Srowtext, RowFillBegin, ReportPriceCol As Integer
        ' Count of page blocks appended so far. Block k spans rows k*Srow+1 to (k+1)*Srow, with
        ' its body starting at k*Srow+RowFillBegin and running for Srowtext rows.
        Dim iRowBegin As Integer
        Dim drPriceList As DataRow
        ' First row of the main-material section, set only when the heading has its own row.
        ' InsertZcCopy unmerges columns 1-2 on that row when it adds a page.
        Dim IMaterialbegin As Integer
        Dim blnPrintPrice, BeginOfLine As Boolean
        Try
            With cell
                Dim curSheet As Integer = beginSheetIndex
                Dim HeadBottonfiled() As String
                Dim CopyHB() As Integer

                ' Reads the template layout from the sheet: block height, body height, column
                ' count, body offset, and the per-column field list. Each field-list entry is a
                ' field name wrapped in one delimiter character at each end, as FillCellData
                ' strips them.
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, Srow, Srowtext, _
                ReportPriceCol, RowFillBegin, HeadBottonfiled, CopyHB, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, beginSheetIndex, HeadBottonfiled, RowFillBegin, Srowtext, ReportPriceCol)
                '''''''''''''''''''''''''''''
                'pb
                '''''''''''''''''''''''''''''
                frmPB.setPB(dtPriceList.Rows.Count, 0, ReportName)
                ' Price IDs already printed; used only when intZeroBegin is 0 to skip repeated
                ' prices.
                Dim arlPriceID As New ArrayList '记录清单ID
                Dim blnPrint As Boolean
                blnPrint = True
                Dim iPriceID, FeeSortid As Integer
                Dim FeesortCodeFormula As String

                ' Shared loop counter for component rows and, later, for main-material rows.
                Dim intGljRowCount As Integer '单价构成行数
                mainMaterialMemo = ""
                Dim OnlyUsedMainzc As Boolean = True
                Dim MainRowOther As Boolean = False
                Dim strOptions As String
                Dim arrOptions() As String
                Dim strOptionAdd As String = GeteOptionAddPar()
                ' VB's Split treats the whole three-character string as one separator. For
                ' example, "1%@*Main%@*0%@*1%@*1%@*0" yields six fields: list materials, heading
                ' "Main", no prices, heading on its own row, only used materials, no memo column.
                Dim splitString As String = "%@*"
                arrOptions = Split(strOptionAdd, splitString)
                ' Fewer than six fields means no complete setting has been saved yet, so the user
                ' is asked and the answers are saved; later runs take the Else branch without
                ' dialogs. Declining stores "0" with the default flags.
                If arrOptions.Length < 6 Then
                    strOptions = ""
                    Me.showZc = MessageBox.Show("是否在单价分析表中列出主材明细？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes
                    If showZc = True Then
                        strOptions = "1"
                    Else
                        strOptions = "0"
                    End If
                    Dim frmpricezc As New frmPriceZCSetup
                    If showZc = True Then
                        With frmpricezc
                            .ShowDialog()
                            mainMaterialMemo = .TextBox1.Text
                            blnPrintPrice = .CheckBox1.Checked
                            MainRowOther = .CkbOtherRow.Checked
                            OnlyUsedMainzc = .CkbOnlyUsed.Checked
                            BeginOfLine = .CheckMemo.Checked
                        End With
                        frmpricezc.Close()
                    End If

                    ' The six fields must keep this order: show flag, heading, print prices, own
                    ' heading row, only used, memo column. The reading branch below and
                    ' SetReportFormat index them the same way.
                    strOptions = strOptions & splitString & mainMaterialMemo

                    If blnPrintPrice Then
                        strOptions = strOptions & splitString & "1"
                    Else
                        strOptions = strOptions & splitString & "0"
                    End If

                    If MainRowOther Then
                        strOptions = strOptions & splitString & "1"
                    Else
                        strOptions = strOptions & splitString & "0"
                    End If
                    If OnlyUsedMainzc Then
                        strOptions = strOptions & splitString & "1"
                    Else
                        strOptions = strOptions & splitString & "0"
                    End If
                    If BeginOfLine Then
                        strOptions = strOptions & splitString & "1"
                    Else
                        strOptions = strOptions & splitString & "0"
                    End If
                    SaveOptionAddPar(strOptions)
                Else
                    ' Only the exact text "1" counts as on, so any other value in a field reads as
                    ' off.
                    If arrOptions(0) = "1" Then
                        Me.showZc = True
                    Else
                        Me.showZc = False
                    End If
                    mainMaterialMemo = arrOptions(1)
                    If arrOptions(2) = "1" Then
                        blnPrintPrice = True
                    Else
                        blnPrintPrice = False
                    End If
                    If arrOptions(3) = "1" Then
                        MainRowOther = True
                    Else
                        MainRowOther = False
                    End If

                    If arrOptions(4) = "1" Then
                        OnlyUsedMainzc = True
                    Else
                        OnlyUsedMainzc = False
                    End If
                    If arrOptions(5) = "1" Then
                        BeginOfLine = True
                    Else
                        BeginOfLine = False
                    End If
                End If
                'end 

                For Each drPriceList In dtPriceList.Rows
                    ' Counted before the duplicate check, so skipped duplicates still advance the
                    ' progress bar.
                    If frmPB.PBAdd(1) Then Exit For

                    iPriceID = drPriceList("priceid")
                    Dim strSortMSG As String = ""
                    Dim strSortCode As String = ""
                    Dim objsortID As Object = drPriceList("SortID")
                    ' TOP 1 limits the result to one row at most. When the price has no row in
                    ' that sort, both SortName and SortCode stay empty for this item.
                    Dim strSortSQL As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & objsortID & "  order by B.sortid ", iPriceID)

                    Dim dtSortname As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSortSQL).Tables(0)
                    If dtSortname.Rows.Count = 1 Then
                        strSortMSG = dtSortname.Rows(0)("SortName")
                        strSortCode = dtSortname.Rows(0)("SortCode")
                    End If
                    drPriceList("SortName") = strSortMSG
                    drPriceList("SortCode") = strSortCode

                    ' Example: price IDs 5, 7, 5 in that order. With intZeroBegin 0 the second 5
                    ' is skipped, while with 1 all three get their own page block.
                    If intZeroBegin = 0 Then
                        If arlPriceID.Contains(iPriceID) Then
                            blnPrint = False
                        Else
                            arlPriceID.Add(iPriceID)
                            blnPrint = True
                        End If
                    Else
                        blnPrint = True
                    End If

                    If blnPrint = True Then
                        Dim dtAllFee, dtPrintFee As DataTable

                        ' Numbering restarts for each printed item.
                        ReportPriceRow = 0 '序号初始化
                        '获取取费表，及取费的行号
                        FeeSortid = drPriceList("FeesortId")
                        ' A negative fee sort stops the whole report after the message. The
                        ' progress form is closed, and the page setup and first-block deletion at
                        ' the end are not run.
                        If FeeSortid < 0 Then
                            '不成功
                            MessageBox.Show("清单项【" & drPriceList("code") & "  " & drPriceList("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmPB.Close()
                            frmPB = Nothing
                            Return True
                        End If
                        Dim itemFee As WaterCost.Module.ProjFee
                        ' GetReportPriceFee fills dtAllFee with the item's fee lines and
                        ' dtPrintFee with the component rows that the GljSort filters below select
                        ' from.
                        itemFee = WaterCost.Module.ProjFee.GetProjFee(_item.Connection, FeeSortid)
                        itemFee.GetReportPriceFee(iPriceID, dtAllFee, dtPrintFee, Nothing)

                        'insert print copy
                        ReportCommon.InsertCopy(cell, beginSheetIndex, iRowBegin, -1, Srow, Srowtext, RowFillBegin, ReportPriceCol, True)
                        'fill data
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, beginSheetIndex, drPriceList, iRowBegin * Srow + 1, iRowBegin * Srow + RowFillBegin, iRowBegin * Srow + RowFillBegin + Srowtext, (iRowBegin + 1) * Srow, intZeroBegin <> 0)
                        ' Placeholder passes run in this order over the same header and footer
                        ' rows. Each pass rewrites only cells whose text it changed, so a
                        ' placeholder consumed by an earlier pass is gone for later ones. Example
                        ' with Srow 40, RowFillBegin 6, Srowtext 30 and iRowBegin 2: header rows
                        ' 81 to 86, footer rows 116 to 120.
                        ReportFillHeadBottonOther(_item, cell, beginSheetIndex, drPriceList, iRowBegin * Srow + 1, iRowBegin * Srow + RowFillBegin, iRowBegin * Srow + RowFillBegin + Srowtext, (iRowBegin + 1) * Srow)
                        ReportFillHeadBotton(_item, cell, beginSheetIndex, drPriceList, iRowBegin * Srow + 1, iRowBegin * Srow + RowFillBegin, iRowBegin * Srow + RowFillBegin + Srowtext, (iRowBegin + 1) * Srow, intZeroBegin, ITEMROW)
                        '处理序号
                        Dim intRowBegin As Integer = iRowBegin * Srow + RowFillBegin
                        '格式:清空原文
                        cell.ClearArea(1, intRowBegin, ReportPriceCol, intRowBegin + Srowtext - 1, beginSheetIndex, 1)

                        ' Body filling starts at the first body row of the current block, which
                        ' was cleared above, and intRowBegin moves down one row per written line.
                        Dim drPrice As DataRow
                        For Each drPrice In dtAllFee.Rows
                            '根据状态判断是否显示此行
                            If showFloat = False Then
                                ' Hidden floats: a percentage line with a price moves that price
                                ' into the amount column and zeroes the price. Example: unit "%",
                                ' price 12, amount 3500 becomes amount 12, price 0.
                                If drPrice("unit") = "%" And Not (drPrice("price") Is DBNull.Value) Then
                                    drPrice("amount") = drPrice("price")
                                    drPrice("price") = 0
                                End If
                            End If

                            ' Swaps price and amount on percentage lines. It runs after the
                            ' hide-float step, so with both options on, price 12 and amount 3500
                            ' first become 0 and 12, and then become price 12 and amount 0.
                            If showBz = True Then
                                If drPrice("unit") = "%" And Not (drPrice("price") Is DBNull.Value) Then
                                    Dim tempa As Object = drPrice("amount")
                                    drPrice("amount") = drPrice("price")
                                    drPrice("price") = tempa
                                End If
                            End If
                            ' The calculation-base option moves the price into the amount column
                            ' on every fee line, whatever its unit.
                            If showZd = True Then
                                drPrice("amount") = drPrice("price")
                                drPrice("price") = 0
                            End If
                            ' The formula type read from the line's third column is a list of
                            ' GljSort codes placed into an IN filter. An empty result means the
                            ' line has no component rows, and "16" marks lines printed only
                            ' through their components.
                            FeesortCodeFormula = itemFee.GetFormulaType(drPrice(2))

                            ' Formula-16 fee lines are not printed themselves; only their
                            ' component rows appear, carrying codes taken from the line.
                            If FeesortCodeFormula <> "16" Then
                                ReportCommon.InsertCopy(cell, beginSheetIndex, iRowBegin, intRowBegin, Srow, Srowtext, RowFillBegin, ReportPriceCol, False)
                                ReportCommon.FillCellData(cell, beginSheetIndex, drPrice, intRowBegin, ReportPriceCol, HeadBottonfiled, CopyHB)
                                intRowBegin = intRowBegin + 1
                            End If
                            ' The fee line's UserCode is split on spaces and handed out by
                            ' position. Example: "A B" gives the first filtered row "A" and the
                            ' second "B", and a third row keeps its own code.
                            Dim arrUserCode() As String = Nothing
                            If FeesortCodeFormula = "16" Then
                                arrUserCode = CStr(drPrice("UserCode")).Split(" "c)
                            End If
                            '放定额
                            If PriceType = 1 Then
                                If FeesortCodeFormula <> "" Then
                                    ' Setting RowFilter changes DefaultView in place; the For
                                    ' bound reads Count once, after the filter is applied.
                                    dtPrintFee.DefaultView.RowFilter = "GljSort in (" & FeesortCodeFormula & ")"
                                    For intGljRowCount = 0 To dtPrintFee.DefaultView.Count - 1
                                        If FeesortCodeFormula = "16" Then
                                            If intGljRowCount < arrUserCode.Length Then
                                                dtPrintFee.DefaultView.Item(intGljRowCount).Row("UserCode") = arrUserCode(intGljRowCount)
                                            End If
                                            '序号
                                            ReportCommon.InsertCopy(cell, beginSheetIndex, iRowBegin, intRowBegin, Srow, Srowtext, RowFillBegin, ReportPriceCol, False)
                                            ' Goes through this class's FillCellData overload so a
                                            ' "memo" column is looked up for iPriceID.
                                            FillCellData(cell, beginSheetIndex, dtPrintFee.DefaultView.Item(intGljRowCount).Row, intRowBegin, ReportPriceCol, HeadBottonfiled, CopyHB, iPriceID)
                                            intRowBegin = intRowBegin + 1
                                        End If

                                    Next
                                End If
                            Else
                                If FeesortCodeFormula <> "" Then
                                    dtPrintFee.DefaultView.RowFilter = "GljSort in (" & FeesortCodeFormula & ")"
                                    ' Without the calculation base, numbering restarts for each
                                    ' fee line. With it, numbers keep counting across the fee
                                    ' lines of one item.
                                    If showZd = False Then ReportPriceRow = 0
                                    For intGljRowCount = 0 To dtPrintFee.DefaultView.Count - 1
                                        '计算基础不显示start..

                                        If showFloat = False Then
                                            ' Percentage component rows are shown as zero money
                                            ' rows, with their unit replaced by "元".
                                            If dtPrintFee.DefaultView.Item(intGljRowCount).Row("unit") = "%" Then
                                                dtPrintFee.DefaultView.Item(intGljRowCount).Row("price") = 0
                                                dtPrintFee.DefaultView.Item(intGljRowCount).Row("amount") = 0
                                                dtPrintFee.DefaultView.Item(intGljRowCount).Row("unit") = "元"
                                            End If
                                        End If


                                        If FeesortCodeFormula = "16" Then
                                            If intGljRowCount < arrUserCode.Length Then
                                                dtPrintFee.DefaultView.Item(intGljRowCount).Row("UserCode") = arrUserCode(intGljRowCount)
                                            End If
                                        End If
                                        ' Row insertion in this branch goes through
                                        ' ReportProjPrice04.InsertCopy rather than
                                        ' ReportCommon.InsertCopy.
                                        ReportProjPrice04.InsertCopy(cell, beginSheetIndex, iRowBegin, intRowBegin, Srow, Srowtext, RowFillBegin, ReportPriceCol, False)
                                        FillCellData(cell, beginSheetIndex, dtPrintFee.DefaultView.Item(intGljRowCount).Row, intRowBegin, ReportPriceCol, HeadBottonfiled, CopyHB, iPriceID)
                                        ' Only non-16 rows are numbered, and the number goes into
                                        ' column 1. Example: TemplateType 30 on the third numbered
                                        ' row writes "(3)".
                                        If FeesortCodeFormula <> "16" Then
                                            ReportPriceRow = ReportPriceRow + 1
                                            Select Case TemplateType
                                                Case 10
                                                Case 20
                                                    ItemName = ReportPriceRow.ToString
                                                    cell.SetCellString(1, intRowBegin, beginSheetIndex, ItemName)
                                                Case 30
                                                    ItemName = "(" & ReportPriceRow.ToString & ")"
                                                    cell.SetCellString(1, intRowBegin, beginSheetIndex, ItemName)
                                                Case 40
                                                    ItemName = ReportPriceRow.ToString & ")"
                                                    cell.SetCellString(1, intRowBegin, beginSheetIndex, ItemName)
                                                Case 50
                                                    ' When the labels run out, ItemName keeps its last
                                                    ' value, so that label is written again. For
                                                    ' example, with labels "a b", row 3 gets "b" again.
                                                    If UBound(TemplateSplit) >= ReportPriceRow - 1 Then
                                                        ItemName = TemplateSplit(ReportPriceRow - 1)
                                                    End If
                                                    cell.SetCellString(1, intRowBegin, beginSheetIndex, ItemName)
                                            End Select
                                        End If

                                        intRowBegin = intRowBegin + 1
                                    Next intGljRowCount
                                End If


                                'end 
                                '添加空行
                                ''''''''''''''''''''''''''
                            End If
                        Next
                        '空行
                        intRowBegin = intRowBegin + 1
                        ' One blank row was left after the fee rows; the main-material section
                        ' starts below it.
                        If Me.showZc Then

                            ' The resource query takes the price ID and 1 and returns this item's
                            ' main materials, with the Name, Amount, Price, total and unit columns
                            ' read below.
                            Dim SumMaterial As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), iPriceID, 1) '报表附加主材数据
                            Dim dtZcList As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SumMaterial).Tables(0)
                            Dim dt As DataTable = dtMaterial.Copy
                            Dim dtRe As DataTable = dtZcList
                            ' Listing all main materials starts from a copy of the master list
                            ' loaded earlier, whose price is the limit price when that is nonzero.
                            ' Used values are copied onto it by exact name, so unused materials
                            ' show the master price with zero amount and total, and a later
                            ' duplicate name overwrites an earlier one.
                            If Not OnlyUsedMainzc Then
                                Dim m, n As Integer
                                For m = 0 To dt.Rows.Count - 1
                                    For n = 0 To dtZcList.Rows.Count - 1
                                        If dtZcList.Rows(n)("Name") = dt.Rows(m)("Name") Then
                                            dt.Rows(m)("Amount") = dtZcList.Rows(n)("Amount")
                                            dt.Rows(m)("Price") = dtZcList.Rows(n)("Price")
                                            dt.Rows(m)("total") = dtZcList.Rows(n)("total")
                                            dt.Rows(m)("unit") = dtZcList.Rows(n)("unit")
                                        End If
                                    Next
                                Next
                                dtRe = dt
                            End If
                            ' The heading rows are written only when there is at least one
                            ' material row; otherwise nothing is added.
                            If dtRe.Rows.Count > 0 Then
                                '放空行
                                ReportCommon.InsertCopy(cell, beginSheetIndex, iRowBegin, intRowBegin, Srow, Srowtext, RowFillBegin, ReportPriceCol, False)
                                .MergeCells(1, intRowBegin, 2, intRowBegin)
                                '放标题
                                If MainRowOther Then
                                    .SetCellString(1, intRowBegin, 0, mainMaterialMemo)
                                    '合并
                                    .MergeCells(1, intRowBegin, ReportPriceCol, intRowBegin)
                                    IMaterialbegin = intRowBegin
                                    intRowBegin = intRowBegin + 1

                                    .SetCellString(1, intRowBegin, 0, "编号")
                                    .SetCellString(2, intRowBegin, 0, "名称及规格")
                                    .SetCellString(3, intRowBegin, 0, "单位")
                                    .SetCellString(4, intRowBegin, 0, "数量")
                                    If BeginOfLine Then
                                        .SetCellString(7, intRowBegin, 0, "备注")
                                    End If
                                    If blnPrintPrice Then
                                        .SetCellString(5, intRowBegin, 0, "单价")
                                        .SetCellString(6, intRowBegin, 0, "合计")
                                        .SetCellString(7, intRowBegin, 0, "备注")
                                    Else
                                        .SetCellString(5, intRowBegin, 0, "备注")
                                        '合并
                                        .MergeCells(5, intRowBegin, 7, intRowBegin)
                                    End If

                                    .SetCellAlign(4, intRowBegin, 0, 36)
                                    .SetCellAlign(5, intRowBegin, 0, 36)
                                    .SetCellAlign(6, intRowBegin, 0, 36)
                                    .SetCellAlign(7, intRowBegin, 0, 36)

                                    intRowBegin = intRowBegin + 1
                                Else
                                    ' Without a separate row, the heading sits in column 1 of the
                                    ' title row itself, with unit, amount, price and memo titles
                                    ' beside it.
                                    .SetCellString(1, intRowBegin, 0, mainMaterialMemo)
                                    .SetCellString(3, intRowBegin, 0, "单位")
                                    .SetCellString(4, intRowBegin, 0, "数量")
                                    If blnPrintPrice Then
                                        .SetCellString(5, intRowBegin, 0, "单价")
                                        .SetCellString(6, intRowBegin, 0, "合计")
                                    End If
                                    If BeginOfLine Then
                                        .SetCellString(7, intRowBegin, 0, "备注")
                                    End If
                                    .SetCellAlign(4, intRowBegin, 0, 36)
                                    .SetCellAlign(5, intRowBegin, 0, 36)
                                    .SetCellAlign(6, intRowBegin, 0, 36)
                                    .SetCellAlign(7, intRowBegin, 0, 36)

                                    intRowBegin = intRowBegin + 1
                                End If
                            End If
                            ReportPriceRow = 0 '序号初始化

                            For intGljRowCount = 0 To dtRe.Rows.Count - 1
                                ' Appending "" turns a DBNull memo into text. The bracketed tags
                                ' "[01]" to "[15]" are stripped before printing, so "[03]pipe"
                                ' prints as "pipe".
                                Dim strMemo As String = dtRe.Rows(intGljRowCount).Item("Memo") & ""
                                strMemo = strMemo.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                                dtRe.Rows(intGljRowCount).Item("Memo") = strMemo
                                ' Zeroed price and total are left blank, because FillCellData
                                ' writes numbers only when they are nonzero.
                                If blnPrintPrice = False Then
                                    dtRe.Rows(intGljRowCount).Item("price") = 0
                                    dtRe.Rows(intGljRowCount).Item("total") = 0
                                End If
                                ' Adds another page block when the row has passed the current body
                                ' area, and moves intRowBegin into the new block's body.
                                InsertZcCopy(cell, beginSheetIndex, iRowBegin, intRowBegin, Srow, Srowtext, RowFillBegin, ReportPriceCol, False, IMaterialbegin)
                                FillCellData(cell, beginSheetIndex, dtRe.Rows(intGljRowCount), intRowBegin, ReportPriceCol, HeadBottonfiled, CopyHB, iPriceID)
                                ' With a separate heading row, column 1 gets a running number
                                ' starting at 1. When prices are hidden, the memo is written into
                                ' columns 5 to 7 merged, left-aligned with code 33.
                                If MainRowOther Then

                                    .SetCellString(1, intRowBegin, 0, CStr(1 + intGljRowCount))

                                    If blnPrintPrice = False Then
                                        .MergeCells(5, intRowBegin, 7, intRowBegin)

                                        .SetCellString(5, intRowBegin, 0, dtRe.Rows(intGljRowCount).Item("Memo") & "")
                                        .SetCellAlign(5, intRowBegin, 0, 33)

                                    End If

                                End If
                                ReportPriceRow = ReportPriceRow + 1
                                intRowBegin = intRowBegin + 1
                            Next intGljRowCount
                            Dim iCount As Integer
                            ' Merges columns 5 to 7 on the remaining empty body rows of the
                            ' current block, so blank rows match the material rows above them.
                            For iCount = intRowBegin To iRowBegin * Srow + Srowtext + RowFillBegin - 1
                                If MainRowOther And Not blnPrintPrice Then
                                    .MergeCells(5, iCount, 7, iCount)
                                End If
                            Next
                            intRowBegin = intRowBegin + 1
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' drPriceList is the loop variable, so it is Nothing only when the failure came before
            ' the first item. After either message the loop is abandoned and the page setup below
            ' still runs.
            If drPriceList Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & drPriceList("code") & "  " & drPriceList("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
        ''''''''''''''''''''''''''''''''''''''''''''
        ' set page 
        Dim NewSetPage As New SetPage
        ' Page setup receives the number of appended blocks and the block height. When at least
        ' one block was appended, rows 1 to Srow of the first sheet are deleted.
        SetPage.setP(cell, iRowBegin, Srow)
        If iRowBegin > 0 Then
            cell.DeleteRow(1, Srow, 0)
        End If
        ' Closed here whether the loop ended normally, through PBAdd, or through an exception.
        frmPB.Close()
        frmPB = Nothing

        Return True


    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Loads the format string into frmReportProjPrice and shows it, then handles the main-material
    ''' settings through a prompt or the prefilled frmPriceZCSetup, and always saves those. The
    ''' format string is saved, and True returned, only when the form's st differs from what was
    ''' loaded; otherwise the function ends without a value and returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOptions As String
        Try
            ' If loading fails, strOptions stays Nothing and the format form opens with its own
            ' defaults.
            strOptions = LoadOption()
        Catch ex As Exception
        End Try

        Dim frmreportPriceFormat As New frmReportProjPrice

        With frmreportPriceFormat
            ' Fields 0, 7 and 8 set their check boxes either way, while fields 1, 4, 5 and 6 only
            ' ever switch theirs on. Fields 7 and 8 are read only when the string has at least
            ' nine fields.
            If Not (strOptions Is Nothing) Then
                ' A short string raises partway through and is ignored, so only the leading
                ' controls get stored values.
                Try
                    Dim arrOptions() As String
                    arrOptions = strOptions.Split("@"c)
                    If arrOptions(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If arrOptions(1) = "1" Then .CheckBoxGlj.Checked = True
                    If arrOptions(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf arrOptions(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf arrOptions(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf arrOptions(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf arrOptions(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = arrOptions(3)
                    End If
                    If arrOptions(4) = "1" Then .checkGljDetail.Checked = True
                    If arrOptions(5) = "1" Then .CheckNotShowFeeBase.Checked = True
                    If arrOptions(6) = "1" Then .CheckBoxChange.Checked = True
                    If arrOptions.Length >= 9 Then
                        If arrOptions(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If

                        If arrOptions(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If

                Catch ex As Exception

                End Try
            End If
            .ShowDialog()

            ' blnPrint plays the same part as blnPrintPrice in WriteWorkSheet: the third field of
            ' the main-material string.
            Dim blnPrint, OnlyUsedMainzc, MainRowOther, BeginOfLine As Boolean
            OnlyUsedMainzc = True
            MainRowOther = False
            Dim strOptions3, strOptionAdd As String
            Dim arrOptions2() As String
            Dim splitString As String = "%@*"
            strOptionAdd = GeteOptionAddPar()
            arrOptions2 = Split(strOptionAdd, splitString)
            strOptions3 = ""
            ' No complete main-material setting is stored yet, so the user is asked, as in
            ' WriteWorkSheet. When the answer is no, the heading saved is whatever
            ' mainMaterialMemo already holds, which is empty text if it was never set.
            If arrOptions2.Length < 6 Then
                Me.showZc = MessageBox.Show("是否在单价分析表中列出主材明细？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes
                If showZc = True Then
                    strOptions3 = "1"
                Else
                    strOptions3 = "0"
                End If
                Dim frmpricezc As New frmPriceZCSetup
                If showZc = True Then
                    With frmpricezc
                        .ShowDialog()
                        mainMaterialMemo = .TextBox1.Text
                        blnPrint = .CheckBox1.Checked
                        MainRowOther = .CkbOtherRow.Checked
                        OnlyUsedMainzc = .CkbOnlyUsed.Checked
                        BeginOfLine = .CheckMemo.Checked
                    End With
                    frmpricezc.Close()
                End If
            Else
                If arrOptions2(0) = "1" Then
                    Me.showZc = True
                Else
                    Me.showZc = False
                End If
                mainMaterialMemo = arrOptions2(1)
                If arrOptions2(2) = "1" Then
                    blnPrint = True
                Else
                    blnPrint = False
                End If
                If arrOptions2(3) = "1" Then
                    MainRowOther = True
                Else
                    MainRowOther = False
                End If

                If arrOptions2(4) = "1" Then
                    OnlyUsedMainzc = True
                Else
                    OnlyUsedMainzc = False
                End If

                If arrOptions2(5) = "1" Then
                    BeginOfLine = True
                Else
                    BeginOfLine = False
                End If
                ' With a stored setting, the dialog opens prefilled so it can be edited. A stored
                ' "0" in the first field shows no dialog, so that setting is saved back unchanged.
                Dim frmpricezc As New frmPriceZCSetup
                If showZc = True Then
                    With frmpricezc
                        .TextBox1.Text = mainMaterialMemo
                        .CheckBox1.Checked = blnPrint
                        .CkbOtherRow.Checked = MainRowOther
                        .CkbOnlyUsed.Checked = OnlyUsedMainzc
                        .CheckMemo.Checked = BeginOfLine
                        .ShowDialog()
                        mainMaterialMemo = .TextBox1.Text
                        blnPrint = .CheckBox1.Checked
                        MainRowOther = .CkbOtherRow.Checked
                        OnlyUsedMainzc = .CkbOnlyUsed.Checked
                        BeginOfLine = .CheckMemo.Checked
                    End With
                    frmpricezc.Close()
                End If
            End If

            ' Rebuilt in the same six-field order that WriteWorkSheet reads.
            If showZc = True Then
                strOptions3 = "1"
            Else
                strOptions3 = "0"
            End If
            strOptions3 = strOptions3 & splitString & mainMaterialMemo

            If blnPrint Then
                strOptions3 = strOptions3 & splitString & "1"
            Else
                strOptions3 = strOptions3 & splitString & "0"
            End If

            If MainRowOther Then
                strOptions3 = strOptions3 & splitString & "1"
            Else
                strOptions3 = strOptions3 & splitString & "0"
            End If
            If OnlyUsedMainzc Then
                strOptions3 = strOptions3 & splitString & "1"
            Else
                strOptions3 = strOptions3 & splitString & "0"
            End If
            If BeginOfLine Then
                strOptions3 = strOptions3 & splitString & "1"
            Else
                strOptions3 = strOptions3 & splitString & "0"
            End If
            SaveOptionAddPar(strOptions3)
            ' st is the format string the form produced. It is saved only when it is not Nothing
            ' and differs from the loaded string.
            If Not (.st Is Nothing) AndAlso (Not (.st.Equals(strOptions))) Then
                SaveOption(.st)
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Appends a page block when curRow lies past the last body row of block iPageCount, or is -1.
    ''' A new price copies block 0; otherwise block iPageCount itself is copied. Example with
    ''' RowPageCount 40, RowBegin 6, RowTextCount 30, iPageCount 1: curRow 76 passes row 75, rows 41
    ''' to 80 are pasted at the sheet end, iPageCount becomes 2, and curRow becomes 86 with rows 86
    ''' to 115 cleared. Both counters are ByRef, so the caller's block count and row advance.
    ''' </summary>
    Public Shared Function InsertZcCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
    ByRef iPageCount As Integer, ByRef curRow As Integer, _
    ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, _
    ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean, ByVal rowzc As Integer)
        Try

            With cell
                '如果自动调整，保证一个清单项在一页中打印
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    ' The copy is taken from rows that already exist; the rows it is pasted into
                    ' are created just below.
                    .ReDraw()
                    Try
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                        ' Insertion and the unmerge of columns 1-2 on the heading row share one
                        ' handler, so a failure in either is ignored and the page break and paste
                        ' still run.
                        .UnmergeCells(1, rowzc, 2, rowzc)
                    Catch ex As Exception

                    End Try

                    '加分页
                    .SetRowPageBreak((.GetRows(curSheet) - RowPageCount), 1)
                    ' The paste lands on the first inserted row, where the page break was just
                    ' set, so each block starts a printed page.
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    '粘贴后的行数
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    '格式:清空原文
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount using the template's field list. A "memo"
    ''' field is looked up in dtMemo by price ID and row name, "usercode" is always written as text,
    ''' and other numeric values are written as numbers only when nonzero. DBNull values are
    ''' skipped, and an error in one column, such as a missing field, skips only that column.
    ''' </summary>
    Public Overloads Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim i As Integer
        Dim strfiledName As String
        Try
            With cell
                For i = 1 To ColCount
                    Try
                        ' Entries of two characters or fewer hold no field name and leave the
                        ' column untouched.
                        If strFiled(i).Length > 2 Then
                            strfiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If strfiledName = "memo" Then
                                If dtMemo Is Nothing Then
                                    ' One table holds every nonblank ration-detail memo with its
                                    ' price ID and a name resolved by code from the five price
                                    ' tables. It is loaded once per WriteWorkSheet run.
                                    Dim strsql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strsql).Tables(0)
                                End If
                                ' Quotes in the name are doubled for the filter expression, so
                                ' O'Ring is matched as 'O''Ring'. Only the first matching memo is
                                ' written, and no match leaves the cell as it is.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If
                            Else

                                If Not DtRow(strfiledName) Is DBNull.Value Then
                                    If strfiledName = "usercode" Then
                                        '用户编码作为文本入表

                                        Dim ZSTR As String = DtRow(strfiledName)
                                        .SetCellString(i, curRow, curSheet, ZSTR)
                                    ElseIf IsNumeric(DtRow(strfiledName)) Then
                                        '有效数字位设置
                                        Dim Dnum As Decimal
                                        Dnum = DtRow(strfiledName)
                                        ' Zero is left blank rather than printed as 0, which is
                                        ' how hidden prices disappear from the material rows.
                                        If Dnum <> 0 Then
                                            .SetCellDouble(i, curRow, curSheet, Dnum)
                                        End If
                                    Else
                                        Dim ZSTR As String = DtRow(strfiledName)
                                        .SetCellString(i, curRow, curSheet, ZSTR)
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


    ''' <summary>
    ''' Replaces ration-related placeholders in the header and footer rows of one block: {deunit}
    ''' from the row, {DECODE} with the item's ration codes, and {DECODEANDNUM} with codes and
    ''' amounts. Only the first brace pair in each cell is examined, and columns 1 to GetCols-1 are
    ''' scanned. Any exception ends the whole pass silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Dim i, j As Integer, strData, strSource, strFilter, strCodeList As String, dtRation As DataTable, drRation As DataRow

        Dim strTemp As String
        Try
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    '中间相隔的行
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    For j = 1 To .GetCols(curSheet) - 1
                        strData = .GetCellString(j, i, curSheet) & ""
                        strSource = strData
                        If InStr(strData, "{") > 0 And InStr(strData, "}") > 0 And InStr(strData, "{") < InStr(strData, "}") Then

                            ' InStr is 1-based, hence the -1 for Substring. For "No.{DECODE}", the
                            ' braces sit at 4 and 11, so Substring(3, 8) gives "{DECODE}".
                            strFilter = strData.Substring(InStr(strData, "{") - 1, InStr(strData, "}") - InStr(strData, "{") + 1)

                            If strFilter.ToUpper = "{deunit}".ToUpper Then
                                ' Matching ignores case, but the column read from the row uses the
                                ' text between the braces exactly as written in the template.
                                strData = Replace(strData, strFilter, dtRow(strFilter.Substring(1, strFilter.Length - 2)), 1, -1, CompareMethod.Binary)
                            ElseIf strFilter.ToUpper = "{DECODE}" Then
                                dtRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")).Tables(0)
                                strCodeList = ""
                                For Each drRation In dtRation.Rows '拼定额号
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters. Example: "YA1-23" becomes "1-23" and
                                    ' "X12" becomes "12", while "AB" is kept as it is.
                                    strTemp = Trim(drRation(0))
                                    If strTemp.Length > 2 Then
                                        If Not (Left(strTemp, 1) = "0") And Not (Left(strTemp, 1) = "1") And Not (Left(strTemp, 1) = "2") And Not (Left(strTemp, 1) = "3") And Not (Left(strTemp, 1) = "4") And Not (Left(strTemp, 1) = "5") And Not (Left(strTemp, 1) = "6") And Not (Left(strTemp, 1) = "7") And Not (Left(strTemp, 1) = "8") And Not (Left(strTemp, 1) = "9") Then
                                            strTemp = Right(strTemp, strTemp.Length - 1)
                                            If Not (Left(strTemp, 1) = "0") And Not (Left(strTemp, 1) = "1") And Not (Left(strTemp, 1) = "2") And Not (Left(strTemp, 1) = "3") And Not (Left(strTemp, 1) = "4") And Not (Left(strTemp, 1) = "5") And Not (Left(strTemp, 1) = "6") And Not (Left(strTemp, 1) = "7") And Not (Left(strTemp, 1) = "8") And Not (Left(strTemp, 1) = "9") Then
                                                strTemp = Right(strTemp, strTemp.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Codes are joined with a leading comma that is removed
                                    ' afterwards. For example, two rations give "1-23,4-5", and
                                    ' none gives an empty string.
                                    strCodeList = strCodeList & "," & strTemp
                                Next
                                If strCodeList.Length > 0 Then
                                    strCodeList = Right(strCodeList, strCodeList.Length - 1)
                                End If
                                strData = Replace(strData, strFilter, strCodeList)
                            ElseIf strFilter.ToUpper = "{DECODEANDNUM}" Then
                                dtRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")).Tables(0)
                                strCodeList = ""
                                For Each drRation In dtRation.Rows '拼定额号
                                    strTemp = Trim(drRation(0))
                                    If strTemp.Length > 2 Then
                                        If Not (Left(strTemp, 1) = "0") And Not (Left(strTemp, 1) = "1") And Not (Left(strTemp, 1) = "2") And Not (Left(strTemp, 1) = "3") And Not (Left(strTemp, 1) = "4") And Not (Left(strTemp, 1) = "5") And Not (Left(strTemp, 1) = "6") And Not (Left(strTemp, 1) = "7") And Not (Left(strTemp, 1) = "8") And Not (Left(strTemp, 1) = "9") Then
                                            strTemp = Right(strTemp, strTemp.Length - 1)
                                            If Not (Left(strTemp, 1) = "0") And Not (Left(strTemp, 1) = "1") And Not (Left(strTemp, 1) = "2") And Not (Left(strTemp, 1) = "3") And Not (Left(strTemp, 1) = "4") And Not (Left(strTemp, 1) = "5") And Not (Left(strTemp, 1) = "6") And Not (Left(strTemp, 1) = "7") And Not (Left(strTemp, 1) = "8") And Not (Left(strTemp, 1) = "9") Then
                                                strTemp = Right(strTemp, strTemp.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each code is followed by "*" and its amount through Val, so
                                    ' a blank amount shows as 0. Example: "1-23*2.5,4-5*1".
                                    strCodeList = strCodeList & "," & strTemp & "*" & Val(Trim(drRation(1) & ""))
                                Next
                                If strCodeList.Length > 0 Then
                                    strCodeList = Right(strCodeList, strCodeList.Length - 1)
                                End If
                                strData = Replace(strData, strFilter, strCodeList)
                            End If

                        End If
                        ' Only changed cells are written back, which leaves every other
                        ' placeholder in place for the next filler.
                        If Not strSource = strData Then
                            .SetCellString(j, i, curSheet, strData)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Fills the remaining header and footer placeholders of one block. The &amp;…&amp; tags take
    ''' project properties, {S1} to {S6} take segments of the row's typename, {ContractCode} and
    ''' {ItemName} come from ItemSetup, and any other {field} comes from the data row. One tag is
    ''' handled per cell, in this order of checks, and any exception ends the pass silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBotton(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal intReport As Integer, ByVal ITEMrow As DataRow)
        Dim i, j As Integer, strData, strSource As String
        Try
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    '中间相隔的行
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    For j = 1 To .GetCols(curSheet) - 1
                        strData = .GetCellString(j, i, curSheet) & ""
                        strSource = strData
                        If InStr(strData, "&施工单位&") > 0 Then
                            strData = Replace(strData, "&施工单位&", item.TheProperty.ConstructUnit, 1, -1, CompareMethod.Binary)
                        ElseIf InStr(strData, "&编制人&") > 0 Then
                            strData = Replace(strData, "&编制人&", item.TheProperty.EditerName, 1, -1, CompareMethod.Binary)
                        ElseIf InStr(strData, "&审核人&") > 0 Then
                            strData = Replace(strData, "&审核人&", item.TheProperty.CheckerName, 1, -1, CompareMethod.Binary)
                        ElseIf InStr(strData, "&日期&") > 0 Then
                            ' The long date string is used with every Chinese weekday name
                            ' removed, so only the date part remains.
                            strData = Replace(strData, "&日期&", Replace(Replace(Replace(Replace(Replace(Replace(Replace(item.TheProperty.EditTime.ToLongDateString, "星期一", ""), "星期二", ""), "星期三", ""), "星期四", ""), "星期五", ""), "星期六", ""), "星期日", ""), 1, -1, CompareMethod.Binary)


                        ElseIf InStr(strData, "{S1}") > 0 Or InStr(strData, "{S2}") > 0 Or InStr(strData, "{S3}") > 0 Or InStr(strData, "{S4}") > 0 Or InStr(strData, "{S5}") > 0 Or InStr(strData, "{S6}") > 0 Then

                            ' typename is split on the full-width slash, falling back to the
                            ' full-width hyphen when there is no slash. Example: "A／B／C" gives "B"
                            ' for {S2}. A segment number beyond the parts raises and ends the
                            ' whole pass.
                            Dim strTypeName As String = dtRow("typename")
                            Dim arrData() As String = strTypeName.Split("／"c)
                            Dim strTmpData As String
                            Dim strField As String
                            If arrData.Length = 1 Then arrData = strTypeName.Split("－"c)
                            If InStr(strData, "{S1}") > 0 Then
                                strTmpData = arrData(0)
                                strField = "{S1}"
                            ElseIf InStr(strData, "{S2}") > 0 Then
                                strTmpData = arrData(1)
                                strField = "{S2}"
                            ElseIf InStr(strData, "{S3}") > 0 Then
                                strTmpData = arrData(2)
                                strField = "{S3}"
                            ElseIf InStr(strData, "{S4}") > 0 Then
                                strTmpData = arrData(3)
                                strField = "{S4}"
                            ElseIf InStr(strData, "{S5}") > 0 Then
                                strTmpData = arrData(4)
                                strField = "{S5}"
                            ElseIf InStr(strData, "{S6}") > 0 Then
                                strTmpData = arrData(5)
                                strField = "{S6}"
                            End If
                            strData = Replace(strData, strField, strTmpData)

                        ElseIf InStr(strData, "{") > 0 And InStr(strData, "}") > 0 And InStr(strData, "{") < InStr(strData, "}") Then
                            Dim strTmp As String
                            Dim Sfield As String
                            strTmp = strData.Substring(InStr(strData, "{") - 1, InStr(strData, "}") - InStr(strData, "{") + 1)
                            ' Matching is by containment, so any braced text that includes
                            ' ContractCode or ItemName takes the ItemSetup value.
                            If InStr(strTmp, "ContractCode") > 0 Then
                                strData = Replace(strData, strTmp, ITEMrow("ContractCode") & "", 1, -1, CompareMethod.Binary)
                            ElseIf InStr(strTmp, "ItemName") > 0 Then
                                strData = Replace(strData, strTmp, ITEMrow("ItemName") & "", 1, -1, CompareMethod.Binary)
                            Else
                                If IsNumeric(dtRow(strTmp.Substring(1, strTmp.Length - 2))) Then
                                    ' A numeric PRICE field is rounded to two decimals with
                                    ' WinUtility.RoundEx; other numeric fields keep their own
                                    ' string form.
                                    If strTmp.Substring(1, strTmp.Length - 2).ToUpper = "PRICE" Then
                                        Dim dec As Decimal = WinUtility.RoundEx(CDec(dtRow(strTmp.Substring(1, strTmp.Length - 2))), 2)
                                        Sfield = (dec).ToString()
                                    Else
                                        Sfield = dtRow(strTmp.Substring(1, strTmp.Length - 2)).ToString()
                                    End If

                                Else
                                    Sfield = dtRow(strTmp.Substring(1, strTmp.Length - 2))
                                End If
                                If strTmp.Length > 2 Then
                                    strData = Replace(strData, strTmp, Sfield, 1, -1, CompareMethod.Binary)
                                End If
                            End If
                        End If
                        If Not strSource = strData Then
                            ' When the cell's number type reads 1 and the result is numeric, the
                            ' value is rounded to the cell's digit setting and stored as a number.
                            ' Otherwise trailing line feeds and carriage returns are trimmed and
                            ' the text is stored.
                            If .GetCellNumType(j, i, curSheet) = 1 And IsNumeric(strData) Then
                                Dim intNum As Integer = .GetCellDigital(j, i, curSheet)
                                Dim dec As Decimal = WinUtility.RoundEx(CDec(strData), intNum)
                                .SetCellDouble(j, i, curSheet, dec)
                            Else
                                .SetCellString(j, i, curSheet, strData.TrimEnd(Chr(10), Chr(13)))
                            End If
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
End Class
