Imports System.Data.SqlClient

''' <summary>
''' 数据访问帮助类: runs a command on a connection string (a connection of its own, closed
''' afterwards), on an open SqlConnection, or inside a SqlTransaction. WaterCost.Module.SqlHelper
''' is this class under the name the other parts use.
''' </summary>
Public Class SqlHelp
    ''' <summary>
    ''' Protected, so no instance is made from outside while a derived class can still be declared;
    ''' every member is Shared.
    ''' </summary>
    Protected Sub New()
    End Sub

    Private Shared Function CreateCommand(ByVal conn As SqlConnection, ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal params() As SqlParameter) As SqlCommand
        ' tr may be Nothing; when given, conn is tr's own connection, which Run and the
        ' transaction ExecuteReader overload both ensure.
        Dim cmd As New SqlCommand(cmdText, conn, tr)
        cmd.CommandType = cmdType
        If params IsNot Nothing Then
            For Each p As SqlParameter In params
                ' Nothing entries are skipped, so a caller may leave optional slots of the array
                ' empty.
                If p Is Nothing Then Continue For
                ' Input, InputOutput and ReturnValue parameters with no value are sent as
                ' DBNull.Value; only Output parameters keep Nothing.
                If p.Value Is Nothing AndAlso p.Direction <> ParameterDirection.Output Then p.Value = DBNull.Value
                cmd.Parameters.Add(p)
            Next
        End If
        Return cmd
    End Function

    ' Runs work on a command; a connection string gets a connection that is closed afterwards.
    ' The parameters are handed back so the caller may use them again.
    Private Shared Function Run(ByVal conn As Object, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal params() As SqlParameter, ByVal work As Func(Of SqlCommand, Object)) As Object
        ' conn is a SqlTransaction, an open SqlConnection or a connection string; a transaction
        ' supplies its own connection.
        Dim tr As SqlTransaction = TryCast(conn, SqlTransaction)
        Dim connection As SqlConnection = TryCast(conn, SqlConnection)
        If tr IsNot Nothing Then connection = tr.Connection
        ' Neither cast matched, so conn is taken as a connection string. The recursive call goes
        ' down the connection path, and Using closes the connection once work returns, so work
        ' must finish with the command before it returns.
        If connection Is Nothing Then
            Using own As New SqlConnection(CStr(conn))
                own.Open()
                Return Run(own, cmdType, cmdText, params, work)
            End Using
        End If
        Dim cmd As SqlCommand = CreateCommand(connection, tr, cmdType, cmdText, params)
        Try
            ' The result comes back boxed as Object; each public overload casts it to its own
            ' return type.
            Return work(cmd)
        Finally
            ' Runs even when the command throws, detaching the parameters, since a SqlParameter
            ' can belong to one collection at a time; output values stay readable on the parameter
            ' objects.
            cmd.Parameters.Clear()
        End Try
    End Function

    Private Shared Function Fill(ByVal cmd As SqlCommand, ByVal ds As DataSet, ByVal tableNames() As String) As Object
        Dim adapter As New SqlDataAdapter(cmd)
        If tableNames IsNot Nothing Then
            For i As Integer = 0 To tableNames.Length - 1
                ' The adapter names result sets "Table", "Table1", "Table2"…; names
                ' {"Users","Roles"} map Table to Users and Table1 to Roles, and any extra result
                ' set keeps its default name.
                adapter.TableMappings.Add(If(i = 0, "Table", "Table" & i), tableNames(i))
            Next
        End If
        ' Filling an existing DataSet merges rows into tables of the same name rather than
        ' replacing them.
        adapter.Fill(ds)
        Return ds
    End Function

    Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Integer
        ' The affected-row count; statements that report no rows give -1.
        Return CInt(Run(connectionString, cmdType, cmdText, params, Function(c) c.ExecuteNonQuery()))
    End Function
    Public Shared Function ExecuteNonQuery(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Integer
        Return CInt(Run(conn, cmdType, cmdText, params, Function(c) c.ExecuteNonQuery()))
    End Function
    Public Shared Function ExecuteNonQuery(ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Integer
        Return CInt(Run(tr, cmdType, cmdText, params, Function(c) c.ExecuteNonQuery()))
    End Function

    Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Object
        ' First column of the first row; Nothing when there are no rows and DBNull.Value when that
        ' value is null.
        Return Run(connectionString, cmdType, cmdText, params, Function(c) c.ExecuteScalar())
    End Function
    Public Shared Function ExecuteScalar(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Object
        Return Run(conn, cmdType, cmdText, params, Function(c) c.ExecuteScalar())
    End Function
    Public Shared Function ExecuteScalar(ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As Object
        Return Run(tr, cmdType, cmdText, params, Function(c) c.ExecuteScalar())
    End Function

    Public Shared Function ExecuteDataset(ByVal connectionString As String, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As DataSet
        ' A fresh DataSet per call, with tables named Table, Table1 and so on.
        Return CType(Run(connectionString, cmdType, cmdText, params, Function(c) Fill(c, New DataSet, Nothing)), DataSet)
    End Function
    Public Shared Function ExecuteDataset(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As DataSet
        Return CType(Run(conn, cmdType, cmdText, params, Function(c) Fill(c, New DataSet, Nothing)), DataSet)
    End Function
    Public Shared Function ExecuteDataset(ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As DataSet
        Return CType(Run(tr, cmdType, cmdText, params, Function(c) Fill(c, New DataSet, Nothing)), DataSet)
    End Function

    Public Shared Sub FillDataset(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ds As DataSet, ByVal tableNames() As String, ByVal ParamArray params() As SqlParameter)
        ' ds is filled in place, with tableNames matched to result sets by position.
        Run(conn, cmdType, cmdText, params, Function(c) Fill(c, ds, tableNames))
    End Sub
    Public Shared Sub FillDataset(ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ds As DataSet, ByVal tableNames() As String, ByVal ParamArray params() As SqlParameter)
        Run(tr, cmdType, cmdText, params, Function(c) Fill(c, ds, tableNames))
    End Sub

    ''' <summary>
    ''' The reader owns the command: output parameters are read once it is closed, and a
    ''' connection string's connection closes with it.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As SqlDataReader
        Dim conn As New SqlConnection(connectionString)
        ' Opened here, outside the Try; if Open fails there is nothing to close.
        conn.Open()
        Try
            Return CreateCommand(conn, Nothing, cmdType, cmdText, params).ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            ' Only when the reader could not be created; once it is returned, CloseConnection
            ' closes the connection when the reader closes.
            conn.Close()
            Throw
        End Try
    End Function
    Public Shared Function ExecuteReader(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As SqlDataReader
        ' conn must already be open; closing the reader leaves it open, and the caller owns both.
        Return CreateCommand(conn, Nothing, cmdType, cmdText, params).ExecuteReader()
    End Function
    Public Shared Function ExecuteReader(ByVal tr As SqlTransaction, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray params() As SqlParameter) As SqlDataReader
        ' The reader uses the transaction's connection, which must stay open until the reader is
        ' closed.
        Return CreateCommand(tr.Connection, tr, cmdType, cmdText, params).ExecuteReader()
    End Function
End Class
