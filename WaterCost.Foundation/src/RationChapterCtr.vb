' Edits foundation rations through three linked views: a chapter tree, a grid of rations and a
' grid of each ration's detail rows. InitialMember creates a data helper for each view and hooks
' its AfterBinding event, so column editors are attached only after columns exist. LoadData then
' binds the views for the parent's RationId and fills the drop-downs from the shared NumberSorts
' and Teams lists, which grow when users type new values. Toolbar commands act on the current
' selections: bulk numbering, bulk team assignment, an adjustment dialog, and an SQL replacement
' script.
Imports WaterCost.Win
Imports WaterCost.Module

Public Class RationChapterCtr
    Inherits TreeGridDetail


    ''' <summary>
    ''' Editor for detail column Fixed+6. Its items mirror FoundationRationDetail.Teams and are
    ''' replaced by a new instance in InitialMember.
    ''' </summary>
    Friend WithEvents VComboBoxTeam As New VComboBox

    Private WithEvents COMM_ADJUST As C1.Win.C1Command.C1Command
    Private WithEvents COMM_EDITTEAM As C1.Win.C1Command.C1Command

    Private WithEvents COMM_CHANGEGG As C1.Win.C1Command.C1Command
    Private WithEvents COMM_REPLACE As C1.Win.C1Command.C1Command

    ''' <summary>
    ''' Hidden drop-down whose form is a DropTextEditor, used as the cell editor for tree columns 3
    ''' and 4 after the fixed columns.
    ''' </summary>
    Private ComboEdit As C1.Win.C1Input.C1DropDownControl


    Protected Overrides Sub InitialMember()
        ' These controls start hidden because they appear only when the grids host them as cell
        ' editors.
        VComboBoxUnit = New VComboBox
        VComboBoxUnit.Visible = False
        VComboBoxTeam = New VComboBox
        VComboBoxTeam.Visible = False
        ComboEdit = New C1.Win.C1Input.C1DropDownControl
        ComboEdit.DropDownForm = New DropTextEditor
        ComboEdit.ShowUpDownButtons = False
        ComboEdit.BorderStyle = BorderStyle.None
        ComboEdit.Visible = False
        m_DatailFormat = ClipRowFormatEnum.All
        m_TreeHelper = New TreeDataHelper("FOUNDATION_FOUNDATIONRATIONCHAPTER", Resource.Items("FOUNDATION_FOUNDATIONRATIONCHAPTER", "|"c), 1, 2, 0)
        ' Editors are assigned in the AfterBinding handlers, because column objects are not usable
        ' until binding has built them.
        AddHandler m_TreeHelper.AfterBinding, AddressOf TreeAfterBinding
        m_GridHelper = New GridDataHelper("FOUNDATION_FOUNDATIONRATION", Resource.Items("FOUNDATION_FOUNDATIONRATION", "|"c), "")
        AddHandler m_GridHelper.AfterBinding, AddressOf GridAfterBinding


        m_DetailHelper = New GridDataHelper("FOUNDATION_FOUNDATIONRATIONDETAIL", Resource.Items("FOUNDATION_FOUNDATIONRATIONDETAIL", "|"c), "")
        AddHandler m_DetailHelper.AfterBinding, AddressOf DetailAfterBinding
        ' Owner-draw mode is what makes the grid raise OwnerDrawCell, so DrawGrid runs for each
        ' cell.
        m_Grid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        AddHandler m_Grid.OwnerDrawCell, AddressOf DrawGrid
        PanelLeft.Width = 440

    End Sub
    Protected Overrides Sub LoadData()

        ' The tree, the ration grid and the detail table are all keyed by the parent's RationId.
        ' The detail table is created here with an empty code rather than bound.
        m_ItemSort = New FoundationRationChapter(m_Parent.RationId)
        m_TreeHelper.BeginBinding(m_Tree, m_ItemSort)

        m_Item = New FoundationRation(m_Parent.RationId, -1)
        m_GridHelper.BeginBinding(m_Grid, m_Item)

        m_ItemDetail = CreateDetail(m_Parent.RationId, "")

        ' Both lists are cleared before refilling so that a repeated LoadData does not add
        ' duplicate items.
        VComboBoxUnit.Items.Clear()
        For Each ns As String In FoundationRation.NumberSorts
            VComboBoxUnit.Items.Add(ns)
        Next
        VComboBoxTeam.Items.Clear()

        For Each T As String In FoundationRationDetail.Teams
            VComboBoxTeam.Items.Add(T)
        Next

    End Sub
    ''' <summary>
    ''' Each command is registered with the parent's command holder and then linked into the toolbar
    ''' with text and image.
    ''' </summary>
    Protected Overrides Sub SpecialGridToolBar(ByVal toolbar As C1.Win.C1Command.C1ToolBar)
        '单位编号
        COMM_CHANGEGG = New C1.Win.C1Command.C1Command
        COMM_CHANGEGG.Text = Resource.Items("COMM_CHANGEGG_TEXT")
        COMM_CHANGEGG.ImageIndex = 23

        m_Parent.C1CommandHolderF.Commands.Add(COMM_CHANGEGG)
        Dim cl As New C1.Win.C1Command.C1CommandLink(COMM_CHANGEGG)
        cl.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        cl.Delimiter = True
        toolbar.CommandLinks.Add(cl)
        '调整价差

        COMM_ADJUST = New C1.Win.C1Command.C1Command
        COMM_ADJUST.Text = Resource.Items("COMM_ADJUST_TEXT")
        COMM_ADJUST.ImageIndex = 16
        m_Parent.C1CommandHolderF.Commands.Add(COMM_ADJUST)

        cl = New C1.Win.C1Command.C1CommandLink(COMM_ADJUST)
        cl.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        cl.Delimiter = True
        ' COMM_ADJUST is created disabled.
        COMM_ADJUST.Enabled = False

        toolbar.CommandLinks.Add(cl)
    End Sub
    Protected Overrides Sub SpecialDetailToolBar(ByVal toolbar As C1.Win.C1Command.C1ToolBar)
        COMM_EDITTEAM = New C1.Win.C1Command.C1Command
        COMM_EDITTEAM.Text = Resource.Items("COMM_EDITTEAM_TEXT")
        COMM_EDITTEAM.ImageIndex = 23
        m_Parent.C1CommandHolderF.Commands.Add(COMM_EDITTEAM)

        Dim cl As C1.Win.C1Command.C1CommandLink
        cl = New C1.Win.C1Command.C1CommandLink(COMM_EDITTEAM)
        cl.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        cl.Delimiter = True
        toolbar.CommandLinks.Add(cl)
        COMM_REPLACE = New C1.Win.C1Command.C1Command
        COMM_REPLACE.Text = "替换"
        COMM_REPLACE.ImageIndex = 16

        m_Parent.C1CommandHolderF.Commands.Add(COMM_REPLACE)
        cl = New C1.Win.C1Command.C1CommandLink(COMM_REPLACE)
        cl.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        cl.Delimiter = True
        toolbar.CommandLinks.Add(cl)

    End Sub
    Protected Overrides Function CreateDetail(ByVal Ration As Object, ByVal GljCode As Object) As DetailTableBase
        Return New FoundationRationDetail(Ration, GljCode)
    End Function
    Protected Overrides Function CreateInsertDlg() As InsertDlgBase
        Return New FoundationRationDlg(CType(m_Item, FoundationRation))
    End Function
    Protected Overrides Function GetAddDlgCaptionKey() As String
        Return "ADDDETAIL_FOUDATIONRATION"
    End Function
    Protected Overrides Function GetAddDlgDescriptionKey() As String
        Return "ADDDETAIL_ADDDETAIL_FOUDATIONRATION_DESCRIPTION"
    End Function
    '----------------------------------------------------
    Private Sub TreeAfterBinding(ByVal sender As Object, ByVal e As EventArgs)
        m_Tree.Cols(3 + m_Tree.Cols.Fixed).Editor = ComboEdit
        m_Tree.Cols(4 + m_Tree.Cols.Fixed).Editor = ComboEdit
    End Sub
    Private Sub GridAfterBinding(ByVal sender As Object, ByVal e As EventArgs)
        ' Column 4 uses this class's numbering list, while column 3 borrows the material control's
        ' unit combo.
        m_Grid.Cols(4 + m_Grid.Cols.Fixed).Editor = VComboBoxUnit
        m_Grid.Cols(3 + m_Grid.Cols.Fixed).Editor = m_Parent.m_MaterialCtr.VComboBoxUnit
    End Sub
    Private Sub DetailAfterBinding(ByVal sender As Object, ByVal e As EventArgs)
        ' These indices are absolute, unlike the Fixed-offset column below. With one fixed column,
        ' columns 2 to 4 become read-only, while the team editor goes on column 7.
        m_Detail.Cols(2).AllowEditing = False
        m_Detail.Cols(3).AllowEditing = False
        m_Detail.Cols(4).AllowEditing = False

        m_Detail.Cols(6 + m_Detail.Cols.Fixed).Editor = VComboBoxTeam

    End Sub

