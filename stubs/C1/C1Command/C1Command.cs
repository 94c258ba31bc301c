// Stand-in for ComponentOne C1Command (C1.Win.C1Command): commands, command menus, the context
// menu and the hosted-control command. Written from the project's calls; links show them as
// Windows Forms ToolStrip items (see C1CommandLink.cs).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    [Flags]
    public enum ButtonLookFlags { Text = 1, Image = 2, TextAndImage = 3 }

    public enum HotFrameEnum { Blue }

    public class ClickEventArgs : EventArgs
    {
        internal ClickEventArgs(C1CommandLink callerLink) { CallerLink = callerLink; }

        public C1CommandLink CallerLink { get; }
    }

    public class CommandStateQueryEventArgs : EventArgs
    {
        internal CommandStateQueryEventArgs(bool enabled) { Enabled = enabled; }

        public bool Enabled { get; set; }
    }

    /// <summary>A command; every link to it shows its state and raises its Click.</summary>
    public class C1Command : Component
    {
        string text = "", toolTipText;
        int imageIndex = -1;
        bool enabled = true, isChecked, visible = true;
        Shortcut shortcut;
        C1CommandHolder holder;
        internal readonly List<C1CommandLink> Links = new List<C1CommandLink>();

        public event EventHandler<ClickEventArgs> Click;
        public event EventHandler<CommandStateQueryEventArgs> CommandStateQuery;

        public string Name { get; set; }

        public string Text
        {
            get => text;
            set
            {
                // A command whose text is "-" shows as a separator line in menus.
                bool wasLine = text == "-";
                text = value ?? "";
                if (wasLine != (text == "-")) Recreate(); else Changed();
            }
        }

        public int ImageIndex { get => imageIndex; set { imageIndex = value; Changed(); } }
        public string ToolTipText { get => toolTipText; set { toolTipText = value; Changed(); } }
        public Shortcut Shortcut
        {
            get => shortcut;
            set
            {
                shortcut = value;
                // The links' strips take their items again: Mono registers shortcut keys when an item is added.
                foreach (var link in Links) link.Owner?.Rebuild();
            }
        }
        public bool Enabled { get => enabled; set { if (enabled != value) { enabled = value; Changed(); } } }
        public bool Checked { get => isChecked; set { if (isChecked != value) { isChecked = value; Changed(); } } }
        public bool Visible { get => visible; set { if (visible != value) { visible = value; Changed(); } } }

        internal C1CommandHolder Holder { get => holder; set { holder = value; Changed(); } }

        internal bool HasClickHandlers => Click != null;

        internal void OnClick(C1CommandLink link) => Click?.Invoke(this, new ClickEventArgs(link));

        internal void QueryState()
        {
            if (CommandStateQuery == null) return;
            var e = new CommandStateQueryEventArgs(enabled);
            CommandStateQuery(this, e);
            Enabled = e.Enabled;
        }

        /// <summary>Shows the current state on every item of every link.</summary>
        internal void Changed()
        {
            foreach (var link in Links) link.Apply();
        }

        /// <summary>Replaces the items of every link, for changes that need another item type.</summary>
        internal void Recreate()
        {
            foreach (var link in Links.ToArray()) link.Recreate();
        }
    }

    /// <summary>A command holding links: a submenu in menus, a split button on toolbars.</summary>
    public class C1CommandMenu : C1Command
    {
        public C1CommandLinks CommandLinks { get; } = new C1CommandLinks();

        /// <summary>When set, clicking the toolbar button itself also opens the list.</summary>
        public bool DropDown { get; set; }

        public event EventHandler Popup;

        internal void OnPopup() => Popup?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>A menu shown by a right click on the controls it is set on (C1CommandHolder.SetC1ContextMenu).</summary>
    public class C1ContextMenu : C1CommandMenu
    {
        internal readonly ContextMenuStrip Strip = new ContextMenuStrip();

        public C1ContextMenu()
        {
            Strip.Opening += (sender, e) => OnPopup();
            CommandLinks.AddView(Strip);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Strip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>A command that shows a control (such as a combo box) on toolbars.</summary>
    public class C1CommandControl : C1Command
    {
        Control control;

        public Control Control { get => control; set { control = value; Recreate(); } }

        public HotFrameEnum HotFrame { get; set; }
    }
}
