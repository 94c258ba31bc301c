' Builds a per-item unit-price analysis report in a Cell spreadsheet control by copying a template
' block for each bill item and filling it with data. WriteWorkSheet runs the report stored
' procedure, and for each distinct price item it fills the head and bottom rows, writes the ration
' and fee-base detail rows, then adds a main-material consumption list. The main options are an
' "@"-separated string from LoadOption, and the extra main-material options are a "%@*"-separated
' string from GeteOptionAddPar; SetReportFormat edits both through dialogs and saves them.
' InsertCopy appends a fresh block whenever the write position passes the body area. FillCellData
' and ReportFillHeadBottonOther put row values and placeholder results into cells.
Imports WaterCost.[Module]

Public Class ReportProjPrice04_3
    Inherits WaterCost.Report.ReportBase

    ''' <summary>
    ''' The item's connection, reached through _item, is used by every query in this class.
    ''' </summary>
    Public Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub

    '报表名称
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B05-1、表尾增加主材列表(格式1)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    '模板文件名称
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' The template's rows give the head, body and bottom sizes and the field placeholders
            ' that WriteWorkSheet reads through ReportGetTableProperty.
            Return "单价分析表(单列主材3).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Holds the first field of the extra option string; it is set from the setup dialog or the
    ''' saved string and written back by SaveOptionAddPar.
    ''' </summary>
    Private mainMaterialMemo As String

    ''' <summary>
    ''' Cache of ration-detail memos, loaded on first need by FillCellData and reset to Nothing at
    ''' the start of each WriteWorkSheet run so each run reads current data.
    ''' </summary>
    Private dtMemo As DataTable

    ''' <summary>
    ''' Returns True in every path, including the early exit when an item has no valid fee sort and
    ''' the case where the user cancels from the progress form. The sheet grows one block of
    ''' RowDtCount rows per printed price item, and the block counter PrNum drives all row
    ''' arithmetic.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim serial As String = ""
        Dim row As DataRow
        Dim strPrname As String
        Dim PrNum As Integer
        Dim CheckChange As Boolean = False
        Dim HaveChildSum As Boolean = False
        Dim LastSum As Boolean
        Dim NeedSum As Boolean
        Dim s, m, n, iSplitNum As Integer
        Dim curSheet, RowHeadCount, RowDtCount, ColCount, RowBottonCount, RowBegin As Integer
        Dim strFiled() As String
        Dim intNumDigital() As Integer
        Dim LX_number, ItemID As Integer

        Dim strSplitName() As String
        Dim sp As Integer = 0
        Dim NotShowFeeBase As Boolean = True
        Dim Changearray() As String
        ' Fields 0 to 6 of this "@"-separated string are read below, by index, as flags and
        ' choices.
        Dim strOption As String = LoadOption()

        ' A failure while parsing, such as too few fields, stops parsing at that point; flags not
        ' yet read keep their initial values, and m and n stay 0.
        Try
            'B341-1,"系,量=人/材/机调整=1或取消=0系数含量,主材库文件发生改变的主材标记为 文件中标然价行底纹处理,前(相同)后(不同)分类人材机量行在定额间的栏目划线分离@清单量@清单价"
            '0,"纯消耗定额在有市场价时是否报系量行=1或者0量行,含量=1或不含量=0用量行,主材库文件发生改变的主材标记为 文件中标然价行底纹处理,前(相同)后(不同)分类人材机量行在定额间的栏目划线分离@清单量@清单价"
            '1,0"0,1,1,,1,1,1,1"
            '1,1"0,1,1,,1,1,1,1"
            Changearray = strOption.Split("@")
            If Changearray(0) = "1" Then
                ' sp is passed to the stored procedure, and when it is 1 the price-item duplicate
                ' check below is skipped.
                sp = 1 '报系量
            End If

            If Changearray(1) = "1" Then '报含量
                HaveChildSum = True
            End If

            ' m chooses the serial style of the detail rows, for example "30" gives 30 and
            ' produces "(1)", "(2)", and so on.
            m = Int(Changearray(2))

            If Changearray(2) = "50" Then
                ' Only style 50 uses this space-separated list; "A B C" labels the first three
                ' detail rows A, B and C.
                strSplitName = Changearray(3).Split(" ")
            End If

            ' n equal to 1 switches the detail output so that only fee-base rows of sort "16" are
            ' printed.
            n = Int(Changearray(4))

            If Changearray(5) = "1" Then
                ' Field 5 equal to "1" turns on the percent-row handling below, where the price
                ' moves into the amount and fee-base "%" rows show as 元 with zero values.
                NotShowFeeBase = False
            End If

            If Changearray(6) = "1" Then '检测主材的变更
                CheckChange = True
            End If
        Catch ex As Exception
        End Try

        Dim dt, dtgetprice, dtfeebase, dtRation As DataTable
        Dim fm As frmReportPB
        Dim m_iNum As Integer

        Dim rowItemSetup As DataRow
        'dtfeebase为 取费基础的类

        dtMemo = Nothing  '先去掉备注
        ' In batch mode the scope type is 0 and ItemID keeps its default of 0, because no dialog
        ' is shown.
        If ReportIsBatchCreate Then
            LX_number = 0
        Else
            Dim fs As New frmTableSortSel

            With fs

                .SQLCON = _item.Connection
                .ShowDialog()
                LX_number = .lX '获取类型 0:单位工程 1：单项工程 2：建设项目
                ItemID = .iD
            End With
            fs.Close()
        End If

        ' For example sp 0, scope 1 and item 5 give "exec PR_Report_ProjPrice 0, 1,5".
        strPrname = " exec PR_Report_ProjPrice  " & sp & ", " & LX_number & "," & ItemID & " "


        ' Each returned row must have the priceid, SortID, FeesortId, code and name columns that
        ' the loop below reads.
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strPrname).Tables(0)

        '关联材料表取主材的备注
        '此表要求 固定按备注由小到大排列 Order by memo 
        dtgetprice = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)

        ' These columns are filled for each row inside the loop before the header-fill calls
        ' receive the row.
        dt.Columns.Add(New DataColumn("SortName", GetType(System.String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(System.String)))
        ' The progress form also acts as the cancel check: PBAdd returning True jumps to Ebreak.
        fm = New frmReportPB
        fm.Show()

        Dim RowRepeatCount As Integer = 1 '重复行数

        ' Only the first ItemSetup row is used, so that table needs at least one row; this query
        ' runs outside the Try.
        rowItemSetup = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)


        Try
            With cell
                curSheet = beginSheetIndex

                '先获取行列数，这些临时使用一个定义为数据表类型的的变量(存放表格行列信息的变量),所有的行列信息都从定额模板中得到
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowDtCount, RowBottonCount, ColCount, RowHeadCount, strFiled, intNumDigital, True)

                '设置列的数据格式
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, RowHeadCount, RowBottonCount, ColCount)


                ' The progress maximum is the row count of dt, so skipped duplicate rows still
                ' advance the progress bar.
                fm.setPB(dt.Rows.Count, 0, ReportName)

                ' Records the price IDs already printed, so that with sp 0 each price item gets
                ' only one block.
                Dim Pricelist As New ArrayList

                Dim bHasPrice As Boolean = True

                '此处是控制主材加入的
                mainMaterialMemo = "" '使用主材默认的memo里的分类。否则为上比价加入的主材表中的memo
                Dim usedMainMaterial As Boolean = True '主材耗量只打印用到的主材
                Dim usedOtherRowEven As Boolean = False '数量和总价不相同的行显示为红色
                Dim str As String
                Dim strd() As String
                ' Five fields are expected: memo, sum, red rows, only-used and last-sum.
                ' "abc%@*1%@*0%@*1%@*0" gives memo "abc", NeedSum True, usedOtherRowEven False,
                ' usedMainMaterial True and LastSum False.
                str = GeteOptionAddPar()
                strd = Split(str, "%@*")
                ' With fewer than five fields the setup dialog is shown once and its answers are
                ' saved, so later runs read them without asking.
                If strd.Length < 5 Then
                    Dim stradd As String = ""
                    Dim frms As New frmPriceZCSetup

                    With frms
                        .ShowDialog()
                        mainMaterialMemo = .TextBox1.Text
                        NeedSum = .CheckBox1.Checked
                        usedOtherRowEven = .CkbOtherRow.Checked
                        usedMainMaterial = .CkbOnlyUsed.Checked
                        LastSum = .CheckMemo.Checked
                    End With
                    frms.Close()
                    ' The order in which the fields are appended must match the index order read
                    ' in the Else branch and in SetReportFormat.
                    stradd = mainMaterialMemo
                    If NeedSum Then
                        stradd = stradd & "%@*" & "1"
                    Else
                        stradd = stradd & "%@*" & "0"
                    End If
                    If usedOtherRowEven Then
                        stradd = stradd & "%@*" & "1"
                    Else
                        stradd = stradd & "%@*" & "0"
                    End If
                    If usedMainMaterial Then
                        stradd = stradd & "%@*" & "1"
                    Else
                        stradd = stradd & "%@*" & "0"
                    End If
                    If LastSum Then
                        stradd = stradd & "%@*" & "1"
                    Else
                        stradd = stradd & "%@*" & "0"
                    End If
                    SaveOptionAddPar(stradd)
                Else
                    mainMaterialMemo = strd(0)
                    If strd(1) = "1" Then
                        NeedSum = True
                    Else
                        NeedSum = False
                    End If
                    If strd(2) = "1" Then
                        usedOtherRowEven = True
                    Else
                        usedOtherRowEven = False
                    End If
                    If strd(3) = "1" Then
                        usedMainMaterial = True
                    Else
                        usedMainMaterial = False
                    End If
                    If strd(4) = "1" Then
                        LastSum = True
                    Else
                        LastSum = False
                    End If
                End If

                For Each row In dt.Rows
                    If fm.PBAdd(1) Then
                        GoTo Ebreak
                    End If
                    ' With sp 1 every returned row gets its own block; with sp 0 a repeated
                    ' priceid only updates its sort columns.
                    Dim priceID As Integer = row.Item("priceid")
                    If sp = 0 Then
                        If Not Pricelist.Contains(priceID) Then
                            Pricelist.Add(priceID)
                            bHasPrice = True
                        Else
                            bHasPrice = False
                        End If
                    Else
                        bHasPrice = True
                    End If

                    Dim sortname As String = ""
                    Dim sortcode As String = ""

                    ' Looks up the sort record linked to this price and its SortID; when there is
                    ' no match, empty strings are stored.
                    Dim sortsql As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & row.Item("SortID") & " order by B.sortid ", priceID)

                    Dim dtlx As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sortsql).Tables(0)
                    If dtlx.Rows.Count = 1 Then
                        sortname = dtlx.Rows(0).Item("SortName")
                        sortcode = dtlx.Rows(0).Item("SortCode")
                    End If
                    row.Item("SortName") = sortname
                    row.Item("SortCode") = sortcode

                    If bHasPrice Then
                        iSplitNum = 0
                        Dim intFeesortId As Integer = row("FeesortId") ''  根据取费方式明细行 获取取费方式标识ID 
                        ' A negative fee sort ends the whole report: the message names the item,
                        ' the progress form closes, and True is returned without page setup or
                        ' removal of the template block.
                        If intFeesortId < 0 Then
                            MessageBox.Show("清单项【" & row("code") & "  " & row("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            fm.Close()
                            fm = Nothing
                            Return True
                        End If
                        Dim feeModule As WaterCost.[Module].ProjFee = WaterCost.[Module].ProjFee.GetProjFee(Me._item.Connection, intFeesortId)  '根据取费方式标识ID号 得到 取费方式模块
                        ' dtRation and dtfeebase are expected to be filled by this call for the
                        ' current price item; both are reused by every step below.
                        feeModule.GetReportPriceFee(priceID, dtRation, dtfeebase, Nothing) '得到定额子目
                        '将dtfeebase的变量改写成，表示是取费基础的变量，包括类型

                        ReportCommon.InsertCopy(cell, curSheet, PrNum, -1, RowDtCount, RowBottonCount, RowHeadCount, ColCount, True)

                        ' With RowDtCount 40, RowHeadCount 5, RowBottonCount 30 and PrNum 1, the
                        ' head covers rows 41 to 45 and the bottom covers rows 75 to 80;
                        ' RowBottonCount is the number of body rows between them.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, row, PrNum * RowDtCount + 1, PrNum * RowDtCount + RowHeadCount, PrNum * RowDtCount + RowHeadCount + RowBottonCount, (PrNum + 1) * RowDtCount, sp)

                        ' Runs between the two common fill calls and replaces the {deunit},
                        ' {DECODE} and {DECODEANDNUM} placeholders in the same head and bottom
                        ' rows.
                        ReportFillHeadBottonOther(_item, cell, curSheet, row, PrNum * RowDtCount + 1, PrNum * RowDtCount + RowHeadCount, PrNum * RowDtCount + RowHeadCount + RowBottonCount, (PrNum + 1) * RowDtCount)

                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, row, PrNum * RowDtCount + 1, PrNum * RowDtCount + RowHeadCount, PrNum * RowDtCount + RowHeadCount + RowBottonCount, (PrNum + 1) * RowDtCount, rowItemSetup)

                        ' With the numbers above, writing starts at row 45, and the cleared body
                        ' area covers rows 45 to 74.
                        RowBegin = PrNum * RowDtCount + RowHeadCount '复制格套前的头部的（下边行号）+1
                        .ClearArea(1, RowBegin, ColCount, RowBegin + RowBottonCount - 1, curSheet, 1)

                        For Each rowRation As DataRow In dtRation.Rows
                            ' A "%" row with a price shows that price as its amount and a zero
                            ' price.
                            If Not NotShowFeeBase AndAlso (rowRation("unit") = "%" And rowRation("price") IsNot DBNull.Value) Then
                                rowRation("amount") = rowRation("price")
                                rowRation("price") = 0
                            End If
                            ' With the change check on, amount and price of "%" rows are swapped;
                            ' this runs after the step above, so both on gives amount 0 and the
                            ' old price in the price column.
                            If CheckChange AndAlso (rowRation("unit") = "%" And rowRation("price") IsNot DBNull.Value) Then
                                Dim tmpAmount As Object = rowRation("amount")
                                rowRation("amount") = rowRation("price")
                                rowRation("price") = tmpAmount
                            End If
                            ' This runs last and applies to every ration, so it overrides the two
                            ' steps above; a "%" row with price 3 and field 5 on ends with amount
                            ' 0 and price 0.
                            If HaveChildSum Then
                                rowRation("amount") = rowRation("price")
                                rowRation("price") = 0
                            End If

                            '首先判断包含定额工程量的类型，
                            Dim strGLJsort As String = feeModule.GetFormulaType(rowRation(2))  '获取标准取费的 子分类（工料机的分类）

                            ' Rations of sort "16" print no row of their own and are represented
                            ' only by their fee-base rows.
                            If (strGLJsort <> "16") Then
                                ReportCommon.InsertCopy(cell, curSheet, PrNum, RowBegin, RowDtCount, RowBottonCount, RowHeadCount, ColCount, False)
                                ReportCommon.FillCellData(cell, curSheet, rowRation, RowBegin, ColCount, strFiled, intNumDigital)
                                cell.MergeCells(2, RowBegin, 3, RowBegin)
                                RowBegin = RowBegin + 1
                            End If

                            Dim strCodes() As String = Nothing
                            If strGLJsort = "16" Then
                                ' The nth space-separated code becomes the UserCode of the nth
                                ' filtered fee-base row; extra rows keep their own code.
                                strCodes = CStr(rowRation("UserCode")).Split(" ")
                            End If


                            If n = 1 AndAlso strGLJsort <> "" Then
                                ' For example, codes "1,2" give the filter "GljSort in (1,2)"; the
                                ' filter persists on the shared view until it is set again.
                                dtfeebase.DefaultView.RowFilter = "GljSort in (" & strGLJsort & ")"

                                For s = 0 To dtfeebase.DefaultView.Count - 1

                                    If strGLJsort = "16" Then
                                        If s < strCodes.Length Then
                                            dtfeebase.DefaultView(s).Row("UserCode") = strCodes(s)
                                        End If

                                        ' InsertCopy moves RowBegin to the next block's first body
                                        ' row when the current body is full.
                                        ReportCommon.InsertCopy(cell, curSheet, PrNum, RowBegin, RowDtCount, RowBottonCount, RowHeadCount, ColCount, False)
                                        FillCellData(cell, curSheet, dtfeebase.DefaultView(s).Row, RowBegin, ColCount, strFiled, intNumDigital, priceID)
                                        RowBegin = RowBegin + 1
                                    End If

                                Next

                            End If

                            If n <> 1 AndAlso strGLJsort <> "" Then
                                dtfeebase.DefaultView.RowFilter = "GljSort in (" & strGLJsort & ")"
                                ' iSplitNum is reset per price item, so with HaveChildSum the
                                ' serials continue across rations of one item; otherwise each
                                ' ration restarts at 1.
                                If Not HaveChildSum Then
                                    iSplitNum = 0
                                End If

                                For s = 0 To dtfeebase.DefaultView.Count - 1
                                    If Not NotShowFeeBase Then '是否显示取费基础
                                        If dtfeebase.DefaultView.Item(s).Row("unit") = "%" Then
                                            dtfeebase.DefaultView(s).Row("price") = 0
                                            dtfeebase.DefaultView(s).Row("amount") = 0
                                            dtfeebase.DefaultView(s).Row("unit") = "元"
                                        End If
                                    End If
                                    If strGLJsort = "16" Then
                                        If s < strCodes.Length Then
                                            dtfeebase.DefaultView(s).Row("UserCode") = strCodes(s)
                                        End If
                                    End If

                                    ' RowBegin is passed ByRef, so an overflow moves it into the
                                    ' newly appended block before the fill.
                                    InsertCopy(cell, curSheet, PrNum, RowBegin, RowDtCount, RowBottonCount, RowHeadCount, ColCount, False)
                                    FillCellData(cell, curSheet, dtfeebase.DefaultView(s).Row, RowBegin, ColCount, strFiled, intNumDigital, priceID)
                                    cell.MergeCells(2, RowBegin, 3, RowBegin)

                                    '如果序号为数字
                                    If strGLJsort <> "16" Then
                                        iSplitNum = iSplitNum + 1


                                        ' With iSplitNum 3, style 20 writes "3", style 30 writes
                                        ' "(3)", style 40 writes "3)" and style 50 writes the
                                        ' third list entry; style 10 and other values write
                                        ' nothing to column 1.
                                        If m <> 10 Then '如果序号不为 1。2。3 serial=0 的情况
                                            If m = 20 Then
                                                serial = iSplitNum.ToString
                                                cell.SetCellString(1, RowBegin, curSheet, serial)
                                            ElseIf m = 30 Then
                                                serial = "(" & iSplitNum.ToString & ")"
                                                cell.SetCellString(1, RowBegin, curSheet, serial)
                                            ElseIf m = 40 Then
                                                serial = iSplitNum.ToString & ")"
                                                cell.SetCellString(1, RowBegin, curSheet, serial)
                                            ElseIf m = 50 Then
                                                ' When the list is shorter than the count, serial
                                                ' keeps its last assigned value; "A B" labels the
                                                ' third row "B" again.
                                                If UBound(strSplitName, 1) >= iSplitNum - 1 Then
                                                    serial = strSplitName(iSplitNum - 1)
                                                End If
                                                cell.SetCellString(1, RowBegin, curSheet, serial)
                                            End If
                                        End If
                                    End If

                                    RowBegin = RowBegin + 1
                                Next

                            End If
                        Next


                        ' The resource query is formatted with the price ID and 1; its result must
                        ' have the Name, unit, Amount, Memo, price and total columns read below.
                        strPrname = String.Format(Resource.Items.Item("Report_ProjPrice_SumMaterial"), priceID, 1)
                        Dim dtsum As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strPrname).Tables(0)  '通过定额号 找到主材资源表 

                        ' Working on a copy keeps dtgetprice at zero amounts for the next price
                        ' item.
                        Dim dtcopy As DataTable = dtgetprice.Copy '拷贝一份表
                        Dim obj As DataTable = dtsum

                        ' With the full list, each library material gets the amount and unit of
                        ' the summed row with the same Name; unmatched materials stay at 0, and
                        ' when names repeat the last match wins.
                        If Not usedMainMaterial Then
                            Dim i0, j0 As Integer
                            For i0 = 0 To dtcopy.Rows.Count - 1
                                For j0 = 0 To dtsum.Rows.Count - 1
                                    If dtsum.Rows(j0).Item("Name") = dtcopy.Rows(i0).Item("Name") Then
                                        dtcopy.Rows(i0).Item("Amount") = dtsum.Rows(j0).Item("Amount")
                                        dtcopy.Rows(i0).Item("unit") = dtsum.Rows(j0).Item("unit")
                                    End If
                                Next
                            Next
                            obj = dtcopy
                        End If

                        iSplitNum = 0
                        For s = 0 To obj.Rows.Count - 1
                            Dim m_strMemo As String
                            m_strMemo = obj.Rows(s).Item("Memo") & ""

                            ' Removes the bracketed markers "[01]" through "[15]" from the memo
                            ' text.
                            m_strMemo = m_strMemo.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                            obj.Rows(s).Item("Memo") = m_strMemo

                            ' Without sums, price and total are zeroed, so only name, unit and
                            ' amount carry values.
                            If Not NeedSum Then
                                obj.Rows(s).Item("price") = 0
                                obj.Rows(s).Item("total") = 0
                            End If

                            InsertCopy(cell, curSheet, PrNum, RowBegin, RowDtCount, RowBottonCount, RowHeadCount, ColCount, False)

                            ' The first list row clears grid-line kinds 2, 3 and 5, and later rows
                            ' clear kind 0, so the list starts below a visible separator.
                            If s > 0 Then
                                cell.ClearGridLine(1, RowBegin, cell.GetCols(0), RowBegin, 0)
                            Else
                                cell.ClearGridLine(1, RowBegin, cell.GetCols(0), RowBegin, 2)
                                cell.ClearGridLine(1, RowBegin, cell.GetCols(0), RowBegin, 3)
                                cell.ClearGridLine(1, RowBegin, cell.GetCols(0), RowBegin, 5)
                            End If

                            If s = 0 Then
                                ' These writes target sheet 0, not curSheet. Column 2 holds the
                                ' name, column 4 the unit and column 5 the amount.
                                cell.SetCellString(1, RowBegin, 0, "主材耗量：")
                            End If
                            cell.SetCellString(2, RowBegin, 0, CStr(obj.Rows(s).Item("Name")) & "")
                            cell.SetCellString(4, RowBegin, 0, CStr(obj.Rows(s).Item("unit")) & "")
                            cell.SetCellAlign(4, RowBegin, 0, 33)
                            cell.SetCellString(5, RowBegin, 0, CStr(obj.Rows(s).Item("Amount")) & "")

                            iSplitNum = iSplitNum + 1
                            RowBegin = RowBegin + 1
                        Next


                        ' The unused body rows up to the bottom area are merged across all columns
                        ' and stripped of grid lines, so the block's remainder prints blank.
                        For m_iNum = RowBegin To PrNum * RowDtCount + RowBottonCount + RowHeadCount - 1
                            cell.MergeCells(1, m_iNum, cell.GetCols(0), m_iNum)
                            cell.ClearGridLine(1, m_iNum, cell.GetCols(0), m_iNum, 0)
                        Next

                        ' Draws a line on the row just above the first body row of the current
                        ' block.
                        cell.DrawGridLine(1, PrNum * RowDtCount + RowHeadCount - 1, cell.GetCols(0), PrNum * RowDtCount + RowHeadCount - 1, 5, 2, -1)
                        RowBegin = RowBegin + 1

                    End If

                Next


