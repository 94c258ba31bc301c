' Loads and saves the numbered adjustment lines kept under one method id, using stored procedures
' and the TableBase editing flow. The constructor stores the method id and calls ReLoad, which
' fills m_set and seeds m_NextId. GetNextEmptyRow builds defaulted rows with fresh number ids and
' a running order number. InsertRow, UpdateRow and DeleteRow each send one row to one procedure.
' The method id filters the load and is attached to every insert, while updates and deletes locate
' a line by its number id alone.
Imports System.Data.SqlClient

Public Class RationAdjustNumber
    Inherits TableBase
    Private m_MehtodId As Object
    Private m_NextId As Object

    Sub New(ByVal MethodId As Object)
        m_MehtodId = MethodId

        ReLoad()
    End Sub

    Public ReadOnly Property MehtodId() As Object
        Get
            Return m_MehtodId
        End Get
    End Property

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_SelectAllWLogic]", _
            New SqlParameter("@MethodId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_MehtodId))
        SetTable(m_set.Tables(0))
        ' If the next-id procedure yields nothing or NULL, for example when there are no lines
        ' yet, the seed becomes 1.
        m_NextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_NextId]")
        If m_NextId Is Nothing Or m_NextId Is DBNull.Value Then
            m_NextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        ' AutoSave takes the id straight from the database for each new row. Otherwise it adds 1
        ' to the locally held value first, so a seed of 4 yields 5, 6 and 7 for three new rows
        ' with no queries.
        If AutoSave Then
            m_NextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_NextId]")
            If m_NextId Is Nothing Or m_NextId Is DBNull.Value Then
                m_NextId = 1
            End If
            row.Item(0) = m_NextId
        Else
            Dim id As Integer = m_NextId
            row.Item(0) = id + 1
            m_NextId = id + 1
        End If
        ' The order number is the row count before this row is added, so with 3 rows loaded the
        ' new row gets 3; nothing here renumbers the other rows when one is removed.
        row.Item(1) = m_dataTable.Rows.Count   '序号
        row.Item(2) = ""
        ' Column 3 is left unset. The sign defaults to the value ModuleUtility.ChangeSign gives
        ' for the Add case, and the new code column defaults to the text "0".
        row.Item(4) = ModuleUtility.ChangeSign(ChangeSignEnum.Add)
        row.Item(5) = "0"
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Every row gets an empty key text, so this table supplies no identifying label.
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' Column 3 is not sent; the insert writes only the number id, method id, order, old code,
        ' sign and new code.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
            {New SqlParameter("@NumberID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColNumberId)), _
             New SqlParameter("@MethodId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_MehtodId), _
             New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColSmallOrder)), _
             New SqlParameter("@GljCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCodeOld)), _
             New SqlParameter("@Sign", SqlDbType.VarChar, 10, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColSign)), _
             New SqlParameter("@GljCodeNew", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCodeNew))}

        ' Counts as saved when at least one row was affected.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_Insert]", parameters) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Sends the same fields as the insert apart from the method id, and matches the row by its
        ' current number id.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@NumberID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColNumberId)), _
         New SqlParameter("@SmallOrder", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColSmallOrder)), _
         New SqlParameter("@GljCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCodeOld)), _
         New SqlParameter("@Sign", SqlDbType.VarChar, 10, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColSign)), _
         New SqlParameter("@GljCodeNew", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColGljCodeNew))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_Update]", parameters) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Deleted rows only expose Original values, so the number id is read from that version.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@NumberID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColNumberId, DataRowVersion.Original))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustNumber_Delete]", parameters) >= 1
    End Function

    Private m_set As DataSet
    Public Const ColNumberId As Integer = 0
    Public Const ColSmallOrder As Integer = 1
    Public Const ColGljCodeOld As Integer = 2
    ''' <summary>
    ''' Column 3 is loaded into the table, but none of the save procedures here receives it.
    ''' </summary>
    Public Const ColName As Integer = 3
    Public Const ColSign As Integer = 4
    Public Const ColGljCodeNew As Integer = 5
End Class
