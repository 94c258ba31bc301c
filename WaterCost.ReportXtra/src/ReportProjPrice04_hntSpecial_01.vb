' Builds a unit-price analysis sheet in a Cell50 spreadsheet control: one page block per bill
' item, with a main-material list under each block. WriteWorkSheet reads two saved strings. The
' first is an option string with fields separated by '@'; the second is an extra-parameter string
' with fields separated by "%@*". It runs the report procedure and, for each price row, clones a
' template page block through InsertCopy. It then fills header and footer placeholders, writes fee
' lines and their resource details through FillCellData, and lists the main materials.
' SetReportFormat shows the two settings dialogs and saves both strings in the layout
' WriteWorkSheet parses. InsertCopy moves the page count and current row by reference, so each row
' write must be preceded by it.
Imports WaterCost.Report
Imports WaterCost.Module
Public Class ReportProjPrice04_hntSpecial_01
    Inherits ReportBase
    ''' <summary>
    ''' Heading text printed above each main-material list. It is the first "%@*" field of the
    ''' extra-parameter string and is written back by SaveOptionAddPar.
    ''' </summary>
    Private mainMaterialMemo As String
    ''' <summary>
    ''' Cache of resource memos for all prices. FillCellData loads it on first need and filters it
    ''' per row. WriteWorkSheet clears it at the start of each run, so every run reloads it once.
    ''' </summary>
    Private dtMemo As DataTable
    ''' <summary>
    ''' The base class keeps the item, whose connection (_item.Connection) every query in this class
    ''' uses.
    ''' </summary>
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B05、表尾增加主材列表(混凝土拌合物特殊格式02)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' The first RowPageCount rows of this template form the page block that InsertCopy
            ' clones for each price and for each overflow page.
            Return "单价分析表(单列主材).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Returns True on both exits: the normal end and the early stop for an item with a negative
    ''' fee sort id. Failures are reported by message box rather than through the return value.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim Page As Boolean
        Dim strText As String = ""
        Dim I As Integer
        Dim strFiled() As String
        ' The template layout values are filled by reference at ReportGetTableProperty: rows per
        ' page block, body rows, columns and header rows. PageCount starts at 0 and only
        ' InsertCopy advances it.
        Dim ColCount, RowHead, RowTextCount, rowCodeOrAll, PageCount As Integer
        ' Custom serial labels split on spaces. They are only filled when the numbering mode is
        ' 50.
        Dim IsCopyRowPageCount() As String
        Dim tableID, RowPageCount As Integer
        ' Decimal digits per template column, passed on to every FillCellData call.
        Dim IntnumDig() As Integer
        Dim curSheet As Integer
        Dim OptionArray() As String
        Dim IsNotShowFeeBase As Integer = 0 '设置不输出取费基础
        Dim isNotOutGlj As Boolean = False '设置不输出组价内容
        Dim IsCopyGljDetail As Integer '浙江版本需要输出清单组价内容
        Dim isOutPutPriceAndTotal As Boolean = True '是否打印单价及合计
        Dim isOutPutAmount As Boolean = False '是否打印工程量
        ' Cleared so the first memo lookup in this run queries the current data again.
        dtMemo = Nothing
        Dim strOption As String = CType(Me.LoadOption, String)
        Try
            ' Option fields are read by position: 0 hides the fee base, 1 suppresses resource
            ' output, 2 is the numbering mode, 3 holds custom labels, 4 is the detail mode, 5
            ' hides price and total, 6 swaps amount. A short array throws and the empty Catch
            ' keeps flags set so far. For example "1@0@20" sets IsNotShowFeeBase=1 and
            ' rowCodeOrAll=20, then field 4 throws, so the rest keep their defaults. A Nothing
            ' option string fails at Split and leaves every default.
            OptionArray = strOption.Split(Chr(64))
            If OptionArray(0) = "1" Then
                IsNotShowFeeBase = 1
            End If
            If OptionArray(1) = "1" Then
                isNotOutGlj = True
            End If
            ' Int converts the numeric text, so "20" gives 20. Non-numeric text throws into the
            ' same empty Catch.
            rowCodeOrAll = Int(OptionArray(2))
            If OptionArray(2) = "50" Then
                IsCopyRowPageCount = OptionArray(3).Split(New Char() {" "})
            End If
            IsCopyGljDetail = Int(OptionArray(4))
            If OptionArray(5) = "1" Then
                isOutPutPriceAndTotal = False
            End If
            If OptionArray(6) = "1" Then
                isOutPutAmount = True
            End If
        Catch ex As Exception

        End Try

        Dim sortIndx As Integer
        ' Batch creation uses sort index 0 with no dialog, and tableID keeps its default 0.
        If Me.ReportIsBatchCreate Then
            sortIndx = 0
        Else
            ' The dialog supplies the sort index (lX) and table id (iD) that are passed to the
            ' report procedure.
            Dim tmpfrm As New frmTableSortSel
            With tmpfrm
                .SQLCON = _item.Connection
                .ShowDialog()
                sortIndx = .lX
                tableID = .iD
            End With
            tmpfrm.Close()
            tmpfrm.Dispose()
        End If
        '生成报表
        Dim SqlText As String
        ' The integers are concatenated into the procedure call. The first result table has one
        ' row per price and can repeat a price id, which the CopyGljDetail check handles.
        SqlText = " exec PR_Report_ProjPrice  " & IsNotShowFeeBase & ", " & sortIndx & "," & tableID & " "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)

        ' Loads every main material. Price takes the limit price unless that is 0. Amount and
        ' total start as decimal zeros and are ordered by Memo. Each price works on its own copy
        ' of this table.
        Dim dtMainMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)
        ' These columns hold the section name and code found for each row, so they travel with the
        ' row passed to the header and footer fill calls.
        dt.Columns.Add(New DataColumn("SortName", GetType(String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(String)))
        ' Progress form. PBAdd returning True means cancel, which jumps to ReportExit.
        Dim frm As New frmReportPB
        frm.Show()
        Dim Rowdigt As Integer = 1 '存储小数点数
        ' Only the first ItemSetup row is used. This line sits before any Try, so an empty table
        ' raises out of the method.
        Dim drItemSetup As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        ' Fee definitions, looked up by tree id below to find each fee line's calculation base.
        Dim dtFetchFee As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        Dim curRow As Integer
        Dim dr As DataRow
        Dim dsFee As DataTable
        Dim dtFee As DataTable
        Try
            With cell
                curSheet = beginSheetIndex
                ' Reads the template layout by reference, including strFiled: the field token per
                ' column, for example "{name}".
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowHead, strFiled, IntnumDig, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, RowHead, RowTextCount, ColCount)
                ' The progress range equals the number of price rows, and each loop pass advances
                ' it by one.
                frm.setPB(dt.Rows.Count, 0, ReportName)
                ' Price ids already printed, used to skip repeats while the fee base is shown.
                Dim CopyGljDetail As New ArrayList
                Dim isNextPrice As Boolean = True
                mainMaterialMemo = ""
                Dim isOutPutMainMaterialJustUsed As Boolean = True
                Dim isOutRowNumber As Boolean = False
                ' The extra parameters are five "%@*" fields: heading text, print price and total,
                ' number the rows, only used materials, memo column.
                Dim strTmp As String = Me.GeteOptionAddPar
                Dim strSplit As String = "%@*"
                Dim txtAddPar() As String = Split(strTmp, strSplit)
                Dim isOutPutMaterialPrice As Boolean
                Dim isOutBiaoZhu As Boolean
                ' Fewer than five fields (for example an empty saved string, which splits into one
                ' element) opens the dialog and saves its answers. Otherwise the saved fields are
                ' used as they are.
                If txtAddPar.Length < 5 Then
                    Dim SetPar As String = ""
                    Dim frmprice As New frmPriceZCSetup
                    With frmprice
                        .ShowDialog()
                        mainMaterialMemo = .TextBox1.Text
                        isOutPutMaterialPrice = .CheckBox1.Checked
                        isOutRowNumber = .CkbOtherRow.Checked
                        isOutPutMainMaterialJustUsed = .CkbOnlyUsed.Checked
                        isOutBiaoZhu = .CheckMemo.Checked
                    End With
                    frmprice.Close()
                    frmprice.Dispose()
                    ' Built in the same field order that the Else branch parses, so the next run
                    ' reads it back.
                    SetPar = mainMaterialMemo    '主材议价显示在表头的文字
                    If isOutPutMaterialPrice Then
                        SetPar = SetPar & strSplit & "1"
                    Else
                        SetPar = SetPar & strSplit & "0"
                    End If
                    If isOutRowNumber Then
                        SetPar = SetPar & strSplit & "1"
                    Else
                        SetPar = SetPar & strSplit & "0"
                    End If
                    If isOutPutMainMaterialJustUsed Then
                        SetPar = SetPar & strSplit & "1"
                    Else
                        SetPar = SetPar & strSplit & "0"
                    End If
                    If isOutBiaoZhu Then
                        SetPar = SetPar & strSplit & "1"
                    Else
                        SetPar = SetPar & strSplit & "0"
                    End If
                    Me.SaveOptionAddPar(SetPar)
                Else
                    ' Any field value other than "1", including an empty one, reads as False.
                    mainMaterialMemo = txtAddPar(0)
                    If Not txtAddPar(1) = "1" Then
                        isOutPutMaterialPrice = False
                    Else
                        isOutPutMaterialPrice = True
                    End If
                    If Not txtAddPar(2) = "1" Then
                        isOutRowNumber = False
                    Else
                        isOutRowNumber = True
                    End If
                    If Not txtAddPar(3) = "1" Then
                        isOutPutMainMaterialJustUsed = False
                    Else
                        isOutPutMainMaterialJustUsed = True
                    End If
                    If Not txtAddPar(4) = "1" Then
                        isOutBiaoZhu = False
                    Else
                        isOutBiaoZhu = True
                    End If
                End If
                ' One pass per price row from the procedure. Only rows with isNextPrice produce a
                ' page block.
                For Each dr In dt.Rows
                    If frm.PBAdd(1) Then
                        GoTo ReportExit
                    End If

                    Dim priceID As Integer = CType(dr("priceid"), Integer)
                    ' While the fee base is shown, a repeated price id prints once. For ids 5, 5,
                    ' 7, blocks are made for 5 and 7 only. With the fee base hidden, every row
                    ' prints.
                    If IsNotShowFeeBase = 0 Then
                        If CopyGljDetail.Contains(priceID) Then
                            isNextPrice = False
                        Else
                            CopyGljDetail.Add(priceID)
                            isNextPrice = True
                        End If
                    Else
                        isNextPrice = True
                    End If

                    Dim sectionName As String = ""
                    Dim sectionCode As String = ""
                    '获取分部 名称
                    Dim objSort As Object = dr("SortID")
                    ' Finds the section record for this row's SortID, linked to the price through
                    ' ProjTable. SortID is concatenated raw, so a DBNull produces incomplete SQL
                    ' that fails into the outer handler.
                    Dim sqlText1 As String = String.Format(("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C " & " where C.PriceID=A.PriceID and C.SortID=B.SortID  " & " and A.PriceID={0} and b.sortid=") & objSort & "  order by B.sortid ", priceID)

                    Dim dtSortName As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlText1).Tables(0)
                    ' With no matching section, empty strings are stored in the row.
                    If dtSortName.Rows.Count = 1 Then
                        sectionName = CType(dtSortName.Rows(0)("SortName"), String)
                        sectionCode = CType(dtSortName.Rows(0)("SortCode"), String)
                    End If
                    dr("SortName") = sectionName
                    dr("SortCode") = sectionCode

                    If isNextPrice Then '设置不重复输出单价组成
                        Dim iRowCount As Integer = 0
                        ' A negative fee sort id stops the whole report after a warning. It
                        ' returns before page numbering and before the template block is deleted.
                        Dim FeeSortid As Integer = dr("FeesortId")
                        If FeeSortid < 0 Then
                            MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frm.Close()
                            frm = Nothing
                            Return True
                        End If
                        ' GetReportPriceFee fills dsFee with the fee lines and dtFee with their
                        ' resource details, both by reference.
                        Dim PrjFee As ProjFee = ProjFee.GetProjFee(_item.Connection, FeeSortid)
                        PrjFee.GetReportPriceFee(priceID, dsFee, dtFee, Nothing) '返回一个定额组成的DataSet和一个取费的数据集
                        '扩展表
                        dsFee.Columns.Add(New DataColumn("memo", GetType(String)))
                        '进行列表赋值
                        ReportCommon.InsertCopy(cell, curSheet, PageCount, -1, RowPageCount, RowTextCount, RowHead, ColCount, True)
                        ' The four row arguments are header start, header end, footer start and
                        ' block end of the current block. With RowPageCount=40, RowHead=6,
                        ' RowTextCount=30 and PageCount=2 they are 81, 86, 116 and 120.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, dr, PageCount * RowPageCount + 1, PageCount * RowPageCount + RowHead, PageCount * RowPageCount + RowHead + RowTextCount, (PageCount + 1) * RowPageCount, CBool(IsNotShowFeeBase))
                        '判断是否插入主材
                        ReportFillHeadBottonOther(_item, cell, curSheet, dr, PageCount * RowPageCount + 1, PageCount * RowPageCount + RowHead, PageCount * RowPageCount + RowHead + RowTextCount, (PageCount + 1) * RowPageCount)
                        '下面开始赋值
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, dr, PageCount * RowPageCount + 1, PageCount * RowPageCount + RowHead, PageCount * RowPageCount + RowHead + RowTextCount, (PageCount + 1) * RowPageCount, drItemSetup)

                        ' First body row of the current block. The body area is cleared so
                        ' template sample text does not remain under the filled rows.
                        curRow = (PageCount * RowPageCount + RowHead)
                        .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                        Dim itmp As Integer
                        Dim indexCostItem As Integer = -1
                        Dim icurrow As Object
                        ' Finds the fee row whose calculation base is the price-difference marker.
                        ' The last match wins, and with no match the index stays -1. A fee row
                        ' whose tree id is missing from ItemFetchFee makes DefaultView(0) throw,
                        ' which ends the report through the outer handler.
                        For itmp = 0 To dsFee.Rows.Count - 1
                            ' Column 0 of each fee line is taken as its tree id in ItemFetchFee.
                            dtFetchFee.DefaultView.RowFilter = "treeid=" & dsFee.Rows(itmp).Item(0)
                            If dtFetchFee.DefaultView(0).Item("calbase") = "{价差}" Then
                                indexCostItem = itmp
                            End If
                        Next
                        ' Selects materials of this price whose memo carries the braced tag in the
                        ' LIKE clause. Total is the negated product: amount 1.2 at limit price 300
                        ' gives -360.
                        SqlText = "select A.amount,A.limitPrice,-1 *A.amount*A.limitPrice as total from  dbo.ProjPriceDetail A,dbo.PriceMaterial  B where B.memo like'%{混凝土}%' and PriceID={0} and A.gljcode=B.materialcode "
                        SqlText = SqlText.Replace("{0}", priceID)
                        Dim dtCost As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)
                        ' Only the first matching material row is copied into the marked fee line,
                        ' and only when such a fee line was found. Assignment errors are swallowed
                        ' so the block still prints.
                        If dtCost.Rows.Count >= 1 AndAlso indexCostItem >= 0 Then
                            Try
                                dsFee.Rows(indexCostItem).Item("amount") = dtCost.Rows(0)("amount")
                                dsFee.Rows(indexCostItem).Item("price") = dtCost.Rows(0)("limitPrice")
                                dsFee.Rows(indexCostItem).Item("total") = dtCost.Rows(0)("total")
                            Catch ex As Exception
                                icurrow = 1
                            End Try

                        End If


                        ' The three option rewrites run in order on each fee line. On a "%" line
                        ' with price p, hiding price sets amount=p and price=0. Swapping then
                        ' gives amount=0 and price=p. Suppressing resources finally gives amount=p
                        ' and price=0.
                        For Each drItem As DataRow In dsFee.Rows
                            If isOutPutPriceAndTotal = False Then
                                If (drItem.Item("unit") = "%") And (Not drItem.Item("price") Is System.DBNull.Value) Then
                                    drItem.Item("amount") = drItem.Item("price")
                                    drItem.Item("price") = 0
                                End If
                            End If
                            If isOutPutAmount = True Then
                                If (drItem.Item("unit") = "%") And (Not drItem.Item("price") Is System.DBNull.Value) Then
                                    Dim tmp As Object = drItem.Item("amount")
                                    drItem.Item("amount") = drItem.Item("price")
                                    drItem.Item("price") = tmp
                                End If
                            End If
                            If isNotOutGlj Then
                                drItem.Item("amount") = drItem.Item("price")
                                drItem.Item("price") = 0
                            End If
                            ' Column 2 gives the formula type. Type "16" marks a user-defined
                            ' item: its own line is not printed, and its detail rows are labelled
                            ' from UserCode.
                            Dim formulaType As String = PrjFee.GetFormulaType(drItem.Item(2))
                            If formulaType <> "16" Then
                                ReportCommon.InsertCopy(cell, curSheet, PageCount, curRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                '需要 dtfee关联起来，对dsfee只进关键字段赋值
                                ReportCommon.FillCellData(cell, curSheet, drItem, curRow, ColCount, strFiled, IntnumDig)
                                curRow = curRow + 1
                            End If

                            Dim tmpCodes() As String = Nothing
                            If formulaType = "16" Then '自定义清单
                                ' UserCode is split on single spaces, and token i labels detail
                                ' row i. Extra detail rows keep their own UserCode.
                                tmpCodes = CType(drItem.Item("UserCode"), String).Split(" ")
                            End If
                            ' Detail mode 1 prints details only for type "16" lines. formulaType
                            ' is used as an IN list, so "1,2" filters GljSort in (1,2).
                            If IsCopyGljDetail = 1 AndAlso Not formulaType = "" Then
                                dtFee.DefaultView.RowFilter = "GljSort in (" & formulaType & ")"
                                For I = 0 To dtFee.DefaultView.Count - 1
                                    If formulaType = "16" Then
                                        If I < tmpCodes.Length Then
                                            dtFee.DefaultView.Item(I).Row.Item("UserCode") = tmpCodes(I)

                                        End If
                                        ReportCommon.InsertCopy(cell, curSheet, PageCount, curRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                        '需要 dtfee关联起来，对dsfee只进关键字段赋值
                                        FillCellData(cell, curSheet, dtFee.DefaultView.Item(I).Row, curRow, ColCount, strFiled, IntnumDig, priceID)
                                        curRow = curRow + 1
                                    End If
                                Next
                            End If
                            ' In the other detail modes, details print for every typed fee line,
                            ' with serial numbers in column 1.
                            If IsCopyGljDetail <> 1 AndAlso Not formulaType = "" Then

                                dtFee.DefaultView.RowFilter = "GljSort in (" & formulaType & ")"
                                ' The serial restarts for each fee line unless resource output is
                                ' suppressed, in which case it runs on across fee lines.
                                If Not isNotOutGlj Then
                                    iRowCount = 0
                                End If
                                For I = 0 To dtFee.DefaultView.Count - 1
                                    ' With prices hidden, percentage detail rows get zero price
                                    ' and amount and the unit text shown. This changes the dtFee
                                    ' rows themselves.
                                    If isOutPutPriceAndTotal = False Then
                                        If dtFee.DefaultView.Item(I).Row.Item("unit") = "%" Then
                                            dtFee.DefaultView.Item(I).Row.Item("price") = 0
                                            dtFee.DefaultView.Item(I).Row.Item("amount") = 0
                                            dtFee.DefaultView.Item(I).Row.Item("unit") = "元"
                                        End If
                                    End If
                                    If formulaType = "16" Then '自定义清单
                                        If I < tmpCodes.Length Then
                                            dtFee.DefaultView.Item(I).Row.Item("UserCode") = tmpCodes(I)

                                        End If
                                    End If
                                    ' This calls the class's own shared InsertCopy, which may open
                                    ' a new page block and move curRow to that block's first body
                                    ' row.
                                    InsertCopy(cell, curSheet, PageCount, curRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                                    '需要 dtfee关联起来，对dsfee只进关键字段赋值
                                    FillCellData(cell, curSheet, dtFee.DefaultView.Item(I).Row, curRow, ColCount, strFiled, IntnumDig, priceID)
                                    If Not formulaType = "16" Then
                                        iRowCount = iRowCount + 1
                                        ' Numbering modes: 10 writes nothing, 20 writes "n", 30
                                        ' writes "(n)", 40 writes "n)", and 50 writes custom label
                                        ' n-1. Type "16" rows get no serial.
                                        If rowCodeOrAll = 10 Then
                                            '序号加点

                                        ElseIf rowCodeOrAll = 20 Then
                                            '序号不加点
                                            strText = iRowCount.ToString
                                            cell.SetCellString(1, curRow, curSheet, strText)
                                        ElseIf rowCodeOrAll = 30 Then
                                            strText = "(" & iRowCount.ToString & ")"
                                            cell.SetCellString(1, curRow, curSheet, strText)
                                        ElseIf rowCodeOrAll = 40 Then
                                            strText = iRowCount.ToString & ")"
                                            cell.SetCellString(1, curRow, curSheet, strText)
                                        ElseIf rowCodeOrAll = 50 Then

                                            ' When the labels run out, strText keeps its previous
                                            ' value. With labels "A B", the third row repeats "B".
                                            If UBound(IsCopyRowPageCount) >= iRowCount - 1 Then
                                                strText = IsCopyRowPageCount(iRowCount - 1)

                                            End If
                                            cell.SetCellString(1, curRow, curSheet, strText)
                                        End If
                                    End If

                                    curRow = curRow + 1

                                Next
                            End If

                        Next
                        ' Leaves one empty row between the fee lines and the material list.
                        curRow = curRow + 1
                        ' Fills the stored SQL template with the price id for {0} and 1 for {1}.
                        SqlText = Resource.Items("Report_ProjPrice_SumMaterial_hntSpecial").Replace("{0}", CType(priceID, String)).Replace("{1}", 1) '1表示单列，2表示只列出主材，默认为1

                        Dim dtPriceDetailAll As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlText).Tables(0)
                        ' A fresh copy per price keeps one price's amounts from carrying into the
                        ' next.
                        Dim dtDefaultMaterial As DataTable = dtMainMaterial.Copy '所有默认主材料
                        Dim dtPriceDetail As DataTable = dtPriceDetailAll
                        ' When not limited to used materials, every main material is listed.
                        ' Amount, price, total and unit are copied from this price's details where
                        ' the Name matches, so unmatched materials show zero. For duplicate names,
                        ' the later detail row wins.
                        If Not isOutPutMainMaterialJustUsed Then
                            '只更新值
                            Dim iMainMaterial As Integer
                            Dim iMainMaterialAll As Integer
                            For iMainMaterial = 0 To dtDefaultMaterial.Rows.Count - 1
                                For iMainMaterialAll = 0 To dtPriceDetailAll.Rows.Count - 1
                                    If dtPriceDetailAll.Rows(iMainMaterialAll).Item("Name") = dtDefaultMaterial.Rows(iMainMaterial).Item("Name") Then
                                        dtDefaultMaterial.Rows(iMainMaterial).Item("Amount") = dtPriceDetailAll.Rows(iMainMaterialAll).Item("Amount")
                                        dtDefaultMaterial.Rows(iMainMaterial).Item("Price") = dtPriceDetailAll.Rows(iMainMaterialAll).Item("Price")
                                        dtDefaultMaterial.Rows(iMainMaterial).Item("total") = dtPriceDetailAll.Rows(iMainMaterialAll).Item("total")
                                        dtDefaultMaterial.Rows(iMainMaterial).Item("unit") = dtPriceDetailAll.Rows(iMainMaterialAll).Item("unit")
                                    End If
                                Next

                            Next
                            dtPriceDetail = dtDefaultMaterial

                        End If

                        ' The heading rows appear only when there is at least one material to
                        ' list.
                        If dtPriceDetail.Rows.Count > 0 Then
                            ReportCommon.InsertCopy(cell, curSheet, PageCount, curRow, RowPageCount, RowTextCount, RowHead, ColCount, False)

                            ' Writes in this section address sheet 0 directly, not curSheet.
                            .MergeCells(1, curRow, 2, curRow)
                            ' The numbered layout puts the heading on its own row merged across
                            ' all columns, followed by a caption row.
                            If isOutRowNumber Then
                                .SetCellString(1, curRow, 0, mainMaterialMemo)
                                .MergeCells(1, curRow, ColCount, curRow)
                                curRow = curRow + 1
                                .SetCellString(1, curRow, 0, "编号")
                                .SetCellString(2, curRow, 0, "名称及规格")
                                .SetCellString(3, curRow, 0, "单位")
                                .SetCellString(4, curRow, 0, "数量")
                                If isOutBiaoZhu Then
                                    .SetCellString(7, curRow, 0, "备注")
                                End If
                                If isOutPutMaterialPrice Then '输出单价和合计
                                    .SetCellString(5, curRow, 0, "单价")
                                    .SetCellString(6, curRow, 0, "合计")
                                    .SetCellString(7, curRow, 0, "备注")
                                Else
                                    .SetCellString(5, curRow, 0, "备注")
                                    .MergeCells(5, curRow, 7, curRow)

                                End If
                                ' The same alignment code goes on columns 4 to 7. The material
                                ' rows below use code 33 for the merged memo cell.
                                .SetCellAlign(4, curRow, 0, 36)
                                .SetCellAlign(5, curRow, 0, 36)
                                .SetCellAlign(6, curRow, 0, 36)
                                .SetCellAlign(7, curRow, 0, 36)
                                curRow = curRow + 1
                            Else
                                .SetCellString(1, curRow, 0, mainMaterialMemo)
                                .SetCellString(3, curRow, 0, "单位")
                                .SetCellString(4, curRow, 0, "数量")
                                If isOutPutMaterialPrice Then '输出单价和合计
                                    .SetCellString(5, curRow, 0, "单价")
                                    .SetCellString(6, curRow, 0, "合计")
                                End If
                                If isOutBiaoZhu Then
                                    .SetCellString(7, curRow, 0, "备注")
                                End If
                                .SetCellAlign(4, curRow, 0, 36)
                                .SetCellAlign(5, curRow, 0, 36)
                                .SetCellAlign(6, curRow, 0, 36)
                                .SetCellAlign(7, curRow, 0, 36)
                                curRow = curRow + 1
                            End If
                        End If
                        iRowCount = 0
                        For I = 0 To (dtPriceDetail.Rows.Count - 1)
                            Dim Memo As String = dtPriceDetail.Rows(I).Item("Memo") & ""
                            ' Strips the tags [01] to [15] from the memo before printing. A null
                            ' Memo is treated as empty.
                            Memo = Memo.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                            dtPriceDetail.Rows(I).Item("Memo") = Memo
                            ' Zeroing price and total leaves those cells blank, because
                            ' FillCellData skips zero numbers.
                            If Not isOutPutMaterialPrice Then '不输出单价、合计
                                dtPriceDetail.Rows(I).Item("price") = 0
                                dtPriceDetail.Rows(I).Item("total") = 0
                            End If
                            ' A material list that overflows the block continues on a newly copied
                            ' block.
                            InsertCopy(cell, curSheet, PageCount, curRow, RowPageCount, RowTextCount, RowHead, ColCount, False)
                            FillCellData(cell, curSheet, dtPriceDetail.Rows(I), curRow, ColCount, strFiled, IntnumDig, priceID)


                            If isOutRowNumber Then
                                ' The serial is the 1-based position in the list. Without price
                                ' columns, the memo is written into the merged columns 5 to 7.
                                .SetCellString(1, curRow, 0, CStr(1 + I))
                                If Not isOutPutMaterialPrice Then
                                    '不输出单价、合计
                                    .MergeCells(5, curRow, 7, curRow)
                                    .SetCellString(5, curRow, 0, CType(dtPriceDetail.Rows(I).Item("Memo"), String) & "")
                                    .SetCellAlign(5, curRow, 0, 33)

                                End If

                            End If
                            iRowCount = iRowCount + 1
                            curRow = curRow + 1
                        Next

                        Dim iRow As Integer
                        ' Applies the same merge down to the last body row of the current block so
                        ' the layout continues. If curRow is 100 and the body ends at
                        ' 80+6+30-1=115, rows 100 to 115 are merged.
                        For iRow = curRow To PageCount * RowPageCount + RowTextCount + RowHead - 1
                            If isOutRowNumber And (Not isOutPutMaterialPrice) Then
                                .MergeCells(5, iRow, 7, iRow)
                            End If
                        Next
                        ' The next price forces a new block through InsertCopy with -1 anyway, so
                        ' this advance only affects the current block.
                        curRow = curRow + 1

                    End If

                Next
' Cancel from the progress form jumps here and skips the remaining prices.
ReportExit:
            End With
        Catch ex As Exception
            ' dr is the last price row reached, so the message names the item being processed when
            ' the error occurred.
            If dr Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & dr("code") & "  " & dr("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
        '用于设置打印页码
        Dim setPageint As New SetPage
        ' setP is reached through the class name. It uses the final block count and rows per block
        ' to set up page numbering.
        SetPage.setP(cell, PageCount, RowPageCount)
        ' Rows 1 to RowPageCount are the unfilled template, because each price block is appended
        ' after it. The template is removed once at least one block exists.
        If PageCount > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If
        Page = True
        frm.Close()
        frm = Nothing

        Return Page
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Loads the saved option string into the main dialog, shows it, then shows the material
    ''' dialog. It always saves the extra parameters but saves the option string only when it
    ''' changed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim Page As Boolean
        Dim option1 As String
        Dim OptionArray() As String
        Try
            ' If loading fails, option1 stays Nothing and the dialog opens with its own defaults.
            option1 = CType(Me.LoadOption, String)
        Catch ex As Exception

        End Try


        Dim frm As New frmReportProjPrice
        With frm


            If Not option1 Is Nothing Then
                Try
                    ' Same '@' layout as WriteWorkSheet. Fields 7 and 8 are read only when nine or
                    ' more exist. A shorter array throws into the empty Catch and leaves the
                    ' remaining controls unchanged.
                    OptionArray = option1.Split(Chr(64))

                    If OptionArray(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If OptionArray(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If

                    ' One radio button per numbering mode. The custom label text is restored only
                    ' for mode 50.
                    If OptionArray(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf OptionArray(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf OptionArray(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf OptionArray(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf OptionArray(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = OptionArray(3)
                    End If
                    If OptionArray(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If OptionArray(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If OptionArray(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If OptionArray.Length >= 9 Then
                        If OptionArray(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If OptionArray(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try

            End If

            ' The caption is set after loading, so it is the same for every saved state.
            .CheckBoxGlj.Text = "不打印取费基础"


            ' Modal. Afterwards .st holds the option string built by the dialog, which is compared
            ' below.
            .ShowDialog()
            Dim isOutPutMainMaterialJustUsedIn As Boolean = True
            Dim isOutRowIsEmpty As Boolean = False
            Dim isOutBiaoZhu As Boolean
            Dim isOutPutAmount As Boolean
            Dim strTmp As String = Me.GeteOptionAddPar
            Dim strSplit As String = "%@*"
            Dim txtAddPar() As String = Split(strTmp, strSplit)

            Dim SetPar As String = ""
            ' On first use the material dialog opens with its defaults. Otherwise it is prefilled
            ' from the saved fields before it is shown.
            If txtAddPar.Length < 5 Then
                Dim frmprice As New frmPriceZCSetup
                With frmprice
                    .ShowDialog()
                    mainMaterialMemo = .TextBox1.Text
                    ' CheckBox1 maps to extra field 1, which WriteWorkSheet reads as the flag for
                    ' printing material price and total.
                    isOutPutAmount = .CheckBox1.Checked
                    isOutRowIsEmpty = .CkbOtherRow.Checked
                    isOutPutMainMaterialJustUsedIn = .CkbOnlyUsed.Checked
                    isOutBiaoZhu = .CheckMemo.Checked


                End With
                frmprice.Close()
            Else
                mainMaterialMemo = txtAddPar(0)
                If Not txtAddPar(1) = "1" Then
                    isOutPutAmount = False
                Else
                    isOutPutAmount = True
                End If

                If Not txtAddPar(2) = "1" Then
                    isOutRowIsEmpty = False
                Else
                    isOutRowIsEmpty = True
                End If

                If Not txtAddPar(3) = "1" Then
                    isOutPutMainMaterialJustUsedIn = False
                Else
                    isOutPutMainMaterialJustUsedIn = True
                End If
                If Not txtAddPar(4) = "1" Then
                    isOutBiaoZhu = False
                Else
                    isOutBiaoZhu = True
                End If
                Dim frmprice As New frmPriceZCSetup
                With frmprice
                    .TextBox1.Text = mainMaterialMemo
                    .CheckBox1.Checked = isOutPutAmount
                    .CkbOtherRow.Checked = isOutRowIsEmpty
                    .CkbOnlyUsed.Checked = isOutPutMainMaterialJustUsedIn
                    .CheckMemo.Checked = isOutBiaoZhu
                    .ShowDialog()
                    mainMaterialMemo = .TextBox1.Text
                    isOutPutAmount = .CheckBox1.Checked
                    isOutRowIsEmpty = .CkbOtherRow.Checked
                    isOutPutMainMaterialJustUsedIn = .CkbOnlyUsed.Checked
                    isOutBiaoZhu = .CheckMemo.Checked


                End With
                frmprice.Close()
            End If
            ' Rebuilt in the same order WriteWorkSheet parses: heading, then four "1"/"0" flags.
            SetPar = mainMaterialMemo    '主材议价显示在表头的文字
            If isOutPutAmount Then
                SetPar = SetPar & strSplit & "1"
            Else
                SetPar = SetPar & strSplit & "0"
            End If
            If isOutRowIsEmpty Then
                SetPar = SetPar & strSplit & "1"
            Else
                SetPar = SetPar & strSplit & "0"
            End If
            If isOutPutMainMaterialJustUsedIn Then
                SetPar = SetPar & strSplit & "1"
            Else
                SetPar = SetPar & strSplit & "0"
            End If
            If isOutBiaoZhu Then
                SetPar = SetPar & strSplit & "1"
            Else
                SetPar = SetPar & strSplit & "0"
            End If
            Me.SaveOptionAddPar(SetPar)
            ' The option string is saved, and True returned, only when .st is set and differs
            ' from the loaded option1. Otherwise False is returned, though the extra settings
            ' were already saved.
            If Not .st Is Nothing AndAlso Not .st.Equals(option1) Then
                Me.SaveOption(.st)
                Return True
            End If
        End With
        ' Page is never assigned in this method, so this path returns False.
        Return Page
    End Function
    ''' <summary>
    ''' 插入新行并copy格式
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        '如果跨页，则插入新的行，与第一行一模一样
        Try
            With cell
                ' A new block is made when curRow is past the current block's last body row, or is
                ' -1. With PageCount=1, RowPageCount=40, RowBegin=6 and RowTextCount=30 the last
                ' body row is 75, so curRow 76 triggers it. newPrice copies the template block
                ' (rows 1 to RowPageCount); otherwise the current block is copied, so continuation
                ' pages repeat its header and footer.
                If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 Or curRow = -1 Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        ' Appends RowPageCount rows at the end of the sheet. An insertion error is
                        ' swallowed and the paste still runs.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try

                    ' The page break goes at the first row of the new block, and the copied block
                    ' is pasted there.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    ' Updates the caller's page count and row through ByRef, moves to the first
                    ' body row of the new block and clears its body area.
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try

        ' Callers ignore the return value.
        Return Nothing
    End Function

    '过滤分部分项信息
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        ' Scans header rows, then jumps to footer rows, across columns 1 to GetCols-1. In each
        ' cell only the first braced token is replaced. {deunit} takes the row's column of that
        ' name, {DECODE} takes a comma list of ration codes, and {DECODEANDNUM} takes code*amount
        ' pairs. Errors are swallowed and stop the scan.
        Try
            Dim I, K As Integer
            Dim strText, strTextTemp, strFiledTemp As String
            Dim dt As DataTable
            With cell
                For I = RowHeadBegin To RowBottonEnd
                    ' Skips the body rows. With header end 86 and footer start 116, the row after
                    ' 86 becomes 116.
                    If I = RowHeadEnd + 1 Then
                        I = RowBottonBegin
                    End If

                    For K = 1 To .GetCols(curSheet) - 1
                        strText = .GetCellString(K, I, curSheet) & ""
                        strTextTemp = strText
                        ' The first "{" must come before the first "}", so a text like "}x{" is
                        ' left alone.
                        If InStr(strText, "{") > 0 And InStr(strText, "}") > 0 And InStr(strText, "{") < InStr(strText, "}") Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. For
                            ' "Unit:{deunit}", "{" is at 6 and "}" at 13, so Substring(5, 8)
                            ' yields "{deunit}".
                            strFiledTemp = strText.Substring(InStr(strText, "{") - 1, InStr(strText, "}") - InStr(strText, "{") + 1)
                            ' {deunit} and {DECODE} match in any letter case, while {DECODEANDNUM}
                            ' must be upper case exactly.
                            If strFiledTemp.ToUpper = "{deunit}".ToUpper Then
                                ' The column name is the token without its braces.
                                strText = Replace(strText, strFiledTemp, dtRow.Item(strFiledTemp.Substring(1, strFiledTemp.Length - 2)))
                            ElseIf strFiledTemp.ToUpper = "{DECODE}" Then
                                ' All ration codes linked to this price, with their amounts.
                                Dim sql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & " where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim rowr As DataRow
                                Dim strRationcode As String = ""
                                Dim strGlj As String
                                For Each rowr In dt.Rows
                                    strGlj = Trim(CType(rowr.Item(0), String))


                                    ' Codes longer than two characters lose up to two leading
                                    ' non-digit characters. "AB123" becomes "123" and "A12"
                                    ' becomes "12", while "AB" stays.
                                    If strGlj.Length > 2 Then
                                        If (Not Left(strGlj, 1) = "0") And (Not Left(strGlj, 1) = "1") And (Not Left(strGlj, 1) = "2") And (Not Left(strGlj, 1) = "3") And (Not Left(strGlj, 1) = "4") And (Not Left(strGlj, 1) = "5") And (Not Left(strGlj, 1) = "6") And (Not Left(strGlj, 1) = "7") And (Not Left(strGlj, 1) = "8") And (Not Left(strGlj, 1) = "9") Then
                                            strGlj = Right(strGlj, strGlj.Length - 1)
                                            If (Not Left(strGlj, 1) = "0") And (Not Left(strGlj, 1) = "1") And (Not Left(strGlj, 1) = "2") And (Not Left(strGlj, 1) = "3") And (Not Left(strGlj, 1) = "4") And (Not Left(strGlj, 1) = "5") And (Not Left(strGlj, 1) = "6") And (Not Left(strGlj, 1) = "7") And (Not Left(strGlj, 1) = "8") And (Not Left(strGlj, 1) = "9") Then
                                                strGlj = Right(strGlj, strGlj.Length - 1)
                                            End If
                                        End If
                                    End If

                                    ' The leading comma is removed afterwards, so no rations gives
                                    ' an empty replacement.
                                    strRationcode = strRationcode & "," & strGlj
                                Next
                                If strRationcode.Length > 0 Then
                                    strRationcode = Right(strRationcode, strRationcode.Length - 1)
                                End If
                                strText = Replace(strText, strFiledTemp, strRationcode)

                            ElseIf strFiledTemp = "{DECODEANDNUM}" Then
                                Dim sql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & " where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                                Dim rowr As DataRow
                                Dim strRationcode As String = ""
                                Dim strGlj As String
                                For Each rowr In dt.Rows
                                    strGlj = Trim(rowr(0))

                                    If strGlj.Length > 2 Then
                                        If (Not Left(strGlj, 1) = "0") And (Not Left(strGlj, 1) = "1") And (Not Left(strGlj, 1) = "2") And (Not Left(strGlj, 1) = "3") And (Not Left(strGlj, 1) = "4") And (Not Left(strGlj, 1) = "5") And (Not Left(strGlj, 1) = "6") And (Not Left(strGlj, 1) = "7") And (Not Left(strGlj, 1) = "8") And (Not Left(strGlj, 1) = "9") Then
                                            strGlj = Right(strGlj, strGlj.Length - 1)
                                            If (Not Left(strGlj, 1) = "0") And (Not Left(strGlj, 1) = "1") And (Not Left(strGlj, 1) = "2") And (Not Left(strGlj, 1) = "3") And (Not Left(strGlj, 1) = "4") And (Not Left(strGlj, 1) = "5") And (Not Left(strGlj, 1) = "6") And (Not Left(strGlj, 1) = "7") And (Not Left(strGlj, 1) = "8") And (Not Left(strGlj, 1) = "9") Then
                                                strGlj = Right(strGlj, strGlj.Length - 1)
                                            End If
                                        End If
                                    End If

                                    ' Val turns a null or non-numeric amount into 0, so a code
                                    ' "123" with amount 0.5 gives "123*0.5".
                                    strRationcode = strRationcode & "," & strGlj & "*" & Val(Trim(rowr(1) & ""))
                                Next
                                If strRationcode.Length > 0 Then
                                    strRationcode = Right(strRationcode, strRationcode.Length - 1)
                                End If
                                strText = Replace(strText, strFiledTemp, strRationcode)
                            End If
                        End If
                        ' The cell is written only when a replacement changed its text.
                        If strTextTemp <> strText Then
                            .SetCellString(K, I, curSheet, strText)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try


        Return Nothing
    End Function

    '用于填充单元格数据
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        ' Each template column holds a field token such as "{name}". Memo columns are looked up in
        ' dtMemo, usercode is written as text, non-zero numbers are written as doubles, and other
        ' values are written as text. DBNull and zero leave the cell blank. Per-column errors,
        ' such as a missing column, are swallowed so the other columns still fill.
        Try
            Dim strFiledTemp As String
            Dim strValue As String
            Dim i As Integer
            With cell
                For i = 1 To ColCount '取所有的列,BEGIN=1，要从1开始
                    Try
                        ' Tokens of two characters or fewer, such as "" or "{}", mean the column
                        ' has no field.
                        If strFiled(i).Length > 2 Then
                            ' Strips the braces. The "memo" and "usercode" checks below are
                            ' case-sensitive.
                            strFiledTemp = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If strFiledTemp = "memo" Then
                                If dtMemo Is Nothing Then
                                    ' Non-blank resource memos from each price's rations, with
                                    ' resource names joined by code from five resource tables.
                                    Dim strTmp As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                    " , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual " & _
                                    " union select materialcode gljcode,name from priceMaterial " & _
                                    " union select machinecode gljcode,name from pricemachine " & _
                                    " union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C" & _
                                    " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strTmp).Tables(0)
                                End If
                                ' Quotes in the name are doubled to keep the filter valid, so 5'
                                ' pipe becomes 5'' pipe. Only the first match is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(CStr(DtRow("name") & ""), "'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If
                            Else
                                If Not DtRow.Item(strFiledTemp) Is System.DBNull.Value Then
                                    If strFiledTemp = "usercode" Then
                                        strValue = DtRow.Item(strFiledTemp)
                                        .SetCellString(i, curRow, curSheet, strValue)
                                    Else
                                        ' IsNumeric also accepts numeric text such as "12", which
                                        ' is then written as a number.
                                        If IsNumeric(DtRow.Item(strFiledTemp)) Then
                                            Dim value1 As Decimal = CType(DtRow.Item(strFiledTemp), Decimal)
                                            If Not value1 = 0 Then
                                                .SetCellDouble(i, curRow, curSheet, CType(value1, Double))
                                            End If
                                        Else
                                            strValue = DtRow.Item(strFiledTemp)
                                            .SetCellString(i, curRow, curSheet, strValue)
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
        Return Nothing
    End Function

End Class
