' Builds the bid-list report of machine hourly and shift costs for machines the bidder supplies,
' in a cell-sheet control, and persists the single display option that controls it. WriteWorkSheet
' gathers three inputs: priced machine rows, fee-item column definitions from a stored procedure,
' and per-machine fee details from a resource-held query. It inserts a pair of sheet columns per
' fee item, fills first-class and second-class fee cells with their subtotals, then hides one
' column of each pair. The option must exist before filling, so WriteWorkSheet runs
' SetReportFormat's dialog first when none is saved.
Option Strict Off
Option Explicit On
Imports WaterCost.Report

Public Class ReportMachineNotByMaster001
    Inherits ReportBase
    Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-15-1、投标人自备施工机械台时(班)费汇总表(格式1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "清单计价_投标人自备施工机械台时(班)费汇总表(1).cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim RecordSql As String
        Dim RecordSource As DataTable
        Dim RecSrc0 As DataTable
        Dim NeedPthirdFee As Boolean
        Dim pb As frmReportPB
        Dim regular As Integer
        Dim showAllFee As Boolean = False
        Dim isSucceed As Boolean
        Dim i As Integer
        Dim BodyBeginCol As Integer
        Dim ColumnNum As Integer
        Dim VCount As Integer
        Dim CurRow As Integer
        Dim CurCol As Integer
        Dim ColNumber() As String
        Dim TableCols As Integer
        Dim TableRows As Integer
        Dim HeadRowNum As Integer
        Dim BottomRowNum As Integer

        Dim BoligNo As Integer

        Dim CodeString As String
        Dim GlRecordSrc As DataSet
        Dim thirdNeedShow As Boolean
        Dim total As Integer
        '
        Dim limitValue As Double
        Dim limitSelected As Boolean
        Dim ItemCode As String
        Dim type1NotLimitTotal As Double
        Dim TempTotal As Double
        Dim Tempamount As Double

        Dim i1 As Integer
        Dim NewGrid() As Integer
        Dim j As Integer
        Dim r As Integer
        Dim SheecCol As Integer
        Dim DivNo As Integer

        Dim ErrInfo As Exception

        Dim rd As DataRow
        Dim colindex As Integer

        Dim sortValue As Integer
        Dim JGfirstDu As Integer
        Dim J3FeeIdx As Integer
        Dim machineCodeList As ArrayList '招标人收取的折旧费的机械的机械编码
        Dim machineCodeListDataset As DataTable

        regular = 1

        Dim selected As Object
        ' A missing option is created by showing the format dialog, then reloaded so the hide
        ' rules below have a value.
        selected = LoadOption()
        If selected Is Nothing Then
            SetReportFormat()
            selected = LoadOption()
        End If
        showAllFee = CType(selected, ReportOption.MachineListDetail).Option1

        pb = New frmReportPB()
        pb.Show()
        Try
        ' Selects machines referenced by ration details (teamless, or team rows with calstate 1,
        ' never symbol 4) or by semi-ration details. It excludes percent and yuan units and any
        ' memo carrying the tender-supplied marker.
        RecordSql = "select * from dbo.PriceMachine " & _
        vbTab & "where " & _
 " (machinecode in(select distinct gljcode from dbo.ProjRationDetail  where " & _
 " (   team=''  or  ( team<>''    and calstate=1 ) )" & _
 " and symbol<>4   " & _
 ") or " & _
 vbTab & "machinecode in(select distinct gljcode" & _
 " from dbo.ProjSemiRationDetail)   )  and unit not in('%','元')" & _
 " and memo not like '%{招标人提供机械}%'" '投标人自备机械不显示所有包含定率金额的

        RecordSource = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, RecordSql).Tables(0)

        ' Returns one row per fee item with code, name and sort. The first-class items are located
        ' from sort 10, so the code expects those rows to come first.
        RecordSql = "exec PR_Report_PriceMachineSelectDistinctDetail " & CStr(regular)
        RecSrc0 = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, RecordSql).Tables(0)

        ' One nonzero PthirdFee on any machine is enough to add the third-class column for the
        ' whole report.
        NeedPthirdFee = False
        For i = 0 To RecordSource.Rows.Count - 1
            If CDec(RecordSource.Rows(i)("PthirdFee")) <> 0 Then
                NeedPthirdFee = True
                Exit For
            End If
        Next


        If NeedPthirdFee Then

            Dim RowValue0 As DataRow
            ' The synthetic J3fee row is appended at the end of the table whatever its sort value,
            ' so it always becomes the last fee column pair.
            RowValue0 = RecSrc0.NewRow()
            RowValue0("code") = "J3fee"
            RowValue0("Name") = "三类费用"
            RowValue0("price") = 1
            RowValue0("unit") = "元"
            RowValue0("sort") = 40 ' 三类费用排在最后
            RecSrc0.Rows.Add(RowValue0)
        End If

            With cell
                '定义一些相关的参数
                SheecCol = beginSheetIndex
                DivNo = 1
                Call .PrintGetBottomTitle(BottomRowNum, HeadRowNum)
                '定义相关参数
                Call .SetCurSheet(0) '这里是第一页，必须按顺序设置，而不能设置当前页，模板
                Call ReportCommon.ReportGetTableProperty(cell, SheecCol, TableRows, TableCols, ColumnNum, BodyBeginCol, ColNumber, NewGrid, True)
                ' r is still 0 here, so the range passed is rows 1 to TableRows and columns
                ' BodyBeginCol to BodyBeginCol+TableCols.
                Call ReportCommon.ReportFillHeadBotton(_item, cell, SheecCol, Nothing, r * TableRows + 1, r * TableRows + BodyBeginCol, r * TableRows + BodyBeginCol + TableCols, (r + 1) * TableRows)


                ' 设置相关列的标题
                JGfirstDu = 0
                J3FeeIdx = 0
                ' JGfirstDu is the index of the first non-first-class item. If every row has sort
                ' 10 or the table is empty it stays 0, and all items are then treated as second
                ' class. Example: sorts 10,10,20,20,40 give JGfirstDu 2.
                For i = 0 To RecSrc0.Rows.Count - 1
                    sortValue = RecSrc0.Rows(i)("sort")
                    If sortValue <> 10 Then '10表示第一类费用
                        JGfirstDu = i
                        Exit For
                    End If
                Next

                ' J3FeeIdx is the first row with sort 40 or more; with the same example it is 4.
                ' It only takes effect when a machine has a third-class fee.
                For i = 0 To RecSrc0.Rows.Count - 1
                    sortValue = RecSrc0.Rows(i)("sort")
                    If sortValue >= 40 Then '40表示三类费用
                        J3FeeIdx = i
                        Exit For
                    End If
                Next


                ' *** 在列头中插入各费用项的列 ****
                .InsertCol(7, RecSrc0.Rows.Count * 2, 0)
                ColumnNum = 7 + RecSrc0.Rows.Count * 2 + 1 + 2 '当前汇总表的列数（含金额的两列）

                ' Item j uses columns 2j+6 and 2j+7 when first class, or 2j+7 and 2j+8 when second
                ' class. With five items and JGfirstDu 2, first-class cells land in 6 and 8, their
                ' subtotal in 10, second-class pairs in 11–16 and their subtotal in 17. Limit
                ' price goes in 18 and price in 19 (ColumnNum 20).
                For i = 0 To RecSrc0.Rows.Count - 1
                    If i < JGfirstDu Then '一类费用
                        .SetCellString(i * 2 + 6, BodyBeginCol - 1, 0, RecSrc0.Rows(i)("name"))
                    Else '二类费用
                        .SetCellString(i * 2 + 6 + 1, BodyBeginCol - 1, 0, RecSrc0.Rows(i)("name"))
                        .SetCellString(i * 2 + 6 + 2, BodyBeginCol - 1, 0, RecSrc0.Rows(i)("name"))
                    End If
                Next
                ' *** 合并行列的定义，主要是小计和一，二类费用合并
                .SetCellString(JGfirstDu * 2 + 6, BodyBeginCol - 1, 0, "小计") '一类费用小计
                .SetCellString(RecSrc0.Rows.Count * 2 + 6 + 1, BodyBeginCol - 1, 0, "小计") '二类费用小计
                .SetCellString(6, BodyBeginCol - 2, 0, "一类费用")
                .SetCellString(JGfirstDu * 2 + 6 + 1, BodyBeginCol - 2, 0, "二类费用")
                ' 一类费用合并到一类费用小计
                .MergeCells(6, BodyBeginCol - 2, JGfirstDu * 2 + 6, BodyBeginCol - 2)
                ' 二类费用单独设置，不再和单价费用合并
                .MergeCells(JGfirstDu * 2 + 6 + 1, BodyBeginCol - 2, RecSrc0.Rows.Count * 2 + 6 + 1, BodyBeginCol - 2) ' 二类费用合并单元格
                .ClearArea(1, BodyBeginCol, 1, BodyBeginCol + TableCols, 0, 1)


                CurRow = 1
                VCount = 1

                ' Runs before any body row is written, using the record count and table size
                ' worked out above.
                Call ReportCommon.ReportCopySameSheet(cell, SheecCol, RecordSource, TableRows, TableCols, ColumnNum, VCount)
                pb.setPB(RecordSource.Rows.Count, 0, ReportName)
                BoligNo = BodyBeginCol
                total = 0
                colindex = -1

                machineCodeList = New ArrayList
                machineCodeListDataset = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "SELECT machinecode from PriceMachine where memo like '%{招标人收取的折旧费}%'").Tables(0)
                For i = 0 To machineCodeListDataset.Rows.Count - 1
                    machineCodeList.Add(machineCodeListDataset.Rows(i)("machinecode"))
                Next


                ' One pass per machine writes one body row at BoligNo. A cancel from the progress
                ' form leaves the rows already written, and the method still reports success.
                For Each rd In RecordSource.Rows
                    If pb.PBAdd(1) Then Exit For '退出操作
                    total = total + 1
                    ItemCode = rd("MachineCode")
                    thirdNeedShow = False
                    If CDbl(rd("PthirdFee")) <> 0 Then
                        thirdNeedShow = True
                    End If

                    ' One detail query per machine, built by inserting the machine code into the
                    ' resource template. Its first table is filtered by fee code in the inner
                    ' loop.
                    CodeString = String.Format(Resource.Items("Report_MachineDetail"), ItemCode)
                    GlRecordSrc = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, CodeString)


                    ' When the template's first column marker is "[1]" a running sequence number
                    ' is written; otherwise the machine code minus its first character.
                    If ColNumber(1) & "" = "[1]" Then
                        .SetCellString(1, BoligNo, 0, total.ToString())
                    Else
                        .SetCellString(1, _
                                   BoligNo, 0, Right(CType(rd("machinecode"), String), Len(rd("machinecode")) - 1))
                    End If
                    .SetCellString(2, BoligNo, 0, CType(rd("GGName"), String))
                    .SetCellString(3, BoligNo, 0, CType(rd("GGNumberName"), String))
                    .SetCellString(4, BoligNo, 0, CType(rd("unit"), String))
                    ' Format yields two-decimal text, which Option Strict Off converts back to
                    ' Double for SetCellDouble, so the cell holds the rounded value.
                    .SetCellDouble(ColumnNum - 1, BoligNo, 0, Format(rd("price"), ".00"))

                    .SetCellDouble(ColumnNum - 2, BoligNo, 0, Format(rd("LimitPrice"), ".00"))

                    type1NotLimitTotal = 0 '一类费用合计
                    limitValue = 0 '二类费用合计
                    limitSelected = False

                    For j = 0 To RecSrc0.Rows.Count - 1
                        ItemCode = RecSrc0.Rows(j).Item("code")


                        ' The J3fee pair gets ThreeTotol in both columns and adds it to the
                        ' second-class subtotal. Any detail matched at or after J3FeeIdx is zeroed
                        ' below so it is not counted twice.
                        If thirdNeedShow Then

                            If ItemCode = "J3fee" Then
                                .SetCellDouble(j * 2 + 6 + 1, BoligNo, 0, Format(rd("ThreeTotol"), "0.00"))
                                .SetCellDouble(j * 2 + 6 + 2, BoligNo, 0, Format(rd("ThreeTotol"), "0.00"))
                                limitValue = limitValue + rd("ThreeTotol")

                            End If
                        End If

                        ' ItemCode now holds the fee code, not the machine code. Only a single
                        ' match is used; zero or several matches leave that item's cells empty and
                        ' add nothing to the subtotals.
                        GlRecordSrc.Tables(0).DefaultView.RowFilter = "detailCode = '" + ItemCode + "'"

                        If GlRecordSrc.Tables(0).DefaultView.Count = 1 Then
                            TempTotal = GlRecordSrc.Tables(0).DefaultView(0)("total")
                            Tempamount = GlRecordSrc.Tables(0).DefaultView(0)("amount")
                            If j >= JGfirstDu Then '二类费用部分

                                If thirdNeedShow AndAlso j >= J3FeeIdx Then
                                    TempTotal = 0
                                    Tempamount = 0
                                End If
                                ' The total cell is written only when positive, but the amount
                                ' cell is always written. The subtotal adds TempTotal even when it
                                ' is zero or negative.
                                If TempTotal > 0 Then
                                    .SetCellDouble(j * 2 + 6 + 1, BoligNo, 0, Format(TempTotal, "0.00"))
                                End If
                                .SetCellDouble(j * 2 + 6 + 2, BoligNo, 0, Format(Tempamount, "0.00"))
                                limitValue = limitValue + TempTotal
                            Else
                                If TempTotal > 0 Then
                                    .SetCellDouble(j * 2 + 6, BoligNo, 0, Format(TempTotal, "0.00")) '一类费用列
                                End If
                                type1NotLimitTotal = type1NotLimitTotal + TempTotal

                            End If
                        End If

                    Next

                    ' 一类费用合计列
                    .SetCellDouble(JGfirstDu * 2 + 6, BoligNo, 0, Format(type1NotLimitTotal, "0.00"))
                    ' 二类费用中 各费用项小计
                    .SetCellDouble(RecSrc0.Rows.Count * 2 + 6 + 1, BoligNo, 0, Format(limitValue, "0.00"))

                    ' Moves BoligNo on to the next body row for the following machine.
                    Call ReportCommon.ReportGetCurRow(CurRow, BoligNo, CurCol, TableRows, TableCols, BodyBeginCol) '刷新行号

                Next
                '隐藏列
                For j = 0 To RecSrc0.Rows.Count - 1
                    If j < JGfirstDu Then
                        .SetColHidden(j * 2 + 6 + 1, j * 2 + 6 + 1)
                    Else
                        If showAllFee Then
                            .SetColHidden(j * 2 + 6 + 1, j * 2 + 6 + 1)
                        Else
                            .SetColHidden(j * 2 + 6 + 2, j * 2 + 6 + 2)
                        End If
                    End If

                Next

                ' The limit-price column stays visible only when the project limits material
                ' prices.
                If Not _item.TheProperty.LimitMaterialPrice Then
                    .SetColHidden(ColumnNum - 2, ColumnNum - 2)
                End If
                ' 按照其他报表格式进行表头表尾行/列设置

                Call ReportCommon.ReportFillHeadAndBootom(_item, cell, SheecCol, RecordSource, TableRows, TableCols, _
                        ColumnNum, VCount, HeadRowNum, BottomRowNum, BodyBeginCol, False)

                '处理打印范围
                .SetTopRow(1)
                ' Blanks column 1 on row i1*TableRows+1 for each printed page count step, starting
                ' from the second page block.
                For i1 = 1 To .PrintGetPages(0)
                    .SetCellString(1, i1 * TableRows + 1, 0, "")
                Next
            End With
            isSucceed = True
        Catch ErrInfo

            ' Any failure while querying or filling is reported in a message box and turns into a
            ' False result. The progress form is closed on both paths.
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "提示信息")
            isSucceed = False
        Finally
        End Try

        pb.Close()
        pb = Nothing

        Return isSucceed
    End Function

    ''' <summary>
    ''' Returning True tells callers this report has a format dialog, namely SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Seeds the dialog with the saved Option1, or False when none is saved, and reads NotShow back
    ''' once it closes. The option is saved and True returned only when nothing was stored or Equals
    ''' reports a change. Any exception is swallowed and gives False, which leaves the saved option
    ''' unchanged.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            Dim selected As Object
            selected = LoadOption()

            Dim frm As New frmMachineListDetail()
            Dim saved As ReportOption.MachineListDetail
            Dim current As Object
            With frm
                If selected Is Nothing Then
                    '默认显示
                    .NotShow = False
                Else
                    '从存储中读取
                    saved = CType(selected, ReportOption.MachineListDetail)
                    .NotShow = saved.Option1
                End If
                .ShowDialog()

                Dim opt As New ReportOption.MachineListDetail()
                opt.Option1 = frm.NotShow
                current = opt
            End With
            If selected Is Nothing OrElse Not selected.Equals(current) Then
                SaveOption(current)
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
End Class
