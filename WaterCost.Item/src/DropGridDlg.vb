Imports C1.Win.C1FlexGrid
Imports WaterCost.Win

''' <summary>
''' The row picked in a DropGridDlg, or Nothing when the list closed without a pick.
''' </summary>
Public Delegate Sub AfterSelectedHandler(ByVal row As DataRow)

''' <summary>
''' A list dropped below a grid cell, showing the rows of a table with the row whose column keyCol
''' equals value current (a keyCol above 0 is an id and is hidden). Double-click or Enter picks the
''' current row; Esc or leaving the list closes it. The handler runs once, as the list closes.
''' </summary>
Public Class DropGridDlg
    Inherits WaterCost.Win.InheritsForms

    Private m_Handler As AfterSelectedHandler
    Private m_Selected As DataRow
    Private m_Closing As Boolean
    Private WithEvents m_Grid As C1FlexGrid

    Public Sub New(ByVal handler As AfterSelectedHandler, ByVal owner As Control, ByVal cell As Rectangle, ByVal table As DataTable, ByVal keyCol As Integer, ByVal value As Object)
        MyBase.New()
        m_Handler = handler
        m_Grid = New C1FlexGrid
        m_Grid.Dock = DockStyle.Fill
        Controls.Add(m_Grid)
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        KeyPreview = True
        Me.Owner = TryCast(owner.TopLevelControl, Form)

        WinUtility.SetGridFace(m_Grid, False)
        m_Grid.SelectionMode = SelectionModeEnum.Row
        m_Grid.AllowSorting = AllowSortingEnum.None
        m_Grid.DataSource = table
        m_Grid.AutoSizeCols()
        m_Grid.Cols(0).Width = 16
        If keyCol > 0 Then m_Grid.Cols(m_Grid.Cols.Fixed + keyCol).Visible = False
        For r As Integer = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
            If Convert.ToString(RowOf(r)(keyCol)) = Convert.ToString(value) Then
                m_Grid.Row = r
                Exit For
            End If
        Next
        Bounds = New Rectangle(owner.PointToScreen(New Point(cell.Left, cell.Bottom)), New Size(Math.Max(cell.Width, 420), 200))
    End Sub

    Private Function RowOf(ByVal r As Integer) As DataRow
        Return CType(m_Grid.Rows(r).DataSource, DataRowView).Row
    End Function

    Private Sub Pick()
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        m_Selected = RowOf(m_Grid.Row)
        Close()
    End Sub

    Private Sub m_Grid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Grid.DoubleClick
        Pick()
    End Sub

    Private Sub DropGridDlg_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Pick()
        ElseIf e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub DropGridDlg_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
        If Not m_Closing Then Close()
    End Sub

    Private Sub DropGridDlg_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        m_Closing = True
    End Sub

    Private Sub DropGridDlg_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Dim handler As AfterSelectedHandler = m_Handler
        m_Handler = Nothing
        If handler IsNot Nothing Then handler(m_Selected)
    End Sub
End Class
