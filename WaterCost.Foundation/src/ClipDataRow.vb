' Keeps rows copied from a grid selection together with the format they were copied under, so they
' can only be pasted where the same format is asked for. Copy clones the source table's schema,
' fills it with the selected rows and also puts the selection on the system clipboard. CanPaste
' and GetPasteData gate access by comparing formats, and Clear resets both the table and the
' format.
Option Strict On

Imports WaterCost.Module
Imports WaterCost.Win

Public Class ClipDataRow
	''' <summary>
	''' 剪贴行格式
	''' </summary>
	Dim m_Format As ClipRowFormatEnum = ClipRowFormatEnum.None

	''' <summary>
	'''拷贝数据行
	''' </summary>
	''' <param name="helper">行所在grid</param>
	''' <param name="format">拷贝数据的格式</param>
	''' <returns>拷贝成功返回true</returns>
	''' <remarks></remarks>
	Public Function Copy(ByVal helper As GridDataHelper, ByVal format As ClipRowFormatEnum) As Boolean
		'如果没有选中行，返回
		If Not helper.HaveSelRow() Then
			Return False
		End If

		Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = helper.Grid
		Dim sourceTable As DataTable = helper.Data.MouduleTable
		' If the column index map can't be built from the source table, any earlier copy is
		' discarded too, so nothing stays pasteable.
		If Not m_ColIndexs.FromTable(sourceTable) Then
			Me.Clear()
			Return False
		End If
		' Clone copies only the schema, so the table starts empty and ImportRow adds the selected
		' rows with their values.
		m_Table = sourceTable.Clone()

		'填充数据
		'每行一行加入表中
		For row As Integer = grid.Selection.TopRow To grid.Selection.BottomRow
			m_Table.ImportRow(CType(grid.Rows.Item(row).DataSource, DataRowView).Row)
		Next

		'同时加入应用程序的剪贴板
		System.Windows.Forms.Clipboard.SetDataObject(grid.Selection.Clip)

		' The format is stored only after the rows are imported, so CanPaste reflects a completed
		' copy.
		m_Format = format
		'成功拷贝数据
		Return True
	End Function

	''' <summary>
	''' 拷贝的数据
	''' </summary>
	Dim m_Table As DataTable

	''' <summary>
	''' 返回粘贴用的数据
	''' </summary>
	''' <param name="format">指定能够粘贴到目的地的格式</param>
	''' <returns>返回与指定的format一致的数据，如果剪贴行的格式与指定的格式不一致或没有数据可以粘贴则返回nothing</returns>
	''' <remarks></remarks>
	Public Function GetPasteData(ByVal format As ClipRowFormatEnum) As DataTable
		If Not CanPaste(format) Then
			Return Nothing
		End If

		Return Me.m_Table
	End Function

	''' <summary>
	''' 当前剪贴行是否可以粘贴到指定的格式
	''' </summary>
	''' <param name="format">粘贴的目的格式</param>
	''' <returns>如果可以返回true</returns>
	''' <remarks></remarks>
	Public Function CanPaste(ByVal format As ClipRowFormatEnum) As Boolean
		' None means nothing has been copied since creation or since Clear.
		If m_Format = ClipRowFormatEnum.None Then
			Return False
		End If

		Return format = Me.m_Format
	End Function

	Public ReadOnly Property Data() As DataTable
		Get
			Return m_Table
		End Get
	End Property

	Public Sub Clear()
		m_Table = Nothing
		m_Format = ClipRowFormatEnum.None
	End Sub

	Private m_ColIndexs As New ColIndexs
	Public ReadOnly Property ColIndexs() As ColIndexs
		Get
			Return Me.m_ColIndexs
		End Get
	End Property

End Class
