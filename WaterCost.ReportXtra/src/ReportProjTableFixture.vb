' Builds the equipment-inclusive bill-of-quantities report in a cell-grid control. WriteWorkSheet
' reads a stored Yes/No option, asking for it through SetReportFormat when none is saved, and uses
' it to choose which ProjTableSort rows to load. For each sort row it copies a template page
' block, fills the block's header and footer, and then writes one row per matching contract line
' through FillCellData. FillCellData maps each template column tag to a DataRow field or to the
' ration-code text built by getDeCodeNum. After the loop, page-number placeholders are replaced in
' every copied block.
Imports WaterCost.Report
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' 工程量清单
''' </summary>
''' <remarks></remarks>
Public Class ReportProjTableFixture
	Inherits ReportBase
#Region " 初始化 "
	Sub New(ByVal item As ItemModule)
		MyBase.New(item)
	End Sub
#End Region

#Region "  虚函数和属性定义 "
	Protected Overrides ReadOnly Property ReportName() As String
		Get
			Return "A04、工程量清单(含设备价)"
		End Get
	End Property
	Public Overrides ReadOnly Property ReportSortName() As String
		Get
			Return "工程量清单"
		End Get
	End Property
	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
			Return "工程量清单表(含设备价).cll"
		End Get
	End Property
	''' <summary>
	''' The three queries below run before the Try, so a database failure, or an ItemSetup table
	''' with no rows, raises an exception to the caller instead of returning False.
	''' </summary>
	Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
		Dim SqlTotal As String = "  SELECT sortID, sortcode,sortname ,   cast( sortTotalProce as numeric(20,2)) as sortTotalProce ," & _
		 "  cast(sortTotalProce as  numeric(20,2)  ) sortTotal,  sortfixturetotal,sortfixturetotal+sortTotalProce total, " & _
		  "  sortdrivetotal, sortothertotal   FROM ProjTableSort  {0}    order by SmallOrder "

		Dim dsTotal As DataTable
		Dim dtContract As DataTable

		Dim dr As DataRow

		Dim mTotalSheet, mPerRowSum, mTotalCol, mPerRowCount As Integer
		Dim mSortRow() As String
		Dim mFiledDigits() As Integer
		Dim m As Integer

		Dim pb As New frmReportPB

		' SetReportFormat is called only when no option is stored yet; the option is then loaded
		' again, and if it is still missing the report is not produced.
		Dim o As Object = LoadOption()
		If o Is Nothing Then
			SetReportFormat()
		End If

		o = LoadOption()
		If o Is Nothing Then Return False
		' A Yes answer leaves the {0} slot empty so every sort row is read; any other answer
		' limits the rows to isfixture=1.
		Dim bIsFixture As Boolean = CType(o, DialogResult) = DialogResult.Yes
		If bIsFixture Then
			SqlTotal = String.Format(SqlTotal, "")
		Else
			SqlTotal = String.Format(SqlTotal, " where isfixture=1 ")
		End If

		dsTotal = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlTotal).Tables(0)
		dtContract = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_ProjTable_SelectAllContract ").Tables(0)

		SqlTotal = "select * from ItemSetup"
		dr = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, SqlTotal).Tables(0).Rows(0)
		Try
			pb.Show()
			Dim j, k, m1, m2 As Integer
			Dim strText, strTmp As String
			Dim sortID As Integer
			Dim drr As DataRow
			Dim curRowIndex As Integer

			With cell
				Dim curSheet As Integer = beginSheetIndex
				Dim curPage As Integer = 1 'm 从0开始

				' Reads the template layout: rows per page block, data-row count, column count,
				' the header row count, the per-column field tags and the decimal digits used by
				' FillCellData.
				ReportCommon.ReportGetTableProperty(cell, curSheet, mTotalSheet, mPerRowSum, mTotalCol, mPerRowCount, mSortRow, mFiledDigits, True)

				pb.setPB(dsTotal.Rows.Count, 0, ReportName)

				For Each drr In dsTotal.Rows
					' When PBAdd returns True the remaining sort rows are skipped, but the jump
					' still reaches the page-number pass below.
					If pb.PBAdd(1) = True Then GoTo endWithW
					sortID = drr("Sortid")

					ReportCommon.InsertCopy(cell, curSheet, m, -1, mTotalSheet, mPerRowSum, mPerRowCount, mTotalCol, True)
					' Block rows are derived from m; for example, with mTotalSheet=20,
					' mPerRowCount=5, mPerRowSum=10 and m=1 the arguments are 21, 25, 35 and 40.
					ReportCommon.ReportFillHeadBotton(_item, cell, curSheet, drr, m * mTotalSheet + 1, m * mTotalSheet + mPerRowCount, m * mTotalSheet + mPerRowCount + mPerRowSum, (m + 1) * mTotalSheet, dr)

					' The first data row of the block comes right after the header rows; with the
					' numbers above that is row 25, and ClearArea then blanks rows 25 to 34.
					curRowIndex = m * mTotalSheet + mPerRowCount

					.ClearArea(1, curRowIndex, mTotalCol, curRowIndex + mPerRowSum - 1, curSheet, 1)

					' Only the contract rows whose sortID matches the current sort row stay
					' visible in the view that the inner loop walks.
					dtContract.DefaultView.RowFilter = "sortID =" & sortID
					For j = 0 To dtContract.DefaultView.Count - 1
						Call ReportCommon.InsertCopy(cell, curSheet, m, curRowIndex, mTotalSheet, mPerRowSum, mPerRowCount, mTotalCol, False)
						FillCellData(_item, cell, curSheet, dtContract.DefaultView.Item(j).Row, curRowIndex, mTotalCol, mSortRow, mFiledDigits)
						curRowIndex = curRowIndex + 1
					Next
					' This extra step leaves one empty row after each sort's contract lines.
					curRowIndex = curRowIndex + 1
				Next
