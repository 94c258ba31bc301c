// Stand-in for ComponentOne C1Command (C1.Win.C1Command): command links and link collections.
// Each collection fills one or more ToolStrips (a toolbar, a main menu, a context menu or the
// drop-down of a menu item); each link keeps one item per ToolStrip and shows its command's state.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public class C1CommandLink : Component
    {
        sealed class LinkItem
        {
            public ToolStrip Strip;
            public ToolStripItem Item;
            public ToolStripSeparator Separator;
            public bool InMenu;
        }

        readonly List<LinkItem> items = new List<LinkItem>();
        C1Command command;
        string text, toolTipText;
        ButtonLookFlags buttonLook;
        bool delimiter;
        MenuMerge mergeType;
        internal C1CommandLinks Owner;

        public C1CommandLink() { }

        public C1CommandLink(C1Command command) { Command = command; }

        public C1Command Command
        {
            get => command;
            set
            {
                command?.Links.Remove(this);
                command = value;
                command?.Links.Add(this);
                Recreate();
            }
        }

        /// <summary>Unset (0): image only on toolbars, text and image in menus. Text shows when there is no image.</summary>
        public ButtonLookFlags ButtonLook { get => buttonLook; set { buttonLook = value; Apply(); } }

        /// <summary>Draws a separator before the link.</summary>
        public bool Delimiter { get => delimiter; set { delimiter = value; Owner?.Rebuild(); } }

        /// <summary>Overrides the command's text for this link only.</summary>
        public string Text { get => text; set { text = value; Apply(); } }

        public string ToolTipText { get => toolTipText; set { toolTipText = value; Apply(); } }

        /// <summary>Stored only; MDI merging appends or matches by text (see MergeType).</summary>
        public int MergeOrder { get; set; }

        public MenuMerge MergeType { get => mergeType; set { mergeType = value; Apply(); } }

        internal void Recreate()
        {
            foreach (var linkItem in items)
            {
                if (linkItem.Item is ToolStripDropDownItem dropDownItem && linkItem.Item.Tag is C1CommandMenu menu)
                    menu.CommandLinks.RemoveView(dropDownItem.DropDown);
                // Mono keeps every menu item that had shortcut keys; a dropped item must not answer them.
                if (linkItem.Item is ToolStripMenuItem menuItem) menuItem.ShortcutKeys = Keys.None;
            }
            items.Clear();
            Owner?.Rebuild();
        }

        /// <summary>The items to put on the strip: the separator (when delimited and not first) and the item.</summary>
        internal IEnumerable<ToolStripItem> ItemsFor(ToolStrip strip, bool first)
        {
            var linkItem = items.Find(candidate => candidate.Strip == strip) ?? CreateItem(strip);
            if (delimiter && !first)
            {
                if (linkItem.Separator == null) linkItem.Separator = new ToolStripSeparator();
                yield return linkItem.Separator;
            }
            yield return linkItem.Item;
        }

        LinkItem CreateItem(ToolStrip strip)
        {
            var linkItem = new LinkItem { Strip = strip, InMenu = strip is MenuStrip || strip is ToolStripDropDown };
            var control = (command as C1CommandControl)?.Control;
            if (control != null && !linkItem.InMenu)
                linkItem.Item = new ToolStripControlHost(control);
            else if (command is C1CommandMenu menu)
            {
                ToolStripDropDownItem dropDownItem;
                if (linkItem.InMenu)
                    dropDownItem = new ToolStripMenuItem();
                else
                {
                    var splitButton = new ToolStripSplitButton();
                    splitButton.ButtonClick += (sender, e) =>
                    {
                        menu.OnClick(this);
                        if (menu.DropDown || !menu.HasClickHandlers) splitButton.ShowDropDown();
                    };
                    dropDownItem = splitButton;
                }
                dropDownItem.Tag = menu;
                dropDownItem.DropDownOpening += (sender, e) => menu.OnPopup();
                menu.CommandLinks.AddView(dropDownItem.DropDown);
                linkItem.Item = dropDownItem;
            }
            else if (linkItem.InMenu && command?.Text == "-")
                linkItem.Item = new ToolStripSeparator();
            else
            {
                linkItem.Item = linkItem.InMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
                linkItem.Item.Click += (sender, e) => command?.OnClick(this);
            }
            items.Add(linkItem);
            return linkItem;
        }

        internal void Apply()
        {
            foreach (var linkItem in items) Apply(linkItem);
        }

        void Apply(LinkItem linkItem)
        {
            var item = linkItem.Item;
            bool visible = command == null || command.Visible;
            if (linkItem.Separator != null) linkItem.Separator.Available = visible;
            item.Available = visible;
            item.Enabled = command == null || command.Enabled;
            item.ToolTipText = toolTipText ?? command?.ToolTipText;
            item.MergeAction = mergeType == MenuMerge.MergeItems ? MergeAction.MatchOnly
                : mergeType == MenuMerge.Replace ? MergeAction.Replace
                : mergeType == MenuMerge.Remove ? MergeAction.Remove : MergeAction.Append;
            if (item is ToolStripSeparator || item is ToolStripControlHost) return;

            item.Text = text ?? command?.Text;
            Image image = command?.Holder?.GetImage(command.ImageIndex);
            var look = buttonLook != 0 ? buttonLook : linkItem.InMenu ? ButtonLookFlags.TextAndImage : ButtonLookFlags.Image;
            if (image == null) look = ButtonLookFlags.Text;
            item.Image = look == ButtonLookFlags.Text ? null : image;
            item.DisplayStyle = look == ButtonLookFlags.Text ? ToolStripItemDisplayStyle.Text
                : look == ButtonLookFlags.Image ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText;
            if (item is ToolStripMenuItem menuItem)
            {
                menuItem.Checked = command != null && command.Checked;
                if (!menuItem.HasDropDownItems) menuItem.ShortcutKeys = command == null ? Keys.None : (Keys)command.Shortcut;
            }
            else if (item is ToolStripButton button)
                button.Checked = command != null && command.Checked;
        }
    }

    /// <summary>The links of a toolbar, main menu, command menu or context menu.</summary>
    public class C1CommandLinks : Collection<C1CommandLink>
    {
        readonly List<ToolStrip> views = new List<ToolStrip>();

        internal C1CommandLinks() { }

        public void AddRange(C1CommandLink[] links)
        {
            foreach (var link in links) Add(link);
        }

        public void RemoveRange(int index, int count)
        {
            for (int i = 0; i < count; i++) RemoveAt(index);
        }

        protected override void InsertItem(int index, C1CommandLink item)
        {
            base.InsertItem(index, item);
            item.Owner = this;
            Rebuild();
        }

        protected override void SetItem(int index, C1CommandLink item)
        {
            this[index].Owner = null;
            base.SetItem(index, item);
            item.Owner = this;
            Rebuild();
        }

        protected override void RemoveItem(int index)
        {
            this[index].Owner = null;
            base.RemoveItem(index);
            Rebuild();
        }

        protected override void ClearItems()
        {
            foreach (var link in this) link.Owner = null;
            base.ClearItems();
            Rebuild();
        }

        internal void AddView(ToolStrip strip)
        {
            // Menus show no tooltips (RationDlg keeps ids in its context menu links' ToolTipText).
            if (strip is MenuStrip || strip is ToolStripDropDown) strip.ShowItemToolTips = false;
            views.Add(strip);
            Rebuild(strip);
        }

        internal void RemoveView(ToolStrip strip) => views.Remove(strip);

        internal void Rebuild()
        {
            foreach (var strip in views) Rebuild(strip);
        }

        void Rebuild(ToolStrip strip)
        {
            var items = new List<ToolStripItem>();
            for (int i = 0; i < Count; i++) items.AddRange(this[i].ItemsFor(strip, i == 0));
            // State first: Mono registers a menu item's shortcut keys when the item is added with them set.
            foreach (var link in this) link.Apply();
            strip.SuspendLayout();
            strip.Items.Clear();
            foreach (var item in items) strip.Items.Add(item);
            strip.ResumeLayout();
        }
    }
}
