' Builds the summary sheet of the bill of quantities, using only ProjTableSort rows with
' isfixture=1. WriteWorkSheet reads the ItemSetup row and the summed totals to fill the header and
' footer of the first page block, then passes a detail query to ReportCommon.FillData to write the
' rows. A final pass over the sheet replaces the contract-code and item-name placeholders, and
' then the grid is recalculated. No option is needed, so NeedSetFormat is False and
' SetReportFormat does nothing.
Imports WaterCost.Report
Imports WaterCost.Module

''' <summary>
''' 工程量清单汇总表
''' </summary>
''' <remarks></remarks>
Public Class ReportProjTableSumFixTure
	Inherits ReportBase

#Region " 初始化 "
	Sub New(ByVal item As ItemModule)
		MyBase.New(item)
	End Sub
#End Region

#Region "  虚函数和属性定义 "
	Protected Overrides ReadOnly Property ReportName() As String
		Get
			Return "A02、工程量清单汇总表(含设备价)"
		End Get
	End Property
	Public Overrides ReadOnly Property ReportSortName() As String
		Get
			Return "工程量清单"
		End Get
	End Property
	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
			Return "工程量清单汇总表(含设备价).cll"
		End Get
	End Property
	Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
		Dim str As String
		Dim ds As DataTable
		Dim dr As DataRow
		Dim ret As Boolean

		str = " select * from ItemSetup "
		dr = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, str).Tables(0).Rows(0)

		With cell
			Dim curSheet As Integer = beginSheetIndex
			Dim curPage As Integer = 1 'm 从0开始
			Dim m As Integer
			Dim i, j As Integer
			Dim mTotalSheet, mPerRowSum, mTotalCol, mPerRowCount As Integer
			Dim mSortRow() As String
			Dim mFiledDigits() As Integer
			Dim strText As String
			Dim strTmp As String
			' SUM returns one row even when no sort rows match, so ds.Rows(0) exists; the totals
			' are then NULL.
			str = "SELECT    cast(sum(sortTotalProce) as numeric(18,2)) total , " & _
			"  cast(sum(sortfixturetotal)  as numeric(18,2)) sortfixturetotal , " & _
			"  cast(sum(sortdrivetotal)  as numeric(18,2)) sortdrivetotal , " & _
			"  cast(sum(sortothertotal)  as numeric(18,2)) sortothertotal " & _
			"   FROM ProjTableSort where isfixture=1  "

			ds = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, str).Tables(0)
			Call ReportCommon.ReportGetTableProperty(cell, curSheet, mTotalSheet, mPerRowSum, mTotalCol, mPerRowCount, mSortRow, mFiledDigits, False)
			' m stays 0 here, so the header and footer span rows 1, mPerRowCount,
			' mPerRowCount+mPerRowSum and mTotalSheet of the first block.
			Call ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, ds.Rows(0), m * mTotalSheet + 1, m * mTotalSheet + mPerRowCount, m * mTotalSheet + mPerRowCount + mPerRowSum, (m + 1) * mTotalSheet, dr)


			str = "SELECT sortcode,sortname ,sortTotalProce,sortTotalProce sortTotal, sortfixturetotal,sortfixturetotal+sortTotalProce total," & _
			"  sortdrivetotal , sortothertotal  , '' as memo,'' as other FROM ProjTableSort" & _
			" where isfixture=1  order by SmallOrder "

			' ret is not checked; the method returns True whatever FillData reports.
			ret = ReportCommon.FillData(_item, str, cell, beginSheetIndex, endSheetIndex)

			' The scan covers rows 1 to GetRows-1 and columns 1 to GetCols-1, and writes a cell
			' only when a replacement changed its text.
			For i = 1 To .GetRows(curSheet) - 1
				For j = 1 To .GetCols(curSheet) - 1
					strText = .GetCellString(j, i, curSheet) & ""
					strTmp = strText

					' A cell may hold both placeholders; each one is replaced.
					If InStr(strText, "{ContractCode}") > 0 Then
						strText = Replace(strText, "{ContractCode}", _item.TheProperty.ContractCode)
					End If
					If InStr(strText, "{ItemName}") > 0 Then
						strText = Replace(strText, "{ItemName}", _item.TheProperty.ItemName)
					End If

					If strTmp <> strText Then .SetCellString(j, i, curSheet, strText)
				Next
			Next
			.ReDraw()
			.Refresh()
			' Recalculation runs after all text has been written, so formulas see the final
			' values.
			.CalculateAll()
			.CalculateSheet(0)
		End With
		Return True
	End Function
	Public Overrides ReadOnly Property NeedSetFormat() As Boolean
		Get
			Return False
		End Get
	End Property
	Public Overrides Function SetReportFormat() As Boolean
	End Function
#End Region

End Class
