' Shows one worksheet of a loaded spreadsheet in a read-only grid, with spreadsheet row names down
' the left and column names as captions. XOpenExcel copies cell values and merged areas into the
' grid, shifted by one row and one column to make room for the fixed headers. GetMergedRange
' answers the grid's merge queries from the stored list of areas. The owner-draw handler reads
' each data cell's spreadsheet style at paint time. The loader and the handler share _excel,
' _cells and _MergeRanges, so XOpenExcel must run before data cells are drawn.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1FlexGrid.Classic
Imports Aspose.Excel
Imports System.Drawing
Public Class C1FlexXGrid
    Inherits C1FlexGrid
    ''' <summary>
    ''' Merged areas in grid coordinates, filled by XOpenExcel and searched in insertion order by
    ''' GetMergedRange.
    ''' </summary>
    Private _MergeRanges As New ArrayList
    Private _excel As Excel
    Private _cells As Cells
    Private _sheet As Worksheet
    ''' <summary>
    ''' One style reused for every custom-drawn cell; its colour, font and alignment are rewritten
    ''' on each draw.
    ''' </summary>
    Private _ownerStyle As CellStyle
    ''' <summary>
    ''' Font currently attached to _ownerStyle, kept so it can be disposed when the next draw
    ''' replaces it.
    ''' </summary>
    Private _ownerFont As Font

    Private Const COL_FIX As Int32 = 1
    Private Const ROW_FIX As Int32 = 1

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads worksheet sheetIndex of e. Redraw stays off during the load and is turned back on in
    ''' Finally, even when an exception is rethrown.
    ''' </summary>
    Public Sub XOpenExcel(ByVal e As Excel, ByVal sheetIndex As Integer)
        _excel = e
        Try
            Me.Redraw = False
            _sheet = _excel.Worksheets(sheetIndex)
            _cells = _sheet.Cells
            Me.Rows.Fixed = 1 'ROW_FIX
            Me.Cols.Fixed = 1 'COL_FIX
            ' MaxRow is the zero-based index of the last used row, so +1 gives the count and +1
            ' more adds the header row; MaxRow 9 gives 11 grid rows.
            Me.Rows.Count = _cells.MaxRow + 1 + 1
            Me.Cols.Count = _cells.MaxColumn + 1 + 1
            CType(Me.Cols(0), RowCol).TextAlign = TextAlignEnum.CenterCenter
            CType(Me.Rows(0), RowCol).TextAlign = TextAlignEnum.CenterCenter
            ' Starts as a copy of the Normal style, so anything the draw handler leaves unset
            ' matches the grid default.
            _ownerStyle = Me.Styles.Add("OwernerStyle", Me.Styles(CellStyleEnum.Normal))
            Dim area As Aspose.Excel.CellArea
            For Each area In _cells.MergedCells
                ' A sheet area spanning rows 0–1 and columns 2–3 becomes grid range rows 1–2,
                ' columns 3–4.
                _MergeRanges.Add(Me.GetCellRange(area.StartRow + 1, area.StartColumn + 1, area.EndRow + 1, area.EndColumn + 1))
            Next

            Dim r, c As Integer
            For r = 1 To Me.Rows.Count - 1
                For c = 1 To Me.Cols.Count - 1
                    ' Grid cell (r, c) maps to sheet cell (r-1, c-1); the column index is passed
                    ' as a Byte, so it must lie in 0–255.
                    Me.Item(r, c) = _cells(r - 1, CType(c - 1, Byte)).Value
                Next
            Next
            Me.Cols(0).Width = 30
            Me.Rows(0).Height = 30
            ' Row and column merging is enabled only when the sheet has at least one merged area.
            Dim blnMerge As Boolean = _MergeRanges.Count > 0
            For r = 1 To Me.Rows.Count - 1
                Me.Item(r, 0) = Aspose.Excel.Cells.RowIndexToName(r - 1)
                CType(Me.Rows(r), RowCol).AllowMerging = blnMerge
            Next
            For c = 1 To Me.Cols.Count - 1
                Me.Cols(c).Caption = Aspose.Excel.Cells.ColumnIndexToName(CType(c - 1, Byte))
                CType(Me.Cols(c), RowCol).AllowMerging = blnMerge
            Next
            Me.AutoSizeCols()
            Me.AutoSizeRows()
            ' With merging on, the grid asks GetMergedRange for each cell's span, so the stored
            ' sheet areas take effect.
            If blnMerge Then Me.AllowMerging = AllowMergingEnum.RestrictAll
            Me.AllowEditing = False
            Me.AllowSorting = AllowSortingEnum.None
            Me.ShowCursor = False
            Me.FocusRect = FocusRectEnum.None
            Me.AllowResizing = AllowResizingEnum.Both


        Catch ex As Exception
            Throw


        Finally
            Me.Redraw = True

        End Try


    End Sub

    ''' <summary>
    ''' Returns the first stored valid range that contains the cell; otherwise it returns the single
    ''' cell itself, so no content-based merging happens.
    ''' </summary>
    Public Overrides Function GetMergedRange(ByVal row As Integer, ByVal col As Integer, ByVal clip As Boolean) As C1.Win.C1FlexGrid.CellRange
        Dim i As Integer
        Dim oRange As C1.Win.C1FlexGrid.CellRange
        For i = 0 To _MergeRanges.Count - 1
            oRange = CType(_MergeRanges(i), C1.Win.C1FlexGrid.CellRange)
            If oRange.Contains(row, col) AndAlso oRange.IsValid Then Return oRange
        Next
        Return MyBase.GetCellRange(row, col)

    End Function
    ''' <summary>
    ''' Header cells are skipped. A cell whose style equals the workbook default also keeps the
    ''' grid's own style.
    ''' </summary>
    Private Sub C1FlexXGrid_OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs) Handles MyBase.OwnerDrawCell
        If e.Row < 1 Then Exit Sub
        If e.Col < 1 Then Exit Sub
        Dim _xStyle As Aspose.Excel.Style = _cells(e.Row - 1, CType(e.Col - 1, Byte)).Style
        If _xStyle.Equals(_excel.DefaultStyle) Then Exit Sub
        _ownerStyle.ForeColor = _xStyle.Font.Color
        Dim _fontStyle As FontStyle
        ' Flags accumulate, so a bold italic font gives Bold Or Italic.
        If _xStyle.Font.IsBold Then _fontStyle = _fontStyle Or FontStyle.Bold
        If _xStyle.Font.IsItalic Then _fontStyle = _fontStyle Or FontStyle.Italic
        If _xStyle.Font.IsStrikeout Then _fontStyle = _fontStyle Or FontStyle.Strikeout
        If _xStyle.Font.Underline <> Aspose.Excel.FontUnderlineType.None Then _fontStyle = _fontStyle Or FontStyle.Underline
        ' _ownerStyle is one style shared by every cell and is overwritten on each draw, so a cell
        ' whose alignment pair is not listed below is given the TextAlign of the Normal style.
        Dim _newFont As New Font(_xStyle.Font.Name, _xStyle.Font.Size, _fontStyle)
        _ownerStyle.Font = _newFont
        ' The previous font is disposed only after the style points at the new one, so only one
        ' owner font is held at a time.
        If Not _ownerFont Is Nothing Then _ownerFont.Dispose()
        _ownerFont = _newFont

        _ownerStyle.TextAlign = Me.Styles(CellStyleEnum.Normal).TextAlign
        ' Sheet alignments map to grid alignments: Right with Top gives RightTop, and Left or
        ' General with General vertical gives LeftCenter.
        Select Case _xStyle.HorizontalAlignment
            Case Aspose.Excel.TextAlignmentType.Center, Aspose.Excel.TextAlignmentType.CenterAcross
                Select Case _xStyle.VerticalAlignment
                    Case Aspose.Excel.TextAlignmentType.Center, Aspose.Excel.TextAlignmentType.General
                        _ownerStyle.TextAlign = TextAlignEnum.CenterCenter
                    Case Aspose.Excel.TextAlignmentType.Bottom
                        _ownerStyle.TextAlign = TextAlignEnum.CenterBottom
                    Case Aspose.Excel.TextAlignmentType.Top
                        _ownerStyle.TextAlign = TextAlignEnum.CenterTop
                End Select
            Case Aspose.Excel.TextAlignmentType.General, Aspose.Excel.TextAlignmentType.Left
                Select Case _xStyle.VerticalAlignment
                    Case Aspose.Excel.TextAlignmentType.Center, Aspose.Excel.TextAlignmentType.General
                        _ownerStyle.TextAlign = TextAlignEnum.LeftCenter
                    Case Aspose.Excel.TextAlignmentType.Bottom
                        _ownerStyle.TextAlign = TextAlignEnum.LeftBottom
                    Case Aspose.Excel.TextAlignmentType.Top
                        _ownerStyle.TextAlign = TextAlignEnum.LeftTop
                End Select
            Case Aspose.Excel.TextAlignmentType.Right
                Select Case _xStyle.VerticalAlignment
                    Case Aspose.Excel.TextAlignmentType.Center, Aspose.Excel.TextAlignmentType.General
                        _ownerStyle.TextAlign = TextAlignEnum.RightCenter
                    Case Aspose.Excel.TextAlignmentType.Bottom
                        _ownerStyle.TextAlign = TextAlignEnum.RightBottom
                    Case Aspose.Excel.TextAlignmentType.Top
                        _ownerStyle.TextAlign = TextAlignEnum.RightTop
                End Select
        End Select
        ' The grid then draws this cell's content using the shared style.
        e.Style = _ownerStyle
    End Sub
End Class
