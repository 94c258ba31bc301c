' Loads and edits a list of named items that belong to one CalSortID given at construction. ReLoad
' fetches the list through a stored procedure and passes the first table to the base class through
' SetTable. Writes send the held CalSortID together with the row's values. The item name in column
' 1 acts as the key: GetPrimaryKey shows it, and UpdateRow and DeleteRow locate the record by its
' original value.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Imports WaterCost.[Module]

Public Class GljMaterialCalTemplet
	Inherits TableBase

	Public Const ColOrderId As Integer = 0
	Public Const ColItemName As Integer = 1
	Public Const ColUnit As Integer = 2

	Private m_CalSortId As Object
	Private m_set As DataSet
	Public Sub New(ByVal CalSortId As Object)
		m_CalSortId = CalSortId
		ReLoad()
	End Sub


	Public Overrides Sub ReLoad()
		' A failure on a later load is swallowed and the previously loaded set stays. A failure
		' on the first load, when no set or table is loaded yet, is thrown on to the caller.
		Try
			m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
								CommandType.StoredProcedure, _
								"[dbo].[PR_FoundationRation_GetRationList]", _
								New SqlParameter("@CalSortID", SqlDbType.Int, _
												4, ParameterDirection.Input, _
												False, 10, 0, "", DataRowVersion.Proposed, m_CalSortId))
			SetTable(m_set.Tables(0))
		Catch ex As Exception
			If m_set Is Nothing OrElse m_dataTable Is Nothing Then
				Throw
			End If
		End Try

	End Sub

	Public Overrides Function GetNextEmptyRow() As DataRow
		Dim row As DataRow = m_dataTable.NewRow()
		' A new row's order id starts at 0, and its name and unit start empty.
		row.Item(0) = 0
		row.Item(1) = ""
		row.Item(2) = ""
		Return row
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
		' Column 1 rather than 0 forms the displayed key, the same column that UpdateRow and
		' DeleteRow match on.
		Return "名称""" + row.Item(1).ToString + """"
	End Function
	Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return m_set
		End Get
	End Property

	Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
		Dim paras() As SqlParameter
		' Four parameters, bound by name: the order id, name and unit come from the row, and the
		' group comes from the held CalSortID.
		ReDim paras(3)
		'@CalSortID int
		'@OrderID int
		'@ItemName nvarchar(50)
		paras(0) = New SqlParameter("@OrderID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row.Item(0))

		paras(1) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, m_CalSortId)

		paras(2) = New SqlParameter("@ItemName", SqlDbType.VarChar, _
			50, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		paras(3) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTemplet_Insert]", paras) >= 1
	End Function
	Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(4)
		'@CalSortID int
		'@OrderID int
		'@ItemName nvarchar(50)
		'@ItemNameOld nvarchar(50)
		paras(0) = New SqlParameter("@OrderID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row.Item(0))

		paras(1) = New SqlParameter("@ItemName", SqlDbType.VarChar, _
			50, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		paras(2) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		paras(3) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, m_CalSortId)

		' The name as last loaded or accepted finds the record, so renaming an item updates it
		' instead of missing it; @ItemName carries the new name.
		paras(4) = New SqlParameter("@ItemNameOld", SqlDbType.VarChar, _
			50, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1, DataRowVersion.Original))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTemplet_Update]", paras) >= 1
	End Function

	Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(1)
		'@CalSortID int
		'@ItemName nvarchar(50)
		paras(0) = New SqlParameter("@CalSortID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, m_CalSortId)

		' Deleted rows expose only their original version, so the name is read from it; together
		' with the group, the name picks the record.
		paras(1) = New SqlParameter("@ItemName", SqlDbType.VarChar, _
			50, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1, DataRowVersion.Original))

		' True when at least one row was removed; zero affected rows gives False.
		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterialCalTemplet_Delete]", paras) >= 1
	End Function
End Class
