' Loads and edits rows through stored procedures and keeps a list of unit strings shared by all
' instances. A shared constructor reads the units once for the type. Each instance stores a tree
' id, calls ReLoad to fetch the full set, and uses that id only to prefill new rows. InsertRow and
' UpdateRow send the columns by name; UpdateRow also sends the code's original value to find the
' record, and DeleteRow sends only that original code. Each write returns True when the server
' reports at least one affected row.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Specialized

Imports WaterCost.[Module]

Public Class GljMaterial
	Inherits TableBase

	''' <summary>
	''' Tree id placed in column 1 of each new row; the TreeId property can change it after
	''' construction, which affects only rows created afterwards.
	''' </summary>
	Dim m_TreeId As Object
	Dim m_set As DataSet

	Public Const ColGljCode As Integer = 0
	Public Const ColTreeId As Integer = 1
	Public Const ColName As Integer = 2
	Public Const ColNamenew As Integer = 3
	Public Const ColNameSort As Integer = 4
	Public Const ColSpell As Integer = 5
	Public Const ColUnit As Integer = 6
	Public Const ColPrice As Integer = 7

	''' <summary>
	''' Filled once per application domain by the shared constructor, and Units returns this same
	''' collection, so a change made through it is seen by every caller.
	''' </summary>
	Shared m_Units As StringCollection
	Shared Sub New()
		m_Units = New StringCollection()
		Dim reader As SqlDataReader = Nothing

		' Finally closes the reader whether reading succeeds or throws; an exception still leaves
		' the shared constructor, and the type then fails to initialize on first use.
		Try
			reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
												  CommandType.StoredProcedure, _
												  "[dbo].[PR_GljMaterial_GetUnit]")
			While reader.Read()
				' Only the first column of each result row is read, as a string; a DBNull value
				' there would make GetString throw.
				m_Units.Add(reader.GetString(0))
			End While
		Finally
			If Not reader Is Nothing Then reader.Close()
		End Try

	End Sub

	Public Sub New(ByVal treeId As Object)
		m_TreeId = treeId
		ReLoad()
	End Sub

	Public Overrides Sub ReLoad()
		' Fetches every row with no filter; the held tree id is not sent.
		m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMaterial_SelectAll]")
		SetTable(m_set.Tables(0))
	End Sub

	Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
		Dim row As DataRow = m_dataTable.NewRow
		row.Item(0) = ""
		row.Item(1) = m_TreeId
		row.Item(2) = ""
		row.Item(3) = ""
		row.Item(4) = ""
		row.Item(5) = ""
		row.Item(6) = ""
		' Price starts at zero as a Decimal, column 1 takes the held tree id, and the remaining
		' columns start as empty strings.
		row.Item(7) = Decimal.Zero
		Return row
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
		' Same display form as the other tables: a fixed label followed by the code from column 0
		' in double quotes.
		Return "材料代号""" + row.Item(0).ToString + """"
	End Function

	Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return m_set
		End Get
	End Property

	Public Property TreeId() As Object
		Get
			Return m_TreeId
		End Get
		Set(ByVal Value As Object)
			m_TreeId = Value
		End Set
	End Property

	Public Shared ReadOnly Property Units() As StringCollection
		Get
			Return m_Units
		End Get
	End Property

	Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
		Dim paras() As SqlParameter
		' SqlClient binds stored procedure parameters by name, so the array order need not follow
		' the procedure; row indexes 7 and 6 supply price and unit.
		ReDim paras(6)
		'@GljCode nvarchar(20),
		'@TreeID int,
		'@Name nvarchar(100),
		'@NameNew nvarchar(100),
		'@NameSort nvarchar(100),
		'@Price decimal(18,4),
		'@Unit nvarchar(20)
		paras(0) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(0))

		paras(1) = New SqlParameter("@TreeID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row(1))

		paras(2) = New SqlParameter("@Name", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(2))

		paras(3) = New SqlParameter("@NameNew", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(3))

		paras(4) = New SqlParameter("@NameSort", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(4))

		' Declared as decimal with precision 18 and scale 4, matching the commented procedure
		' signature.
		paras(5) = New SqlParameter("@Price", SqlDbType.Decimal, _
			9, ParameterDirection.Input, _
			False, 18, 4, "", DataRowVersion.Proposed, row(7))

		paras(6) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(6))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterial_Insert]", paras) >= 1
	End Function
	Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		ReDim paras(7)
		'@GljCode nvarchar(20),
		'@TreeID int,
		'@Name nvarchar(100),
		'@NameNew nvarchar(100),
		'@NameSort nvarchar(100),
		'@Price decimal(18,4),
		'@Unit nvarchar(20),
		'@GljCodeOld nvarchar(20)
		paras(0) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(0))

		paras(1) = New SqlParameter("@TreeID", SqlDbType.Int, _
			4, ParameterDirection.Input, _
			False, 10, 0, "", DataRowVersion.Proposed, row(1))

		paras(2) = New SqlParameter("@Name", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(2))

		paras(3) = New SqlParameter("@NameNew", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(3))

		paras(4) = New SqlParameter("@NameSort", SqlDbType.VarChar, _
			100, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(4))

		paras(5) = New SqlParameter("@Price", SqlDbType.Decimal, _
			9, ParameterDirection.Input, _
			False, 18, 4, "", DataRowVersion.Proposed, row(7))

		paras(6) = New SqlParameter("@Unit", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(6))

		' The original code identifies the stored record, so changing column 0 still updates the
		' right one while @GljCode carries the new code.
		paras(7) = New SqlParameter("@GljCodeOld", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			False, 0, 0, "", DataRowVersion.Proposed, row(0, DataRowVersion.Original))
		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterial_Update]", paras) >= 1
	End Function

	Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
		Dim paras() As SqlParameter
		' Only the code identifies the record, and it is read from the original version because a
		' deleted row has no current values.
		ReDim paras(0)
		'@GljCode nvarchar(20),
		paras(0) = New SqlParameter("@GljCode", SqlDbType.VarChar, _
			20, ParameterDirection.Input, _
			 False, 0, 0, "", DataRowVersion.Proposed, row(0, DataRowVersion.Original))

		Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, _
				"[dbo].[PR_GljMaterial_Delete]", paras) >= 1
	End Function

End Class
