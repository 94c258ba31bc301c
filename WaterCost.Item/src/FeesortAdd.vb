Imports C1.Win.C1FlexGrid
Imports WaterCost.Win

''' <summary>
''' Picks one fee template of the foundation (rows Issel, RationSort, Name, Memo). RationSortID is the
''' ticked template's ration library, -1 when none was chosen or the template is not installed.
''' </summary>
Public Class FeesortAdd
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Only btnOK changes this value. Closing through btnCancel or Escape leaves it at -1.
    ''' </summary>
    Public RationSortID As Integer = -1

    Public Sub New(ByVal dt As DataTable)
        MyBase.New()
        InitializeComponent()
        WinUtility.SetGridFace(m_GridSort, True)
        m_GridSort.DataSource = dt
        m_GridSort.AllowSorting = AllowSortingEnum.None
        m_GridSort.SelectionMode = SelectionModeEnum.Row
        ' The captions and widths arrays are indexed by grid column, so the grid must have exactly
        ' five columns: the fixed column 0 and the four table columns. Width 0 hides the
        ' RationSort id in column 2, which btnOK still reads.
        Dim captions() As String = {"", "选择", "RationSort", "取费模板", "说明"}
        Dim widths() As Integer = {16, 40, 0, 200, 160}
        For i As Integer = 0 To m_GridSort.Cols.Count - 1
            m_GridSort.Cols(i).Caption = captions(i)
            m_GridSort.Cols(i).Width = widths(i)
            ' Only the tick-box column 1 can be edited, so the other cells cannot be changed here.
            m_GridSort.Cols(i).AllowEditing = (i = 1)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The search stops at the first ticked data row. Because AfterEdit leaves at most one row
        ' ticked, that row is the user's choice. If no row is ticked, RationSortID keeps its
        ' value.
        For i As Integer = m_GridSort.Rows.Fixed To m_GridSort.Rows.Count - 1
            If CType(m_GridSort(i, 1), Boolean) Then
                RationSortID = CType(m_GridSort(i, 2), Integer)
                Exit For
            End If
        Next
        Close()
    End Sub

    Private Sub m_GridSort_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles m_GridSort.AfterEdit
        ' At most one template stays ticked.
        If e.Col <> 1 OrElse Not CType(m_GridSort(e.Row, e.Col), Boolean) Then Return
        ' Starting at Rows.Fixed keeps the header row from being written as False.
        For i As Integer = m_GridSort.Rows.Fixed To m_GridSort.Rows.Count - 1
            If i <> e.Row Then m_GridSort(i, e.Col) = False
        Next
    End Sub

    Friend WithEvents m_GridSort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim label As New System.Windows.Forms.Label
        Me.m_GridSort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        label.SetBounds(8, 10, 424, 16)
        label.Text = "选择要采用的取费模板："
        Me.m_GridSort.SetBounds(8, 32, 424, 180)
        Me.m_GridSort.TabIndex = 0
        Me.btnOK.SetBounds(276, 222, 75, 25)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "确定(&O)"
        Me.btnCancel.SetBounds(357, 222, 75, 25)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "取消(&C)"
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(442, 256)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {label, Me.m_GridSort, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FeesortAdd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择取费模板"
        CType(Me.m_GridSort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
