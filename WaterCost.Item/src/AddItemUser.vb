' Lets the user pick users to add: a read-only grid lists the rows from GetAddUsers, and OK stays
' enabled only while the selection is valid. On OK, each selected row's first-column value fills a
' new module-table row. Rows without errors are handed to the calling dialog, and rows with errors
' go to the error utility.
Imports WaterCost.Win

Public Class AddItemUser : Inherits WaterCost.Win.InheritsForms
    Private _data As WaterCost.Module.ItemUser
    Private _dlg As ItemUserDlg
    Public Sub New(ByVal data As WaterCost.Module.ItemUser, ByVal dlg As ItemUserDlg)
        MyBase.New()
        InitializeComponent()
        _data = data
        _dlg = dlg
    End Sub


    Private _table As DataTable
#Region "m_Grid"
    Private Sub m_Grid_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Grid.AfterSelChange
        ButtonOk.Enabled = m_Grid.Selection.IsValid
    End Sub

#End Region

#Region "Load"
    Private Sub AddItemUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.Office2003 Then Me.BackColor = System.Drawing.Color.WhiteSmoke

        Win.WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowEditing = False
        _table = _data.GetAddUsers
        m_Grid.DataSource = _table.DefaultView
        ' With no fixed header rows or columns, grid indices start at the data, so ButtonOk_Click
        ' reads values directly by grid row.
        m_Grid.Rows.Fixed = 0
        m_Grid.Cols.Fixed = 0
        m_Grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
    End Sub

#End Region

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Walks the selection upward from BottomRow to TopRow, so rows are added in reverse of
        ' their on-screen order.
        For i As Integer = m_Grid.Selection.BottomRow To m_Grid.Selection.TopRow Step -1
            Dim r As DataRow = _data.GetNextEmptyRow
            r.Item(0) = m_Grid.Item(i, 0)
            _data.MouduleTable.Rows.Add(r)

            ' Errors are checked after Rows.Add, so anything flagged while the row is added
            ' decides whether it reaches the dialog.
            If r.HasErrors Then
                Win.ErrorUtility.ParseError(r, _data, DataRowAction.Add, False)
            Else
                _dlg.AddRow(r)
            End If
        Next
        ' Reports OK even if some rows were routed to the error utility.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
