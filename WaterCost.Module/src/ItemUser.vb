' Wraps the item-user table as a TableBase. The constructor stores the connection and loads rows
' at once. ReLoad refills the DataSet through a stored procedure and passes its first table to
' SetTable. The insert, update and delete overrides each turn one DataRow into a stored-procedure
' call keyed on the user name, and GetAddUsers returns a separate result without touching the
' cached DataSet.
Imports System.Data.SqlClient

Public Class ItemUser
    Inherits TableBase

    ''' <summary>
    ''' The user name is column 0 and the ability is column 1, so the procedure's result set must
    ''' return them in that order.
    ''' </summary>
    Public Const ColUserName As Integer = 0
    Public Const ColAbility As Integer = ColUserName + 1

    Private _conn As SqlConnection
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' @Master is sent the fixed value 4095. Each reload replaces _set, so a DataSet taken
        ' earlier from ModuleSet no longer reflects the table.
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_SelectAll]", _
                                                                New SqlParameter("@Master", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Convert.ToInt32(4095)))
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        Dim r As DataRow
        ' The row gets the loaded table's schema but is not added to it.
        r = m_dataTable.NewRow
        r(ColUserName) = ""
        r(ColAbility) = 0
        Return r
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        Return ""
    End Function
    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Public Function GetAddUsers() As DataTable
        Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_SelectAllAdd]").Tables(0)
    End Function

    Protected Overloads Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        ' Success means the procedure reported at least one affected row.
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Insert]", _
                                            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName)), _
                                            New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility))) >= 1)
    End Function

    Protected Overloads Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Update]", _
                                            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName)), _
                                            New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColAbility))) >= 1)
    End Function

    Protected Overloads Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        ' A deleted row's current values can no longer be read, so the name comes from its
        ' Original version, as it was loaded.
        Return (SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Delete]", _
                    New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserName, DataRowVersion.Original))) >= 1)
    End Function

End Class
