Imports WaterCost.DbUtility
Imports WaterCost.ConfigInfo
Imports WaterCost.BusinessLogic
Imports System.Data.SqlClient

''' <summary>
''' Holds the range rows of one change id, loaded through stored procedures. New rows take their ids
''' from m_nextId, and each row is written back by InsertRow, UpdateRow or DeleteRow.
''' </summary>
Public Class RationAdjustRange
    Inherits TableBase

    ''' <summary>
    ''' m_ChangeId scopes the load and every insert. m_nextId holds the last id fetched from the
    ''' database or handed out in memory, and it stays an Object so that a Nothing or DBNull from
    ''' ExecuteScalar can be tested before use.
    ''' </summary>
    Private m_ChangeId, m_nextId As Object
    Private m_set As DataSet

    ''' <summary>
    ''' These are column positions in the loaded table, and every row access below uses them instead
    ''' of names. They must match the column order the select procedure returns.
    ''' </summary>
    Public Const ColRangeId As Integer = 0
    Public Const ColRationBegin As Integer = 1
    Public Const ColRationEnd As Integer = 2

    Public ReadOnly Property ChangeId() As Object
        Get
            Return Me.m_ChangeId
        End Get
    End Property

    ''' <summary>
    ''' The object loads at once, so the table and the id counter are ready before any row is
    ''' requested.
    ''' </summary>
    Public Sub New(ByVal changeId As Object)
        m_ChangeId = changeId
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Only the rows of m_ChangeId are fetched, and the first table of the result becomes the
        ' edited table.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_SelectAll]", _
                New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_ChangeId))
        SetTable(m_set.Tables(0))
        ' The id counter is refreshed on every reload. When the procedure yields Nothing or
        ' DBNull, the counter falls back to 1.
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_NextId]")
        If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow
        Dim id As Integer

        row = m_dataTable.NewRow()
        ' With AutoSave, the id comes fresh from the database and is used as is. Otherwise ids are
        ' counted up in memory from m_nextId: a stored 5 gives the row id 6 and leaves m_nextId at
        ' 6, and the next call gives 7.
        If Me.AutoSave Then
            Me.m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_NextId]")
            If m_nextId Is Nothing OrElse m_nextId Is DBNull.Value Then
                m_nextId = 1
            End If
            row(ColRangeId) = m_nextId
        Else
            id = m_nextId
            row(ColRangeId) = id + 1
            m_nextId = id + 1
        End If
        ' Begin and end start as empty strings, so the new row can be shown and edited before any
        ' values are typed in.
        row(ColRationBegin) = ""
        row(ColRationEnd) = ""
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Returns an empty key for every row.
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' Sends the row's id together with m_ChangeId, so a new range always belongs to the change
    ''' this object was built for. Returns True only when the procedure reports at least one
    ''' affected row, so a count of 0 or -1 gives False.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(3)

        arParms(0) = New SqlParameter("@RangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColRangeId))

        arParms(1) = New SqlParameter("@ChangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, Me.m_ChangeId)

        arParms(2) = New SqlParameter("@RationBegin", SqlDbType.VarChar, 30, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationBegin))

        arParms(3) = New SqlParameter("@RationEnd", SqlDbType.VarChar, 30, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationEnd))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_Insert]", arParms) >= 1
    End Function

    ''' <summary>
    ''' Only begin and end are sent, and the row is matched by its current RangeID. The change id of
    ''' an existing range is not touched.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(2)

        arParms(0) = New SqlParameter("@RangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColRangeId))

        arParms(1) = New SqlParameter("@RationBegin", SqlDbType.VarChar, 30, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationBegin))

        arParms(2) = New SqlParameter("@RationEnd", SqlDbType.VarChar, 30, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColRationEnd))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_Update]", arParms) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(0)

        ' The original version is read because a row marked deleted no longer exposes its current
        ' values. It also finds the stored row if its id was edited before deletion.
        arParms(0) = New SqlParameter("@RangeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColRangeId, DataRowVersion.Original))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_RationAdjustRange_Delete]", arParms) >= 1
    End Function

End Class
