' Loads the machine rows for one ration sort and one one-num sort through a stored procedure, and
' passes the first result table to TableBase, which calls back into the row operations below. The
' constructor keeps both IDs, so ReLoad, UpdateRow and DeleteRow work on the same scope. Updates
' write the three decimal figures keyed by sort ID and machine code, and deletes use the same
' pair. No new rows are produced here.
Option Strict On
Option Explicit On

Imports WaterCost.BusinessComponent
Imports System.Data.SqlClient



Public Class GljMachineOneNum
    Inherits TableBase

    Private m_set As DataSet
    Private m_ration As Object
    Private m_OneNumID As Object

    Public Const ColMachineCode As Integer = 0
    Public Const ColName As Integer = 1
    Public Const ColOneNum As Integer = 2
    Public Const ColTwoNum As Integer = 3
    Public Const ColThreeNum As Integer = 4

#Region "Constructor"
    Public Sub New(ByVal ration As Object, ByVal OneNumId As Object)
        m_ration = ration
        m_OneNumID = OneNumId

        ' The last SqlParameter argument supplies the value directly; with an empty source column
        ' the DataRowVersion argument has no effect.
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNum_SelectAllWOneNumSortIDLogic]", New SqlParameter() { _
       New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
       New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_OneNumID)})
        SetTable(m_set.Tables(0))
        ' Machine code and name are locked because UpdateRow finds the row by machine code and
        ' never writes the name, so edits to either would not reach the database.
        m_dataTable.Columns(0).ReadOnly = True
        m_dataTable.Columns(1).ReadOnly = True
    End Sub
#End Region

#Region "Methods"
    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNum_SelectAllWOneNumSortIDLogic]", New SqlParameter() { _
      New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
      New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_OneNumID)})
        SetTable(m_set.Tables(0))
        ' The reloaded DataSet brings a new table without the earlier flags, so the flags are set
        ' again after SetTable.
        m_dataTable.Columns(0).ReadOnly = True
        m_dataTable.Columns(1).ReadOnly = True

    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property
#End Region

#Region "Sql Operation"
    Protected Overrides Overloads Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return True
    End Function

    Protected Overrides Overloads Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim paras() As SqlParameter = {New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_OneNumID), _
                                        New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(0)), _
                                          New SqlParameter("@OneNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(2)), _
                                             New SqlParameter("@TwoNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(3)), _
                                                New SqlParameter("@ThreeNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Proposed, row(4))}

        ' True only when the procedure reports at least one affected row; a count of 0, or -1 when
        ' row counting is off, gives False.
        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNum_Update]", paras)
        Return ret >= 1
    End Function

    Protected Overrides Overloads Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' The original machine code is read because a deleted row's current values cannot be
        ' accessed, and it matches the key stored in the database.
        Dim paras() As SqlParameter = {New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_OneNumID), _
 New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(0, DataRowVersion.Original))}
        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNum_Delete]", paras)
        Return ret >= 1
    End Function
#End Region


End Class
