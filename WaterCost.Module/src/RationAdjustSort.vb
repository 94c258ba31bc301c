Imports WaterCost.DbUtility
Imports WaterCost.ConfigInfo
Imports System.Data.SqlClient

''' <summary>
''' Keeps the sort entries that belong to one ration sort value. It uses the same pattern as the
''' range table: load on construction, an id counter for new rows, and one stored procedure per row
''' operation.
''' </summary>
Public Class RationAdjustSort
    Inherits TableBase

    ''' <summary>
    ''' m_ration filters the load and is stamped on each inserted row. m_nextId is the id counter,
    ''' left as an Object so that a Nothing or DBNull from ExecuteScalar can be tested.
    ''' </summary>
    Private m_ration, m_nextId As Object
    Private m_set As DataSet

    ''' <summary>
    ''' Column positions of the loaded table. The change id is the key column, and the name is the
    ''' only value sent on update.
    ''' </summary>
    Public Const ColChangeId As Integer = 0
    Public Const ColName As Integer = 1

    Public Sub New(ByVal ration As Object)
        m_ration = ration
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Passes m_ration as @RationSort, so only the entries of that ration are loaded.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_SelectAllWRationSortLogic]", _
                New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_ration))
        SetTable(m_set.Tables(0))
        ' The next-id procedure is called without parameters, so the id it returns does not depend
        ' on m_ration. Nothing or DBNull becomes 1.
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_NextId]")
        If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow
        Dim id As Integer

        row = m_dataTable.NewRow()
        ' The AutoSave path takes the database value as is. The other path increments in memory,
        ' so with m_nextId at 3, two calls give the ids 4 and 5.
        If Me.AutoSave Then
            Me.m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_NextId]")
            If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
                m_nextId = 1
            End If
            row(ColChangeId) = m_nextId
        Else
            id = m_nextId
            row(ColChangeId) = id + 1
            m_nextId = id + 1
        End If
        ' The name starts empty so the new entry can be edited before it is saved.
        row(ColName) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(2)

        ' The ration comes from the object, not from the row, so every inserted entry joins the
        ' ration this table was loaded for.
        arParms(0) = New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_ration)

        arParms(1) = New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColChangeId))

        arParms(2) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_Insert]", arParms) >= 1
    End Function

    ''' <summary>
    ''' Only the name changes. The entry is found by its current change id, and its ration stays as
    ''' it was inserted.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(1)

        arParms(0) = New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColChangeId))

        arParms(1) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_Update]", arParms) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(0)

        ' Reads the original key, because a deleted row's current values cannot be read. An entry
        ' whose id was edited is still deleted under the id it was stored with.
        arParms(0) = New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColChangeId, DataRowVersion.Original))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustSort_Delete]", arParms) >= 1
    End Function

End Class
