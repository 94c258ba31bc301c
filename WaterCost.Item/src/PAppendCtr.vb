' Shows supplementary rations in a master grid and the component rows of the selected ration in a
' detail grid, and implements the page contract that the parent FormItem drives. XRefresh loads or
' reloads the ration data, binds it, then forces LoadDetail, which picks the detail rows by the
' code in the first data column of the current master row. Row changes, sorts and code edits in
' the master grid call LoadDetail again. _NowRefresh is raised during setup, refresh and paste so
' that grid events fired meanwhile do not reload the detail halfway. Copy and paste move rows
' through ClipDataRow as data sets, and XAfterAction sets the parent's command states from both
' helpers' selections.
Imports WaterCost.Module
Imports WaterCost.Win
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

Public Class PAppendCtr
	Implements IPageControls
 
	Public Sub New(ByVal p As FormItem)
		MyBase.New()
		InitializeComponent()
        ' The parent must be stored before SpecialInitial, which builds toolbars, commands and
        ' context menus through it.
        _Parent = p
        SpecialInitial()
	End Sub

    Private _Parent As FormItem
    Private _AllowEdit As Boolean
    ''' <summary>
    ''' True while bindings are being rebuilt; the grid event handlers and XAfterAction return at
    ''' once while it is set.
    ''' </summary>
    Private _NowRefresh As Boolean
    Private _HelperRation, _HelperDetail As GridDataHelper
    Private _DataRation As AppendRation
    Private _DataDetail As AppendRationDetail

    Private Sub SpecialInitial()
        ' Raised for the whole setup so grid events fired while the grids are styled and bound do
        ' not call LoadDetail before any data exists.
        _NowRefresh = True
        WinUtility.SetGridFace(m_GridRation, True)
        WinUtility.SetGridFace(m_GridDetail, True)

        Dim t As C1ToolBar
        t = InitialMainToolBar()
        ' The first link of the toolbar returned by CreateToolbar gets a page-specific tooltip;
        ' InitialMainToolBar has already appended the add-from-semi command after it.
        t.CommandLinks(0).ToolTipText = "添加补充定额"
        PanelToolBar.Controls.Add(t)
        SetMainContextMenu(t)

        t = _Parent.CreateDetailToolBar()
        PanelToolDetail.Controls.Add(t)
        SetDetailContextMenu(t)

        _HelperRation = New GridDataHelper("ITEM_APPENDRATION", "|定额号|名称|Spell|单位".Split("|"), "补充定额")

        _HelperDetail = New GridDataHelper("ITEM_APPENDRATIONDETAIL", _
                "|GljId|AppendRationCode|代号|名称|单位|数量|人材机类型".Split("|"), "定额组成项")
        ' The detail column settings are reapplied after every binding, because each BeginBinding
        ' rebuilds the detail grid's columns.
        AddHandler _HelperDetail.AfterBinding, AddressOf AfterDetailBinding

        ' Owner drawing is needed so m_GridDetail_OwnerDrawCell can swap the stored type number
        ' for display text.
        m_GridDetail.DrawMode = DrawModeEnum.OwnerDraw

        _NowRefresh = False
    End Sub

    ''' <summary>
    ''' Reads the code from the first data column of the current master row, or keeps an empty code
    ''' when no data row is current. Detail is reloaded when forced or when that code differs from
    ''' the one already loaded. The first call creates the detail data and must pass must = True,
    ''' because OrElse then skips the comparison against the still-empty _DataDetail.
    ''' </summary>
    Private Sub LoadDetail(ByVal must As Boolean)
        Dim code As Object = ""
        If m_GridRation.Row >= m_GridRation.Rows.Fixed AndAlso _
            m_GridRation.Row < m_GridRation.Rows.Count Then code = _
            m_GridRation.Item(m_GridRation.Row, m_GridRation.Cols.Fixed)
        If must OrElse Not code.Equals(_DataDetail.AppendRationCode) Then
            If _DataDetail Is Nothing Then
                _DataDetail = New AppendRationDetail(_Parent.TheItem.Connection, code)
            Else
                _DataDetail.AppendRationCode = code
                _DataDetail.ReLoad()
            End If
            ' Rebinding raises AfterBinding, which re-locks columns and reattaches the material
            ' map.
            _HelperDetail.BeginBinding(m_GridDetail, _DataDetail)
        End If
    End Sub

    ''' <summary>
    ''' Builds the master grid's right-click menu from the toolbar's commands at positions 2, 3 and
    ''' then 1, with a separator before the last, so menu and toolbar run the same command objects.
    ''' </summary>
    Private Sub SetMainContextMenu(ByVal toolBar As C1ToolBar)
        Dim menus As C1ContextMenu = New C1ContextMenu
        Dim cl As C1CommandLink
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(2).Command)
        menus.CommandLinks.Add(cl)
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(3).Command)
        menus.CommandLinks.Add(cl)
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(1).Command)
        cl.Delimiter = True
        menus.CommandLinks.Add(cl)
        _Parent.C1HolderItemChild.SetC1ContextMenu(m_GridRation, menus)
    End Sub

    ''' <summary>
    ''' Same idea for the detail grid, using toolbar positions 3, 4, 2 and 1, with a separator
    ''' placed before the entry from position 2.
    ''' </summary>
    Private Sub SetDetailContextMenu(ByVal toolBar As C1ToolBar)
        Dim menus As C1ContextMenu = New C1ContextMenu
        Dim cl As C1CommandLink
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(3).Command)
        menus.CommandLinks.Add(cl)
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(4).Command)
        menus.CommandLinks.Add(cl)
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(2).Command)
        cl.Delimiter = True
        menus.CommandLinks.Add(cl)
        cl = New C1.Win.C1Command.C1CommandLink(toolBar.CommandLinks(1).Command)
        menus.CommandLinks.Add(cl)
        _Parent.C1HolderItemChild.SetC1ContextMenu(m_GridDetail, menus)
    End Sub

    Private Sub AfterDetailBinding(ByVal sender As Object, ByVal e As EventArgs)
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 3).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 2).AllowEditing = False
        ' The type column shows names through MaterialMap and is left-aligned to match the text
        ' columns.
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 6).DataMap = ModuleUtility.MaterialMap
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 6).TextAlign = TextAlignEnum.LeftCenter
    End Sub

    Private Sub m_GridRation_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridRation.ValidateEdit
        If e.Col <> m_GridRation.Cols.Fixed Then Exit Sub
        ' A key code made only of spaces is rejected, so "  " keeps the editor open and a master
        ' row never gets a blank code.
        e.Cancel = m_GridRation.Editor.Text.Trim.Length = 0
    End Sub

    Private Sub m_GridRation_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridRation.AfterRowColChange
        If _NowRefresh Then Exit Sub
        LoadDetail(False)
    End Sub

    Private Sub m_GridRation_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridRation.AfterSort
        If _NowRefresh Then Exit Sub
        LoadDetail(False)
    End Sub

    Private Sub m_GridRation_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridRation.AfterEdit
        If e.Col = m_GridRation.Cols.Fixed Then
            ' Commits the pending row edit first, so the new code is in the data row before
            ' LoadDetail(True) reloads the detail by that code.
            DirectCast(m_GridRation.Rows(e.Row).DataSource, DataRowView).Row.EndEdit()
            LoadDetail(True)
        End If
    End Sub

    Private Sub m_GridDetail_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridDetail.BeforeEdit
        Dim ctrl As Integer
        ctrl = e.Col - m_GridDetail.Cols.Fixed

        ' The type column at offset 6 may be edited only when its current value is 2 or 8; every
        ' other value cancels the edit.
        If ctrl = 6 Then
            Dim type As Integer = Convert.ToInt32(m_GridDetail.Item(e.Row, e.Col))
            If type = 2 OrElse _
                type = 8 Then
                e.Cancel = False
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub m_GridDetail_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridDetail.OwnerDrawCell
        If e.Row < m_GridDetail.Rows.Fixed Then Exit Sub
        If e.Row >= m_GridDetail.Rows.Count Then Exit Sub

        Dim c As Integer
        c = e.Col - m_GridDetail.Rows.Fixed

        ' Cells in column offset 6 whose text starts with a digit are drawn with the GljMap entry
        ' for that number. For example, text "8" is shown as GljMap(8).ToString(), while the
        ' stored value stays 8.
        If c = 6 AndAlso e.Text.Length > 0 AndAlso Char.IsDigit(e.Text(0)) Then
            e.Text = ModuleUtility.GljMap(Convert.ToInt32(e.Text)).ToString()
        End If
    End Sub

    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' Keeps the master grid's row-change events from loading detail while the ration grid is
        ' rebound; the forced LoadDetail below does that once afterwards.
        _NowRefresh = True
        If _DataRation Is Nothing Then
            _DataRation = New AppendRation(_Parent.TheItem.Connection)
        Else
            _DataRation.ReLoad()
        End If
        _HelperRation.BeginBinding(m_GridRation, _DataRation)
        LoadDetail(True)
        _NowRefresh = False
    End Sub

    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        ' Command states are only updated when editing is allowed. When no master row is validly
        ' selected, every detail command is switched off through SetDetailToolBar(False).
        If _NowRefresh Then Exit Sub

        Select Case type
            Case XActionTypeEnum.UpdateState
                If _AllowEdit Then
                    Dim ok As Boolean

                    ok = _HelperRation.SelValid
                    _Parent.COMM_COPY.Enabled = ok
                    _Parent.COMM_DELETE.Enabled = ok
                    _Parent.COMM_PASTE.Enabled = ClipDataRow.CanPaste(_Parent.TheItem, ClipRowFormatEnum.AppendRation)

                    If ok Then
                        _Parent.COMM_DETAIL_ADD.Enabled = True
                        ok = _HelperDetail.SelValid
                        _Parent.COMM_DETAIL_COPY.Enabled = ok
                        _Parent.COMM_DETAIL_DEL.Enabled = ok
                        _Parent.COMM_DETAIL_PASTE.Enabled = ClipDataRow.CanPaste(_Parent.TheItem, ClipRowFormatEnum.AppendRationDetail)
                        ' Replace needs exactly one detail row, so a selection whose first and
                        ' last rows differ disables it.
                        _Parent.COMM_DETAIL_REPLACE.Enabled = ok AndAlso m_GridDetail.Selection.r1 = m_GridDetail.Selection.r2
                    Else
                        _Parent.SetDetailToolBar(False)
                    End If
                End If
            Case XActionTypeEnum.Delete
                ' After a delete the current master row may now point at another ration, so the
                ' detail is reloaded unconditionally.
                LoadDetail(True)
        End Select
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return _AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            ' Both grids follow the same edit flag; XAfterAction also reads it to decide whether
            ' to enable commands.
            _AllowEdit = Value
            m_GridRation.AllowEditing = Value
            m_GridDetail.AllowEditing = Value
        End Set
    End Property

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridRation.FinishEditing()
        m_GridDetail.FinishEditing()
    End Sub

    Public ReadOnly Property XPageType() As WaterCost.Module.CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.Ration
        End Get
    End Property

    Public Sub XAdd() Implements IPageControls.XAdd
        ' Pending cell edits are committed first so the dialog works on current data.
        XFinishEditing()
        Using d As New AppendRationDlg(_DataRation)
            d.ShowDialog()
        End Using
    End Sub

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
        If isMaster Then
            Dim ds As DataSet = New DataSet
            ' Clone copies only the schema. The selected grid rows, from the top row to the bottom
            ' row, are imported into it and then accepted so they travel as unchanged rows. XPaste
            ' reads each master row's children through relation "R", and CopyDetail is the only
            ' step here that adds to the set before it goes to the clipboard.
            Dim dataTable As DataTable = _DataRation.MouduleTable.Clone
            Dim i As Integer
            For i = m_GridRation.Selection.TopRow To m_GridRation.Selection.BottomRow
                dataTable.ImportRow(DirectCast(m_GridRation.Rows(i).DataSource, DataRowView).Row)
            Next
            dataTable.AcceptChanges()
            ds.Tables.Add(dataTable)
            _DataDetail.CopyDetail(ds)
            ClipDataRow.Copy(_Parent.TheItem, ClipRowFormatEnum.AppendRation, ds)
        Else
            Dim ds As DataSet = New DataSet
            Dim dataTable As DataTable = _DataDetail.MouduleTable.Clone
            Dim i As Integer
            For i = m_GridDetail.Selection.TopRow To m_GridDetail.Selection.BottomRow
                dataTable.ImportRow(DirectCast(m_GridDetail.Rows(i).DataSource, DataRowView).Row)
            Next
            dataTable.AcceptChanges()
            ds.Tables.Add(dataTable)
            ClipDataRow.Copy(_Parent.TheItem, ClipRowFormatEnum.AppendRationDetail, ds)
        End If
    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
        ' Suppresses detail reloads from grid events and detail repainting during the paste. The
        ' Finally block undoes both and reloads the detail, even when the method leaves early
        ' because the clipboard holds no data.
        _NowRefresh = True
        m_GridDetail.Redraw = False
        Try
            If isMaster Then
                Dim ds As DataSet = ClipDataRow.GetPasteData(_Parent.TheItem, ClipRowFormatEnum.AppendRation)
                If ds Is Nothing Then Exit Sub
                Dim i As Integer
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    Dim out As DataRow = _DataRation.GetNextEmptyRow
                    Dim c As Integer
                    ' Values are copied by column position, so the clipboard table must keep the
                    ' same column order as the ration table.
                    For c = 0 To out.ItemArray.Length - 1
                        out(c) = ds.Tables(0).Rows(i)(c)
                    Next
                    If ClipDataRow.IsSameItem Then
                        ' When pasting into the same item, the key gets a suffix so it cannot
                        ' collide with its source; for example "A1" becomes "A1_复制".
                        out(0) = CStr(out(0)) & "_复制"
                    End If
                    _DataRation.MouduleTable.Rows.Add(out)
                    ' A row that fails on Add is reported through ParseError and its components
                    ' are skipped; otherwise the source row's children are pasted under the new
                    ' row's key.
                    If out.HasErrors Then
                        ErrorUtility.ParseError(out, _DataRation, DataRowAction.Add, True)
                    Else
                        _DataDetail.PasteDetail(out(0), ds.Tables(0).Rows(i).GetChildRows("R"))
                    End If
                Next

            Else
                Dim ds As DataSet = ClipDataRow.GetPasteData(_Parent.TheItem, ClipRowFormatEnum.AppendRationDetail)
                If ds Is Nothing Then Exit Sub
                Dim outRows(ds.Tables(0).Rows.Count - 1) As DataRow
                Dim i As Integer
                For i = 0 To outRows.Length - 1
                    outRows(i) = ds.Tables(0).Rows(i)
                Next
                ' Pasted components are always attached to the ration whose detail is currently
                ' loaded.
                _DataDetail.PasteDetail(_DataDetail.AppendRationCode, outRows)
            End If
        Finally
            LoadDetail(True)
            _NowRefresh = False
            m_GridDetail.Redraw = True
        End Try
    End Sub

    Public ReadOnly Property XDetailHelper() As WaterCost.Win.GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return _HelperDetail
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property XHelper() As WaterCost.Win.GridDataHelper Implements IPageControls.XHelper
        Get
            Return _HelperRation
        End Get
    End Property

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
        ' The component to replace is identified by the first data column of the current detail
        ' row; the grid is then reloaded to show the result.
        _DataDetail.ReplaceGlj(m_GridDetail.Item(m_GridDetail.Row, m_GridDetail.Cols.Fixed), code, unit, type)
        LoadDetail(True)
    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        LabelDetail.Visible = b
        LabelTitle.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub

    Private Function InitialMainToolBar() As C1ToolBar
        Dim commandLink As C1CommandLink
        Dim toolBar As C1ToolBar = _Parent.CreateToolbar

        ' The command is created here rather than in the designer and registered with the parent's
        ' command holder so the toolbar link can use it.
        Me.COMM_ADDFROMSEMI = New C1.Win.C1Command.C1Command
        Me.COMM_ADDFROMSEMI.Text = "从中间单价添加"
        Me.COMM_ADDFROMSEMI.ImageIndex = 26
        _Parent.C1HolderItemChild.Commands.Add(Me.COMM_ADDFROMSEMI)
        commandLink = New C1.Win.C1Command.C1CommandLink(Me.COMM_ADDFROMSEMI)
        commandLink.ButtonLook = ButtonLookFlags.TextAndImage
        commandLink.Delimiter = True
        toolBar.CommandLinks.Add(commandLink)

        Return toolBar
    End Function

    Private Sub COMM_ADDFROMSEMI_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDFROMSEMI.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ' A successful dialog can add rows, so both grids are fully refreshed; the cursor is
            ' restored in Finally even if the dialog throws.
            Using dly As New DetailDlg(_Parent.TheItem, _HelperDetail, False, Nothing, Nothing, True, Nothing)

                If dly.ShowDialog() = DialogResult.OK Then
                    XRefresh()
                End If
            End Using
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction

    End Sub
End Class
