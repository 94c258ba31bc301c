' Shows a grid where the user selects a cell range and types one number, which is then written
' into every selected cell. The edit is allowed only when every column in the selection permits
' editing. Selection changes keep the Edit button's state in step with this, and the click handler
' checks it again before prompting.
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid

Public Class EditOneNumDlg
    Inherits WaterCost.Win.InheritsForms

#Region "Constructor & Destructor"
    Public Sub New()
        MyBase.New()
        ' 此调用～是 Windows 窗体设计器所必需的。
        InitializeComponent()
        ' Must run after InitializeComponent, because m_Grid is created there.
        SpecialInitial()
    End Sub
#End Region

    Private Sub SpecialInitial()
        '设置网格样式
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        m_Grid.SelectionMode = SelectionModeEnum.CellRange
        m_Grid.AutoResize = True
        m_Grid.Cols(0).Width = 16
    End Sub

#Region "Events"

    Private Sub ButtonEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonEdit.Click
        Dim value As Double, col As Integer
        If m_Grid.Selection.IsValid Then
            For col = m_Grid.Selection.LeftCol To m_Grid.Selection.RightCol
                ' A single read-only column in the selected range ends the handler before the user
                ' is prompted.
                If Not m_Grid.Cols(col).AllowEditing Then Exit Sub
            Next
        End If

        ' NaN is passed as the default, so a NaN result means no number was entered and the grid
        ' is left unchanged.
        value = GetInput.GetInputDouble(Resource.Items("INPUT_ONENUM_CAPTION"), Resource.Items("INPUT_ONENUM_DESCRIPTION"), Double.NaN)
        If Not Double.IsNaN(value) Then
            ' Writes the same value into every cell of the current selection.
            m_Grid.SetData(m_Grid.Selection, value, True)
        End If
    End Sub

    Private Sub m_Grid_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Grid.SelChange
        ' The button starts enabled and is turned off at the first read-only column, so an invalid
        ' selection leaves it enabled.
        ButtonEdit.Enabled = True
        Dim col As Integer
        If m_Grid.Selection.IsValid Then
            For col = m_Grid.Selection.LeftCol To m_Grid.Selection.RightCol
                If Not m_Grid.Cols(col).AllowEditing Then
                    ButtonEdit.Enabled = False
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub EditOneNumDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Theme 1 gets WhiteSmoke, and any other value uses the system control color.
        If Setting.UITheme = 1 Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            Me.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

#End Region


End Class
