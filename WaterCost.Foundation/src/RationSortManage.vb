' Shows the records of a RationSort data set in a grid, in one of two modes picked at
' construction: management mode, where rows can be edited, swapped up or down and deleted, and
' open mode, where the user picks a row and its first data-column value is returned through
' OpenRationId. Load binds the grid through GridDataHelper once and sets captions, editing and the
' accept button for the mode. UpdateButtons runs on every Application.Idle cycle to keep button
' visibility and enabled state matched to the current row, and is detached on Closed. In open
' mode, double-click and Enter both go through ButtonOpen_Click.
Imports WaterCost.Win
Imports WaterCost.Module
Public Class RationSortManage
    Inherits InheritsForms
#Region "Form Designer"
    ''' <summary>
    ''' ration is the data set the grid binds to and IsOpen selects open mode; both are only stored
    ''' here and take effect in Load.
    ''' </summary>
    Public Sub New(ByVal ration As RationSort, ByVal IsOpen As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.m_RationSort = ration
        Me.m_WorkOnOpen = IsOpen

    End Sub

#End Region
    Private m_RationSort As RationSort
    Private m_Helper As GridDataHelper
    ''' <summary>
    ''' Holds the first data-column value of the chosen row once ButtonOpen_Click succeeds; Load
    ''' resets it to Nothing.
    ''' </summary>
    Private m_OpenId As Object
    Private m_WorkOnOpen As Boolean

    ''' <summary>
    ''' Read by the caller after an OK result; it stays Nothing when the dialog is cancelled or no
    ''' row is chosen.
    ''' </summary>
    Public ReadOnly Property OpenRationId() As Object
        Get
            Return m_OpenId
        End Get
    End Property

    Private Sub RationSortManage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.Office2007 Then
            Me.BackColor = Color.WhiteSmoke
        Else
            Me.BackColor = SystemColors.Control
        End If
        ' Binding runs only once, since m_Helper is set here and a later Load skips this block.
        If m_Helper Is Nothing Then
            WinUtility.SetGridFace(m_Grid, True)
            m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
            m_Helper = New GridDataHelper("FOUNDATION_RATIONSORT", Resource.Items("FOUNDATION_RATIONSORT", "|"c), "")
            m_Helper.BeginBinding(m_Grid, m_RationSort)

            If Not m_WorkOnOpen Then
                ' With one fixed column, for example, this puts the drop-down memo editor on grid
                ' column 4, the fourth data column.
                m_Grid.Cols(3 + m_Grid.Cols.Fixed).Editor = Me.C1DropDownMemo
            End If
        End If

        ' Application.Idle is a shared event, so the handler is removed again in
        ' RationSortManage_Closed to release this form.
        AddHandler Application.Idle, AddressOf UpdateButtons

        m_OpenId = Nothing
        If m_WorkOnOpen Then
            Me.Text = Resource.Items("CAPTION_RATIONOPNE")
            Me.ButtonExit.Text = Resource.Items("BUTTON_CANCEL")
            Me.m_Grid.AllowEditing = False
            Me.m_Grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
            Me.AcceptButton = Me.ButtonOpen
            ' With no dialog result of its own, ButtonOpen does not close the form by itself;
            ' ButtonOpen_Click closes it only after reading a non-Nothing id.
            Me.ButtonOpen.DialogResult = DialogResult.None
        Else
            Me.Text = Resource.Items("CAPTION_RATIONMANGE")
            Me.ButtonExit.Text = Resource.Items("BUTTON_CLOSE")
        End If
    End Sub

    Private Sub ButtonMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveUp.Click
        ' Only data rows below the first can move up. With Fixed = 1 and the current row 3, the
        ' values at index 1 of rows 3 and 2 are swapped and the selection follows to row 2.
        If m_Grid.Row > m_Grid.Rows.Fixed Then
            Dim idx As Integer = m_Grid.Row
            Dim row As DataRow = CType(m_Grid.Rows(idx).DataSource, DataRowView).Row
            Dim preRow As DataRow = CType(m_Grid.Rows(idx - 1).DataSource, DataRowView).Row
            Dim tempOrder As Object

            tempOrder = row(1)
            row(1) = preRow(1)
            preRow(1) = tempOrder
            m_Grid.Select(idx - 1, m_Grid.Cols.Fixed, idx - 1, m_Grid.Cols.Count - 1)
        End If
    End Sub

    Private Sub ButtonMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMoveDown.Click
        ' The last row cannot move down, and the current row must be a data row rather than a
        ' fixed header row.
        If m_Grid.Row < m_Grid.Rows.Count - 1 And m_Grid.Row >= m_Grid.Rows.Fixed Then
            Dim idx As Integer = m_Grid.Row
            Dim row As DataRow = CType(m_Grid.Rows(idx).DataSource, DataRowView).Row
            Dim preRow As DataRow = CType(m_Grid.Rows(idx + 1).DataSource, DataRowView).Row
            Dim tempOrder As Object

            tempOrder = row(1)
            row(1) = preRow(1)
            preRow(1) = tempOrder
            m_Grid.Select(idx + 1, m_Grid.Cols.Fixed, idx + 1, m_Grid.Cols.Count - 1)
        End If
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        If m_Helper.HaveSelRow Then
            Dim row As DataRow = CType(m_Grid.Rows(m_Grid.Row).DataSource, DataRowView).Row
            ' The row held in FormFoundation.m_CurrentRow cannot be deleted; an error message is
            ' shown instead.
            If row Is FormFoundation.m_CurrentRow Then
                Resource.ShowError("CANNOT_DELETE_RATIONSORT")
                Exit Sub
            End If
            If Resource.ShowYesNo("SURE_DELETE", True) Then
                Me.Cursor = Cursors.WaitCursor

                row.Delete()
                ' Errors left on the row after Delete are passed to ErrorUtility.ParseError
                ' together with the Delete action.
                If row.HasErrors Then ErrorUtility.ParseError(row, m_RationSort, DataRowAction.Delete, False)

                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        ' The current row must lie within the data rows; if the cell read is Nothing the dialog
        ' stays open.
        If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
            m_OpenId = m_Grid.Item(m_Grid.Row, m_Grid.Cols.Fixed)

            If Not m_OpenId Is Nothing Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Move up and down are enabled by position, matching the guards in their click handlers; in
    ''' open mode the edit buttons are hidden and disabled whatever the row.
    ''' </summary>
    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
            If m_WorkOnOpen Then
                Me.ButtonMoveDown.Visible = False
                Me.ButtonMoveUp.Visible = False
                Me.ButtonDelete.Visible = False
                Me.ButtonMoveDown.Enabled = False
                Me.ButtonMoveUp.Enabled = False
                Me.ButtonDelete.Enabled = False
                Me.ButtonOpen.Enabled = True
            Else
                Me.ButtonMoveDown.Visible = True
                Me.ButtonMoveUp.Visible = True
                Me.ButtonDelete.Visible = True
                Me.ButtonOpen.Enabled = True
                Me.ButtonMoveDown.Enabled = m_Grid.Row < m_Grid.Rows.Count - 1
                Me.ButtonMoveUp.Enabled = m_Grid.Row > m_Grid.Rows.Fixed
                Me.ButtonDelete.Enabled = True
            End If
            Me.ButtonOpen.Enabled = True
        Else
            If m_WorkOnOpen Then
                Me.ButtonMoveDown.Visible = False
                Me.ButtonMoveUp.Visible = False
                Me.ButtonDelete.Visible = False
                Me.ButtonMoveDown.Enabled = False
                Me.ButtonMoveUp.Enabled = False
                Me.ButtonDelete.Enabled = False
                Me.ButtonOpen.Enabled = False
            Else
                Me.ButtonMoveDown.Visible = True
                Me.ButtonMoveUp.Visible = True
                Me.ButtonDelete.Visible = True
                Me.ButtonOpen.Enabled = False
                Me.ButtonMoveDown.Enabled = False
                Me.ButtonMoveUp.Enabled = False
                Me.ButtonDelete.Enabled = False
            End If
        End If
    End Sub

    Private Sub RationSortManage_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    Private Sub m_Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Grid.DoubleClick
        If Me.m_WorkOnOpen AndAlso m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
            ' Reuses the open logic, so double-click follows the same row check and close rule.
            Me.ButtonOpen_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub m_Grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_Grid.KeyDown
        If m_WorkOnOpen And e.KeyCode = Keys.Enter Then
            If Me.m_Grid.Row >= m_Grid.Rows.Fixed AndAlso Me.m_Grid.Row < m_Grid.Rows.Count Then
                ' Marking the key handled stops the grid from also acting on Enter before the
                ' dialog opens the row.
                e.Handled = True
                Me.ButtonOpen_Click(Nothing, Nothing)
            End If
        End If
    End Sub

End Class
