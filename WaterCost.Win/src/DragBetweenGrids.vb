Namespace WaterCost.Win
    ''' <summary>
    ''' Drags the selected rows of one grid onto a row of another grid (or of the same one): press
    ''' on a selected row and move the mouse. The drop calls the handler with the rows and the
    ''' row dropped on; Ctrl held copies (DragDropEffects.Copy), otherwise it is a Move.
    ''' </summary>
    Public Class DragBetweenGrids
        Public Class DragInfo
            Public DropStyle As DragDropEffects
            Public RowFirst As Integer
            Public RowLast As Integer
            Public RowTarget As Integer
        End Class

        Private WithEvents m_Source As C1.Win.C1FlexGrid.C1FlexGrid
        Private WithEvents m_Target As C1.Win.C1FlexGrid.C1FlexGrid
        Private m_Handler As Action(Of DragInfo)
        ' The rows pressed on (-1 when the press was not on the selection) and where.
        Private m_First As Integer = -1
        Private m_Last As Integer
        Private m_Start As Point
        Friend Enabled As Boolean = True

        Public Sub New(ByVal source As C1.Win.C1FlexGrid.C1FlexGrid, ByVal target As C1.Win.C1FlexGrid.C1FlexGrid, ByVal handler As Action(Of DragInfo))
            m_Source = source
            m_Target = target
            m_Handler = handler
            target.AllowDrop = True
        End Sub

        Friend ReadOnly Property Source() As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                Return m_Source
            End Get
        End Property

        ' Raised before the grid moves its cursor, so the selection is still the one pressed on.
        Private Sub SourceMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_Source.MouseDown
            m_First = -1
            If Not Enabled OrElse e.Button <> MouseButtons.Left OrElse m_Source.Row < m_Source.Rows.Fixed Then Return
            Dim row As Integer = RowAt(m_Source, e.Location)
            Dim sel As C1.Win.C1FlexGrid.CellRange = m_Source.Selection
            If row >= m_Source.Rows.Fixed AndAlso row >= sel.TopRow AndAlso row <= sel.BottomRow Then
                m_First = Math.Max(sel.TopRow, m_Source.Rows.Fixed)
                m_Last = sel.BottomRow
                m_Start = e.Location
            End If
        End Sub

        Private Sub SourceMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_Source.MouseMove
            If m_First < 0 OrElse e.Button <> MouseButtons.Left Then Return
            If Math.Abs(e.X - m_Start.X) <= SystemInformation.DragSize.Width AndAlso _
               Math.Abs(e.Y - m_Start.Y) <= SystemInformation.DragSize.Height Then Return
            ' The press moved the cursor to one row; the dragged rows are shown selected again.
            m_Source.Select(m_First, m_Source.Cols.Fixed, m_Last, m_Source.Cols.Count - 1, False)
            m_Source.DoDragDrop(Me, DragDropEffects.Copy Or DragDropEffects.Move)
            m_First = -1
        End Sub

        ' Another DragBetweenGrids on the same target leaves the drags it does not own alone.
        Private Sub TargetDragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles m_Target.DragOver, m_Target.DragEnter
            If e.Data.GetData(GetType(DragBetweenGrids)) Is Me Then e.Effect = DropStyle(e)
        End Sub

        Private Sub TargetDragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles m_Target.DragDrop
            Dim style As DragDropEffects = DropStyle(e)
            If style = DragDropEffects.None Then Return
            Dim info As New DragInfo
            info.DropStyle = style
            info.RowFirst = m_First
            info.RowLast = m_Last
            info.RowTarget = RowAt(m_Target, m_Target.PointToClient(New Point(e.X, e.Y)))
            m_Handler(info)
        End Sub

        Private Function DropStyle(ByVal e As DragEventArgs) As DragDropEffects
            If e.Data.GetData(GetType(DragBetweenGrids)) IsNot Me OrElse m_First < 0 OrElse _
               RowAt(m_Target, m_Target.PointToClient(New Point(e.X, e.Y))) < 0 Then Return DragDropEffects.None
            ' KeyState 8: Ctrl (Mono's X11 drag leaves it out, so the keyboard state is asked too).
            If (e.KeyState And 8) <> 0 OrElse (Control.ModifierKeys And Keys.Control) = Keys.Control Then Return DragDropEffects.Copy
            Return DragDropEffects.Move
        End Function

        ''' <summary>
        ''' The shown data row at a client point, -1 for none. Rows hidden in a collapsed node get
        ''' the place of the next shown row, so of the rows sharing a place the last one is it.
        ''' </summary>
        Private Shared Function RowAt(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal pt As Point) As Integer
            Dim found As Integer = -1
            Dim top As Integer
            For r As Integer = Math.Max(grid.TopRow, grid.Rows.Fixed) To grid.Rows.Count - 1
                Dim rc As Rectangle = grid.GetCellRect(r, 0)
                If found >= 0 Then
                    If rc.Top <> top Then Exit For
                    found = r
                ElseIf rc.Top > pt.Y Then
                    Exit For
                ElseIf pt.Y < rc.Bottom Then
                    found = r
                    top = rc.Top
                End If
            Next
            Return found
        End Function
    End Class
End Namespace
