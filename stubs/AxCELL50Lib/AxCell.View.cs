// Stand-in for the Cell report ActiveX (AxCELL50Lib.AxCell): drawing and mouse and keyboard handling. The
// control paints the current sheet itself (headers, grid, merged cells, borders, page breaks, frozen rows and
// columns) with scroll bars and sheet tabs, selects with the mouse and the arrow keys, edits a cell in place
// (double click, F2 or typing) and raises MenuStart on a right click.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;

namespace AxCELL50Lib
{
    public partial class AxCell
    {
        const int RowHeaderWidth = 44, ColumnHeaderHeight = 20, ArrowWidth = 16, DefaultFontSize = 10;

        /// <summary>A row or column on screen: its index, where it starts and its size in pixels.</summary>
        struct Span
        {
            public int Index, Start, Size;
            public int End => Start + Size;
        }

        enum Area { None, Cell, RowHeader, ColumnHeader, Corner, Tabs, Arrows }
        enum Drag { None, Cells, Rows, Columns }

        readonly VScrollBar verticalBar = new VScrollBar();
        readonly HScrollBar horizontalBar = new HScrollBar();
        readonly TextBox editor = new TextBox { Visible = false, Multiline = true, BorderStyle = BorderStyle.FixedSingle };
        readonly ContextMenuStrip popMenu = new ContextMenuStrip();
        readonly Dictionary<int, Font> fonts = new Dictionary<int, Font>();
        readonly List<Span> frozenRows = new List<Span>(), scrolledRows = new List<Span>(), frozenColumns = new List<Span>(), scrolledColumns = new List<Span>();
        readonly Pen gridPen = new Pen(Color.FromArgb(218, 220, 224)), breakPen = new Pen(Color.RoyalBlue) { DashStyle = DashStyle.Dash };
        readonly SolidBrush selectionBrush = new SolidBrush(Color.FromArgb(48, 30, 90, 200)), headerBrush = new SolidBrush(Color.FromArgb(200, 214, 238));
        int currentColumn = 1, currentRow = 1, extentColumn = 1, extentRow = 1, topRow = 1, leftColumn = 1, firstTab;
        Drag dragging;
        bool updatingBars;

