' Loads the detail rows of one machine code through a stored procedure and binds the first result
' table to the inherited table, so grid edits flow back through the InsertRow, UpdateRow and
' DeleteRow overrides at the end. CopyDetail and PasteDetail form a copy-and-paste pair.
' CopyDetail pulls the details of several machine codes into a caller's DataSet, linked to their
' source rows by a relation. PasteDetail turns such child rows into new rows under a given key,
' pricing each one afresh. Replace swaps a detail code in the database for this machine code or
' for every machine. All calls share the connection passed to the constructor.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Text
Imports System.Data.SqlClient
Imports SqlHelper

Public Class PriceMachineDetail
    Inherits TableBase


    ''' <summary>
    ''' The captions are pipe-separated and start with an empty entry, followed by ten titles that
    ''' line up with the Col constants 0 through 9 below. Those constants are positions in the
    ''' loaded table, so they must match the column order returned by the select procedure.
    ''' </summary>
    Public Const Cpations As String = "|MachineCode|代号|名称|单位|预算单价|限价|定额数量|调整公式|计算数量|类型"
    Public Const Tablename As String = "PriceMachineDetail"
    Public Const ColMachineCode As Int32 = 0
    Public Const ColDetailCode As Int32 = 1
    Public Const ColName As Int32 = 2
    Public Const ColUnit As Int32 = 3
    Public Const ColPrice As Int32 = 4
    Public Const ColLimitPrice As Int32 = 5
    Public Const ColOldAmount As Int32 = 6
    Public Const ColChangeFormula As Int32 = 7
    Public Const ColNewAmount As Int32 = 8
    Public Const ColType As Int32 = 9

    Private _set As DataSet
    ''' <summary>
    ''' Machine code that scopes ReLoad, the defaults in GetNextEmptyRow and Replace.
    ''' </summary>
    Private _machineCode As Object
    Private _conn As SqlConnection

    ''' <summary>
    ''' Setting this does not reload the table, so call ReLoad afterwards to see the rows of the new
    ''' code.
    ''' </summary>
    Public Property MachineCode() As Object
        Get
            Return _machineCode
        End Get
        Set(ByVal Value As Object)
            _machineCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor loads immediately, so the table is filled before any other member runs.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection, ByVal machineCode As Object)
        _conn = conn
        _machineCode = machineCode
        Call ReLoad()
    End Sub

    Public Overrides Sub ReLoad()
        ' The code is sent as VarChar(20), and only the first table of the result is bound.
        _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineDetail_SelectAllWMachineCodeLogic]", New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _machineCode))
        Call Me.SetTable(_set.Tables(0))
    End Sub

    Public Overrides Function GetNextEmptyRow() As System.Data.DataRow
        ' The new row is returned unattached and the caller adds it. It carries the current
        ' machine code, empty texts, zero prices and amounts, the formula text "*1" and type 1.
        Dim row As DataRow = m_dataTable.NewRow
        row(0) = _machineCode
        row(1) = ""
        row(2) = ""
        row(3) = ""
        row(4) = 0D
        row(5) = 0D
        row(6) = 0D
        row(7) = "*1"
        row(8) = 0D
        row(9) = 1D
        Return row
    End Function

    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' Each doubled quote in the literal emits one quote character, so detail code M01 yields
        ' the caption text followed by "M01" in quotes.
        Return "代号""" & row(1).ToString & """"
    End Function

    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return _set
        End Get
    End Property

    ''' <summary>
    ''' Expects dSet to hold a single table whose column at index 2 contains machine codes. The
    ''' detail rows for all of those codes are added as a second table.
    ''' </summary>
    Public Sub CopyDetail(ByVal dSet As DataSet)
        Dim sqlBuilder As New StringBuilder
        ' The first value is written on its own so that commas fall only between items. Single
        ' quotes are doubled, so the values A and O'B build 'A', 'O''B'. An empty first table
        ' makes Rows(0) throw.
        sqlBuilder.Append("'" & dSet.Tables(0).Rows(0).Item(2).ToString.Replace("'", "''") & "'")
        For i As Int32 = 1 To dSet.Tables(0).Rows.Count - 1
            sqlBuilder.Append(", '" & dSet.Tables(0).Rows(i).Item(2).ToString.Replace("'", "''") & "'")
        Next
        ' The results land in a table named by Tablename inside dSet. The relation below reads
        ' Tables(1), so dSet must contain only its source table before the call.
        SqlHelper.FillDataset(_conn, CommandType.Text, String.Format("SELECT * FROM DBO.PRICEMACHINEDETAIL WHERE MACHINECODE IN ({0})", sqlBuilder), dSet, New String() {Tablename})
        ' The relation is named R, so calling this twice on the same DataSet makes Add throw a
        ' duplicate-name error. GetChildRows on a source row then returns that row's details in
        ' the shape PasteDetail reads.
        dSet.Relations.Add(New DataRelation("R", dSet.Tables(0).Columns("MachineCode"), dSet.Tables(1).Columns("MachineCode")))
    End Sub

    ''' <summary>
    ''' Each source row becomes a new row under key. The source rows are read by column name, so
    ''' they may come from the relation built by CopyDetail. A Nothing array does nothing.
    ''' </summary>
    Public Sub PasteDetail(ByVal key As Object, ByVal rows() As DataRow)
        If (rows Is Nothing) Then Return
        For i As Int32 = 0 To rows.Length - 1
            Dim row As DataRow = m_dataTable.NewRow
            row(0) = key
            row(1) = rows(i).Item("DetailCode")
            ' The name is left blank instead of being copied, and the prices are filled from
            ' lookups below.
            row(2) = ""
            row(3) = rows(i).Item("Unit")
            row(6) = rows(i).Item("OldAmount")
            row(7) = rows(i).Item("ChangeFormula")
            row(8) = rows(i).Item("NewAmount")
            row(9) = rows(i).Item("Type")
            Dim _ParamValue(1) As SqlParameter
            _ParamValue(0) = New SqlParameter("@CODE", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(1))
            _ParamValue(1) = New SqlParameter("@UNIT", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(3))
            ' Price and limit price are looked up by detail code and unit, so pasted rows take the
            ' current prices rather than the copied ones. Both lookups use the same parameter
            ' array.
            row(4) = SqlHelper.ExecuteScalar(_conn, CommandType.StoredProcedure, "[dbo].[PR_GetPrice]", _ParamValue)
            row(5) = SqlHelper.ExecuteScalar(_conn, CommandType.StoredProcedure, "[dbo].[PR_GetLimitPrice]", _ParamValue)
            m_dataTable.Rows.Add(row)
            ' A row that is flagged with an error after Add has its pending changes rejected
            ' instead of stopping the loop.
            If row.HasErrors Then
                row.RejectChanges()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks the replace procedure to exchange oldcode for newcode with the given unit and type.
    ''' Returns False on any exception, database or conversion, and the exception is discarded.
    ''' </summary>
    Public Function Replace(ByVal oldcode As Object, ByVal newcode As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean) As Boolean
        Try
            Dim _ParamValue(4) As SqlParameter
            _ParamValue(0) = New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, _machineCode)
            _ParamValue(1) = New SqlParameter("@DetailCodeOld", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, oldcode)
            _ParamValue(2) = New SqlParameter("@DetailCodeNew", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, newcode)
            _ParamValue(3) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, unit)
            _ParamValue(4) = New SqlParameter("@Type", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, type)
            If (reAll) Then
                ' When reAll is set, the procedure receives NULL instead of this object's machine
                ' code.
                _ParamValue(0) = New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, System.DBNull.Value)
            End If
            SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineDetail_Replace]", _ParamValue)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region " 增删改 "
    ''' <summary>
    ''' Sends every stored column except the name. Prices go as decimal(18,4) and amounts as
    ''' decimal(24,4). Returns True when the procedure reports at least one affected row.
    ''' </summary>
    Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(8) As SqlParameter
        _ParamValue(0) = New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMachineCode))
        _ParamValue(1) = New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColDetailCode))
        _ParamValue(2) = New SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColUnit))
        _ParamValue(3) = New SqlParameter("@Price", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColPrice))
        _ParamValue(4) = New SqlParameter("@LimitPrice", SqlDbType.Decimal, 9, ParameterDirection.Input, False, 18, 4, "", DataRowVersion.Default, row(ColLimitPrice))
        _ParamValue(5) = New SqlParameter("@OldAmount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Default, row(ColOldAmount))
        _ParamValue(6) = New SqlParameter("@NewAmount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Default, row(ColNewAmount))
        _ParamValue(7) = New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColChangeFormula))
        _ParamValue(8) = New SqlParameter("@Type", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColType))
        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineDetail_Insert]", _ParamValue)
        Return _RetCode >= 1
    End Function

    ''' <summary>
    ''' Rows are matched on their current machine and detail codes. Only amount, formula and type
    ''' are written, while prices and unit are left as stored.
    ''' </summary>
    Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(4) As SqlParameter
        _ParamValue(0) = New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMachineCode))
        _ParamValue(1) = New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColDetailCode))
        _ParamValue(2) = New SqlParameter("@NewAmount", SqlDbType.Decimal, 13, ParameterDirection.Input, False, 24, 4, "", DataRowVersion.Default, row(ColNewAmount))
        _ParamValue(3) = New SqlParameter("@ChangeFormula", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColChangeFormula))
        _ParamValue(4) = New SqlParameter("@Type", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(ColType))

        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineDetail_Update]", _ParamValue)
        Return _RetCode >= 1
    End Function

    Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
        Dim _ParamValue(1) As SqlParameter
        ' The Original version is read because a deleted row throws when its current values are
        ' accessed.
        _ParamValue(0) = New SqlParameter("@MachineCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColMachineCode, DataRowVersion.Original))
        _ParamValue(1) = New SqlParameter("@DetailCode", SqlDbType.VarChar, 20, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(ColDetailCode, DataRowVersion.Original))

        Dim _RetCode As Integer  '返回代码
        _RetCode = SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_PriceMachineDetail_Delete]", _ParamValue)
        Return _RetCode >= 1
    End Function
#End Region
End Class
