Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' The project's bill lists (ProjTableSort): code, name and extra price columns are edited in the
''' grid and written at once; lists are moved up or down and deleted with their rows. NeedRefresh
''' tells the caller that lists were deleted, so the prices' use changed.
''' </summary>
Public Class ListMangeDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' The grid is bound to this table's DefaultView, so grid edits land on its rows.
    ''' </summary>
    Private m_Data As ProjTableSort
    ''' <summary>
    ''' Set only when a list delete raised no row errors.
    ''' </summary>
    Private m_NeedRefresh As Boolean

    Public ReadOnly Property NeedRefresh() As Boolean
        Get
            Return m_NeedRefresh
        End Get
    End Property

    Public Sub New(ByVal item As ItemModule, ByVal conn As SqlConnection)
        MyBase.New()
        InitializeComponent()
        Text = "清单管理 - " & item.TheProperty.ItemName
        m_Data = New ProjTableSort(conn)
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = AllowSortingEnum.None
        m_Grid.DataSource = m_Data.MouduleTable.DefaultView
        ' Caption i goes to grid column i. Column i is shown only if its offset i - Cols.Fixed is
        ' 3, 4, 6, 8, 10, 12 or 13. Example: with one fixed column, grid column 4 (offset 3) is
        ' shown and column 2 (offset 1) is hidden.
        Dim captions() As String = ProjTableSort.Captions.Split("|"c)
        For i As Integer = 1 To m_Grid.Cols.Count - 1
            m_Grid.Cols(i).Caption = captions(i)
            m_Grid.Cols(i).Visible = Array.IndexOf(New Integer() {3, 4, 6, 8, 10, 12, 13}, i - m_Grid.Cols.Fixed) >= 0
        Next
        ' The map shows the stored sort type number as its name, so 10 reads 公式汇总. The column is
        ' read-only because the type is chosen only when a list is created.
        Dim types As New Hashtable
        types.Add(0, "建安工程")
        types.Add(1, "工程总投资")
        types.Add(2, "预备费")
        types.Add(10, "公式汇总")
        With m_Grid.Cols(m_Grid.Cols.Fixed + ProjTableSort.ColSortType)
            .DataMap = types
            .AllowEditing = False
        End With
        m_Grid.AutoSizeCols()
        m_Grid.Cols(0).Width = 16
    End Sub

    ''' <summary>
    ''' Valid only for data rows; a fixed row has no DataRowView behind it.
    ''' </summary>
    Private Function RowOf(ByVal r As Integer) As DataRow
        Return CType(m_Grid.Rows(r).DataSource, DataRowView).Row
    End Function

    ''' <summary>
    ''' The pending cell edit is finished first so it is written before the rows move. Moving swaps
    ''' the two lists' SmallOrder values. Example: a at 3 and b at 4 become a at 4 and b at 3. A
    ''' move from the first row up or the last row down does nothing.
    ''' </summary>
    Private Sub ButtonMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUp.Click, ButtonDown.Click
        m_Grid.FinishEditing()
        Dim other As Integer = m_Grid.Row + If(sender Is ButtonUp, -1, 1)
        If m_Grid.Row < m_Grid.Rows.Fixed OrElse other < m_Grid.Rows.Fixed OrElse other >= m_Grid.Rows.Count Then Return
        Dim a As DataRow = RowOf(m_Grid.Row), b As DataRow = RowOf(other)
        Dim order As Object = a(ProjTableSort.ColSmallOrder)
        a(ProjTableSort.ColSmallOrder) = b(ProjTableSort.ColSmallOrder)
        b(ProjTableSort.ColSmallOrder) = order
        ' Each row of the swap is checked for errors on its own.
        If a.HasErrors Then ErrorUtility.ParseError(a, m_Data, DataRowAction.Change, False)
        If b.HasErrors Then ErrorUtility.ParseError(b, m_Data, DataRowAction.Change, False)
        m_Grid.Row = other
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDelete.Click
        m_Grid.FinishEditing()
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        If MessageBox.Show("删除清单""" & RowOf(m_Grid.Row)(ProjTableSort.ColSortName).ToString & """及其全部清单项？", "提示", _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then Return
        Dim row As DataRow = RowOf(m_Grid.Row)
        ' No grid row is removed here: a deleted row drops out of the bound DefaultView.
        row.Delete()
        If row.HasErrors Then
            ErrorUtility.ParseError(row, m_Data, DataRowAction.Delete, False)
        Else
            m_NeedRefresh = True
        End If
    End Sub

    ''' <summary>
    ''' EndEdit commits the cell change on the bound row; a failed write comes back as errors on
    ''' that row.
    ''' </summary>
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles m_Grid.AfterEdit
        Dim row As DataRow = RowOf(e.Row)
        row.EndEdit()
        If row.HasErrors Then ErrorUtility.ParseError(row, m_Data, DataRowAction.Change, False)
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.SetBounds(10, 10, 560, 300)
        Me.m_Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.m_Grid.TabIndex = 0
        Dim buttons() As System.Windows.Forms.Button = {Me.ButtonUp, Me.ButtonDown, Me.ButtonDelete, Me.ButtonClose}
        Dim texts() As String = {"上移(&U)", "下移(&N)", "删除(&D)", "关闭(&C)"}
        For i As Integer = 0 To 3
            buttons(i).SetBounds(580, If(i < 3, 10 + i * 31, 285), 75, 25)
            buttons(i).Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
            buttons(i).TabIndex = i + 1
            buttons(i).Text = texts(i)
        Next
        Me.ButtonClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(665, 320)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.m_Grid, Me.ButtonUp, Me.ButtonDown, Me.ButtonDelete, Me.ButtonClose})
        Me.Name = "ListMangeDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "清单管理"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
