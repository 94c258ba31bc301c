Imports System.Data.SqlClient

''' <summary>
''' Fee items of one foundation fee category, a tree by TreeCode; the column layout of ItemFetchFee.
''' </summary>
Public Class FetchFee
    Inherits TableBase

    ''' <summary>
    ''' These are the column positions in the table that PR_FetchFee_SelectAll returns. RowParams
    ''' and GetNextEmptyRow index rows by them, so they must follow that column order.
    ''' </summary>
    Public Const ColTreeID As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColUserCode As Integer = 2
    Public Const ColName As Integer = 3
    Public Const ColUnit As Integer = 4
    Public Const ColCalBase As Integer = 5
    Public Const ColFee As Integer = 6
    Public Const ColIsShow As Integer = 7

    ''' <summary>
    ''' Holds the whole loaded set. ModuleSet returns it, and ReLoad replaces it.
    ''' </summary>
    Private m_set As DataSet
    Private m_FeeSortId As Object

    Public ReadOnly Property FeeSortId() As Object
        Get
            Return m_FeeSortId
        End Get
    End Property

    ''' <summary>
    ''' The category id is stored before ReLoad, which passes it to the stored procedure.
    ''' </summary>
    Public Sub New(ByVal feeSortId As Object)
        m_FeeSortId = feeSortId
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Each reload fetches a new DataSet, and SetTable hands its first table to the base class.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFee_SelectAll]", _
            New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_FeeSortId))
        SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' A new item has a rate of 100 and is printed; its TreeID comes back from InsertRow.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' TreeID is left empty here, and InsertRow fills it.
        Dim row As DataRow = m_dataTable.NewRow
        row(ColTreeCode) = ""
        row(ColUserCode) = ""
        row(ColName) = ""
        row(ColUnit) = ""
        row(ColCalBase) = ""
        row(ColFee) = 100D
        row(ColIsShow) = True
        Return row
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Public Overrides Function GetMaxLevel() As Integer
        Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFee_MaxLevel]", _
            New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_FeeSortId))
        ' A category with no items gives NULL or nothing from the procedure, which counts as level
        ' 0.
        If obj Is Nothing OrElse obj Is DBNull.Value Then Return 0
        Return Convert.ToInt32(obj)
    End Function

    Private Function RowParams(ByVal row As DataRow, ByVal idDirection As ParameterDirection) As SqlParameter()
        Return New SqlParameter() {New SqlParameter("@TreeID", SqlDbType.Int, 4, idDirection, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeID)), _
            New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_FeeSortId), _
            New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColTreeCode)), _
            New SqlParameter("@UserCode", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUserCode)), _
            New SqlParameter("@Name", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)), _
            New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)), _
            New SqlParameter("@CalBase", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColCalBase)), _
            New SqlParameter("@Fee", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColFee)), _
            New SqlParameter("@IsShow", SqlDbType.Bit, 1, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColIsShow))}
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As SqlParameter() = RowParams(row, ParameterDirection.Output)
        ' A zero row count returns False and leaves TreeID unset.
        If SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFee_Insert]", ps) < 1 Then Return False
        ' Copies the id the procedure assigned back into the row, so later updates and deletes can
        ' address it.
        row(ColTreeID) = ps(0).Value
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        ' Returns True when at least one row changed.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFee_Update]", _
            RowParams(row, ParameterDirection.Input)) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The key is read from the Original version, which stays readable after the row is marked
        ' deleted, whereas reading the current version would then throw.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFee_Delete]", _
            New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeID, DataRowVersion.Original))) >= 1
    End Function
End Class
