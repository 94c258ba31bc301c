' Loads every machine sort row through one stored procedure and binds the first table. The only
' write it supports is updating the numeric column of a row keyed by tree id. Insert and delete
' return False, and no empty row or key text is offered. A shared method runs the same procedure
' as a reader without building an object.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Imports SqlHelper

Public Class PriceMachineSort
    Inherits TableBase

    ''' <summary>
    ''' Positions in the loaded table, which must match the column order returned by the select
    ''' procedure.
    ''' </summary>
    Public Const ColTreeId As Int32 = 0
    Public Const ColTreeCode As Int32 = 1
    Public Const ColName As Int32 = 2
    Public Const ColItemPriceNum As Int32 = 3

    Private m_set As DataSet
    Private m_conn As SqlConnection

    Public Sub New(ByVal conn As SqlConnection)
        m_conn = conn
        ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        m_set = SqlHelper.ExecuteDataset(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineSort_SelectAll]")
        Call Me.SetTable(m_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' Returns Nothing, so callers get no template for new rows.
        Return Nothing
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As System.Data.DataRow) As String
        Return ""
    End Function

    Public Overrides ReadOnly Property ModuleSet() As System.Data.DataSet
        Get
            Return m_set
        End Get
    End Property

    ''' <summary>
    ''' The reader stays open on the caller's connection, and the caller must close it before
    ''' reusing that connection.
    ''' </summary>
    Public Shared Function GetReader(ByVal conn As SqlClient.SqlConnection) As SqlClient.SqlDataReader
        Return SqlHelper.ExecuteReader(conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineSort_SelectAll]")
    End Function

    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(1) As SqlParameter
        ' Rows are matched on the current TreeID. Only ItemPriceNum is written, as decimal(18,4).
        ' Returns True when at least one row is affected.
        _ParamValue(0) = New SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColTreeId))
        _ParamValue(1) = New SqlParameter("@ItemPriceNum", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColItemPriceNum))
        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineSort_Update]", _ParamValue)
        Return _RetCode >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Return False
    End Function

    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Return False
    End Function
End Class
