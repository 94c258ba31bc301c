' Loads the machine-sort tree for one ration sort and passes it to SortTableBase, after telling
' the base which columns hold the tree ID, tree code and name. The constructor and ReLoad both
' refill the table and read the next machine ID into m_nextId. GetNextEmptyRow then uses that
' value to number new rows, fetching a fresh one under AutoSave or counting up locally otherwise.
' GetMaxLevel asks the database for the deepest tree level, and the Sql Operation overrides write
' rows back by tree ID.
Option Strict On
Option Explicit On

Imports WaterCost.BusinessComponent
Imports System.Data.SqlClient



Public Class GljMachineSort
    Inherits SortTableBase

    Private m_set As DataSet
    Private m_ration As Object
    ''' <summary>
    ''' Set by the constructor, ReLoad and every GetNextEmptyRow call; a null or DBNull fetch is
    ''' always replaced by 1, so it never holds DBNull.
    ''' </summary>
    Private m_nextId As Object

    Public Const ColTreeId As Integer = 0
    Public Const ColTreeCode As Integer = 1
    Public Const ColName As Integer = 2

#Region "Constructor"
    Public Sub New(ByVal ration As Object)
        ' Maps the base class's column slots to this table's layout; keep these in step with the
        ' Col constants if the query's columns change order.
        m_ColTreeId = ColTreeId
        m_ColTreeCode = ColTreeCode
        m_ColUserCode = ColName

        m_ration = ration

        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_SelectAllWRationSortLogic]", New SqlParameter() { _
       New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration)})
        SetTable(m_set.Tables(0))

        ' Reading the seed here means the local counting in GetNextEmptyRow starts from a number,
        ' so CInt(m_nextId) there never meets DBNull.
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_NextId]")
        If (m_nextId Is Nothing OrElse m_nextId Is DBNull.Value) Then
            m_nextId = 1
        End If
    End Sub
#End Region

#Region "Methods"
    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_SelectAllWRationSortLogic]", New SqlParameter() { _
       New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration)})
        SetTable(m_set.Tables(0))

        ' The seed is read again, so local numbering restarts from the database value after each
        ' reload.
        m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_NextId]")
        If (m_nextId Is Nothing OrElse m_nextId Is DBNull.Value) Then
            m_nextId = 1
        End If
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim r As DataRow = m_dataTable.NewRow()
        If (Me.AutoSave) Then
            m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachine_NextId]")
            If (m_nextId Is Nothing OrElse m_nextId Is DBNull.Value) Then
                m_nextId = 1
            End If
            r(0) = m_nextId
        Else
            ' Local counting adds 1 to the stored value. If m_nextId holds 5, the row gets 6 and
            ' m_nextId becomes 6, then 7 on the next call.
            Dim tmpID As Integer = CInt(m_nextId)
            r(0) = tmpID + 1
            m_nextId = tmpID + 1
        End If
        ' Tree code and name start as empty strings rather than DBNull, so InsertRow sends values
        ' for @TreeCode and @Name.
        r(1) = ""
        r(2) = ""

        Return r
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function
#End Region

#Region "Properties"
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
        Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_MaxLevel]", New SqlParameter() {New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration)})
        ' A null or DBNull result is reported as level 0.
        If (obj Is Nothing OrElse obj Is DBNull.Value) Then
            Return 0
        Else
            Return CType(obj, Integer)
        End If

    End Function
#End Region

#Region "Sql Operation"
    Protected Overrides Overloads Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        ' Insert sends m_ration so the new node is filed under this instance's ration sort.
        ' UpdateRow leaves it out and changes only the code and name of the row found by tree ID.
        Dim paras() As SqlParameter = {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0)), _
                                       New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(1)), _
                                        New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                       New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(2))}

        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_Insert]", paras)
        Return ret >= 1
    End Function

    Protected Overrides Overloads Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim paras() As SqlParameter = {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0)), _
                                        New SqlParameter("@TreeCode", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(1)), _
                                       New SqlParameter("@Name", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(2))}

        ' True only when at least one row is reported affected; 0, or -1 with row counting off,
        ' gives False.
        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_Update]", paras)
        Return ret >= 1
    End Function

    Protected Overrides Overloads Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The tree ID is read from the Original version because a deleted row's current values
        ' cannot be accessed.
        Dim paras() As SqlParameter = {New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(ColTreeId, DataRowVersion.Original))}
        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineSort_Delete]", paras)
        Return ret >= 1
    End Function
#End Region


End Class
