' Builds a summary page with two grids. m_GridSumType lists seven fixed summary categories, and
' each row carries a hidden table index. m_Grid shows the matching table of the shared DataSet
' dtSet. The constructor stores the parent form, then creates four commands and shows each one
' both on a toolbar and in a context menu on m_Grid. The create command fills dtSet from one of
' two resource queries and then reruns the category selection handler so m_Grid rebinds. The
' view-detail, replace and export commands work on the current m_Grid row or on the whole grid.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

Partial Public Class PGljSum
    Implements IPageControls

    ''' <summary>
    ''' Every step of SpecialInitial reads this field, through CreateToolbar, C1HolderItemChild or
    ''' TheItem.Connection.
    ''' </summary>
    Dim m_Parent As FormItem

    Public Sub New(ByVal p As FormItem)
        MyBase.New()


        InitializeComponent()
        ' Must be assigned before SpecialInitial runs, because that method dereferences m_Parent
        ' throughout.
        m_Parent = p

        SpecialInitial()
    End Sub

    ''' <summary>
    ''' These commands are created in code inside SpecialInitial, and WithEvents lets the Handles
    ''' clauses below attach their Click handlers once each field is assigned.
    ''' </summary>
    Friend WithEvents COMM_FIND As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_REPLACE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_OUT As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_CREAT As C1.Win.C1Command.C1Command
    
    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_Grid, True)
        WinUtility.SetGridFace(m_GridSumType, True)

        With m_Grid
            .AllowEditing = False
            .FocusRect = FocusRectEnum.None
            .AllowSorting = AllowSortingEnum.None
        End With
        With m_GridSumType
            .AllowEditing = False
            .FocusRect = FocusRectEnum.None
            .AllowSorting = AllowSortingEnum.None
            ' Column 0 is a narrow row header and column 1 shows the category text. Column 2 has
            ' width 0, so it is hidden, and holds the integer that m_GridSumType_AfterSelChange
            ' uses as the table index into dtSet.
            .Cols.Count = 3
            .Cols(1).DataType = GetType(String)
            .Cols(0).Width = 16
            .Cols(1).Caption = "汇总类别"
            .Cols(2).DataType = GetType(Integer)
            .Cols(2).Caption = "Itemtype"
            .Cols(2).Width = 0
            ' Setting Rows.Count to 1 keeps only the header row, so the seven category rows below
            ' are the only data rows.
            .Rows.Count = 1
            ' Column 2 runs from 0 to 6 in row order. For example, selecting the fifth data row
            ' binds m_Grid to dtSet.Tables(4).
            Dim r As Row = .Rows.Add
            r.Item(1) = "人材机汇总"
            r.Item(2) = 0
            r = .Rows.Add
            r.Item(1) = "主要材料"
            r.Item(2) = 1

            r = .Rows.Add
            r.Item(1) = "中间单价人材机汇总"
            r.Item(2) = 2
            r = .Rows.Add
            r.Item(1) = "机械"
            r.Item(2) = 3
            r = .Rows.Add
            r.Item(1) = "混凝土"
            r.Item(2) = 4
            r = .Rows.Add
            r.Item(1) = "中间单价"
            r.Item(2) = 5
            r = .Rows.Add
            r.Item(1) = "机械组"
            r.Item(2) = 6
        End With
        With m_Grid
            ' Eight columns give one row-header column plus the seven data columns whose captions
            ' are set after binding.
            .Cols.Count = 8
            .Cols(0).Width = 16
        End With
        'Top Comm
        Dim toolBar As C1.Win.C1Command.C1ToolBar = m_Parent.CreateToolbar
        ' Clears any links the parent's toolbar already holds, so only the four links added below
        ' appear.
        toolBar.CommandLinks.RemoveRange(0, toolBar.CommandLinks.Count)

        COMM_OUT = New C1.Win.C1Command.C1Command
        COMM_FIND = New C1.Win.C1Command.C1Command
        COMM_REPLACE = New C1.Win.C1Command.C1Command
        COMM_CREAT = New C1.Win.C1Command.C1Command

        ' The commands are registered with the parent's command holder before any link is built on
        ' them.
        m_Parent.C1HolderItemChild.Commands.Add(COMM_CREAT)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_OUT)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_FIND)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_REPLACE)

        COMM_CREAT.ImageIndex = 29
        COMM_CREAT.Text = "生成"

        COMM_OUT.ImageIndex = 27
        COMM_OUT.Text = "导出"

        COMM_FIND.ImageIndex = 8
        COMM_FIND.Text = "查看明细"

        COMM_REPLACE.Text = "替换"
        COMM_REPLACE.ImageIndex = 11

        ' The Add calls below fix the button order as create, export, view detail, replace, and
        ' the context menu uses the same order.
        Dim c3 As New C1.Win.C1Command.C1CommandLink(COMM_CREAT)
        c3.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage


        Dim c0 As New C1.Win.C1Command.C1CommandLink(COMM_OUT)
        c0.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        c0.ToolTipText = "导出为Excel"

        Dim c2 As New C1.Win.C1Command.C1CommandLink(COMM_FIND)
        c2.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage

        Dim c4 As New C1.Win.C1Command.C1CommandLink(COMM_REPLACE)
        c4.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage

        toolBar.CommandLinks.Add(c3)
        toolBar.CommandLinks.Add(c0)
        toolBar.CommandLinks.Add(c2)
        toolBar.CommandLinks.Add(c4)

        PanelToolBar.Controls.Add(toolBar)
        Dim menu As New C1.Win.C1Command.C1ContextMenu
        Dim link As C1.Win.C1Command.C1CommandLink
        link = New C1.Win.C1Command.C1CommandLink(COMM_CREAT)
        menu.CommandLinks.Add(link)
        link = New C1.Win.C1Command.C1CommandLink(COMM_OUT)
        menu.CommandLinks.Add(link)
        link = New C1.Win.C1Command.C1CommandLink(COMM_FIND)
        menu.CommandLinks.Add(link)
        link = New C1.Win.C1Command.C1CommandLink(COMM_REPLACE)
        menu.CommandLinks.Add(link)

        ' The context menu is attached to m_Grid only, not to the category grid.
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_Grid, menu)


        Dim sql As String = "Select sortname,sortid from projtablesort order by smallorder"
        With combQD
            ' Column 0 of the result is the sort name and column 1 is its integer ID, and each
            ' pair becomes a CRationSort item.
            Dim dt As DataTable = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, sql).Tables(0)
            ' The combo is filled only when more than one row comes back. With one row or none it
            ' stays empty, and the create command in btnSel2 mode then leaves dtSet unchanged.
            If dt.Rows.Count > 1 Then
                Dim i As Integer
                For i = 0 To dt.Rows.Count - 1
                    .Items.Add(New CRationSort(CStr(dt.Rows(i)(0)), CInt(dt.Rows(i)(1))))
                Next
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub SetFilter()

    End Sub


    ''' <summary>
    ''' These three handlers have no Handles clause, so nothing in this class attaches them to
    ''' events.
    ''' </summary>
    Private Sub CheckBoxOnlyUsed_CheckedChanged( _
    ByVal sender As System.Object, ByVal e As System.EventArgs)

        XRefresh()

    End Sub

    Private Sub TextBoxFilter_TextChanged( _
    ByVal sender As System.Object, ByVal e As System.EventArgs)

        SetFilter()

    End Sub

    Private Sub CheckBoxBlur_CheckedChanged( _
    ByVal sender As System.Object, ByVal e As System.EventArgs)

        SetFilter()

    End Sub


    ''' <summary>
    ''' Only resets layout: redraw is switched off, column 0 width is restored and column 1 is
    ''' autosized. New data comes only from the create command.
    ''' </summary>
    Public Sub XRefresh() Implements WaterCost.Item.IPageControls.XRefresh

        With m_Grid

            .Redraw = False
            .Cols(0).Width = 16

            .AutoSizeCol(1)
            Dim oType As Integer = ItemProperty.m_ItemType_ADll


            .Redraw = True
        End With

    End Sub

    Private _AllowEdit As Boolean
    Public Property XAllowEdit() As Boolean Implements WaterCost.Item.IPageControls.XAllowEdit
        Get
            Return _AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is stored, but the grid is forced read-only whatever value is passed.
            _AllowEdit = Value

            With m_Grid
                .AllowEditing = False
            End With
        End Set
    End Property

    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements WaterCost.Item.IPageControls.XAfterAction
        With m_Grid
            ' View detail, export and replace are enabled only when m_Grid has a current row at or
            ' below its fixed rows. A Row of -1 disables all three.
            If .Row < .Rows.Fixed Or .Row >= .Rows.Count Then
                COMM_FIND.Enabled = False
                COMM_OUT.Enabled = False
                COMM_REPLACE.Enabled = False
                Return
            Else
                COMM_FIND.Enabled = True
                COMM_OUT.Enabled = True
                COMM_REPLACE.Enabled = True
            End If

        End With
    End Sub

    Public Sub XAdd() Implements WaterCost.Item.IPageControls.XAdd

    End Sub

    Public Sub XCopy(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XCopy

    End Sub

    Private _Helper As GridDataHelper
    Public ReadOnly Property XDetailHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XDetailHelper
        Get

        End Get
    End Property

    Public Sub XFinishEditing() Implements WaterCost.Item.IPageControls.XFinishEditing

    End Sub

    Public ReadOnly Property XHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XHelper
        Get
            Return _Helper
        End Get
    End Property

    Public ReadOnly Property XPageType() As WaterCost.Module.CanDoEnum Implements WaterCost.Item.IPageControls.XPageType
        Get
            ' Identifies this page to the parent as the PItemGljSum page type.
            Return CanDoEnum.PItemGljSum
        End Get
    End Property

    Public Sub XPaste(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XPaste

    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements WaterCost.Item.IPageControls.XReplace

    End Sub

    Public ReadOnly Property XTreeHelper() As WaterCost.Win.TreeDataHelper Implements WaterCost.Item.IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements WaterCost.Item.IPageControls.XSetTitleVisual
        PanelRightTop.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor

    End Sub


    Private Sub COMM_Find_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FIND.Click
        With Me.m_Grid
            ' Column 1 of the current row holds the code, which is captioned in the selection
            ' handler. The code is passed to both lookups below, one against the project tables
            ' and one against the prices.
            If .Row < .Rows.Fixed Or .Row > .Rows.Count Then Exit Sub
            Dim code As Object
            code = .Rows(.Row)(1)

            Dim f As FindMateInProj = New FindMateInProj( _
            WaterCost.Module.ProjTable.FindGLJInList(m_Parent.TheItem.Connection, code), _
            WaterCost.Module.ProjPrice.FindMaterInPrice(m_Parent.TheItem.Connection, code), m_Parent)
            ' Shown modelessly, so the user can keep working in this page while the detail form is
            ' open.
            f.Show()
        End With
    End Sub

    ''' <summary>
    ''' Starts as an empty DataSet, so the Tables.Count test in the selection handler fails until
    ''' the first create, and m_Grid stays unbound.
    ''' </summary>
    Private dtSet As New DataSet

    Private Sub COMM_CREAT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CREAT.Click
        Cursor = Cursors.WaitCursor
        ' In btnSel2 mode the resource query is formatted with the ID of the selected CRationSort.
        ' Otherwise the unfiltered sumGlj query runs.
        If btnSel2.Checked Then
            If Not combQD.SelectedItem Is Nothing Then
                dtSet = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, String.Format(Resource.Items("sumgljTableSort"), CType(combQD.SelectedItem, CRationSort).ID))
            End If
        Else
            dtSet = SqlHelper.ExecuteDataset(m_Parent.TheItem.Connection, CommandType.Text, Resource.Items("sumGlj"))
        End If

        ' Called with Nothing arguments, which the handler never reads, so m_Grid is rebound to
        ' the currently selected category in the new dtSet.
        m_GridSumType_AfterSelChange(Nothing, Nothing)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. For example,
    ''' AB'C becomes AB''C.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Replace(Convert.ToString(value), "'", "''")
    End Function

    Private Sub COMM_REPLACE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_REPLACE.Click
        With Me.m_Grid
            If .Row < .Rows.Fixed Or .Row > .Rows.Count Then Exit Sub
            Cursor = Cursors.WaitCursor
            ' The dialog receives m_Grid, and its ReplaceCode property supplies the new code used
            ' below.
            Using f As New DetailDlg(m_Parent.TheItem, Nothing, True, Nothing, "", False, m_Grid)
            Select Case f.ShowDialog()
                Case DialogResult.OK, DialogResult.Yes
                    ' Two confirmations are required: the dialog must return OK or Yes, and then
                    ' this prompt must return OK.
                    If MessageBox.Show("此操作将会替换机械、配合比、定额及补充定额、电水风的人材机明细！确定全部替换？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                        Cursor = Cursors.WaitCursor
                        ' In each template {0} is the new code and {1} is the old one. s5 also
                        ' writes the new code into GljCodeLog.
                        Dim s1 As String = "UPDATE dbo.PriceMachineDetail set DetailCode ='{0}'where DetailCode='{1}'"
                        Dim s2 As String = "UPDATE dbo.PriceAssortDetail set DetailCode ='{0}'where DetailCode='{1}'"
                        Dim s3 As String = "UPDATE dbo.AppendRationDetail set DetailCode ='{0}'where DetailCode='{1}'"
                        Dim s4 As String = "UPDATE dbo.PriceMaterialFSDDEtail set MachineCode ='{0}'where MachineCode='{1}' "
                        Dim s5 As String = "UPDATE dbo.ProjRationDetail set GljCode ='{0}',GljCodeLog='{0}'where GljCode='{1}' "
                        Dim s6 As String = "UPDATE dbo.ProjSemiRationDetail set GljCode ='{0}'where GljCode='{1}' "
                        ' The old code comes from column 1 of the current m_Grid row, the same
                        ' cell the view-detail command reads.
                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s1, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))
                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s2, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))

                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s3, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))
                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s4, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))
                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s5, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))
                        SqlHelper.ExecuteNonQuery(m_Parent.TheItem.Connection, CommandType.Text, String.Format(s6, SqlText(f.ReplaceCode), SqlText(CStr(.Rows(.Row)(1)))))
                        Cursor = Cursors.Default
                    End If
            End Select
            End Using
            ' Restores the cursor on every path, including a cancelled dialog or a declined
            ' confirmation.
            Cursor = Cursors.Default
        End With
    End Sub

    Private Sub COMM_OUT_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_OUT.Click
        With m_Grid
            Dim f As New System.Windows.Forms.SaveFileDialog
            f.Filter = "xls files (*.xls)|*.xls"
            f.FilterIndex = 1
            f.RestoreDirectory = True
            If f.ShowDialog = DialogResult.OK Then
                ' IncludeFixedCells writes the header row too, so the sheet keeps the captions set
                ' after binding.
                .SaveExcel(f.FileName, "人材机汇总", FileFlags.IncludeFixedCells)
            End If
        End With
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements WaterCost.Item.IPageControls.XBeforeAction

    End Sub

    Private Sub m_GridSumType_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridSumType.AfterSelChange
        With m_GridSumType
            Dim Index As Integer = .Row
            ' The current category row must be at or after the fixed rows. Its hidden column 2
            ' then picks the table to bind.
            If Index >= m_GridSumType.Rows.Fixed And Index <= m_GridSumType.Rows.Count Then
                Dim l As Integer = CInt(.Rows(Index).Item(2))
                ' Binds only when the last create loaded a DataSet with at least six tables.
                If Not dtSet Is Nothing And dtSet.Tables.Count >= 6 Then
                    m_Grid.DataSource = dtSet.Tables(l)

                    ' Captions are set after each bind because binding rebuilds the columns from
                    ' the table. Data columns start at 1, after the row-header column, and the
                    ' table's columns are taken in this order.
                    m_Grid.Cols(1).Caption = "代号"
                    m_Grid.Cols(2).Caption = "名称"
                    m_Grid.Cols(3).Caption = "单位"
                    m_Grid.Cols(4).Caption = "预算单价"
                    m_Grid.Cols(5).Caption = "限价"
                    m_Grid.Cols(6).Caption = "数量"
                    m_Grid.Cols(7).Caption = "备注"
                    m_Grid.AutoSizeCols()
                End If

            End If


        End With
    End Sub
    Private Sub btnSel2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel2.CheckedChanged
        ' The sort combo is usable only in btnSel2 mode, the only mode in which the create command
        ' reads it.
        combQD.Enabled = btnSel2.Checked
    End Sub
End Class
