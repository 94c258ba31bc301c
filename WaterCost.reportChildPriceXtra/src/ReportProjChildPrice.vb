' Builds a child unit-price analysis report in a Cell worksheet. WriteWorkSheet reads the saved
' options and queries every price/ration pair whose ration has subprice = 1. For each pair it
' computes fees through ProjFee and writes one block: template rows are copied, then header, fee,
' detail and total rows are filled. ReportFillHeadBottonOther replaces {...} placeholders in a
' block's header and bottom rows, and FillCellData writes one DataRow into one sheet row by
' matching template field names. SetReportFormat edits the '@'-separated option string that
' WriteWorkSheet splits, and the dtMemo field caches memo rows across FillCellData calls.
Imports WaterCost.Module
Imports WaterCost.Win
Imports WaterCost.Report

Public Class ReportProjChildPrice
    Inherits ReportBase

    ''' <summary>
    ''' Memo lookup cache for FillCellData. It is filled by the first "memo" column it meets and
    ''' reset to Nothing at the start of every WriteWorkSheet run, so each report run queries the
    ''' memos once.
    ''' </summary>
    Private dtMemo As DataTable

    ''' <summary>
    ''' Hands the item to ReportBase; the _item connection used by the queries below comes from
    ''' there.
    ''' </summary>
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B09、子单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''返回对应的模板文件名
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "子单价分析表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Writes every price/ration pair as a block whose rows are offset by jjjjj * RowHeadBegin. For
    ''' example, with jjjjj = 2, RowHeadBegin = 20, RowHeadEnd = 5 and RowBottonBegin = 10, the
    ''' header spans rows 41 to 45, fee rows start at 45, the bottom part starts at 55 and the block
    ''' ends at 60. Returns True even when an error stopped the loop.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim j As Integer
        Dim MngPrice As Integer
        Dim PriceID As Integer

        Dim dtFee As DataTable
        Dim dtF As DataTable
        Dim dtRation As DataTable

        Dim dtFeeFetch As DataTable
        Dim View1 As DataView

        Dim RecdRow As Integer
        Dim RowFeiInto As Integer
        Dim jjjjj As Integer
        Dim RowHeadBegin, RowHeadEnd, RowBottonBegin, ColNum As Integer

        ' Clearing the cache makes the first memo column of this run reload memo rows from the
        ' database.
        dtMemo = Nothing
        ' Defaults used when the option string is missing or too short: price columns kept, no
        ' swap, and both total/unit-price rows enabled.
        Dim IsNoprice As Boolean = True
        Dim IsShowGLj As Boolean = False
        Dim minusBool As Boolean = True
        Dim minusBool1 As Boolean = True

        Dim frm As New frmReportPB()
        Dim option1 As String = MyBase.LoadOption

        ' Option fields by index: 4 is the detail mode (1 or other), 6 and 7 are "1"/other flags,
        ' and 8 and 9 are read only when at least ten fields exist. Any exception, such as a short
        ' string, is swallowed, so values parsed before the failure stay and the rest keep their
        ' defaults.
        Try
            Dim StrParam() As String = option1.Split("@")
            MngPrice = Int(StrParam(4))
            If StrParam(6) = "1" Then
                IsNoprice = False
            End If
            If StrParam(7) = "1" Then
                IsShowGLj = True
            End If
            If StrParam.Length >= 10 Then
                If StrParam(8) = "1" Then
                    minusBool = True
                Else
                    minusBool = False
                End If
                If StrParam(9) = "1" Then
                    minusBool1 = True
                Else
                    minusBool1 = False
                End If
            End If
        Catch ex As Exception
        End Try

        frm.Show()
        ' One row per (price, ration) pair where the ration has subprice = 1, ordered by priceid
        ' then rationid. Both deunit and rationunit are aliases of the ration's unit, so they
        ' always hold the same text.
        Dim StrSql As String = "select a.priceid,a.feesortid,  d.code  ,d.name,d.unit ,d.price , a.constructplan,  " + _
                               "c.rationid,c.rationcode,c.name rationname ,c.unit deunit ,c.unit rationunit   " + _
                                 "from   ProjPrice A,ProjPriceAndRation B,ProjRation C ,  " + _
                                 "ProjTable D  where(a.priceid = b.priceid And b.rationid = c.rationid And c.subprice = 1) and a.priceid=d.priceid order by a.priceid,C.Rationid"
        ' Each row of dtPrice drives one block and one step of the progress form.
        Dim dtPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, StrSql).Tables(0)

        Dim selPrice As String
        Dim dsTmp As DataSet

        selPrice = " select * from ItemSetup "

        '得到工料机设置行号
        dsTmp = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, selPrice)
        Dim rowSetup As DataRow = dsTmp.Tables(0).Rows(0)

        Try
            With cell
                RecdRow = beginSheetIndex
                Dim FiledArr() As String
                Dim NumDig() As Integer
                ' RowHeadBegin, RowHeadEnd, RowBottonBegin, ColNum, FiledArr and NumDig get no
                ' other assignment in this method, so the block geometry and the field names used
                ' below come from this call.
                ReportCommon.ReportGetTableProperty(cell, RecdRow, RowHeadBegin, RowBottonBegin, ColNum, RowHeadEnd, FiledArr, NumDig, True)
                ReportCommon.ReportSetcolumNumdig(_item, cell, RecdRow, FiledArr, RowHeadEnd, RowBottonBegin, ColNum)

                '进度显示
                frm.setPB(dtPrice.Rows.Count, 0, Me.ReportName)

                ' Falls back to the sheet's column count when no template field is named TOTAL.
                Dim Price_Col As Integer = .GetCols(RecdRow)

                ' Finds the column whose field, with brackets removed and case ignored, is
                ' "TOTAL"; "[total]" and "[Total]" both match, and the first match wins.
                For j = 0 To FiledArr.Length - 1
                    If FiledArr(j) IsNot Nothing Then
                        If FiledArr(j).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                            Price_Col = j
                            Exit For
                        End If
                    End If
                Next

                For Each RowPrice As DataRow In dtPrice.Rows 'dtPrice条数
                    ' Conversion rate for the unit price, kept at 1 when the query fails. Only the
                    ' first of the three selected values is used: the prefix number of the ration
                    ' unit.
                    Dim dtRate As Double = 1
                    Try
                        dtRate = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", RowPrice.Item("Deunit").ToString().Replace("'", "''"), RowPrice.Item("unit").ToString().Replace("'", "''"))).Tables(0).Rows(0).Item(0)
                    Catch ex As Exception
                    End Try

                    ' When PBAdd returns True the remaining prices are skipped and the report
                    ' closes with the blocks written so far.
                    If frm.PBAdd(1) Then
                        Exit For
                    End If

                    PriceID = RowPrice.Item("priceid")
                    Dim RationID As Object = RowPrice.Item("rationID")
                    '得到费用
                    Dim jjjjjFeesortId As Integer = CType(RowPrice.Item("FeesortId"), Integer)

                    ' A ProjFee is built per row from its fee-sort id. LoadRationFee fills dtFee,
                    ' dtF and dtRation for this price and ration, and ComputeFee runs after the
                    ' constants are reset so TheValue and TheBaseValue reflect this ration.
                    Dim fee As ProjFee = ProjFee.GetProjFee(_item.Connection, jjjjjFeesortId)

                    fee.LoadRationFee(PriceID, RationID, dtFee, dtF, dtRation)
                    fee.ResetConstValues()

                    fee.ComputeFee()

                    ' Column 5 of each fee row receives the computed value for the name in column
                    ' 1. Rows whose column 2 is "%" also get their base value in column 3.
                    For i As Integer = 0 To dtFee.Rows.Count - 1
                        dtFee.Rows(i).Item(5) = fee.TheValue(dtFee.Rows(i).Item(1))
                        If "%".Equals(dtFee.Rows(i).Item(2)) Then
                            dtFee.Rows(i).Item(3) = fee.TheBaseValue(dtFee.Rows(i).Item(1))
                        End If

                    Next

                    Dim SortType As String

                    Dim DsFeeRules As DataSet
                    Dim DsFeeRulesSort As DataSet

                    Dim strFeesortid As String

                    ' The fetch-fee rules for this fee sort, ordered by TreeCode. They are later
                    ' filtered by fee name to read each fee's calbase.
                    strFeesortid = String.Format("Select * from ItemFetchFee where FeeSortID={0} order by FeeSortID,   TreeCode", jjjjjFeesortId)
                    DsFeeRules = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strFeesortid)
                    dtFeeFetch = DsFeeRules.Tables(0)

                    SortType = String.Format("select CalFormula from dbo.ItemFetchFeeSort where FeeSortID ={0} ", jjjjjFeesortId)
                    DsFeeRulesSort = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SortType)

                    ' The CalFormula of the fee sort names the fee whose total becomes the block's
                    ' {PRICE}. If no fee row has that name, the last row of dtFee is used. The
                    ' sort table must return a row, or the exception ends the whole report.
                    Dim seladdr As DataRow() = dtFee.Select(String.Format("Name='{0}'", DsFeeRulesSort.Tables(0).Rows(0).Item(0)))
                    '找到人工费 

                    Dim strperson As Double = 0

                    If seladdr.Length <= 0 Then
                        strperson = dtFee.Rows(dtFee.Rows.Count - 1).Item("total")
                    Else
                        strperson = seladdr(0).Item("total")
                    End If

                    ' Passing -1 as the row inserts a fresh copy of the whole block template
                    ' before its placeholders are filled.
                    ReportCommon.InsertCopy(cell, RecdRow, jjjjj, -1, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, True)

                    ' Argument order: the block's first header row, header end, bottom start and
                    ' block end, computed from jjjjj as traced at the method.
                    ReportFillHeadBottonOther(_item, cell, RecdRow, RowPrice, jjjjj * RowHeadBegin + 1, jjjjj * RowHeadBegin + RowHeadEnd, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin, (jjjjj + 1) * RowHeadBegin, strperson)
                    ReportCommon.ReportFillHeadBotton(_item, cell, RecdRow, RowPrice, jjjjj * RowHeadBegin + 1, jjjjj * RowHeadBegin + RowHeadEnd, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin, (jjjjj + 1) * RowHeadBegin)

                    ' Fee rows are written from the last header row onward, and the template's
                    ' bottom area is cleared first so old contents are not mixed with new rows.
                    RowFeiInto = jjjjj * RowHeadBegin + RowHeadEnd
                    .ClearArea(1, RowFeiInto, ColNum, RowFeiInto + RowBottonBegin - 1, RecdRow, 1)
                    Dim TmpCode As String = ""

                    For Each rowDefine As DataRow In dtFee.Rows
                        Dim jjj As Integer = 0
                        ' The two adjustments can both apply. With price 12 and amount 3, the
                        ' first moves price into amount (amount 12, price 0), then the swap gives
                        ' amount 0 and price 12. Only "%" rows with a non-null price are touched.
                        If Not IsNoprice AndAlso (rowDefine.Item("unit") = "%" And Not rowDefine.Item("price") Is DBNull.Value) Then
                            rowDefine.Item("amount") = rowDefine.Item("price")
                            rowDefine.Item("price") = 0
                        End If
                        If IsShowGLj AndAlso (rowDefine.Item("unit") = "%" And Not rowDefine.Item("price") Is DBNull.Value) Then
                            Dim temppp As Object = rowDefine.Item("amount")
                            rowDefine.Item("amount") = rowDefine.Item("price")
                            rowDefine.Item("price") = temppp

                        End If

                        ' A formula type of "16" is not written as a row itself; its UserCode is
                        ' split on spaces so the parts can be given one by one to its detail rows.
                        SortType = fee.GetFormulaType(rowDefine.Item(1))
                        If Not SortType = "16" Then     '可以不用设置和取费不一样
                            ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)
                            ReportCommon.FillCellData(cell, RecdRow, rowDefine, RowFeiInto, ColNum, FiledArr, NumDig)
                            RowFeiInto = RowFeiInto + 1
                        End If

                        Dim ssg() As String = Nothing
                        If SortType = "16" Then
                            ssg = CType(rowDefine.Item("UserCode"), String).Split(" ")
                        End If

                        '有细分
                        View1 = dtFeeFetch.DefaultView
                        View1.RowFilter = "Name='" & rowDefine.Item("Name") & "'"
                        ' Fees whose calbase contains the {甲供材料原价} placeholder list ration rows
                        ' under them. Every other fee lists dtF detail rows filtered by GljSort.
                        If Replace(View1.Item(0).Row.Item("calbase"), "{甲供材料原价}", "") <> View1.Item(0).Row.Item("calbase") Then
                            ' Rewrites the total of the fee row just written with zero hiding
                            ' turned on, so a zero total shows blank.
                            Dim feenumber As Decimal = cell.GetCellDouble(Price_Col, RowFeiInto - 1, RecdRow)
                            cell.SetCellDouble(Price_Col, RowFeiInto - 1, RecdRow, feenumber)
                            cell.SetCellHideZero(Price_Col, RowFeiInto - 1, RecdRow, 1)
                            ' fnumberss keeps the original code, including any trailing "." or
                            ' "*", even after the cell copy loses it. The numbering below tests
                            ' that suffix.
                            Dim fnumberss As String = cell.GetCellString(1, RowFeiInto - 1, RecdRow)

                            If fnumberss.EndsWith(".") Then
                                cell.SetCellString(1, RowFeiInto - 1, RecdRow, fnumberss.Substring(0, fnumberss.Length - 1))
                            End If
                            If fnumberss.EndsWith("*") Then
                                cell.SetCellString(1, RowFeiInto - 1, RecdRow, fnumberss.Replace("*", ""))
                            End If
                            jjj = 0

                            If Not dtRation Is Nothing AndAlso dtRation.Rows.Count >= 1 Then
                                If MngPrice = 1 AndAlso SortType <> "" Then
                                    For i As Integer = 0 To dtRation.Rows.Count - 1

                                        ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)
                                        FillCellData(cell, RecdRow, dtRation.Rows(i), RowFeiInto, ColNum, FiledArr, NumDig, PriceID)
                                        RowFeiInto = RowFeiInto + 1
                                    Next
                                End If
                                ' Ration rows under a fee get codes built from the fee's code.
                                ' "3." gives "3.1", "3.2", …, while "3*" gives "1", "2", …. A code
                                ' without either suffix leaves the codes FillCellData wrote.
                                If MngPrice <> 1 Then
                                    jjj = 0
                                    For i As Integer = 0 To dtRation.Rows.Count - 1

                                        ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)
                                        FillCellData(cell, RecdRow, dtRation.Rows(i), RowFeiInto, ColNum, FiledArr, NumDig, PriceID)
                                        If Not SortType = "16" Then
                                            jjj = jjj + 1
                                            If fnumberss.EndsWith(".") Then
                                                TmpCode = fnumberss + jjj.ToString

                                                cell.SetCellString(1, RowFeiInto, RecdRow, TmpCode)
                                            End If
                                            If fnumberss.EndsWith("*") Then
                                                TmpCode = jjj.ToString

                                                cell.SetCellString(1, RowFeiInto, RecdRow, TmpCode)
                                            End If
                                        End If

                                        RowFeiInto = RowFeiInto + 1

                                    Next

                                End If
                            End If

                        Else

                            ' The filter string puts SortType inside an IN list, so it must be a
                            ' valid list of GljSort values. The filter stays on dtF.DefaultView
                            ' until the next fee sets it again.
                            If MngPrice = 1 Then
                                If SortType <> "" Then
                                    dtF.DefaultView.RowFilter = "GljSort in (" + SortType + ")"
                                    For iiii As Integer = 0 To dtF.DefaultView.Count - 1
                                        ' In this mode only the detail rows of a type "16" fee are
                                        ' written. Each takes the next space-separated part of the
                                        ' fee's UserCode while parts remain.
                                        If SortType = "16" Then
                                            If iiii < ssg.Length Then
                                                dtF.DefaultView.Item(iiii).Row.Item("UserCode") = ssg(iiii)
                                            End If
                                            ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)
                                            FillCellData(cell, RecdRow, dtF.DefaultView.Item(iiii).Row, RowFeiInto, ColNum, FiledArr, NumDig, PriceID)
                                            RowFeiInto = RowFeiInto + 1
                                        End If
                                    Next

                                End If
                            Else
                                If SortType <> "" Then
                                    dtF.DefaultView.RowFilter = "GljSort in (" + SortType + ")"
                                    For iiii As Integer = 0 To dtF.DefaultView.Count - 1
                                        ' With the price columns hidden, "%" detail rows are shown
                                        ' with zero price and amount and the unit changed to "元"
                                        ' before they are written.
                                        If Not IsNoprice AndAlso dtF.DefaultView.Item(iiii).Row("unit") = "%" Then
                                            dtF.DefaultView.Item(iiii).Row.Item("price") = 0
                                            dtF.DefaultView.Item(iiii).Row.Item("amount") = 0
                                            dtF.DefaultView.Item(iiii).Row.Item("unit") = "元"
                                        End If
                                        If SortType = "16" Then
                                            If iiii < ssg.Length Then
                                                dtF.DefaultView.Item(iiii).Row.Item("UserCode") = ssg(iiii)
                                            End If
                                        End If
                                        ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)
                                        FillCellData(cell, RecdRow, dtF.DefaultView.Item(iiii).Row, RowFeiInto, ColNum, FiledArr, NumDig, PriceID)
                                        RowFeiInto = RowFeiInto + 1
                                    Next

                                End If

                            End If
                        End If

                    Next

                    ' minusBool controls the total row and minusBool1 the unit-price row. With
                    ' both off the block keeps its template totals. Each branch scans upward from
                    ' the bottom start to the last header row for a label of "合计", "单价合计",
                    ' "建筑工程单价" or "安装工程单价" in column 2, with spaces removed.
                    If Not (Not minusBool And Not minusBool1) Then
                        If minusBool And Not minusBool1 Then
                            '第三行加减量
                            Dim aaa As Double = 0
                            ' Only the total is kept: the found row is cleared, and its value
                            ' moves to the last row before the bottom part, labelled "合计".
                            For ifor1 As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                If .GetCellString(2, ifor1, RecdRow).Replace(" ", "").Equals("合计") Or .GetCellString(2, ifor1, RecdRow).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, ifor1, RecdRow).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, ifor1, RecdRow).Replace(" ", "").Equals("安装工程单价") Then
                                    aaa = .GetCellDouble(Price_Col, ifor1, RecdRow)
                                    .ClearArea(0, ifor1, .GetCols(RecdRow), ifor1, RecdRow, 1)
                                    Exit For
                                End If
                            Next
                            .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, aaa)
                            .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, "合计")
                        ElseIf Not minusBool And minusBool1 Then
                            '去值总和
                            Dim sumtmp As Double = 0
                            Dim ff As Double
                            ' Only the unit price is kept: the total is read without clearing,
                            ' divided by dtRate and written under the label "单价". For example, a
                            ' total of 2500 with dtRate 100 gives 25.
                            For ifor As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                If .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("合计") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("安装工程单价") Then
                                    sumtmp = .GetCellDouble(Price_Col, ifor, RecdRow)
                                    Exit For
                                End If
                            Next
                            ff = sumtmp / dtRate
                            .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, ff)
                            .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, "单价")

                        ElseIf minusBool And minusBool1 Then
                            ' Both rows wanted and the fee rows ended before the last row of the
                            ' fee area. The old total row and any "单价" row are cleared, then the
                            ' total goes two rows above the bottom start and the unit price one
                            ' row above.
                            If RowFeiInto <= jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1 Then
                                '去值总和
                                Dim sumtmp As Double = 0
                                For ifor As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1 To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                    If .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("合计") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, ifor, RecdRow).Replace(" ", "").Equals("安装工程单价") Then
                                        sumtmp = .GetCellDouble(Price_Col, ifor, RecdRow)
                                        .ClearArea(0, ifor, .GetCols(RecdRow), ifor, RecdRow, 1)
                                        Exit For
                                    End If
                                Next
                                Dim ff As Double = sumtmp / dtRate
                                '删除单价
                                For iiiiff As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1 To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                    If .GetCellString(2, iiiiff, RecdRow).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, iiiiff, .GetCols(RecdRow), iiiiff, RecdRow, 1)
                                        Exit For
                                    End If
                                Next
                                .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 2, RecdRow, sumtmp)
                                .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 2, RecdRow, "合计")

                                .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, ff)
                                .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, "单价")
                            ElseIf RowFeiInto = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin Then
                                '去值总和
                                Dim sumtmp As Double = 0
                                For iff As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                    If .GetCellString(2, iff, RecdRow).Replace(" ", "").Equals("合计") Or .GetCellString(2, iff, RecdRow).Replace(" ", "").Equals("单价合计") Or .GetCellString(2, iff, RecdRow).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, iff, RecdRow).Replace(" ", "").Equals("安装工程单价") Then
                                        sumtmp = .GetCellDouble(Price_Col, iff, RecdRow)
                                        .ClearArea(0, iff, .GetCols(RecdRow), iff, RecdRow, 1)
                                        Exit For
                                    End If
                                Next
                                Dim ff As Double = sumtmp / dtRate
                                '删除单价
                                For jjjs As Integer = jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin To jjjjj * RowHeadBegin + RowHeadEnd Step -1
                                    If .GetCellString(2, jjjs, RecdRow).Replace(" ", "").Equals("单价") Then
                                        .ClearArea(0, jjjs, .GetCols(RecdRow), jjjs, RecdRow, 1)
                                        Exit For
                                    End If
                                Next

                                ReportCommon.InsertCopy(cell, RecdRow, jjjjj, RowFeiInto, RowHeadBegin, RowBottonBegin, RowHeadEnd, ColNum, False)

                                .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 2, RecdRow, sumtmp)
                                .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 2, RecdRow, "合计")

                                .SetCellDouble(Price_Col, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, ff)
                                .SetCellString(2, jjjjj * RowHeadBegin + RowHeadEnd + RowBottonBegin - 1, RecdRow, "单价")
                            End If
                        End If
                    End If

                    RowFeiInto = RowFeiInto + 1

                Next

            End With

        Catch ex As Exception
            ' Any failure inside the loop shows this message and ends the loop. Blocks written
            ' before it stay on the sheet.
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
        End Try

        ' Only when jjjjj ended above zero are RowHeadBegin rows, the height of one block, deleted
        ' starting at row 1.
        If jjjjj > 0 Then

            cell.DeleteRow(1, RowHeadBegin, 0)
        End If

        frm.Close()
        frm = Nothing
        Return True

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Loads the saved option string into the settings dialog and saves what the dialog returns.
    ''' Field 5 is never read here. Returning Nothing from this Boolean function gives False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim option1 As String
        Try
            option1 = MyBase.LoadOption
        Catch ex As Exception
        End Try

        '打开Setform窗体
        Dim frm As New frmReportProjPrice
        ' When the option string is missing, the dialog opens with its own defaults. A short
        ' string stops filling at the first missing index.
        If Not option1 Is Nothing Then
            Try

                Dim StrParam() As String = option1.Split("@")
                '第一个参数为汇总方式 0为全部汇总 1为按直接费，间接费汇总
                If StrParam(0) = "1" Then
                    frm.CheckBox1.Checked = True
                Else
                    frm.CheckBox1.Checked = False
                End If
                If StrParam(1) = "1" Then
                    frm.CheckBoxGlj.Checked = True
                End If
                '第二个参数为分页设置
                If StrParam(2) = "10" Then
                    frm.btn1.Checked = True
                ElseIf StrParam(2) = "20" Then
                    frm.btn2.Checked = True
                ElseIf StrParam(2) = "30" Then
                    frm.btn3.Checked = True
                ElseIf StrParam(2) = "40" Then
                    frm.btn4.Checked = True
                ElseIf StrParam(2) = "50" Then
                    frm.btn5.Checked = True
                    frm.TextBoxSplit.Text = StrParam(3)
                End If

                If StrParam(4) = "1" Then
                    frm.checkGljDetail.Checked = True
                End If

                If StrParam(6) = "1" Then
                    frm.CheckNotShowFeeBase.Checked = True
                End If
                If StrParam(7) = "1" Then
                    frm.CheckBoxChange.Checked = True
                End If

            Catch ex As Exception
            End Try
        End If

        frm.ShowDialog()

        ' The option is saved and True returned unless frm.st equals 0. A Nothing st also counts
        ' as set and is passed to SaveOption.
        If frm.st Is Nothing OrElse Not frm.st.Equals(0) Then
            MyBase.SaveOption(frm.st)
            frm.Dispose()
            Return True '只有在设置过参数的情况下才需要返回True
        End If

        frm.Dispose()
        frm = Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces {...} placeholders in the header rows RowHeadBegin..RowHeadEnd and the bottom rows
    ''' RowBottonBegin..RowBottonEnd. Rows between them are skipped by jumping i forward. Only the
    ''' first {...} in a cell is handled, and a cell is rewritten only when its text changed. All
    ''' exceptions are swallowed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
                                   ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, _
                                   ByVal RowBottonEnd As Integer, ByVal price As Double)

        Try
            '填写表头部分
            Dim i, j As Integer
            Dim strOldText, strText, strField As String
            Dim intNumDig As Integer
            Dim Price1 As Decimal
            Dim baseUnit As Double
            Dim strBaseUnit As String
            Dim strUnitNum As String
            Dim dtMater As DataTable
            Dim selstr As String
            Dim strGljcode As String
            Dim strGljcodeNum As String
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    ' Column 0 is never scanned; columns run from 1 to one less than the sheet's
                    ' column count.
                    For j = 1 To .GetCols(curSheet) - 1
                        strOldText = .GetCellString(j, i, curSheet) & ""
                        strText = strOldText
                        If InStr(strOldText, "{") > 0 And InStr(strOldText, "}") > 0 And _
                            InStr(strOldText, "{") < InStr(strOldText, "}") Then
                            strField = strOldText.Substring(InStr(strOldText, "{") - 1, InStr(strOldText, "}") - InStr(strOldText, "{") + 1)
                            ' {PRICE} replaces the whole cell text, not just the placeholder, with
                            ' the price rounded to the cell's digit setting.
                            If strField.ToUpper = "{PRICE}".ToUpper Then
                                intNumDig = .GetCellDigital(j, i, curSheet)
                                Price1 = WinUtility.RoundEx(price, intNumDig)
                                strText = Price1.ToString
                            ElseIf strField.ToUpper = "{PRICE/unitnum}".ToUpper Then
                                ' Val reads the leading number of the unit. For "100m3" with price
                                ' 2500 the cell shows 25; for a unit without a leading number the
                                ' price is shown unchanged.
                                baseUnit = Val(dtRow.Item("rationunit"))
                                If baseUnit > 0 Then
                                    baseUnit = Format(price / baseUnit, "0.00")
                                Else
                                    baseUnit = price
                                End If
                                strText = Replace(strText, strField, baseUnit.ToString)
                            ElseIf strField.ToUpper = "{debaseunit}".ToUpper Then
                                ' Removes the unit's leading number from the unit text, so "100m3"
                                ' becomes "m3". Units without a number are left whole.
                                baseUnit = Val(dtRow.Item("rationunit"))
                                strBaseUnit = dtRow.Item("deunit")
                                If baseUnit > 0 Then
                                    strBaseUnit = Replace(strBaseUnit, baseUnit.ToString, "")
                                End If
                                strText = Replace(strText, strField, strBaseUnit)
                            ElseIf strField.ToUpper = "{deunit}".ToUpper Then
                                strText = Replace(strText, strField, dtRow.Item(strField.Substring(1, strField.Length - 2)))
                            ElseIf strField.ToUpper = "{DECODE}" Then
                                ' Codes longer than two characters lose up to two leading
                                ' non-digit characters. For example, "AB1234" becomes "1234" and
                                ' "A0123" becomes "0123".
                                strUnitNum = Trim(dtRow.Item("rationcode"))
                                If strUnitNum.Length > 2 Then
                                    If Not Left(strUnitNum, 1) = "0" And Not Left(strUnitNum, 1) = "1" And Not Left(strUnitNum, 1) = "2" _
                                        And Not Left(strUnitNum, 1) = "3" And Not Left(strUnitNum, 1) = "4" And Not Left(strUnitNum, 1) = "5" _
                                        And Not Left(strUnitNum, 1) = "6" And Not Left(strUnitNum, 1) = "7" And Not Left(strUnitNum, 1) = "8" _
                                        And Not Left(strUnitNum, 1) = "9" Then
                                        strUnitNum = Microsoft.VisualBasic.Right(strUnitNum, strUnitNum.Length - 1)
                                        If Not Left(strUnitNum, 1) = "0" And Not Left(strUnitNum, 1) = "1" And Not Left(strUnitNum, 1) = "2" _
                                            And Not Left(strUnitNum, 1) = "3" And Not Left(strUnitNum, 1) = "4" And Not Left(strUnitNum, 1) = "5" _
                                            And Not Left(strUnitNum, 1) = "6" And Not Left(strUnitNum, 1) = "7" And Not Left(strUnitNum, 1) = "8" _
                                            And Not Left(strUnitNum, 1) = "9" Then
                                            strUnitNum = Microsoft.VisualBasic.Right(strUnitNum, strUnitNum.Length - 1)
                                        End If
                                    End If
                                End If
                                ' The code is joined with a leading comma, which is then cut off,
                                ' so a single code appears without the comma.
                                strGljcode = strGljcode + "," + strUnitNum
                                If strGljcode.Length > 0 Then
                                    strGljcode = Microsoft.VisualBasic.Right(strGljcode, strGljcode.Length - 1)
                                End If
                                strText = Replace(strText, strField, strGljcode)
                            ElseIf strField = "{DECODEANDNUM}" Then
                                selstr = "select A.rationcode , B.amount " + _
                                                 " from ProjRation A, ProjPriceAndRation B " + _
                                                 " where  " + _
                                                 " a.rationid=B.rationid and " + _
                                                 " B.priceid=" & CInt(dtRow.Item("priceId"))
                                dtMater = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, selstr).Tables(0)
                                Dim drr As DataRow
                                For Each drr In dtMater.Rows
                                    strUnitNum = Trim(drr.Item(0))
                                    If strUnitNum.Length > 2 Then
                                        If Not Left(strUnitNum, 1) = "0" And Not Left(strUnitNum, 1) = "1" And Not Left(strUnitNum, 1) = "2" _
                                        And Not Left(strUnitNum, 1) = "3" And Not Left(strUnitNum, 1) = "4" And Not Left(strUnitNum, 1) = "5" _
                                        And Not Left(strUnitNum, 1) = "6" And Not Left(strUnitNum, 1) = "7" And Not Left(strUnitNum, 1) = "8" _
                                        And Not Left(strUnitNum, 1) = "9" Then
                                            strUnitNum = Microsoft.VisualBasic.Right(strUnitNum, strUnitNum.Length - 1)
                                            If Not Left(strUnitNum, 1) = "0" And Not Left(strUnitNum, 1) = "1" And Not Left(strUnitNum, 1) = "2" _
                                        And Not Left(strUnitNum, 1) = "3" And Not Left(strUnitNum, 1) = "4" And Not Left(strUnitNum, 1) = "5" _
                                        And Not Left(strUnitNum, 1) = "6" And Not Left(strUnitNum, 1) = "7" And Not Left(strUnitNum, 1) = "8" _
                                        And Not Left(strUnitNum, 1) = "9" Then
                                                strUnitNum = Microsoft.VisualBasic.Right(strUnitNum, strUnitNum.Length - 1)
                                            End If
                                        End If
                                    End If
                                    strGljcodeNum = strGljcodeNum & "," & strUnitNum & "*" & CStr(Val(Trim(drr.Item(1) & "")))
                                Next
                                ' Drops the leading comma left by the first append.
                                If strGljcodeNum.Length > 0 Then
                                    strGljcodeNum = Microsoft.VisualBasic.Right(strGljcodeNum, strGljcodeNum.Length - 1)
                                End If
                                strText = Replace(strText, strField, strGljcodeNum)
                            End If
                        End If
                        If strOldText <> strText Then
                            .SetCellString(j, i, curSheet, strText)
                        End If
                    Next
                Next
            End With

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Writes one DataRow into sheet row curRow for columns 1..ColCount. Each field name is the
    ''' template entry with its first and last characters (the brackets) removed. Zero numbers and
    ''' DBNull values leave the cell empty, and an error in one column, such as a missing field,
    ''' only skips that column.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
                             ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital As Integer(), ByVal PriceID As Integer)
        Try

            Dim strCol As String
            Dim Num1 As Decimal
            With cell
                For j As Integer = 1 To ColCount
                    Try
                        If strFiled(j).Length > 2 Then
                            strCol = strFiled(j).Substring(1, strFiled(j).Length() - 2)
                            If strCol = "memo" Then
                                ' Loads every non-blank memo of ration details, joined to price,
                                ' material, machine, assort and semi-price names by code, once per
                                ' report run.
                                If dtMemo Is Nothing Then
                                    Dim strMemo As String
                                    strMemo = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , " & _
                                                 "(select manualcode gljcode,name from PriceManual " & _
                                                 " union " & _
                                                 "select materialcode gljcode,name from priceMaterial " & _
                                                 " union " & _
                                                 "select machinecode gljcode,name from pricemachine " & _
                                                 " union " & _
                                                 "select assortcode gljcode,name from priceassort " & _
                                                 "union select Pricecode gljcode,name from ProjSemiPrice) as C where " & _
                                                 "a.rationid=b.rationid " & _
                                                 " and a.memo<>'' " & _
                                                 "and ltrim(rtrim(a.memo))<>'' " & _
                                                 "and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strMemo).Tables(0)
                                End If
                                ' Picks the memo for this price whose resource name equals the
                                ' row's name. Only the first match is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & DtRow.Item("name") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then '填入Cell
                                    .SetCellString(j, curRow, curSheet, dtMemo.DefaultView(0).Row.Item("memo"))
                                End If

                            ElseIf Not DtRow.Item(strCol) Is DBNull.Value Then
                                ' Numeric text is written as a number unless it is zero; anything
                                ' else is written as text.
                                If IsNumeric(DtRow.Item(strCol)) Then
                                    Num1 = DtRow.Item(strCol)
                                    If Num1 <> 0 Then
                                        .SetCellDouble(j, curRow, curSheet, Num1)
                                    End If
                                Else
                                    Dim strNum1 As String = DtRow.Item(strCol)
                                    .SetCellString(j, curRow, curSheet, strNum1)
                                End If

                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + "出错了3   " + vbCr + ex.Message)
        End Try

    End Function
End Class
