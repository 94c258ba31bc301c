Imports System.Data.SqlClient

''' <summary>
''' Material lines of one mix proportion within one ration library; the view is filtered to the mix
''' code, as in GljMachineDetail.
''' </summary>
Public Class GljAssortDetail
    Inherits DetailTableBase

    ''' <summary>
    ''' Column ordinals of PR_GljAssortDetail_SelectAll's result. RowParams and GetNextEmptyRow
    ''' index by them.
    ''' </summary>
    Public Const ColAssortCode As Integer = 0
    Public Const ColDetailCode As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColUnit As Integer = 3
    Public Const ColAmount As Integer = 4

    Dim m_set As DataSet
    Dim m_ration As Object
    ''' <summary>
    ''' Code of the mix that owns these lines. It drives both the load and the view filter.
    ''' </summary>
    Dim m_AssortCode As Object

    ''' <summary>
    ''' The owning mix's code.
    ''' </summary>
    Public Overrides ReadOnly Property GljCode() As Object
        Get
            Return m_AssortCode
        End Get
    End Property

    Sub New(ByVal ration As Object, ByVal gljCode As Object)
        ' The mix code column serves as the base class's GljCode column, and the detail code as
        ' its own code column.
        m_ColDetailCode = ColDetailCode
        m_ColGljCode = ColAssortCode
        m_ration = ration
        m_AssortCode = gljCode
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Loads only the lines of one mix, selected by library and mix code together.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortDetail_SelectAll]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_AssortCode))
        ' The row filter set next quotes the mix code with its apostrophes doubled; code O'1 gives
        ' AssortCode='O''1'.
        SetTable(m_set.Tables(0))
        ' Lines moved to another mix leave the view.
        m_dataTable.DefaultView.RowFilter = "AssortCode='" & m_AssortCode.ToString.Replace("'", "''") & "'"
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim row As DataRow = m_dataTable.NewRow
        ' Stamping the owning mix code keeps the new line inside the filtered view. The detail
        ' code is left for the user.
        row(ColAssortCode) = m_AssortCode
        row(ColName) = ""
        row(ColUnit) = ""
        ' A Decimal zero matches the decimal(18,4) @Amount parameter.
        row(ColAmount) = 0D
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Only the detail code appears, since lines are told apart within one mix.
        Return "代号""" & row(ColDetailCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Private Function RowParams(ByVal row As DataRow) As ArrayList
        Dim ps As New ArrayList
        ps.Add(New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        ps.Add(New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColAssortCode)))
        ps.Add(New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColDetailCode)))
        ' The name column (2) is not sent; only mix, detail code, unit and amount are written.
        ps.Add(New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)))
        ps.Add(New SqlParameter("@Amount", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColAmount)))
        Return ps
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As ArrayList = RowParams(row)
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortDetail_Insert]", _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As ArrayList = RowParams(row)
        ' Only the mix code gets an Old parameter; the detail code goes as its current value. A
        ' line whose mix code changed is written under the new mix and then drops out of this
        ' view.
        ps.Add(New SqlParameter("@AssortCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColAssortCode, DataRowVersion.Original)))
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortDetail_Update]", _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The delete is keyed on the library plus the original mix and detail codes, so edited but
        ' unsaved keys still match the stored line.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssortDetail_Delete]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@AssortCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColAssortCode, DataRowVersion.Original)), _
            New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColDetailCode, DataRowVersion.Original))) >= 1
    End Function
End Class
