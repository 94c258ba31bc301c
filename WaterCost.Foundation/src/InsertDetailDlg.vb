' Implements a dialog for picking resource rows from the parent form's manual, material, machine,
' semi and const grids, each shown on its own tab. The first ShowDialog overload hides the bottom
' panel and works as a single pick: SelectRow stores the current row in SelectedRow and closes
' with OK. The second overload shows the bottom panel and works as a multi pick: picked rows
' gather in m_SelTable, which is cloned from the detail list's table, and ButtonOk copies them
' into that table. FindRow filters the current tab to leave out codes that are already picked
' (m_HaveSel) or already in the detail list (m_HaveAdded), then applies the search box. Each
' ShowDialog call resets state with ClearState, rebuilds the tabs with LoadData and trims them
' with SetFormat, in that order.
Imports WaterCost.Win
Imports WaterCost.[Module]

Public Class InsertDetailDlg
    Inherits WaterCost.Win.InheritsForms

    Public Sub New(ByVal form As FormFoundation)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        m_Paren = form
        ' SpecialInitial runs only after m_Paren is set, because its LoadData call reads the
        ' parent's controller grids.
        SpecialInitial()
    End Sub

    Private m_Paren As FormFoundation
    ''' <summary>
    ''' The grid on the currently selected tab. SetFilterCondition sets it; it stays Nothing after
    ''' ClearState until a tab or search-type change occurs.
    ''' </summary>
    Private m_FilterGrid As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' The grid column that is searched: the DataTable ordinal plus the grid's fixed column count,
    ''' or -1 when none is set.
    ''' </summary>
    Private m_FilterCol As Integer
    ''' <summary>
    ''' These two builders hold comma-separated, single-quoted GljCode lists. FindRow places them
    ''' inside a "GljCode not in (...)" row filter.
    ''' </summary>
    Private m_HaveSel As New System.Text.StringBuilder("")
    Private m_HaveAdded As New System.Text.StringBuilder("")
    ''' <summary>
    ''' Holds the rows picked but not yet added. It is created only by SetDetailGrid, so it stays
    ''' Nothing until the second ShowDialog overload has run.
    ''' </summary>
    Private m_SelTable As DataTable
    Private m_SelRow As DataRow
    Private m_IsSpecialMachine As Boolean
    ''' <summary>
    ''' Bit flags naming which tabs SetFormat keeps.
    ''' </summary>
    Private m_Format As ClipRowFormatEnum = ClipRowFormatEnum.None
    Private m_ConstHelper As GridDataHelper
    Private m_ConstForAdjust As GljConst
    Private m_ConstForRation As GljConst
    Private m_DetailList As GridDataHelper
    Private m_Cols As ColIndexs
    ''' <summary>
    ''' Filled only in single-pick mode, when SelectRow closes the dialog with OK. ClearState resets
    ''' it to Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return m_SelRow
        End Get
    End Property
    Private Sub SpecialInitial()
        ' The index chosen here (0 to 2) decides in SetFilterCondition which column the search box
        ' matches against.
        Me.ComboBoxType.SelectedIndex = 0

        WinUtility.SetGridFace(Me.m_SelGrid, True)
        WinUtility.SetGridFace(Me.m_Machine, True)
        WinUtility.SetGridFace(Me.m_Manual, True)
        WinUtility.SetGridFace(Me.m_Material, True)
        WinUtility.SetGridFace(Me.m_Semi, True)
        WinUtility.SetGridFace(Me.m_Const, True)

        Me.m_Machine.AllowEditing = False
        Me.m_Manual.AllowEditing = False
        Me.m_Material.AllowEditing = False
        Me.m_Semi.AllowEditing = False
        Me.m_Const.AllowEditing = False

        Me.m_Cols = New ColIndexs()

        ' The two GljConst sources give the adjust and ration lists. The first ShowDialog overload
        ' binds the adjust list to the const grid, and the second binds the ration list.
        m_ConstHelper = New GridDataHelper("FOUDNATION_GLJCONST", Resource.Items("FOUDNATION_GLJCONST", "|"c), "")
        m_ConstForAdjust = New GljConst(ConstEnum.Adjust)
        m_ConstForRation = New GljConst(ConstEnum.Ration)

        ' The handlers are attached only after this first LoadData, so the tab rebuilding it does
        ' raises no filter updates during construction.
        LoadData()
        AddHandler ComboBoxType.SelectedIndexChanged, AddressOf Me.ChangeFilterCondition
        AddHandler CheckBoxFilter.CheckedChanged, AddressOf Me.FindFirstRow
        ' The button and a double-click on any source grid lead to the same pick logic.
        AddHandler ButtonSel.Click, AddressOf Me.SelectRow
        AddHandler m_Manual.DoubleClick, AddressOf Me.SelectRow
        AddHandler m_Material.DoubleClick, AddressOf Me.SelectRow
        AddHandler m_Machine.DoubleClick, AddressOf Me.SelectRow
        AddHandler m_Semi.DoubleClick, AddressOf Me.SelectRow
        AddHandler m_Const.DoubleClick, AddressOf Me.SelectRow
        AddHandler TextBoxFind.TextChanged, AddressOf Me.FindFirstRow
        AddHandler MagicTab.SelectionChanged, AddressOf Me.ChangeFilterCondition
    End Sub
    ''' <summary>
    ''' The hidden PanelBottom is the mode flag that SelectRow and ButtonOk_Click read. Row
    ''' selection mode limits a pick to one row. The Semi flag is never passed here, so the Semi tab
    ''' is always removed in this mode.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal caption As String, ByVal bShowConst As Boolean) As DialogResult
        ClearState()
        m_IsSpecialMachine = False
        PageMachine.Title = Resource.Items("DETAIL_MACHINE_TILE")
        PageConst.Title = Resource.Items("CONST_TITLE_ADJUST")
        ButtonSel.Text = Resource.Items("BUTTON_OK")
        Me.Text = caption
        Me.PanelBottom.Visible = False
        Me.SplitterH.Visible = False
        ' Shows the second cancel button and swaps button positions as needed (see SetButton2).
        SetButton2(True)

        Me.m_Manual.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.m_Material.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.m_Machine.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.m_Const.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row

        ' LoadData puts all five pages back, and SetFormat then removes the pages that lack a
        ' flag, so each call starts again from the full tab set.
        LoadData()
        If bShowConst Then
            SetFormat(ClipRowFormatEnum.Manual Or ClipRowFormatEnum.Material Or ClipRowFormatEnum.Machine Or ClipRowFormatEnum.GljConst)
            m_ConstHelper.BeginBinding(m_Const, m_ConstForAdjust)
        Else
            SetFormat(ClipRowFormatEnum.Manual Or ClipRowFormatEnum.Material Or ClipRowFormatEnum.Machine)
        End If

        ' The Idle handler is added on every ShowDialog and removed in the Closed handler, which
        ' keeps exactly one subscription per open dialog.
        AddHandler Application.Idle, AddressOf UpdateButton
        Return MyBase.ShowDialog()
    End Function
    ''' <summary>
    ''' Multi-pick mode. When bSpecialMachine is True, SetFilter limits the machine grid to rows
    ''' whose Unit is '元' and the machine tab gets a different title.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal format As ClipRowFormatEnum, ByVal caption As String, ByVal Description As String, ByVal detail As GridDataHelper, ByVal bSpecialMachine As Boolean) As DialogResult
        ClearState()
        m_IsSpecialMachine = bSpecialMachine
        ButtonSel.Text = Resource.Items("BUTTON_SELECT")
        PageConst.Title = Resource.Items("CONST_TITLE_RATION")
        Me.PanelBottom.Visible = True
        Me.SplitterH.Visible = True
        If m_IsSpecialMachine Then
            PageMachine.Title = Resource.Items("DETAIL_MACHINE_SPECIALTITLE")
        Else
            PageMachine.Title = Resource.Items("DETAIL_MACHINE_TILE")
        End If
        SetButton2(False)
        Me.Text = caption
        LabelDescription.Text = Description
        ' The selection grid is rebuilt only when a different detail helper is passed. Reusing the
        ' same helper keeps the cloned schema and column setup, and ClearState has already emptied
        ' its rows.
        If detail IsNot m_DetailList Then
            m_DetailList = detail
            SetDetailGrid()
        End If
        ' SetAdded reads m_Cols.ColGljCode, which SetDetailGrid fills, so this call must come
        ' after SetDetailGrid has run at least once.
        SetAdded()

        ' RowRange allows a block of rows to be selected, and SelectRow copies every row from
        ' TopRow to BottomRow.
        Me.m_Manual.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        Me.m_Material.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        Me.m_Machine.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        Me.m_Const.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        LoadData()
        SetFormat(format)
        ' The const tab is bound to the ration list only when the format includes the GljConst
        ' flag.
        If (format And ClipRowFormatEnum.GljConst) <> 0 Then
            m_ConstHelper.BeginBinding(m_Const, m_ConstForRation)
        End If
        AddHandler Application.Idle, AddressOf UpdateButton
        Return MyBase.ShowDialog()
    End Function
    Private Sub SelectRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_FilterGrid Is Nothing Then Exit Sub
        ' A selection that starts inside the fixed header rows means no data row is selected.
        If m_FilterGrid.Selection.TopRow < m_FilterGrid.Rows.Fixed Then Exit Sub
        If Me.PanelBottom.Visible Then
            ' A grid column index equals the table ordinal plus the fixed column count. For
            ' example, ordinal 2 with one fixed column gives grid column 3.
            Dim GljCodeIndex As Integer = CType(m_FilterGrid.DataSource, DataView).Table.Columns("GljCode").Ordinal + m_FilterGrid.Cols.Fixed
            Dim UnitIndex As Integer = CType(m_FilterGrid.DataSource, DataView).Table.Columns("Unit").Ordinal + m_FilterGrid.Cols.Fixed
            Dim NameIndex As Integer = CType(m_FilterGrid.DataSource, DataView).Table.Columns("Name").Ordinal + m_FilterGrid.Cols.Fixed
            Dim Newrow As DataRow
            For i As Integer = m_FilterGrid.Selection.TopRow To m_FilterGrid.Selection.BottomRow
                Newrow = m_SelTable.NewRow()
                Newrow(m_Cols.ColGljCode) = m_FilterGrid(i, GljCodeIndex)
                Newrow(m_Cols.ColName) = m_FilterGrid(i, NameIndex)
                Newrow(m_Cols.ColUnit) = m_FilterGrid(i, UnitIndex)
                ' The optional columns are used only when their index is 0 or more. A negative
                ' index means the detail table has no such column, so it is skipped.
                If m_Cols.ColType >= 0 Then
                    ' Machine rows whose Unit is '元' get Type 1, and every other row gets Type 2.
                    If Equals(m_FilterGrid, m_Machine) AndAlso Newrow(m_Cols.ColUnit).Equals("元") Then
                        Newrow(m_Cols.ColType) = 1
                    Else
                        Newrow(m_Cols.ColType) = 2
                    End If
                End If

                If m_Cols.ColTeam >= 0 Then
                    Newrow(m_Cols.ColTeam) = ""
                End If

                ' GljType is set from the source grid: manual 1, material 2, machine 4, const 32,
                ' semi 64.
                If m_Cols.ColGljType >= 0 Then
                    If Equals(m_FilterGrid, Me.m_Manual) Then
                        Newrow(m_Cols.ColGljType) = Convert.ToInt32(1)
                    ElseIf Equals(m_FilterGrid, Me.m_Material) Then
                        Newrow(m_Cols.ColGljType) = Convert.ToInt32(2)
                    ElseIf Equals(m_FilterGrid, Me.m_Machine) Then
                        Newrow(m_Cols.ColGljType) = Convert.ToInt32(4)
                    ElseIf Equals(m_FilterGrid, Me.m_Semi) Then
                        Newrow(m_Cols.ColGljType) = Convert.ToInt32(64)
                    ElseIf Equals(m_FilterGrid, Me.m_Const) Then
                        Newrow(m_Cols.ColGljType) = Convert.ToInt32(32)
                    End If
                End If
                ' Amount starts at 0, and the user can edit it later in m_SelGrid.
                Newrow(m_Cols.ColAmount) = 0
                m_SelTable.Rows.Add(Newrow)
            Next
            ' Accepting the changes marks the new rows Unchanged, so a later Delete in
            ' ButtonUnSel_Click followed by AcceptChanges removes them outright.
            m_SelTable.AcceptChanges()
            ' The selection shrinks to the current row because the picked rows are about to be
            ' filtered out of this grid.
            If m_FilterGrid.Row >= m_FilterGrid.Rows.Fixed Then
                m_FilterGrid.Select(m_FilterGrid.Row, 0, m_FilterGrid.Row, m_FilterGrid.Cols.Count - 1, True)
            End If
            m_SelGrid.Select()
            ' The code list is rebuilt first so that FindRow can hide the codes that were just
            ' picked.
            SetHaveSel()
            FindRow()
        Else
            ' Single-pick mode uses the cursor row, not the selection range, and returns its
            ' underlying DataRow.
            m_SelRow = CType(m_FilterGrid.Rows(m_FilterGrid.Row).DataSource, DataRowView).Row
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Copies each pending row into the next empty row of the detail table, then adds that row to
    ''' the table. It runs only in multi-pick mode.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If Not Me.PanelBottom.Visible Then Exit Sub
        Dim mTable As TableBase = m_DetailList.Data
        Dim NewRow As DataRow
        For Each Row As DataRow In m_SelTable.Rows
            NewRow = mTable.GetNextEmptyRow
            NewRow(m_Cols.ColGljCode) = Row(m_Cols.ColGljCode)
            NewRow(m_Cols.ColUnit) = Row(m_Cols.ColUnit)
            NewRow(m_Cols.ColName) = Row(m_Cols.ColName)
            NewRow(m_Cols.ColAmount) = Row(m_Cols.ColAmount)
            If m_Cols.ColType >= 0 Then NewRow(m_Cols.ColType) = Row(m_Cols.ColType)
            If m_Cols.ColTeam >= 0 Then NewRow(m_Cols.ColTeam) = Row(m_Cols.ColTeam)
            If m_Cols.ColGljType >= 0 Then NewRow(m_Cols.ColGljType) = Row(m_Cols.ColGljType)
            mTable.MouduleTable.Rows.Add(NewRow)

            ' A row that carries errors after Add is passed to ErrorUtility as an Add action, and
            ' the loop goes on with the remaining rows.
            If NewRow.HasErrors Then
                ErrorUtility.ParseError(NewRow, mTable, DataRowAction.Add, False)
            End If
        Next
        Me.Close()
    End Sub
    Private Sub FindFirstRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FindRow()
    End Sub
    Private Sub ChangeFilterCondition(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' FindRow runs only when SetFilterCondition found a grid on the selected tab.
        If SetFilterCondition() Then FindRow()
    End Sub
    Private Sub ButtonUnSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUnSel.Click
        If Me.m_SelGrid.Row < Me.m_SelGrid.Rows.Fixed Then Exit Sub
        ' The loop walks from bottom to top, so deleting a row does not shift the indexes of the
        ' rows still to be deleted.
        For nowRow As Integer = Me.m_SelGrid.Selection.BottomRow To Me.m_SelGrid.Selection.TopRow Step -1
            CType(CType(Me.m_SelGrid.Rows(nowRow).DataSource, DataRowView), DataRowView).Delete()
        Next
        ' Committing removes the deleted rows from m_SelTable, which lowers the row count that
        ' UpdateButton checks.
        m_SelTable.AcceptChanges()
        If Me.m_SelGrid.Row >= Me.m_SelGrid.Rows.Fixed Then
            Me.m_SelGrid.Select(Me.m_SelGrid.Row, 0, Me.m_SelGrid.Row, Me.m_SelGrid.Cols.Count - 1)
        End If
        SetHaveSel()
        FindRow()
    End Sub
    Private Sub UpdateButton(ByVal sender As Object, ByVal e As EventArgs)
        ' In single-pick mode m_SelTable can be Nothing, which is why it is checked before Rows is
        ' read.
        Me.ButtonOk.Enabled = (m_SelTable IsNot Nothing AndAlso Me.m_SelTable.Rows.Count > 0)
        Me.ButtonSel.Enabled = (m_FilterGrid IsNot Nothing AndAlso m_FilterGrid.Row >= m_FilterGrid.Rows.Fixed)
        Me.ButtonUnSel.Enabled = (m_SelGrid.Row >= m_SelGrid.Rows.Fixed)
    End Sub
    Private Sub InsertDetailDlg_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButton
    End Sub
    Private Sub ClearState()
        If m_SelTable IsNot Nothing Then m_SelTable.Rows.Clear()
        m_HaveAdded.Length = 0
        m_HaveSel.Length = 0
        ' With m_FilterGrid set to Nothing, FindRow and SelectRow do nothing until
        ' SetFilterCondition picks a grid again. This also covers the TextChanged event raised by
        ' the next line.
        m_FilterGrid = Nothing
        m_FilterCol = -1
        m_SelRow = Nothing
        TextBoxFind.Text = ""

    End Sub
    ''' <summary>
    ''' The swap is idempotent. When ButtonCancel2 is shown it ends up in the lower of the two
    ''' positions (greater Y). When it is hidden, ButtonSel takes the lower position.
    ''' </summary>
    Private Sub SetButton2(ByVal isShow As Boolean)
        Me.ButtonCancel2.Visible = isShow

        If isShow Then
            If ButtonCancel2.Location.Y < ButtonSel.Location.Y Then
                Dim tmp As Point = ButtonCancel2.Location
                ButtonCancel2.Location = ButtonSel.Location
                ButtonSel.Location = tmp
            End If
        Else
            If ButtonCancel2.Location.Y > ButtonSel.Location.Y Then
                Dim tmp As Point = ButtonCancel2.Location
                ButtonCancel2.Location = ButtonSel.Location
                ButtonSel.Location = tmp
            End If
        End If
    End Sub
    'Reset the field of the detailList,and set the allowEditing of every cell
    Private Sub SetDetailGrid()
        Me.m_HaveSel.Length = 0
        ' Clone copies only the schema, so m_SelTable starts empty with the detail table's
        ' columns, and ButtonOk can copy values using the same m_Cols indexes.
        m_SelTable = m_DetailList.Data.MouduleTable.Clone()
        Me.m_SelGrid.DataSource = m_SelTable
        For i As Integer = 0 To Me.m_SelGrid.Cols.Count - 1
            Me.m_SelGrid.Cols(i).AllowEditing = False
        Next
        Me.m_SelGrid.Cols("Unit").AllowEditing = True
        Me.m_SelGrid.Cols("Amount").AllowEditing = True
        m_DetailList.SetGridCol(Me.m_SelGrid, 80)
        ' This loop overwrites the editing flags set above for every non-fixed column, copying
        ' each one from the matching column of the detail grid.
        For i As Integer = Me.m_SelGrid.Cols.Fixed To Me.m_SelGrid.Cols.Count - 1
            Me.m_SelGrid.Cols(i).AllowEditing = m_DetailList.Grid.Cols(i).AllowEditing
        Next
        ' Every later use of m_Cols (in SelectRow, ButtonOk, SetAdded and SetHaveSel) depends on
        ' this call.
        m_Cols.FromTable(m_DetailList.Data.MouduleTable)

        Dim src As C1.Win.C1FlexGrid.Column
        Dim tar As C1.Win.C1FlexGrid.Column
        ' The DataMap and Editor come from the detail grid's column at the same position, so the
        ' selection grid shows and edits the values the same way.
        If m_Cols.ColType >= 0 Then
            src = m_SelGrid.Cols(m_Cols.ColType + m_SelGrid.Cols.Fixed)
            tar = m_DetailList.Grid.Cols(m_Cols.ColType + m_SelGrid.Cols.Fixed)
            src.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            src.DataMap = tar.DataMap
            src.Editor = tar.Editor
        End If
        If m_Cols.ColGljType >= 0 Then
            src = m_SelGrid.Cols(m_Cols.ColGljType + m_SelGrid.Cols.Fixed)
            tar = m_DetailList.Grid.Cols(m_Cols.ColGljType + m_SelGrid.Cols.Fixed)
            src.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            src.DataMap = tar.DataMap
            src.Editor = tar.Editor
            src.AllowEditing = True
            m_DetailList.SetGridCol(Me.m_SelGrid, 130)
        End If
        ' The Team column uses the parent's team combo box as its editor.
        If m_Cols.ColTeam >= 0 Then
            m_SelGrid.Cols(m_Cols.ColTeam + m_SelGrid.Cols.Fixed).Editor = m_Paren.m_RationChapterCtr.VComboBoxTeam
        End If
    End Sub
    Private Sub LoadData()
        ' All pages are removed from the last index down, then the five pages are re-added in a
        ' fixed order for SetFormat to trim.
        For i As Integer = MagicTab.TabPages.Count - 1 To 0 Step -1
            MagicTab.TabPages.RemoveAt(i)
        Next
        Me.MagicTab.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.PageManual, Me.PageMaterial, Me.PageMachine, Me.PageSemi, Me.PageConst})

        SetGridHelper(m_Paren.m_ManualCtr.GridHelper, Me.m_Manual)
        SetGridHelper(m_Paren.m_MaterialCtr.GridHelper, Me.m_Material)
        SetGridHelper(m_Paren.m_MachineCtr.GridHelper, Me.m_Machine)
        SetGridHelper(m_Paren.m_SemiCtr.GridHelper, Me.m_Semi)
    End Sub
    Private Sub SetGridHelper(ByVal helper As GridDataHelper, ByVal desGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' A grid is rebound only when it has no source or its view points at a different table
        ' from the parent's current one. Otherwise the existing view is kept, and FindRow resets
        ' its RowFilter anyway.
        If desGrid.DataSource Is Nothing OrElse CType(desGrid.DataSource, DataView).Table IsNot helper.Data.MouduleTable Then
            Dim view As New DataView(helper.Data.MouduleTable)
            desGrid.DataSource = view
            helper.SetGridCol(desGrid, 60)
        End If
    End Sub
    Private Sub SetFormat(ByVal format As ClipRowFormatEnum)
        m_Format = format
        ' Each flag is tested bitwise. For example, Manual Or Material Or Machine removes the Semi
        ' and Const pages and leaves three tabs.
        If (m_Format And ClipRowFormatEnum.Manual) = 0 Then MagicTab.TabPages.Remove(Me.PageManual)
        If (m_Format And ClipRowFormatEnum.Material) = 0 Then MagicTab.TabPages.Remove(Me.PageMaterial)
        If (m_Format And ClipRowFormatEnum.Machine) = 0 Then MagicTab.TabPages.Remove(Me.PageMachine)
        If (m_Format And ClipRowFormatEnum.Semi) = 0 Then MagicTab.TabPages.Remove(Me.PageSemi)
        If (m_Format And ClipRowFormatEnum.GljConst) = 0 Then MagicTab.TabPages.Remove(Me.PageConst)
    End Sub
    Private Sub SetAdded()
        ' Only the rows visible in the detail table's DefaultView count as added.
        Dim view As DataView = m_DetailList.Data.MouduleTable.DefaultView
        m_HaveAdded.Length = 0
        If view.Count > 0 Then
            ' Single quotes are doubled to suit DataView expression syntax. For example, the codes
            ' A and O'B produce 'A', 'O''B'.
            m_HaveAdded.Append("'" & view(0)(m_Cols.ColGljCode).ToString.Replace("'", "''") & "'")
            For i As Integer = 1 To view.Count - 1
                m_HaveAdded.Append(", '" & view(i)(m_Cols.ColGljCode).ToString.Replace("'", "''") & "'")
            Next
        End If
    End Sub
    Private Sub SetHaveSel()
        m_HaveSel.Length = 0
        If m_SelTable.Rows.Count > 0 Then
            For Each Row As DataRow In m_SelTable.Rows
                ' Every code is written with a leading ", ", and the first two characters are then
                ' removed. For example, codes X and Y give ", 'X', 'Y'", which becomes "'X', 'Y'".
                m_HaveSel.Append(", '" & Row(m_Cols.ColGljCode).ToString.Replace("'", "''") & "'")
            Next
            m_HaveSel.Remove(0, 2)
        End If
    End Sub
    Private Function SetFilterCondition() As Boolean
        m_FilterGrid = Nothing
        If MagicTab.SelectedTab Is Nothing Then Return False
        ' The first control on each tab page is taken to be that page's grid.
        m_FilterGrid = CType(MagicTab.SelectedTab.Controls(0), C1.Win.C1FlexGrid.C1FlexGrid)
        If m_FilterGrid Is Nothing Then Return False
        m_FilterCol = -1
        Select Case ComboBoxType.SelectedIndex
            Case 0
                ' Type 0 searches the Spell column, except on the const grid, which searches Name.
                ' Type 1 searches Name and type 2 searches GljCode.
                If Equals(m_FilterGrid, m_Const) Then
                    m_FilterCol = CType(m_FilterGrid.DataSource, DataView).Table.Columns("Name").Ordinal + m_FilterGrid.Cols.Fixed
                Else
                    m_FilterCol = CType(m_FilterGrid.DataSource, DataView).Table.Columns("Spell").Ordinal + m_FilterGrid.Cols.Fixed
                End If
            Case 1
                m_FilterCol = CType(m_FilterGrid.DataSource, DataView).Table.Columns("Name").Ordinal + m_FilterGrid.Cols.Fixed
            Case 2
                m_FilterCol = CType(m_FilterGrid.DataSource, DataView).Table.Columns("GljCode").Ordinal + m_FilterGrid.Cols.Fixed
        End Select
        Return True
    End Function
    Private Sub FindRow()
        If m_FilterGrid Is Nothing Then Exit Sub
        Dim view As DataView = CType(m_FilterGrid.DataSource, DataView)
        Dim filter As String
        ' The two lists are joined with ", " only when both are non-empty.
        If m_HaveAdded.Length = 0 Then
            filter = m_HaveSel.ToString
        ElseIf m_HaveSel.Length > 0 Then
            filter = m_HaveSel.ToString & ", " & m_HaveAdded.ToString
        Else
            filter = m_HaveAdded.ToString
        End If

        ' With an empty search box, only the exclusion filter applies, and the grid scrolls to the
        ' top with no current row.
        If TextBoxFind.Text.Length = 0 Then
            If filter.Length > 0 Then
                SetFilter(view, "GljCode not in (" & filter & ")")
            Else
                SetFilter(view, "")
            End If
            m_FilterGrid.TopRow = 0
            m_FilterGrid.Row = -1
            Exit Sub
        End If
        If CheckBoxFilter.Checked Then
            ' The search text becomes a prefix Like on the search column. The characters [, ], *
            ' and % are wrapped in brackets and quotes are doubled, so "50%" gives Like '50[%]%'.
            Dim tempFilter As String = view.Table.Columns(m_FilterCol - m_FilterGrid.Cols.Fixed).ColumnName & " Like '" & System.Text.RegularExpressions.Regex.Replace(TextBoxFind.Text, "[\[\]*%]", "[$0]").Replace("'", "''") & "%' "
            If filter.Length > 0 Then
                SetFilter(view, tempFilter & " And GljCode not in (" & filter & ")")
            Else
                SetFilter(view, tempFilter)
            End If
            ' With matches present, the first data row becomes current.
            If m_FilterGrid.Rows.Count > m_FilterGrid.Rows.Fixed Then m_FilterGrid.Row = m_FilterGrid.Rows.Fixed
        Else
            If filter.Length > 0 Then
                SetFilter(view, "GljCode not in (" & filter & ")")
            Else
                SetFilter(view, "")
            End If
            ' Without filtering by text, the grid is sorted ascending on the search column and
            ' jumps to the first row that FindRow matches, starting from the first data row. If
            ' nothing matches, there is no current row.
            m_FilterGrid.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, m_FilterCol)
            Dim row As Integer = m_FilterGrid.FindRow(TextBoxFind.Text, m_FilterGrid.Rows.Fixed, m_FilterCol, False, False, False)
            If row >= m_FilterGrid.Rows.Fixed Then
                m_FilterGrid.TopRow = row
                m_FilterGrid.Row = row
            Else
                m_FilterGrid.Row = -1
            End If
        End If
    End Sub
    Private Sub SetFilter(ByVal view As System.Data.DataView, ByVal filter As String)
        ' In special-machine mode the machine grid also requires Unit '元'. Appending to an empty
        ' filter leaves that clause alone.
        If m_IsSpecialMachine AndAlso Equals(m_FilterGrid, Me.m_Machine) Then
            If filter.Length > 0 Then
                filter &= " And Unit='元' "
            Else
                filter &= " Unit = '元' "
            End If
        End If
        view.RowFilter = filter
    End Sub
    Private Sub InsertDetailDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The VistaBlue theme uses a WhiteSmoke background, and other themes use the system
        ' control color.
        If Setting.UITheme = UIConfig.UIThemeEnum.VistaBlue Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
            Me.MagicTab.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.MagicTab.BackColor = System.Drawing.SystemColors.Control
        End If
        WinUtility.SetGridColor(Me.m_SelGrid)
        WinUtility.SetGridColor(Me.m_Machine)
        WinUtility.SetGridColor(Me.m_Manual)
        WinUtility.SetGridColor(Me.m_Material)
        WinUtility.SetGridColor(Me.m_Semi)
        WinUtility.SetGridColor(Me.m_Const)
    End Sub
End Class
