' Edits a list of materials in a grid that is filtered by a category tree. The tree holds
' GljMaterialSort rows and the grid holds GljMaterial rows. Column 1 of a material, the TreeID the
' filters test, links it to a tree node, and -1 means it has no category. SpecialInitial builds
' the toolbars and both data helpers, then calls Open to bind the tree and the grid. Tree
' selection changes, drags, some tree actions and mode switches all go through RefreshGridList,
' which rewrites the DefaultView RowFilter and keeps a copy in temp_filt. The search box then adds
' a LIKE clause on top of that copy.
Imports WaterCost.Win
Imports WaterCost.Module

Public Class MaterialCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageGridEditor, IPageTreeEditor

    Private m_Parent As FormFoundation

    Private m_GridHelper As GridDataHelper
    Private m_TreeHelper As TreeDataHelper
#Region " Drag/Drop copy "
    Private m_DragGrids As DragBetweenGrids
#End Region
    Private m_GljMaterial As GljMaterial
    Private m_GljMaterialSort As GljMaterialSort
    ''' <summary>
    ''' m_OnlyNotSort shows only materials whose TreeID is -1. When it is off, m_MatchTreeId picks
    ''' between the selected node alone (true) and the node together with all its descendants
    ''' (false).
    ''' </summary>
    Private m_OnlyNotSort As Boolean, m_MatchTreeId As Boolean
    ''' <summary>
    ''' RefreshGridList reuses this builder for the descendant id list. m_Filt is reused by
    ''' FiliterRows for the search filter.
    ''' </summary>
    Private m_FilterStr As System.Text.StringBuilder
    Private m_Filt As New System.Text.StringBuilder
#Region " 查询 "
    ''' <summary>
    ''' Holds the last tree-based filter set by RefreshGridList. A search starts from it, so it
    ''' narrows that view, and an empty search brings the view back.
    ''' </summary>
    Private temp_filt As String
#End Region
    Public ReadOnly Property MaterialList() As GridDataHelper
        Get
            Return m_GridHelper
        End Get
    End Property

    ''' <summary>
    ''' Must run before any other member, because it creates both helpers and m_FilterStr, which
    ''' Open and RefreshGridList use. m_OnlyNotSort is set true before Open, so the first view shows
    ''' the unsorted materials.
    ''' </summary>
    Public Sub SpecialInitial(ByVal parent As FormFoundation)
        m_Parent = parent

        Me.VEditBoxCode.XPrifix = "C"c

        Me.PanelLeft.Controls.Add(m_Parent.CreateTreeToolBar())
        Dim tbrTreeGrid As C1.Win.C1Command.C1ToolBar = m_Parent.CreateGridToolBar()

        COMM_CALTEMPLATE = New C1.Win.C1Command.C1Command
        COMM_CALTEMPLATE.Text = Resource.Items("COMM_CALTEMPLATE_TEXT")
        COMM_CALTEMPLATE.ImageIndex = 16
        m_Parent.C1CommandHolderF.Commands.Add(COMM_CALTEMPLATE)
        '  *   link  *
        Dim com As New C1.Win.C1Command.C1CommandLink(COMM_CALTEMPLATE)
        com.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        com.Delimiter = True
        tbrTreeGrid.CommandLinks.Add(com)

        Me.PanelRight.Controls.Add(tbrTreeGrid)

        WinUtility.SetTreeFace(m_Tree)
        WinUtility.SetGridFace(m_Grid, True)

        m_TreeHelper = New TreeDataHelper("FOUNDATION_GLJMATERIALSORT", Resource.Items("FOUNDATION_GLJMATERIALSORT", "|"c), 1, 2, 0)
        m_GridHelper = New GridDataHelper("FOUNDATION_GLJMATERIAL", Resource.Items("FOUNDATION_GLJMATERIAL", "|"c), "材料")
        ' The handler is attached before Open, so the first grid binding already gets its column
        ' editors.
        AddHandler m_GridHelper.AfterBinding, AddressOf AfterBinding

        m_OnlyNotSort = True
        m_FilterStr = New System.Text.StringBuilder

        Open()

        ' Drag support is wired last, once the grid and the tree are bound.
        m_DragGrids = New DragBetweenGrids(m_Grid, m_Tree, AddressOf DragGrid)
    End Sub

    Public Sub Open()
        m_Grid.FinishEditing()
        m_Tree.FinishEditing()
        ' Detaching ChangeSelRow while the tree is rebound stops selection changes during binding
        ' from refreshing against the material set being replaced. Pairing this with the
        ' AddHandler at the end also stops repeated Open calls from subscribing twice.
        RemoveHandler m_Tree.AfterRowColChange, AddressOf ChangeSelRow
        m_GljMaterialSort = New GljMaterialSort
        m_TreeHelper.BeginBinding(m_Tree, m_GljMaterialSort)

        m_GljMaterial = New GljMaterial(-1)
        ' The filter is set on the new DefaultView before the grid binds to it, so the first
        ' display is already filtered.
        RefreshGridList(True)
        m_GridHelper.BeginBinding(m_Grid, m_GljMaterial)

        ' The unit drop-down is refilled from the shared GljMaterial.Units list, so units added in
        ' earlier edits appear again.
        VComboBoxUnit.Items.Clear()
        Dim s As String
        For Each s In GljMaterial.Units
            VComboBoxUnit.Items.Add(s)
        Next
        AddHandler m_Tree.AfterRowColChange, AddressOf ChangeSelRow
    End Sub
    Friend WithEvents COMM_CALTEMPLATE As C1.Win.C1Command.C1Command
    Private Sub COMM_CALTEMPLATE_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_CALTEMPLATE.Click
        Me.Cursor = Cursors.WaitCursor
        ' Finally puts the cursor back even if the dialog throws.
        Try
            Using MyCalTemplDlg As New CalTemplDlg
                MyCalTemplDlg.ShowDialog()
            End Using
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub ChangeSelRow(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        RefreshGridList(False)
    End Sub
    Private Sub DragGrid(ByVal info As DragBetweenGrids.DragInfo)
        Dim iRowFrom As Integer
        ' Id of the node the rows were dropped on: column 0 of the tree row's DataRow, the same
        ' key that RefreshGridList reads.
        Dim val As Object = CType(m_Tree.Rows(info.RowTarget).UserData, DataRow)(0)
        Select Case info.DropStyle
            Case DragDropEffects.Copy
                For iRowFrom = info.RowFirst To info.RowLast
                    ' Each copy takes every column of the source row, then columns 0 and 1 are
                    ' overwritten.
                    Dim drNew As DataRow = m_GljMaterial.GetNextEmptyRow()
                    Dim drFrom As DataRow = DirectCast(m_Grid.Rows(iRowFrom).DataSource, DataRowView).Row
                    Dim i As Integer
                    For i = 0 To drNew.ItemArray.Length - 1
                        drNew(i) = drFrom(i)
                    Next
                    ' A fixed suffix marks the code of the copy, and column 1 puts the copy under
                    ' the target node.
                    drNew(0) = drFrom(0).ToString() + "_复制"
                    drNew(1) = val
                    m_GljMaterial.MouduleTable.Rows.Add(drNew)
                    ' Errors are reported row by row, and the loop still copies the rest of the
                    ' range.
                    If drNew.HasErrors Then
                        ErrorUtility.ParseError(drNew, m_GljMaterial, DataRowAction.Add, True)
                    End If
                Next
            Case DragDropEffects.Move
                ' The loop runs from last to first because a moved row can drop out of the
                ' filtered view. That would shift the grid indices of the rows still to be
                ' visited. The loop stops at the first row that reports an error.
                For iRowFrom = info.RowLast To info.RowFirst Step -1
                    Dim dr As DataRow = DirectCast(m_Grid.Rows(iRowFrom).DataSource, DataRowView).Row
                    dr(1) = val
                    If dr.HasErrors Then
                        ErrorUtility.ParseError(dr, m_GljMaterial, DataRowAction.Add, False)
                        Exit For
                    End If
                Next
        End Select
        ' A non-forced refresh only rebuilds the filter if the selected node differs from the
        ' TreeId currently in use.
        RefreshGridList(False)
    End Sub
    Private Sub AfterBinding(ByVal sender As Object, ByVal e As EventArgs)
        ' Column offsets skip the fixed columns. Column 0 gets the code editor and column 6 gets
        ' the unit drop-down.
        m_Grid.Cols(0 + m_Grid.Cols.Fixed).Editor = VEditBoxCode
        m_Grid.Cols(6 + m_Grid.Cols.Fixed).Editor = VComboBoxUnit
    End Sub
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        ' A unit typed into column 6 that is not yet known is added to the shared Units list and
        ' to the drop-down. Empty values and known units change nothing.
        If e.Col = 6 + m_Grid.Cols.Fixed Then
            Dim sUnit As String = TryCast(m_Grid(e.Row, e.Col), String)
            If String.IsNullOrEmpty(sUnit) Then Return
            If Not GljMaterial.Units.Contains(sUnit) Then
                GljMaterial.Units.Add(sUnit)
                VComboBoxUnit.Items.Add(sUnit)
            End If
        End If
    End Sub

    Public Sub Active() Implements IPageGridEditor.Active
    End Sub

    Public Sub AfterGridAction(ByVal action As GridTreeAction) Implements IPageGridEditor.AfterGridAction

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
            Return m_OnlyNotSort
        End Get
        Set(ByVal value As Boolean)
            m_Grid.FinishEditing()
            ' The filter is refreshed only when the value actually changes. FinishEditing commits
            ' any open cell edit first.
            If m_OnlyNotSort And Not value Then
                m_OnlyNotSort = False
                RefreshGridList(True)
            ElseIf value And Not m_OnlyNotSort Then
                m_OnlyNotSort = True
                RefreshGridList(True)
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property MatchTreeId() As Boolean Implements IPageGridEditor.MatchTreeId
        Get
            Return m_MatchTreeId
        End Get
        Set(ByVal value As Boolean)
            ' The view is refreshed only on a real change. Unlike OnlyNotSort, pending grid edits
            ' are not committed here.
            If m_MatchTreeId And Not value Then
                m_MatchTreeId = False
                RefreshGridList(True)
            ElseIf value And Not m_MatchTreeId Then
                m_MatchTreeId = True
                RefreshGridList(True)
            End If
        End Set
    End Property
    Public Sub Insert() Implements IPageGridEditor.Insert
        Using MyGljMaterialDlg As New GljMaterialDlg(m_GljMaterial, VComboBoxUnit)
            MyGljMaterialDlg.ShowDialog()
        End Using
    End Sub
    Public Sub SaveGrid() Implements IPageGridEditor.SaveGrid
        m_GljMaterial.SaveAll()
    End Sub
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property TreeHelper() As Win.TreeDataHelper Implements IPageTreeEditor.TreeHelper
        Get
            Return Me.m_TreeHelper
        End Get
    End Property

    Public Sub AfterTreeAction(ByVal action As GridTreeAction, ByVal affectedKeys() As Object) Implements IPageTreeEditor.AfterTreeAction
        ' While only unsorted materials are shown, tree changes other than deletion do not affect the grid.
        If m_OnlyNotSort AndAlso action <> GridTreeAction.DeleteNode Then Return
        Select Case action
            ' Moving a node changes which rows are its descendants, so the filter is rebuilt even
            ' when the selection is unchanged.
            Case GridTreeAction.MoveLeft, GridTreeAction.MoveRight
                RefreshGridList(True)

            Case GridTreeAction.DeleteNode
                If Not affectedKeys Is Nothing AndAlso affectedKeys.Length > 0 Then
                    ' For example, deleted keys 5 and 7 give the filter "TreeId in (5, 7)". Every
                    ' matching material gets column 1 set to -1 and so becomes unsorted.
                    Dim dv As New DataView(m_GljMaterial.MouduleTable)
                    Dim filter As New Text.StringBuilder(affectedKeys(0).ToString)
                    For i As Int32 = 1 To affectedKeys.Length - 1
                        filter.Append(", " + affectedKeys(i).ToString)
                    Next
                    dv.RowFilter = "TreeId in (" + filter.ToString + ")"
                    Dim drv As DataRowView
                    Dim newval As Object = -1
                    For Each drv In dv
                        drv.Row(1) = newval
                    Next
                End If
                ' The materials of the deleted nodes now have TreeID -1. A non-forced refresh
                ' resets the view only if the selected node no longer matches.
                RefreshGridList(False)
        End Select
    End Sub
    Public Sub SaveTree() Implements IPageTreeEditor.SaveTree
        m_GljMaterialSort.SaveAll()
    End Sub

    ''' <summary>
    ''' When must is true the filter is always rebuilt. Otherwise it is rebuilt only when the
    ''' selected node's id differs from m_GljMaterial.TreeId. If no valid tree row is selected, the
    ''' view falls back to the unsorted materials.
    ''' </summary>
    Private Sub RefreshGridList(ByVal must As Boolean)
        Dim needReset As Boolean
        Dim pnode As C1.Win.C1FlexGrid.Node, iOldId As Object = -1
        If must Then
            needReset = True
            If Not m_OnlyNotSort Then
                ' With no valid selection there is no node to filter by, so the unsorted view is
                ' used instead.
                If m_Tree.Row < m_Tree.Rows.Fixed OrElse m_Tree.Row >= m_Tree.Rows.Count Then
                    m_OnlyNotSort = True
                Else
                    pnode = m_Tree.Rows(m_Tree.Row).Node
                    iOldId = CType(pnode.Key, DataRow)(0)
                End If
            End If
        Else
            If m_OnlyNotSort Then
                ' iOldId is still -1 here, so a reset happens only when TreeId is not -1.
                needReset = Not m_GljMaterial.TreeId.Equals(iOldId)
            Else
                ' This path checks only the lower bound of the tree row, unlike the forced path
                ' above.
                If m_Tree.Row < m_Tree.Rows.Fixed Then
                    m_OnlyNotSort = True
                    needReset = True
                Else
                    pnode = m_Tree.Rows(m_Tree.Row).Node
                    iOldId = CType(pnode.Key, DataRow)(0)
                    needReset = Not iOldId.Equals(m_GljMaterial.TreeId)
                End If
            End If
        End If

        If needReset Then
            If m_OnlyNotSort Then
                m_GljMaterial.MouduleTable.DefaultView.RowFilter = "TreeID = -1"
                m_GljMaterial.TreeId = -1
                temp_filt = m_GljMaterial.MouduleTable.DefaultView.RowFilter
            ElseIf m_MatchTreeId Then
                m_GljMaterial.MouduleTable.DefaultView.RowFilter = "TreeID = " + iOldId.ToString()
                m_GljMaterial.TreeId = iOldId
                temp_filt = m_GljMaterial.MouduleTable.DefaultView.RowFilter
            Else
                ' Tree rows are laid out depth-first, so a node's descendants fill the rows from
                ' the next row down to its deepest last descendant. Example: node at row 3 has
                ' children at rows 4 and 5, and row 5 has a child at row 6. Following LastChild
                ' goes 3→5→6, so iEnd is 6 and the filter lists the ids of rows 3 to 6.
                Dim i As Integer, iSel As Integer, iEnd As Integer
                Dim start As C1.Win.C1FlexGrid.Node = pnode
                iSel = pnode.Row.Index
                While start.Children > 0
                    start = start.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.LastChild)
                End While
                iEnd = start.Row.Index
                m_FilterStr.Length = 0
                m_FilterStr.Append(iOldId.ToString())
                m_GljMaterial.TreeId = iOldId
                For i = iSel + 1 To iEnd
                    m_FilterStr.Append(", " + CType(m_Tree.Rows(i).UserData, DataRow)(0).ToString())
                Next
                m_GljMaterial.MouduleTable.DefaultView.RowFilter = "TreeID in (" + m_FilterStr.ToString + ")"
                m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
                m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
                ' The search box builds on this filter.
                temp_filt = m_GljMaterial.MouduleTable.DefaultView.RowFilter
            End If
        End If
    End Sub

#Region " 查询 "
    Private Sub TxtBoxFind_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtBoxFind.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            FiliterRows()
        End If
    End Sub

    Private Sub FiliterRows()
        m_Filt.Length = 0
        m_Filt.Append(temp_filt)

        Dim txtName As String = TxtBoxFind.Text
        ' Quotes and % are removed so the text cannot break out of the LIKE literal. [ is escaped
        ' before * so that the brackets added for * are not escaped again. For example, a*b
        ' becomes %a[*]b%.
        txtName = txtName.Replace("%", "").Replace("'", "")
        txtName = txtName.Replace("[", "[[]").Replace("*", "[*]")
        txtName = "%" + txtName + "%"

        ' An empty search box leaves only temp_filt, which brings back the unsearched tree view.
        If TxtBoxFind.Text.Length > 0 Then
            If m_Filt.Length > 0 Then
                m_Filt.Append(" AND (Spell LIKE '" + txtName + "' OR ")
            Else
                m_Filt.Append(" (Spell LIKE '" + txtName + "' OR ")
            End If
            m_Filt.Append("Name LIKE '" + txtName + "' OR ")
            m_Filt.Append("GljCode LIKE '" + txtName + "')")
        End If
        m_GljMaterial.MouduleTable.DefaultView.RowFilter = m_Filt.ToString
    End Sub
#End Region

End Class
