Namespace WaterCost.Win
    ''' <summary>
    ''' A list grid bound to the table's DefaultView, so a RowFilter or Sort the page sets on it
    ''' shows in the grid and edits go straight into the rows.
    ''' </summary>
    Public Class GridDataHelper
        Inherits DataHelper

        ''' <param name="description">What a row is ("材料", "定额"); nothing shows it.</param>
        Public Sub New(ByVal key As String, ByVal columns As String(), ByVal description As String)
            MyBase.New(key, columns)
        End Sub

        Protected Overrides Sub Bind(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal data As WaterCost.Module.TableBase)
            If data Is Nothing Then
                grid.DataSource = Nothing
            Else
                grid.DataSource = data.MouduleTable.DefaultView
            End If
        End Sub

        ''' <summary>
        ''' After rows were deleted or moved away: the selection shrinks to the cursor row, kept
        ''' inside the rows that are left.
        ''' </summary>
        Public Sub SelectCurrent()
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Grid
            Dim r As Integer = Math.Min(g.Row, g.Rows.Count - 1)
            If r < g.Rows.Fixed Then r = If(g.Rows.Count > g.Rows.Fixed, g.Rows.Fixed, -1)
            If r < 0 Then
                g.Row = -1
            Else
                Dim c As Integer = Math.Max(g.Col, g.Cols.Fixed)
                g.Select(r, c, r, c)
            End If
        End Sub
    End Class
End Namespace
