' Loads and edits, through stored procedures, the rows that belong to one ration value given at
' construction. The constructor stores that value and calls ReLoad, which fills a DataSet and
' hands its first table to the base class through SetTable. InsertRow, UpdateRow and DeleteRow
' each send that same ration value along with row columns. Each reports success when the server
' reports at least one affected row. The column constants give the positions that the methods
' index by number.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Imports WaterCost.[Module]

Public Class GljManual
	Inherits TableBase

	Private m_ration As Object
	Private m_set As DataSet

	Public Const ColGljCode As Integer = 0
	Public Const ColName As Integer = 1
	Public Const ColUnit As Integer = 2
	Public Const ColSpell As Integer = 3
	Public Const ColMemo As Integer = 4

	Public Sub New(ByVal ration As Object)
		m_ration = ration
		ReLoad()
	End Sub

	Public Overrides Sub ReLoad()
		' The parameter value is given directly, so the source column and DataRowVersion.Proposed
		' arguments have no effect when the command runs.
		m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
											"[dbo].[PR_GljManual_SelectAllWRationSortLogic]", _
											New SqlParameter("@RationSort", SqlDbType.Int, _
																	4, ParameterDirection.Input, _
																	False, 10, 0, "", DataRowVersion.Proposed, m_ration))
		SetTable(m_set.Tables(0))
	End Sub

	Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return m_set
		End Get
	End Property

	Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
		' NewRow returns a detached row with the table's schema, and it is not added to the table
		' here; each of the five columns starts as an empty string rather than DBNull.
		Dim row As DataRow = m_dataTable.NewRow
		row.Item(0) = ""
		row.Item(1) = ""
		row.Item(2) = ""
		row.Item(3) = ""
		row.Item(4) = ""
		Return row
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
		' Builds a display key from a fixed label and the code in column 0 wrapped in double
		' quotes; each doubled quote in the literal yields one quote, so code A01 gives the label
		' followed by "A01".
		Return "代号""" + row.Item(0).ToString + """"
	End Function

	Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter

		ReDim paras(1)
		'@RationSort int,
		'@GljCode nvarchar(20)
		paras(0) = New SqlParameter("@RationSort", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			 False, 10, 0, "", DataRowVersion.Proposed, m_ration)

		paras(1) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			 False, 0, 0, "", DataRowVersion.Proposed, row.Item(0, DataRowVersion.Original))

		' True when at least one row was affected; zero means no stored row matched and gives
		' False.
		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
							   "[dbo].[PR_GljManual_Delete]", paras) >= 1
	End Function

	''' <summary>
	''' Sends columns 0, 1, 2 and 4 only; column 3 is not passed to the procedure.
	''' </summary>
	Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(4)
		'@RationSort int,
		'@GljCode nvarchar(20),
		'@Name nvarchar(100),
		'@Unit nvarchar(20),
		'@Memo nvarchar(200)
		paras(0) = New SqlParameter("@RationSort", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, m_ration)

		paras(1) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(0))

		paras(2) = New SqlParameter("@Name", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		paras(3) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		paras(4) = New SqlParameter("@Memo", SqlDbType.VarChar, _
			200, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(4))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljManual_Insert]", paras) >= 1
	End Function

	Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(5)
		'@RationSort int,
		'@GljCode nvarchar(20),
		'@Name nvarchar(100),
		'@Unit nvarchar(20),
		'@Memo nvarchar(200),
		'@GljCodeOld nvarchar(20)
		paras(0) = New SqlParameter("@RationSort", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, m_ration)

		paras(1) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(0))

		paras(2) = New SqlParameter("@Name", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(1))

		paras(3) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(2))

		paras(4) = New SqlParameter("@Memo", SqlDbType.VarChar, _
			200, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row.Item(4))

		paras(5) = New SqlParameter("@GljCodeOld", SqlDbType.VarChar, _
					20, ParameterDirection.Input, _
					False, 0, 0, "", DataRowVersion.Proposed, row.Item(0, DataRowVersion.Original))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljManual_Update]", paras) >= 1
	End Function

End Class
