Imports System.Data.SqlClient

''' <summary>
''' Fee categories (取费类别) of one ration library. A new row carries in its id column the category
''' whose fee items it copies (-1 for none); InsertRow replaces it with the new id.
''' </summary>
Public Class FetchFeeSort
    Inherits TableBase

    ''' <summary>
    ''' These are the column positions in the table PR_FetchFeeSort_SelectAll returns, as used by
    ''' RowParams and GetNextEmptyRow.
    ''' </summary>
    Public Const ColFeeSortID As Integer = 0
    Public Const ColFeeSort As Integer = 1
    Public Const ColCalFormula As Integer = 2
    Public Const ColFeeSortType As Integer = 3

    Private m_set As DataSet
    ''' <summary>
    ''' The ration library id is sent with every load and save and is never read from a row.
    ''' </summary>
    Private m_ration As Object

    Public Sub New(ByVal rationSort As Object)
        m_ration = rationSort
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFeeSort_SelectAll]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        SetTable(m_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow
        ' -1 is the id a new row starts with, until the caller sets it to a category to copy from.
        row(ColFeeSortID) = -1
        row(ColFeeSort) = ""
        row(ColCalFormula) = ""
        row(ColFeeSortType) = 0
        Return row
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Private Function RowParams(ByVal row As DataRow, ByVal idDirection As ParameterDirection) As SqlParameter()
        ' @FeeSortID is InputOutput on insert and Input on update. The library id comes from the
        ' field, and every other value comes from the row.
        Return New SqlParameter() {New SqlParameter("@FeeSortID", SqlDbType.Int, 4, idDirection, False, 10, 0, "", DataRowVersion.Proposed, row(ColFeeSortID)), _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@FeeSort", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColFeeSort)), _
            New SqlParameter("@CalFormula", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColCalFormula)), _
            New SqlParameter("@FetchFeeSortType", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColFeeSortType))}
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' InputOutput sends the row's current id in and reads the procedure's new id back from the
        ' same parameter.
        Dim ps As SqlParameter() = RowParams(row, ParameterDirection.InputOutput)
        ' When zero rows are affected, the row keeps the id it was sent with.
        If SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFeeSort_Insert]", ps) < 1 Then Return False
        row(ColFeeSortID) = ps(0).Value
        Return True
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFeeSort_Update]", _
            RowParams(row, ParameterDirection.Input)) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' Uses the Original id, so a row already marked deleted can still be read.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_FetchFeeSort_Delete]", _
            New SqlParameter("@FeeSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColFeeSortID, DataRowVersion.Original))) >= 1
    End Function
End Class
