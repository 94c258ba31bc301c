// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): event arguments and delegates of the grid events.
using System;
using System.Drawing;

namespace C1.Win.C1FlexGrid
{
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);
    public delegate void KeyPressEditEventHandler(object sender, KeyPressEditEventArgs e);

    /// <summary>A cell event (BeforeEdit, StartEdit, AfterEdit, CellButtonClick, AfterResizeColumn).</summary>
    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        /// <summary>Set in a Before event to stop the action.</summary>
        public bool Cancel { get; set; }
    }

    /// <summary>Raised before an edited value is stored; the new text is in the grid's Editor.</summary>
    public class ValidateEditEventArgs : RowColEventArgs
    {
        public ValidateEditEventArgs(int row, int col) : base(row, col) { }
    }

    /// <summary>Cursor or selection change: the range before and after.</summary>
    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
    }

    /// <summary>A column sorted by a header click.</summary>
    public class SortColEventArgs : EventArgs
    {
        public SortColEventArgs(int col, SortFlags order) { Col = col; Order = order; }
        public int Col { get; }
        public SortFlags Order { get; }
    }

    /// <summary>A key typed into the cell editor.</summary>
    public class KeyPressEditEventArgs : EventArgs
    {
        public KeyPressEditEventArgs(int row, int col, char keyChar) { Row = row; Col = col; KeyChar = keyChar; }
        public int Row { get; }
        public int Col { get; }
        public char KeyChar { get; }
        /// <summary>True keeps the key out of the editor.</summary>
        public bool Handled { get; set; }
    }

    /// <summary>
    /// One cell about to be painted. The handler may change Text, Image and Style, paint parts itself
    /// with DrawCell, and set Handled to skip the default painting.
    /// </summary>
    public class OwnerDrawCellEventArgs : EventArgs
    {
        private readonly C1FlexGrid grid;
        private CellStyle style;

        internal OwnerDrawCellEventArgs(C1FlexGrid grid, Graphics graphics, int row, int col, Rectangle bounds, string text, Image image)
        {
            this.grid = grid;
            Graphics = graphics;
            Row = row;
            Col = col;
            Bounds = bounds;
            Text = text;
            Image = image;
        }

        internal Graphics Graphics { get; }
        public int Row { get; }
        public int Col { get; }
        internal Rectangle Bounds { get; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public bool Handled { get; set; }

        /// <summary>The style the cell is painted with; read lazily so style changes made in the handler count.</summary>
        public CellStyle Style { get => style ?? (style = grid.ResolveStyle(Row, Col)); set => style = value; }

        internal CellStyle StyleIfSet => style;

        /// <summary>Paints the given parts of the cell with the current Text, Image and Style.</summary>
        public void DrawCell(DrawCellFlags flags) => grid.PaintCell(Graphics, Row, Col, Bounds, Text, Image, grid.EffectiveStyle(this), flags);
    }
}
