' Builds a unit-price analysis report in a grid-control worksheet. Each bill item returned by a
' stored procedure gets a page copied from the template. Its header and footer placeholders are
' filled, then its fee lines and their material detail rows are written, and a main-material
' summary list is appended under a configurable title. WriteWorkSheet drives the whole run from
' two saved option strings: one separated by '@' and one separated by '%@*', and SetReportFormat
' edits and saves both. InsertCopy adds a page whenever the current row passes the page's text
' area, ReportFillHeadBottonOther expands code placeholders, and FillCellData writes one data row
' using a memo cache held in dtMemo. When at least one page was added, the template page at the
' top is deleted at the end.
Imports WaterCost.Report
Imports System.Data
Imports WaterCost.Module
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

''' <summary>
''' 单价表取费表（表尾汇总主材）
''' </summary>
Public Class ReportProjPrice04
    Inherits WaterCost.Report.ReportBase

    ''' <summary>
    ''' Hands the item straight to ReportBase; nothing else is set up here.
    ''' </summary>
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    ''' <summary>
    ''' Title printed in the first row of each main-material summary. It is read from part 0 of the
    ''' '%@*' option string or typed into the setup dialog, in both WriteWorkSheet and
    ''' SetReportFormat.
    ''' </summary>
    Private mainMaterialMemo As String
    ''' <summary>
    ''' Memo rows for every price. WriteWorkSheet resets this to Nothing at its start, and
    ''' FillCellData fills it on the first memo field it meets, so the memo query runs at most once
    ''' per report run.
    ''' </summary>
    Private dtMemo As DataTable

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Display name of this report variant; it reads as a list of main materials added at
            ' the end of the table.
            Return "B05、表尾增加主材列表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Template file name handed to the base report class.
            Return "单价分析表(单列主材).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Fills the sheet page by page, one page group per bill item, and keeps page count and current
    ''' row in curPageNum and curRowNo. These are passed ByRef to InsertCopy so overflow moves
    ''' writing onto a fresh page. Errors inside the main block are caught and reported with the
    ''' current item's code and name, and the page setup at the end still runs. The fee-type check
    ''' returns True early, and the normal path also ends with True.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sql As String = ""
        Dim i As Integer
        ' These defaults stay in force for every option field the load string does not supply.
        Dim mode As Integer = 0
        Dim blnSingleGLJ As Boolean = False
        Dim showfeebase As Boolean = True
        Dim userMaterial As Boolean = False
        Dim intOrderType As Integer
        Dim intOrderBeginNum As Integer
        Dim strOrderType() As String
        dtMemo = Nothing
        Dim sortid As Integer
        ' The load option is split on '@': 0 mode, 1 single-line flag, 2 numbering style (10–50),
        ' 3 space-separated custom labels for style 50, 4 order-begin flag, 5 hide fee base, 6
        ' swap percent columns. For example, "1@0@20@@0@1@0" gives mode 1, style 20 and
        ' showfeebase False. A short string throws inside the Try, so every later field keeps its
        ' default.
        Dim loadOptions As String = CStr(Me.LoadOption)
        Try
            Dim options() As String = loadOptions.Split("@")
            If options(0) = "1" Then mode = 1

            If options(1) = "1" Then blnSingleGLJ = True
            intOrderType = Int(options(2))

            ' strOrderType is only filled for style 50 and is only read under Case 50.
            If options(2) = "50" Then strOrderType = options(3).Split(" ")

            intOrderBeginNum = Int(options(4))

            If options(5) = "1" Then showfeebase = False
            If options(6) = "1" Then userMaterial = True

        Catch ex As Exception

        End Try

        Dim cl As Integer
        ' Batch runs skip the dialog: sortid is 0 and cl keeps its default of 0.
        If Me.ReportIsBatchCreate Then
            sortid = 0
        Else
            ' The selection form returns lX and iD, which become the sort id and the third
            ' argument of the stored procedure.
            Dim frmSortSel As New frmTableSortSel()
            With frmSortSel
                .SQLCON = _item.Connection
                .ShowDialog()
                sortid = .lX
                cl = .iD
            End With
            frmSortSel.Close()
        End If

        ' The three integers are concatenated into the exec text. Each result row is one bill item
        ' and supplies priceid, SortID, FeesortId, code and name for the loop below.
        Dim sqlTemp As String = " exec PR_Report_ProjPrice  " & mode & ", " & sortid & "," & cl & " "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlTemp).Tables(0)
        ' Every main material, with a non-zero limit price taking precedence over the list price:
        ' limitprice 0 and price 12.5 gives 12.5, while limitprice 10 gives 10. Amount and total
        ' start at zero. This table is the blank list used when the summary must show all main
        ' materials, not only those used.
        Dim dtGLJPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)
        ' These two columns are added empty and filled per row before the header fill reads the
        ' row.
        dt.Columns.Add(New DataColumn("SortName", GetType(String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(String)))
        Dim FrmPB1 As New frmReportPB()
        FrmPB1.Show()

        Dim counti1 As Integer = 1

        ' Only the first ItemSetup row is used; an empty table throws here, outside the error
        ' handler.
        Dim dr1 As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Dim drLJ As DataRow
        Dim curPageNum As Integer
        Dim curRowNo As Integer
        Dim RowTextCount As Integer, RowPageCount As Integer, ColCount As Integer, RowBegin As Integer
        Dim strFiled() As String, intNumDigital() As Integer
        Try
            With cell
                Dim curSheet As Integer = beginSheetIndex
                ' Reads page height, text rows per page, column count, first text row, the field
                ' list and the digit settings from the template on this sheet into the variables
                ' passed in.
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital, True)

                ReportCommon.ReportSetcolumNumdig(_item, cell, curSheet, strFiled, RowBegin, RowTextCount, ColCount)


                ' The progress bar runs to the number of bill items.
                FrmPB1.setPB(dt.Rows.Count, 0, ReportName)

                ' Price ids already written; in mode 0 a price repeated by the procedure gets only
                ' one page group.
                Dim arr As New ArrayList

                Dim blnNeedInsertCopy As Boolean = True

                mainMaterialMemo = ""
                Dim blnUsed As Boolean = True

                Dim blnOtherRow As Boolean = False
                ' The extra option string holds five parts joined by '%@*': title, show price,
                ' separate heading row, only used materials, memo column. With fewer than five
                ' parts, for example on the first run, the setup dialog is shown and its answers
                ' are saved, so later runs read the saved string without asking.
                Dim oldOption As String = Me.GeteOptionAddPar
                Dim sb As String = "%@*"
                Dim oldOptions() As String = Split(oldOption, sb)
                Dim blnShowPrice As Boolean
                Dim blnNewStyle As Boolean
                If oldOptions.Length < 5 Then
                    Dim strOption As String = ""
                    Dim frmOption As New frmPriceZCSetup
                    frmOption.ShowDialog()

                    mainMaterialMemo = frmOption.TextBox1.Text
                    blnShowPrice = frmOption.CheckBox1.Checked
                    blnOtherRow = frmOption.CkbOtherRow.Checked
                    blnUsed = frmOption.CkbOnlyUsed.Checked
                    blnNewStyle = frmOption.CheckMemo.Checked
                    frmOption.Close()

                    strOption = mainMaterialMemo

                    If blnShowPrice Then
                        strOption = strOption & sb & "1"
                    Else
                        strOption = strOption & sb & "0"
                    End If

                    If blnOtherRow Then
                        strOption = strOption & sb & "1"
                    Else
                        strOption = strOption & sb & "0"
                    End If

                    If blnUsed Then
                        strOption = strOption & sb & "1"
                    Else
                        strOption = strOption & sb & "0"
                    End If

                    If blnNewStyle Then
                        strOption = strOption & sb & "1"
                    Else
                        strOption = strOption & sb & "0"
                    End If

                    ' Saved in the same five-part order that the Else branch reads back.
                    Me.SaveOptionAddPar(strOption)
                Else
                    mainMaterialMemo = oldOptions(0)
                    If oldOptions(1) <> "1" Then
                        blnShowPrice = False
                    Else
                        blnShowPrice = True
                    End If

                    If oldOptions(2) <> "1" Then
                        blnOtherRow = False
                    Else
                        blnOtherRow = True
                    End If

                    If oldOptions(3) <> "1" Then
                        blnUsed = False
                    Else
                        blnUsed = True
                    End If

                    If oldOptions(4) <> "1" Then
                        blnNewStyle = False
                    Else
                        blnNewStyle = True
                    End If
                End If

                Dim newPriceTotal As Boolean = True
                Dim result As DialogResult
                ' The default button is No, so pressing Enter gives no total row.
                result = MessageBox.Show("单列主材后是否添加合计行？", "报表信息", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If result <> DialogResult.Yes Then
                    newPriceTotal = False
                End If

                Dim GLJPriceID As Integer
                For Each drLJ In dt.Rows
                    ' A True result from PBAdd leaves the loop; pages already written stay on the
                    ' sheet.
                    If FrmPB1.PBAdd(1) Then Exit For
                    GLJPriceID = drLJ("priceid")
                    ' Only mode 0 removes duplicates; any other mode writes every row returned.
                    If mode = 0 Then
                        If arr.Contains(GLJPriceID) Then
                            blnNeedInsertCopy = False
                        Else
                            arr.Add(GLJPriceID)
                            blnNeedInsertCopy = True
                        End If
                    Else
                        blnNeedInsertCopy = True
                    End If

                    Dim SortName As String = ""
                    Dim SortCode As String = ""
                    Dim rowSortID As Object = drLJ("SortID")

                    Dim sqlsort As String
                    ' The lookup is restricted to the row's own SortID. A DBNull SortID makes CLng
                    ' throw, which the outer handler reports against this item.
                    sqlsort = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & CLng(rowSortID) & "  order by B.sortid ", GLJPriceID)


                    Dim dtt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlsort).Tables(0)
                    ' top 1 yields zero or one row; with no match the name and code stay empty
                    ' strings.
                    If dtt.Rows.Count = 1 Then

                        SortName = dtt.Rows(0)("SortName")
                        SortCode = dtt.Rows(0)("SortCode")


                    End If

                    drLJ("SortName") = SortName
                    drLJ("SortCode") = SortCode


                    If blnNeedInsertCopy = True Then
                        Dim intNumberBegin As Integer = 0
                        ' A negative fee sort stops the whole run with a message. Pages already
                        ' written stay, but the final page setup and template-page deletion at the
                        ' end are skipped.
                        Dim intUserCodeBefor As Integer = drLJ("FeesortId")
                        If intUserCodeBefor < 0 Then
                            MessageBox.Show("清单项【" & drLJ("code") & "  " & drLJ("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            FrmPB1.Close()
                            FrmPB1 = Nothing
                            Return True
                        End If
                        ' GetReportPriceFee fills dtGLJ with the fee lines and dtMaterial with the
                        ' detail rows tagged by GljSort.
                        Dim gljfee As ProjFee = ProjFee.GetProjFee(_item.Connection, intUserCodeBefor)
                        Dim dtGLJ As DataTable
                        Dim dtMaterial As DataTable
                        gljfee.GetReportPriceFee(GLJPriceID, dtGLJ, dtMaterial, Nothing)

                        ' curRow -1 forces a new page copied from the template page, so every
                        ' price starts on its own page and curPageNum moves to that page.
                        ReportCommon.InsertCopy(cell, curSheet, curPageNum, -1, RowPageCount, RowTextCount, RowBegin, ColCount, True)
                        ' The ranges cover the head rows and the bottom rows of the current page.
                        ' With RowPageCount 40, RowBegin 6 and RowTextCount 30 on page 2, the head
                        ' is 81–86 and the bottom is 116–120.
                        ReportCommon.ReportFillHeadBotton_20121119(_item, cell, curSheet, drLJ, curPageNum * RowPageCount + 1, curPageNum * RowPageCount + RowBegin, curPageNum * RowPageCount + RowBegin + RowTextCount, (curPageNum + 1) * RowPageCount, mode <> 0)
                        ReportFillHeadBottonOther(_item, cell, curSheet, drLJ, curPageNum * RowPageCount + 1, curPageNum * RowPageCount + RowBegin, curPageNum * RowPageCount + RowBegin + RowTextCount, (curPageNum + 1) * RowPageCount)
                        ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, drLJ, curPageNum * RowPageCount + 1, curPageNum * RowPageCount + RowBegin, curPageNum * RowPageCount + RowBegin + RowTextCount, (curPageNum + 1) * RowPageCount, dr1)


                        ' First text row of the new page; the whole text area is cleared before
                        ' writing.
                        curRowNo = (curPageNum * RowPageCount) + RowBegin
                        .ClearArea(1, curRowNo, ColCount, curRowNo + RowTextCount - 1, curSheet, 1)
                        Dim df As DataRow
                        For Each df In dtGLJ.Rows
                            ' With the fee base hidden, a percent line moves its rate into amount
                            ' and zeroes price. If userMaterial is also set, the swap below runs
                            ' afterwards: price 5 with amount 100 becomes amount 5 and price 0,
                            ' then amount 0 and price 5.
                            If Not showfeebase AndAlso (df("unit") = "%" And Not df("price") Is DBNull.Value) Then
                                df("amount") = df("price")
                                df("price") = 0
                            End If

                            ' Swaps amount and price on percent lines whose price is not null.
                            If userMaterial AndAlso (df("unit") = "%" And Not df("price") Is DBNull.Value) Then
                                Dim tempObj As Object
                                tempObj = df("amount")
                                df("amount") = df("price")
                                df("price") = tempObj
                            End If

                            ' Single-line mode shows every price in the amount column and leaves
                            ' price at zero.
                            If blnSingleGLJ Then
                                df("amount") = df("price")
                                df("price") = 0
                            End If

                            ' The result is a list of GljSort codes, used below as an IN filter.
                            ' "16" marks a line whose own row is not printed; its UserCode words
                            ' become the codes of its material rows. An empty result prints no
                            ' detail rows.
                            Dim stType As String = gljfee.GetFormulaType(df(2))

                            If stType <> CStr(16) Then
                                ' Fee lines go through ReportCommon.FillCellData; material rows
                                ' use this class's FillCellData, which also handles memo.
                                ReportCommon.InsertCopy(cell, curSheet, curPageNum, curRowNo, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                ReportCommon.FillCellData(cell, curSheet, df, curRowNo, ColCount, strFiled, intNumDigital)
                                curRowNo = curRowNo + 1
                            End If

                            Dim codesplit() As String = Nothing
                            If stType = CStr(16) Then
                                codesplit = df("UserCode").ToString().Split(" ")
                            End If
                            ' When the order-begin flag is 1, only type-16 material rows are
                            ' printed here, without sequence numbers.
                            If intOrderBeginNum = 1 AndAlso stType <> "" Then
                                dtMaterial.DefaultView.RowFilter = "GljSort in (" & stType & ")"
                                For i = 0 To dtMaterial.DefaultView.Count - 1
                                    If stType = CStr(16) Then
                                        ' Codes are assigned by position. With UserCode "A B" and
                                        ' three rows, the third row keeps its own code.
                                        If i < codesplit.Length Then
                                            dtMaterial.DefaultView(i).Row("UserCode") = codesplit(i)
                                        End If

                                        ReportCommon.InsertCopy(cell, curSheet, curPageNum, curRowNo, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                        FillCellData(cell, curSheet, dtMaterial.DefaultView(i).Row, curRowNo, ColCount, strFiled, intNumDigital, GLJPriceID)
                                        curRowNo = curRowNo + 1
                                    End If
                                Next
                            End If

                            ' When the order-begin flag is not 1, every detail row of the matching
                            ' sorts is printed, and rows not of type 16 are numbered.
                            If intOrderBeginNum <> 1 AndAlso stType <> "" Then
                                dtMaterial.DefaultView.RowFilter = "GljSort in (" & stType & ")"

                                ' Numbering restarts for each fee line, except in single-line
                                ' mode, where it runs on across the whole price.
                                If Not blnSingleGLJ Then
                                    intNumberBegin = 0
                                End If

                                For i = 0 To dtMaterial.DefaultView.Count - 1
                                    ' With the fee base hidden, percent rows print no price or
                                    ' amount and their unit becomes 元.
                                    If Not showfeebase AndAlso dtMaterial.DefaultView(i).Row("unit") = "%" Then
                                        dtMaterial.DefaultView(i).Row("price") = 0
                                        dtMaterial.DefaultView(i).Row("amount") = 0
                                        dtMaterial.DefaultView(i).Row("unit") = "元"
                                    End If

                                    If stType = CStr(16) Then
                                        If i < codesplit.Length Then
                                            dtMaterial.DefaultView(i).Row("UserCode") = codesplit(i)
                                        End If
                                    End If

                                    ' Unqualified InsertCopy binds to this class's shared method.
                                    ' It is called with newPrice False, so overflow copies the
                                    ' current page and curRowNo moves to that page's first text
                                    ' row.
                                    InsertCopy(cell, curSheet, curPageNum, curRowNo, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                    FillCellData(cell, curSheet, dtMaterial.DefaultView(i).Row, curRowNo, ColCount, strFiled, intNumDigital, GLJPriceID)
                                    '插入序号
                                    If stType <> CStr(16) Then
                                        intNumberBegin = intNumberBegin + 1
                                        ' Style 10 writes no number; 20 writes "3", 30 "(3)", 40
                                        ' "3)". Style 50 writes the label at that position; beyond
                                        ' the last label, sql still holds the last text written.
                                        Select Case intOrderType
                                            Case 10

                                            Case 20
                                                sql = intNumberBegin.ToString
                                                cell.SetCellString(1, curRowNo, curSheet, sql)
                                            Case 30
                                                sql = "(" & intNumberBegin.ToString & ")"
                                                cell.SetCellString(1, curRowNo, curSheet, sql)
                                            Case 40
                                                sql = intNumberBegin.ToString & ")"
                                                cell.SetCellString(1, curRowNo, curSheet, sql)
                                            Case 50
                                                If UBound(strOrderType) >= intNumberBegin - 1 Then
                                                    sql = strOrderType(intNumberBegin - 1)
                                                End If
                                                cell.SetCellString(1, curRowNo, curSheet, sql)
                                        End Select
                                    End If

                                    curRowNo = curRowNo + 1

                                Next
                            End If
                        Next
                        ' Leaves one blank row between the detail lines and the summary.
                        curRowNo = curRowNo + 1

                        '汇总主材
                        Dim sqlSum As String = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), GLJPriceID, 1)
                        ' The summary query comes from the resource Report_ProjPrice_SumMaterial,
                        ' formatted with the price id and 1. Its rows carry Name, Unit, Amount,
                        ' Price, total and Memo.
                        Dim dsSum As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlSum).Tables(0)
                        ' A fresh copy per price keeps amounts from one price out of the next.
                        Dim dtGLJPriceResult As DataTable = dtGLJPrice.Copy
                        Dim dtSumMaterial As DataTable = dsSum
                        ' When the list is not limited to used materials, every main material is
                        ' listed and those used by this price take the summed values, matched by
                        ' name. If names repeat in the query result, the last match wins.
                        If Not blnUsed Then
                            For x As Integer = 0 To dtGLJPriceResult.Rows.Count - 1
                                For y As Integer = 0 To dsSum.Rows.Count - 1
                                    If dsSum.Rows(y)("Name") = dtGLJPriceResult.Rows(x)("Name") Then
                                        dtGLJPriceResult.Rows(x)("Amount") = dsSum.Rows(y)("Amount")
                                        dtGLJPriceResult.Rows(x)("Price") = dsSum.Rows(y)("Price")
                                        dtGLJPriceResult.Rows(x)("total") = dsSum.Rows(y)("total")
                                        dtGLJPriceResult.Rows(x)("unit") = dsSum.Rows(y)("unit")
                                    End If
                                Next
                            Next
                            dtSumMaterial = dtGLJPriceResult
                        End If

                        ' With no summary rows, neither the heading nor the total row is written.
                        If dtSumMaterial.Rows.Count > 0 Then
                            If newPriceTotal Then
                                ' The total row carries only zeros. FillCellData leaves zero
                                ' numbers blank, so the row shows just its label.
                                Dim drNewTotal As DataRow = dtSumMaterial.NewRow
                                drNewTotal("Amount") = 0
                                drNewTotal("Price") = 0
                                drNewTotal("total") = 0
                                drNewTotal("unit") = ""
                                drNewTotal("Memo") = ""
                                drNewTotal("Name") = "合    计"
                                dtSumMaterial.Rows.Add(drNewTotal)
                            End If

                            ReportCommon.InsertCopy(cell, curSheet, curPageNum, curRowNo, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                            ' The first two columns are merged so the title can sit across them.
                            .MergeCells(1, curRowNo, 2, curRowNo)
                            ' With a separate heading row, the title spans every column on its own
                            ' row. A second row then holds the column headings: number, name and
                            ' specification, unit, quantity, then unit price and total when prices
                            ' are shown. Without prices, the remark heading is placed in column 5
                            ' and columns 5–7 are merged.
                            If blnOtherRow Then

                                cell.SetCellString(1, curRowNo, 0, mainMaterialMemo)
                                .MergeCells(1, curRowNo, ColCount, curRowNo)
                                curRowNo = curRowNo + 1
                                cell.SetCellString(1, curRowNo, 0, "编号")
                                cell.SetCellString(2, curRowNo, 0, "名称及规格")
                                cell.SetCellString(3, curRowNo, 0, "单位")
                                cell.SetCellString(4, curRowNo, 0, "数量")
                                If blnNewStyle Then cell.SetCellString(7, curRowNo, 0, "备注")
                                If blnShowPrice Then
                                    cell.SetCellString(5, curRowNo, 0, "单价")
                                    cell.SetCellString(6, curRowNo, 0, "合计")
                                    cell.SetCellString(7, curRowNo, 0, "备注")
                                Else
                                    cell.SetCellString(5, curRowNo, 0, "备注")
                                    cell.MergeCells(5, curRowNo, 7, curRowNo)
                                End If
                                cell.SetCellAlign(4, curRowNo, 0, 36)
                                cell.SetCellAlign(5, curRowNo, 0, 36)
                                cell.SetCellAlign(6, curRowNo, 0, 36)
                                cell.SetCellAlign(7, curRowNo, 0, 36)
                                curRowNo = curRowNo + 1
                            Else

                                ' Without a separate heading row, the title and the column
                                ' headings share one row, and the title uses the merged columns
                                ' 1–2.
                                cell.SetCellString(1, curRowNo, 0, mainMaterialMemo)
                                cell.SetCellString(3, curRowNo, 0, "单位")
                                cell.SetCellString(4, curRowNo, 0, "数量")
                                If blnShowPrice Then
                                    cell.SetCellString(5, curRowNo, 0, "单价")
                                    cell.SetCellString(6, curRowNo, 0, "合计")
                                End If
                                If blnNewStyle Then cell.SetCellString(7, curRowNo, 0, "备注")
                                cell.SetCellAlign(4, curRowNo, 0, 36)
                                cell.SetCellAlign(5, curRowNo, 0, 36)
                                cell.SetCellAlign(6, curRowNo, 0, 36)
                                cell.SetCellAlign(7, curRowNo, 0, 36)
                                curRowNo = curRowNo + 1
                            End If
                        End If

                        ' Restarts the count of summary rows written for this price.
                        intNumberBegin = 0
                        Dim STH() As String = CType(strFiled.Clone(), String())
                        ' When the template puts the amount field directly after the price field,
                        ' the two entries are swapped so summary rows print quantity before unit
                        ' price, the order of the 数量 and 单价 headings above. STH is a copy, so
                        ' strFiled keeps the template's order for the body rows.
                        If Array.IndexOf(strFiled, "[amount]") - 1 = Array.IndexOf(strFiled, "[price]") Or _
                                 Array.IndexOf(strFiled, "[Amount]") - 1 = Array.IndexOf(strFiled, "[price]") Or _
                                 Array.IndexOf(strFiled, "[Amount]") - 1 = Array.IndexOf(strFiled, "[Price]") Or _
                                 Array.IndexOf(strFiled, "[amount]") - 1 = Array.IndexOf(strFiled, "[Price]") Then
                            ' The index comes from a case-insensitive scan starting at position 1,
                            ' and the last match is kept. For example, [price] at 4 and [amount]
                            ' at 5 give STH(4) = [amount] and STH(5) = [price].
                            Dim index As Integer = 0
                            For i = 1 To strFiled.Length - 1
                                If strFiled(i).ToLower() = "[amount]" Then
                                    index = i
                                End If
                            Next
                            STH(index) = "[price]"
                            STH(index - 1) = "[amount]"
                        End If


                        For i = 0 To dtSumMaterial.Rows.Count - 1
                            Dim strMemo As String
                            strMemo = dtSumMaterial.Rows(i)("Memo") & ""
                            ' Strips the tags [01] through [15] wherever they appear; "[03]Steel"
                            ' prints as "Steel".
                            strMemo = strMemo.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                            dtSumMaterial.Rows(i)("Memo") = strMemo
                            ' When prices are hidden, price and total are zeroed, so FillCellData
                            ' leaves both cells blank.
                            If Not blnShowPrice Then
                                dtSumMaterial.Rows(i)("price") = 0
                                dtSumMaterial.Rows(i)("total") = 0
                            End If
                            InsertCopy(cell, curSheet, curPageNum, curRowNo, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                            ' STH is used here so the summary rows follow the swapped field order.
                            FillCellData(cell, curSheet, dtSumMaterial.Rows(i), curRowNo, ColCount, STH, intNumDigital, GLJPriceID)
                            ' With a separate heading row, column 1 gets a 1-based sequence number
                            ' over whatever field filled it. Without prices, the memo is written
                            ' into the merged columns 5–7.
                            If blnOtherRow Then
                                cell.SetCellString(1, curRowNo, 0, 1 + i)
                                If Not blnShowPrice Then
                                    cell.MergeCells(5, curRowNo, 7, curRowNo)
                                    cell.SetCellString(5, curRowNo, 0, CStr(dtSumMaterial.Rows(i)("Memo")) & "")
                                    cell.SetCellAlign(5, curRowNo, 0, 33)
                                End If
                            End If
                            intNumberBegin = intNumberBegin + 1
                            curRowNo = curRowNo + 1
                        Next
                        ' Merges columns 5–7 on the rest of the page's text rows as well, so the
                        ' empty rows match the layout of the remark column.
                        For i = curRowNo To curPageNum * RowPageCount + RowTextCount + RowBegin - 1
                            If blnOtherRow And Not blnShowPrice Then
                                cell.MergeCells(5, i, 7, i)
                            End If
                        Next


                        curRowNo = curRowNo + 1
                    End If
                Next

            End With
        Catch ex As Exception
            ' drLJ is still Nothing only when the failure comes before the first bill item is
            ' taken.
            If drLJ Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & drLJ("code") & "  " & drLJ("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try


        Dim sp As New SetPage
        ' Page setup uses the final page count. The template page in rows 1 to RowPageCount is
        ' deleted only if at least one page was added after it.
        SetPage.setP(cell, curPageNum, RowPageCount)
        If curPageNum > 0 Then cell.DeleteRow(1, RowPageCount, 0)
        WriteWorkSheet = True


        ' Closes the progress form opened before the loop.
        FrmPB1.Close()
        FrmPB1 = Nothing
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the report form prefilled from the '@' load option, then the main-material dialog
    ''' prefilled from the '%@*' string. The '%@*' string is always saved. The '@' string is saved
    ''' only when the form's st is set and differs from the loaded text, and the return value tells
    ''' whether that happened.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim options As String
        Try
            ' If the load option cannot be read, options stays Nothing and the form opens with its
            ' own defaults.
            options = CStr(Me.LoadOption)
        Catch ex As Exception

        End Try
        Dim frmProjPrice As New frmReportProjPrice
        With frmProjPrice
            If Not options Is Nothing Then
                Try
                    ' Same field layout as in WriteWorkSheet. Parts 7 and 8 are only read when at
                    ' least nine parts exist, and WriteWorkSheet does not read them.
                    Dim op() As String = options.Split("@")

                    If op(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    ' This check box is only ever set here, never cleared, so without a "1" it
                    ' keeps the form's default state.
                    If op(1) = "1" Then .CheckBoxGlj.Checked = True
                    If op(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf op(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf op(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf op(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf op(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = op(3)
                    End If
                    If op(4) = "1" Then .checkGljDetail.Checked = True
                    If op(5) = "1" Then .CheckNotShowFeeBase.Checked = True
                    If op(6) = "1" Then .CheckBoxChange.Checked = True
                    If op.Length >= 9 Then
                        If op(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If op(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' The check box label is replaced with text meaning "do not print fee base" before the
            ' form is shown.
            .CheckBoxGlj.Text = "不打印取费基础"
            .ShowDialog()

        End With

        Dim FirnewStyle As Boolean = True
        Dim FirshowOtherRow As Boolean = False
        Dim oldOption As String = Me.GeteOptionAddPar
        Dim sb As String = "%@*"
        Dim oldOptions() As String = Split(oldOption, sb)
        Dim newStyle As Boolean
        Dim blnShowPrice As Boolean
        ' On the first run the dialog opens blank; otherwise it is prefilled from the saved parts.
        ' FirnewStyle carries the only-used check (part 3) and newStyle the memo check (part 4),
        ' the same parts WriteWorkSheet reads into blnUsed and blnNewStyle.
        If oldOptions.Length < 5 Then
            Dim frmOption As New frmPriceZCSetup
            frmOption.ShowDialog()
            mainMaterialMemo = frmOption.TextBox1.Text
            blnShowPrice = frmOption.CheckBox1.Checked
            FirshowOtherRow = frmOption.CkbOtherRow.Checked
            FirnewStyle = frmOption.CkbOnlyUsed.Checked
            newStyle = frmOption.CheckMemo.Checked
            frmOption.Close()
        Else
            mainMaterialMemo = oldOptions(0)
            If oldOptions(1) <> "1" Then
                blnShowPrice = False
            Else
                blnShowPrice = True
            End If

            If oldOptions(2) <> "1" Then
                FirshowOtherRow = False
            Else
                FirshowOtherRow = True
            End If

            If oldOptions(3) <> "1" Then
                FirnewStyle = False
            Else
                FirnewStyle = True
            End If

            If oldOptions(4) <> "1" Then
                newStyle = False
            Else
                newStyle = True
            End If

            Dim frmOption As New frmPriceZCSetup
            With frmOption
                .TextBox1.Text = mainMaterialMemo
                .CheckBox1.Checked = blnShowPrice
                .CkbOtherRow.Checked = FirshowOtherRow
                .CkbOnlyUsed.Checked = FirnewStyle
                .CheckMemo.Checked = newStyle
                .ShowDialog()
                mainMaterialMemo = .TextBox1.Text
                blnShowPrice = .CheckBox1.Checked
                FirshowOtherRow = .CkbOtherRow.Checked
                FirnewStyle = .CkbOnlyUsed.Checked
                newStyle = .CheckMemo.Checked
            End With
            frmOption.Close()

        End If
        ' The title is followed by four flags. For example, title "Main materials" with price on,
        ' heading row off, only used on and memo off gives "Main materials%@*1%@*0%@*1%@*0". A
        ' title containing "%@*" would shift the parts when the string is read back.
        Dim option1 As String = mainMaterialMemo
        If blnShowPrice Then
            option1 = option1 & sb & "1"
        Else
            option1 = option1 & sb & "0"
        End If
        If FirshowOtherRow Then
            option1 = option1 & sb & "1"
        Else
            option1 = option1 & sb & "0"
        End If
        If FirnewStyle Then
            option1 = option1 & sb & "1"
        Else
            option1 = option1 & sb & "0"
        End If
        If newStyle Then
            option1 = option1 & sb & "1"
        Else
            option1 = option1 & sb & "0"
        End If
        Me.SaveOptionAddPar(option1)

        ' A False return still leaves the '%@*' string saved just above.
        If Not frmProjPrice.st Is Nothing AndAlso Not frmProjPrice.st.Equals(options) Then
            Me.SaveOption(frmProjPrice.st)
            Return True
        Else
            frmProjPrice = Nothing
            Return False
        End If
    End Function

    ''' <summary>
    ''' Moves writing to a new page when curRow is -1 or past the last text row of page iPageCount.
    ''' With 40 rows per page, RowBegin 6 and 30 text rows on page 1, the last text row is 75, so 76
    ''' triggers a page. newPrice copies the template page (rows 1–40); otherwise the current page
    ''' is copied, with its header already filled. The rows are then appended at the end with a page
    ''' break, and the page count goes up. curRow becomes the new first text row (86 here), and its
    ''' text area is cleared. Errors are swallowed.
    ''' </summary>
    Public Shared Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        Try
            With cell
                If curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1 Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If

                    .ReDraw()
                    Try
                        ' A failure to insert rows is ignored, and the paste below still runs.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try

                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin

                    '清除区域内数据
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)

                End If
            End With
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Scans the head rows and the bottom rows of one page and expands the first {…} placeholder in
    ''' each cell. {deunit} and {DECODE} are matched case-insensitively, {DECODEANDNUM} only in
    ''' exact capitals. The two code forms list the ration codes of the row's price joined by
    ''' commas; the second also appends "*amount" to each code. Only changed cells are written back,
    ''' and any error ends the scan quietly.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim cRow As Integer, cCol As Integer
            With cell
                For cRow = RowHeadBegin To RowBottonEnd
                    ' Jumps from just past the head rows straight to the first bottom row, so the
                    ' text area is never touched.
                    If cRow = RowHeadEnd + 1 Then cRow = RowBottonBegin
                    For cCol = 1 To .GetCols(curSheet) - 1
                        Dim strValue As String = (.GetCellString(cCol, cRow, curSheet) & "")
                        Dim strValueOld As String = strValue
                        If InStr(strValue, "{") > 0 And InStr(strValue, "}") > 0 And InStr(strValue, "{") < InStr(strValue, "}") Then
                            Dim deCode As String
                            ' InStr is 1-based and Substring 0-based, hence the -1. In
                            ' "Unit:{deunit}", "{" is at 6 and "}" at 13, so Substring(5, 8) gives
                            ' "{deunit}".
                            deCode = strValue.Substring(InStr(strValue, "{") - 1, InStr(strValue, "}") - InStr(strValue, "{") + 1)
                            If deCode.ToUpper = "{deunit}".ToUpper Then
                                ' The text between the braces is used as the column name of the
                                ' row.
                                strValue = Replace(strValue, deCode, dtRow(deCode.Substring(1, deCode.Length - 2)))
                            ElseIf deCode.ToUpper = "{DECODE}" Then
                                Dim strSql As String
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                     " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                Dim dr As DataRow
                                Dim str, str1 As String
                                str = ""
                                For Each dr In dt.Rows
                                    str1 = Trim(dr(0))
                                    ' Codes longer than two characters lose a leading non-digit,
                                    ' and a second one if that is also a non-digit. "AB1234"
                                    ' becomes "1234", "A-12" becomes "12", and "12-3" and "AB"
                                    ' stay as they are.
                                    If str1.Length > 2 AndAlso (Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9") Then
                                        str1 = Right(str1, str1.Length - 1)
                                        If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                            str1 = Right(str1, str1.Length - 1)
                                        End If
                                    End If
                                    str = str & "," & str1
                                Next
                                ' Drops the leading comma, so codes X101 and X102 yield "101,102";
                                ' with no rations the placeholder becomes empty.
                                If str.Length > 0 Then str = Right(str, str.Length - 1)
                                strValue = Replace(strValue, deCode, str)
                            ElseIf deCode = "{DECODEANDNUM}" Then

                                Dim strSql As String
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                    " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                Dim dr As DataRow
                                Dim str, str1 As String
                                str = ""
                                For Each dr In dt.Rows
                                    str1 = Trim(dr(0))
                                    If str1.Length > 2 AndAlso (Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9") Then
                                        str1 = Right(str1, str1.Length - 1)
                                        If Left(str1, 1) <> "0" And Left(str1, 1) <> "1" And Left(str1, 1) <> "2" And Left(str1, 1) <> "3" And Left(str1, 1) <> "4" And Left(str1, 1) <> "5" And Left(str1, 1) <> "6" And Left(str1, 1) <> "7" And Left(str1, 1) <> "8" And Left(str1, 1) <> "9" Then
                                            str1 = Right(str1, str1.Length - 1)
                                        End If
                                    End If
                                    ' Val turns an empty or non-numeric amount into 0; X101 with
                                    ' amount 2.5 gives "101*2.5".
                                    str = str & "," & str1 & "*" & Val(Trim(dr(1) & ""))
                                Next
                                If str.Length > 0 Then str = Right(str, str.Length - 1)
                                strValue = Replace(strValue, deCode, str)
                            End If
                        End If
                        If strValueOld <> strValue Then .SetCellString(cCol, cRow, curSheet, strValue)
                    Next
                Next
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' For columns 1 to ColCount, strips the brackets from strFiled(i), so "[price]" gives "price";
    ''' entries of two characters or fewer are skipped. "memo" (exact lower case) is looked up in
    ''' dtMemo by price id and the row's name. usercode is written as text. Other numbers are
    ''' written as doubles only when non-zero, and other values as text. DBNull leaves the cell
    ''' empty. Each column has its own handler, so one bad field does not stop the row.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try
            Dim strField As String
            Dim decValue As Decimal
            Dim strValue As String
            With cell
                For i As Integer = 1 To ColCount
                    Try
                        If strFiled(i).Length > 2 Then
                            strField = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If strField = "memo" Then
                                If dtMemo Is Nothing Then
                                    Dim sqlMemo As String
                                    ' Joins ration-detail memos to names taken from five code
                                    ' tables, for every price at once, keeping only non-blank
                                    ' memos.
                                    sqlMemo = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , " & _
                                             "(select manualcode gljcode,name from PriceManual " & _
                                             " union select materialcode gljcode,name from priceMaterial " & _
                                             " union select machinecode gljcode,name from pricemachine " & _
                                             " union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C " & _
                                            "where a.rationid=b.rationid  and a.memo<>''" & _
                                             " and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlMemo).Tables(0)
                                End If
                                ' Quotes in the name are doubled for the filter, so Steel 5'
                                ' becomes 'Steel 5'''. Only the first matching memo is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & CStr(DtRow("name") & "").Replace("'", "''") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If
                            Else
                                If Not DtRow(strField) Is DBNull.Value Then


                                    If strField = "usercode" Then
                                        strValue = DtRow(strField)
                                        .SetCellString(i, curRow, curSheet, strValue)
                                    Else


                                        If IsNumeric(DtRow(strField)) Then
                                            decValue = DtRow(strField)


                                            ' Zero values leave the cell blank rather than
                                            ' printing 0.
                                            If decValue <> 0 Then

                                                .SetCellDouble(i, curRow, curSheet, decValue)
                                            End If
                                        Else
                                            strValue = DtRow(strField)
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

    End Function

End Class
