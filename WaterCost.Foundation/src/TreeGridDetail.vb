' Hosts three linked views: a category tree, an item grid filtered by the selected category, and a
' detail grid holding the detail rows of the selected item. Selection changes flow one way. Tree
' selection changes the grid's row filter through RefreshGridList, and grid selection rebuilds the
' detail table through RefreshDetailList. Each refresh routine compares the new key with the key
' it last loaded and skips the work when nothing changed, unless forced. SpecialInitial must run
' first because it sets the parent form, the filter buffer and the drag helpers that the rest of
' the class relies on. Dragging items onto tree nodes, or detail rows onto items, copies or
' reassigns rows and then re-runs the refreshes.
Imports WaterCost.Win
Imports WaterCost.Module

''' <summary>
''' The subclass supplies the data tables, the detail factory and the insert dialog. This base class
''' wires the three editor interfaces to those tables and keeps the tree, grid and detail views in
''' step.
''' </summary>
Public MustInherit Class TreeGridDetail
    Inherits System.Windows.Forms.UserControl
    Implements IPageGridEditor, IPageTreeEditor, IPageDetailEditor

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    '子类必须重写的函数

    Protected MustOverride Sub InitialMember()
    ''' <summary>
    ''' Called from Open with the selection handlers detached. It must leave m_Item, m_ItemSort,
    ''' m_DetailHelper and the grid bindings usable, because both refreshes read them right
    ''' afterwards.
    ''' </summary>
    Protected MustOverride Sub LoadData()

    ''' <summary>
    ''' Builds a detail table holding the rows for one item code. RefreshDetailList uses it for the
    ''' selected item, and the copy drag uses it to read the source item's details.
    ''' </summary>
    Protected MustOverride Function CreateDetail(ByVal Ration As Object, ByVal GljCode As Object) As [Module].DetailTableBase

    Protected MustOverride Function CreateInsertDlg() As WaterCost.Win.InsertDlgBase

    ''' <summary>
    ''' These return resource keys rather than text. AddDlgCaption and AddDlgDescription resolve
    ''' them through Resource.Items.
    ''' </summary>
    Protected MustOverride Function GetAddDlgCaptionKey() As String
    Protected MustOverride Function GetAddDlgDescriptionKey() As String


    ''' <summary>
    ''' Returned unchanged by CopyFormat. Subclasses set it, because nothing here assigns it.
    ''' </summary>
    Protected m_DatailFormat As ClipRowFormatEnum
    Protected m_ItemSort As [Module].SortTableBase
    ''' <summary>
    ''' The TreeId property of this table records which tree id the current row filter was built
    ''' for, and RefreshGridList compares against it to decide whether to refilter.
    ''' </summary>
    Protected m_Item As [Module].ItemTableBase
    ''' <summary>
    ''' Replaced by a new table on every non-skipped RefreshDetailList. Its GljCode tells which item
    ''' the detail view currently shows.
    ''' </summary>
    Protected m_ItemDetail As [Module].DetailTableBase

    Protected m_GridHelper As GridDataHelper
    Protected m_TreeHelper As TreeDataHelper
    Protected m_DetailHelper As GridDataHelper

    Protected m_Parent As FormFoundation

    Private m_DragMain As DragBetweenGrids
    Private m_DragSub As DragBetweenGrids

    ''' <summary>
    ''' When True the grid shows only rows whose TreeID is -1, the bucket that deleted tree nodes
    ''' send their items to.
    ''' </summary>
    Private m_OnlyNotSort As Boolean
    ''' <summary>
    ''' When True the grid shows only the selected node's own items. When False it also shows the
    ''' items of every descendant node.
    ''' </summary>
    Private m_MatchTreeId As Boolean

    ''' <summary>
    ''' A reused buffer for the TreeID list. It is created in SpecialInitial, so RefreshGridList
    ''' cannot run before that.
    ''' </summary>
    Private m_FilterStr As Text.StringBuilder

    Protected VComboBoxUnit As VComboBox
    Protected VEditBoxGljCode As VEditBox

    ''' <summary>
    ''' Order matters here. m_Parent and m_FilterStr are needed by the refreshes inside Open, and
    ''' InitialMember must run before Open reads the tables. The drag helpers are created last so no
    ''' drag is handled before the data is loaded.
    ''' </summary>
    Public Sub SpecialInitial(ByVal form As FormFoundation)
        m_Parent = form

        m_FilterStr = New System.Text.StringBuilder("")

        Me.PanelLeft.Controls.Add(m_Parent.CreateTreeToolBar)

        Dim toolbar As C1.Win.C1Command.C1ToolBar

        toolbar = m_Parent.CreateGridToolBar
        SpecialGridToolBar(toolbar)
        Me.PanelRightTop.Controls.Add(toolbar)

        toolbar = m_Parent.CreateDetailToolBar
        SpecialDetailToolBar(toolbar)
        Me.PanelRightBottom.Controls.Add(toolbar)

        Me.PanelRightBottom.Controls.Add(Me.LabelLine)

        WinUtility.SetTreeFace(Me.m_Tree)
        WinUtility.SetGridFace(Me.m_Grid, True)
        WinUtility.SetGridFace(Me.m_Detail, True)

        ' InitialMember runs after the toolbars and grid styling are in place.
        InitialMember()

        Open()

        ' Items are dragged from the grid onto tree nodes, and detail rows from the detail grid
        ' onto grid items.
        m_DragMain = New DragBetweenGrids(Me.m_Grid, Me.m_Tree, AddressOf AfterMainDrag)
        m_DragSub = New DragBetweenGrids(Me.m_Detail, Me.m_Grid, AddressOf AfterSubDrag)
    End Sub

    Protected Overridable Sub SpecialGridToolBar(ByVal toolbar As C1.Win.C1Command.C1ToolBar)
    End Sub

    Protected Overridable Sub SpecialDetailToolBar(ByVal toolbar As C1.Win.C1Command.C1ToolBar)
    End Sub

    ''' <summary>
    ''' Commits pending cell edits in all three views before reloading, so no half-edited value is
    ''' lost or written into the new data.
    ''' </summary>
    Public Sub Open()
        m_Grid.FinishEditing()
        m_Tree.FinishEditing()
        m_Detail.FinishEditing()

        ' The handlers are detached so that selection changes caused by LoadData do not fire
        ' partial refreshes. Removing a handler that is not attached, as on the first call, does
        ' nothing.
        RemoveHandler m_Tree.AfterRowColChange, AddressOf TreeSelChange
        RemoveHandler m_Grid.AfterRowColChange, AddressOf GridSelChange
        RemoveHandler m_Grid.AfterSort, AddressOf AfterGridSort

        LoadData()

        ' Both refreshes are forced because the reloaded tables make the remembered tree id and
        ' item code meaningless.
        RefreshGridList(True)
        RefreshDetailList(True)

        AddHandler m_Tree.AfterRowColChange, AddressOf TreeSelChange
        AddHandler m_Grid.AfterRowColChange, AddressOf GridSelChange
        AddHandler m_Grid.AfterSort, AddressOf AfterGridSort

    End Sub

    ''' <summary>
    ''' Copy duplicates each dragged item together with its detail rows under the target node. Move
    ''' only changes the item's TreeId. Both are refused when the application disallows new rations.
    ''' </summary>
    Private Sub AfterMainDrag(ByVal info As DragBetweenGrids.DragInfo)
        '能否新增定额之类的信息
        If theApp.CanNewRation = False Then
            Resource.ShowMessage("ERR_FUNC_DISABLE")
            Exit Sub
        End If

        Dim newItemTreeId As Object


        ' The target tree row keeps its category DataRow in UserData, and that row's tree id
        ' becomes the items' new TreeId.
        newItemTreeId = CType(Me.m_Tree.Rows(info.RowTarget).UserData, DataRow).Item(m_ItemSort.XColTreeId)

        Dim row As DataRow
        Dim baseRow As DataRow

        Select Case info.DropStyle
            Case DragDropEffects.Copy
                Dim i As Integer
                ' Walks from the last selected row to the first. If a changed row leaves the bound
                ' view, the indices still to be visited stay valid.
                For i = info.RowLast To info.RowFirst Step -1
                    baseRow = CType(Me.m_Grid.Rows(i).DataSource, DataRowView).Row
                    ' The new row is filled column by column from the source. Its code then gets
                    ' the suffix "_复制", so a source code A1 becomes A1_复制.
                    row = m_Item.GetNextEmptyRow

                    Dim j As Integer
                    For j = 0 To baseRow.ItemArray.Length - 1
                        row(j) = baseRow(j)
                    Next

                    '处理相应更改
                    row(m_Item.XColGljCode) = baseRow(m_Item.XColGljCode).ToString & "_复制"
                    row(m_Item.XColTreeId) = newItemTreeId
                    m_Item.MouduleTable.Rows.Add(row)


                    '处理错误
                    If row.HasErrors Then

                        ' Passing True here, and False for moves, seems to tell ParseError whether
                        ' the row was newly added. Details are copied only when the item row was
                        ' added without errors.
                        ErrorUtility.ParseError(row, Me.m_Item, DataRowAction.Add, True)
                    Else
                        Dim DetailTable As [Module].DetailTableBase
                        Dim drtemp As DataRow
                        Dim mm, jj As Integer

                        ' Loads the source item's details. The filter is cleared so that every one
                        ' of its rows is copied.
                        DetailTable = CreateDetail(m_Parent.RationId, baseRow.Item(m_Item.XColGljCode))

                        DetailTable.MouduleTable.DefaultView.RowFilter = ""

                        ' VB evaluates the loop bound once. The rows appended inside the loop are
                        ' therefore not copied again. For example, 3 source rows give exactly 3
                        ' copies.
                        For mm = 0 To DetailTable.MouduleTable.Rows.Count - 1
                            drtemp = DetailTable.GetNextEmptyRow
                            For jj = 0 To drtemp.ItemArray.Length - 1
                                drtemp(jj) = DetailTable.MouduleTable.Rows(mm).Item(jj)
                            Next
                            ' Each copy is re-keyed to the new item's code. This is what ties the
                            ' copied details to the new row.
                            drtemp.Item(Me.m_ItemDetail.XColGljCode) = row(Me.m_Item.XColGljCode)
                            DetailTable.MouduleTable.Rows.Add(drtemp)
                        Next
                    End If
                Next

            Case DragDropEffects.Move
                Dim i As Integer
                For i = info.RowLast To info.RowFirst Step -1

                    baseRow = CType(Me.m_Grid.Rows(i).DataSource, DataRowView).Row

                    ' Moving reassigns the category in place, so the item keeps its code and its
                    ' details stay attached.
                    baseRow(m_Item.XColTreeId) = newItemTreeId
                    If baseRow.HasErrors Then

                        ErrorUtility.ParseError(baseRow, Me.m_Item, DataRowAction.Add, False)
                    End If
                Next
        End Select


        '更改格式
        Me.RefreshGridList(False)
        ' The detail view is forced to reload because the selected grid row may now be a different
        ' item, or a new copy.
        Me.RefreshDetailList(True)
    End Sub

    ''' <summary>
    ''' Works like AfterMainDrag one level down. Detail rows dragged onto a grid item are copied to
    ''' that item's code, or moved to it by rewriting their code.
    ''' </summary>
    Private Sub AfterSubDrag(ByVal info As DragBetweenGrids.DragInfo)
        Dim newGljCode As Object
        ' The target grid row is bound through a DataRowView, and its item code is the key the
        ' detail rows are moved or copied to.
        newGljCode = CType(Me.m_Grid.Rows(info.RowTarget).DataSource, DataRowView).Row(m_Item.XColGljCode)

        Dim row As DataRow
        Dim baseRow As DataRow
        Select Case info.DropStyle
            Case DragDropEffects.Copy
                Dim i As Integer
                ' Iterates backward for the same reason as the item drag, since rows whose code
                ' changes may leave the filtered detail view.
                For i = info.RowLast To info.RowFirst Step -1
                    baseRow = CType(Me.m_Detail.Rows(i).DataSource, DataRowView).Row
                    row = m_ItemDetail.GetNextEmptyRow

                    Dim j As Integer
                    For j = 0 To baseRow.ItemArray.Length - 1
                        row(j) = baseRow(j)
                    Next

                    '处理相应更改
                    row(m_ItemDetail.XColGljCode) = newGljCode
                    ' Copies are added to the table currently shown, which need not be the table
                    ' of the target item.
                    m_ItemDetail.MouduleTable.Rows.Add(row)

                    '处理错误
                    If row.HasErrors Then

                        ErrorUtility.ParseError(row, Me.m_ItemDetail, DataRowAction.Add, True)
                    End If
                Next


            Case DragDropEffects.Move
                Dim i As Integer
                For i = info.RowLast To info.RowFirst Step -1
                    baseRow = CType(Me.m_Detail.Rows(i).DataSource, DataRowView).Row

                    ' Rewriting the code makes the row belong to the target item.
                    ' RefreshDetailList(False) afterwards reloads only if the grid selection's
                    ' code differs from the loaded one.
                    baseRow(m_ItemDetail.XColGljCode) = newGljCode
                    If baseRow.HasErrors Then

                        ErrorUtility.ParseError(baseRow, Me.m_ItemDetail, DataRowAction.Add, False)
                    End If

                Next

        End Select


        '更改格式
        Me.RefreshDetailList(False)
    End Sub


    ''' <summary>
    ''' A tree change refilters the grid, and the detail view then follows whatever grid row is now
    ''' current.
    ''' </summary>
    Private Sub TreeSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Me.RefreshGridList(False)
        Me.RefreshDetailList(False)
    End Sub

    Private Sub GridSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Me.RefreshDetailList(False)
    End Sub

    Private Sub AfterGridSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs)
        Me.RefreshDetailList(False)
    End Sub

    '更改编码时可能导致编码从一种类别变为另一种类别，
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        ' Grid column indices include the fixed columns, so the data column index is offset by
        ' Cols.Fixed.
        If e.Col = m_Item.XColGljCode + m_Grid.Cols.Fixed Then
            ' The edit is committed first so the changed code is in the DataRow before the detail
            ' list is rebuilt. The refresh is forced because the code now names a different set of
            ' details.
            CType(Me.m_Grid.Rows(e.Row).DataSource, DataRowView).Row.EndEdit()
            RefreshDetailList(True)
        End If
    End Sub

    Public Sub Active() Implements IPageGridEditor.Active
        Me.RefreshDetailList(True)
    End Sub

    Public Sub Insert() Implements IPageGridEditor.Insert
        ' The Using block disposes the modal dialog. The details are refreshed afterwards in case
        ' the selection changed while it was open.
        Using dlg As Form = Me.CreateInsertDlg
            dlg.ShowDialog()
        End Using
        Me.RefreshDetailList(False)
    End Sub


    ''' <summary>
    ''' Only unsorting and deletion can change the current grid row. Other actions leave the detail
    ''' view as it is.
    ''' </summary>
    Public Sub AfterGridAction(ByVal action As GridTreeAction) Implements IPageGridEditor.AfterGridAction
        Select Case action
            Case GridTreeAction.UnSort, GridTreeAction.Delete
                Me.RefreshDetailList(False)
        End Select
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property GridHelper() As GridDataHelper Implements IPageGridEditor.GridHelper
        Get
            Return m_GridHelper
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property OnlyNotSort() As Boolean Implements IPageGridEditor.OnlyNotSort
        Get
            Return Me.m_OnlyNotSort
        End Get
        Set(ByVal Value As Boolean)
            ' Setting the current value again does nothing. A real change forces the grid to
            ' refilter, and the details follow the new grid row.
            If Me.m_OnlyNotSort And Value = False Then
                Me.m_OnlyNotSort = False
                Me.RefreshGridList(True)
                Me.RefreshDetailList(False)
            ElseIf Value = True And Me.m_OnlyNotSort = False Then
                Me.m_OnlyNotSort = True
                Me.RefreshGridList(True)
                Me.RefreshDetailList(False)
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property MatchTreeId() As Boolean Implements IPageGridEditor.MatchTreeId
        Get
            Return Me.m_MatchTreeId
        End Get
        Set(ByVal Value As Boolean)
            ' Behaves like OnlyNotSort. Switching between exact-node and subtree filtering forces
            ' a refilter.
            If Me.m_MatchTreeId And Value = False Then
                Me.m_MatchTreeId = False
                Me.RefreshGridList(True)
                Me.RefreshDetailList(False)
            ElseIf Value = True And Me.m_MatchTreeId = False Then
                Me.m_MatchTreeId = True
                Me.RefreshGridList(True)
                Me.RefreshDetailList(False)
            End If
        End Set
    End Property
    Public Sub SaveGrid() Implements IPageGridEditor.SaveGrid
        m_Item.SaveAll()
    End Sub

    Public Sub AfterTreeAction(ByVal action As GridTreeAction, ByVal affectedKeys() As Object) Implements IPageTreeEditor.AfterTreeAction
        ' In unsorted mode the list does not depend on the tree, so tree actions other than deletion are ignored.
        If Me.m_OnlyNotSort AndAlso action <> GridTreeAction.DeleteNode Then Exit Sub

        ' Moving a node left or right changes which nodes are its descendants, so the subtree
        ' filter must be rebuilt by force.
        Select Case action
            Case GridTreeAction.MoveLeft, GridTreeAction.MoveRight
                Me.RefreshGridList(True)
                Me.RefreshDetailList(False)
            Case GridTreeAction.DeleteNode
                '删除后将对象置于不参加任何汇总之下
                If affectedKeys IsNot Nothing AndAlso affectedKeys.Length > 0 Then
                    ' Items of the deleted nodes are found with a separate view, so the grid's own
                    ' filter is left untouched.
                    Dim view As New DataView(m_Item.MouduleTable)
                    Dim condition As New Text.StringBuilder(affectedKeys(0).ToString)
                    Dim i As Integer
                    For i = 1 To affectedKeys.Length - 1
                        condition.Append(", " & affectedKeys(i).ToString)
                    Next
                    ' The keys are joined without quotes. For example, keys 3 and 7 give the
                    ' filter TreeId in (3, 7).
                    view.RowFilter = "TreeId in (" & condition.ToString & ")"
                    ' Reassigning to -1 moves these items into the bucket that unsorted mode
                    ' shows.
                    Dim setId As Object = -1

                    For Each rowv As DataRowView In view
                        rowv.Row(m_Item.XColTreeId) = setId
                    Next
                End If
                ' Not forced. The grid refilters only if the tree selection now names a different
                ' id than the one the filter was built for.
                Me.RefreshGridList(False)
        End Select
    End Sub

    Public Sub SaveTree() Implements IPageTreeEditor.SaveTree
        m_ItemSort.SaveAll()
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property TreeHelper() As TreeDataHelper Implements IPageTreeEditor.TreeHelper
        Get
            Return Me.m_TreeHelper
        End Get
    End Property

    Public Sub AfterDetailAction(ByVal action As GridTreeAction) Implements IPageDetailEditor.AfterDetailAction

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DetailHelper() As GridDataHelper Implements IPageDetailEditor.DetailHelper
        Get
            Return m_DetailHelper
        End Get
    End Property

    Public ReadOnly Property AddDlgCaption() As String Implements IPageDetailEditor.AddDlgCaption
        Get
            ' Resolves the subclass's caption key through the resource table.
            Return Resource.Items(Me.GetAddDlgCaptionKey)
        End Get
    End Property

    Public ReadOnly Property AddDlgDescription() As String Implements IPageDetailEditor.AddDlgDescription
        Get
            If Me.m_Grid.Row >= Me.m_Grid.Rows.Fixed Then
                ' The name is read from the grid cell, with data column XColName shifted by one
                ' fixed column. With no data row selected the description is empty.
                Return Resource.Items(Me.GetAddDlgDescriptionKey, Me.m_Grid(Me.m_Grid.Row, Me.m_Item.XColName + 1).ToString)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property CopyFormat() As ClipRowFormatEnum Implements IPageDetailEditor.CopyFormat
        Get
            Return m_DatailFormat
        End Get
    End Property

