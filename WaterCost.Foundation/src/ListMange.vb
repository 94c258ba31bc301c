' Shows one column of a TableBase's table as a modal, row-selecting list where the user can add
' entries through an input prompt, delete the current row, or pick a row and return it. The caller
' sets InputCaption and InputDescription, then calls the ShowDialog overload with the table and a
' column index. After an OK result, SelRow holds the chosen row. Adds and deletes go straight to
' the bound table, and row errors are passed to ErrorUtility. While the form is open, an
' Application.Idle handler keeps the buttons in step with the grid selection.
Imports WaterCost.Win
Imports WaterCost.Module
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports System.Data
Imports System.ComponentModel

Public Class ListMange
    Inherits InheritsForms
    Private m_data As TableBase
    Private m_selRow As DataRow
    ''' <summary>
    ''' Index of the table column that is shown and filled by the input prompt. Grid column editCol
    ''' + 1 displays it.
    ''' </summary>
    Private m_editCol As Integer
    Private m_InputCaption As String = ""
    Private m_InputDescription As String = ""
    Private m_Description As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public WriteOnly Property InputCaption() As String
        Set(ByVal Value As String)
            m_InputCaption = Value
        End Set
    End Property
    Public WriteOnly Property InputDescription() As String
        Set(ByVal Value As String)
            m_InputDescription = Value
        End Set
    End Property
    Public ReadOnly Property SelRow() As DataRow
        Get
            Return m_selRow
        End Get
    End Property
    ''' <summary>
    ''' With Rows.Fixed set to 0 there is no header row, so data rows start at grid row 0. Every
    ''' grid column except 0 and editCol + 1 is hidden. For example, editCol 2 leaves grid columns 0
    ''' and 3 visible.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal data As TableBase, ByVal editCol As Integer) As DialogResult
        m_data = data
        m_editCol = editCol
        WinUtility.SetGridFace(m_Grid, True)
        Me.m_Grid.SelectionMode = SelectionModeEnum.Row
        Me.m_Grid.Styles.Item(CellStyleEnum.EmptyArea).BackColor = Color.White
        Me.m_Grid.Rows.Fixed = 0
        m_Grid.Cols.Item(0).Width = 16
        m_Grid.DataSource = m_data.MouduleTable.DefaultView
        Dim i As Integer
        For i = 1 To m_Grid.Cols.Count - 1
            If i <> m_editCol + 1 Then
                m_Grid.Cols.Item(i).Visible = False
            End If
        Next
        m_Grid.ExtendLastCol = True
        Return MyBase.ShowDialog()
    End Function

    Private Sub ButtonNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNew.Click
        ' Adding is disabled until the caller sets InputCaption. An empty reply from the prompt
        ' cancels the add.
        If m_InputCaption.Length = 0 Then Exit Sub
        Dim inputData As String = WaterCost.Win.GetInput.GetInputString(m_InputCaption, m_InputDescription, "")
        If inputData.Length <= 0 Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Dim newRow As DataRow = m_data.GetNextEmptyRow
        newRow.Item(m_editCol) = inputData
        ' Errors raised on the new row by the table are handed to ErrorUtility as an Add action.
        m_data.MouduleTable.Rows.Add(newRow)
        If newRow.HasErrors Then
            ErrorUtility.ParseError(newRow, m_data, DataRowAction.Add, False)
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        If m_Grid.Row >= m_Grid.Rows.Fixed Then
            Me.Cursor = Cursors.WaitCursor
            Dim row As DataRow = CType(m_Grid.Rows.Item(m_Grid.Row).DataSource, DataRowView).Row
            ' The row is removed from the DefaultView the grid shows. Any row error is then
            ' reported as a Delete action.
            row.Delete()

            If row.HasErrors Then
                ErrorUtility.ParseError(row, m_data, DataRowAction.Delete, False)
            End If

            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        If m_Grid.Row >= m_Grid.Rows.Fixed Then
            ' The chosen row is kept for SelRow, and the dialog closes with OK.
            m_selRow = CType(m_Grid.Rows.Item(m_Grid.Row).DataSource, DataRowView).Row
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ListMange_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Setting.UITheme = UIConfig.UIThemeEnum.Office2003 Then
            Me.BackColor = Color.WhiteSmoke
        Else
            Me.BackColor = Drawing.SystemColors.Control
        End If

        ' Application.Idle is a static event, so the handler is removed in Closed to stop it from
        ' running against a closed form.
        AddHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    Private Sub ListMange_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isActionValid As Boolean = m_Grid.Selection.IsValid
        If (isActionValid) Then
            ButtonDelete.Enabled = True
            ButtonOpen.Enabled = True
            Me.BtnUP.Enabled = True
            Me.BtnDown.Enabled = True

        Else
            ButtonOpen.Enabled = False
            ButtonDelete.Enabled = False
            Me.BtnUP.Enabled = False
            Me.BtnDown.Enabled = False
        End If
        ' Down needs a row below the current one. With 5 rows, row 4 fails 4 < 4. Up needs a row
        ' above, so row 0 fails 0 > 0.
        Me.BtnDown.Enabled = isActionValid AndAlso m_Grid.Row < m_Grid.Rows.Count - 1
        Me.BtnUP.Enabled = isActionValid AndAlso m_Grid.Row > m_Grid.Rows.Fixed
    End Sub

    Private Sub BtnUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUP.Click

    End Sub

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDown.Click

    End Sub
End Class
