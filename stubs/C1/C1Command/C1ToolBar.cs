// Stand-in for ComponentOne C1Command (C1.Win.C1Command): the toolbar (a ToolStrip) and the main
// menu (a MenuStrip), each filled from its command links.
using System;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public class C1ToolBar : ToolStrip
    {
        public C1ToolBar() { CommandLinks.AddView(this); }

        public C1CommandLinks CommandLinks { get; } = new C1CommandLinks();

        /// <summary>Stored only; images come from the holder each command was added to.</summary>
        public C1CommandHolder CommandHolder { get; set; }

        public bool Movable
        {
            get => GripStyle == ToolStripGripStyle.Visible;
            set => GripStyle = value ? ToolStripGripStyle.Visible : ToolStripGripStyle.Hidden;
        }

        public ToolBarBorder Border { get; } = new ToolBarBorder();
    }

    /// <summary>The toolbar border settings; stored only.</summary>
    public class ToolBarBorder
    {
        public int Width { get; set; }
    }

    /// <summary>
    /// A form's main menu; it becomes the form's MainMenuStrip. An MDI child's menu merges into its parent's
    /// main menu (Windows Forms does that on activation), so the child's own strip is hidden then.
    /// </summary>
    public class C1MainMenu : MenuStrip
    {
        public C1MainMenu() { CommandLinks.AddView(this); }

        public C1CommandLinks CommandLinks { get; } = new C1CommandLinks();

        /// <summary>Stored only; images come from the holder each command was added to.</summary>
        public C1CommandHolder CommandHolder { get; set; }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (!(Parent is Form form)) return;
            if (form.MainMenuStrip == null) form.MainMenuStrip = this;
            form.Load += (sender, args) => { if (form.MdiParent?.MainMenuStrip != null) Visible = false; };
        }
    }
}
