Namespace WaterCost.Win
    ''' <summary>
    ''' Binds a table class to a grid: the captions from the column list (the first, "", is the
    ''' fixed column) and the widths kept under the width-group key in Setting.WidthGroup (an
    ''' Integer() with one width per grid column, the fixed one first). Widths the user drags are
    ''' written back into that array. AfterBinding follows every binding, for the page's own
    ''' column settings.
    ''' </summary>
    Public MustInherit Class DataHelper
        Public Event AfterBinding(ByVal sender As Object, ByVal e As EventArgs)

        Private m_Key As String
        Private m_Columns As String()
        Private m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Private m_Data As WaterCost.Module.TableBase

        Protected Sub New(ByVal key As String, ByVal columns As String())
            m_Key = key
            m_Columns = columns
        End Sub

        Public ReadOnly Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                Return m_Grid
            End Get
        End Property

        Public ReadOnly Property Data() As WaterCost.Module.TableBase
            Get
                Return m_Data
            End Get
        End Property

        ''' <summary>
        ''' The cursor is on a data row.
        ''' </summary>
        Public ReadOnly Property HaveSelRow() As Boolean
            Get
                Return m_Grid IsNot Nothing AndAlso m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count
            End Get
        End Property

        Public ReadOnly Property SelValid() As Boolean
            Get
                Return HaveSelRow
            End Get
        End Property

        Public Sub BeginBinding(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal data As WaterCost.Module.TableBase)
            If grid IsNot m_Grid Then
                If m_Grid IsNot Nothing Then RemoveHandler m_Grid.AfterResizeColumn, AddressOf ColumnResized
                AddHandler grid.AfterResizeColumn, AddressOf ColumnResized
            End If
            m_Grid = grid
            m_Data = data
            Bind(grid, data)
            SetGridCol(grid, 75)
            RaiseEvent AfterBinding(Me, EventArgs.Empty)
        End Sub

        Protected MustOverride Sub Bind(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal data As WaterCost.Module.TableBase)

        ''' <summary>
        ''' Gives a grid bound to this helper's kind of table the captions and the kept widths;
        ''' columns the width group has no entry for get width (and are kept from then on).
        ''' </summary>
        Public Sub SetGridCol(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal width As Integer)
            Dim widths As Integer() = GetWidths(grid.Cols.Count, width)
            For i As Integer = 0 To grid.Cols.Count - 1
                If i < m_Columns.Length Then grid.Cols(i).Caption = m_Columns(i)
                If widths IsNot Nothing Then
                    grid.Cols(i).Width = widths(i)
                ElseIf i >= grid.Cols.Fixed Then
                    grid.Cols(i).Width = width
                End If
            Next
        End Sub

        ''' <summary>
        ''' The width array of the key, lengthened to count columns (16 for the fixed column).
        ''' </summary>
        Private Function GetWidths(ByVal count As Integer, ByVal width As Integer) As Integer()
            Dim group As Hashtable = CType(WinUtility.SettingValue("WidthGroup"), Hashtable)
            Dim widths As Integer() = CType(group(m_Key), Integer())
            If widths Is Nothing OrElse widths.Length < count Then
                Dim known As Integer = 0
                If widths IsNot Nothing Then known = widths.Length
                ReDim Preserve widths(count - 1)
                For i As Integer = known To count - 1
                    widths(i) = If(i = 0, 1 << 4, width)
                Next
                group(m_Key) = widths
            End If
            Return widths
        End Function

        Private Sub ColumnResized(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
            Dim widths As Integer() = GetWidths(m_Grid.Cols.Count, 75)
            If widths IsNot Nothing Then widths(e.Col) = m_Grid.Cols(e.Col).Width
        End Sub
    End Class
End Namespace
