Namespace WaterCost.Win
    ''' <summary>
    ''' A tree grid over a table whose code column holds the outline, four digits a level
    ''' ("0001", "00010002"): a node's level is Len(code) / 4 - 1 and its subtree is the rows whose
    ''' code starts with its code. The grid is bound to a view sorted by the code; every row is a
    ''' node with its DataRow in UserData (Node.Key). Inserting and moving renumber the codes, and
    ''' the table class writes each changed row.
    ''' </summary>
    Public Class TreeDataHelper
        Inherits DataHelper

        Private m_CodeCol, m_TreeCol, m_IdCol As Integer
        Private m_View As DataView
        Private m_ShowLevel As Integer = 9
        Private m_Drag As DragBetweenGrids

        ''' <param name="codeCol">Data column of the tree code.</param>
        ''' <param name="treeCol">Data column the outline is drawn in.</param>
        ''' <param name="idCol">Data column of the keys DeleteNode returns.</param>
        Public Sub New(ByVal key As String, ByVal columns As String(), ByVal codeCol As Integer, ByVal treeCol As Integer, ByVal idCol As Integer)
            MyBase.New(key, columns)
            m_CodeCol = codeCol
            m_TreeCol = treeCol
            m_IdCol = idCol
        End Sub

        Protected Overrides Sub Bind(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal data As WaterCost.Module.TableBase)
            If m_View IsNot Nothing Then RemoveHandler m_View.ListChanged, AddressOf ViewChanged
            m_View = Nothing
            If data Is Nothing Then
                grid.DataSource = Nothing
                Return
            End If
            Dim table As DataTable = data.MouduleTable
            m_View = New DataView(table, "", "[" & table.Columns(m_CodeCol).ColumnName & "]", DataViewRowState.CurrentRows)
            grid.DataSource = m_View
            ' After the grid's own handler, so the rows are there when the levels are set.
            AddHandler m_View.ListChanged, AddressOf ViewChanged
            grid.Tree.Column = grid.Cols.Fixed + m_TreeCol
            ApplyLevels()
        End Sub

        Private Sub ViewChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
            ApplyLevels()
        End Sub

        Private Sub ApplyLevels()
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Grid
            Dim redraw As Boolean = g.Redraw
            g.Redraw = False
            For i As Integer = g.Rows.Fixed To g.Rows.Count - 1
                Dim dr As DataRow = CType(g.Rows(i).DataSource, DataRowView).Row
                g.Rows(i).UserData = dr
                g.Rows(i).Node.Level = Level(CodeOf(dr))
            Next
            g.Redraw = redraw
        End Sub

        ''' <summary>
        ''' Levels from 0 shown expanded: Tree.Show(level).
        ''' </summary>
        Public Property ShowLevel() As Integer
            Get
                Return m_ShowLevel
            End Get
            Set(ByVal value As Integer)
                m_ShowLevel = value
                Grid.Tree.Show(value)
            End Set
        End Property

        ''' <summary>
        ''' Nodes can be dragged onto another node, whose last child they become.
        ''' </summary>
        Public Property CanDrag() As Boolean
            Get
                Return m_Drag IsNot Nothing AndAlso m_Drag.Enabled
            End Get
            Set(ByVal value As Boolean)
                If m_Drag IsNot Nothing AndAlso m_Drag.Source IsNot Grid Then m_Drag.Enabled = False
                If value AndAlso (m_Drag Is Nothing OrElse m_Drag.Source IsNot Grid) Then
                    m_Drag = New DragBetweenGrids(Grid, Grid, AddressOf NodeDropped)
                End If
                If m_Drag IsNot Nothing Then m_Drag.Enabled = value
            End Set
        End Property

        Public Function GetMaxLevel() As Integer
            Dim max As Integer = 0
            For Each dr As DataRow In RowsUnder("")
                max = Math.Max(max, Level(CodeOf(dr)))
            Next
            Return max
        End Function

        ''' <summary>
        ''' Adds a node next to or below the selected one (at the top level when none is); its
        ''' later siblings move down one place.
        ''' </summary>
        Public Function InsertNode(ByVal type As C1.Win.C1FlexGrid.NodeTypeEnum) As Boolean
            Dim code As String = SelectedCode()
            Dim parent As String = ""
            Dim pos As Integer
            If code Is Nothing Then
                pos = MaxChild("") + 1
            Else
                Select Case type
                    Case C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild, C1.Win.C1FlexGrid.NodeTypeEnum.LastChild
                        parent = code
                    Case Else
                        parent = code.Substring(0, code.Length - 4)
                End Select
                Select Case type
                    Case C1.Win.C1FlexGrid.NodeTypeEnum.FirstChild, C1.Win.C1FlexGrid.NodeTypeEnum.FirstSibling
                        pos = 1
                    Case C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling
                        pos = Seg(code) + 1
                    Case C1.Win.C1FlexGrid.NodeTypeEnum.PreviousSibling
                        pos = Seg(code)
                    Case Else
                        pos = MaxChild(parent) + 1
                End Select
            End If
            Shift(parent, pos)
            Dim row As DataRow = Data.GetNextEmptyRow()
            row(m_CodeCol) = parent & pos.ToString("0000")
            Data.MouduleTable.Rows.Add(row)
            If row.HasErrors Then
                ErrorUtility.ParseError(row, Data, DataRowAction.Add, True)
                Return False
            End If
            SelectNode(row)
            Return True
        End Function

        ''' <summary>
        ''' Deletes the selected node with its subtree after asking; the keys (id column) of the
        ''' deleted rows, or Nothing when nothing was deleted.
        ''' </summary>
        Public Function DeleteNode() As Object()
            Dim code As String = SelectedCode()
            If code Is Nothing Then Return Nothing
            If MessageBox.Show("确定要删除选中的节点及其所有下级节点吗？", Resource.Items.Item("KEY_CAPTION_YESNO"), _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return Nothing
            Dim keys As New ArrayList
            For Each dr As DataRow In RowsUnder(code)
                Dim key As Object = dr(m_IdCol)
                dr.Delete()
                If dr.HasErrors Then
                    ErrorUtility.ParseError(dr, Data, DataRowAction.Delete, False)
                Else
                    keys.Add(key)
                End If
            Next
            Return keys.ToArray()
        End Function

        Public Function MoveUp() As Boolean
            Return Swap(True)
        End Function

        Public Function MoveDown() As Boolean
            Return Swap(False)
        End Function

        ''' <summary>
        ''' The node becomes the next sibling of its parent.
        ''' </summary>
        Public Function MoveLeft() As Boolean
            Dim code As String = SelectedCode()
            If code Is Nothing OrElse code.Length < 8 Then Return False
            Dim parent As String = code.Substring(0, code.Length - 4)
            MoveTo(SelectedRow(), parent.Substring(0, parent.Length - 4), Seg(parent) + 1)
            Return True
        End Function

        ''' <summary>
        ''' The node becomes the last child of its previous sibling.
        ''' </summary>
        Public Function MoveRight() As Boolean
            Dim code As String = SelectedCode()
            If code Is Nothing Then Return False
            Dim previous As String = Sibling(code, True)
            If previous Is Nothing Then Return False
            MoveTo(SelectedRow(), previous, MaxChild(previous) + 1)
            Return True
        End Function

        ''' <summary>
        ''' Exchanges the places of the node and its previous (or next) sibling, subtrees included.
        ''' </summary>
        Private Function Swap(ByVal up As Boolean) As Boolean
            Dim code As String = SelectedCode()
            If code Is Nothing Then Return False
            Dim other As String = Sibling(code, up)
            If other Is Nothing Then Return False
            Dim node As DataRow = SelectedRow()
            Dim mine As Generic.List(Of DataRow) = RowsUnder(code)
            Dim theirs As Generic.List(Of DataRow) = RowsUnder(other)
            For Each dr As DataRow In mine
                SetCode(dr, other & CodeOf(dr).Substring(code.Length))
            Next
            For Each dr As DataRow In theirs
                SetCode(dr, code & CodeOf(dr).Substring(other.Length))
            Next
            SelectNode(node)
            Return True
        End Function

        Private Sub NodeDropped(ByVal info As DragBetweenGrids.DragInfo)
            Dim node As DataRow = CType(Grid.Rows(info.RowFirst).UserData, DataRow)
            Dim target As String = CodeOf(CType(Grid.Rows(info.RowTarget).UserData, DataRow))
            If target.StartsWith(CodeOf(node), StringComparison.Ordinal) Then Return
            MoveTo(node, target, MaxChild(target) + 1)
        End Sub

        ''' <summary>
        ''' Makes node (with its subtree) the child number pos of parent.
        ''' </summary>
        Private Sub MoveTo(ByVal node As DataRow, ByVal parent As String, ByVal pos As Integer)
            Shift(parent, pos)
            Dim code As String = CodeOf(node)
            Dim newCode As String = parent & pos.ToString("0000")
            For Each dr As DataRow In RowsUnder(code)
                SetCode(dr, newCode & CodeOf(dr).Substring(code.Length))
            Next
            SelectNode(node)
        End Sub

        ''' <summary>
        ''' Children of parent numbered pos or more move one place down.
        ''' </summary>
        Private Sub Shift(ByVal parent As String, ByVal pos As Integer)
            For Each dr As DataRow In RowsUnder(parent)
                Dim code As String = CodeOf(dr)
                If code.Length >= parent.Length + 4 Then
                    Dim n As Integer = Integer.Parse(code.Substring(parent.Length, 4))
                    If n >= pos Then SetCode(dr, parent & (n + 1).ToString("0000") & code.Substring(parent.Length + 4))
                End If
            Next
        End Sub

        Private Sub SetCode(ByVal dr As DataRow, ByVal code As String)
            dr(m_CodeCol) = code
            If dr.HasErrors Then ErrorUtility.ParseError(dr, Data, DataRowAction.Change, False)
        End Sub

        ''' <summary>
        ''' The rows (not deleted) whose code starts with prefix, prefix itself included.
        ''' </summary>
        Private Function RowsUnder(ByVal prefix As String) As Generic.List(Of DataRow)
            Dim list As New Generic.List(Of DataRow)
            For Each dr As DataRow In Data.MouduleTable.Rows
                If dr.RowState <> DataRowState.Deleted AndAlso CodeOf(dr).StartsWith(prefix, StringComparison.Ordinal) Then list.Add(dr)
            Next
            Return list
        End Function

        Private Function MaxChild(ByVal parent As String) As Integer
            Dim max As Integer = 0
            For Each dr As DataRow In RowsUnder(parent)
                Dim code As String = CodeOf(dr)
                If code.Length = parent.Length + 4 Then max = Math.Max(max, Seg(code))
            Next
            Return max
        End Function

        ''' <summary>
        ''' The code of the nearest sibling before (or after) the node, Nothing when there is none.
        ''' </summary>
        Private Function Sibling(ByVal code As String, ByVal before As Boolean) As String
            Dim found As String = Nothing
            For Each dr As DataRow In RowsUnder(code.Substring(0, code.Length - 4))
                Dim other As String = CodeOf(dr)
                If other.Length = code.Length AndAlso (other < code) = before AndAlso other <> code Then
                    If found Is Nothing OrElse (other > found) = before Then found = other
                End If
            Next
            Return found
        End Function

        Private Function SelectedRow() As DataRow
            If Not HaveSelRow Then Return Nothing
            Return CType(Grid.Rows(Grid.Row).DataSource, DataRowView).Row
        End Function

        ''' <summary>
        ''' The selected node's code, Nothing when no node is selected.
        ''' </summary>
        Private Function SelectedCode() As String
            Dim dr As DataRow = SelectedRow()
            If dr Is Nothing Then Return Nothing
            Dim code As String = CodeOf(dr)
            If code.Length < 4 Then Return Nothing
            Return code
        End Function

        Private Sub SelectNode(ByVal dr As DataRow)
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Grid
            For i As Integer = g.Rows.Fixed To g.Rows.Count - 1
                If g.Rows(i).UserData Is dr Then
                    g.Rows(i).Node.EnsureVisible()
                    g.Row = i
                    Return
                End If
            Next
        End Sub

        Private Function CodeOf(ByVal dr As DataRow) As String
            Return Convert.ToString(dr(m_CodeCol))
        End Function

        Private Shared Function Seg(ByVal code As String) As Integer
            Return Integer.Parse(code.Substring(code.Length - 4))
        End Function

        Private Shared Function Level(ByVal code As String) As Integer
            Return Math.Max(0, code.Length \ 4 - 1)
        End Function
    End Class
End Namespace