#Region " M_GRID DRAW"
    Private Sub DrawGrid(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs)

        ' For column 6, a Decimal zero is drawn as blank when column 5 shows no text. Equals(0D)
        ' matches only a boxed Decimal, so a zero of another numeric type still displays.
        If e.Col = 6 Then
            If m_Grid(e.Row, e.Col).Equals(0D) Then
                If m_Grid.GetDataDisplay(e.Row, 5).Trim.Length = 0 Then
                    e.Text = ""
                End If
            End If
        End If

    End Sub
#End Region

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        ' A non-empty numbering value typed into column Fixed+4 is added once to the shared
        ' NumberSorts and to the combo, so later edits can pick it. Contains prevents duplicates.
        If e.Col = m_Grid.Cols.Fixed + 4 Then
            '更新一次编号
            Dim Itemsort As String = Convert.ToString(m_Grid(e.Row, e.Col))
            If Itemsort.Length = 0 Then Return

            If Not FoundationRation.NumberSorts.Contains(Itemsort) Then
                FoundationRation.NumberSorts.Add(Itemsort)
                VComboBoxUnit.Items.Add(Itemsort)
            End If
        End If

    End Sub

    Private Sub m_Dtail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Detail.AfterEdit
        ' Same growth rule for teams: a new non-empty value typed into column Fixed+6 joins
        ' FoundationRationDetail.Teams and the team combo.
        If e.Col = m_Detail.Cols.Fixed + 6 Then
            '更新一次编号
            Dim Itemsort As String = Convert.ToString(m_Detail(e.Row, e.Col))
            If Itemsort.Length = 0 Then Return
            If Not FoundationRationDetail.Teams.Contains(Itemsort) Then
                FoundationRationDetail.Teams.Add(Itemsort)
                VComboBoxTeam.Items.Add(Itemsort)
            End If
        End If

    End Sub

    Private Sub Comm_AdjustClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADJUST.Click
        ' Shown modally with the parent control, so the grid is blocked until the dialog closes.
        Dim dlg As New RationAdjust(m_Parent)
        dlg.ShowDialog()

    End Sub

    Private Sub COMM_CHANGEGGClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CHANGEGG.Click
        ' A selection that starts on a header row is ignored.
        If m_Grid.Selection.TopRow < m_Grid.Rows.Fixed Then Return

        If m_Grid.Selection.IsValid Then
            Dim dlg As New AutoGG()
            Dim I As Integer = 0
            Dim J As Integer
            If dlg.ShowDialog = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                For J = m_Grid.Selection.TopRow To m_Grid.Selection.BottomRow
                    m_Grid(J, m_Grid.Cols.Fixed + 4) = dlg.GGName
                    m_Grid(J, m_Grid.Cols.Fixed + 5) = dlg.GGNumber + dlg.GGStep * I
                    I += 1
                Next
                Me.Cursor = Cursors.Default
            End If

        End If

    End Sub

    Private Sub COMM_EDITTEAMClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_EDITTEAM.Click
        If m_Detail.Selection.TopRow < m_Detail.Rows.Fixed Then Return
        If m_Detail.Selection.IsValid Then
            ' An empty answer leaves the rows unchanged. Otherwise every selected detail row gets
            ' the same team in column Fixed+6.
            Dim TeamNew As String = GetInputString(Resource.Items("INPUT"), Resource.Items("INPUT_TEAM"), "")
            If TeamNew.Length > 0 Then
                For Rowb As Integer = m_Detail.Selection.TopRow To m_Detail.Selection.BottomRow
                    m_Detail(Rowb, m_Detail.Cols.Fixed + 6) = TeamNew
                Next
            End If

        End If
    End Sub

    Private Sub Update_Comm_GG(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Grid.AfterRowColChange
        ' Reads COMM_CHANGEGG and COMM_REPLACE directly, so it depends on SpecialGridToolBar and
        ' SpecialDetailToolBar having created them.
        COMM_CHANGEGG.Enabled = m_Grid.Selection.IsValid
        COMM_REPLACE.Enabled = m_Grid.Selection.IsValid

    End Sub
    Private Sub Update_Comm_Team(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Detail.AfterRowColChange
        ' Both grids' selection changes set this same command, so the last grid touched decides.
        ' This event can fire before SpecialDetailToolBar has created the command.
        If COMM_EDITTEAM Is Nothing Then Return
        COMM_REPLACE.Enabled = m_Detail.Selection.IsValid

        COMM_EDITTEAM.Enabled = m_Detail.Selection.IsValid
    End Sub
    Private Sub m_Detail_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Detail.CellButtonClick
        ' Passes the clicked cell's value to a non-modal ReplaceAllDetailcode window, so editing
        ' can continue while it is open.
        Dim detailCode As String = m_Detail.Item(e.Row, e.Col)
        Dim rdc As New ReplaceAllDetailcode(detailCode)
        rdc.Show()

    End Sub


#Region " 名称更换"
    Private Sub m_Tree_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Tree.CellButtonClick
        ' Prepends the current tree row's text (column Fixed+2) to the name of each selected
        ' ration. For example, "C20" and "Pad" become "C20 Pad". Confirming again prefixes the
        ' name a second time.
        If Resource.ShowOkCancel("名称更换？") Then
            Dim OldName As String = m_Tree.Item(m_Tree.Row, 2 + m_Tree.Cols.Fixed)
            Dim NewName As String
            For R As Integer = m_Grid.Selection.TopRow To m_Grid.Selection.BottomRow
                NewName = OldName & " " & m_Grid.Item(R, m_Grid.Cols.Fixed + 2)
                m_Grid(R, m_Grid.Cols.Fixed + 2) = NewName
            Next
        End If
    End Sub

#End Region

#Region " 替换 "
    Private Sub COMM_REPLACEClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_REPLACE.Click
        ' Needs a current detail row, because its column Fixed+2 supplies the detail code to
        ' replace.
        If m_Detail.Row < m_Detail.Rows.Fixed Then Return
        Dim Rations As String = ""
        With m_Grid.Selection
            For R As Integer = .TopRow To .BottomRow
                ' Each selected ration code (column Fixed+1) is quoted with its single quotes
                ' doubled. For example, A1 and B'2 become 'A1','B''2', before the closing entry.
                Rations &= "'" & Replace(CStr(m_Grid.Rows(R).Item(m_Grid.Cols.Fixed + 1)), "'", "''") & "',"
            Next
        End With
        ' The '###' entry absorbs the trailing comma, so the IN list stays syntactically complete
        ' however many rows are selected.
        Rations &= "'###'"

        Dim Plus As String = _
        "/* " & _
       " SELECT * FROM dbo.FoundationRation WHERE " & _
       " RATIONSORT={0} AND RATIONCODE IN ({2})  */" & _
         " UPDATE  dbo.FoundationRationDetail SET DETAILCODE='去查需要替换的代号'" & _
         " WHERE RATIONSORT={0} AND DETAILCODE= '{1}' AND RATIONCODE IN ({2})"
        Plus = String.Format(Plus, m_Parent.RationId, Convert.ToString(m_Detail.Rows(m_Detail.Row)(m_Detail.Cols.Fixed + 2)).Replace("'", "''"), Rations)
        ' The script is only placed in the dialog's text box here; this class does not run it.
        Dim REP As New GetBatforReplace
        REP.RtBoxSql.Text = Plus
        REP.ShowDialog()

    End Sub
#End Region
End Class
