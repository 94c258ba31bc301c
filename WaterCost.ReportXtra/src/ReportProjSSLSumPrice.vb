' Builds the intermediate-unit-price summary sheet. Each ProjSemiPrice record gets one body row in
' price-code order. The user picks the amount columns, and a trailing total and a remark column
' follow them. The column list is the option string saved by SetReportFormat through
' frmReportSubentrySum, and WriteWorkSheet calls SetReportFormat first when none is saved. For
' each price it reads two category sums from PR_Report_SumProjPriceOnePrice_semiRation (modes 1
' and 3) and the named fee totals from ProjFee.GetReportPriceFeeSemiRation, then derives a third
' category as a remainder. It writes each positive value divided by the unit's prefix number.
Imports WaterCost.Module
Imports WaterCost.Report


Public Class ReportProjSSLSumPrice
    Inherits WaterCost.Report.ReportBase


    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

#Region "报表基本属性"

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C05、中间单价汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "砂石料单价工料机汇总表.cll"
        End Get
    End Property


#End Region


    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim strOption As Object = Me.LoadOption
        If strOption Is Nothing Then
            Me.SetReportFormat()
        End If
        strOption = Me.LoadOption
        If strOption Is Nothing Then
            Return False
        End If

        ' The saved option has the form "columns#flag,value". The part before # is a comma list of
        ' captions, and "合计" is appended so the last column is always the total, e.g. "A,B,C"
        ' gives {A, B, C, 合计}.
        Dim parts() As String = (CType(strOption, String)).Split(New Char() {"#"c})
        Dim strColsTemp As String
        strColsTemp = parts(0) & ",合计"
        Dim strCols() As String = strColsTemp.Split(New Char() {","c})

        Dim blnShow As Boolean = True
        Dim dblValue As Double = 1
        ' An optional second part supplies a flag compared with 1 and a number. A second part
        ' without a comma makes partsCode(1) raise before the Try, so that exception leaves this
        ' method.
        If parts.Length >= 2 Then
            Dim partsCode() As String = parts(1).Split(New Char() {","c})
            dblValue = partsCode(1)
            If partsCode(0) = 1 Then
                blnShow = True
            Else
                blnShow = False
            End If
        End If

        Dim intTitleRows As Integer = strCols.Length + 4 - 1

        Dim fpb As New frmReportPB
        fpb.Show()
        ' Declared outside the Try so the error handler can still name the row that was being
        ' processed.
        Dim drSSL As DataRow

        Try

        Dim cmdText As String = "select  *, DBO.FUN_GetUnitPreNum(unit) unitnum ,Name,  unit as UnitM, Memo as MemoM " & _
                   "from dbo.ProjSemiPrice  order by pricecode"
        ' unitnum comes from DBO.FUN_GetUnitPreNum(unit) and later divides every amount; UnitM and
        ' MemoM are the unit and memo under the names read below.
        Dim dtSSLs As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, cmdText).Tables(0)
        Dim drSetup As DataRow
        drSetup = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
            With cell

                '获取每页中表的起始和结束行。
                Dim intRowConsBegin As Integer, intRowConsEnd As Integer
                ' The footer span read here is moved, with its row count kept, to the last rows of
                ' the sheet once the body has grown.
                .PrintGetBottomTitle(intRowConsBegin, intRowConsEnd)

                Dim intSheetBegin As Integer = beginSheetIndex
                Dim intColsOnePage As Integer = 1
                '获取Excel模板中表体的起始行，结束行，第一个合同工作簿所有行，每个合同工作簿的列数，所有合同的列数信息
                Dim lngBeginRow As Integer, lngTableRows As Integer, lngTotalRows As Integer, lngBeginCol As Integer, lngPageCols As Integer, arrSheets() As String, arrCols() As Integer
                ReportCommon.ReportGetTableProperty(cell, intSheetBegin, lngBeginRow, lngTableRows, lngTotalRows, lngBeginCol, arrSheets, arrCols, True)

                '填充表头，表尾
                ReportCommon.ReportFillHeadBotton(_item, cell, intSheetBegin, Nothing, lngPageCols * lngBeginRow + 1, lngPageCols * lngBeginRow + lngBeginCol, lngPageCols * lngBeginRow + lngBeginCol + lngTableRows, (lngPageCols + 1) * lngBeginRow, drSetup)


                ' One column per strCols entry is inserted at column 6 and the sheet width is set
                ' to strCols.Length + 6; the last column then receives the remark caption and each
                ' row's memo.
                cell.InsertCol(6, strCols.Length, 0)
                cell.SetCols(strCols.Length + 6, intSheetBegin) '设置输出列数
                '处理"备注"列。添加"备注"信息
                cell.SetCellString(cell.GetCols(0) - 1, lngBeginCol - 2, 0, "备注")
                cell.MergeCells(cell.GetCols(0) - 1, lngBeginCol - 2, cell.GetCols(0) - 1, lngBeginCol - 1)

                ' Entry 0 of strCols is never shown; entry i goes to column i + 5, so entries 1..n
                ' fill columns 6 onward. Captions other than the three fee categories are merged
                ' down through both header rows.
                For i As Integer = 1 To strCols.Length - 1
                    cell.SetCellString(i + 5, lngBeginCol - 2, 0, strCols(i))
                    If strCols(i) = "一类费" Then
                        ' The column just before 一类费 becomes a sub-total under a shared "机械使用费"
                        ' heading. Its upper row is merged over columns i + 4 to i + 7, which
                        ' covers 二类费 and 三类费 only when they directly follow 一类费.
                        cell.UnmergeCells(i + 4, lngBeginCol - 2, i + 4, lngBeginCol - 1)
                        cell.SetCellString(i + 4, lngBeginCol - 2, 0, "机械使用费")
                        cell.SetCellString(i + 4, lngBeginCol - 1, 0, "合计")
                        cell.SetCellString(i + 5, lngBeginCol - 1, 0, "一类费")
                        cell.MergeCells(i + 4, lngBeginCol - 2, i + 7, lngBeginCol - 2)
                    ElseIf strCols(i) = "二类费" Then
                        cell.SetCellString(i + 5, lngBeginCol - 1, 0, "二类费")
                    ElseIf strCols(i) = "三类费" Then
                        cell.SetCellString(i + 5, lngBeginCol - 1, 0, "三类费")
                    Else
                        cell.MergeCells(i + 5, lngBeginCol - 2, i + 5, lngBeginCol - 1)
                    End If
                Next
                ' Row 2 is merged across the widened table so it spans the inserted columns too.
                cell.MergeCells(1, 2, cell.GetCols(0) - 1, 2)

                cell.ClearArea(1, lngBeginCol, 1, lngBeginCol + lngTableRows, 0, 1)


                '插入行。(处理过多或者过少行)
                If dtSSLs.Rows.Count > lngTableRows Then
                    ' Rows are only added, after the first body row, when there are more prices
                    ' than template rows; fewer prices leave spare template rows empty.
                    cell.InsertRow(lngBeginCol + 1, dtSSLs.Rows.Count - lngTableRows, 0)
                End If


                '接下来是表体部分。

                fpb.setPB(dtSSLs.Rows.Count, 0, Me.ReportName)

                Dim lngDataRow As Integer = lngBeginCol, index As Integer = 0
                For Each drSSL In dtSSLs.Rows
                    ' PBAdd returning True ends the loop early; rows already written stay and the
                    ' footer is still repositioned.
                    If fpb.PBAdd(1) Then Exit For

                    Dim strPriceCode As String
                    Dim intAssort As Integer
                    strPriceCode = CType(drSSL("Pricecode"), String)
                    ' Val of an empty FeesortId gives 0, so only a negative id stops the report.
                    ' That path warns, closes the progress form and returns True without writing
                    ' the remaining rows.
                    intAssort = Val(drSSL("FeesortId") & "")
                    If intAssort < 0 Then
                        Windows.Forms.MessageBox.Show("中间单价【" & drSSL("Pricecode") & "  " & drSSL("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                        fpb.Close()
                        fpb = Nothing
                        Return True

                    End If

                    Dim dblUnitNum As Double = Val(drSSL("unitNum") & "") 'mod 0531日目的：统一除以dblUnitNum 电接头除以1000；毛竹除以100
                    ' Mode 1 returns the 一类费 sum in column 0 and, in column 1, the name later
                    ' looked up for 二类费; mode 3 returns the mix-ratio sum used as 三类费. Both read
                    ' Rows(0), so each call must return a row, and a null value leaves the sum at
                    ' 0 or the name at Nothing.
                    Dim dtProjPrice As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice_semiRation '" & Replace(strPriceCode, "'", "''") & "',1").Tables(0)

                    Dim dblProjSum As Double = 0
                    If dtProjPrice.Rows(0)(0) IsNot DBNull.Value Then dblProjSum = dtProjPrice.Rows(0)(0)
                    Dim dtProjPriceTotal As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice_semiRation '" & Replace(strPriceCode, "'", "''") & "',3").Tables(0)

                    Dim strMatUnit As String = Nothing
                    '配合比合计
                    Dim dblProjPeiHeBiSum As Double = 0
                    If dtProjPriceTotal.Rows(0)(0) IsNot DBNull.Value Then dblProjPeiHeBiSum = dtProjPriceTotal.Rows(0)(0)
                    If dtProjPrice.Rows(0)(1) IsNot DBNull.Value Then
                        strMatUnit = dtProjPrice.Rows(0)(1)
                    End If
                    index += 1
                    .SetCellDouble(1, lngDataRow, 0, index)
                    .SetCellString(3, lngDataRow, 0, drSSL("Name") & "")
                    .SetCellString(5, lngDataRow, 0, drSSL("UnitM") & "")
                    If strPriceCode <> "" Then

                        ' The ProjFee chosen by the fee sort fills SSLMatPrice with named totals;
                        ' every column other than the three fee categories is looked up there by
                        ' caption.
                        Dim projFee As ProjFee = ProjFee.GetProjFee(_item.Connection, intAssort)
                        Dim SSLMatPrice As DataTable, SSLMatPriceChild As DataTable

                        projFee.GetReportPriceFeeSemiRation(strPriceCode, SSLMatPrice, SSLMatPriceChild)


                        ' 二类费 is the remainder of the row named strMatUnit after removing the
                        ' other two sums, e.g. total 120, 一类费 30, 三类费 50 gives 40. When no row
                        ' matches it stays 0 and is not printed.
                        Dim dblErjiFei As Double = 0
                        For Each dr As DataRow In SSLMatPrice.Rows
                            If dr("name") = strMatUnit Then
                                dblErjiFei = dr("total") - dblProjSum - dblProjPeiHeBiSum
                                Exit For
                            End If
                        Next
 
                        For intStrColsIndex As Integer = 1 To strCols.Length - 1
                            Dim dblOnePrice As Double = 0
                            If strCols(intStrColsIndex) = "一类费" Then
                                dblOnePrice = Format(dblProjSum, "0.00")
                            ElseIf strCols(intStrColsIndex) = "二类费" Then
                                dblOnePrice = Format(dblErjiFei, "0.00")
                            ElseIf strCols(intStrColsIndex) = "三类费" Then
                                dblOnePrice = Format(dblProjPeiHeBiSum, "0.00")
                            Else
                                For Each dr As DataRow In SSLMatPrice.Rows
                                    If dr("name") = strCols(intStrColsIndex) Then
                                        dblOnePrice = Format(dr("total"), "0.00")
                                        Exit For
                                    End If
                                Next
                            End If

                            ' Only positive amounts are written, each divided by the unit prefix
                            ' number, e.g. 2500 with unitNum 100 prints 25. Rounding happens
                            ' before the division, so 1234.567 per 1000 prints 1.23457.
                            If dblOnePrice > 0 Then
                                cell.SetCellDouble(intStrColsIndex + 5, lngDataRow, 0, dblOnePrice / dblUnitNum)
                            End If

                        Next

                    End If
                    ' The memo is written even when the price code is empty; such a row shows only
                    ' sequence, name, unit and memo.
                    cell.SetCellString(cell.GetCols(0) - 1, lngDataRow, 0, drSSL("MemoM") & "")

                    lngDataRow += 1
                Next

                ' Scrolls the view back to the first row once the body is written.
                cell.SetTopRow(1)

                '页中如果有手工调整的蓝色行，重新设置页边的空白
                .PrintSetBottomTitle(.GetRows(intSheetBegin) - (intRowConsEnd - intRowConsBegin + 1), .GetRows(intSheetBegin) - 1)


            End With
            WriteWorkSheet = True

        Catch ex As Exception
            ' drSSL still holds the last row the loop entered, so the message names its code and
            ' name; a failure before the first row gives the generic message.
            If drSSL Is Nothing Then
                Windows.Forms.MessageBox.Show("单价生成错误！", "报表信息", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Else
                Windows.Forms.MessageBox.Show("单价生成错误，错误位置在清单项【" & drSSL("code") & "  " & drSSL("name") & "】！", "报表信息", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            End If
            WriteWorkSheet = True
        Finally

        End Try
        ' The progress form is closed after the Try on both the success and the error path.
        fpb.Close()
        fpb = Nothing
        Return WriteWorkSheet
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As Object
        ' The dialog gets the current option string, intLx = 1 and the connection, loads its data
        ' before being shown, and its strSetup is read back after it closes.
        Dim frm As New frmReportSubentrySum

        strOption = Me.LoadOption
        With frm
            .strSetup = CType(strOption, String)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            Dim strNewSelect As String = .strSetup
            frm = Nothing
            ' Saves and returns True only when the selection changed; an unchanged selection
            ' returns False without rewriting the option.
            If (strOption Is Nothing) OrElse (strOption.Equals(strNewSelect) = False) Then
                MyBase.SaveOption(strNewSelect)
                Return True
            Else
                Return False
            End If
        End With

    End Function
End Class