        public AxCell()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer
                     | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            verticalBar.ValueChanged += (sender, e) => Scrolled(ref topRow, verticalBar.Value);
            horizontalBar.ValueChanged += (sender, e) => Scrolled(ref leftColumn, horizontalBar.Value);
            editor.KeyDown += EditorKeyDown;
            editor.LostFocus += (sender, e) => CommitEdit();
            Controls.Add(verticalBar);
            Controls.Add(horizontalBar);
            Controls.Add(editor);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                foreach (var font in fonts.Values) font.Dispose();
                fonts.Clear();
                popMenu.Dispose();
                gridPen.Dispose();
                breakPen.Dispose();
                selectionBrush.Dispose();
                headerBrush.Dispose();
            }
            base.Dispose(disposing);
        }

        void Scrolled(ref int first, int value)
        {
            if (updatingBars) return;
            CommitEdit();
            editor.Visible = false;
            first = value;
            Invalidate();
        }

        static int BarWidth => SystemInformation.VerticalScrollBarWidth;
        static int BarHeight => SystemInformation.HorizontalScrollBarHeight;

        Rectangle CellArea => new Rectangle(RowHeaderWidth, ColumnHeaderHeight, Math.Max(0, ClientSize.Width - RowHeaderWidth - BarWidth),
                                            Math.Max(0, ClientSize.Height - ColumnHeaderHeight - BarHeight));

        Rectangle TabStrip => new Rectangle(0, ClientSize.Height - BarHeight, (ClientSize.Width - BarWidth) * 3 / 5, BarHeight);

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            var strip = TabStrip;
            verticalBar.SetBounds(ClientSize.Width - BarWidth, 0, BarWidth, Math.Max(0, ClientSize.Height - BarHeight));
            horizontalBar.SetBounds(strip.Right, strip.Top, Math.Max(0, ClientSize.Width - BarWidth - strip.Right), BarHeight);
        }

        CellRange Selection
        {
            get
            {
                ClampSelection();
                return Current.Expand(new CellRange(currentColumn, currentRow, extentColumn, extentRow));
            }
        }

        void ClampSelection()
        {
            int lastColumn = Math.Max(1, Current.ColumnCount - 1), lastRow = Math.Max(1, Current.RowCount - 1);
            currentColumn = Math.Max(1, Math.Min(currentColumn, lastColumn));
            extentColumn = Math.Max(1, Math.Min(extentColumn, lastColumn));
            currentRow = Math.Max(1, Math.Min(currentRow, lastRow));
            extentRow = Math.Max(1, Math.Min(extentRow, lastRow));
        }

        /// <summary>Back to the first cell, scrolled to the top, after the sheet or workbook changed.</summary>
        void ResetView()
        {
            editor.Visible = false;
            currentColumn = currentRow = extentColumn = extentRow = topRow = leftColumn = 1;
            ShowCurrentTab();
            Invalidate();
        }

        Font FontFor(int size)
        {
            if (size <= 0) size = DefaultFontSize;
            Font font;
            if (!fonts.TryGetValue(size, out font)) fonts[size] = font = new Font(Font.FontFamily, size);
            return font;
        }

        // Layout of rows and columns

        static int FirstScrolled(int fixedFirst, int fixedLast) => fixedLast >= fixedFirst ? fixedLast + 1 : 1;

        void PlaceAll()
        {
            var sheet = Current;
            var area = CellArea;
            PlaceLines(sheet.Rows, sheet.FixedRowFirst, sheet.FixedRowLast, topRow, area.Top, area.Bottom, frozenRows, scrolledRows);
            PlaceLines(sheet.Columns, sheet.FixedColumnFirst, sheet.FixedColumnLast, leftColumn, area.Left, area.Right, frozenColumns, scrolledColumns);
        }

        /// <summary>The frozen lines, then the scrolled lines from <paramref name="first"/> that start before <paramref name="limit"/>.</summary>
        static void PlaceLines(List<Line> lines, int fixedFirst, int fixedLast, int first, int start, int limit, List<Span> frozen, List<Span> scrolled)
        {
            frozen.Clear();
            scrolled.Clear();
            int position = start;
            for (int index = Math.Max(1, fixedFirst); index <= fixedLast && index < lines.Count && position < limit; index++) Place(frozen, lines, index, ref position);
            for (int index = Math.Max(first, FirstScrolled(fixedFirst, fixedLast)); index < lines.Count && position < limit; index++)
                Place(scrolled, lines, index, ref position);
        }

        static void Place(List<Span> spans, List<Line> lines, int index, ref int position)
        {
            int size = lines[index].Extent;
            if (size == 0) return;
            spans.Add(new Span { Index = index, Start = position, Size = size });
            position += size;
        }

        /// <summary>Where line <paramref name="index"/> starts, measured from the first span (it may lie off screen).</summary>
        static int Position(List<Span> spans, List<Line> lines, int index)
        {
            int position = spans[0].Start;
            for (int line = spans[0].Index; line < index; line++) position += lines[line].Extent;
            for (int line = index; line < spans[0].Index; line++) position -= lines[line].Extent;
            return position;
        }

        Rectangle RangeBounds(List<Span> rows, List<Span> columns, CellRange range) =>
            Rectangle.FromLTRB(Position(columns, Current.Columns, range.Column1), Position(rows, Current.Rows, range.Row1),
                               Position(columns, Current.Columns, range.Column2 + 1), Position(rows, Current.Rows, range.Row2 + 1));

        static bool Covers(List<Span> spans, int first, int last) => spans.Count > 0 && first <= spans[spans.Count - 1].Index && last >= spans[0].Index;

        /// <summary>Sets the scroll bars for the sheet and keeps the first scrolled row and column in range.</summary>
        void UpdateBars()
        {
            var sheet = Current;
            var area = CellArea;
            updatingBars = true;
            Fit(verticalBar, sheet.Rows, sheet.FixedRowFirst, sheet.FixedRowLast, ref topRow, area.Height);
            Fit(horizontalBar, sheet.Columns, sheet.FixedColumnFirst, sheet.FixedColumnLast, ref leftColumn, area.Width);
            updatingBars = false;
        }

        static void Fit(ScrollBar bar, List<Line> lines, int fixedFirst, int fixedLast, ref int first, int room)
        {
            for (int index = Math.Max(1, fixedFirst); index <= fixedLast && index < lines.Count; index++) room -= lines[index].Extent;
            int minimum = FirstScrolled(fixedFirst, fixedLast), last = Math.Max(minimum, lines.Count - 1), page = 0;
            first = Math.Max(minimum, Math.Min(first, last));
            for (int index = first; index < lines.Count && (room -= lines[index].Extent) >= 0; index++) page++;
            page = Math.Max(1, page);
            bar.Minimum = minimum;
            bar.Maximum = last + page - 1;
            bar.LargeChange = page;
            bar.SmallChange = 1;
            bar.Value = first;
        }

        /// <summary>Scrolls so the cell shows, unless it is frozen.</summary>
        void EnsureVisible(int column, int row)
        {
            var sheet = Current;
            var area = CellArea;
            topRow = Reveal(sheet.Rows, sheet.FixedRowFirst, sheet.FixedRowLast, topRow, row, area.Height);
            leftColumn = Reveal(sheet.Columns, sheet.FixedColumnFirst, sheet.FixedColumnLast, leftColumn, column, area.Width);
            Invalidate();
        }

        static int Reveal(List<Line> lines, int fixedFirst, int fixedLast, int first, int index, int room)
        {
            if (index < FirstScrolled(fixedFirst, fixedLast) || index >= lines.Count) return first;
            for (int line = Math.Max(1, fixedFirst); line <= fixedLast && line < lines.Count; line++) room -= lines[line].Extent;
            if (index < first) return index;
            while (first < index)
            {
                int total = 0;
                for (int line = first; line <= index; line++) total += lines[line].Extent;
                if (total <= room) break;
                first++;
            }
            return first;
        }

        // Painting

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var graphics = e.Graphics;
            var sheet = Current;
            var selection = Selection;
            UpdateBars();
            PlaceAll();
            graphics.FillRectangle(SystemBrushes.AppWorkspace, ClientRectangle);
            DrawPart(graphics, sheet, scrolledRows, scrolledColumns, selection);
            DrawPart(graphics, sheet, scrolledRows, frozenColumns, selection);
            DrawPart(graphics, sheet, frozenRows, scrolledColumns, selection);
            DrawPart(graphics, sheet, frozenRows, frozenColumns, selection);
            DrawHeaders(graphics, selection);
            DrawTabs(graphics);
        }

        /// <summary>Draws the cells where one list of rows meets one list of columns.</summary>
        void DrawPart(Graphics graphics, Sheet sheet, List<Span> rows, List<Span> columns, CellRange selection)
        {
            if (rows.Count == 0 || columns.Count == 0) return;
            var visible = new CellRange(columns[0].Index, rows[0].Index, columns[columns.Count - 1].Index, rows[rows.Count - 1].Index);
            var part = Rectangle.FromLTRB(columns[0].Start, rows[0].Start, columns[columns.Count - 1].End, rows[rows.Count - 1].End);
            var merges = sheet.Merges.FindAll(merge => merge.Intersects(visible));
            graphics.SetClip(Rectangle.Intersect(part, CellArea));
            graphics.FillRectangle(Brushes.White, part);
            foreach (var row in rows)
                foreach (var column in columns)
                {
                    if (merges.Exists(merge => merge.Contains(column.Index, row.Index))) continue;
                    var bounds = new Rectangle(column.Start, row.Start, column.Size, row.Size);
                    DrawText(graphics, sheet.Get(column.Index, row.Index), bounds);
                    graphics.DrawLine(gridPen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
                    graphics.DrawLine(gridPen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1);
                }
            foreach (var merge in merges)
            {
                var bounds = RangeBounds(rows, columns, merge);
                DrawText(graphics, sheet.Get(merge.Column1, merge.Row1), bounds);
                graphics.DrawRectangle(gridPen, bounds.Left - 1, bounds.Top - 1, bounds.Width, bounds.Height);
            }
            // Borders: a line drawn on either side of an edge shows, except inside a merged range.
            graphics.SetClip(Rectangle.Intersect(Rectangle.FromLTRB(part.Left - 1, part.Top - 1, part.Right, part.Bottom), CellArea));
            foreach (var row in rows)
                foreach (var column in columns)
                {
                    var edges = Edges.None;
                    edges |= Has(sheet.Get(column.Index, row.Index), Edges.All);
                    edges |= Has(sheet.Get(column.Index - 1, row.Index), Edges.Right) != 0 ? Edges.Left : Edges.None;
                    edges |= Has(sheet.Get(column.Index + 1, row.Index), Edges.Left) != 0 ? Edges.Right : Edges.None;
                    edges |= Has(sheet.Get(column.Index, row.Index - 1), Edges.Bottom) != 0 ? Edges.Top : Edges.None;
                    edges |= Has(sheet.Get(column.Index, row.Index + 1), Edges.Top) != 0 ? Edges.Bottom : Edges.None;
                    var merge = merges.Find(range => range.Contains(column.Index, row.Index));
                    if (merge.Column2 > 0)
                    {
                        if (column.Index > merge.Column1) edges &= ~Edges.Left;
                        if (column.Index < merge.Column2) edges &= ~Edges.Right;
                        if (row.Index > merge.Row1) edges &= ~Edges.Top;
                        if (row.Index < merge.Row2) edges &= ~Edges.Bottom;
                    }
                    int left = column.Start - 1, top = row.Start - 1, right = column.End - 1, bottom = row.End - 1;
                    if ((edges & Edges.Left) != 0) graphics.DrawLine(Pens.Black, left, top, left, bottom);
                    if ((edges & Edges.Top) != 0) graphics.DrawLine(Pens.Black, left, top, right, top);
                    if ((edges & Edges.Right) != 0) graphics.DrawLine(Pens.Black, right, top, right, bottom);
                    if ((edges & Edges.Bottom) != 0) graphics.DrawLine(Pens.Black, left, bottom, right, bottom);
                }
            foreach (var row in rows)
                if (sheet.Rows[row.Index].PageBreak) graphics.DrawLine(breakPen, part.Left, row.Start - 1, part.Right, row.Start - 1);
            if (Covers(rows, selection.Row1, selection.Row2) && Covers(columns, selection.Column1, selection.Column2))
            {
                var bounds = RangeBounds(rows, columns, selection);
                graphics.FillRectangle(selectionBrush, bounds);
                using (var pen = new Pen(Color.FromArgb(30, 90, 200), 2))
                    graphics.DrawRectangle(pen, bounds.Left, bounds.Top, bounds.Width - 1, bounds.Height - 1);
            }
            graphics.ResetClip();
        }

        static Edges Has(CellData cell, Edges edges) => cell == null ? Edges.None : cell.Borders & edges;

        void DrawText(Graphics graphics, CellData cell, Rectangle bounds)
        {
            var text = cell?.Display ?? "";
            if (text.Length == 0) return;
            int horizontal = cell.Align & 7, vertical = cell.Align & 56;
            using (var format = new StringFormat())
            {
                format.Alignment = horizontal == 1 ? StringAlignment.Near : horizontal == 2 ? StringAlignment.Far : horizontal == 4 ? StringAlignment.Center
                                 : cell.IsNumber ? StringAlignment.Far : StringAlignment.Near;
                format.LineAlignment = vertical == 8 ? StringAlignment.Near : vertical == 16 ? StringAlignment.Far : StringAlignment.Center;
                if (cell.TextStyle != 2 && text.IndexOf('\n') < 0) format.FormatFlags = StringFormatFlags.NoWrap;
                graphics.DrawString(text, FontFor(cell.FontSize), Brushes.Black, new RectangleF(bounds.X + 2, bounds.Y + 1, bounds.Width - 5, bounds.Height - 2), format);
            }
        }

        void DrawHeaders(Graphics graphics, CellRange selection)
        {
            var area = CellArea;
            graphics.FillRectangle(SystemBrushes.Control, 0, 0, area.Right, ColumnHeaderHeight);
            graphics.FillRectangle(SystemBrushes.Control, 0, 0, RowHeaderWidth, area.Bottom);
            using (var format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
            {
                graphics.SetClip(new Rectangle(area.Left, 0, area.Width, ColumnHeaderHeight));
                foreach (var column in Concat(frozenColumns, scrolledColumns))
                    DrawHeader(graphics, new Rectangle(column.Start, 0, column.Size, ColumnHeaderHeight), CellFile.ColumnName(column.Index),
                               column.Index >= selection.Column1 && column.Index <= selection.Column2, format);
                graphics.SetClip(new Rectangle(0, area.Top, RowHeaderWidth, area.Height));
                foreach (var row in Concat(frozenRows, scrolledRows))
                    DrawHeader(graphics, new Rectangle(0, row.Start, RowHeaderWidth, row.Size), row.Index.ToString(CultureInfo.InvariantCulture),
                               row.Index >= selection.Row1 && row.Index <= selection.Row2, format);
                graphics.ResetClip();
            }
            graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, RowHeaderWidth - 1, ColumnHeaderHeight - 1);
        }

        void DrawHeader(Graphics graphics, Rectangle bounds, string text, bool selected, StringFormat format)
        {
            if (selected) graphics.FillRectangle(headerBrush, bounds);
            graphics.DrawRectangle(SystemPens.ControlDark, bounds.Left - 1, bounds.Top - 1, bounds.Width, bounds.Height);
            graphics.DrawString(text, Font, SystemBrushes.ControlText, bounds, format);
        }

        static IEnumerable<Span> Concat(List<Span> first, List<Span> second)
        {
            foreach (var span in first) yield return span;
            foreach (var span in second) yield return span;
        }

        // Sheet tabs: two arrows that step through the sheets, then a tab for each sheet from firstTab.

        void DrawTabs(Graphics graphics)
        {
            var strip = TabStrip;
            graphics.FillRectangle(SystemBrushes.Control, strip);
            for (int arrow = 0; arrow < 2; arrow++)
            {
                int middle = strip.Left + arrow * ArrowWidth + ArrowWidth / 2, centre = strip.Top + strip.Height / 2, side = arrow == 0 ? 3 : -3;
                var triangle = new[] { new Point(middle - side, centre), new Point(middle + side, centre - 5), new Point(middle + side, centre + 5) };
                graphics.FillPolygon(SystemBrushes.ControlText, triangle);
            }
            int x = strip.Left + 2 * ArrowWidth;
            using (var format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
                for (int index = firstTab; index < book.Sheets.Count && x < strip.Right; index++)
                {
                    var bounds = new Rectangle(x, strip.Top, TabWidth(index), strip.Height - 1);
                    graphics.FillRectangle(index == book.Current ? Brushes.White : SystemBrushes.Control, bounds);
                    graphics.DrawRectangle(SystemPens.ControlDark, bounds);
                    graphics.DrawString(book.Sheets[index].Label, Font, SystemBrushes.ControlText, bounds, format);
                    x = bounds.Right;
                }
        }

        int TabWidth(int index) => TextRenderer.MeasureText(book.Sheets[index].Label, Font).Width + 12;

        int TabAt(int x)
        {
            int start = TabStrip.Left + 2 * ArrowWidth;
            for (int index = firstTab; index < book.Sheets.Count; index++)
            {
                start += TabWidth(index);
                if (x < start) return index;
            }
            return -1;
        }

        void ShowCurrentTab()
        {
            firstTab = Math.Max(0, Math.Min(firstTab, book.Current));
            while (firstTab < book.Current)
            {
                int width = 0;
                for (int index = firstTab; index <= book.Current; index++) width += TabWidth(index);
                if (width <= TabStrip.Width - 2 * ArrowWidth) break;
                firstTab++;
            }
            Invalidate();
        }

        // Mouse and keyboard

        Area HitTest(Point point, out int column, out int row)
        {
            PlaceAll();
            var area = CellArea;
            var strip = TabStrip;
            column = LineAt(frozenColumns, scrolledColumns, point.X);
            row = LineAt(frozenRows, scrolledRows, point.Y);
            if (strip.Contains(point))
            {
                column = TabAt(point.X);
                return point.X < strip.Left + 2 * ArrowWidth ? Area.Arrows : Area.Tabs;
            }
            if (point.X < area.Left && point.Y < area.Top) return Area.Corner;
            if (point.Y < area.Top && point.X < area.Right) return column > 0 ? Area.ColumnHeader : Area.None;
            if (point.X < area.Left && point.Y < area.Bottom) return row > 0 ? Area.RowHeader : Area.None;
            return area.Contains(point) && column > 0 && row > 0 ? Area.Cell : Area.None;
        }

        /// <summary>The line under the position; before the first or after the last, that line.</summary>
        static int LineAt(List<Span> frozen, List<Span> scrolled, int position)
        {
            int last = -1;
            foreach (var span in Concat(frozen, scrolled))
            {
                if (position < span.End) return span.Index;
                last = span.Index;
            }
            return last;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            CommitEdit();
            Focus();
            undoArmed = true;
            int column, row;
            var area = HitTest(e.Location, out column, out row);
            bool right = e.Button == MouseButtons.Right, left = e.Button == MouseButtons.Left;
            var sheet = Current;
            var selection = Selection;
            switch (area)
            {
                case Area.Arrows:
                    if (right) ShowMenu(6, e.Location);
                    else if (left) SetCurSheet(book.Current + (e.X < TabStrip.Left + ArrowWidth ? -1 : 1));
                    return;
                case Area.Tabs:
                    if (column >= 0) SetCurSheet(column);
                    if (right) ShowMenu(5, e.Location);
                    return;
                case Area.Corner:
                    if (left) SelectRange(1, 1, sheet.ColumnCount - 1, sheet.RowCount - 1);
                    return;
                case Area.ColumnHeader:
                    if (left || column < selection.Column1 || column > selection.Column2) SelectRange(column, 1, column, sheet.RowCount - 1);
                    if (left) dragging = Drag.Columns;
                    if (right) ShowMenu(3, e.Location);
                    return;
                case Area.RowHeader:
                    if (left || row < selection.Row1 || row > selection.Row2) SelectRange(1, row, sheet.ColumnCount - 1, row);
                    if (left) dragging = Drag.Rows;
                    if (right) ShowMenu(2, e.Location);
                    return;
                case Area.Cell:
                    if (left && (ModifierKeys & Keys.Shift) != 0) SelectRange(currentColumn, currentRow, column, row);
                    else if (left || !selection.Contains(column, row)) SelectRange(column, row, column, row);
                    if (left) dragging = Drag.Cells;
                    if (right) ShowMenu(1, e.Location);
                    return;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (dragging == Drag.None || e.Button != MouseButtons.Left) return;
            int column, row;
            HitTest(e.Location, out column, out row);
            if (dragging != Drag.Rows && column > 0) extentColumn = column;
            if (dragging != Drag.Columns && row > 0) extentRow = row;
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            dragging = Drag.None;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            int column, row;
            if (e.Button == MouseButtons.Left && HitTest(e.Location, out column, out row) == Area.Cell) BeginEdit(null);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            CommitEdit();
            topRow -= e.Delta / 40;
            Invalidate();
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.Enter: case Keys.Tab:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            undoArmed = true;
            int page = Math.Max(1, scrolledRows.Count - 1);
            switch (e.KeyCode)
            {
                case Keys.Up: MoveCurrent(0, -1, e.Shift); break;
                case Keys.Down: MoveCurrent(0, 1, e.Shift); break;
                case Keys.Left: MoveCurrent(-1, 0, e.Shift); break;
                case Keys.Right: MoveCurrent(1, 0, e.Shift); break;
                case Keys.PageUp: MoveCurrent(0, -page, e.Shift); break;
                case Keys.PageDown: MoveCurrent(0, page, e.Shift); break;
                case Keys.Home: MoveCurrent(1 - currentColumn, 0, e.Shift); break;
                case Keys.Enter: MoveCurrent(0, 1, false); break;
                case Keys.Tab: MoveCurrent(e.Shift ? -1 : 1, 0, false); break;
                case Keys.F2: BeginEdit(null); break;
                case Keys.Delete: Clear(1); break;
                default: return;
            }
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (char.IsControl(e.KeyChar)) return;
            BeginEdit(e.KeyChar.ToString());
            e.Handled = true;
        }

        /// <summary>Moves the current cell, or with <paramref name="extend"/> the far corner of the selection, over hidden lines and merged blocks.</summary>
        void MoveCurrent(int across, int down, bool extend)
        {
            var sheet = Current;
            ClampSelection();
            int column = extend ? extentColumn : currentColumn, row = extend ? extentRow : currentRow;
            var merge = sheet.MergeAt(column, row);
            if (merge != null && !extend)
            {
                if (across > 0) column = merge.Value.Column2;
                if (down > 0) row = merge.Value.Row2;
            }
            column = StepOver(sheet.Columns, column, across);
            row = StepOver(sheet.Rows, row, down);
            merge = sheet.MergeAt(column, row);
            if (merge != null && !extend)
            {
                column = merge.Value.Column1;
                row = merge.Value.Row1;
            }
            if (extend)
            {
                extentColumn = column;
                extentRow = row;
            }
            else SelectRange(column, row, column, row);
            EnsureVisible(column, row);
        }

        static int StepOver(List<Line> lines, int index, int delta)
        {
            int direction = Math.Sign(delta);
            for (int count = Math.Abs(delta); count > 0; count--)
            {
                int next = index + direction;
                while (next >= 1 && next < lines.Count && lines[next].Hidden) next += direction;
                if (next < 1 || next >= lines.Count) break;
                index = next;
            }
            return index;
        }

        // Editing in place

        void BeginEdit(string text)
        {
            var sheet = Current;
            ClampSelection();
            if (!sheet.Contains(currentColumn, currentRow)) return;
            EnsureVisible(currentColumn, currentRow);
            UpdateBars();
            PlaceAll();
            var range = sheet.MergeAt(currentColumn, currentRow) ?? new CellRange(currentColumn, currentRow, currentColumn, currentRow);
            var rows = frozenRows.Exists(span => span.Index == range.Row1) ? frozenRows : scrolledRows;
            var columns = frozenColumns.Exists(span => span.Index == range.Column1) ? frozenColumns : scrolledColumns;
            if (rows.Count == 0 || columns.Count == 0) return;
            var bounds = Rectangle.Intersect(RangeBounds(rows, columns, range), CellArea);
            if (bounds.Width < 4 || bounds.Height < 4) return;
            editor.Font = FontFor(sheet.Get(currentColumn, currentRow)?.FontSize ?? 0);
            editor.Bounds = bounds;
            editor.Text = text ?? GetCellString(currentColumn, currentRow, book.Current);
            editor.Visible = true;
            editor.Focus();
            editor.SelectionStart = editor.Text.Length;
        }

        /// <summary>Stores the edited text: as a number when it reads as one, otherwise as text.</summary>
        void CommitEdit()
        {
            if (!editor.Visible) return;
            editor.Visible = false;
            undoArmed = true;
            var text = editor.Text;
            double number;
            if (text.Trim().Length > 0 && double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number)
                && !double.IsNaN(number) && !double.IsInfinity(number))
                SetCellDouble(currentColumn, currentRow, book.Current, number);
            else SetCellString(currentColumn, currentRow, book.Current, text);
        }

        void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                CommitEdit();
                Focus();
                MoveCurrent(0, 1, false);
            }
            else if (e.KeyCode == Keys.Escape)
            {
                editor.Visible = false;
                Focus();
            }
            else return;
            e.SuppressKeyPress = true;
            e.Handled = true;
        }
    }
}
