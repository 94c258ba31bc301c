// Stand-in for the Cell report ActiveX (AxCELL50Lib.AxCell): the members the reports and the three report
// editors call. Cells are addressed (column, row, sheet), columns and rows counted from 1 and sheets from 0.
// GetRows and GetCols include the header row and column, so a sheet's last cell is (GetCols - 1,
// GetRows - 1). Calls without a sheet argument act on the current sheet. Files use the text format described
// in CellFile.cs. Print, preview, the editing dialogs and Login change nothing.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace AxCELL50Lib
{
    public partial class AxCell : Control, ISupportInitialize
    {
        const int UndoDepth = 20;
        Workbook book = Workbook.CreateDefault();
        CopiedCells copied;
        bool undoEnabled, undoArmed, buildingMenu;
        readonly List<Workbook> undoList = new List<Workbook>(), redoList = new List<Workbook>();

        /// <summary>Cells taken by CopyRange or CutRange for Paste.</summary>
        sealed class CopiedCells
        {
            public CellData[,] Cells;
            public int[] Heights;
            /// <summary>Merged ranges inside the copied block, relative to its first cell.</summary>
            public List<CellRange> Merges;
        }

        public ContainerControl ContainingControl { get; set; }
        public AxHost.State OcxState { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        public event _DCell2000Events_MenuStartEventHandler MenuStart;
        public event _DCell2000Events_MenuCommandEventHandler MenuCommand;

        /// <summary>The licence call of the real control: nothing is unlocked, and 0 is returned.</summary>
        public int Login(string user, string serial, string key) => 0;

        Sheet Current => book.CurrentSheet;

        // Cells

        public void SetCellString(int column, int row, int sheet, string text)
        {
            var cell = Edit(column, row, sheet);
            if (cell == null) return;
            cell.ClearContent();
            cell.Text = text ?? "";
        }

        public string GetCellString(int column, int row, int sheet) => book.SheetAt(sheet)?.Get(column, row)?.Value ?? "";

        public void SetCellDouble(int column, int row, int sheet, double value)
        {
            var cell = Edit(column, row, sheet);
            if (cell == null) return;
            cell.ClearContent();
            cell.IsNumber = true;
            cell.Number = value;
        }

        public double GetCellDouble(int column, int row, int sheet)
        {
            var cell = book.SheetAt(sheet)?.Get(column, row);
            double number;
            if (cell == null) return 0;
            return cell.IsNumber ? cell.Number : double.TryParse(cell.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out number) ? number : 0;
        }

        /// <summary>Gives the cell a number format with that many decimals.</summary>
        public void SetCellDigital(int column, int row, int sheet, int digits)
        {
            var cell = Edit(column, row, sheet);
            if (cell == null) return;
            cell.Numeric = true;
            cell.Digits = digits;
        }

        public int GetCellDigital(int column, int row, int sheet) => book.SheetAt(sheet)?.Get(column, row)?.Digits ?? 0;

        /// <summary>1 when the cell has a number format, 0 when it is general.</summary>
        public int GetCellNumType(int column, int row, int sheet) => book.SheetAt(sheet)?.Get(column, row)?.Numeric == true ? 1 : 0;

        /// <summary>Alignment flags: 1 left, 2 right, 4 centre, 8 top, 16 bottom, 32 middle (33 is left and middle).</summary>
        public void SetCellAlign(int column, int row, int sheet, int align)
        {
            var cell = Edit(column, row, sheet);
            if (cell != null) cell.Align = align;
        }

        public int GetCellAlign(int column, int row, int sheet) => book.SheetAt(sheet)?.Get(column, row)?.Align ?? 0;

        public void SetCellFontSize(int column, int row, int sheet, int size)
        {
            var cell = Edit(column, row, sheet);
            if (cell != null) cell.FontSize = size == DefaultFontSize ? 0 : size;
        }

        public int GetCellFontSize(int column, int row, int sheet)
        {
            int size = book.SheetAt(sheet)?.Get(column, row)?.FontSize ?? 0;
            return size > 0 ? size : DefaultFontSize;
        }

        /// <summary>Style 2 wraps the text over several lines; other styles keep it on one line.</summary>
        public void SetCellTextStyle(int column, int row, int sheet, int style)
        {
            var cell = Edit(column, row, sheet);
            if (cell != null) cell.TextStyle = style;
        }

        public void SetCellHideZero(int column, int row, int sheet, int hide)
        {
            var cell = Edit(column, row, sheet);
            if (cell != null) cell.HideZero = hide != 0;
        }

        /// <summary>There are no formulas here, so 0.</summary>
        public int IsFormulaCell(int column, int row, int sheet) => 0;

        /// <summary>The cell to change, after keeping an undo step; null outside the sheet.</summary>
        CellData Edit(int column, int row, int sheet)
        {
            var target = book.SheetAt(sheet);
            if (target == null || !target.Contains(column, row)) return null;
            Changed();
            return target.At(column, row);
        }

        // Rows and columns

        public int GetRows(int sheet) => book.SheetAt(sheet)?.RowCount ?? 0;
        public int GetCols(int sheet) => book.SheetAt(sheet)?.ColumnCount ?? 0;

        /// <summary>Row count with the header row, as GetRows returns it.</summary>
        public void SetRows(int count, int sheet) => Structure(sheet, target => target.Resize(target.ColumnCount, count));

        /// <summary>Column count with the header column, as GetCols returns it.</summary>
        public void SetCols(int count, int sheet) => Structure(sheet, target => target.Resize(count, target.RowCount));

        /// <summary>Inserts empty rows before <paramref name="row"/>, formatted like the row above; GetRows appends them at the end.</summary>
        public void InsertRow(int row, int count, int sheet) => Structure(sheet, target => target.InsertRows(row, count, true));
        public void DeleteRow(int row, int count, int sheet) => Structure(sheet, target => target.DeleteRows(row, count));
        /// <summary>Inserts empty columns before <paramref name="column"/>, formatted like the column on the left.</summary>
        public void InsertCol(int column, int count, int sheet) => Structure(sheet, target => target.InsertColumns(column, count, true));
        public void DeleteCol(int column, int count, int sheet) => Structure(sheet, target => target.DeleteColumns(column, count));

        void Structure(int sheet, Action<Sheet> change)
        {
            var target = book.SheetAt(sheet);
            if (target == null) return;
            Changed();
            change(target);
        }

        /// <summary>Both modes take pixels.</summary>
        public void SetRowHeight(int mode, int height, int row, int sheet) => SetSize(book.SheetAt(sheet)?.Rows, row, height);
        public int GetRowHeight(int mode, int row, int sheet) => LineAt(book.SheetAt(sheet)?.Rows, row)?.Size ?? 0;
        public void SetColWidth(int mode, int width, int column, int sheet) => SetSize(book.SheetAt(sheet)?.Columns, column, width);
        public int GetColWidth(int mode, int column, int sheet) => LineAt(book.SheetAt(sheet)?.Columns, column)?.Size ?? 0;

        void SetSize(List<Line> lines, int index, int size)
        {
            var line = LineAt(lines, index);
            if (line == null) return;
            Changed();
            line.Size = Math.Max(0, size);
        }

        /// <summary>A width in pixels that fits the widest text of the column on the current sheet.</summary>
        public int GetColBestWidth(int column)
        {
            var sheet = Current;
            int width = 0;
            for (int row = 1; row < sheet.RowCount; row++)
            {
                var cell = sheet.Get(column, row);
                if (cell == null || cell.Display.Length == 0 || sheet.MergeAt(column, row) != null) continue;
                width = Math.Max(width, TextRenderer.MeasureText(cell.Display, FontFor(cell.FontSize)).Width + 6);
            }
            return width > 0 ? width : Sheet.DefaultColumnWidth;
        }

        /// <summary>A height in pixels that fits the text of the row on the current sheet; 0 when it holds none.</summary>
        public int GetRowBestHeight(int row)
        {
            var sheet = Current;
            int height = 0;
            for (int column = 1; column < sheet.ColumnCount; column++)
            {
                var cell = sheet.Get(column, row);
                if (cell == null || cell.Display.Length == 0 || sheet.MergeAt(column, row) != null) continue;
                var font = FontFor(cell.FontSize);
                var width = new System.Drawing.Size(Math.Max(1, sheet.Columns[column].Size - 5), 0);
                var size = cell.TextStyle == 2 ? TextRenderer.MeasureText(cell.Display, font, width, TextFormatFlags.WordBreak) : TextRenderer.MeasureText(cell.Display, font);
                height = Math.Max(height, size.Height + 4);
            }
            return height;
        }

        static Line LineAt(List<Line> lines, int index) => lines != null && index >= 1 && index < lines.Count ? lines[index] : null;

        public void SetRowHidden(int row1, int row2) => Hide(Current.Rows, row1, row2, true);
        public void SetRowUnhidden(int row1, int row2) => Hide(Current.Rows, row1, row2, false);
        public void SetColHidden(int column1, int column2) => Hide(Current.Columns, column1, column2, true);
        public void SetColUnhidden(int column1, int column2) => Hide(Current.Columns, column1, column2, false);

        void Hide(List<Line> lines, int first, int last, bool hidden)
        {
            Changed();
            for (int index = Math.Max(1, first); index <= last && index < lines.Count; index++) lines[index].Hidden = hidden;
        }

        /// <summary>Flag 1 starts a printed page at the row, 0 removes that.</summary>
        public void SetRowPageBreak(int row, int flag)
        {
            var line = LineAt(Current.Rows, row);
            if (line == null) return;
            Changed();
            line.PageBreak = flag != 0;
        }

        /// <summary>Freezes rows <paramref name="row1"/> to <paramref name="row2"/>; a last row below the first unfreezes.</summary>
        public void SetFixedRow(int row1, int row2)
        {
            Changed();
            Current.FixedRowFirst = row1;
            Current.FixedRowLast = row2;
        }

        public void SetFixedCol(int column1, int column2)
        {
            Changed();
            Current.FixedColumnFirst = column1;
            Current.FixedColumnLast = column2;
        }

        // Ranges of the current sheet

        public void MergeCells(int column1, int row1, int column2, int row2)
        {
            var range = Clip(new CellRange(column1, row1, column2, row2));
            if (range == null) return;
            Changed();
            Current.Merge(range.Value);
        }

        public void UnmergeCells(int column1, int row1, int column2, int row2)
        {
            Changed();
            Current.Unmerge(new CellRange(column1, row1, column2, row2));
        }

        /// <summary>The merged range holding the cell, or the cell itself; returns 1 when it is merged.</summary>
        public int GetMergeRange(int column, int row, ref int column1, ref int row1, ref int column2, ref int row2)
        {
            var range = Current.MergeAt(column, row) ?? new CellRange(column, row, column, row);
            column1 = range.Column1;
            row1 = range.Row1;
            column2 = range.Column2;
            row2 = range.Row2;
            return range.IsSingleCell ? 0 : 1;
        }

        /// <summary>Flag 1 clears the content, 8 the format, 32 both.</summary>
        public void ClearArea(int column1, int row1, int column2, int row2, int sheet, int flag)
        {
            var target = book.SheetAt(sheet);
            if (target != null) ClearRange(target, new CellRange(column1, row1, column2, row2), flag);
        }

        /// <summary>Clears the selection: flag 1 the content, 8 the format, 32 both; other flags find nothing here.</summary>
        public void Clear(int flag) => ClearRange(Current, Selection, flag);

        void ClearRange(Sheet sheet, CellRange range, int flag)
        {
            bool content = (flag & 33) != 0, format = (flag & 40) != 0;
            Changed();
            for (int row = range.Row1; row <= range.Row2; row++)
                for (int column = range.Column1; column <= range.Column2; column++)
                {
                    var cell = sheet.Get(column, row);
                    if (cell != null && content) cell.ClearContent();
                    if (cell != null && format) cell.ClearFormat();
                }
        }

        public void CopyRange(int column1, int row1, int column2, int row2)
        {
            var range = Clip(new CellRange(column1, row1, column2, row2));
            if (range == null) return;
            var block = range.Value;
            var sheet = Current;
            copied = new CopiedCells
            {
                Cells = new CellData[block.Column2 - block.Column1 + 1, block.Row2 - block.Row1 + 1],
                Heights = new int[block.Row2 - block.Row1 + 1],
                Merges = sheet.Merges.FindAll(merge => block.Contains(merge.Column1, merge.Row1) && block.Contains(merge.Column2, merge.Row2))
                                     .ConvertAll(merge => new CellRange(merge.Column1 - block.Column1, merge.Row1 - block.Row1,
                                                                        merge.Column2 - block.Column1, merge.Row2 - block.Row1))
            };
            for (int row = block.Row1; row <= block.Row2; row++)
            {
                copied.Heights[row - block.Row1] = sheet.Rows[row].Size;
                for (int column = block.Column1; column <= block.Column2; column++)
                    copied.Cells[column - block.Column1, row - block.Row1] = sheet.Get(column, row)?.Clone();
            }
        }

        public void CutRange(int column1, int row1, int column2, int row2)
        {
            CopyRange(column1, row1, column2, row2);
            ClearRange(Current, new CellRange(column1, row1, column2, row2), 32);
        }

        /// <summary>Puts the copied cells, their merges and their row heights at the cell; the three options are not used.</summary>
        public void Paste(int column, int row, int option1, int option2, int option3)
        {
            var sheet = Current;
            if (copied == null || !sheet.Contains(column, row)) return;
            Changed();
            int columns = Math.Min(copied.Cells.GetLength(0), sheet.ColumnCount - column), rows = Math.Min(copied.Cells.GetLength(1), sheet.RowCount - row);
            sheet.Unmerge(new CellRange(column, row, column + columns - 1, row + rows - 1));
            for (int offset = 0; offset < rows; offset++)
            {
                sheet.Rows[row + offset].Size = copied.Heights[offset];
                for (int across = 0; across < columns; across++) sheet.Put(column + across, row + offset, copied.Cells[across, offset]?.Clone());
            }
            foreach (var merge in copied.Merges)
                if (merge.Column2 < columns && merge.Row2 < rows)
                    sheet.Merges.Add(new CellRange(merge.Column1 + column, merge.Row1 + row, merge.Column2 + column, merge.Row2 + row));
        }

        /// <summary>Copies the selection's first row down (1), first column right (2), last row up (4) or last column left (8).</summary>
        public void Fill(int mode)
        {
            if (mode != 1 && mode != 2 && mode != 4 && mode != 8) return;
            var sheet = Current;
            var range = Selection;
            Changed();
            for (int row = range.Row1; row <= range.Row2; row++)
                for (int column = range.Column1; column <= range.Column2; column++)
                {
                    int sourceColumn = mode == 2 ? range.Column1 : mode == 8 ? range.Column2 : column;
                    int sourceRow = mode == 1 ? range.Row1 : mode == 4 ? range.Row2 : row;
                    if (sourceColumn != column || sourceRow != row) sheet.Put(column, row, sheet.Get(sourceColumn, sourceRow)?.Clone());
                }
        }

        /// <summary>
        /// Border lines of a block. Type 0 is every edge, 1 the top, 2 the left, 3 the right, 4 the bottom,
        /// 5 the inner vertical and 6 the inner horizontal lines. Style and colour are not kept.
        /// </summary>
        public void DrawGridLine(int column1, int row1, int column2, int row2, int type, int style, int color) => GridLines(column1, row1, column2, row2, type, true);

        public void ClearGridLine(int column1, int row1, int column2, int row2, int type) => GridLines(column1, row1, column2, row2, type, false);

        void GridLines(int column1, int row1, int column2, int row2, int type, bool draw)
        {
            var clipped = Clip(new CellRange(column1, row1, column2, row2));
            if (clipped == null) return;
            var range = clipped.Value;
            var sheet = Current;
            Changed();
            for (int row = range.Row1; row <= range.Row2; row++)
                for (int column = range.Column1; column <= range.Column2; column++)
                {
                    var edges = Edges.None;
                    switch (type)
                    {
                        case 0: edges = Edges.All; break;
                        case 1: if (row == range.Row1) edges = Edges.Top; break;
                        case 2: if (column == range.Column1) edges = Edges.Left; break;
                        case 3: if (column == range.Column2) edges = Edges.Right; break;
                        case 4: if (row == range.Row2) edges = Edges.Bottom; break;
                        case 5: if (column < range.Column2) edges = Edges.Right; break;
                        case 6: if (row < range.Row2) edges = Edges.Bottom; break;
                    }
                    if (edges == Edges.None) continue;
                    if (draw) { sheet.At(column, row).Borders |= edges; continue; }
                    // A line belongs to the cells on both of its sides.
                    RemoveEdge(sheet.Get(column, row), edges);
                    if ((edges & Edges.Left) != 0) RemoveEdge(sheet.Get(column - 1, row), Edges.Right);
                    if ((edges & Edges.Right) != 0) RemoveEdge(sheet.Get(column + 1, row), Edges.Left);
                    if ((edges & Edges.Top) != 0) RemoveEdge(sheet.Get(column, row - 1), Edges.Bottom);
                    if ((edges & Edges.Bottom) != 0) RemoveEdge(sheet.Get(column, row + 1), Edges.Top);
                }
        }

        static void RemoveEdge(CellData cell, Edges edges)
        {
            if (cell != null) cell.Borders &= ~edges;
        }

        /// <summary>The part of the block inside the current sheet, or null.</summary>
        CellRange? Clip(CellRange range)
        {
            var sheet = Current;
            var clipped = new CellRange(Math.Max(1, range.Column1), Math.Max(1, range.Row1),
                                        Math.Min(sheet.ColumnCount - 1, range.Column2), Math.Min(sheet.RowCount - 1, range.Row2));
            return range.Column2 < 1 || range.Row2 < 1 || range.Column1 >= sheet.ColumnCount || range.Row1 >= sheet.RowCount ? (CellRange?)null : clipped;
        }

        // Selection

        public void SelectRange(int column1, int row1, int column2, int row2)
        {
            CommitEdit();
            currentColumn = column1;
            currentRow = row1;
            extentColumn = column2;
            extentRow = row2;
            Invalidate();
        }

        /// <summary>The selected block, widened to the merged ranges it touches.</summary>
        public void GetSelectRange(ref int column1, ref int row1, ref int column2, ref int row2)
        {
            var range = Selection;
            column1 = range.Column1;
            row1 = range.Row1;
            column2 = range.Column2;
            row2 = range.Row2;
        }

        /// <summary>Leaves only the current cell selected.</summary>
        public void ClearSelection()
        {
            extentColumn = currentColumn;
            extentRow = currentRow;
            Invalidate();
        }

        public int GetCurrentCol() { ClampSelection(); return currentColumn; }
        public int GetCurrentRow() { ClampSelection(); return currentRow; }

        /// <summary>Scrolls the row to the top of the scrolled part.</summary>
        public void SetTopRow(int row)
        {
            topRow = row;
            Invalidate();
        }

        public void ReDraw() => Invalidate();

        // Sheets

        public int GetTotalSheets() => book.Sheets.Count;
        public int GetCurSheet() => book.Current;

        public void SetCurSheet(int sheet)
        {
            if (book.SheetAt(sheet) == null || sheet == book.Current) return;
            CommitEdit();
            book.Current = sheet;
            ResetView();
        }

        /// <summary>Inserts empty sheets before <paramref name="index"/>; GetTotalSheets appends them.</summary>
        public void InsertSheet(int index, int count)
        {
            if (count <= 0) return;
            Changed();
            index = Math.Max(0, Math.Min(index, book.Sheets.Count));
            for (int offset = 0; offset < count; offset++) book.Sheets.Insert(index + offset, book.NewSheet());
            if (book.Current >= index) book.Current += count;
            ShowCurrentTab();
        }

        /// <summary>Deletes sheets, always keeping one.</summary>
        public void DeleteSheet(int index, int count)
        {
            count = Math.Min(count, Math.Min(book.Sheets.Count - index, book.Sheets.Count - 1));
            if (index < 0 || count <= 0) return;
            CommitEdit();
            Changed();
            book.Sheets.RemoveRange(index, count);
            if (book.Current >= index + count) book.Current -= count;
            else if (book.Current >= index)
            {
                book.Current = Math.Min(index, book.Sheets.Count - 1);
                ResetView();
            }
            ShowCurrentTab();
        }

        /// <summary>Makes sheet <paramref name="destination"/> a copy of sheet <paramref name="source"/>, keeping its label.</summary>
        public void CopySheet(int destination, int source)
        {
            var target = book.SheetAt(destination);
            var from = book.SheetAt(source);
            if (target == null || from == null || target == from) return;
            Changed();
            var copy = from.Clone();
            copy.Label = target.Label;
            book.Sheets[destination] = copy;
        }

        public string GetSheetLabel(int sheet) => book.SheetAt(sheet)?.Label ?? "";

        public void SetSheetLabel(int sheet, string label)
        {
            var target = book.SheetAt(sheet);
            if (target == null) return;
            Changed();
            target.Label = label ?? "";
        }

        // Printing: the settings are kept, nothing is printed.

        /// <summary>Rows printed at the foot of every page of the current sheet.</summary>
        public void PrintSetBottomTitle(int row1, int row2)
        {
            Changed();
            Current.BottomTitleFirst = row1;
            Current.BottomTitleLast = row2;
        }

        /// <summary>The bottom title rows of the current sheet; 0 and 0 when it has none.</summary>
        public void PrintGetBottomTitle(ref int row1, ref int row2)
        {
            row1 = Current.BottomTitleFirst;
            row2 = Current.BottomTitleLast;
        }

        /// <summary>Pages of a sheet: one, plus one for every row that starts a page.</summary>
        public int PrintGetPages(int sheet)
        {
            var target = book.SheetAt(sheet);
            if (target == null || target.RowCount <= 1) return 0;
            int pages = 1;
            for (int row = 2; row < target.RowCount; row++)
                if (target.Rows[row].PageBreak) pages++;
            return pages;
        }

        public int PrintPageSetup() => 0;
        public int PrintPreview(int mode, int sheet) => 0;

        // Files

        /// <summary>Reads a workbook; 1 when it was read, -1 (and the workbook unchanged) when not.</summary>
        public int OpenFile(string path, string password)
        {
            var loaded = Load(path);
            if (loaded == null) return -1;
            Replace(loaded);
            return 1;
        }

        /// <summary>Writes the workbook; 1 when written, -1 when not.</summary>
        public int SaveFile(string path, int type) => Save(path, CellFile.Write(book.Sheets));

        /// <summary>Writes one sheet as a workbook; an empty path (the save dialog) does nothing.</summary>
        public int SaveSheet(int sheet, string path)
        {
            var target = book.SheetAt(sheet);
            return target == null || string.IsNullOrEmpty(path) ? 0 : Save(path, CellFile.Write(new[] { target }));
        }

        /// <summary>Files are read whole and written whole, so there is nothing to close; the workbook stays.</summary>
        public int closefile() => 1;

        /// <summary>Back to one empty sheet.</summary>
        public void ResetContent() => Replace(Workbook.CreateDefault());

        /// <summary>The workbook as the bytes of its file; returns their count.</summary>
        public int SaveToBuffer(ref object buffer)
        {
            var bytes = new UTF8Encoding(false).GetBytes(CellFile.Write(book.Sheets));
            buffer = bytes;
            return bytes.Length;
        }

        /// <summary>Reads a workbook from bytes written by SaveToBuffer; 1 when read, -1 when not.</summary>
        public int ReadFromBuffer(object buffer)
        {
            var bytes = buffer as byte[];
            if (bytes == null) return -1;
            try
            {
                Replace(CellFile.Read(Encoding.UTF8.GetString(bytes)));
                return 1;
            }
            catch (FormatException)
            {
                return -1;
            }
        }

        /// <summary>Appends sheets <paramref name="firstSheet"/> to <paramref name="lastSheet"/> (-1 for the last) of a file; returns how many, or -1.</summary>
        public int AppendSheetFromFile(string path, int firstSheet, int lastSheet)
        {
            var loaded = Load(path);
            if (loaded == null) return -1;
            firstSheet = Math.Max(0, firstSheet);
            lastSheet = lastSheet < 0 || lastSheet >= loaded.Sheets.Count ? loaded.Sheets.Count - 1 : lastSheet;
            if (lastSheet < firstSheet) return 0;
            Changed();
            book.Sheets.AddRange(loaded.Sheets.GetRange(firstSheet, lastSheet - firstSheet + 1));
            return lastSheet - firstSheet + 1;
        }

        /// <summary>Replaces sheet <paramref name="destination"/> with sheet <paramref name="source"/> of a file, label included.</summary>
        public int CopySheetFromFile(string path, int source, int destination)
        {
            var loaded = Load(path);
            if (loaded?.SheetAt(source) == null || book.SheetAt(destination) == null) return -1;
            CommitEdit();
            Changed();
            book.Sheets[destination] = loaded.Sheets[source];
            if (destination == book.Current) ResetView();
            return 1;
        }

        /// <summary>Writes every sheet to an Excel 2003 XML workbook; 1 when written, -1 when not.</summary>
        public int ExportExcelFile(string path)
        {
            try
            {
                CellFile.ExportSpreadsheet(book, path);
                return 1;
            }
            catch (Exception exception) when (IsFileError(exception) || exception is XmlException)
            {
                return -1;
            }
        }

        /// <summary>Asks for a file name and exports to it; 0 when cancelled.</summary>
        public int ExportExcelDlg()
        {
            using (var dialog = new SaveFileDialog { Filter = "Excel (*.xls)|*.xls|XML (*.xml)|*.xml", DefaultExt = "xls" })
                return dialog.ShowDialog(FindForm()) == DialogResult.OK ? ExportExcelFile(dialog.FileName) : 0;
        }

        static Workbook Load(string path)
        {
            try
            {
                return CellFile.Read(File.ReadAllText(path, Encoding.UTF8));
            }
            catch (Exception exception) when (IsFileError(exception) || exception is FormatException)
            {
                Console.Error.WriteLine("AxCell: " + path + ": " + exception.Message);
                return null;
            }
        }

        static int Save(string path, string text)
        {
            try
            {
                File.WriteAllText(path, text, new UTF8Encoding(false));
                return 1;
            }
            catch (Exception exception) when (IsFileError(exception))
            {
                return -1;
            }
        }

        static bool IsFileError(Exception exception) =>
            exception is IOException || exception is UnauthorizedAccessException || exception is ArgumentException || exception is NotSupportedException;

        void Replace(Workbook loaded)
        {
            editor.Visible = false;
            book = loaded;
            undoList.Clear();
            redoList.Clear();
            undoArmed = false;
            ResetView();
        }

        // Undo: a step is kept for the first change after each mouse or key action in the control.

        public void EnableUndo(int enable)
        {
            undoEnabled = enable != 0;
            if (undoEnabled) return;
            undoList.Clear();
            redoList.Clear();
        }

        public void Undo() => Restore(undoList, redoList);
        public void Redo() => Restore(redoList, undoList);
        public int GetUndoState() => undoList.Count > 0 ? 1 : 0;
        public int GetRedoState() => redoList.Count > 0 ? 1 : 0;

        void Restore(List<Workbook> from, List<Workbook> to)
        {
            if (from.Count == 0) return;
            editor.Visible = false;
            to.Add(book);
            book = from[from.Count - 1];
            from.RemoveAt(from.Count - 1);
            ShowCurrentTab();
            Invalidate();
        }

        /// <summary>Called before every change: keeps an undo step when one is due, and redraws.</summary>
        void Changed()
        {
            if (undoEnabled && undoArmed)
            {
                undoArmed = false;
                undoList.Add(book.Clone());
                if (undoList.Count > UndoDepth) undoList.RemoveAt(0);
                redoList.Clear();
            }
            Invalidate();
        }

        // No formulas, so nothing to calculate.

        public void CalculateAll() { }
        public void CalculateSheet(int sheet) { }

        // The editing dialogs and tools of the real control: they show nothing and change nothing.

        public void FormatPainter() { }
        public void SortStyleSheetDlg() { }
        public void DefineVariableDlg() { }
        public void BlanceDlg() { }
        public void Range3DEasySumDlg() { }
        public void Range3DQueryDlg() { }
        public void Range3DSumDlg() { }
        public void Range3DViewDlg() { }
        public void RangeClassSumDlg() { }
        public void RangeQueryDlg() { }
        public void RangeSortDlg() { }
        public void RangeRotateDlg() { }
        public void Sheet3DQueryDlg() { }
        public void FillBetweenSheet() { }
        public void FillSerialDlg() { }
        public void HyperlinkDlg() { }
        public void InsertSpecialCharDlg() { }
        public void BatchInputFormulaDlg() { }
        public void CellPropertyDlg() { }
        public void FindDialogEx(int mode, string text) { }
        public void ReplaceDialog(string find, string replace) { }
        public void FormulaWizard(int column, int row) { }
        public void AddColCompages(int column1, int column2) { }
        public void AddRowCompages(int row1, int row2) { }
        public void DeleteColCompages(int column1, int column2) { }
        public void DeleteRowCompages(int row1, int row2) { }
        public void RemoveAllCompages() { }

        // Pop-up menu

        /// <summary>Adds an item while MenuStart runs. Empty text is a separator; flag 8 ticks the item.</summary>
        public void AddPopMenu(int id, string text, int flags)
        {
            if (!buildingMenu) return;
            if (string.IsNullOrEmpty(text))
            {
                popMenu.Items.Add(new ToolStripSeparator());
                return;
            }
            var item = new ToolStripMenuItem(text) { Checked = (flags & 8) != 0 };
            item.Click += (sender, e) =>
            {
                undoArmed = true;
                MenuCommand?.Invoke(this, new _DCell2000Events_MenuCommandEvent(id));
            };
            popMenu.Items.Add(item);
        }

        void ShowMenu(int section, System.Drawing.Point location)
        {
            popMenu.Items.Clear();
            buildingMenu = true;
            try
            {
                MenuStart?.Invoke(this, new _DCell2000Events_MenuStartEvent(section));
            }
            finally
            {
                buildingMenu = false;
            }
            if (popMenu.Items.Count > 0) popMenu.Show(this, location);
        }
    }
}
