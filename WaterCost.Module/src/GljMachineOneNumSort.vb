' Keeps the list of one-num sorts for one ration sort. The constructor and ReLoad fill the base
' table from a stored procedure, and insert, update and delete each call their own procedure with
' the row ID; writes also send the ration sort held in m_ration. GetNextEmptyRow gives each new
' row its ID. With AutoSave on it asks the database every time; otherwise it counts up locally.
' Both paths share m_nextId, so the count carries over between modes.
Option Strict On
Option Explicit On

Imports WaterCost.BusinessComponent
Imports System.Data.SqlClient


Public Class GljMachineOneNumSort
    Inherits TableBase

    Private m_set As DataSet
    Private m_ration As Object
    ''' <summary>
    ''' Holds the last ID handed out by GetNextEmptyRow; Nothing means no ID has been given out yet.
    ''' </summary>
    Private m_nextId As Object


    Public Const ColOneNumSortID As Integer = 0
    Public Const ColOneNumSort As Integer = 1

#Region "Constructor"
    ''' <summary>
    ''' Unlike the tree class, no id seed is fetched here, so m_nextId stays Nothing until the first
    ''' new row.
    ''' </summary>
    Public Sub New(ByVal ration As Object)
        m_ration = ration

        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_SelectAllWRationSortLogic]", New SqlParameter() { _
       New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration)})
        SetTable(m_set.Tables(0))
    End Sub

#End Region

#Region "Methods"
    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_SelectAllWRationSortLogic]", New SqlParameter() { _
       New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration)})
        SetTable(m_set.Tables(0))
    End Sub


    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        Dim r As DataRow = m_dataTable.NewRow()
        If (Me.AutoSave) Then
            ' Under AutoSave the ID is fetched for every new row. For example, a returned 7 gives
            ' the row the ID 7 and stores 7 in m_nextId.
            m_nextId = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_NextId]")
            If (m_nextId Is Nothing OrElse m_nextId Is DBNull.Value) Then
                ' A null or DBNull result starts numbering at 1.
                m_nextId = 1
            End If
            r(0) = m_nextId
        Else
            ' Before any fetch the database next id seeds the local count (1 on an empty table).
            ' After an AutoSave fetch, counting continues from the fetched value.
            Dim tmpID As Integer
            If (m_nextId Is Nothing) Then
                Dim seed As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_NextId]")
                ' Subtracting 1 makes the first local row equal the database value. A seed of 7
                ' gives tmpID 6, so the row and m_nextId become 7, and the next call gives 8. With
                ' no seed, tmpID is 0 and the first ID is 1.
                tmpID = If(seed Is Nothing OrElse seed Is DBNull.Value, 0, CInt(seed) - 1)
            Else
                tmpID = CInt(m_nextId)
            End If
            r(0) = tmpID + 1
            m_nextId = tmpID + 1
        End If
        ' The sort name starts as an empty string rather than DBNull, so InsertRow has a value to
        ' send for @OneNumSort.
        r(1) = ""
        Return r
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
        ' Column 0 carries the ID from GetNextEmptyRow, and m_ration files the new sort under the
        ' ration sort the instance was loaded with.
        Dim paras() As SqlParameter = {New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0)), _
                                        New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                       New SqlParameter("@OneNumSort", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(1))}

        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_Insert]", paras)
        Return ret >= 1
    End Function

    Protected Overrides Overloads Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim paras() As SqlParameter = {New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0)), _
                                        New SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_ration), _
                                       New SqlParameter("@OneNumSort", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, row(1))}

        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_Update]", paras)
        Return ret >= 1
    End Function

    Protected Overrides Overloads Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        ' A deleted row exposes only its original values, so the ID is read from the Original
        ' version.
        Dim paras() As SqlParameter = {New SqlParameter("@OneNumSortID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, row(0, DataRowVersion.Original))}
        Dim ret As Integer = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_GljMachineOneNumSort_Delete]", paras)
        Return ret >= 1
    End Function
#End Region


End Class
