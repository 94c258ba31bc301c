' Wraps the result of the Gs_Manual_Append_select stored procedure as an editable table for the
' TableBase framework, reading columns by fixed ordinal. The constructor keeps the connection and
' the Raionsort code, then calls ReLoad at once, so the connection must be usable when the object
' is built. Only edits reach the database: UpdateRow sends all four columns to
' Gs_Manual_Append_Update. InsertRow and DeleteRow report success without any database call.
' Raionsort changes only the caption text, never the query.
Imports System.Data.SqlClient

Public Class ManualComputeAppend
	Inherits TableBase
    Public Const ColID As Integer = 0
    Public Const ColItem As Integer = 1
    Public Const ColGzAndAdvance As Integer = 2
    Public Const ColCj As Integer = 3
    Public Captions As String = "|ID|项目|工长及高中级工|初级工"
    Dim Raionsort As Int32 = 0
    Dim _conn As SqlConnection
    Dim _set As DataSet

    Public Sub New(ByVal conn As sqlclient.SqlConnection, Optional ByVal RationID As Integer = 0)
        Me.Raionsort = RationID
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Only these two codes replace the captions; any other value keeps the caption string
        ' already held by the field.
        If Me.Raionsort = 2008080 Then
            Captions = "|ID|项目|甲类工|乙类工"
        ElseIf Me.Raionsort = 2008260 Then
            Captions = "|ID|项目|工资附加费费率标准|fee"
        End If
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Append_select]")
        ' The first table of the returned dataset is the bound table, and _set is kept so
        ' ModuleSet hands back that same dataset.
        SetTable(_set.Tables(0))
    End Sub

	Public Overrides Function GetNextEmptyRow() As DataRow
		Return Nothing
	End Function

	Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
		Return ""
    End Function

    Public Overloads Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
		Get
			Return _set
		End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Each value is read from the row's current version by column ordinal, so the column order
        ' must match the constants.
        Dim params() As SqlParameter = {New SqlParameter("@id", SqlDbType.Int, 4, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Current, row(ColID)), _
        New SqlParameter("@item", SqlDbType.NVarChar, 20, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Current, row(ColItem)), _
        New SqlParameter("@GzAndAdvance", SqlDbType.Decimal, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Current, row(ColGzAndAdvance)), _
        New SqlParameter("@Cj", SqlDbType.Decimal, 20, ParameterDirection.Input, True, CType(6, Byte), CType(0, Byte), "", DataRowVersion.Current, row(ColCj))}
        ' Returns False when the procedure reports zero affected rows.
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[Gs_Manual_Append_Update]", params) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Return True
    End Function
End Class
