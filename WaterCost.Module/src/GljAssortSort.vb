Imports System.Data.SqlClient

''' <summary>
''' Mix-proportion category tree of one ration library. New tree ids come from the database or count
''' up locally, as in GljMachineSort.
''' </summary>
Public Class GljAssortSort
    Inherits SortTableBase

    ''' <summary>
    ''' Column ordinals of PR_GljAssortSort_SelectAll's result.
    ''' </summary>
    Public Const ColTreeId As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColName As Integer = 2

    Private m_set As DataSet
    Private m_ration As Object
    ''' <summary>
    ''' Last tree id handed out, or the database's next id after a load. GetNextEmptyRow advances
    ''' it.
    ''' </summary>
    Private m_nextId As Object

    Public Sub New(ByVal ration As Object)
        m_ColTreeId = ColTreeId
        m_ColTreeCode = ColTreeCode
        ' The name column acts as the base class's user code column.
        m_ColUserCode = ColName
        m_ration = ration
        ' Loads the tree in the constructor, which also seeds the id counter.
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_SelectAll]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        SetTable(m_set.Tables(0))
        ' Re-seeds the counter after each load, so local numbering starts again from the
        ' database's value.
        m_nextId = NextId()
    End Sub

    Private Function NextId() As Object
        ' Called with no parameters. When it returns Nothing or DBNull, numbering starts at 1.
        Dim id As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_NextId]")
        If id Is Nothing OrElse id Is DBNull.Value Then id = 1
        Return id
    End Function

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim r As DataRow = m_dataTable.NewRow()
        If AutoSave Then
            ' With AutoSave each new row asks the database again, so it uses the returned id
            ' directly, without adding 1.
            m_nextId = NextId()
            r(ColTreeId) = m_nextId
        Else
            ' Without AutoSave nothing is in the database yet, so ids count up locally.
            m_nextId = CInt(m_nextId) + 1
            ' If ReLoad got 7, the next two rows made without AutoSave get 8 and 9.
            r(ColTreeId) = m_nextId
        End If
        ' Tree code and name start empty, not DBNull, for the varchar parameters.
        r(ColTreeCode) = ""
        r(ColName) = ""
        Return r
    End Function

    Public Overrides ReadOnly Property RationSort() As Object
        Get
            Return m_ration
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Public Overrides Function GetMaxLevel() As Integer
        Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_MaxLevel]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        ' A library with no categories yields no value, and that counts as level 0.
        If obj Is Nothing OrElse obj Is DBNull.Value Then Return 0
        Return CType(obj, Integer)
    End Function

    Private Function RowParams(ByVal row As DataRow) As SqlParameter()
        ' Insert and update send the same four parameters; @TreeID is the row's current id.
        Return New SqlParameter() {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeId)), _
                                   New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColTreeCode)), _
                                   New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                   New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName))}
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_Insert]", RowParams(row)) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_Update]", RowParams(row)) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The delete uses only the original tree id.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortSort_Delete]", _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeId, DataRowVersion.Original))) >= 1
    End Function
End Class