endWithW:
				' Each copied block m1 has its header rows scanned, from row m1*mTotalSheet
				' through m1*mTotalSheet+mPerRowCount; {pageId} becomes the block number and
				' {pageCount} becomes m.
				For m1 = 1 To m
					For k = m1 * mTotalSheet To m1 * mTotalSheet + mPerRowCount
						For m2 = 1 To .GetCols(curSheet) - 1
							strText = .GetCellString(m2, k, curSheet) & ""
							strTmp = strText
							If InStr(strText, "{pageId}") > 0 Then
								strText = Replace(strText, "{pageId}", CType(m1, String))
							End If
							If InStr(strText, "{pageCount}") > 0 Then
								strText = Replace(strText, "{pageCount}", CType(m, String))
							End If
							If strTmp <> strText Then .SetCellString(m2, k, curSheet, strText)
						Next
					Next

				Next
				' The deletion runs only when m is above zero.
				If m > 0 Then
					.DeleteRow(1, mTotalSheet, 0)
				End If
			End With
			Return True
		Catch ex As Exception
			Return False
		Finally

			' Runs on success, on failure and after an early stop, so the progress form always
			' closes.
			pb.Close()

			pb = Nothing

		End Try
	End Function

	''' <summary>
	''' Writes one DataRow into row curRow, column by column, using the tag in strFiled(i) and the
	''' digit count in intNumDigital(i); both arrays are indexed from 1 to ColCount.
	''' </summary>
	Public Shared Function FillCellData(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
		Dim i As Integer
		Dim StrField, key As String
		Dim dblData As Decimal
		Try
			With cell
				For i = 1 To ColCount
					Dim str As String
					Try
						' Formula cells and tags of two characters or fewer are left untouched.
						If .IsFormulaCell(i, curRow, curSheet) = 0 And (CType(strFiled(i), String).Length > 2) Then
							If CType(strFiled(i), String) = "[DECODEANDNUM]" Or CType(strFiled(i), String) = "[DECODE]" Then
								str = getDeCodeNum(item, DtRow, CType(strFiled(i), String))
								.SetCellString(i, curRow, curSheet, str)
							Else
								' Brackets are stripped from the tag, so "[amount]" selects the
								' field amount; DBNull values leave the cell as it is.
								StrField = CType(strFiled(i), String).Substring(1, CType(strFiled(i), String).Length - 2)
								If Not DtRow(StrField) Is DBNull.Value Then
									If IsNumeric(DtRow(StrField)) And intNumDigital(i) > 0 Then
										' Zero values are not written, so those cells stay blank.
										If DtRow(StrField) <> 0 Then
											dblData = DtRow(StrField)
											key = New String("0"c, intNumDigital(i))
											' The value is formatted to the column's digit count
											' and then converted back to Decimal; with 2 digits,
											' 3.5 becomes "3.50" and then 3.5.
											dblData = Format(dblData, "#." & key)
											.SetCellDouble(i, curRow, curSheet, dblData)
										End If
									Else
										str = DtRow(StrField)
										.SetCellString(i, curRow, curSheet, str)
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

	''' <summary>
	''' Joins the ration codes linked to the row's priceId into comma-separated text; [DECODEANDNUM]
	''' adds "*amount" after each code, and any other key returns Nothing.
	''' </summary>
	Public Shared Function getDeCodeNum(ByVal item As ItemModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
		Dim strResult As String
		Dim strTmp As String
		Try
			If strKey.ToUpper = "[DECODE]" Then
				Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
				" where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
				Dim dtDeCode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

				For Each dr As DataRow In dtDeCode.Rows
					strTmp = Trim(dr(0))
					' A code longer than two characters that starts with a non-digit loses its
					' first character, and loses a second one if the next character is also not a
					' digit; "AB123" becomes "123", and "A1234" becomes "1234".
					If strTmp.Length > 2 And _
						 Left(strTmp, 1) <> "0" And _
						Left(strTmp, 1) <> "1" And _
					   Left(strTmp, 1) <> "2" And _
						Left(strTmp, 1) <> "3" And _
					   Left(strTmp, 1) <> "4" And _
						Left(strTmp, 1) <> "5" And _
					   Left(strTmp, 1) <> "6" And _
						Left(strTmp, 1) <> "7" And _
					   Left(strTmp, 1) <> "8" And _
						Left(strTmp, 1) <> "9" Then

						strTmp = Right(strTmp, strTmp.Length - 1)
						If Left(strTmp, 1) <> "0" And _
							Left(strTmp, 1) <> "1" And _
							   Left(strTmp, 1) <> "2" And _
								Left(strTmp, 1) <> "3" And _
							   Left(strTmp, 1) <> "4" And _
								Left(strTmp, 1) <> "5" And _
								   Left(strTmp, 1) <> "6" And _
									Left(strTmp, 1) <> "7" And _
								   Left(strTmp, 1) <> "8" And _
									Left(strTmp, 1) <> "9" Then strTmp = Right(strTmp, strTmp.Length - 1)
					End If
					' Each code is prefixed with a comma, and the leading comma is removed after
					' the loop.
					strResult = strResult & "," & strTmp
				Next
				' With no ration rows strResult is still Nothing, so Length throws and the Catch
				' returns an empty string.
				If strResult.Length > 0 Then strResult = Right(strResult, strResult.Length - 1)

			ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
				Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
			  " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
				Dim dtDeCode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

				For Each dr As DataRow In dtDeCode.Rows
					strTmp = Trim(dr(0))
					If strTmp.Length > 2 And _
						 Left(strTmp, 1) <> "0" And _
						Left(strTmp, 1) <> "1" And _
					   Left(strTmp, 1) <> "2" And _
						Left(strTmp, 1) <> "3" And _
					   Left(strTmp, 1) <> "4" And _
						Left(strTmp, 1) <> "5" And _
					   Left(strTmp, 1) <> "6" And _
						Left(strTmp, 1) <> "7" And _
					   Left(strTmp, 1) <> "8" And _
						Left(strTmp, 1) <> "9" Then

						strTmp = Right(strTmp, strTmp.Length - 1)
						If Left(strTmp, 1) <> "0" And _
							Left(strTmp, 1) <> "1" And _
							   Left(strTmp, 1) <> "2" And _
								Left(strTmp, 1) <> "3" And _
							   Left(strTmp, 1) <> "4" And _
								Left(strTmp, 1) <> "5" And _
								   Left(strTmp, 1) <> "6" And _
									Left(strTmp, 1) <> "7" And _
								   Left(strTmp, 1) <> "8" And _
									Left(strTmp, 1) <> "9" Then strTmp = Right(strTmp, strTmp.Length - 1)
					End If
					' Val reads the leading number of the amount text, so a null amount gives 0;
					' "AB123" with amount 2.5 yields "123*2.5".
					strResult = strResult & "," & strTmp & "*" & Val(Trim(dr(1) & ""))
				Next
				If strResult.Length > 0 Then strResult = Right(strResult, strResult.Length - 1)
			End If
		Catch ex As Exception
			strResult = ""
		End Try
		Return strResult
	End Function

	Public Overrides ReadOnly Property NeedSetFormat() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Returns True only when a new or changed answer is saved; otherwise it reaches the end and
	''' returns False, which WriteWorkSheet ignores.
	''' </summary>
	Public Overrides Function SetReportFormat() As Boolean

		Dim o As Object = LoadOption()
		Dim res As DialogResult = MessageBox.Show("统计不含设备价的清单？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
		If (o Is Nothing) OrElse (Not o.Equals(res)) Then
			SaveOption(res)
			Return True

		End If

	End Function
#End Region

End Class