#Region "下面函数完成树与列表，列表与明细的关联和协调"

    ''' <summary>
    ''' must = True always rebuilds the filter. must = False rebuilds it only when the wanted tree
    ''' id differs from m_Item.TreeId. Having no valid tree selection switches the control into
    ''' unsorted mode.
    ''' </summary>
    Private Sub RefreshGridList(ByVal must As Boolean)
        Dim refresh As Boolean
        Dim nodeSel As C1.Win.C1FlexGrid.Node
        Dim selTreeId As Object = -1

        If must Then
            refresh = True
            If Me.m_OnlyNotSort = False Then
                ' No usable tree row, such as an empty tree or the header row, turns the view into
                ' unsorted mode rather than leaving it with no filter.
                If Me.m_Tree.Row < Me.m_Tree.Rows.Fixed OrElse Me.m_Tree.Row >= Me.m_Tree.Rows.Count Then
                    Me.m_OnlyNotSort = True
                Else
                    nodeSel = Me.m_Tree.Rows(Me.m_Tree.Row).Node
                    selTreeId = CType(nodeSel.Key, DataRow)(Me.m_ItemSort.XColTreeId)
                End If
            End If
        Else
            If Me.m_OnlyNotSort Then
                ' In unsorted mode selTreeId stays -1, so a refilter happens only when the last
                ' filter was for some other tree id.
                refresh = m_Item.TreeId.Equals(selTreeId) = False
            Else
                If Me.m_Tree.Row < Me.m_Tree.Rows.Fixed Then
                    Me.m_OnlyNotSort = True
                    refresh = True
                Else
                    nodeSel = Me.m_Tree.Rows(Me.m_Tree.Row).Node
                    selTreeId = CType(nodeSel.Key, DataRow)(Me.m_ItemSort.XColTreeId)

                    ' The tree node's Key holds its category DataRow. Equal ids mean the current
                    ' filter is still right.
                    refresh = selTreeId.Equals(m_Item.TreeId) = False

                End If
            End If

        End If

        ' Skipping here also leaves temp_filt unchanged, so the search box keeps combining with
        ' the filter now in place.
        If refresh = False Then Exit Sub

        If Me.m_OnlyNotSort Then
            m_Item.MouduleTable.DefaultView.RowFilter = "TreeID = -1"
            Me.m_Item.TreeId = -1
        ElseIf Me.m_MatchTreeId Then
            m_Item.MouduleTable.DefaultView.RowFilter = "TreeID = " & selTreeId.ToString
            Me.m_Item.TreeId = selTreeId
        Else
            ' Subtree mode. A node's descendants occupy the tree rows right after it, and
            ' following LastChild down to a leaf gives the last of them. For example, node row 4
            ' with children at rows 5 and 6, and row 6 having child 7, gives rows 4 to 7.
            With nodeSel
                Dim first As Integer = .Row.Index
                Dim last As Integer

                While (nodeSel.Children > 0)
                    nodeSel = nodeSel.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild)
                End While
                last = CType(nodeSel, C1.Win.C1FlexGrid.Node).Row.Index

                ' The buffer is cleared before reuse so earlier ids do not leak into the new list.
                m_FilterStr.Length = 0

                m_FilterStr.Append(selTreeId.ToString)
                m_Item.TreeId = selTreeId

                Dim i As Integer

                ' Every tree row from first+1 to last is a descendant, and each one's tree id is
                ' read from its UserData DataRow.
                For i = first + 1 To last
                    m_FilterStr.Append(", " & CType(CType(Me.m_Tree.Rows(i), C1.Win.C1FlexGrid.RowCol).UserData, DataRow)(Me.m_ItemSort.XColTreeId).ToString)
                Next

                m_Item.MouduleTable.DefaultView.RowFilter = "TreeID in (" & m_FilterStr.ToString & ")"

                '设置过滤条件
                temp_filt = m_Item.MouduleTable.DefaultView.RowFilter
            End With
        End If
        ' temp_filt keeps the category filter alone, so a search always starts from it rather than
        ' from an earlier search.
        temp_filt = m_Item.MouduleTable.DefaultView.RowFilter
    End Sub

    ''' <summary>
    ''' Rebuilds the detail table for the selected grid item's code, or for the code "" when no data
    ''' row is selected. Unforced calls return early when that code is already loaded.
    ''' </summary>
    Private Sub RefreshDetailList(ByVal must As Boolean)
        Dim GridselGljCode As Object = ""
        If Me.m_Grid.Row >= Me.m_Grid.Rows.Fixed AndAlso Me.m_Grid.Row < Me.m_Grid.Rows.Count Then
            GridselGljCode = CType(Me.m_Grid.Rows(Me.m_Grid.Row).DataSource, DataRowView).Row(Me.m_Item.XColGljCode)
        End If

        ' AndAlso keeps m_ItemDetail from being read on forced calls. That is why the first call,
        ' from Open, is forced, before any detail table exists.
        If must = False AndAlso GridselGljCode.Equals(m_ItemDetail.GljCode) Then
            Exit Sub
        End If

        ' A new table is created and bound each time rather than filtering one shared table.
        m_ItemDetail = CreateDetail(m_Parent.RationId, GridselGljCode)

        m_DetailHelper.BeginBinding(m_Detail, m_ItemDetail)

    End Sub
#End Region

#Region "实现点击进行项目的定位或筛选"
    ''' <summary>
    ''' m_Filt is the reusable buffer for the combined filter, and temp_filt is the category-only
    ''' filter saved by RefreshGridList.
    ''' </summary>
    Dim m_Filt As New System.Text.StringBuilder
    Dim temp_filt As String
    '数据过滤
    Private Sub TxtBoxFind_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtBoxFind.KeyPress
        ' The filter is applied only when Enter is pressed, not on every keystroke.
        If e.KeyChar = ChrW(13) Then FiliterRows()
    End Sub
    '过滤行
    Private Sub FiliterRows()
        ' Starts from the category filter, so search text narrows the current category and never
        ' widens it.
        Me.m_Filt.Length = 0
        Me.m_Filt.Append(temp_filt)
        Dim tem_text As String = Me.TxtBoxFind.Text
        ' Quotes and % are stripped so the text cannot end the literal or add wildcards.
        tem_text = tem_text.Replace("%", "").Replace("'", "")
        ' In DataView LIKE patterns, brackets make [ and * literal. For example, the text a*b
        ' becomes the pattern %a[*]b%.
        tem_text = tem_text.Replace("[", "[[]").Replace("*", "[*]")
        tem_text = "%" & tem_text & "%"
        ' The test uses the raw text, so text made only of % or ' still adds a clause that matches
        ' everything. Empty text restores the category filter alone.
        If Me.TxtBoxFind.Text.Length > 0 Then
            If m_Filt.Length > 0 Then
                Me.m_Filt.Append(" AND (Spell LIKE " & "'" & tem_text & "'" & " OR ")
            Else
                Me.m_Filt.Append(" (Spell LIKE " & "'" & tem_text & "'" & " OR ")
            End If
            Me.m_Filt.Append("Name LIKE " & "'" & tem_text & "'" & " OR ")
            Me.m_Filt.Append("GljCode LIKE " & "'" & tem_text & "'" & ")")
        End If
        ' Replaces the grid's whole row filter.
        Me.m_Item.MouduleTable.DefaultView.RowFilter = Me.m_Filt.ToString
    End Sub
#End Region
End Class
