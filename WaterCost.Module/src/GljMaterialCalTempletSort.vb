' Manages a table of groups keyed by a numeric id, each with a price formula text and a group
' text. The constructor and ReLoad run the same steps: load all rows, pass the first table to
' SetTable, then ask a stored procedure for the next id. GetNextEmptyRow hands out ids from that
' held value. The write methods send the id with both text columns and identify records by id
' alone.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Imports WaterCost.[Module]

Public Class GljMaterialCalTempletSort
	Inherits TableBase

	Public Const ColCalSortId As Integer = 0
	Public Const ColPriceFormula As Integer = 1
	Public Const ColCalSort As Integer = 2

	Private m_set As DataSet
	''' <summary>
	''' Next id to assign, kept as Object because it comes from ExecuteScalar; it holds an Integer
	''' once the fallback or a first increment has run.
	''' </summary>
	Private m_nextId As Object

	Public Sub New()
		m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTempletSort_SelectAll]")
		SetTable(m_set.Tables(0))

		m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTempletSort_NextId]")
		' ExecuteScalar gives Nothing when no row comes back and DBNull when the value is null;
		' either case starts ids at 1.
		If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
			m_nextId = 1
		End If
	End Sub

	Public Overrides Sub ReLoad()
		m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTempletSort_SelectAll]")
		SetTable(m_set.Tables(0))

		' Refetching here replaces any locally counted value, so ids handed out but never saved
		' can be given out again after a reload.
		m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTempletSort_NextId]")
		If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
			m_nextId = 1
		End If
	End Sub

	Public Overrides Function GetNextEmptyRow() As DataRow
		Dim row As DataRow = m_dataTable.NewRow()
		' With AutoSave, each new row asks the server again, so its id is the database's current
		' next value. Without it, ids are counted locally from the held next value, adding one per
		' call: a held 5 gives 5, then 6.
		If AutoSave = True Then
			m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterialCalTempletSort_NextId]")
			If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
				m_nextId = 1
			End If
			row.Item(0) = m_nextId
			' The held value moves one past the server's answer, so a later local count continues
			' after it: a server value of 7 gives this row 7 and holds 8.
			m_nextId = CInt(m_nextId) + 1
		Else
			Dim n As Integer = CInt(m_nextId)
			row.Item(0) = n
			m_nextId = n + 1
		End If
		' The formula in column 1 and the group text in column 2 both start empty.
		row.Item(2) = ""
		row.Item(1) = ""
		Return row
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
		' No display key is produced for this table; every row yields an empty string.
		Return ""
	End Function

	Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return m_set
		End Get
	End Property

	Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(2)
		'@CalSortID int
		'@CalSort nvarchar(150)
		'@PriceFormula nvarchar(150)
		paras(0) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row.Item(0))

		' @CalSort takes column 2 and @PriceFormula takes column 1, following the column constants
		' rather than the parameter order.
		paras(1) = New SqlParameter("@CalSort", SqlDbType.VarChar, _
			150, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		paras(2) = New SqlParameter("@PriceFormula", SqlDbType.VarChar, _
			150, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTempletSort_Insert]", paras) >= 1
	End Function
	Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		' The current id in column 0 locates the record; no original id is sent, so an edited id
		' targets a different record.
		ReDim paras(2)
		'@CalSortID int
		'@CalSort nvarchar(150)
		'@PriceFormula nvarchar(150)
		paras(0) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row.Item(0))

		paras(1) = New SqlParameter("@CalSort", SqlDbType.VarChar, _
			150, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		paras(2) = New SqlParameter("@PriceFormula", SqlDbType.VarChar, _
			150, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTempletSort_Update]", paras) >= 1
	End Function

	Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		' The original id is read because a deleted row has no current version.
		ReDim paras(0)
		'@CalSortID int
		paras(0) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row.Item(0, DataRowVersion.Original))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTempletSort_Delete]", paras) >= 1
	End Function
End Class
