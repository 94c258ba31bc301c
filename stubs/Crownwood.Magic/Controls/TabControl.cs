// Stand-in for the Magic library's tab control (Crownwood.Magic.Controls.TabControl, TabPage and the
// TabPageCollection): a painted tab strip over the selected page, with a close cross that raises ClosePressed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Crownwood.Magic.Controls
{
    public class TabPage : Panel
    {
        string title = "";
        public string Title { get => title; set { title = value ?? ""; (Parent?.Parent as TabControl)?.Invalidate(true); } }
        /// <summary>Marks the page that is shown when it is added to a tab control.</summary>
        public bool Selected { get; set; }
        public int ImageIndex { get; set; } = -1;
    }

    public class TabPageCollection : IEnumerable
    {
        readonly TabControl owner;
        readonly List<TabPage> pages = new List<TabPage>();
        internal TabPageCollection(TabControl owner) { this.owner = owner; }

        public int Count => pages.Count;
        public TabPage this[int index] => pages[index];
        public bool Contains(TabPage page) => pages.Contains(page);
        public int IndexOf(TabPage page) => pages.IndexOf(page);
        public IEnumerator GetEnumerator() => pages.GetEnumerator();

        public void Add(TabPage page)
        {
            pages.Add(page);
            owner.PageAdded(page);
        }
        public void AddRange(TabPage[] range) { foreach (var p in range) Add(p); }
        public void Remove(TabPage page)
        {
            int i = pages.IndexOf(page);
            if (i >= 0) RemoveAt(i);
        }
        public void RemoveAt(int index)
        {
            var page = pages[index];
            pages.RemoveAt(index);
            owner.PageRemoved(page, index);
        }
        public void Clear() { while (pages.Count > 0) RemoveAt(pages.Count - 1); }
    }

    public class TabControl : Control
    {
        public enum VisualAppearance { MultiForm, MultiBox, MultiDocument }
        public enum HideTabsModes { ShowAlways, HideAlways, HideUsingLogic, HideWithoutMouse }

        const int StripHeight = 22;
        readonly Panel body = new Panel { Dock = DockStyle.Fill };
        readonly Strip strip;
        readonly List<Rectangle> tabRects = new List<Rectangle>();
        TabPage selected, pendingTab;
        int pendingIndex = -1;

        public event EventHandler SelectionChanged;
        public event EventHandler SelectionChanging;
        public event EventHandler ClosePressed;

        public TabControl()
        {
            TabPages = new TabPageCollection(this);
            strip = new Strip(this) { Dock = DockStyle.Top, Height = StripHeight };
            Controls.Add(body);
            Controls.Add(strip);
        }

        public TabPageCollection TabPages { get; }
        public bool ShowClose { get; set; } = true;
        public ImageList ImageList { get; set; }
        /// <summary>
        /// PositionTop, HotTrack, Appearance, HideTabsMode, IDEPixelBorder and Style are only
        /// stored in this stub. The strip is always drawn the same way at the top, whereas the
        /// Magic control changes its look and tab placement by them.
        /// </summary>
        public bool PositionTop { get; set; }
        public bool HotTrack { get; set; }
        public VisualAppearance Appearance { get; set; } = VisualAppearance.MultiDocument;
        public HideTabsModes HideTabsMode { get; set; }
        public bool IDEPixelBorder { get; set; }
        /// <summary>
        /// ShowArrows is stored only. Tabs that run past the strip's right edge are cut off under
        /// the close cross, and no scroll arrows appear, unlike the Magic control, which shows
        /// arrows for scrolling its tabs.
        /// </summary>
        public bool ShowArrows { get; set; }
        public Common.VisualStyle Style { get; set; }

        public TabPage SelectedTab
        {
            get => selected;
            set
            {
                if (value != null && !TabPages.Contains(value)) { pendingTab = value; return; }
                if (value == selected) return;
                SelectionChanging?.Invoke(this, EventArgs.Empty);
                if (selected != null) selected.Visible = false;
                selected = value;
                if (selected != null) { selected.Visible = true; selected.BringToFront(); }
                strip.Invalidate();
                SelectionChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public int SelectedIndex
        {
            get => selected == null ? -1 : TabPages.IndexOf(selected);
            set { if (value >= TabPages.Count) pendingIndex = value; else SelectedTab = value < 0 ? null : TabPages[value]; }
        }

        internal void PageAdded(TabPage page)
        {
            page.Dock = DockStyle.Fill;
            page.Visible = false;
            body.Controls.Add(page);
            if (selected == null || page == pendingTab || page.Selected || pendingIndex == TabPages.Count - 1)
            {
                if (page == pendingTab) pendingTab = null;
                if (pendingIndex == TabPages.Count - 1) pendingIndex = -1;
                SelectedTab = page;
            }
            strip.Invalidate();
        }

        internal void PageRemoved(TabPage page, int index)
        {
            body.Controls.Remove(page);
            if (page == selected)
            {
                selected = null;
                SelectedTab = TabPages.Count == 0 ? null : TabPages[Math.Min(index, TabPages.Count - 1)];
            }
            strip.Invalidate();
        }

        Rectangle CloseRect => new Rectangle(ClientSize.Width - 20, 3, 16, 16);

        /// <summary>The row of tabs above the pages.</summary>
        class Strip : Control
        {
            readonly TabControl owner;
            public Strip(TabControl owner) { this.owner = owner; SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true); }
            protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); owner.PaintStrip(e.Graphics); }
            protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); owner.StripMouseDown(e); }
        }

        void PaintStrip(Graphics g)
        {
            g.FillRectangle(SystemBrushes.Control, 0, 0, ClientSize.Width, StripHeight);
            g.DrawLine(SystemPens.ControlDark, 0, StripHeight - 1, ClientSize.Width, StripHeight - 1);
            tabRects.Clear();
            int x = 2;
            for (int i = 0; i < TabPages.Count; i++)
            {
                var page = TabPages[i];
                int image = ImageList != null && page.ImageIndex >= 0 && page.ImageIndex < ImageList.Images.Count ? ImageList.ImageSize.Width + 2 : 0;
                int w = TextRenderer.MeasureText(page.Title, Font).Width + 12 + image;
                var r = new Rectangle(x, 2, w, StripHeight - 2);
                tabRects.Add(r);
                if (page == selected) { g.FillRectangle(SystemBrushes.Window, r); g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width, r.Height); }
                if (image > 0) ImageList.Draw(g, r.X + 4, r.Y + (r.Height - ImageList.ImageSize.Height) / 2, page.ImageIndex);
                TextRenderer.DrawText(g, page.Title, Font, new Rectangle(r.X + image, r.Y, r.Width - image, r.Height), ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                x += w + 1;
            }
            if (ShowClose)
                using (var pen = new Pen(ForeColor, 1.5f))
                {
                    var c = CloseRect;
                    g.DrawLine(pen, c.Left + 4, c.Top + 4, c.Right - 4, c.Bottom - 4);
                    g.DrawLine(pen, c.Right - 4, c.Top + 4, c.Left + 4, c.Bottom - 4);
                }
        }

        void StripMouseDown(MouseEventArgs e)
        {
            if (ShowClose && CloseRect.Contains(e.Location)) { ClosePressed?.Invoke(this, EventArgs.Empty); return; }
            for (int i = 0; i < tabRects.Count && i < TabPages.Count; i++)
                if (tabRects[i].Contains(e.Location)) { SelectedTab = TabPages[i]; return; }
        }
    }
}
