' Wraps the AppendRation table as a TableBase, using stored procedures both to load it and to save
' edits to it. ReLoad runs the select procedure and passes the first result table to SetTable. It
' keeps the whole DataSet so that ModuleSet can expose it. The insert, update and delete overrides
' each turn one DataRow into a single stored procedure call. Each one reports success when that
' call returns an affected count of at least one. Row columns are read by position, matching the
' Col constants.
Imports System.Data.SqlClient

Public Class AppendRation
    Inherits TableBase
    Public Const TableName As String = "AppendRation"
    Public Const KeyColName As String = "AppendRationCode"
    Public Const Captions As String = "|定额号|名称|Spell|单位"
    Public Const ColAppendRationCode As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColSpell As Integer = 2
    Public Const ColUnit As Integer = 3

    Private _conn As SqlConnection
    Private _set As DataSet

    Public Sub New(ByVal conn As SqlConnection)
        _conn = conn
        ' Loading happens in the constructor, so the connection must already be usable when the
        ' object is created.
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Each reload replaces _set, so ModuleSet always returns the most recent load rather than
        ' earlier data.
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRation_SelectAll]")
        SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As DataRow
        ' NewRow gives a detached row with the table's schema; it joins the table only if the
        ' caller adds it.
        Dim row As DataRow = m_dataTable.NewRow()
        row(0) = ""
        row(1) = ""
        row(2) = ""
        row(3) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' For code A01 this yields 定额号"A01", with the code wrapped in double quotes.
        Return "定额号""" + row(0).ToString() + """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    Public Shared Function GetTable(ByVal conn As SqlConnection) As DataTable
        ' Runs its own query on the given connection and touches no instance state.
        Dim set1 As DataSet = SqlHelper.ExecuteDataset(conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRation_SelectAll]")
        Return set1.Tables(0)
    End Function

    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim prams() As SqlParameter = {
                    New SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(0)),
                    New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(1)),
                    New SqlParameter("@Unit", SqlDbType.VarChar, 40, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(3))
                    }
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRation_Insert]", prams) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim prams() As SqlParameter = {
                    New SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(0)),
                    New SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(1)),
                    New SqlParameter("@Unit", SqlDbType.VarChar, 40, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(3)),
                    New SqlParameter("@AppendRationCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(0, DataRowVersion.Original))
                    }
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRation_Update]", prams) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Dim prams() As SqlParameter = {
                    New SqlParameter("@AppendRationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CByte(0), CByte(0), "", DataRowVersion.Current, row(0, DataRowVersion.Original))
                    }
        Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_AppendRation_Delete]", prams) >= 1
    End Function

End Class
