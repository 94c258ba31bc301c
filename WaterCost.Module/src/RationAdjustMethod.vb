' Loads and saves the adjustment methods that belong to one change id through stored procedures,
' and exposes them as a table driven by the TableBase editing flow. The constructor stores the
' change id and calls ReLoad, which fills m_set and seeds m_nextId. GetNextEmptyRow then hands out
' method ids for new rows. InsertRow, UpdateRow and DeleteRow each map one row to one procedure
' call. The change id is state shared by all of them: it filters the load and is stamped on every
' insert.
Imports System.Data.SqlClient

Public Class RationAdjustMethod
    Inherits TableBase
    Private m_ChangeId As Object
    Sub New(ByVal changeId As Object)
        m_ChangeId = changeId
        ReLoad()
    End Sub

    Public ReadOnly Property ChangeId() As Object
        Get
            Return m_ChangeId
        End Get
    End Property

    Public Overrides Sub ReLoad()
        ' Each SqlParameter is built as name, type, size, direction, not nullable, precision,
        ' scale, no source column, current row version and then the value.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_SelectAllWChangeIDLogic]", _
            New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ChangeId))
        SetTable(m_set.Tables(0))
        ' When the next-id procedure returns nothing or NULL, the seed falls back to 1.
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_NextId]")
        If m_nextId Is Nothing Or m_nextId Is DBNull.Value Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow()
        ' With AutoSave the id is asked of the database for each new row and used as returned, so
        ' a result of 7 gives 7. Otherwise it is counted locally from the ReLoad seed, adding 1
        ' before use, so a seed of 7 gives 8, then 9, with no further queries.
        If AutoSave Then
            m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_NextId]")
            If m_nextId Is Nothing Or m_nextId Is DBNull.Value Then
                m_nextId = 1
            End If
            row.Item(0) = m_nextId
        Else
            Dim id As Integer = m_nextId
            row.Item(0) = id + 1
            m_nextId = id + 1
        End If
        row.Item(1) = ""
        row.Item(2) = 0.0
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Builds a label from a fixed prefix and the row's id in double quotes; id 12 gives the
        ' prefix followed by "12".
        Return "编号" & """" & row(0).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' The method id comes from column 0 as set by GetNextEmptyRow, and Number goes out as
        ' decimal with precision 18 and scale 4.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
            {New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, m_ChangeId), _
             New SqlParameter("@MethodId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColMethodId)), _
             New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName)), _
             New SqlParameter("@Number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Current, row(ColNumber))}

        ' Reports success when at least one row was affected; zero affected rows returns False.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_Insert]", parameters) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@MethodId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColMethodId)), _
         New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Current, row(ColName)), _
         New SqlParameter("@Number", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Current, row(ColNumber))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_Update]", parameters) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' A deleted row only exposes its Original values, so the id is read from that version;
        ' reading the Current version of a deleted row throws.
        Dim parameters() As System.Data.SqlClient.SqlParameter = _
        {New SqlParameter("@MethodId", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, row(ColMethodId, DataRowVersion.Original))}

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustMethod_Delete]", parameters) >= 1
    End Function

    Private m_set As DataSet
    Private m_nextId As Object
    ''' <summary>
    ''' Column positions in the loaded table, in the same order GetNextEmptyRow fills them.
    ''' </summary>
    Public Const ColMethodId As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColNumber As Integer = 2

End Class