' The cancel jump lands here, so rows written so far are kept and the page setup below still runs.
Ebreak:

            End With
        Catch ex As Exception
            ' row is Nothing only when the failure happens before the first loop pass; otherwise
            ' the message names the item being processed.
            If row Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & row("code") & "  " & row("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
        End Try

        Dim pageSetStr As New SetPage
        ' The page setup receives the number of appended blocks and the block height.
        pageSetStr.setP(cell, PrNum, RowDtCount)

        ' Rows 1 to RowDtCount hold the template block used as the copy source; they are removed
        ' only when at least one block was appended.
        If PrNum > 0 Then
            cell.DeleteRow(1, RowDtCount, 0)
        End If
        Dim Result As Boolean = True
        fm.Close()
        fm = Nothing

        Return Result
    End Function

    '是否需要重写报表格式
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    '重写报表格式
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As String
        Dim Changearray() As String
        Dim Result As Boolean
        Try
            '0,"纯消耗定额在有市场价时是否报系量行=1或者0量行,含量=1或不含量=0用量行,主材库文件发生改变的主材标记为 文件中标然价行底纹处理,前(相同)后(不同)分类人材机量行在定额间的栏目划线分离@清单量@清单价"
            '1,0"0,1,1,,1,1,1,1"
            '1,1"0,1,1,,1,1,1,1"
            strOption = LoadOption()
        Catch ex As Exception
        End Try

        Dim ChangeFrm As New frmReportProjPrice
        With ChangeFrm
            ' A missing or short option string leaves the dialog at its defaults; a parsing
            ' failure stops filling at the failing field.
            If Not strOption Is Nothing Then
                Try
                    'B341-1,"系,量=人/材/机调整=1或取消=0系数含量,主材库文件发生改变的主材标记为 文件中标然价行底纹处理,前(相同)后(不同)分类人材机量行在定额间的栏目划线分离@清单量@清单价"

                    Changearray = strOption.Split("@")

                    If Changearray(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If Changearray(1) = "1" Then

                        .CheckBoxGlj.Checked = True
                    End If

                    ' Only 10 to 50 select a radio button, and only 50 restores the custom serial
                    ' list from field 3.
                    If Changearray(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf Changearray(2) = "20" Then
                        .btn2.Checked = True

                    ElseIf Changearray(2) = "30" Then
                        .btn3.Checked = True

                    ElseIf Changearray(2) = "40" Then
                        .btn4.Checked = True

                    ElseIf Changearray(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = Changearray(3)

                    End If

                    If Changearray(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If

                    If Changearray(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If Changearray(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If

                    ' Fields 7 and 8 are read only when at least nine fields are present.
                    If Changearray.Length >= 9 Then
                        If Changearray(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If Changearray(8) = "1" Then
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
            Dim NeedSum As Boolean
            Dim usedOtherRowEven As Boolean = False '数量和总价不相同的行显示为红色
            Dim str As String
            Dim strd() As String
            str = GeteOptionAddPar()
            strd = Split(str, "%@*")
            Dim stradd As String = ""
            Dim usedMainMaterial As Boolean = True
            Dim LastSum As Boolean
            ' Unlike WriteWorkSheet, this path always shows the main-material dialog and prefills
            ' it when five saved fields exist.
            If strd.Length < 5 Then
                Dim frms As New frmPriceZCSetup
                With frms

                    .ShowDialog()
                    mainMaterialMemo = .TextBox1.Text
                    NeedSum = .CheckBox1.Checked
                    usedOtherRowEven = .CkbOtherRow.Checked
                    usedMainMaterial = .CkbOnlyUsed.Checked
                    LastSum = .CheckMemo.Checked
                End With
                frms.Close()


            Else
                mainMaterialMemo = strd(0)
                If strd(1) = "1" Then
                    NeedSum = True
                Else
                    NeedSum = False
                End If
                If strd(2) = "1" Then
                    usedOtherRowEven = True
                Else
                    usedOtherRowEven = False
                End If
                If strd(3) = "1" Then
                    usedMainMaterial = True
                Else
                    usedMainMaterial = False
                End If
                If strd(4) = "1" Then
                    LastSum = True
                Else
                    LastSum = False
                End If
                Dim frms As New frmPriceZCSetup
                With frms
                    .TextBox1.Text = mainMaterialMemo
                    .CheckBox1.Checked = NeedSum
                    .CkbOtherRow.Checked = usedOtherRowEven
                    .CkbOnlyUsed.Checked = usedMainMaterial
                    .CheckMemo.Checked = LastSum
                    .ShowDialog()

                    mainMaterialMemo = .TextBox1.Text
                    NeedSum = .CheckBox1.Checked
                    usedOtherRowEven = .CkbOtherRow.Checked
                    usedMainMaterial = .CkbOnlyUsed.Checked
                    LastSum = .CheckMemo.Checked
                End With
                frms.Close()
            End If
            ' Uses the same field order as WriteWorkSheet, so both readers parse the saved string
            ' the same way.
            stradd = mainMaterialMemo
            If NeedSum Then
                stradd = stradd & "%@*" & "1"
            Else
                stradd = stradd & "%@*" & "0"
            End If
            If usedOtherRowEven Then
                stradd = stradd & "%@*" & "1"
            Else
                stradd = stradd & "%@*" & "0"
            End If
            If usedMainMaterial Then
                stradd = stradd & "%@*" & "1"
            Else
                stradd = stradd & "%@*" & "0"
            End If
            If LastSum Then
                stradd = stradd & "%@*" & "1"
            Else
                stradd = stradd & "%@*" & "0"
            End If
            SaveOptionAddPar(stradd)
            ' A Nothing or unchanged .st leaves the main options unsaved and returns False.
            If Not .st Is Nothing AndAlso Not .st.Equals(strOption) Then
                SaveOption(.st)
                Return True
            End If
        End With
        Return Result
    End Function

    '在指定的页指定的几行数据
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                ' newPrice copies the template block at the top, so a new item starts clean;
                ' otherwise the current block is copied, so a continuation page repeats the item's
                ' filled head and bottom.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then '插入预留行和 跳页
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount) '如果无先行数，就复制一组格套
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Dim rowheight As Integer
                    Try
                        ' Inserting at the current row count appends at the end of the sheet; an
                        ' insert failure is ignored and the paste still runs.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception  '先解决空行数时 不复制
                        '应该无实际行
                    End Try

                    ' The page break on the first new row puts each block on its own printed page.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    ' Clears the new block's body so the copied detail rows do not repeat.
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                    rowheight = .GetRowHeight(0, curRow, curSheet)

                    ' Every body row takes the first body row's height, and each cell is unmerged,
                    ' so the body rows are uniform before detail rows fill them.
                    For r As Integer = curRow To curRow + RowTextCount - 1 '解决有合并单元格高度不同的问题
                        .SetRowHeight(0, rowheight, r, curSheet)
                        For c As Integer = 1 To .GetCols(curSheet)
                            .UnmergeCells(c, r, c, r)
                        Next
                    Next

                End If
            End With
        Catch ex As Exception
        End Try
    End Function


    '填写头和底部表头和底部，根据
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.[Module].ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim r, c As Integer
            Dim str, s As String
            Dim sql As String
            Dim dt As DataTable
            With cell
                For r = RowHeadBegin To RowBottonEnd
                    ' Reassigning the loop variable makes the next row processed RowBottonBegin,
                    ' so the body rows in between are never scanned.
                    If r = RowHeadEnd + 1 Then
                        r = RowBottonBegin
                    End If
                    For c = 1 To .GetCols(curSheet) - 1


                        '读取数据值(计算过程的代码字符串)
                        str = .GetCellString(c, r, curSheet) & ""
                        s = str

                        If InStr(str, "{") > 0 And InStr(str, "}") > 0 And InStr(str, "{") < InStr(str, "}") Then
                            Dim methodName As String

                            ' InStr is 1-based and Substring is 0-based: in "x{ab}", "{" is at 2
                            ' and "}" at 5, giving Substring(1, 4), which is "{ab}".
                            methodName = str.Substring(InStr(str, "{") - 1, InStr(str, "}") - InStr(str, "{") + 1)

                            If methodName.ToUpper = "{deunit}".ToUpper Then 'changed 2009-12-17
                                ' The token is replaced by the value of the row column named
                                ' inside the braces, "deunit".
                                str = Replace(str, methodName, dtRow(methodName.Substring(1, methodName.Length - 2)))
                            ElseIf methodName.ToUpper = "{DECODE}" Then
                                ' Lists the ration codes linked to this price item through
                                ' ProjPriceAndRation.
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where " & _
                                        "  a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim strRet As String = ""
                                For Each r0 As DataRow In dt.Rows
                                    Dim str0 As String
                                    str0 = Trim(r0(0))
                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters: "AB123" becomes "123", "A1-2" becomes
                                    ' "1-2", and "AB" is kept.
                                    If str0.Length > 2 AndAlso (Left(str0, 1) <> "0" And Left(str0, 1) <> "1" And Left(str0, 1) <> "2" And Left(str0, 1) <> "3" And Left(str0, 1) <> "4" And Left(str0, 1) <> "5" And Left(str0, 1) <> "6" And Left(str0, 1) <> "7" And Left(str0, 1) <> "8" And Left(str0, 1) <> "9") Then
                                        str0 = Right(str0, str0.Length - 1)

                                        If Left(str0, 1) <> "0" And Left(str0, 1) <> "1" And Left(str0, 1) <> "2" And Left(str0, 1) <> "3" And Left(str0, 1) <> "4" And Left(str0, 1) <> "5" And Left(str0, 1) <> "6" And Left(str0, 1) <> "7" And Left(str0, 1) <> "8" And Left(str0, 1) <> "9" Then
                                            str0 = Right(str0, str0.Length - 1)
                                        End If
                                    End If
                                    strRet = strRet & "," & str0

                                Next
                                ' Each code is added with a leading comma, so the first comma is
                                ' dropped; "123" and "1-2" give "123,1-2".
                                If strRet.Length > 0 Then strRet = Right(strRet, strRet.Length - 1)
                                str = Replace(str, methodName, strRet)
                            ElseIf methodName = "{DECODEANDNUM}" Then
                                '带数量
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where " & _
                                        "  a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dtnum As DataTable
                                dtnum = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim strRetNum As String = ""

                                For Each r0 As DataRow In dtnum.Rows
                                    Dim str0 As String
                                    str0 = Trim(r0(0))
                                    If str0.Length > 2 AndAlso (Left(str0, 1) <> "0" And Left(str0, 1) <> "1" And Left(str0, 1) <> "2" And Left(str0, 1) <> "3" And Left(str0, 1) <> "4" And Left(str0, 1) <> "5" And Left(str0, 1) <> "6" And Left(str0, 1) <> "7" And Left(str0, 1) <> "8" And Left(str0, 1) <> "9") Then
                                        str0 = Right(str0, str0.Length - 1)

                                        If Left(str0, 1) <> "0" And Left(str0, 1) <> "1" And Left(str0, 1) <> "2" And Left(str0, 1) <> "3" And Left(str0, 1) <> "4" And Left(str0, 1) <> "5" And Left(str0, 1) <> "6" And Left(str0, 1) <> "7" And Left(str0, 1) <> "8" And Left(str0, 1) <> "9" Then
                                            str0 = Right(str0, str0.Length - 1)
                                        End If
                                    End If
                                    ' Each entry also carries the Val of the amount: code "123"
                                    ' with amount "2.5" gives "123*2.5", and an empty amount gives
                                    ' "*0".
                                    strRetNum = strRetNum & "," & str0 & "*" & Val(Trim(r0(1) & ""))

                                Next
                                If strRetNum.Length > 0 Then strRetNum = Right(strRetNum, strRetNum.Length - 1)
                                str = Replace(str, methodName, strRetNum)
                            End If
                        End If

                        ' A cell is rewritten only when a token was replaced; cells without a
                        ' handled token are not touched.
                        If s <> str Then
                            .SetCellString(c, r, curSheet, str)
                        End If

                    Next
                Next

            End With


        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Needs the instance because it uses _item and dtMemo. Each strFiled entry holds a field name
    ''' with one leading and one trailing character, so "[price]" reads column "price"; entries of
    ''' two characters or fewer leave that cell empty. A failure on one column, such as a missing
    ''' field, skips only that column.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        '将一行数据dtrow写到(行，列数) 指定的行柱中
        Try
            With cell
                Dim str As String = ""
                Dim decNum As Decimal
                Dim c As Integer
                Dim strvalue As String

                For c = 1 To ColCount
                    Try

                        If strFiled(c).Length > 2 Then
                            str = strFiled(c).Substring(1, strFiled(c).Length - 2)
                            ' The memo column is looked up by price ID and material name, and the
                            ' first match is written; single quotes in the name are doubled so the
                            ' filter string stays valid.
                            If str = "memo" Then
                                If dtMemo Is Nothing Then
                                    '主材备注不显示定额编号
                                    Dim sql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, sql).Tables(0)
                                End If
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(c, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If
                            ElseIf DtRow(str) IsNot DBNull.Value Then
                                ' usercode is written as text even when numeric, so a code such as
                                ' "0012" is not turned into a number.
                                If str = "usercode" Then
                                    strvalue = DtRow(str)
                                    .SetCellString(c, curRow, curSheet, strvalue)
                                ElseIf IsNumeric(DtRow(str)) Then '需要用取模型来确定小数点位数
                                    ' Numeric values go through Decimal and are written as
                                    ' doubles, so a zero becomes a blank cell, not "0".
                                    decNum = DtRow(str)
                                    If decNum <> 0 Then
                                        '计算结果为0就不显示，保证折中不显示清单工程量为0的主材行
                                        .SetCellDouble(c, curRow, curSheet, decNum)
                                    End If
                                Else
                                    strvalue = DtRow(str)
                                    .SetCellString(c, curRow, curSheet, strvalue)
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
