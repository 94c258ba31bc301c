// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): layout, scrolling, painting, mouse and keyboard.
// Fixed rows/columns (and frozen columns) stay in place; the rest scrolls by whole rows and columns.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid
    {
        /// <summary>
        /// Layout is cached: when layoutDirty is set, EnsureLayout rebuilds the lists of shown
        /// fixed and scrollable rows and columns, their pixel offsets and the outline state, and
        /// LayoutScrollBars sets the scroll bars from them and clamps topIndex and leftIndex.
        /// RowSpans and ColSpans turn those lists into the pixel spans now on screen, and painting,
        /// hit testing, GetCellRect and the column-edge test all work from these spans. A mouse
        /// press or wheel turn first finishes any open edit. The mouse and key handlers then move
        /// the cursor through SetCursor, flip check boxes, open the editor, resize a column dragged
        /// by its edge in the fixed rows, or sort by a click on a header.
        /// </summary>
        private const int ButtonWidth = 16, CheckSize = 13, TreeButtonSize = 9;
        private static readonly Color GridLineColor = Color.FromArgb(208, 208, 208);

        /// <summary>A displayed row or column: its index, start and size in pixels.</summary>
        private struct Span
        {
            public int Index, Start, Size;
        }

        private readonly List<int> fixedRowList = new List<int>(), scrollRowList = new List<int>();
        private readonly List<int> fixedColList = new List<int>(), scrollColList = new List<int>();
        private int[] rowOffsets = { 0 }, colOffsets = { 0 };
        private int fixedHeight, fixedWidth, topIndex, leftIndex;
        private bool layoutDirty = true, settingBars, verticalShown, horizontalShown, dragSelecting;
        private HScrollBar horizontalBar;
        private VScrollBar verticalBar;
        private int mouseRow = -1, mouseCol = -1, resizeCol = -1, resizeStartX, resizeStartWidth, sortCol = -1;
        private bool sortDescending;

        /// <summary>The row under the mouse, or -1.</summary>
        public int MouseRow => mouseRow;

        /// <summary>The column under the mouse, or -1.</summary>
        public int MouseCol => mouseCol;

        /// <summary>The first scrollable row shown below the fixed rows.</summary>
        public int TopRow
        {
            get
            {
                EnsureLayout();
                return topIndex < scrollRowList.Count ? scrollRowList[topIndex] : -1;
            }
            set
            {
                EnsureLayout();
                int position = scrollRowList.BinarySearch(value);
                topIndex = position < 0 ? ~position : position;
                LayoutScrollBars();
                Repaint();
            }
        }

        /// <summary>The cell's rectangle in client coordinates.</summary>
        public Rectangle GetCellRect(int row, int col)
        {
            EnsureLayout();
            Rectangle area = DataArea;
            Span rowSpan = FindSpan(RowSpans(), row) ?? new Span { Index = row, Size = rows[row].Height,
                Start = Offset(row, rows.Fixed, fixedRowList, scrollRowList, rowOffsets, topIndex, area.Top + fixedHeight, index => rows[index].Height, area.Top) };
            Span colSpan = FindSpan(ColSpans(), col) ?? new Span { Index = col, Size = cols[col].Width,
                Start = Offset(col, cols.Fixed + cols.Frozen, fixedColList, scrollColList, colOffsets, leftIndex, area.Left + fixedWidth, index => cols[index].Width, area.Left) };
            return new Rectangle(colSpan.Start, rowSpan.Start, colSpan.Size, rowSpan.Size);
        }

        private static Span? FindSpan(List<Span> spans, int index)
        {
            foreach (Span span in spans) if (span.Index == index) return span;
            return null;
        }

        private static int Offset(int index, int fixedCount, List<int> fixedList, List<int> scrollList, int[] offsets, int first, int scrollOrigin,
                                  Func<int, int> size, int origin)
        {
            if (index < fixedCount)
            {
                foreach (int item in fixedList)
                {
                    if (item >= index) break;
                    origin += size(item);
                }
                return origin;
            }
            int position = scrollList.BinarySearch(index);
            if (position < 0) position = ~position;
            return scrollOrigin + offsets[position] - offsets[first];
        }

        #region Layout and scrolling

        private void CreateScrollBars()
        {
            horizontalBar = new HScrollBar { Visible = false, TabStop = false };
            verticalBar = new VScrollBar { Visible = false, TabStop = false };
            horizontalBar.ValueChanged += (sender, e) => OnScrollBar(false);
            verticalBar.ValueChanged += (sender, e) => OnScrollBar(true);
            Controls.Add(horizontalBar);
            Controls.Add(verticalBar);
        }

        private void OnScrollBar(bool vertical)
        {
            if (settingBars) return;
            if (editor != null) FinishEditing();
            if (vertical) topIndex = verticalBar.Value;
            else leftIndex = horizontalBar.Value;
            Invalidate();
        }

        private Rectangle InnerArea
        {
            get
            {
                Rectangle inner = ClientRectangle;
                if (borderStyle != Util.BaseControls.BorderStyleEnum.None) inner.Inflate(-1, -1);
                return inner;
            }
        }

        /// <summary>The part of the control the cells are painted in.</summary>
        private Rectangle DataArea
        {
            get
            {
                Rectangle area = InnerArea;
                if (verticalShown) area.Width -= verticalBar.Width;
                if (horizontalShown) area.Height -= horizontalBar.Height;
                return area;
            }
        }

        /// <summary>Rebuilds the lists of shown rows and columns (and the outline state) after a change.</summary>
        private void EnsureLayout()
        {
            if (!layoutDirty) return;
            layoutDirty = false;
            rows.Renumber();
            cols.Renumber();
            UpdateTreeState();
            fixedRowList.Clear();
            scrollRowList.Clear();
            for (int row = 0; row < rows.Count; row++)
                if (row < rows.Fixed ? rows[row].Visible && rows[row].Height > 0 : rows[row].Shown) (row < rows.Fixed ? fixedRowList : scrollRowList).Add(row);
            fixedColList.Clear();
            scrollColList.Clear();
            for (int col = 0; col < cols.Count; col++)
                if (cols[col].Visible && cols[col].Width > 0) (col < cols.Fixed + cols.Frozen ? fixedColList : scrollColList).Add(col);
            fixedHeight = Sum(fixedRowList, row => rows[row].Height);
            fixedWidth = Sum(fixedColList, col => cols[col].Width);
            rowOffsets = Offsets(scrollRowList, row => rows[row].Height);
            colOffsets = Offsets(scrollColList, col => cols[col].Width);
            LayoutScrollBars();
        }

        /// <summary>Marks the rows under collapsed nodes and gives rows that are not nodes the depth below their node.</summary>
        private void UpdateTreeState()
        {
            int collapsedLevel = -1, nodeLevel = -1;
            for (int index = rows.Fixed; index < rows.Count; index++)
            {
                Row row = rows[index];
                if (row.isNode)
                {
                    if (collapsedLevel >= 0 && row.level <= collapsedLevel) collapsedLevel = -1;
                    row.hiddenByTree = collapsedLevel >= 0;
                    row.treeLevel = nodeLevel = row.level;
                    if (collapsedLevel < 0 && row.collapsed) collapsedLevel = row.level;
                }
                else
                {
                    row.hiddenByTree = collapsedLevel >= 0;
                    row.treeLevel = nodeLevel + 1;
                }
            }
        }

        private static int Sum(List<int> items, Func<int, int> size)
        {
            int total = 0;
            foreach (int item in items) total += size(item);
            return total;
        }

        private static int[] Offsets(List<int> items, Func<int, int> size)
        {
            int[] offsets = new int[items.Count + 1];
            for (int i = 0; i < items.Count; i++) offsets[i + 1] = offsets[i] + size(items[i]);
            return offsets;
        }

        /// <summary>The largest first index that still fills the available space to the end.</summary>
        private static int LastFirst(int[] offsets, int available)
        {
            int count = offsets.Length - 1;
            for (int i = 0; i < count; i++) if (offsets[count] - offsets[i] <= available) return i;
            return Math.Max(0, count - 1);
        }

        private static int PageSize(int[] offsets, int first, int available)
        {
            int page = 0;
            while (first + page < offsets.Length - 1 && offsets[first + page + 1] - offsets[first] <= available) page++;
            return Math.Max(1, page);
        }

        private void LayoutScrollBars()
        {
            Rectangle inner = InnerArea;
            int totalHeight = rowOffsets[rowOffsets.Length - 1], totalWidth = colOffsets[colOffsets.Length - 1];
            bool vertical = false, horizontal = false;
            for (int pass = 0; pass < 2; pass++)
            {
                vertical = fixedHeight + totalHeight > inner.Height - (horizontal ? horizontalBar.Height : 0);
                horizontal = fixedWidth + totalWidth > inner.Width - (vertical ? verticalBar.Width : 0);
            }
            verticalShown = vertical;
            horizontalShown = horizontal;
            Rectangle area = DataArea;
            int lastTop = LastFirst(rowOffsets, area.Height - fixedHeight), lastLeft = LastFirst(colOffsets, area.Width - fixedWidth);
            topIndex = Math.Max(0, Math.Min(topIndex, lastTop));
            leftIndex = Math.Max(0, Math.Min(leftIndex, lastLeft));
            settingBars = true;
            verticalBar.Bounds = new Rectangle(inner.Right - verticalBar.Width, inner.Top, verticalBar.Width, area.Height);
            horizontalBar.Bounds = new Rectangle(inner.Left, inner.Bottom - horizontalBar.Height, area.Width, horizontalBar.Height);
            SetBar(verticalBar, topIndex, lastTop, PageSize(rowOffsets, topIndex, area.Height - fixedHeight));
            SetBar(horizontalBar, leftIndex, lastLeft, PageSize(colOffsets, leftIndex, area.Width - fixedWidth));
            verticalBar.Visible = vertical;
            horizontalBar.Visible = horizontal;
            settingBars = false;
        }

        private static void SetBar(ScrollBar bar, int value, int last, int page)
        {
            bar.Minimum = 0;
            bar.SmallChange = 1;
            bar.LargeChange = page;
            bar.Maximum = last + page - 1;
            bar.Value = value;
        }

        /// <summary>Scrolls so that the cell (or just the row when col is -1) is in view.</summary>
        internal void ShowCell(int row, int col)
        {
            EnsureLayout();
            Rectangle area = DataArea;
            int position = scrollRowList.BinarySearch(row);
            if (row >= rows.Fixed && position >= 0) topIndex = Scrolled(position, topIndex, rowOffsets, area.Height - fixedHeight);
            position = scrollColList.BinarySearch(col);
            if (col >= cols.Fixed + cols.Frozen && position >= 0) leftIndex = Scrolled(position, leftIndex, colOffsets, area.Width - fixedWidth);
            LayoutScrollBars();
            Repaint();
        }

        private static int Scrolled(int position, int first, int[] offsets, int available)
        {
            if (position < first) return position;
            while (first < position && offsets[position + 1] - offsets[first] > available) first++;
            return first;
        }

        private List<Span> RowSpans()
        {
            Rectangle area = DataArea;
            List<Span> spans = new List<Span>();
            int y = area.Top;
            foreach (int row in fixedRowList)
            {
                spans.Add(new Span { Index = row, Start = y, Size = rows[row].Height });
                y += rows[row].Height;
            }
            for (int i = topIndex; i < scrollRowList.Count && y < area.Bottom; i++)
            {
                spans.Add(new Span { Index = scrollRowList[i], Start = y, Size = rows[scrollRowList[i]].Height });
                y += rows[scrollRowList[i]].Height;
            }
            return spans;
        }

        private List<Span> ColSpans()
        {
            Rectangle area = DataArea;
            List<Span> spans = new List<Span>();
            int x = area.Left;
            foreach (int col in fixedColList)
            {
                spans.Add(new Span { Index = col, Start = x, Size = cols[col].Width });
                x += cols[col].Width;
            }
            for (int i = leftIndex; i < scrollColList.Count && x < area.Right; i++)
            {
                spans.Add(new Span { Index = scrollColList[i], Start = x, Size = cols[scrollColList[i]].Width });
                x += cols[scrollColList[i]].Width;
            }
            int lastColumn = scrollColList.Count > 0 ? scrollColList[scrollColList.Count - 1] : fixedColList.Count > 0 ? fixedColList[fixedColList.Count - 1] : -1;
            if (extendLastCol && spans.Count > 0 && spans[spans.Count - 1].Index == lastColumn && x < area.Right)
            {
                Span last = spans[spans.Count - 1];
                last.Size += area.Right - x;
                spans[spans.Count - 1] = last;
            }
            return spans;
        }

        private bool HitTest(Point point, out int row, out int col)
        {
            row = col = -1;
            EnsureLayout();
            if (!DataArea.Contains(point)) return false;
            foreach (Span span in RowSpans()) if (point.Y >= span.Start && point.Y < span.Start + span.Size) row = span.Index;
            foreach (Span span in ColSpans()) if (point.X >= span.Start && point.X < span.Start + span.Size) col = span.Index;
            if (row < 0 || col < 0) row = col = -1;
            return row >= 0;
        }

        /// <summary>The column whose right edge is under the mouse in the fixed rows (for resizing), or -1.</summary>
        private int ColumnEdgeAt(Point point)
        {
            EnsureLayout();
            Rectangle area = DataArea;
            if (point.Y < area.Top || point.Y >= area.Top + fixedHeight) return -1;
            foreach (Span span in ColSpans())
                if (Math.Abs(point.X - (span.Start + span.Size)) <= 2) return span.Index;
            return -1;
        }

        protected override void OnResize(EventArgs e)
        {
            layoutDirty = true;
            base.OnResize(e);
        }

        #endregion

        #region Painting

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout();
            Graphics graphics = e.Graphics;
            using (SolidBrush empty = new SolidBrush(styles[CellStyleEnum.EmptyArea].BackColor)) graphics.FillRectangle(empty, ClientRectangle);
            if (borderStyle != Util.BaseControls.BorderStyleEnum.None)
                ControlPaint.DrawBorder(graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            Rectangle area = DataArea;
            if (verticalShown && horizontalShown)
                graphics.FillRectangle(SystemBrushes.Control, area.Right, area.Bottom, verticalBar.Width, horizontalBar.Height);
            graphics.SetClip(area);
            List<Span> rowSpans = RowSpans(), colSpans = ColSpans();
            foreach (Span rowSpan in rowSpans)
            {
                foreach (Span colSpan in colSpans)
                {
                    Rectangle cell = new Rectangle(colSpan.Start, rowSpan.Start, colSpan.Size, rowSpan.Size);
                    if (cell.IntersectsWith(e.ClipRectangle)) DrawCell(graphics, rowSpan.Index, colSpan.Index, cell);
                }
            }
            Span? cursorRowSpan = FindSpan(rowSpans, cursorRow), cursorColSpan = FindSpan(colSpans, cursorCol);
            if (focusRect != FocusRectEnum.None && Focused && editor == null && cursorRowSpan.HasValue && cursorColSpan.HasValue)
                ControlPaint.DrawFocusRectangle(graphics, new Rectangle(cursorColSpan.Value.Start + 1, cursorRowSpan.Value.Start + 1,
                                                                        cursorColSpan.Value.Size - 3, cursorRowSpan.Value.Size - 3));
            graphics.ResetClip();
            base.OnPaint(e);
        }

        private void DrawCell(Graphics graphics, int row, int col, Rectangle bounds)
        {
            CellStyle style = ResolveStyle(row, col);
            string text = DisplayText(row, col, style);
            Image image = CellAt(row, col, false)?.Image;
            if (drawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                OwnerDrawCellEventArgs e = new OwnerDrawCellEventArgs(this, graphics, row, col, bounds, text, image);
                OwnerDrawCell(this, e);
                if (e.Handled) return;
                text = e.Text ?? "";
                image = e.Image;
                style = EffectiveStyle(e);
            }
            PaintCell(graphics, row, col, bounds, text, image, style, DrawCellFlags.All);
        }

        /// <summary>Paints background, border and content (tree button, check box, cell button, image, text).</summary>
        internal void PaintCell(Graphics graphics, int row, int col, Rectangle bounds, string text, Image image, CellStyle style, DrawCellFlags flags)
        {
            bool isFixed = row < rows.Fixed || col < cols.Fixed;
            if ((flags & DrawCellFlags.Background) != 0)
                using (SolidBrush brush = new SolidBrush(style.BackColor)) graphics.FillRectangle(brush, bounds);
            if ((flags & DrawCellFlags.Border) != 0)
            {
                using (Pen pen = new Pen(isFixed ? SystemColors.ControlDark : GridLineColor))
                {
                    graphics.DrawLine(pen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
                    graphics.DrawLine(pen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1);
                }
            }
            if ((flags & DrawCellFlags.Content) == 0) return;
            Rectangle content = Rectangle.FromLTRB(bounds.Left + 2, bounds.Top, bounds.Right - 3, bounds.Bottom - 1);
            Row rowItem = rows[row];
            if (col == tree.Column && row >= rows.Fixed)
            {
                int x = content.Left + rowItem.Node.Level * tree.Indent;
                if (rowItem.isNode && rowItem.Node.SubtreeEnd() > row + 1) DrawTreeButton(graphics, TreeButtonRect(x, bounds), rowItem.collapsed);
                content = Rectangle.FromLTRB(Math.Min(x + tree.Indent, content.Right), content.Top, content.Right, content.Bottom);
            }
            if (isFixed && showCursor && col == 0 && row == cursorRow)
            {
                int middle = bounds.Top + bounds.Height / 2;
                graphics.FillPolygon(Brushes.Black, new[] { new Point(content.Left, middle - 4), new Point(content.Left + 4, middle), new Point(content.Left, middle + 4) });
            }
            if (!isFixed && row == cursorRow && col == cursorCol && HasCellButton(row, col, style))
            {
                DrawCellButton(graphics, CellButtonRect(bounds), HasEllipsis(style.ComboList));
                content.Width -= ButtonWidth;
            }
            CheckEnum check = isFixed ? CheckEnum.None : GetCellCheck(row, col);
            bool boolean = !isFixed && IsBoolean(style.DataType);
            if (check != CheckEnum.None)
            {
                ControlPaint.DrawCheckBox(graphics, CheckRect(content, boolean ? style.TextAlign : TextAlignEnum.LeftCenter),
                                          ButtonState.Flat | (check == CheckEnum.Checked ? ButtonState.Checked : ButtonState.Normal));
                if (boolean) return;
                content = Rectangle.FromLTRB(content.Left + CheckSize + 3, content.Top, content.Right, content.Bottom);
            }
            if (image != null)
            {
                int y = content.Top + (content.Height - image.Height) / 2;
                switch (style.ImageAlign)
                {
                    case ImageAlignEnum.RightCenter:
                        graphics.DrawImage(image, content.Right - image.Width, y, image.Width, image.Height);
                        content.Width -= image.Width + 2;
                        break;
                    case ImageAlignEnum.CenterCenter:
                        graphics.DrawImage(image, content.Left + (content.Width - image.Width) / 2, y, image.Width, image.Height);
                        break;
                    default:
                        graphics.DrawImage(image, content.Left, y, image.Width, image.Height);
                        content = Rectangle.FromLTRB(content.Left + image.Width + 2, content.Top, content.Right, content.Bottom);
                        break;
                }
            }
            if (string.IsNullOrEmpty(text) || content.Width <= 0) return;
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            using (SolidBrush brush = new SolidBrush(style.ForeColor))
            {
                string align = style.TextAlign.ToString();
                format.Alignment = align.StartsWith("Left") ? StringAlignment.Near : align.StartsWith("Center") ? StringAlignment.Center :
                                   align.StartsWith("Right") || IsNumber(GetData(row, col)) ? StringAlignment.Far : StringAlignment.Near;
                format.LineAlignment = align.EndsWith("Top") ? StringAlignment.Near : align.EndsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
                format.Trimming = StringTrimming.EllipsisCharacter;
                graphics.DrawString(text, style.Font, brush, content, format);
            }
        }

        private Rectangle TreeButtonRect(int x, Rectangle bounds)
            => new Rectangle(x + (tree.Indent - TreeButtonSize) / 2, bounds.Top + (bounds.Height - TreeButtonSize) / 2, TreeButtonSize, TreeButtonSize);

        private static void DrawTreeButton(Graphics graphics, Rectangle box, bool collapsed)
        {
            graphics.FillRectangle(Brushes.White, box);
            graphics.DrawRectangle(SystemPens.ControlDark, box);
            int middleX = box.Left + box.Width / 2, middleY = box.Top + box.Height / 2;
            graphics.DrawLine(Pens.Black, box.Left + 2, middleY, box.Right - 2, middleY);
            if (collapsed) graphics.DrawLine(Pens.Black, middleX, box.Top + 2, middleX, box.Bottom - 2);
        }

        private static Rectangle CheckRect(Rectangle content, TextAlignEnum align)
        {
            string name = align.ToString();
            int x = name.StartsWith("Left") ? content.Left : name.StartsWith("Right") ? content.Right - CheckSize : content.Left + (content.Width - CheckSize) / 2;
            return new Rectangle(x, content.Top + (content.Height - CheckSize) / 2, CheckSize, CheckSize);
        }

        private static Rectangle CellButtonRect(Rectangle bounds)
            => new Rectangle(bounds.Right - ButtonWidth - 1, bounds.Top, ButtonWidth, bounds.Height - 1);

        private void DrawCellButton(Graphics graphics, Rectangle button, bool ellipsis)
        {
            if (!ellipsis)
            {
                ControlPaint.DrawComboButton(graphics, button, ButtonState.Normal);
                return;
            }
            ControlPaint.DrawButton(graphics, button, ButtonState.Normal);
            if (cellButtonImage != null)
                graphics.DrawImage(cellButtonImage, button.Left + (button.Width - cellButtonImage.Width) / 2, button.Top + (button.Height - cellButtonImage.Height) / 2,
                                   cellButtonImage.Width, cellButtonImage.Height);
            else
                for (int i = -1; i <= 1; i++) graphics.FillRectangle(Brushes.Black, button.Left + button.Width / 2 + i * 3 - 1, button.Bottom - 6, 2, 2);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Repaint();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Repaint();
        }

        #endregion

        #region Mouse and keyboard

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!Focused) Focus();
            if (editor != null) FinishEditing();
            if (e.Button != MouseButtons.Left) return;
            int edge = ColumnEdgeAt(e.Location), row, col;
            if (edge >= 0)
            {
                resizeCol = edge;
                resizeStartX = e.X;
                resizeStartWidth = cols[edge].Width;
                Capture = true;
                return;
            }
            if (!HitTest(e.Location, out row, out col)) return;
            if (row < rows.Fixed)
            {
                if (col >= cols.Fixed && AllowSorting != AllowSortingEnum.None) SortByClick(col);
                return;
            }
            bool wasCursor = row == cursorRow && col == cursorCol;
            bool extend = (ModifierKeys & Keys.Shift) != 0 && cursorRow >= 0 && selectionMode != SelectionModeEnum.Cell && selectionMode != SelectionModeEnum.Row;
            if (col < cols.Fixed)
            {
                int keepCol = cursorCol >= cols.Fixed ? cursorCol : FirstDataColumn();
                if (extend) SetCursor(cursorRow, cursorCol, row, keepCol, true, false);
                else SetCursor(row, keepCol, row, keepCol, true, false);
                dragSelecting = true;
                return;
            }
            if (extend) SetCursor(cursorRow, cursorCol, row, col, true, false);
            else SetCursor(row, col, row, col, true, false);
            Rectangle bounds = GetCellRect(row, col);
            Row rowItem = rows[row];
            if (col == tree.Column && rowItem.isNode &&
                Rectangle.Inflate(TreeButtonRect(bounds.Left + 2 + rowItem.level * tree.Indent, bounds), 3, 3).Contains(e.Location))
            {
                rowItem.Node.Expanded = !rowItem.Node.Expanded;
                return;
            }
            CellStyle style = ResolveStyle(row, col);
            if (IsCheckCell(row, col))
            {
                Rectangle content = Rectangle.FromLTRB(bounds.Left + 2, bounds.Top, bounds.Right - 3, bounds.Bottom - 1);
                bool boolean = IsBoolean(style.DataType);
                if (Rectangle.Inflate(CheckRect(content, boolean ? style.TextAlign : TextAlignEnum.LeftCenter), 2, 2).Contains(e.Location)) ToggleCheck(row, col);
                return;
            }
            if (wasCursor && HasCellButton(row, col, style) && CellButtonRect(bounds).Contains(e.Location))
            {
                CellButtonClicked(row, col);
                return;
            }
            dragSelecting = true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            int row, col;
            HitTest(e.Location, out row, out col);
            if (row != mouseRow || col != mouseCol)
            {
                mouseRow = row;
                mouseCol = col;
                if (drawMode == DrawModeEnum.OwnerDraw) Repaint();
            }
            if (resizeCol >= 0)
            {
                cols[resizeCol].Width = Math.Max(1, resizeStartWidth + e.X - resizeStartX);
                return;
            }
            Cursor = ColumnEdgeAt(e.Location) >= 0 ? Cursors.VSplit : Cursors.Default;
            bool rangeMode = selectionMode == SelectionModeEnum.Default || selectionMode == SelectionModeEnum.CellRange || selectionMode == SelectionModeEnum.RowRange;
            if (dragSelecting && e.Button == MouseButtons.Left && rangeMode && row >= rows.Fixed && cursorRow >= 0)
                SetCursor(cursorRow, cursorCol, row, col >= cols.Fixed ? col : selectionCol, true, false);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            dragSelecting = false;
            if (resizeCol < 0) return;
            int col = resizeCol;
            resizeCol = -1;
            Capture = false;
            AfterResizeColumn?.Invoke(this, new RowColEventArgs(-1, col));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (mouseRow < 0 && mouseCol < 0) return;
            mouseRow = mouseCol = -1;
            if (drawMode == DrawModeEnum.OwnerDraw) Repaint();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (editor != null) FinishEditing();
            topIndex = Math.Max(0, topIndex - e.Delta / 120 * 3);
            LayoutScrollBars();
            HitTest(e.Location, out mouseRow, out mouseCol);
            Invalidate();
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (IsDisposed || editor != null || mouseRow != cursorRow || mouseCol != cursorCol || cursorRow < 0) return;
            Rectangle bounds = GetCellRect(cursorRow, cursorCol);
            Point point = PointToClient(MousePosition);
            if (cursorCol == tree.Column && rows[cursorRow].isNode && point.X < bounds.Left + (rows[cursorRow].level + 1) * tree.Indent) return;
            StartEditing(cursorRow, cursorCol);
        }

        private void SortByClick(int col)
        {
            sortDescending = sortCol == col && !sortDescending;
            sortCol = col;
            SortFlags order = sortDescending ? SortFlags.Descending : SortFlags.Ascending;
            Sort(order, col);
            AfterSort?.Invoke(this, new SortColEventArgs(col, order));
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Left:
                case Keys.Right:
                case Keys.PageUp:
                case Keys.PageDown:
                case Keys.Home:
                case Keys.End:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        /// <summary>Typed characters start editing; they are no menu mnemonics of the form.</summary>
        protected override bool IsInputChar(char charCode) => true;

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || editor != null) return;
            EnsureLayout();
            bool extend = e.Shift && selectionMode != SelectionModeEnum.Cell && selectionMode != SelectionModeEnum.Row;
            int row = extend ? selectionRow : cursorRow, col = extend ? selectionCol : cursorCol;
            int page = PageSize(rowOffsets, topIndex, DataArea.Height - fixedHeight);
            switch (e.KeyCode)
            {
                case Keys.Up: row = StepRow(row, -1); break;
                case Keys.Down: row = StepRow(row, 1); break;
                case Keys.PageUp: row = StepRow(row, -page); break;
                case Keys.PageDown: row = StepRow(row, page); break;
                case Keys.Left: col = StepCol(col, -1); break;
                case Keys.Right: col = StepCol(col, 1); break;
                case Keys.Home:
                    if (e.Control) row = StepRow(row, -rows.Count);
                    col = StepCol(col, -cols.Count);
                    break;
                case Keys.End:
                    if (e.Control) row = StepRow(row, rows.Count);
                    col = StepCol(col, cols.Count);
                    break;
                case Keys.F2:
                    if (cursorRow >= 0) StartEditing(cursorRow, cursorCol);
                    e.Handled = true;
                    return;
                case Keys.Space:
                    if (cursorRow < 0 || cursorCol < 0 || !IsCheckCell(cursorRow, cursorCol)) return;
                    ToggleCheck(cursorRow, cursorCol);
                    e.Handled = e.SuppressKeyPress = true;
                    return;
                default:
                    return;
            }
            e.Handled = true;
            if (row < 0) return;
            if (extend) SetCursor(cursorRow, cursorCol, row, col, true, false);
            else SetCursor(row, col, row, col, true, false);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || editor != null || char.IsControl(e.KeyChar) || cursorRow < 0 || cursorCol < 0) return;
            if (StartEditing(cursorRow, cursorCol, e.KeyChar)) e.Handled = true;
        }

        private int StepRow(int row, int delta)
        {
            if (scrollRowList.Count == 0) return -1;
            int position = scrollRowList.BinarySearch(row);
            if (position < 0) position = delta > 0 ? ~position - 1 : ~position;
            return scrollRowList[Math.Max(0, Math.Min(scrollRowList.Count - 1, position + delta))];
        }

        private int StepCol(int col, int delta)
        {
            List<int> columns = new List<int>();
            foreach (int item in fixedColList) if (item >= cols.Fixed) columns.Add(item);
            columns.AddRange(scrollColList);
            if (columns.Count == 0) return col;
            int position = columns.IndexOf(col);
            if (position < 0) position = 0;
            return columns[Math.Max(0, Math.Min(columns.Count - 1, position + delta))];
        }

        #endregion
    }
}
