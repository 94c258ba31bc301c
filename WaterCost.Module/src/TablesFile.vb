Imports System.Data.SqlClient

''' <summary>
''' 导入导出文件 (.rgj .clj .phb .jxj .fee .apr .pri .sem): the tables of one project page written
''' as a DataSet XML file with its schema; the key column and the project's RationSort go with it
''' as properties of the DataSet. The first table holds the keys, the others the detail rows.
''' Reading a file back saves the chosen keys into this project in one transaction.
''' </summary>
Public Class TablesFile
    Private _conn As SqlConnection
    Private _keyCol As String
    Private _ds As DataSet
    Private _rationSort As Integer
    Private _runOk As Boolean
    Private _haveRepeate As Boolean
    Private _importCount As Integer

    Public Sub New(ByVal conn As SqlConnection, ByVal keyCol As String)
        _conn = conn
        _keyCol = keyCol
    End Sub

    ''' <summary>
    ''' The RationSort of the project the file was written from.
    ''' </summary>
    Public Property RationSort() As Integer
        Get
            Return _rationSort
        End Get
        Set(ByVal value As Integer)
            _rationSort = value
        End Set
    End Property

    Public ReadOnly Property KeyTable() As DataTable
        Get
            Return _ds.Tables(0)
        End Get
    End Property

    ''' <summary>
    ''' After a SaveToDataBase(selList) that returned False: the check ran, and HaveRepeate tells
    ''' whether keys already in the project stopped it.
    ''' </summary>
    Public ReadOnly Property RunOk() As Boolean
        Get
            Return _runOk
        End Get
    End Property

    Public ReadOnly Property HaveRepeate() As Boolean
        Get
            Return _haveRepeate
        End Get
    End Property

    Public ReadOnly Property ImportCount() As Integer
        Get
            Return _importCount
        End Get
    End Property

    Public Sub SaveAsFile(ByVal fileName As String, ByVal tableNames() As String)
        Dim ds As New DataSet("TablesFile")
        For i As Integer = 0 To tableNames.Length - 1
            Dim cmd As String = "SELECT * FROM DBO." & tableNames(i)
            If i = 0 Then cmd &= " ORDER BY " & _keyCol
            SqlHelper.FillDataset(_conn, CommandType.Text, cmd, ds, New String() {tableNames(i)})
        Next
        ds.ExtendedProperties("KeyCol") = _keyCol
        ds.ExtendedProperties("RationSort") = Convert.ToInt32(SqlHelper.ExecuteScalar(_conn, CommandType.Text, "SELECT RationSort FROM DBO.ItemSetup")).ToString
        ds.WriteXml(fileName, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' False when the file cannot be read or was written from another kind of page.
    ''' </summary>
    Public Function OpenFile(ByVal fileName As String) As Boolean
        Try
            _ds = New DataSet
            _ds.ReadXml(fileName, XmlReadMode.ReadSchema)
            If _ds.Tables.Count = 0 OrElse String.Compare(CStr(_ds.ExtendedProperties("KeyCol")), _keyCol, True) <> 0 Then Return False
            _rationSort = Convert.ToInt32(_ds.ExtendedProperties("RationSort"))
            Select Case KeyTable.TableName
                Case "ItemFetchFeeSort"
                    AddRelation("RItemFetchFee", 0, 1, "FeeSortID")
                Case "ProjSemiPrice"
                    AddRelation("RProjSemiPrice", 0, 1, "PriceCode")
                    AddRelation("RProjSemiRation", 1, 2, "RationID")
                Case "ProjPrice"
                    ' SpecialImports finds the rations of a price through ProjPriceAndRation.
                Case Else
                    For i As Integer = 1 To _ds.Tables.Count - 1
                        AddRelation("R" & i, 0, i, _keyCol)
                    Next
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub AddRelation(ByVal name As String, ByVal parent As Integer, ByVal child As Integer, ByVal col As String)
        _ds.Relations.Add(New DataRelation(name, _ds.Tables(parent).Columns(col), _ds.Tables(child).Columns(col), False))
    End Sub

    ''' <summary>
    ''' Saves the rows of the listed keys ("'A','B'" or "1,2", as for SQL IN). When none of them is
    ''' in the project yet, saves and returns True; when some are, saves nothing and returns False
    ''' with RunOk and HaveRepeate set. Fee sorts and prices get new ids, so they never repeat.
    ''' </summary>
    Public Overloads Function SaveToDataBase(ByVal selList As String) As Boolean
        _runOk = False
        _haveRepeate = False
        _importCount = 0
        Try
            Dim name As String = KeyTable.TableName
            If name <> "ItemFetchFeeSort" AndAlso name <> "ProjPrice" Then
                For Each rv As DataRowView In SelectedRows(selList)
                    If Exists(Nothing, rv(_keyCol)) Then _haveRepeate = True
                Next
            End If
            _runOk = True
        Catch ex As Exception
            Return False
        End Try
        If _haveRepeate Then Return False
        _importCount = SaveToDataBase(selList, False)
        Return _importCount >= 0
    End Function

    ''' <summary>
    ''' Saves the rows of the listed keys; keys already in the project are replaced when cover,
    ''' else left as they are. Returns the number of key rows saved, -1 on failure (nothing saved).
    ''' </summary>
    Public Overloads Function SaveToDataBase(ByVal selList As String, ByVal cover As Boolean) As Integer
        Dim tr As SqlTransaction = _conn.BeginTransaction
        Try
            Dim view As DataView = SelectedRows(selList)
            Dim count As Integer
            Select Case KeyTable.TableName
                Case "ItemFetchFeeSort"
                    count = SpecialImports.ImportFetchFeeRows(tr, view)
                Case "ProjPrice"
                    count = SpecialImports.ImportPriceRows(tr, _ds, view)
                Case "ProjSemiPrice"
                    If cover Then
                        For Each rv As DataRowView In view
                            Dim key As Object = rv(_keyCol)
                            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "DELETE DBO.ProjSemiRationDetail WHERE RationID IN (SELECT RationID FROM DBO.ProjSemiRation WHERE PriceCode = @Key)", New SqlParameter("@Key", key))
                            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "DELETE DBO.ProjSemiRation WHERE PriceCode = @Key", New SqlParameter("@Key", key))
                            SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "DELETE DBO.ProjSemiPrice WHERE PriceCode = @Key", New SqlParameter("@Key", key))
                        Next
                    End If
                    count = SpecialImports.ImportSemiPriceRows(tr, view)
                Case Else
                    count = SaveRows(tr, view, cover)
            End Select
            tr.Commit()
            Return count
        Catch ex As Exception
            tr.Rollback()
            Return -1
        End Try
    End Function

    Private Function SelectedRows(ByVal selList As String) As DataView
        Return New DataView(KeyTable, _keyCol & " IN (" & selList & ")", "", DataViewRowState.CurrentRows)
    End Function

    Private Function Exists(ByVal tr As SqlTransaction, ByVal key As Object) As Boolean
        Dim cmd As String = String.Format("SELECT COUNT(*) FROM DBO.{0} WHERE {1} = @Key", KeyTable.TableName, _keyCol)
        If tr Is Nothing Then
            Return CInt(SqlHelper.ExecuteScalar(_conn, CommandType.Text, cmd, New SqlParameter("@Key", key))) > 0
        End If
        Return CInt(SqlHelper.ExecuteScalar(tr, CommandType.Text, cmd, New SqlParameter("@Key", key))) > 0
    End Function

    ''' <summary>
    ''' Tables keyed by a code: each key row with its detail rows; a replaced key loses its old
    ''' detail rows first. Limit prices follow the project's LimitMaterialPrice setting.
    ''' </summary>
    Private Function SaveRows(ByVal tr As SqlTransaction, ByVal view As DataView, ByVal cover As Boolean) As Integer
        Dim count As Integer = 0
        Dim columns As New Hashtable
        For Each table As DataTable In _ds.Tables
            columns(table.TableName) = SqlHelper.ExecuteDataset(tr, CommandType.Text, "SELECT * FROM DBO." & table.TableName & " WHERE 1 = 0").Tables(0).Columns
        Next
        For Each rv As DataRowView In view
            Dim key As Object = rv(_keyCol)
            If Exists(tr, key) Then
                If Not cover Then Continue For
                For i As Integer = _ds.Tables.Count - 1 To 0 Step -1
                    SqlHelper.ExecuteNonQuery(tr, CommandType.Text, String.Format("DELETE DBO.{0} WHERE {1} = @Key", _ds.Tables(i).TableName, _keyCol), New SqlParameter("@Key", key))
                Next
            End If
            InsertRow(tr, rv.Row, CType(columns(KeyTable.TableName), DataColumnCollection))
            For i As Integer = 1 To _ds.Tables.Count - 1
                For Each child As DataRow In rv.Row.GetChildRows("R" & i)
                    InsertRow(tr, child, CType(columns(_ds.Tables(i).TableName), DataColumnCollection))
                Next
            Next
            If KeyTable.TableName = "PriceMaterial" OrElse KeyTable.TableName = "PriceManual" Then
                SqlHelper.ExecuteNonQuery(tr, CommandType.Text, String.Format("UPDATE DBO.{0} SET LimitPrice = 0 WHERE {1} = @Key AND EXISTS (SELECT * FROM DBO.ItemSetup WHERE LimitMaterialPrice = 0)", _
                    KeyTable.TableName, _keyCol), New SqlParameter("@Key", key))
            End If
            count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Inserts the columns the project's table has (PriceMaterial has one per formula item, which
    ''' may differ between projects); a detail row's own identity (GljId) is left to the server.
    ''' </summary>
    Private Sub InsertRow(ByVal tr As SqlTransaction, ByVal row As DataRow, ByVal target As DataColumnCollection)
        Dim cols As New System.Text.StringBuilder, vals As New System.Text.StringBuilder, ps As New ArrayList
        For Each col As DataColumn In row.Table.Columns
            If Not target.Contains(col.ColumnName) OrElse String.Compare(col.ColumnName, "GljId", True) = 0 Then Continue For
            If ps.Count > 0 Then
                cols.Append(", ")
                vals.Append(", ")
            End If
            cols.Append("[" & col.ColumnName & "]")
            vals.Append("@P" & ps.Count)
            ps.Add(New SqlParameter("@P" & ps.Count, row(col)))
        Next
        SqlHelper.ExecuteNonQuery(tr, CommandType.Text, String.Format("INSERT INTO DBO.{0} ({1}) VALUES ({2})", row.Table.TableName, cols, vals), _
            CType(ps.ToArray(GetType(SqlParameter)), SqlParameter()))
    End Sub
End Class
