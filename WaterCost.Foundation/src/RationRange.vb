' Shows a dialog for choosing a begin and end ration code, then hands them back through BeginCode
' and EndCode once the dialog closes with OK. The chapter grid and the ration list are both fed
' from the data of the RationChapterCtr passed in, and the list is a DataView whose RowFilter is
' rebuilt whenever the chapter selection or a filter check box changes. "?" marks an unset bound.
' The Begin and End buttons keep begin not greater than end by clearing whichever bound would
' break that order, and an Application.Idle handler keeps the buttons and check boxes consistent
' with that state.
Imports C1.Win.C1FlexGrid

Public Class RationRange
    Inherits WaterCost.Win.InheritsForms

    Private m_Chapter As RationChapterCtr
    ''' <summary>
    ''' "?" is the marker for an unset bound; OK is enabled and accepted only when neither bound is
    ''' "?".
    ''' </summary>
    Private m_CodeBegin As String = "?"
    Private m_CodeEnd As String = "?"
    ''' <summary>
    ''' Keeps the label's designer text as a fixed prefix, so SetLabel can append the current range
    ''' to it on every update.
    ''' </summary>
    Private m_Labletext As String

    Private m_TreeHelper As Win.TreeDataHelper
    Private m_GridHelper As Win.GridDataHelper

    Public Sub New(ByVal chapter As RationChapterCtr)
        InitializeComponent()
        m_Chapter = chapter
        SpecialInitial()
    End Sub

    Private Sub SpecialInitial()
        m_Labletext = LabelRange.Text
        ' Must exist before RefreshList can reach FilterRows, which reuses this builder.
        m_FilterStr = New System.Text.StringBuilder("")

        Win.WinUtility.SetGridFace(m_GridChapter, True)
        Win.WinUtility.SetGridFace(m_GridList, True)

        m_GridList.SelectionMode = SelectionModeEnum.Row
        m_GridChapter.AllowEditing = False
        m_GridList.AllowEditing = False

        m_TreeHelper = New Win.TreeDataHelper("FOUNDATION_FOUNDATIONRATIONCHAPTER", _
                                 Resource.Items("FOUNDATION_FOUNDATIONRATIONCHAPTER", "|"c), 1, 2, 0)

        m_GridHelper = New Win.GridDataHelper("FOUNDATION_FOUNDATIONRATION", _
                                            Resource.Items("FOUNDATION_FOUNDATIONRATION", "|"c), "")

        ' The tree grid binds to the chapter control's tree data, so its rows and node order match
        ' that control.
        m_TreeHelper.BeginBinding(m_GridChapter, m_Chapter.TreeHelper.Data)
        m_GridChapter.Cols.Item(m_GridChapter.Cols.Fixed + 3).Visible = False
        m_GridChapter.Cols.Item(m_GridChapter.Cols.Fixed + 4).Visible = False

        ' Filtering only changes this view's RowFilter. The chapter control's table itself is
        ' never altered here.
        m_View = New System.Data.DataView(m_Chapter.GridHelper.Data.MouduleTable)

        m_GridList.DataSource = m_View
        m_Chapter.GridHelper.SetGridCol(m_GridList, 80)
        m_GridList.Cols.Item(m_GridList.Cols.Fixed + 5).Visible = False
        m_GridList.Cols.Item(m_GridList.Cols.Fixed + 4).Visible = False
        m_GridList.Cols.Item(m_GridList.Cols.Fixed + 3).Visible = False
    End Sub

    Public ReadOnly Property BeginCode() As String
        Get
            Return m_CodeBegin
        End Get
    End Property

    Public ReadOnly Property EndCode() As String
        Get
            Return m_CodeEnd
        End Get
    End Property

    Private Sub RationChapter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Win.Setting.UITheme = Win.UIConfig.UIThemeEnum.XP Then
            Me.BackColor = Color.WhiteSmoke
        Else
            Me.BackColor = SystemColors.Control
        End If
        ' The handler is removed again in the Closed handler, so the static Idle event stops
        ' calling into this form after it closes.
        AddHandler Application.Idle, AddressOf UpdateButtonState
        ClearState()
    End Sub

    Private Sub RationChapter_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButtonState
    End Sub

