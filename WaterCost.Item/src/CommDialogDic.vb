Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' The kinds of entries of a code table that CommDialogDic edits (the value of its kind column).
''' </summary>
Public Enum CommDialogKind
    PriceType = 2
End Enum

''' <summary>
''' Edits the entries of one kind of a code table (rows whose kindField is kind, each an id, a name
''' and an order) and picks one. Every change is written at once.
''' </summary>
Public Class CommDialogDic
    Inherits WaterCost.Win.InheritsForms

    Private m_Conn As SqlConnection
    Private m_Kind As Integer
    ''' <summary>
    ''' Indexed by number: 0 reads the kind's entries, 1 inserts, 2 renames, 3 deletes, 4 sets one
    ''' entry's order.
    ''' </summary>
    Private m_Sql() As String
    ''' <summary>
    ''' Bound to the grid, with columns id, name, order; RowOf(...)(0) and (1) rely on this order.
    ''' </summary>
    Private m_Data As DataTable

    ''' <summary>
    ''' Shows the dialog on the table's entries of the given kind; after OK value is the id of the
    ''' picked entry and True is returned, otherwise value is left as it was.
    ''' </summary>
    Public Shared Function ShowDialogOK(ByVal conn As SqlConnection, ByVal kind As Integer, ByVal kindField As String, ByVal table As String, _
            ByVal idField As String, ByVal nameField As String, ByVal orderField As String, ByRef value As Object) As Boolean
        Dim dlg As New CommDialogDic(conn, kind, kindField, table, idField, nameField, orderField)
        If dlg.ShowDialog() <> DialogResult.OK Then Return False
        ' Column 0 is the id; OK comes only from ButtonOk_Click, which requires a current data
        ' row.
        value = dlg.RowOf(dlg.m_Grid.Row)(0)
        Return True
    End Function

    Private Sub New(ByVal conn As SqlConnection, ByVal kind As Integer, ByVal kindField As String, ByVal table As String, _
            ByVal idField As String, ByVal nameField As String, ByVal orderField As String)
        MyBase.New()
        InitializeComponent()
        m_Conn = conn
        m_Kind = kind
        ' Names are bracketed and written into the text because SQL cannot take identifiers as
        ' parameters; values go through parameters.
        Dim t As String = "[" & table & "]", id As String = "[" & idField & "]", name As String = "[" & nameField & "]"
        Dim order As String = "[" & orderField & "]", k As String = "[" & kindField & "]"
        ' The insert takes one more than the largest id in the whole table and one more than the
        ' largest order of this kind, so the entry comes last: ids up to 7 and orders 1 to 3 give
        ' id 8, order 4. The aggregate SELECT returns one row even on an empty table, where both
        ' come to 1.
        m_Sql = New String() { _
            String.Format("SELECT {0}, {1}, {2} FROM dbo.{3} WHERE {4} = @Kind ORDER BY {2}", id, name, order, t, k), _
            String.Format("INSERT dbo.{3} ({0}, {1}, {4}, {2}) SELECT ISNULL(MAX({0}), 0) + 1, @Name, @Kind, " & _
                "(SELECT ISNULL(MAX({2}), 0) + 1 FROM dbo.{3} WHERE {4} = @Kind) FROM dbo.{3}", id, name, order, t, k), _
            String.Format("UPDATE dbo.{2} SET {1} = @Name WHERE {0} = @Id AND {3} = @Kind", id, name, t, k), _
            String.Format("DELETE dbo.{1} WHERE {0} = @Id AND {2} = @Kind", id, t, k), _
            String.Format("UPDATE dbo.{2} SET {1} = @Order WHERE {0} = @Id AND {3} = @Kind", id, order, t, k)}
        WinUtility.SetGridFace(m_Grid, True)
        ' Sorting stays off because the shown order must match the order field, which
        ' ButtonMove_Click renumbers from the row sequence.
        m_Grid.AllowSorting = AllowSortingEnum.None
        m_Grid.SelectionMode = SelectionModeEnum.Row
        LoadData(Nothing)
    End Sub

    Private Sub LoadData(ByVal id As Object)
        m_Data = SqlHelper.ExecuteDataset(m_Conn, CommandType.Text, m_Sql(0), New SqlParameter("@Kind", m_Kind)).Tables(0)
        m_Grid.DataSource = m_Data
        m_Grid.Cols(0).Width = 16
        m_Grid.Cols(1).Visible = False
        m_Grid.Cols(3).Visible = False
        m_Grid.Cols(2).Caption = "名称"
        m_Grid.Cols(2).Width = 260
        For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            If RowOf(r)(0).Equals(id) Then m_Grid.Row = r
        Next
    End Sub

    Private Function RowOf(ByVal r As Integer) As DataRow
        Return CType(m_Grid.Rows(r).DataSource, DataRowView).Row
    End Function

    Private Sub Execute(ByVal sql As Integer, ByVal ParamArray params() As SqlParameter)
        Dim all As New Generic.List(Of SqlParameter)(params)
        all.Add(New SqlParameter("@Kind", m_Kind))
        SqlHelper.ExecuteNonQuery(m_Conn, CommandType.Text, m_Sql(sql), all.ToArray)
    End Sub

    Private Sub ButtonAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAdd.Click
        Execute(1, New SqlParameter("@Name", "新类别"))
        LoadData(Nothing)
        ' The new entry has the largest order, so after reloading it is the last row; its name
        ' cell opens so the default name can be typed over.
        m_Grid.Row = m_Grid.Rows.Count - 1
        m_Grid.StartEditing(m_Grid.Row, 2)
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles m_Grid.AfterEdit
        Dim row As DataRow = RowOf(e.Row)
        ' Only the name column is visible, so the bound row's name is what changed; it is written
        ' back by id, with DBNull sent as an empty string.
        Execute(2, New SqlParameter("@Name", Convert.ToString(row(1))), New SqlParameter("@Id", row(0)))
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDelete.Click
        If m_Grid.Row < m_Grid.Rows.Fixed OrElse Not Resource.ShowYesNo("SURE_DELETE", True) Then Return
        Execute(3, New SqlParameter("@Id", RowOf(m_Grid.Row)(0)))
        LoadData(Nothing)
    End Sub

    Private Sub ButtonMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUp.Click, ButtonDown.Click
        Dim other As Integer = m_Grid.Row + If(sender Is ButtonUp, -1, 1)
        ' Nothing happens without a current data row, or when moving the first row up or the last
        ' down.
        If m_Grid.Row < m_Grid.Rows.Fixed OrElse other < m_Grid.Rows.Fixed OrElse other >= m_Grid.Rows.Count Then Return
        ' The entries are numbered in their shown order with the two swapped.
        Dim ids As New ArrayList
        For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            ids.Add(RowOf(r)(0))
        Next
        ' Positions are grid rows minus the fixed rows: with one fixed row and A, B, C in rows 1
        ' to 3, Down on row 1 swaps positions 0 and 1, and B, A, C get orders 1, 2, 3.
        Dim moved As Object = ids(m_Grid.Row - m_Grid.Rows.Fixed)
        ids(m_Grid.Row - m_Grid.Rows.Fixed) = ids(other - m_Grid.Rows.Fixed)
        ids(other - m_Grid.Rows.Fixed) = moved
        ' Every entry is rewritten, so gaps or ties in the old orders are closed too.
        For i As Integer = 0 To ids.Count - 1
            Execute(4, New SqlParameter("@Order", i + 1), New SqlParameter("@Id", ids(i)))
        Next
        ' Reloading with the moved id keeps that entry current at its new place.
        LoadData(moved)
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        ' Commits an open edit so its name is written through AfterEdit before the dialog closes.
        m_Grid.FinishEditing()
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.SetBounds(10, 10, 300, 260)
        Me.m_Grid.TabIndex = 0
        Dim buttons() As System.Windows.Forms.Button = {Me.ButtonAdd, Me.ButtonDelete, Me.ButtonUp, Me.ButtonDown, Me.ButtonOk, Me.ButtonCancel}
        Dim texts() As String = {"新增(&A)", "删除(&D)", "上移(&U)", "下移(&N)", "确定(&O)", "取消(&C)"}
        For i As Integer = 0 To 5
            buttons(i).SetBounds(320, If(i < 4, 10 + i * 31, 214 + (i - 4) * 31), 75, 25)
            buttons(i).TabIndex = i + 1
            buttons(i).Text = texts(i)
        Next
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(405, 280)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.m_Grid, Me.ButtonAdd, Me.ButtonDelete, Me.ButtonUp, Me.ButtonDown, Me.ButtonOk, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CommDialogDic"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "类别"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
