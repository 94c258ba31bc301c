// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): CellRange, a block of cells from (r1, c1) to (r2, c2).
using System;
using System.Text;

namespace C1.Win.C1FlexGrid
{
    public class CellRange
    {
        private readonly C1FlexGrid grid;

        internal CellRange(C1FlexGrid grid, int row1, int col1, int row2, int col2)
        {
            this.grid = grid;
            r1 = row1;
            c1 = col1;
            r2 = row2;
            c2 = col2;
        }

        public int r1 { get; set; }
        public int c1 { get; set; }
        public int r2 { get; set; }
        public int c2 { get; set; }

        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);

        /// <summary>True when every corner lies inside the grid.</summary>
        public bool IsValid
        {
            get
            {
                return TopRow >= 0 && BottomRow < grid.Rows.Count && LeftCol >= 0 && RightCol < grid.Cols.Count;
            }
        }

        public bool Contains(int row, int col) => row >= TopRow && row <= BottomRow && col >= LeftCol && col <= RightCol;

        /// <summary>The style of the top-left cell, created (and given to every cell of the range that has none) if needed.</summary>
        public CellStyle StyleNew
        {
            get
            {
                CellStyle style = grid.GetCellStyle(TopRow, LeftCol) ?? grid.Styles.CreateUnnamed();
                ForEach((row, col) => { if (grid.GetCellStyle(row, col) == null) grid.SetCellStyle(row, col, style); });
                return style;
            }
        }

        /// <summary>UserData of the top-left cell; setting it sets every cell of the range.</summary>
        public object UserData
        {
            get => grid.CellAt(TopRow, LeftCol, false)?.UserData;
            set { ForEach((row, col) => grid.CellAt(row, col, true).UserData = value); }
        }

        /// <summary>The displayed text of the range, cells separated by tabs and rows by new lines.</summary>
        public string Clip
        {
            get
            {
                StringBuilder text = new StringBuilder();
                for (int row = TopRow; row <= BottomRow; row++)
                {
                    if (row > TopRow) text.Append("\r\n");
                    for (int col = LeftCol; col <= RightCol; col++)
                    {
                        if (col > LeftCol) text.Append('\t');
                        text.Append(grid.GetDataDisplay(row, col));
                    }
                }
                return text.ToString();
            }
        }

        private void ForEach(Action<int, int> action)
        {
            if (!IsValid) return;
            for (int row = TopRow; row <= BottomRow; row++)
                for (int col = LeftCol; col <= RightCol; col++) action(row, col);
        }
    }
}
