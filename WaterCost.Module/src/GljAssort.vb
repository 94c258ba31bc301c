Imports System.Data.SqlClient

''' <summary>
''' Mix-proportion items (配合比) of one ration library. All items of the library are loaded; the tree
''' id only stamps new rows.
''' </summary>
Public Class GljAssort
    Inherits ItemTableBase

    ''' <summary>
    ''' Column ordinals of the table that PR_GljAssort_SelectAll returns. GetNextEmptyRow, RowParams
    ''' and the base class all index rows by these values, so they must follow that procedure's
    ''' column order.
    ''' </summary>
    Public Const ColGljCode As Integer = 0
    Public Const ColTreeId As Integer = 1
    Public Const ColName As Integer = 2
    Public Const ColSpell As Integer = 3
    Public Const ColUnit As Integer = 4
    ''' <summary>
    ''' Columns 5 to 10 are sent in order through TextParams, with column i using TextParams(i - 5).
    ''' Adding a column inside that range would shift every parameter name after it.
    ''' </summary>
    Public Const ColEngineerDepart As Integer = 5
    Public Const ColConcreteGrade As Integer = 6
    Public Const ColCementGrade As Integer = 7
    Public Const ColMixtureRatio As Integer = 8
    Public Const ColWaterCementRatio As Integer = 9
    Public Const ColDiposeRatio As Integer = 10
    Public Const ColPrice As Integer = 11
    Public Const ColMemo As Integer = 12

    ''' <summary>Parameters of the text columns 5 to 10.</summary>
    Private Shared ReadOnly TextParams() As String = {"@EngineerDepart", "@ConcreteGrade", "@CementGrade", "@MixtureRatio", "@WaterCementRatio", "@DiposeRatio"}

    ''' <summary>
    ''' Dataset from the last ReLoad, exposed through ModuleSet. Each reload replaces it with a new
    ''' dataset rather than refilling it.
    ''' </summary>
    Dim m_set As DataSet
    Dim m_ration As Object
    ''' <summary>
    ''' Tree node written into new rows only. Setting TreeId does not reload, because loading does
    ''' not use it.
    ''' </summary>
    Dim m_treeId As Object

    Overrides Property TreeId() As Object
        Get
            Return m_treeId
        End Get
        Set(ByVal value As Object)
            m_treeId = value
        End Set
    End Property

    Sub New(ByVal ration As Object, ByVal treeId As Object)
        ' Gives the base class the ordinals of its code, tree and name columns before ReLoad calls
        ' SetTable.
        m_ColGljCode = ColGljCode
        m_ColTreeId = ColTreeId
        m_ColName = ColName
        m_ration = ration
        m_treeId = treeId
        ' Loading happens in the constructor, so a new object already holds the library's items.
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' Only @RationSort is passed, so the items of every tree node come back in one table.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssort_SelectAll]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        ' Hands the first result table to the base class; GetNextEmptyRow then builds rows from
        ' m_dataTable.
        SetTable(m_set.Tables(0))
    End Sub

    ''' <summary>
    ''' Every column but the code gets a non-null default; the code is left for the user.
    ''' </summary>
    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' NewRow gives a detached row that carries the table's schema; the caller decides when to
        ' add it.
        Dim row As DataRow = m_dataTable.NewRow
        row(ColTreeId) = m_treeId
        ' Columns 2 to 12, except price, start as empty strings, so the varchar parameters of a
        ' fresh row carry "" rather than DBNull.
        For i As Integer = ColName To ColMemo
            If i <> ColPrice Then row(i) = ""
        Next
        ' A Decimal zero matches the decimal(18,4) @Price parameter.
        row(ColPrice) = 0D
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        ' Builds the label used to name a row; code A01 gives 代号"A01".
        Return "代号""" & row(ColGljCode).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    Private Function RowParams(ByVal row As DataRow) As ArrayList
        Dim ps As New ArrayList
        ps.Add(New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration))
        ps.Add(New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode)))
        ps.Add(New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeId)))
        ' The spell column (3) is never sent. Only code, tree, name, unit, the six text columns,
        ' price and memo reach the database.
        ps.Add(New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColName)))
        ps.Add(New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColUnit)))
        For i As Integer = ColEngineerDepart To ColDiposeRatio
            ' For i = 5 this is TextParams(0), @EngineerDepart; for i = 10 it is TextParams(5),
            ' @DiposeRatio.
            ps.Add(New SqlParameter(TextParams(i - ColEngineerDepart), SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(i)))
        Next
        ps.Add(New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(ColPrice)))
        ps.Add(New SqlParameter("@Memo", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColMemo)))
        Return ps
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As ArrayList = RowParams(row)
        ' Success means at least one affected row; zero rows gives False.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssort_Insert]", _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim ps As ArrayList = RowParams(row)
        ' The original code lets the procedure find the stored row even after the user edits the
        ' code, while the new code travels in @GljCode.
        ps.Add(New SqlParameter("@GljCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode, DataRowVersion.Original)))
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssort_Update]", _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter())) >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The delete is keyed on the library and the original code, so a row whose code was edited
        ' before deletion still matches its stored row.
        Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljAssort_Delete]", _
            New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
            New SqlParameter("@GljCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(ColGljCode, DataRowVersion.Original))) >= 1
    End Function
End Class
