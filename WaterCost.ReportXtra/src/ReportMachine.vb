' Builds two versions of the construction-machine shift-cost table into a Cell-control sheet
' loaded from a template. Each version queries the machines to list and the distinct cost-detail
' items, widens the template with one or two columns per detail item, writes one row per machine,
' and closes the progress form on both the success and the error path. ReportMachineNotByMaster001
' groups sort-10 items as class one and the rest as class two/three, with quantity and amount
' sub-columns and two subtotals. ReportMachine uses a one-row header and a display mode saved as
' an option, chosen in a dialog by SetReportFormat and loaded before any query. When any machine
' has a nonzero PthirdFee, both add a synthetic "J3fee" item with sort 40, and for such machines
' they blank the ordinary detail totals from the first sort-40 item onward so the ThreeTotol value
' shows instead.
Option Strict Off
Option Explicit On 

Imports WaterCost.Module
Imports WaterCost.Report
Imports System.Data

''' <summary>
''' Writes the format-1 variant, where each non-class-one item takes a quantity column and an amount
''' column, and the class-one subtotal (result2) and the class two/three subtotal (result1) get
''' their own columns.
''' </summary>
Public Class ReportMachineNotByMaster001
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D03-1、施工机械台(组)班(时)费用计算表(格式1)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "施工机械台(组)班(时)费用计算表(格式1).cll"
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '函数名称:WriteWorkSheet
    '输入参数:cell-需要写入数据的sheet页面所在的Cell
    '返 回 值:True or  False
    '说    明:依次写入数据
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim i, srcRow, srcCol, cellHeight, totleHeight, destRow, Templet As Integer
        Dim RwTitle, botTitle As Integer
        Dim printRowList() As Integer
        Dim titleList() As String
        Dim itemRow As DataRow
        Dim sql As String
        Dim dt, dtDetail As DataTable
        Dim bJugeThreeFee As Boolean
        Dim row As DataRow
        Dim st As frmReportPB
        Dim currow As Integer
        Dim lngCurRow As Integer
        Dim curDestRow As Integer
        Dim lngPageRow As Integer
        Dim lngShowAttachFee As Integer = 1
        st = New frmReportPB
        st.Show()
        ' Lists the priced machines whose code appears in ProjRationDetail (team empty, or team
        ' set with calstate 1, and symbol not 4) or in ProjSemiRationDetail, leaving out units '%'
        ' and '元'.
        sql = "select * from dbo.PriceMachine " & vbTab & "where  (machinecode in(select distinct gljcode from dbo.ProjRationDetail  where  (   team=''  or  ( team<>''    and calstate=1 ) ) and symbol<>4   ) or " & vbTab & "machinecode in(select distinct gljcode from dbo.ProjSemiRationDetail)   )  and unit not in('%','元')  "
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        ' Mode 1 is fixed here. This variant has no option dialog, because NeedSetFormat returns
        ' False.
        sql = "exec PR_Report_PriceMachineSelectDistinctDetail " & lngShowAttachFee
        dtDetail = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        '判断是否有三铁费用
        bJugeThreeFee = False
        ' Stops at the first machine with a nonzero PthirdFee. One such machine is enough to add
        ' the J3fee item.
        For i = 0 To dt.Rows.Count - 1
            If CDec(dt.Rows(i).Item("PthirdFee")) <> 0 Then
                bJugeThreeFee = True
                Exit For
            End If
        Next
        ' Sort 40 places J3fee in the class-three range that iRow12 looks for. Price 1 and unit 元
        ' make it print as "三类费用 1.00元" in the price list.
        If bJugeThreeFee Then
            row = dtDetail.NewRow
            row.Item("code") = "J3fee"
            row.Item("Name") = "三类费用"
            row.Item("price") = 1
            row.Item("unit") = "元"
            row.Item("sort") = 40
            dtDetail.Rows.Add(row)
        End If


        ' Takes the first ItemSetup row as the project header data, so ItemSetup must hold at
        ' least one row.
        itemRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Try
            With cell
                '计算标题栏高度，包括最顶上一行
                '读取标题行数, 以及最后一行行高
                .PrintGetBottomTitle(RwTitle, botTitle)

                .SetCurSheet(0)
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, cellHeight, totleHeight, srcCol, destRow, titleList, printRowList, True)
                ' Templet is never assigned, so it stays 0 and these offsets reduce to 1, destRow,
                ' destRow + totleHeight and cellHeight.
                ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, Nothing, Templet * cellHeight + 1, Templet * cellHeight + destRow, Templet * cellHeight + destRow + totleHeight, (Templet + 1) * cellHeight, itemRow)

                Dim temp1 As Integer
                Dim iRow12 As Integer '二类费用用
                ' temp1 becomes the index of the first item whose sort is not 10. iRow12 becomes
                ' the index of the first item with sort of 40 or more. Both scans expect dtDetail
                ' to list the sort-10 items first. If no item qualifies, the index stays 0.
                temp1 = 0
                iRow12 = 0
                '获取第一类 ---开始
                For i = 0 To dtDetail.Rows.Count - 1
                    Dim sort As Integer
                    sort = dtDetail.Rows(i).Item("sort")
                    If sort <> 10 Then
                        temp1 = i '从第二类的第一个为止
                        Exit For
                    End If
                Next

                For i = 0 To dtDetail.Rows.Count - 1
                    Dim sort As Integer
                    sort = dtDetail.Rows(i).Item("sort")
                    If sort >= 40 Then
                        iRow12 = i '定位到三类的第一个为止
                        Exit For
                    End If
                Next

                ' Collects the unit prices of the class two/three items for the "@PriceList@"
                ' placeholder, separated by commas.
                Dim priceString As String 
                priceString = ""
                For i = 0 To dtDetail.Rows.Count - 1
                    Dim sort As Integer
                    Dim priceInt As String
                    sort = dtDetail.Rows(i).Item("sort")
                    If sort <> 10 Then
                        ' The format ".00" drops the leading zero, so a price of 0.5 gives ".50",
                        ' which the next line turns into "0.50".
                        priceInt = Format(dtDetail.Rows(i).Item("price"), ".00")
                        If priceInt.StartsWith(".") Then priceInt = "0" & priceInt

                        ' Items priced in 元 or % show the unit right after the number. Other items
                        ' show as a rate, so item X at 0.5 per kg becomes "X 0.50元/kg".
                        If (dtDetail.Rows(i).Item("unit") = "元" Or dtDetail.Rows(i).Item("unit") = "%") Then
                            priceString += dtDetail.Rows(i).Item("Name") + " " + priceInt + dtDetail.Rows(i).Item("unit") + ","
                        Else
                            priceString += dtDetail.Rows(i).Item("Name") + " " + priceInt + "元/" + dtDetail.Rows(i).Item("unit") + ","
                        End If
                    End If
                Next
                If priceString.EndsWith(",") Then
                    priceString = priceString.Substring(0, priceString.Length - 1)
                End If

                '--------------------数量和第一类--------------------------
                cell.InsertCol(7, dtDetail.Rows.Count * 2 - 2, 0)
                ' Marks the last column of the widened table. With 4 items, 6 columns are inserted
                ' at column 7 and srcCol becomes 16.
                srcCol = 7 + dtDetail.Rows.Count * 2 + 1
                ' Searches every column in the header area for the placeholder. Exit For leaves
                ' only the row loop, so each column is searched until its first match.
                For i = 0 To srcCol
                    For srcRow = 0 To destRow
                        If .GetCellString(i, srcRow, 0).Equals("@PriceList@") Then
                            .SetCellString(i, srcRow, 0, priceString)
                            Exit For
                        End If
                    Next
                Next


                ' A class-one item takes one column at i*2+6, merged down both header rows. Its
                ' neighbour at i*2+7 is hidden later. Any other item is merged across i*2+7 and
                ' i*2+8, with 数量 and 合价 below. For example, with temp1 = 2 and 4 items, the
                ' class-one items sit at 6 and 8, the subtotal at 10, the other items at 11–12 and
                ' 13–14, and the final subtotal at 15.
                For i = 0 To dtDetail.Rows.Count - 1
                    If i < temp1 Then
                        .SetCellString(i * 2 + 6, destRow - 2, 0, dtDetail.Rows(i).Item("name"))
                        .MergeCells(i * 2 + 6, destRow - 2, i * 2 + 6, destRow - 1)
                    Else
                        .SetCellString(i * 2 + 6 + 1, destRow - 2, 0, dtDetail.Rows(i).Item("name"))
                        .MergeCells(i * 2 + 6 + 1, destRow - 2, i * 2 + 6 + 2, destRow - 2)

                        .SetCellString(i * 2 + 6 + 1, destRow - 1, 0, "数量")
                        .SetCellString(i * 2 + 6 + 2, destRow - 1, 0, "合价")
                    End If
                Next
                ' The class-one subtotal sits in column temp1*2+6, just after the last class-one
                ' item. The class two/three subtotal sits at Rows.Count*2+7, after the last 合价
                ' column.
                .SetCellString(temp1 * 2 + 6, destRow - 2, 0, "小计")
                .SetCellString(dtDetail.Rows.Count * 2 + 6 + 1, destRow - 2, 0, "小计")
                .MergeCells(temp1 * 2 + 6, destRow - 2, temp1 * 2 + 6, destRow - 1)
                .MergeCells(dtDetail.Rows.Count * 2 + 6 + 1, destRow - 2, dtDetail.Rows.Count * 2 + 6 + 1, destRow - 1)

                ' The top header row groups the columns from 6 to the class-one subtotal and from
                ' the next column to the final subtotal, matching the column layout above.
                .SetCellString(6, destRow - 3, 0, "一类费用")
                .SetCellString(temp1 * 2 + 6 + 1, destRow - 3, 0, "二、三类费用")
                .MergeCells(6, destRow - 3, temp1 * 2 + 6, destRow - 3)
                .MergeCells(temp1 * 2 + 6 + 1, destRow - 3, dtDetail.Rows.Count * 2 + 6 + 1, destRow - 3)

                ' Clears the template's sample data rows from destRow before the machine rows are
                ' written.
                .ClearArea(1, destRow, 1, destRow + totleHeight, 0, 1)
                lngCurRow = 1


                Dim detailSouce As DataSet
                Dim code As String
                currow = 1
                ReportCommon001.ReportCopySameSheet(cell, beginSheetIndex, dt, cellHeight, totleHeight, srcCol, currow)

                ' The progress bar counts one step per machine row in dt.
                st.setPB(dt.Rows.Count, 0, Me.ReportName)
                curDestRow = destRow
                srcRow = 0
                Dim temp3 As Integer
                Dim bPvr As Boolean

                temp3 = -1

                Dim MachineArray As ArrayList
                MachineArray = New ArrayList
                Dim table3 As DataTable
                sql = "SELECT machinecode from PriceMachine where memo like '%{招标人收取的折旧费}%'"
                table3 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
                For i = 0 To table3.Rows.Count - 1
                    MachineArray.Add(table3.Rows(i).Item("machinecode"))
                Next

                ' Each machine gets its own detail query, which is then filtered once for every
                ' item column, so the work grows with machines times items.
                For Each row In dt.Rows
                    ' When PBAdd returns True, writing stops. Control jumps past the loop, and the
                    ' column hiding and footer steps still run on the rows already written.
                    If st.PBAdd(1) = True Then GoTo HereExit
                    srcRow += 1
                    code = row.Item("MachineCode")

                    bPvr = False
                    ' bPvr marks machines with a third-class fee. For these, ThreeTotol replaces
                    ' the ordinary class-three detail totals.
                    If CDbl(row.Item("PthirdFee")) <> 0 Then bPvr = True

                    ' Doubling single quotes keeps a machine code that contains a quote from
                    ' breaking the SQL literal.
                    sql = String.Format(Resource.Items("Report_MachineDetail"), code.Replace("'", "''"))
                    detailSouce = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, (sql))

                    ' Drops the first character of the machine code, so a code such as "J1001"
                    ' prints as "1001".
                    .SetCellString(1, curDestRow, 0, Right(row.Item("machinecode"), Len(row.Item("machinecode")) - 1))
                    .SetCellString(2, curDestRow, 0, row.Item("Name"))
                    .SetCellDouble(3, curDestRow, 0, Format(row.Item("price"), ".00"))


                    ' result2 sums the class-one totals. result1 sums the class two/three totals
                    ' plus ThreeTotol.
                    Dim total, result1, result2 As Double
                    Dim detailCode As String
                    Dim one As Boolean

                    result1 = 0
                    result2 = 0
                    one = False

                    For i = 0 To dtDetail.Rows.Count - 1
                        detailCode = dtDetail.Rows(i).Item("code")
                        ' Writes ThreeTotol into the J3fee 合价 column. Later in the loop, total is
                        ' zeroed for this item and written only if positive, so this value is not
                        ' overwritten.
                        If bPvr AndAlso detailCode = "J3fee" Then
                            .SetCellDouble(i * 2 + 6 + 2, curDestRow, 0, Format(row.Item("ThreeTotol"), "0.00"))
                            result1 = result1 + row.Item("ThreeTotol")
                        End If
                        ' An item counts only when exactly one detail row matches its code. No
                        ' match, or more than one, leaves the cells blank and adds nothing to the
                        ' subtotals.
                        detailSouce.Tables(0).DefaultView.RowFilter = "detailCode = '" + Replace(detailCode, "'", "''") + "'"
                        If detailSouce.Tables(0).DefaultView.Count = 1 Then
                            total = detailSouce.Tables(0).DefaultView(0).Item("total")
                            Dim amount As Double = detailSouce.Tables(0).DefaultView(0).Item("amount")
                            If i >= temp1 Then
                                '如果是二类
                                If bPvr AndAlso i >= iRow12 Then
                                    ' For machines with bPvr, the J3fee item exists, so iRow12
                                    ' points at a real sort-40 position. The items from there on
                                    ' contribute 0 to the quantity and the amount.
                                    total = 0
                                    amount = 0
                                End If
                                ' Zero or negative totals leave the 合价 cell empty. The quantity is
                                ' written in every case, even 0.00.
                                If total > 0 Then
                                    .SetCellDouble(i * 2 + 6 + 2, curDestRow, 0, Format(total, "0.00"))
                                End If
                                .SetCellDouble(i * 2 + 6 + 1, curDestRow, 0, Format(amount, "0.00"))
                                result1 = result1 + total
                            Else
                                If total > 0 Then
                                    .SetCellDouble(i * 2 + 6, curDestRow, 0, Format(total, "0.00"))
                                End If
                                result2 = result2 + total
                            End If
                        End If

                    Next

                    ' Both subtotals are written even when they are 0.
                    .SetCellDouble(temp1 * 2 + 6, curDestRow, 0, Format(result2, "0.00"))
                    .SetCellDouble(dtDetail.Rows.Count * 2 + 6 + 1, curDestRow, 0, Format(result1, "0.00"))

                    ' curDestRow is not incremented in this loop. The next row position comes from
                    ' ReportGetCurRow, which receives the row counters and the page geometry.
                    ReportCommon001.ReportGetCurRow(lngCurRow, curDestRow, lngPageRow, cellHeight, totleHeight, destRow)
                Next
HereExit:

                '隐藏行
                For i = 0 To dtDetail.Rows.Count - 1
                    ' Hides the spare column to the right of each class-one item, left over from
                    ' the two-columns-per-item spacing.
                    If i < temp1 Then
                        .SetColHidden(i * 2 + 6 + 1, i * 2 + 6 + 1)
                    End If
                Next

                '不显示材料单价,开始
                If _item.TheProperty.LimitMaterialPrice = False Then
                    ' When LimitMaterialPrice is False, column srcCol - 2 is hidden.
                    .SetColHidden(srcCol - 2, srcCol - 2)
                End If
                '不显示材料单价,结束

                ReportCommon001.ReportFillHeadAndBootom(_item, cell, beginSheetIndex, dt, cellHeight, totleHeight, srcCol, currow, botTitle, RwTitle, destRow)
                '利用已有的过程
                .SetTopRow(1)

            End With
            ' Returns True even when the loop was stopped early from the progress form.
            WriteWorkSheet = True
            GoTo Exit1
        Catch ex As Exception
            ' Any exception while writing is reported with a message box and turns into a False
            ' result instead of being passed on.
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "提示信息")
            WriteWorkSheet = False
            GoTo Exit1
        Finally
        End Try
Exit1:
        ' Both the success path and the error path reach this label, so the progress form is
        ' always closed once writing has started.
        st.Close()
        st = Nothing
    End Function
    ''' <summary>
    ''' False means no format dialog is needed. That is why SetReportFormat below does nothing and
    ''' returns True.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

