''' <summary>
''' Builds a table of per-row prices from a filterable source list: m_GridGlj shows rows from
''' PriceTime.GetGljList, and adding copies the selected rows into the PriceTime table that _Helper
''' binds to m_GridTimeManual. XRefresh must run before any add or reorder, because it creates _data
''' on first use and rebinds both grids; AfterBindingTime, wired to the helper's AfterBinding event,
''' then formats the bound grid. Both the coefficient command and AfterEdit keep column Fixed+9
''' equal to column Fixed+7 times the coefficient in Fixed+8, rounded to two places. The host
''' FormItem calls XAfterAction with UpdateState to enable or disable the toolbar and menu commands
''' built in SpecialInitial.
''' </summary>
Public Class PTimeManul
    Implements IPageControls

    Public Sub New(ByVal p As FormItem)
        MyBase.New()

        'Windows 窗体设计器要求的调用。
        InitializeComponent()
        m_Parent = p
        ' SpecialInitial must follow InitializeComponent and the m_Parent assignment, since it
        ' styles the designer-created grids and asks the parent for its toolbar and command
        ' holder.
        SpecialInitial()
    End Sub

    Friend WithEvents COMM_UP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DOWN As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_SETNUM As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_Add As C1.Win.C1Command.C1Command

    ''' <summary>
    ''' Created by the first XRefresh and reloaded by later ones; it is Nothing until then, so
    ''' adding rows needs a prior refresh.
    ''' </summary>
    Private _data As [Module].PriceTime
    Private m_Parent As FormItem
    Private _Helper As Win.GridDataHelper
    ''' <summary>
    ''' Set through XAllowEdit; XAfterAction reads it to decide whether any editing command may be
    ''' enabled.
    ''' </summary>
    Private _AllowEdit As Boolean

    Private Sub SpecialInitial()
        Win.WinUtility.SetGridFace(m_GridGlj, True)
        Win.WinUtility.SetGridFace(m_GridTimeManual, True)

        ' The source list is read-only; rows leave it only by being copied in ButtonAdd_Click.
        m_GridGlj.AllowEditing = False
        m_GridGlj.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None

        m_GridTimeManual.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        ' The header list starts with '|', so the split yields an empty first entry before GljId.
        _Helper = New Win.GridDataHelper("ITEM_PRICETIEM", "|GljId|SmallOrder|代号|名称|名称|规格型号|单位|预算单价|系数|计日工单价|数量|类型|备注".Split(New Char() {"|"c}), "")
        AddHandler _Helper.AfterBinding, AddressOf AfterBindingTime

        Dim bar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateToolbar
        bar.CommandLinks(0).ToolTipText = "添加计日工单价"
        ' The toolbar from CreateToolbar loses its last four links here; the first link stays with
        ' its new tooltip, and link 1 is reused below as the bound grid's context-menu command.
        bar.CommandLinks.RemoveAt(bar.CommandLinks.Count - 1)
        bar.CommandLinks.RemoveAt(bar.CommandLinks.Count - 1)
        bar.CommandLinks.RemoveAt(bar.CommandLinks.Count - 1)
        bar.CommandLinks.RemoveAt(bar.CommandLinks.Count - 1)
        'Add 上移 下移按钮
        COMM_UP = New C1.Win.C1Command.C1Command
        COMM_DOWN = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_UP)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DOWN)
        COMM_UP.Text = "上移"
        COMM_UP.ImageIndex = 19
        COMM_DOWN.Text = "下移"
        COMM_DOWN.ImageIndex = 20
        Dim clink As C1.Win.C1Command.C1CommandLink
        clink = New C1.Win.C1Command.C1CommandLink(COMM_UP)
        ' Delimiter puts a separator before the up button, setting up and down apart from the
        ' parent's remaining buttons.
        clink.Delimiter = True
        clink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        bar.CommandLinks.Add(clink)
        clink = New C1.Win.C1Command.C1CommandLink(COMM_DOWN)
        clink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        bar.CommandLinks.Add(clink)

        'ADD COMM_SETNUM
        COMM_SETNUM = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_SETNUM)
        COMM_SETNUM.Text = "系数"
        COMM_SETNUM.ImageIndex = 40
        Dim cli As C1.Win.C1Command.C1CommandLink = New C1.Win.C1Command.C1CommandLink(COMM_SETNUM)
        cli.Delimiter = True
        cli.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        bar.CommandLinks.Add(cli)
        PanelToolBar.Controls.Add(bar)

        ' COMM_Add appears only in m_GridGlj's context menu, not on the toolbar, and its click
        ' defers to ButtonAdd_Click.
        COMM_Add = New C1.Win.C1Command.C1Command
        COMM_Add.Text = "添加"
        m_Parent.C1HolderItemChild.Commands.Add(COMM_Add)
        cli = New C1.Win.C1Command.C1CommandLink(COMM_Add)
        Dim menu As C1.Win.C1Command.C1ContextMenu
        menu = New C1.Win.C1Command.C1ContextMenu
        menu.CommandLinks.Add(cli)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_GridGlj, menu)
        menu = New C1.Win.C1Command.C1ContextMenu
        ' bar.CommandLinks(1) is read after the removals, so it is the second link the parent
        ' created; its command becomes the bound grid's context-menu entry.
        cli = New C1.Win.C1Command.C1CommandLink(bar.CommandLinks(1).Command)
        menu.CommandLinks.Add(cli)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_GridTimeManual, menu)

        ' OwnerDraw is what makes the grid raise OwnerDrawCell, which
        ' m_GridTimeManual_OwnerDrawCell handles.
        m_GridTimeManual.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
    End Sub

    Private Sub SetFilter()
        ' The cast expects the DataView that XRefresh binds; before the first refresh DataSource
        ' is Nothing and the method returns.
        Dim view As DataView = CType(m_GridGlj.DataSource, DataView)
        If view Is Nothing Then Exit Sub
        ' Quotes are stripped because they would end the string literal in RowFilter. % is
        ' stripped so wildcards come only from the fuzzy checkbox. Empty text clears the filter
        ' and shows every row. "*", "[" and "]" are wrapped in brackets so they match literally.
        Dim sFilter As String = System.Text.RegularExpressions.Regex.Replace(TextBoxFilter.Text.Replace("%", "").Replace("'", ""), "[\[\]*]", "[$0]")
        If sFilter.Length = 0 Then
            view.RowFilter = ""
        Else
            ' Example: typing a*b gives a[*]b, and with the fuzzy box checked %a[*]b%, which
            ' matches any Spell, 名称 or 代号 containing the literal a*b; unchecked, the whole value
            ' must equal it.
            If CheckBoxBlur.Checked Then sFilter = "%" + sFilter + "%"
            view.RowFilter = "Spell Like '" + sFilter + "' OR 名称 Like '" + sFilter + "' OR 代号 Like '" + sFilter + "'"
        End If
    End Sub

    Private Sub CheckBoxOnlyUsed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxOnlyUsed.CheckedChanged
        XRefresh()
    End Sub
    ''' <summary>
    ''' Codes 1, 2 and 4, as written by ButtonAdd_Click, are shown by their labels, and columns are
    ''' hidden by width 0 according to the item type, the same split XRefresh applies to m_GridGlj.
    ''' </summary>
    Private Sub AfterBindingTime(ByVal sender As Object, ByVal e As EventArgs)
        Dim dic As Specialized.ListDictionary
        dic = New Specialized.ListDictionary
        dic.Add(CType(1, Int32), "人工")
        dic.Add(CType(2, Int32), "材料")
        dic.Add(CType(4, Int32), "机械")
        m_GridTimeManual.Cols(m_GridTimeManual.Cols.Fixed + 11).DataMap = dic
        m_GridTimeManual.Cols(m_GridTimeManual.Cols.Fixed + 11).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        Select Case [Module].ItemProperty.m_ItemType_ADll
            Case 2
                m_GridTimeManual.Cols(m_GridTimeManual.Cols.Fixed + 3).Width = 0
            Case Else
                m_GridTimeManual.Cols(m_GridTimeManual.Cols.Fixed + 4).Width = 0
                m_GridTimeManual.Cols(m_GridTimeManual.Cols.Fixed + 5).Width = 0
        End Select
    End Sub

    ''' <summary>
    ''' Both COMM_Add and a double-click go through ButtonAdd.Enabled, which XAfterAction keeps in
    ''' step with edit permission and selection.
    ''' </summary>
    Private Sub COMM_Add_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_Add.Click
        If ButtonAdd.Enabled Then ButtonAdd_Click(sender, Nothing)
    End Sub
    Private Sub m_GridGlj_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridGlj.DoubleClick
        If ButtonAdd.Enabled Then ButtonAdd_Click(sender, Nothing)
    End Sub
    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        Dim i As Integer = m_GridGlj.Selection.TopRow
        Dim gljId As String
        ' Adds one new row per selected source row, top to bottom; the loop overwrites the
        ' starting value given to i above.
        For i = m_GridGlj.Selection.TopRow To m_GridGlj.Selection.BottomRow
            Dim row As DataRow = _data.GetNextEmptyRow()
            ' Source columns 1 to 6 go to data columns 2 to 7; column 1 is also the code whose
            ' first letter picks the type.
            gljId = m_GridGlj(i, 1).ToString()
            row.Item(2) = gljId
            row.Item(3) = m_GridGlj(i, 2) '名称
            row.Item(4) = m_GridGlj(i, 3)
            row.Item(5) = m_GridGlj(i, 4)
            row.Item(6) = m_GridGlj(i, 5)
            row.Item(7) = m_GridGlj(i, 6)
            If gljId.Length > 0 Then
                ' Example: a code starting with C stores type 2, while an empty code or one
                ' starting with any letter other than A, C or J leaves column 11 unset.
                Select Case gljId.Chars(0)
                    Case "A"c '人工
                        row.Item(11) = CType(1, Int32)
                    Case "C"c '材料
                        row.Item(11) = CType(2, Int32)
                    Case "J"c '机械
                        row.Item(11) = CType(4, Int32)
                End Select
            End If
            _data.MouduleTable.Rows.Add(row)
            ' Errors flagged on the row while it is added are passed to ErrorUtility.ParseError
            ' with the Add action.
            If row.HasErrors Then
                Win.ErrorUtility.ParseError(row, _data, DataRowAction.Add, False)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Swaps the column-1 values of the current row and the next one, then moves the cursor down
    ''' one row; XAfterAction enables this only for a single-row selection above the last row, so
    ''' Rows(row + 1) exists.
    ''' </summary>
    Private Sub COMM_DOWN_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DOWN.Click
        Dim row As Integer = m_GridTimeManual.Row
        Dim row1 As DataRow = CType(m_GridTimeManual.Rows(row).DataSource, DataRowView).Row
        Dim row2 As DataRow = CType(m_GridTimeManual.Rows(row + 1).DataSource, DataRowView).Row
        Dim i As Object
        i = row1(1)
        row1(1) = row2(1)
        row2(1) = i
        m_GridTimeManual.Row = (row + 1)
    End Sub
    ''' <summary>
    ''' Mirror of COMM_DOWN_Click. XAfterAction enables it only when the current row is below the
    ''' first data row, so Rows(row - 1) is never a fixed row.
    ''' </summary>
    Private Sub COMM_UP_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_UP.Click
        Dim row As Integer = m_GridTimeManual.Row
        Dim row1 As DataRow = CType(m_GridTimeManual.Rows(row).DataSource, DataRowView).Row
        Dim row2 As DataRow = CType(m_GridTimeManual.Rows(row - 1).DataSource, DataRowView).Row
        Dim i As Object
        i = row1(1)
        row1(1) = row2(1)
        row2(1) = i
        m_GridTimeManual.Row = (row - 1)
    End Sub
    Private Sub TextBoxFilter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFilter.TextChanged
        SetFilter()
    End Sub

    Private Sub CheckBoxBlur_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxBlur.CheckedChanged
        SetFilter()
    End Sub

    Private Sub m_GridTimeManual_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridTimeManual.OwnerDrawCell
        ' Fixed header rows and row indexes past the end are drawn unchanged.
        If e.Row >= m_GridTimeManual.Rows.Fixed Then
            If e.Row >= m_GridTimeManual.Rows.Count Then Exit Sub
            ' The offset is taken from Rows.Fixed, so case 11 is the column 11 past that count.
            Dim col As Integer = e.Col - m_GridTimeManual.Rows.Fixed
            Select Case col
                Case 11
                    ' Only text starting with a digit is replaced, by the ModuleUtility.GljMap
                    ' entry for its integer value; for example "4" is drawn as GljMap(4). Other
                    ' text is drawn as it is.
                    If e.Text.Length > 0 AndAlso Char.IsDigit(e.Text.Chars(0)) Then
                        e.Text = [Module].ModuleUtility.GljMap(Convert.ToInt32(e.Text)).ToString
                    End If
            End Select
        End If
    End Sub
    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' Redraw is off while the columns are resized, so the grid repaints once at the end.
        m_GridGlj.Redraw = False
        m_GridGlj.DataSource = [Module].PriceTime.GetGljList(m_Parent.TheItem.Connection, CheckBoxOnlyUsed.Checked).DefaultView
        m_GridGlj.Cols(0).Width = 16
        m_GridGlj.AutoSizeCol(1)
        ' Item type 2 hides column 2 and shows columns 3 and 4; every other type does the reverse.
        Select Case [Module].ItemProperty.m_ItemType_ADll
            Case 2
                m_GridGlj.Cols(2).Width = 0
                m_GridGlj.Cols(3).Width = 90
                m_GridGlj.Cols(4).Width = 90
            Case Else
                m_GridGlj.Cols(2).Width = 90
                m_GridGlj.Cols(3).Width = 0
                m_GridGlj.Cols(4).Width = 0
        End Select
        m_GridGlj.AutoSizeCol(5)
        m_GridGlj.Cols(m_GridGlj.Cols.Count - 1).Visible = False
        m_GridGlj.Redraw = True

        ' The first refresh creates the PriceTime on the item's connection, and later ones reload
        ' that same object, so the binding below always targets one instance.
        If _data Is Nothing Then
            _data = New [Module].PriceTime(m_Parent.TheItem.Connection)
        Else
            _data.ReLoad()
        End If

        ' Rebinds m_GridTimeManual to _data on every refresh; AfterBindingTime then reapplies the
        ' column formatting.
        _Helper.BeginBinding(m_GridTimeManual, _data)
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return _AllowEdit
        End Get
        Set(ByVal bnewValue As Boolean)
            ' Only the bound grid follows the flag; m_GridGlj stays read-only, and XAfterAction
            ' updates the commands separately.
            _AllowEdit = bnewValue
            m_GridTimeManual.AllowEditing = bnewValue
        End Set
    End Property

    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction

        ' Only UpdateState is handled; every other action type leaves the commands as they are.
        Select Case type
            Case XActionTypeEnum.UpdateState
                If _AllowEdit Then
                    Dim sel As C1.Win.C1FlexGrid.CellRange = m_GridGlj.Selection
                    ' A valid selection in the source list enables adding. Without one, adding and
                    ' the coefficient command are disabled, though the coefficient command is
                    ' enabled again below if the bound grid has a valid selection.
                    If sel.IsValid Then
                        ButtonAdd.Enabled = True
                        COMM_Add.Enabled = True
                    Else
                        ButtonAdd.Enabled = False
                        COMM_SETNUM.Enabled = False
                    End If
                    If _Helper.SelValid Then
                        COMM_SETNUM.Enabled = True
                        m_Parent.COMM_DELETE.Enabled = True
                        sel = m_GridTimeManual.Selection
                        ' Up and down need a single-row selection. Example: with one fixed row and
                        ' 5 rows, row 1 allows only down and row 4 allows only up.
                        If sel.r2 = m_GridTimeManual.Selection.r1 Then
                            COMM_UP.Enabled = (m_GridTimeManual.Row > m_GridTimeManual.Rows.Fixed)
                            COMM_DOWN.Enabled = (m_GridTimeManual.Row < m_GridTimeManual.Rows.Count - 1)
                        Else
                            COMM_UP.Enabled = False
                            COMM_DOWN.Enabled = False
                        End If
                    Else
                        COMM_SETNUM.Enabled = False
                        m_Parent.COMM_DELETE.Enabled = False
                        COMM_UP.Enabled = False
                        COMM_DOWN.Enabled = False
                    End If
                Else
                    ' Without edit permission these four commands are disabled, while COMM_Add and
                    ' the parent's delete command keep their last state.
                    ButtonAdd.Enabled = False
                    COMM_DOWN.Enabled = False
                    COMM_UP.Enabled = False
                    COMM_SETNUM.Enabled = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adds one blank row from GetNextEmptyRow, unlike ButtonAdd_Click, which fills the row from
    ''' the source list; errors are reported the same way.
    ''' </summary>
    Public Sub XAdd() Implements IPageControls.XAdd
        Dim row As DataRow = _data.GetNextEmptyRow()
        _data.MouduleTable.Rows.Add(row)
        If row.HasErrors Then Win.ErrorUtility.ParseError(row, _data, DataRowAction.Add, False)
    End Sub

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy

    End Sub

    Public ReadOnly Property XDetailHelper() As Win.GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Nothing
        End Get
    End Property

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        m_GridTimeManual.FinishEditing()
    End Sub

    Public ReadOnly Property XHelper() As Win.GridDataHelper Implements IPageControls.XHelper
        Get
            Return _Helper
        End Get
    End Property

    Public ReadOnly Property XPageType() As WaterCost.Module.CanDoEnum Implements IPageControls.XPageType
        Get
            Return WaterCost.Module.CanDoEnum.Item
        End Get
    End Property

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste

    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace

    End Sub

    Public ReadOnly Property XTreeHelper() As Win.TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
        Me.PanelRightTop.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor

    End Sub

    Private Sub COMM_SETNUM_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_SETNUM.Click
        ' Double.NaN is the default handed to the prompt; getting it back ends the method with no
        ' change.
        Dim num As Double = Win.GetInput.GetInputDouble(Resource.Items("INPUT"), Resource.Items("INPUTE_TIMENUM_DESCRIPTION"), Double.NaN)
        If Double.IsNaN(num) Then Exit Sub

        Dim row As Integer = m_GridTimeManual.Selection.TopRow
        For i As Integer = row To m_GridTimeManual.Selection.BottomRow
            ' For every selected row the price becomes the base times the coefficient, rounded to
            ' two places, and then the coefficient itself is stored. Example: base 12.345 with 1.1
            ' gives 13.5795, stored as 13.58.
            m_GridTimeManual(i, m_GridTimeManual.Cols.Fixed + 9) = Win.WinUtility.RoundEx(Convert.ToDecimal(m_GridTimeManual(i, m_GridTimeManual.Cols.Fixed + 7)) * CType(num, Decimal), 2)
            m_GridTimeManual(i, m_GridTimeManual.Cols.Fixed + 8) = CDec(num)
        Next
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction

    End Sub

    ''' <summary>
    ''' Applies the same rule after a manual edit: a new coefficient recomputes the price from the
    ''' base column, and a price typed by hand sets the coefficient to 0.
    ''' </summary>
    Private Sub m_GridTimeManual_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridTimeManual.AfterEdit
        If e.Row >= m_GridTimeManual.Rows.Fixed AndAlso e.Col >= m_GridTimeManual.Cols.Fixed AndAlso _
            m_GridTimeManual.DataSource IsNot Nothing Then
            ' Conversion failures, such as an empty or non-numeric base or coefficient, are
            ' swallowed and leave the edited cell as entered.
            Try
                If e.Col = m_GridTimeManual.Cols.Fixed + 8 Then
                    m_GridTimeManual(e.Row, m_GridTimeManual.Cols.Fixed + 9) = Win.WinUtility.RoundEx(Convert.ToDecimal(m_GridTimeManual(e.Row, m_GridTimeManual.Cols.Fixed + 7)) * Convert.ToDecimal(m_GridTimeManual(e.Row, e.Col)), 2)
                ElseIf e.Col = m_GridTimeManual.Cols.Fixed + 9 Then
                    m_GridTimeManual(e.Row, m_GridTimeManual.Cols.Fixed + 8) = 0
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
