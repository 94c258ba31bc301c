// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): the enumerations the project uses,
// and C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum for the grid's outer border.
using System;

namespace C1.Win.C1FlexGrid
{
    /// <summary>How the cursor and the selection move. Row modes highlight whole rows.</summary>
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange }

    /// <summary>Whether a click on a column header sorts that column.</summary>
    public enum AllowSortingEnum { None, SingleColumn }

    /// <summary>Cell content alignment. General puts numbers right and other values left.</summary>
    public enum TextAlignEnum
    {
        LeftTop, LeftCenter, LeftBottom,
        CenterTop, CenterCenter, CenterBottom,
        RightTop, RightCenter, RightBottom,
        GeneralTop, GeneralCenter, GeneralBottom
    }

    /// <summary>Where a cell image sits.</summary>
    public enum ImageAlignEnum { LeftCenter, CenterCenter, RightCenter }

    /// <summary>OwnerDraw raises OwnerDrawCell for every cell painted.</summary>
    public enum DrawModeEnum { Normal, OwnerDraw }

    /// <summary>The focus rectangle around the cursor cell.</summary>
    public enum FocusRectEnum { None, Light }

    /// <summary>The built-in named styles (the names StyleInfo strings use).</summary>
    public enum CellStyleEnum
    {
        Normal, Alternate, Fixed, Highlight, Focus, Editor, Search, Frozen, NewRow, EmptyArea,
        GrandTotal, Subtotal0, Subtotal1, Subtotal2, Subtotal3, Subtotal4, Subtotal5
    }

    /// <summary>The check box state of a cell.</summary>
    public enum CheckEnum { None, Checked, Unchecked }

    /// <summary>Options of SaveExcel.</summary>
    [Flags]
    public enum FileFlags { None = 0, IncludeFixedCells = 1 }

    /// <summary>Sort direction of Sort.</summary>
    [Flags]
    public enum SortFlags { None = 0, Ascending = 1, Descending = 2 }

    /// <summary>Parts of a cell that OwnerDrawCellEventArgs.DrawCell paints.</summary>
    [Flags]
    public enum DrawCellFlags { Background = 1, Border = 2, Content = 4, All = 7 }

    /// <summary>Which node Node.GetNode returns, or where Node.AddNode inserts.</summary>
    public enum NodeTypeEnum { Root, Parent, FirstChild, LastChild, FirstSibling, LastSibling, NextSibling, PreviousSibling }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    /// <summary>The grid's outer border.</summary>
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D }
}
