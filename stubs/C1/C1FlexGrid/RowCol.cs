// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): rows, columns and their collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns share.</summary>
    public abstract class RowCol
    {
        internal C1FlexGrid grid;
        internal int index = -1;
        /// <summary>Style values set directly on the row or column (TextAlign, Format, DataType, ...).</summary>
        internal readonly CellStyle settings = new CellStyle(null, null, null);
        private bool visible = true;
        private CellStyle style;

        public object UserData { get; set; }
        public bool AllowEditing { get; set; } = true;
        /// <summary>A control of the application's own used to edit the cells instead of the built-in editor.</summary>
        public Control Editor { get; set; }

        public TextAlignEnum TextAlign
        {
            get => settings.textAlign ?? TextAlignEnum.GeneralCenter;
            set { settings.textAlign = value; Changed(false); }
        }

        public CellStyle Style { get => style; set { style = value; Changed(false); } }

        public bool Visible { get => visible; set { if (visible != value) { visible = value; Changed(true); } } }

        /// <summary>Position in the grid's collection, or -1 once removed.</summary>
        public int Index
        {
            get
            {
                if (grid == null) return -1;
                Renumber();
                return index;
            }
        }

        internal abstract void Renumber();

        internal void Changed(bool layout)
        {
            if (grid != null) grid.OnStructureChanged(layout);
        }
    }

    /// <summary>A grid row: cell values (or the bound DataRowView), outline node state and row settings.</summary>
    public class Row : RowCol
    {
        internal readonly Dictionary<Column, Cell> cells = new Dictionary<Column, Cell>();
        internal DataRowView dataRowView;
        internal bool isNode, collapsed, hiddenByTree;
        internal int level, treeLevel;
        private int height = -1;
        private Node node;

        public object this[int col] { get => grid.GetData(Index, col); set => grid.SetData(Index, col, value); }

        /// <summary>The bound DataRowView, or Nothing for unbound rows.</summary>
        public object DataSource => dataRowView;

        public bool IsNode { get => isNode; set { if (isNode != value) { isNode = value; Changed(true); } } }

        /// <summary>The outline node of this row (a row that is not a node gets one too, with no children).</summary>
        public Node Node => node ?? (node = new Node(this));

        /// <summary>Row height in pixels; -1 uses Rows.DefaultSize.</summary>
        public int Height { get => height < 0 && grid != null ? grid.Rows.DefaultSize : height; set { height = value; Changed(true); } }

        internal bool Shown => Visible && !hiddenByTree && Height > 0;

        internal override void Renumber() => grid.Rows.Renumber();

        internal Cell GetCell(Column column, bool create)
        {
            Cell cell;
            if (!cells.TryGetValue(column, out cell) && create) cells[column] = cell = new Cell();
            return cell;
        }
    }

    /// <summary>The unbound value and the per-cell settings of one cell.</summary>
    internal class Cell
    {
        internal object Value;
        internal CellStyle Style;
        internal System.Drawing.Image Image;
        internal object UserData;
        internal CheckEnum Check;
    }

    /// <summary>A grid column: caption, width, type, format, editing and display settings.</summary>
    public class Column : RowCol
    {
        internal int boundIndex = -1;
        private string caption = "";
        private int width = -1;

        public string Name { get; set; } = "";

        public string Caption { get => caption; set { caption = value ?? ""; Changed(false); } }

        /// <summary>Column width in pixels; -1 uses the default width.</summary>
        public int Width { get => width < 0 && grid != null ? grid.Cols.DefaultSize : width; set { width = value; Changed(true); } }

        public Type DataType { get => settings.dataType; set { settings.dataType = value; Changed(false); } }

        /// <summary>.NET format string applied to the values (e.g. "0.00", "c").</summary>
        public string Format { get => settings.format ?? ""; set { settings.format = value; Changed(false); } }

        /// <summary>"|a|b" offers a list (editable when it starts with "|"), "..." a button raising CellButtonClick.</summary>
        public string ComboList { get => settings.comboList ?? ""; set { settings.comboList = value; Changed(false); } }

        /// <summary>Stored keys shown as their values; edited by picking a value from a list.</summary>
        public IDictionary DataMap { get; set; }

        public ImageAlignEnum ImageAlign
        {
            get => settings.imageAlign ?? ImageAlignEnum.LeftCenter;
            set { settings.imageAlign = value; Changed(false); }
        }

        /// <summary>Position of the column in the data source: the bound DataColumn, else the position after the fixed columns.</summary>
        public int DataIndex
        {
            get
            {
                if (boundIndex >= 0) return boundIndex;
                int position = Index;
                return position < 0 || grid == null || position < grid.Cols.Fixed ? -1 : position - grid.Cols.Fixed;
            }
        }

        internal override void Renumber() => grid.Cols.Renumber();
    }

    /// <summary>Common list handling of the row and column collections.</summary>
    public abstract class RowColCollection<T> : IEnumerable where T : RowCol
    {
        internal readonly List<T> items = new List<T>();
        internal readonly C1FlexGrid grid;
        private int fixedCount;
        private bool numbered;

        internal RowColCollection(C1FlexGrid grid) { this.grid = grid; }

        public T this[int index] => items[index];

        public int Count
        {
            get => items.Count;
            set
            {
                value = Math.Max(0, value);
                if (value == items.Count) return;
                while (items.Count > value) Detach(items.Count - 1);
                while (items.Count < value) Attach(items.Count, NewItem());
                if (fixedCount > value) fixedCount = value;
                Changed();
            }
        }

        /// <summary>Number of fixed (header) rows or columns at the start.</summary>
        public int Fixed
        {
            get => fixedCount;
            set
            {
                value = Math.Max(0, value);
                // A bound grid keeps its data rows and columns: fixed ones come and go at the front.
                if (grid != null && grid.DataSource != null)
                {
                    for (; fixedCount > value && items.Count > 0; fixedCount--) Detach(0);
                    for (; fixedCount < value; fixedCount++) Attach(0, NewItem());
                }
                fixedCount = value;
                if (items.Count < fixedCount) Count = fixedCount;
                Changed();
            }
        }

        public IEnumerator GetEnumerator() => items.GetEnumerator();

        internal abstract T NewItem();

        internal T Attach(int position, T item)
        {
            item.grid = grid;
            items.Insert(position, item);
            numbered = false;
            return item;
        }

        internal void Detach(int position)
        {
            items[position].grid = null;
            items[position].index = -1;
            items.RemoveAt(position);
            numbered = false;
        }

        internal void Renumber()
        {
            if (numbered) return;
            for (int i = 0; i < items.Count; i++) items[i].index = i;
            numbered = true;
        }

        internal void Changed()
        {
            numbered = false;
            grid.OnCountChanged();
        }
    }

    /// <summary>The grid's rows.</summary>
    public class RowCollection : RowColCollection<Row>
    {
        private int defaultSize = 18;

        internal RowCollection(C1FlexGrid grid) : base(grid) { }

        /// <summary>Default row height in pixels.</summary>
        public int DefaultSize { get => defaultSize; set { defaultSize = value; grid.OnStructureChanged(true); } }

        /// <summary>The rows inside the selection when whole rows are selected (Row and RowRange modes).</summary>
        public List<Row> Selected
        {
            get
            {
                List<Row> selected = new List<Row>();
                CellRange selection = grid.Selection;
                if (grid.IsRowSelection && selection.IsValid)
                    for (int r = Math.Max(selection.TopRow, Fixed); r <= selection.BottomRow; r++) selected.Add(items[r]);
                return selected;
            }
        }

        public Row Add() => Insert(items.Count);

        internal Row Insert(int position)
        {
            Row row = Attach(Math.Max(0, Math.Min(position, items.Count)), new Row());
            Changed();
            return row;
        }

        public void Remove(int index)
        {
            Detach(index);
            Changed();
        }

        internal override Row NewItem() => new Row();
    }

    /// <summary>The grid's columns; also found by name.</summary>
    public class ColumnCollection : RowColCollection<Column>
    {
        private int frozen;

        internal ColumnCollection(C1FlexGrid grid) : base(grid) { }

        /// <summary>The column with this Name, or Nothing.</summary>
        public Column this[string name] => items.Find(column => string.Equals(column.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>Number of columns after the fixed ones that stay in place when scrolling.</summary>
        public int Frozen { get => frozen; set { frozen = Math.Max(0, value); grid.OnStructureChanged(true); } }

        internal int DefaultSize { get; set; } = 75;

        public Column Add()
        {
            Column column = Attach(items.Count, new Column());
            Changed();
            return column;
        }

        internal override Column NewItem() => new Column();
    }
}