#Region "设置报表格式"

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '函数名称:SetReportFormat
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function
#End Region
End Class

''' <summary>
''' Writes the standard variant: one column per detail item under a one-row header, with the display
''' mode read from the saved report option.
''' </summary>
Public Class ReportMachine
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D03、施工机械台(组)班(时)费用计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "施工机械台(组)班(时)费计算表.cll"
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '函数名称:WriteWorkSheet
    '输入参数:cell-需要写入数据的sheet页面所在的Cell
    '返 回 值:True or  False
    '说    明:依次写入数据
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim i, srcRow, srcCol, cellHeight, totleHeight, destRow, Templet As Integer
        Dim RwTitle, botTitle As Integer
        Dim printRowList() As Integer
        Dim titleList() As String
        Dim itemRow As DataRow
        Dim sql As String
        Dim dt, dtDetail As DataTable
        Dim bJugeThreeFee As Boolean
        Dim row As DataRow
        Dim st As frmReportPB
        Dim curDestRow As Integer
        Dim lngShowAttachFee As Integer
        Dim objOption As Object
        ' If no option has been saved yet, the format dialog runs first and saves one, and the
        ' option is then loaded again.
        objOption = MyBase.LoadOption()
        If objOption Is Nothing Then
            SetReportFormat()
            objOption = MyBase.LoadOption()
        End If
        ' lngShowAttachFee is the mode. 1 and 2 choose one of two detail procedures. 3 shows the
        ' machine's stored class totals instead.
        lngShowAttachFee = DirectCast(objOption, Integer)

        st = New frmReportPB
        st.Show()
        sql = "exec PR_Report_PriceMachineSelectAllMachineUsed"
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        sql = "exec PR_Report_PriceMachineSelectDistinctDetail " & lngShowAttachFee
        dtDetail = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        itemRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        '判断是否有三铁费用
        bJugeThreeFee = False
        For i = 0 To dt.Rows.Count - 1
            If CDec(dt.Rows(i).Item("PthirdFee")) <> 0 Then
                bJugeThreeFee = True
                Exit For
            End If
        Next

        ' The J3fee item is added only in modes 1 and 2. Mode 3 already shows the class-three
        ' total through detail code C.
        If lngShowAttachFee < 3 Then
            If bJugeThreeFee Then
                row = dtDetail.NewRow
                row.Item("code") = "J3fee"
                row.Item("Name") = "三类费用"
                row.Item("price") = 1
                row.Item("unit") = "元"
                row.Item("sort") = 40
                dtDetail.Rows.Add(row)
            End If
        End If
        Try
            With cell
                '计算标题栏高度，包括最顶上一行
                '读取标题行数, 以及最后一行行高
                .PrintGetBottomTitle(RwTitle, botTitle)

                .SetCurSheet(0)
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, cellHeight, totleHeight, srcCol, destRow, titleList, printRowList, True)
                ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, Nothing, Templet * cellHeight + 1, Templet * cellHeight + destRow, Templet * cellHeight + destRow + totleHeight, (Templet + 1) * cellHeight, itemRow)

                Dim iDetail As Integer
                iDetail = 0

                ' iDetail is the index of the first item with sort of 40 or more, or 0 if there is
                ' none. Blanking for third-fee machines starts there.
                For i = 0 To dtDetail.Rows.Count - 1
                    Dim sort As Integer
                    sort = dtDetail.Rows(i).Item("sort")
                    If sort >= 40 Then
                        iDetail = i
                        Exit For
                    End If
                Next

                '单行表头
                .InsertCol(6, dtDetail.Rows.Count - 2, 0)
                ' After inserting Rows.Count - 2 columns at 6, the item names fill columns 5
                ' through Rows.Count+4. With 5 items, 3 columns are inserted and the names go in 5
                ' to 9.
                For i = 0 To dtDetail.Rows.Count - 1
                    .SetCellString(i + 5, destRow - 1, 0, dtDetail.Rows(i).Item("name"))
                Next

                .ClearArea(1, destRow, 1, destRow + totleHeight, 0, 1)
                ' Rows are written one after another with no paging, so extra rows are inserted
                ' when needed. For example, 30 machines with totleHeight 20 insert 10 rows after
                ' destRow.
                If dt.Rows.Count > totleHeight Then
                    .InsertRow(destRow + 1, dt.Rows.Count - totleHeight, 0)
                End If


                Dim detailSouce As DataTable
                Dim code As String
                st.setPB(dt.Rows.Count, 0, Me.ReportName)
                curDestRow = destRow
                srcRow = 0
                Dim bPvr As Boolean

                For Each row In dt.Rows
                    If st.PBAdd(1) = True Then GoTo HereExit
                    srcRow += 1
                    code = row.Item("MachineCode")
                    bPvr = False
                    If CDbl(row.Item("PthirdFee")) <> 0 Then bPvr = True

                    ' The detail source depends on the mode. Codes are quote-escaped before going
                    ' into the SQL literal.
                    If lngShowAttachFee = 1 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAll '" + code.Replace("'", "''") + "'"
                    ElseIf lngShowAttachFee = 2 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial '" + code.Replace("'", "''") + "'"
                    ElseIf lngShowAttachFee = 3 Then
                        ' In mode 3, three rows coded A, B and C carry onetotol, twototol and
                        ' threetotol. Only item columns with those codes receive values.
                        sql = " select 'A' as  detailCode ,   onetotol as total from PriceMachine where MachineCode=  '" + code.Replace("'", "''") + "' union" & _
                              " select 'B' as  detailCode ,   twototol as total from PriceMachine where MachineCode=  '" + code.Replace("'", "''") + "' union" & _
                              " select 'C' as  detailCode , threetotol as total from PriceMachine where MachineCode=  '" + code.Replace("'", "''") + "'"
                    End If

                    detailSouce = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, (sql)).Tables(0)
                    ' Code without its first character, then name, unit and price, in columns 1 to
                    ' 4. The item columns start at 5.
                    .SetCellString(1, curDestRow, 0, Right(row.Item("machinecode"), Len(row.Item("machinecode")) - 1))
                    .SetCellString(2, curDestRow, 0, row.Item("name"))
                    .SetCellString(3, curDestRow, 0, row.Item("unit"))
                    .SetCellDouble(4, curDestRow, 0, Format(row.Item("price"), ".00"))

                    Dim total As Double
                    Dim detailCode As String
                    For i = 0 To dtDetail.Rows.Count - 1
                        detailCode = dtDetail.Rows(i).Item("code")
                        ' The J3fee cell gets ThreeTotol here. The guard against zero or negative
                        ' totals below keeps it from being overwritten after the blanking step.
                        If bPvr AndAlso detailCode = "J3fee" Then
                            .SetCellDouble(i + 5, curDestRow, 0, Format(row.Item("ThreeTotol"), "0.00"))
                        End If
                        ' As in the other variant, a value is used only when exactly one detail
                        ' row matches the item code.
                        detailSouce.DefaultView.RowFilter = "detailCode = '" + Replace(detailCode, "'", "''") + "'"
                        If detailSouce.DefaultView.Count = 1 Then
                            total = detailSouce.DefaultView(0).Item("total")
                            ' In modes 1 and 2, a machine with a third-class fee shows nothing
                            ' from the ordinary items at or after iDetail, so ThreeTotol stands in
                            ' for them.
                            If bPvr And lngShowAttachFee < 3 Then
                                If i >= iDetail Then
                                    total = 0
                                End If
                            End If
                            If total > 0 Then
                                .SetCellDouble(i + 5, curDestRow, 0, Format(total, "0.00"))
                            End If
                        End If
                    Next
                    ' Moves down one row per machine, which relies on the rows inserted earlier.
                    curDestRow = curDestRow + 1
                Next
