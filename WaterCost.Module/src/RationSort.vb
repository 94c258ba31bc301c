Imports WaterCost.DbUtility
Imports WaterCost.ConfigInfo
Imports System.Data.SqlClient

''' <summary>
''' Edits the full list of ration sorts, ordered by SortIndex. It also offers shared lookups of
''' ration names and chapters that read straight from the database.
''' </summary>
Public Class RationSort
    Inherits TableBase

    Private m_set As DataSet
    ''' <summary>
    ''' m_nextid is the id counter for new rows. It stays an Object so that a Nothing or DBNull from
    ''' ExecuteScalar can be checked.
    ''' </summary>
    Private m_nextid As Object

    ''' <summary>
    ''' Column positions of the loaded table. RationSort is the key, and SortIndex sets the display
    ''' order.
    ''' </summary>
    Public Const ColRationSort As Integer = 0
    Public Const ColSortIndex As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColMemo As Integer = 3

    ''' <summary>
    ''' The constructor repeats the steps of ReLoad instead of calling it, so any change to loading
    ''' must be made in both places.
    ''' </summary>
    Public Sub New()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_SelectAll]")
        m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
        If m_nextid Is Nothing Or m_nextid Is DBNull.Value Then
            m_nextid = 1
        End If
        ' The sort is set on the default view before SetTable, so the table already presents rows
        ' by SortIndex when it is handed over.
        m_set.Tables(0).DefaultView.Sort = "SortIndex"
        SetTable(m_set.Tables(0))
    End Sub

    Public Overrides Sub ReLoad()
        ' Loading replaces m_set with a new DataSet, which is why the sort order has to be set
        ' again on the new table.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "PR_FoundationRationSort_SelectAll")
        m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
        If m_nextid Is Nothing Or m_nextid Is DBNull.Value Then
            m_nextid = 1
        End If
        m_set.Tables(0).DefaultView.Sort = "SortIndex"
        SetTable(m_set.Tables(0))
    End Sub

    Public Overloads Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow
        Dim id As Integer

        row = m_dataTable.NewRow()
        ' The key and SortIndex get the same value, so a new sort starts with its own id as its
        ' position. For example, with AutoSave off and m_nextid at 8, both become 9 and the
        ' counter moves to 9.
        If AutoSave Then
            m_nextid = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_NextId]")
            If m_nextid Is Nothing Or m_nextid Is DBNull.Value Then
                m_nextid = 1
            End If
            row(ColRationSort) = m_nextid
            row(ColSortIndex) = m_nextid
        Else
            id = m_nextid
            row(ColRationSort) = id + 1
            row(ColSortIndex) = id + 1
            m_nextid = id + 1
        End If
        ' Name and memo start empty so the row can be edited before it is saved.
        row(ColName) = ""
        row(ColMemo) = ""
        Return row
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    ''' <summary>
    ''' Looks up one name by key. When no row has that RationSort, ExecuteScalar yields Nothing, and
    ''' that is what is returned.
    ''' </summary>
    Public Shared Function GetRationName(ByVal sortID As Integer) As String
        Return SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT Name FROM DBO.FoundationRationSort WHERE RationSort = " + sortID.ToString)
    End Function

    ''' <summary>
    ''' Returns an open reader of ids and names in SortIndex order. The caller owns the reader and
    ''' must close it to release its connection.
    ''' </summary>
    Public Shared Function GetRationList() As System.Data.SqlClient.SqlDataReader
        Return SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, "SELECT RationSort,Name FROM DBO.FoundationRationSort ORDER BY SortIndex")
    End Function


    Public Shared Function GetRationSortandName() As DataTable
        ' Returns the first table produced by the named stored procedure.
        Return SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "dt_getobjwith_u").Tables(0)
    End Function

    ''' <summary>
    ''' Returns the treecode and name of one ration sort's chapters, ordered by treecode, keeping
    ''' only codes exactly four characters long. A code of length 4 is kept, while one of length 6
    ''' is not.
    ''' </summary>
    Public Shared Function GetFirstRation(ByVal rationid As Integer) As DataTable
        Return SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, " select treecode, name from dbo.foundationrationchapter where rationsort=" + rationid.ToString + " and len(treecode)=4 order by treecode").Tables(0)
    End Function

    ''' <summary>
    ''' Both the key and SortIndex go to the database, so a row's position in the sorted view
    ''' persists with it. Returns True only when at least one row is affected.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(3)

        arParms(0) = New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColRationSort))

        arParms(1) = New SqlParameter("@SortIndex", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColSortIndex))

        arParms(2) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName))

        arParms(3) = New SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Insert]", arParms) >= 1
    End Function

    ''' <summary>
    ''' Sends all four columns, so changing SortIndex is how a ration sort moves in the list. The
    ''' row is matched by its current RationSort.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(3)

        arParms(0) = New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColRationSort))

        arParms(1) = New SqlParameter("@SortIndex", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColSortIndex))

        arParms(2) = New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName))

        arParms(3) = New SqlParameter("@Memo", SqlDbType.VarChar, 500, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Update]", arParms) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Dim arParms As SqlParameter()
        ReDim arParms(0)

        ' Uses the original key, because a deleted row's current values are not readable.
        arParms(0) = New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row.Item(ColRationSort, DataRowVersion.Original))

        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FoundationRationSort_Delete]", arParms) >= 1
    End Function

End Class
