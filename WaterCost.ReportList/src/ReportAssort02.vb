' Builds a variant of the concrete (mortar) mix material cost sheet. Here each material column
' pair also shows the material's unit price and its difference from a limit price, and each mix
' row shows its own price difference. WriteWorkSheet reads materials from priceAssortdetail joined
' to PriceMaterial, inserts one column pair per material, fills four header rows, then queries
' each PriceAssort record's details and fills its row before ReportCommon writes page headers and
' footers. Only Option1 of the stored AssortList is read; SetReportFormat shows frmAssortList and
' saves both options.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports WaterCost.Report
Imports WaterCost.Win
Public Class ReportAssort02
    Inherits ReportBase
    Public Sub New(ByVal item As [Module].ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-11、混凝土（砂浆）配合比材料费表（格式1）"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_混凝土（砂浆）配合比材料费表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Project returns True without writing, Section returns False, and Assort fills the sheet.
    ''' Other types, and any exception during the fill, leave the default False. Unlike
    ''' ReportAssort, no dialog is forced here when no option is stored.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Select Case [Module].ItemProperty.m_ItemType_ADll
            Case [Module].EItemType.Project
                WriteWorkSheet = True
            Case [Module].EItemType.Section
                WriteWorkSheet = False
            Case [Module].EItemType.Assort
                Dim PB As New frmReportPB
                PB.Show()
                Try
                    Dim sqlStr As String
                    sqlStr = "select * from PriceAssort"
                    Dim dtAssort As DataTable = [Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlStr).Tables(0)
                    ' Returns one row per distinct combination of material code, name, detail
                    ' unit, price and limit price, ordered by code and then unit. For materials
                    ' whose PriceMaterial unit is 't', both prices are divided by 1000, so a price
                    ' of 3000 becomes 3.
                    sqlStr = _
                    "select  distinct  detailcode, " & _
                    " B.name, A.unit,case b.unit when 't' then " & _
                    " B.price/1000 else B.price end as price ,case b.unit when 't' then " & _
                    " B.Limitprice/1000 else B.Limitprice end as Limitprice from priceAssortdetail A , PriceMaterial B" & _
                    " where a.detailcode=b.materialcode order by detailcode , a.unit"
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

                        ' Fixed fields fill columns 1 to 7 and pairs start at column 8. With 3
                        ' materials, 4 columns are inserted at column 9, giving the pairs 8-9,
                        ' 10-11 and 12-13.
                        totalColCount = 7
                        .InsertCol(totalColCount + 2, (dtTitle.Rows.Count - 1) * 2, 0)
                        '计算光标所在列
                        totalrowCount = totalColCount + 2 + (dtTitle.Rows.Count - 1) * 2 + 2 + 1 + 1
                        ' Four header rows sit above the first data row, rowCount. Row rowCount-4
                        ' is merged across every pair column. In each pair's first column,
                        ' rowCount-3 holds name(unit), rowCount-2 the price and rowCount-1 the
                        ' difference.
                        .MergeCells(totalColCount + 1, rowCount - 4, totalColCount + (dtTitle.Rows.Count - 1) * 2 + 2, rowCount - 4)
                        Dim dbDifPrice As Double
                        Dim varOption As Object = LoadOption()
                        ' With no stored option bNotShow is True, so money columns start hidden;
                        ' otherwise Option1 alone decides, and Option2 is never consulted in this
                        ' report.
                        Dim bNotShow As Boolean = varOption Is Nothing OrElse DirectCast(varOption, ReportOption.AssortList).Option1
                        For i As Integer = 0 To dtTitle.Rows.Count - 1
                            .MergeCells(totalColCount + i * 2 + 1, rowCount - 3, totalColCount + i * 2 + 2, rowCount - 3)
                            .SetCellString(totalColCount + i * 2 + 1, rowCount - 3, 0, dtTitle.Rows(i).Item("name") & "(" & dtTitle.Rows(i).Item("unit") & ")")
                            ' The header price is rounded to four places by WinUtility.RoundEx
                            ' before it is stored as a number.
                            .SetCellDouble(totalColCount + i * 2 + 1, rowCount - 2, 0, Convert.ToDouble(WinUtility.RoundEx(dtTitle.Rows(i).Item("price"), 4)))
                            dbDifPrice = 0
                            ' A zero limit price means no difference is shown. Otherwise the
                            ' difference is price minus limit; for example, 0.35 - 0.30 is rounded
                            ' to 0.05. It is written only when nonzero, so a price equal to its
                            ' limit also leaves the cell blank.
                            If dtTitle.Rows(i).Item("limitprice") = 0 Then
                                dbDifPrice = 0
                            Else
                                dbDifPrice = dtTitle.Rows(i).Item("price") - dtTitle.Rows(i).Item("limitprice")
                            End If
                            If dbDifPrice <> 0 Then
                                .SetCellDouble(totalColCount + i * 2 + 1, rowCount - 1, 0, Convert.ToDouble(WinUtility.RoundEx(dbDifPrice, 4)))
                            End If
                            ' Each pair's money column is hidden unless the user chose to show it;
                            ' totals are still written into it below.
                            If bNotShow Then .SetColHidden(totalColCount + i * 2 + 2, totalColCount + i * 2 + 2)
                        Next

                        ' Clears the template's data block from row rowCount down to rowCount +
                        ' rowOffset before real rows are written.
                        .ClearArea(1, rowCount, 1, rowCount + rowOffset, 0, 1)

                        rowIndex = 1
                        beginRowIndex = 1
                        ' Called once, before any row is written, with all of dtAssort and the
                        ' final width totalrowCount, so the sheet is laid out for every mix record
                        ' up front.
                        ReportCommon.ReportCopySameSheet(cell, beginSheetIndex, dtAssort, rowPerPage, rowOffset, totalrowCount, beginRowIndex)
                        PB.setPB(dtAssort.Rows.Count, 0, ReportName)
                        beginRow = rowCount
                        Dim j As Integer = 0
                        For Each rowAssort As DataRow In dtAssort.Rows
                            ' When PBAdd returns True the loop stops early; rows already written
                            ' stay, and headers and footers are still filled afterwards.
                            If PB.PBAdd(1) = True Then Exit For
                            Dim AssortCode As String = rowAssort("AssortCode")
                            Dim sql As String
                            ' There is one stored-procedure call per mix record, with single
                            ' quotes in the code doubled so they stay inside the SQL string
                            ' literal.
                            sql = "exec PR_Report_AssortDetail_SelectALL '" + Replace(AssortCode, "'", "''") + "'"
                            Dim dtScrap As DataTable = [Module].SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
                            j += 1
                            .SetCellDouble(1, beginRow, 0, j)
                            .SetCellString(2, beginRow, 0, rowAssort("EngineerDepart"))
                            .SetCellString(3, beginRow, 0, rowAssort("ConcreteGrade"))
                            .SetCellString(4, beginRow, 0, rowAssort("CementGrade"))
                            .SetCellString(5, beginRow, 0, rowAssort("MixtureRatio"))
                            .SetCellString(6, beginRow, 0, rowAssort("WaterCementRatio"))
                            .SetCellString(7, beginRow, 0, rowAssort("DiposeRatio"))
                            ' The mix price is rounded to two decimals through Format and CDbl;
                            ' for example, 250.456 gives 250.46.
                            .SetCellDouble(totalrowCount - 3, beginRow, 0, CDbl(Format(rowAssort("price"), ".00")))
                            Dim dbDifPrice01 As Double = 0
                            ' This follows the same rule as the header row: a zero Limitprice
                            ' leaves the difference blank. Otherwise price minus Limitprice is
                            ' written unrounded in column totalrowCount - 2, and only when
                            ' nonzero.
                            If rowAssort("Limitprice") = 0 Then
                                dbDifPrice01 = 0
                            Else
                                dbDifPrice01 = rowAssort("price") - rowAssort("Limitprice")
                            End If
                            If dbDifPrice01 <> 0 Then
                                .SetCellDouble(totalrowCount - 2, beginRow, 0, dbDifPrice01)
                            End If
                            .SetCellString(totalrowCount - 1, beginRow, 0, rowAssort("memo"))
                            For i As Integer = 0 To dtTitle.Rows.Count - 1
                                Dim detailCode As String = dtTitle.Rows(i).Item("detailcode")
                                Dim unit As String = dtTitle.Rows(i).Item("unit")
                                ' Picks this column's material and unit, with quotes doubled for
                                ' DataView filter syntax. Only an exact single match fills the
                                ' pair; no match or several matches leave it blank.
                                dtScrap.DefaultView.RowFilter = "detailCode = '" + Replace(detailCode, "'", "''") + "' and unit='" + Replace(unit, "'", "''") + "'"
                                If dtScrap.DefaultView.Count = 1 Then
                                    Dim dbTotal As Double
                                    ' The money column always receives the detail's total here,
                                    ' whereas ReportAssort switches to the unit price when Option2
                                    ' is off.
                                    dbTotal = CDbl(dtScrap.DefaultView(0).Item("total"))
                                    Dim dbNewAmount As Double = CDbl(dtScrap.DefaultView(0).Item("newamount"))

                                    ' Only positive values are written, so zero or negative
                                    ' amounts stay blank. The quantity is rounded to three places
                                    ' (1.23456 becomes 1.235) and the total to two.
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
    ''' exists, then saves a new AssortList on first use or when Equals reports a change, returning
    ''' True only then. ShowTotal is saved, but WriteWorkSheet here reads only Option1. Any
    ''' exception is swallowed and returns False.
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
