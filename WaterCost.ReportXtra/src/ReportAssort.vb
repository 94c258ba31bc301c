' Fills the concrete and mortar mix-ratio sheet on an AxCell workbook. Each PriceAssort record
' gets one body row, and each distinct detail material returned by
' PR_Report_AssortSelectDistinctDetail gets a quantity/amount column pair. WriteWorkSheet first
' reads the saved limit-price choice. It then widens the template header to fit the details and
' grows the body if needed. Next it queries each mix's detail lines and places each value by
' matching detail code and unit. SetReportFormat asks the user whether to print at limited prices
' and stores the answer through SaveOption, and WriteWorkSheet reads it back with LoadOption,
' calling SetReportFormat first when nothing is saved yet.
Imports WaterCost.Module
Imports WaterCost.Report


Public Class ReportAssort
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

#Region "报表基本属性"

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D04、混凝土及砂浆配合比计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property


    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "混凝土及砂浆配合比计算表.cll"
        End Get
    End Property

#End Region

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' LimitRate keeps its default (DialogResult.None) when no ItemSetup row has
        ' LimitMaterialPrice=1, so the stored prices are printed; only a saved Yes switches every
        ' price and amount to the limit prices.
        Dim LimitRate As DialogResult
        '如果有限价，打印选择是否按照限价打印
        Dim strSql As String = "select * from ItemSetup where LimitMaterialPrice=1"
        If SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0).Rows.Count > 0 Then

            Dim strOption As Object = Me.LoadOption
            ' With no saved choice the user is asked once through SetReportFormat and the option
            ' is read again; if it is still missing, the report is abandoned with False before any
            ' sheet work or progress form.
            If strOption Is Nothing Then
                Me.SetReportFormat()
            End If
            strOption = Me.LoadOption
            If strOption Is Nothing Then
                Return False
            End If
            LimitRate = CType(strOption, DialogResult)
        End If
        strSql = "select * from PriceAssort"
        Dim dtAssort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        strSql = "exec PR_Report_AssortSelectDistinctDetail "
        Dim dtAssortDetail As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)

        Dim drSetup As DataRow
        ' Rows(0) requires ItemSetup to hold at least one row; that row feeds the head and foot
        ' fill below.
        drSetup = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        Dim fpb As New frmReportPB
        fpb.Show()
        Try
            With cell

                '获取每页中表的起始和结束行。
                Dim intRowConsBegin As Integer, intRowConsEnd As Integer
                ' The footer span read here is reapplied after the body grows: its row count is
                ' kept and it is moved to the last rows of the sheet, e.g. a 3-row footer on a
                ' 40-row sheet ends up on rows 37–39.
                .PrintGetBottomTitle(intRowConsBegin, intRowConsEnd)

                Dim intSheetBegin As Integer = beginSheetIndex
                Dim intColsOnePage As Integer = 1
                '获取Excel模板中表体的起始行，结束行，第一个合同工作簿所有行，每个合同工作簿的列数，所有合同的列数信息
                Dim lngBeginRow As Integer, lngTableRows As Integer, lngTotalRows As Integer, lngBeginCol As Integer, lngPageCols As Integer, arrSheets() As String, arrCols() As Integer
                ' lngPageCols is never assigned and stays 0, so the head/foot fill receives rows
                ' 1, lngBeginCol, lngBeginCol + lngTableRows and lngBeginRow.
                ReportCommon.ReportGetTableProperty(cell, intSheetBegin, lngBeginRow, lngTableRows, lngTotalRows, lngBeginCol, arrSheets, arrCols, True)

                '填充表头，表尾
                ReportCommon.ReportFillHeadBotton(_item, cell, intSheetBegin, Nothing, lngPageCols * lngBeginRow + 1, lngPageCols * lngBeginRow + lngBeginCol, lngPageCols * lngBeginRow + lngBeginCol + lngTableRows, (lngPageCols + 1) * lngBeginRow, drSetup)


                ' The template holds one quantity/amount pair, and inserting (n − 1) × 2 columns
                ' at column 5 gives each of the n details its own pair. Example: 3 details insert
                ' 4 columns, and detail i then uses columns 4 + 2i and 5 + 2i (4–5, 6–7, 8–9).
                cell.InsertCol(5, (dtAssortDetail.Rows.Count - 1) * 2, 0)

                For i As Integer = 0 To dtAssortDetail.Rows.Count - 1
                    ' lngBeginCol serves as the first body row, so the two rows above it carry the
                    ' header: the material name merged across its pair on the upper row, the
                    ' quantity-with-unit and amount captions on the lower row.
                    cell.MergeCells(3 + i * 2 + 1, lngBeginCol - 2, 3 + i * 2 + 2, lngBeginCol - 2)
                    cell.SetCellString(3 + i * 2 + 1, lngBeginCol - 2, 0, CStr(dtAssortDetail.Rows(i)("name")))
                    cell.SetCellString(3 + i * 2 + 1, lngBeginCol - 1, 0, "数量(" & dtAssortDetail.Rows(i)("unit") & ")")
                    cell.SetCellString(3 + i * 2 + 2, lngBeginCol - 1, 0, "合计(元)")
                Next


                cell.ClearArea(1, lngBeginCol, 1, lngBeginCol + lngTableRows, 0, 1)


                '插入行。(处理过多或者过少行)
                If dtAssort.Rows.Count > lngTableRows Then
                    ' Rows are only added, after the first body row, when there are more mixes
                    ' than template rows; e.g. 12 mixes in a 10-row body insert 2. Fewer mixes
                    ' leave the spare template rows empty.
                    cell.InsertRow(lngBeginCol + 1, dtAssort.Rows.Count - lngTableRows, 0)
                End If


                '接下来是表体部分。

                fpb.setPB(dtAssort.Rows.Count, 0, Me.ReportName)

                Dim lngDataRow As Integer = lngBeginCol
                For Each drAssort As DataRow In dtAssort.Rows
                    ' PBAdd returning True ends the loop early, leaving the remaining rows
                    ' unwritten while the footer is still repositioned below.
                    If fpb.PBAdd(1) Then Exit For

                    Dim strCode As String
                    strCode = CStr(drAssort("AssortCode"))

                    ' Single quotes in the code are doubled so the value stays inside the SQL
                    ' string literal.
                    strSql = "exec PR_Report_AssortDetail_SelectALL '" & Replace(strCode, "'", "''") & "'"
                    Dim dtTarget1 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)

                    ' Sequence number is the offset from the first body row plus one.
                    cell.SetCellDouble(1, lngDataRow, 0, lngDataRow - lngBeginCol + 1)
                    cell.SetCellString(2, lngDataRow, 0, CStr(drAssort("name")))

                    If LimitRate = DialogResult.Yes Then
                        cell.SetCellDouble(3, lngDataRow, 0, Format(drAssort("limitprice"), ".00"))
                    Else
                        cell.SetCellDouble(3, lngDataRow, 0, Format(drAssort("price"), ".00"))
                    End If

                    For i As Integer = 0 To dtAssortDetail.Rows.Count - 1
                        Dim strdetailCode As String, strunit As String
                        strdetailCode = CStr(dtAssortDetail.Rows(i)("detailcode"))
                        strunit = CStr(dtAssortDetail.Rows(i)("unit"))
                        ' Filtering on both detail code and unit means the same material in
                        ' another unit falls into a different column pair.
                        dtTarget1.DefaultView.RowFilter = "detailCode = '" & Replace(strdetailCode, "'", "''") & "' and unit='" & Replace(strunit, "'", "''") & "'"

                        ' Only an exact single match is written; no match or several matches leave
                        ' both cells of the pair blank.
                        If dtTarget1.DefaultView.Count = 1 Then
                            Dim DblTotal2, dblAmount As Double
                            If LimitRate = DialogResult.Yes Then
                                ' With limit prices the amount is recomputed as limitprice ×
                                ' newamount (e.g. 250 × 0.45 = 112.50) instead of using the stored
                                ' total.
                                DblTotal2 = dtTarget1.DefaultView(0)("limitprice") * dtTarget1.DefaultView(0)("newamount")
                                dblAmount = dtTarget1.DefaultView(0)("newamount")
                            Else
                                DblTotal2 = dtTarget1.DefaultView(0)("total")
                                dblAmount = dtTarget1.DefaultView(0)("newamount")
                            End If
                            ' Zero or negative quantities and amounts are left blank rather than
                            ' printed as 0.
                            If dblAmount > 0 Then
                                cell.SetCellDouble(3 + i * 2 + 1, lngDataRow, 0, Format(dblAmount, "0.000"))
                            End If

                            If DblTotal2 > 0 Then
                                cell.SetCellDouble(3 + i * 2 + 2, lngDataRow, 0, Format(DblTotal2, "0.00"))
                            End If
                        End If
                    Next
                    lngDataRow += 1
                Next

                '页中如果有手工调整的蓝色行，重新设置页边的空白
                .PrintSetBottomTitle(.GetRows(intSheetBegin) - (intRowConsEnd - intRowConsBegin + 1), .GetRows(intSheetBegin) - 1)


            End With
            WriteWorkSheet = True

        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "提示信息")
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
        strOption = Me.LoadOption

        Dim LimitRate As DialogResult
        ' The question is asked on every call, even when a choice is already saved.
        LimitRate = MessageBox.Show("该项目计算了材料限价，是否按限价打印？", "配合比单价", MessageBoxButtons.YesNo, MessageBoxIcon.Question)


        ' Saves and returns True only when the answer differs from the stored one; otherwise the
        ' function ends without a Return and yields False.
        If (strOption Is Nothing) OrElse (strOption.Equals(LimitRate) = False) Then
            Me.SaveOption(LimitRate)
            Return True
        End If
    End Function
End Class
