// Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid): the outline tree (Node and the grid's Tree settings).
// A node is a row with IsNode set and a Level; its subtree is the rows after it up to the next node of
// the same or a lower level.
using System;

namespace C1.Win.C1FlexGrid
{
    /// <summary>The outline node of a row.</summary>
    public class Node
    {
        private readonly Row row;

        internal Node(Row row) { this.row = row; }

        public Row Row => row;

        /// <summary>The row's UserData.</summary>
        public object Key { get => row.UserData; set => row.UserData = value; }

        /// <summary>Outline depth, 0 for the top level; setting it makes the row a node.</summary>
        public int Level
        {
            get => row.isNode ? row.level : row.treeLevel;
            set
            {
                row.level = Math.Max(0, value);
                row.isNode = true;
                row.Changed(true);
            }
        }

        public bool Expanded
        {
            get => !row.collapsed;
            set
            {
                if (row.collapsed != value) return;
                row.collapsed = !value;
                row.Changed(true);
            }
        }

        /// <summary>Number of direct child nodes.</summary>
        public int Children
        {
            get
            {
                if (!row.isNode || row.grid == null) return 0;
                RowCollection rows = Rows;
                int count = 0, minimum = int.MaxValue, end = SubtreeEnd();
                for (int i = row.Index + 1; i < end; i++)
                    if (rows[i].isNode && rows[i].level <= minimum) { minimum = rows[i].level; count++; }
                return count;
            }
        }

        public Node GetNode(NodeTypeEnum type)
        {
            RowCollection rows = Rows;
            if (rows == null) return null;
            int index = row.Index;
            Node node;
            switch (type)
            {
                case NodeTypeEnum.Parent:
                    if (!row.isNode) return PrecedingNode(index, int.MaxValue);
                    return PrecedingNode(index, row.level);
                case NodeTypeEnum.Root:
                    node = this;
                    for (Node parent = GetNode(NodeTypeEnum.Parent); parent != null; parent = parent.GetNode(NodeTypeEnum.Parent)) node = parent;
                    return node;
                case NodeTypeEnum.FirstChild:
                case NodeTypeEnum.LastChild:
                    if (!row.isNode) return null;
                    // a direct child is a node no shallower node inside the subtree comes before
                    Node found = null;
                    int minimum = int.MaxValue, end = SubtreeEnd();
                    for (int i = index + 1; i < end; i++)
                    {
                        Row candidate = rows[i];
                        if (!candidate.isNode || candidate.level > minimum) continue;
                        minimum = candidate.level;
                        if (type == NodeTypeEnum.FirstChild) return candidate.Node;
                        found = candidate.Node;
                    }
                    return found;
                case NodeTypeEnum.NextSibling:
                    int next = SubtreeEnd();
                    return row.isNode && next < rows.Count && rows[next].isNode && rows[next].level == row.level ? rows[next].Node : null;
                case NodeTypeEnum.PreviousSibling:
                    if (!row.isNode) return null;
                    for (int i = index - 1; i >= rows.Fixed; i--)
                    {
                        if (!rows[i].isNode || rows[i].level > row.level) continue;
                        return rows[i].level == row.level ? rows[i].Node : null;
                    }
                    return null;
                case NodeTypeEnum.FirstSibling:
                    node = this;
                    for (Node previous = GetNode(NodeTypeEnum.PreviousSibling); previous != null; previous = previous.GetNode(NodeTypeEnum.PreviousSibling)) node = previous;
                    return node;
                default:
                    node = this;
                    for (Node following = GetNode(NodeTypeEnum.NextSibling); following != null; following = following.GetNode(NodeTypeEnum.NextSibling)) node = following;
                    return node;
            }
        }

        /// <summary>Inserts a new node row relative to this node and returns it; data goes into the tree column.</summary>
        public Node AddNode(NodeTypeEnum type, object data)
        {
            C1FlexGrid grid = row.grid;
            int position, level = row.level;
            switch (type)
            {
                case NodeTypeEnum.FirstChild: position = row.Index + 1; level++; break;
                case NodeTypeEnum.LastChild: position = SubtreeEnd(); level++; break;
                case NodeTypeEnum.PreviousSibling: position = row.Index; break;
                default: position = SubtreeEnd(); break;
            }
            Row added = grid.Rows.Insert(position);
            added.isNode = true;
            added.level = level;
            if (data != null) grid.SetData(added.Index, grid.Tree.Column >= 0 ? grid.Tree.Column : grid.Cols.Fixed, data);
            return added.Node;
        }

        /// <summary>Expands the parents of this node and scrolls its row into view.</summary>
        public void EnsureVisible()
        {
            for (Node parent = GetNode(NodeTypeEnum.Parent); parent != null; parent = parent.GetNode(NodeTypeEnum.Parent)) parent.Expanded = true;
            if (row.grid != null) row.grid.ShowCell(row.Index, -1);
        }

        private RowCollection Rows => row.grid == null ? null : row.grid.Rows;

        /// <summary>Index of the first row after this node's subtree.</summary>
        internal int SubtreeEnd()
        {
            RowCollection rows = Rows;
            int i = row.Index + 1;
            if (!row.isNode) return i;
            while (i < rows.Count && !(rows[i].isNode && rows[i].level <= row.level)) i++;
            return i;
        }

        private Node PrecedingNode(int index, int belowLevel)
        {
            RowCollection rows = Rows;
            for (int i = index - 1; i >= rows.Fixed; i--)
                if (rows[i].isNode && rows[i].level < belowLevel) return rows[i].Node;
            return null;
        }
    }

    /// <summary>Outline settings of the grid.</summary>
    public class GridTree
    {
        private readonly C1FlexGrid grid;
        private int column = -1;

        internal GridTree(C1FlexGrid grid) { this.grid = grid; }

        /// <summary>The column that shows the outline (indentation and +/- buttons); -1 for none.</summary>
        public int Column { get => column; set { column = value; grid.OnStructureChanged(false); } }

        /// <summary>Indentation per level in pixels.</summary>
        public int Indent => 16;

        /// <summary>Expands the nodes above the given level and collapses the others.</summary>
        public void Show(int level)
        {
            RowCollection rows = grid.Rows;
            for (int i = rows.Fixed; i < rows.Count; i++)
                if (rows[i].isNode) rows[i].collapsed = rows[i].level >= level;
            grid.OnStructureChanged(true);
        }
    }
}
