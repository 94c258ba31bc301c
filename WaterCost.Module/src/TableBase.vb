''' <summary>
''' 数据表基类: holds one DataTable loaded by ReLoad and writes its changes back through the
''' subclass's InsertRow, UpdateRow and DeleteRow. With AutoSave (the default) each row is written
''' as it is added, changed or deleted; otherwise SaveAll writes all pending changes. A row that
''' could not be written keeps its change (a delete is taken back) and gets a RowError.
''' </summary>
Public MustInherit Class TableBase
    Protected m_dataTable As DataTable
    Private m_AutoSave As Boolean = True
    Private m_Saving As Boolean

    Public Sub New()
    End Sub

    Public Property AutoSave() As Boolean
        Get
            Return m_AutoSave
        End Get
        Set(ByVal value As Boolean)
            m_AutoSave = value
        End Set
    End Property

    Public ReadOnly Property MouduleTable() As DataTable
        Get
            Return m_dataTable
        End Get
    End Property

    Public Overridable ReadOnly Property ModuleSet() As DataSet
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Sub ReLoad()
    End Sub

    Public Overridable Function GetNextEmptyRow() As DataRow
        Return m_dataTable.NewRow()
    End Function

    Public Overridable Function GetPrimaryKey(ByVal row As DataRow) As String
        Return ""
    End Function

    Public Overridable Function GetMaxLevel() As Integer
        Return 0
    End Function

    Protected Overridable Function InsertRow(ByVal row As DataRow) As Boolean
        Return False
    End Function

    Protected Overridable Function UpdateRow(ByVal row As DataRow) As Boolean
        Return False
    End Function

    Protected Overridable Function DeleteRow(ByVal row As DataRow) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Takes a newly loaded table; the changes made to it from now on are what gets saved.
    ''' </summary>
    Protected Sub SetTable(ByVal table As DataTable)
        If m_dataTable IsNot Nothing Then
            RemoveHandler m_dataTable.RowChanged, AddressOf TableRowChanged
            RemoveHandler m_dataTable.RowDeleted, AddressOf TableRowChanged
        End If
        m_dataTable = table
        AddHandler m_dataTable.RowChanged, AddressOf TableRowChanged
        AddHandler m_dataTable.RowDeleted, AddressOf TableRowChanged
    End Sub

    ''' <summary>
    ''' Writes every pending change; False when a row could not be written.
    ''' </summary>
    Public Function SaveAll() As Boolean
        Dim ok As Boolean = True
        Dim changed As New ArrayList
        For Each row As DataRow In m_dataTable.Rows
            If row.RowState <> DataRowState.Unchanged Then changed.Add(row)
        Next
        For Each row As DataRow In changed
            If Not SaveRow(row) Then ok = False
        Next
        Return ok
    End Function

    Private Sub TableRowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        If Not m_AutoSave OrElse m_Saving Then Return
        Select Case e.Action
            Case DataRowAction.Add, DataRowAction.Change, DataRowAction.Delete
                SaveRow(e.Row)
        End Select
    End Sub

    Private Function SaveRow(ByVal row As DataRow) As Boolean
        Dim ok As Boolean
        m_Saving = True
        Try
            Select Case row.RowState
                Case DataRowState.Added
                    ok = InsertRow(row)
                Case DataRowState.Modified
                    ok = UpdateRow(row)
                Case DataRowState.Deleted
                    ok = DeleteRow(row)
                Case Else
                    Return True
            End Select
            If ok Then
                row.ClearErrors()
                row.AcceptChanges()
            Else
                ' A delete that failed is taken back, so the row and its key can be read again.
                If row.RowState = DataRowState.Deleted Then row.RejectChanges()
                row.RowError = GetPrimaryKey(row)
            End If
        Catch ex As Exception
            ok = False
            row.RowError = ex.Message
        Finally
            m_Saving = False
        End Try
        Return ok
    End Function
End Class