#Region " Command Buttons "
    Private Sub UpdateButtonState(ByVal sender As Object, ByVal e As System.EventArgs)
        ' True only when the current row is a data row, not a header row and not -1.
        Dim inside As Boolean = (m_GridList.Row >= m_GridList.Rows.Fixed) AndAlso _
            (m_GridList.Row < m_GridList.Rows.Count)

        ButtonBegin.Enabled = inside
        ButtonEnd.Enabled = inside
        ButtonOk.Enabled = (m_CodeBegin <> "?") AndAlso (m_CodeEnd <> "?")

        ' All overrides both narrower filters, and UnSort overrides MachId. Setting Checked here
        ' raises CheckedChanged, which refreshes the list.
        If CheckBoxAll.Checked Then
            CheckBoxMachId.Enabled = False
            CheckBoxUnSort.Enabled = False
            CheckBoxMachId.Checked = False
            CheckBoxUnSort.Checked = False

        Else
            CheckBoxUnSort.Enabled = True
            If CheckBoxUnSort.Checked Then
                CheckBoxMachId.Enabled = False
                CheckBoxMachId.Checked = False
            Else
                CheckBoxMachId.Enabled = True
            End If
        End If
    End Sub

    Private Sub ButtonBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBegin.Click
        If m_GridList.Row >= m_GridList.Rows.Fixed AndAlso _
            m_GridList.Row < m_GridList.Rows.Count Then

            ' The code comes from the second data column (Cols.Fixed + 1) of the selected row.
            m_CodeBegin = DirectCast(m_GridList.Rows(m_GridList.Row).Item(1 + m_GridList.Cols.Fixed), String)

            ' Keeps the range ordered. With end "0105" already set, picking begin "0210" compares
            ' greater, so end goes back to "?".
            If m_CodeEnd <> "?" AndAlso String.Compare(m_CodeBegin, m_CodeEnd) > 0 Then
                m_CodeEnd = "?"
            End If
        End If
        SetLabel()
    End Sub

    Private Sub ButtonEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonEnd.Click
        If m_GridList.Row >= m_GridList.Rows.Fixed AndAlso _
            m_GridList.Row < m_GridList.Rows.Count Then

            m_CodeEnd = DirectCast(m_GridList.Rows(m_GridList.Row).Item(1 + m_GridList.Cols.Fixed), String)

            If m_CodeBegin <> "?" AndAlso String.Compare(m_CodeBegin, m_CodeEnd) > 0 Then
                m_CodeBegin = "?"
            End If
        End If
        SetLabel()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Checks the order again before accepting. Any other state resets both bounds.
        If m_CodeBegin <> "?" AndAlso m_CodeEnd <> "?" AndAlso String.Compare(m_CodeBegin, m_CodeEnd) <= 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ClearState()
        End If
    End Sub

#End Region

#Region " Filter "

    Private m_View As System.Data.DataView

    Private Sub CheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxUnSort.CheckedChanged, CheckBoxMachId.CheckedChanged, CheckBoxAll.CheckedChanged
        RefreshList()

    End Sub

    Private Sub m_GridChapter_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_GridChapter.SelChange
        RefreshList()
    End Sub

    Private Sub m_GridList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridList.DoubleClick
        ' Successive double-clicks set begin, then end. A third clears end and starts a new range
        ' from the clicked row.
        If m_CodeBegin = "?" Then
            ButtonBegin_Click(Nothing, Nothing)
        ElseIf m_CodeEnd = "?" Then
            ButtonEnd_Click(Nothing, Nothing)
        Else
            m_CodeEnd = "?"
            ButtonBegin_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub RefreshList()
        If m_View Is Nothing Then
            Return
        End If

        If CheckBoxAll.Checked Then
            m_View.RowFilter = ""
        ElseIf CheckBoxUnSort.Checked Then
            ' Keeps only rows whose TreeId is -1.
            m_View.RowFilter = " TreeId = -1 "
        Else
            If m_GridChapter.Row >= m_GridChapter.Rows.Fixed AndAlso _
            m_GridChapter.Row < m_GridChapter.Rows.Count Then

                If CheckBoxMachId.Checked Then
                    ' Matches only the selected chapter's own id, the first column of its DataRow.
                    ' Its sub-chapters are not included.
                    m_View.RowFilter = "TreeId = '" + CType(CType(m_GridChapter.Rows(m_GridChapter.Row), C1.Win.C1FlexGrid.RowCol).UserData, DataRow)(0).ToString + "'"
                Else
                    FilterRows(m_GridChapter.Rows(m_GridChapter.Row).Node)
                End If
            Else
                ' With no chapter row selected, it falls back to showing all rows. The repeated
                ' call ends because the All branch does not recurse.
                CheckBoxAll.Checked = True
                RefreshList()
            End If
        End If

        ' Clears the selection, so Begin and End stay disabled until the user picks a row from the
        ' new list.
        m_GridList.Row = -1
    End Sub

    Private m_FilterStr As System.Text.StringBuilder

    ''' <summary>
    ''' A node and all its descendants occupy consecutive grid rows, ending at the deepest last
    ''' child. For example, a node on row 3 whose last child is row 5, and whose own last child is
    ''' row 6, gives rows 3 to 6. The ids from those rows form an IN list.
    ''' </summary>
    Private Sub FilterRows(ByVal node As C1.Win.C1FlexGrid.Node)
        'filter datagrid
        Dim begRowInt, endRowInt As Integer
        Dim tmpNode As C1.Win.C1FlexGrid.Node = node
        begRowInt = node.Row.Index
        While tmpNode.Children > 0
            tmpNode = tmpNode.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild)
        End While
        endRowInt = tmpNode.Row.Index

        ' Resetting the length reuses the builder without leftovers from the previous filter.
        m_FilterStr.Length = 0
        m_FilterStr.Append(CType(node.Key, DataRow)(0).ToString)

        For index As Integer = begRowInt + 1 To endRowInt
            m_FilterStr.Append(", " + CType(CType(m_GridChapter.Rows(index), C1.Win.C1FlexGrid.RowCol).UserData, DataRow)(0).ToString)
        Next
        m_View.RowFilter = "TreeID in (" + m_FilterStr.ToString + ")"
    End Sub
#End Region

    Private Sub ClearState()
        m_CodeBegin = "?"
        m_CodeEnd = "?"
        SetLabel()
    End Sub

    Private Sub SetLabel()
        ' The label shows the prefix followed by begin — end, with "?" for any bound not yet
        ' chosen.
        LabelRange.Text = m_Labletext + m_CodeBegin + " — " + m_CodeEnd
    End Sub

End Class