HereExit:
                ' Marks the last (botTitle - RwTitle + 1) rows of the sheet as the repeated bottom
                ' title. For example, with RwTitle 3 and botTitle 5, those are the last three
                ' rows.
                .PrintSetBottomTitle(.GetRows(beginSheetIndex) - (botTitle - RwTitle + 1), .GetRows(beginSheetIndex) - 1)

            End With
            WriteWorkSheet = True
            GoTo Exit1
        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "提示信息")
            WriteWorkSheet = False
            GoTo Exit1
        Finally
        End Try
Exit1:
        st.Close()
        st = Nothing
    End Function
    ''' <summary>
    ''' True tells the caller this report has a format dialog, which is SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "设置报表格式"

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '函数名称:SetReportFormat
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function SetReportFormat() As Boolean
        ' Shows the mode dialog with the stored mode preselected and saves the choice when it is
        ' new or changed. Returns True only in that case.
        Dim bDefine As Boolean
        Dim tempx As Integer
        Dim objResult As Object
        Dim frm As frmMachine
        objResult = MyBase.LoadOption
        Try
            ' If the stored option cannot be cast to Integer, the dialog starts at mode 1.
            tempx = DirectCast(objResult, Integer)
        Catch ex As Exception
            tempx = 1
        End Try
        ' frmMachine takes the current mode in ilx, loadfrm is called before the dialog is shown,
        ' and the chosen mode is read back from ilx afterwards.
        frm = New frmMachine
        With frm
            .ilx = tempx
            .loadfrm()

            frm.ShowDialog()
            tempx = .ilx
        End With
        ' A missing option is always saved, even when the user keeps the default mode, so
        ' WriteWorkSheet finds an option on the next load.
        If objResult Is Nothing OrElse Not objResult.Equals(tempx) Then
            MyBase.SaveOption(tempx)
            SetReportFormat = True
        Else
            ' bDefine is never assigned, so an unchanged choice returns False.
            SetReportFormat = bDefine
        End If
    End Function
#End Region
End Class

''' <summary>
''' Serializable holder for a SumManualMaterial flag that is set through setSum.
''' </summary>
<Serializable()> _
Public Class OptionMachine
    ''' <summary>
    ''' Written only by setSum. No shown code reads it.
    ''' </summary>
    Private _SumManualMaterial As Boolean
    Public Sub New()
    End Sub
    Public Sub setSum(ByVal SumManualMaterial As Boolean)
        _SumManualMaterial = SumManualMaterial
    End Sub
End Class
