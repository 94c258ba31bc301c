' Fills the concrete mix-ratio material cost sheet, with one spreadsheet row per PriceAssort
' record and a quantity/money column pair for every distinct material returned by
' PR_Report_AssortSelectDistinctDetail. WriteWorkSheet reads the saved AssortList option, running
' SetReportFormat first when none is stored. It then widens the template by inserting column
' pairs, writes the header rows, and queries and fills each assortment's row before handing page
' headers and footers to ReportCommon. SetReportFormat shows frmAssortList and saves the chosen
' Option1 (hide money columns and the label row) and Option2 (totals instead of unit prices)
' through SaveOption.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports WaterCost.Report
Public Class ReportAssort
    Inherits ReportBase
    Public Sub New(ByVal item As [Module].ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-11、混凝土配合比材料费表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_混凝土配合比材料费表.cll"
        End Get
    End Property
    ''' <summary>
    ''' The result depends on the item type: Project returns True without writing anything, Section
    ''' returns False, and Assort fills the sheet and returns True on success. Any other type, or an
    ''' exception while filling, leaves the default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Select Case [Module].ItemProperty.m_ItemType_ADll
            Case [Module].EItemType.Project
                WriteWorkSheet = True
            Case [Module].EItemType.Section
                WriteWorkSheet = False
            Case [Module].EItemType.Assort
                Dim opt As Object = LoadOption()
                ' With no option stored yet, the settings dialog is shown so the user chooses
                ' before the first report, and the option is then loaded again for the DirectCast
                ' below.
                If opt Is Nothing Then
                    SetReportFormat()
                    opt = LoadOption()
                End If
                'opt=(不统计表头/显示表头)
                Dim option1 As Boolean
                Dim option2 As Boolean
                Dim assortOpt As ReportOption.AssortList = DirectCast(opt, ReportOption.AssortList)
                option1 = assortOpt.Option1
                option2 = assortOpt.Option2

                ' The progress form stays open for the whole fill and is closed after the Try
                ' block, whether the fill succeeded or failed.
                Dim PB As New frmReportPB
                PB.Show()
                Try
                    Dim sqlStr As String
                    sqlStr = "select * from PriceAssort"
                    ' dtAssort drives the rows, one per mix record. dtTitle drives the columns,
                    ' one pair per returned row, read through its name, unit and detailcode
                    ' fields.
                    Dim dtAssort As DataTable = [Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlStr).Tables(0)
                    sqlStr = "exec PR_Report_AssortSelectDistinctDetail "
                    Dim dtTitle As DataTable = [Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlStr).Tables(0)

                    With cell
                        Dim beginRowIndex As Integer
                        Dim rowOffset As Integer
                        Dim beginRow As Integer
                        Dim rowPerPage As Integer
                        Dim totalrowCount As Integer
                        Dim columnType() As String
                        Dim columnWidth() As Integer
                        Dim rowCount As Integer
                        Dim beginSheetRow As Integer
                        Dim beginSheetCol As Integer

                        Dim totalcolCount As Integer

                        Dim rowIndex As Integer 'Excel中当前行的索引
                        Dim dataRowIndex As Integer 'Dataset中当前DataRow的索引

                        .PrintGetBottomTitle(beginRowIndex, beginRow)

                        '得到标准模板中，报表信息（试算表）所在的行(响应用户的改变，自由定义)
                        '基本信息所在的行
                        ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, rowPerPage, rowOffset, totalcolCount, rowCount, columnType, columnWidth, 1)
                        ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, Nothing, 0 * rowPerPage + 1, _
                            0 * rowPerPage + rowCount, 0 * rowPerPage + rowCount + rowOffset, 1 * rowPerPage)

                        ' Columns 1 to 7 hold the fixed mix fields and material pairs start at
                        ' column 8. The insert adds two columns per material beyond the first, so
                        ' with 3 materials 4 columns go in at column 9 and the pairs sit at 8-9,
                        ' 10-11 and 12-13.
                        totalColCount = 7
                        .InsertCol(totalColCount + 2, (dtTitle.Rows.Count - 1) * 2, 0)
                        '计算光标所在列
                        totalrowCount = totalColCount + 2 + (dtTitle.Rows.Count - 1) * 2 + 2 + 1
                        ' The header rows sit just above the first data row, rowCount. Row
                        ' rowCount-3 is merged across all pair columns (8 to 13 for 3 materials),
                        ' rowCount-2 carries each material name over its merged pair, and
                        ' rowCount-1 labels the pair's two columns.
                        .MergeCells(totalColCount + 1, rowCount - 3, totalColCount + (dtTitle.Rows.Count - 1) * 2 + 2, rowCount - 3)

                        For i As Integer = 0 To dtTitle.Rows.Count - 1
                            .MergeCells(totalColCount + i * 2 + 1, rowCount - 2, totalColCount + i * 2 + 2, rowCount - 2)
                            .SetCellString(totalColCount + i * 2 + 1, rowCount - 2, 0, dtTitle.Rows(i).Item("name"))
                            .SetCellString(totalColCount + i * 2 + 1, rowCount - 1, 0, "数量(" & dtTitle.Rows(i).Item("unit") & ")")
                            ' The second label follows Option2 so it matches the value written per
                            ' row below: the detail's total when Option2 is set, its price
                            ' otherwise.
                            If option2 = True Then
                                .SetCellString(totalColCount + i * 2 + 2, rowCount - 1, 0, "合计(元)")
                            Else
                                .SetCellString(totalColCount + i * 2 + 2, rowCount - 1, 0, "单价(元)")
                            End If
                            '不统计单价
                            If option1 = True Then
                                .SetColHidden(totalColCount + i * 2 + 2, totalColCount + i * 2 + 2)
                            End If
                        Next
                        ' With Option1 the money columns were hidden pair by pair above; hiding
                        ' the label row also hides the quantity labels, leaving only the material
                        ' names over each pair.
                        If option1 = True Then
                            .SetRowHidden(rowCount - 1, rowCount - 1)
                        End If

                        ' Clears the template's data block from row rowCount down to rowCount +
                        ' rowOffset before real rows are written.
                        .ClearArea(1, rowCount, 1, rowCount + rowOffset, 0, 1)

                        rowIndex = 1
                        beginRowIndex = 1
                        ' Called once, before any row is written, with the whole dtAssort table
                        ' and the final width totalrowCount, so the sheet is laid out for every
                        ' mix record up front.
                        ReportCommon.ReportCopySameSheet(cell, beginSheetIndex, dtAssort, rowPerPage, rowOffset, totalrowCount, beginRowIndex)
                        PB.setPB(dtAssort.Rows.Count, 0, ReportName)
                        beginRow = rowCount
                        Dim j As Integer = 0
                        For Each rowAssort As DataRow In dtAssort.Rows
                            ' When PBAdd returns True the loop stops early; rows already written
                            ' stay, and the page headers and footers are still filled after the
                            ' loop.
                            If PB.PBAdd(1) = True Then Exit For
                            Dim AssortCode As String = rowAssort("AssortCode")
                            Dim sql As String
                            ' There is one stored-procedure call per mix record. The code is
                            ' placed in the SQL text with single quotes doubled, so a quote inside
                            ' the code stays part of the string literal.
                            sql = "exec PR_Report_AssortDetail_SelectALL '" + Replace(AssortCode, "'", "''") + "'"
                            Dim dtScrap As DataTable = [Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
                            j += 1
                            ' j numbers the rows from 1 in dtAssort order and counts only rows
                            ' actually reached, so an early stop leaves no gaps in the numbering.
                            .SetCellDouble(1, beginRow, 0, j)
                            .SetCellString(2, beginRow, 0, rowAssort("EngineerDepart"))
                            .SetCellString(3, beginRow, 0, rowAssort("ConcreteGrade"))
                            .SetCellString(4, beginRow, 0, rowAssort("CementGrade"))
                            .SetCellString(5, beginRow, 0, rowAssort("MixtureRatio"))
                            .SetCellString(6, beginRow, 0, rowAssort("WaterCementRatio"))
                            .SetCellString(7, beginRow, 0, rowAssort("DiposeRatio"))
                            ' Format followed by CDbl rounds the price to two decimals before it
                            ' is stored as a number; for example, 250.456 becomes "250.46" and
                            ' then 250.46.
                            .SetCellDouble(totalrowCount - 2, beginRow, 0, CDbl(Format(rowAssort("price"), ".00")))
                            .SetCellString(totalrowCount - 1, beginRow, 0, rowAssort("memo"))
                            For i As Integer = 0 To dtTitle.Rows.Count - 1
                                Dim detailCode As String = dtTitle.Rows(i).Item("detailcode")
                                Dim unit As String = dtTitle.Rows(i).Item("unit")
                                ' The filter picks the detail for this column's material and unit,
                                ' with quotes doubled as DataView filter syntax requires. Only an
                                ' exact single match is written, so a material absent from this
                                ' mix, or matched more than once, leaves its pair blank.
                                dtScrap.DefaultView.RowFilter = "detailCode = '" + Replace(detailCode, "'", "''") + "' and unit='" + Replace(unit, "'", "''") + "'"
                                If dtScrap.DefaultView.Count = 1 Then
                                    Dim dbTotal As Double
                                    If option2 = True Then
                                        dbTotal = CDbl(dtScrap.DefaultView(0).Item("total"))
                                    Else
                                        dbTotal = CDbl(dtScrap.DefaultView(0).Item("price"))
                                    End If
                                    Dim dbNewAmount As Double = CDbl(dtScrap.DefaultView(0).Item("newamount"))

                                    ' Only positive values are written, so zero or negative
                                    ' amounts show as empty cells. The quantity is rounded to
                                    ' three places (1.23456 becomes 1.235) and the money value to
                                    ' two.
                                    If dbNewAmount > 0 Then .SetCellDouble(totalColCount + i * 2 + 1, beginRow, 0, CDbl(Format(dbNewAmount, "0.000")))
                                    If dbTotal > 0 Then .SetCellDouble(totalColCount + i * 2 + 2, beginRow, 0, CDbl(Format(dbTotal, "0.00")))
                                End If
                            Next
                            ' Moves beginRow on to the row for the next mix record, using
                            ' rowPerPage, rowOffset and rowCount for its page arithmetic.
                            ReportCommon.ReportGetCurRow(rowIndex, beginRow, beginSheetCol, rowPerPage, rowOffset, rowCount)
                        Next
                        ' Runs once after all rows, with the final beginRow, to write the header
                        ' and footer blocks of the pages.
                        ReportCommon.ReportFillHeadAndBootom(_item, cell, beginSheetIndex, dtAssort, rowPerPage, rowOffset, totalrowCount, beginRowIndex, beginRow, beginSheetRow, rowCount, 0)

                        '计算总页数
                        For i As Integer = 1 To .PrintGetPages(0)
                            ' Blanks column 1 of the row i * rowPerPage + 1 for each page count i;
                            ' with 40 rows per page that is row 41, then row 81.
                            .SetCellString(1, i * rowPerPage + 1, 0, "")
                        Next
                    End With
                    WriteWorkSheet = True
                Catch ex As Exception
                    ' Any failure while filling ends here. The message is shown and the method
                    ' returns False.
                    MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.OkOnly, "提示信息")
                Finally
                    ' This clears only this method's copy of the reference, because cell is passed
                    ' ByVal; the caller's control is unaffected.
                    cell = Nothing
                End Try
                PB.Close()
                PB = Nothing
        End Select
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Seeds the dialog from the stored option, or with NotShow False and ShowTotal True when none
    ''' exists, and builds a fresh AssortList once the modal dialog closes. It saves and returns
    ''' True only on first use or when Equals reports a difference. An unchanged option, or any
    ''' exception (which is swallowed), returns the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            Dim varOption As Object = LoadOption()

            Dim form As New frmAssortList()
            With form
                If varOption Is Nothing Then
                    .NotShow = False
                    .ShowTotal = True
                Else
                    Dim opt As ReportOption.AssortList = DirectCast(varOption, ReportOption.AssortList)
                    .NotShow = opt.Option1
                    .ShowTotal = opt.Option2
                End If
                .ShowDialog()
                Dim newOpt As New ReportOption.AssortList()
                newOpt.Option1 = .NotShow
                newOpt.Option2 = .ShowTotal
                Dim varNewOpt As Object = newOpt
                .Dispose()

                If varOption Is Nothing OrElse Not varOption.Equals(varNewOpt) Then
                    SaveOption(varNewOpt)
                    Return True
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

End Class
