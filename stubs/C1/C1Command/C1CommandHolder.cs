// Stand-in for ComponentOne C1Command (C1.Win.C1Command): the command holder. It owns the
// commands, supplies their images, sets context menus on controls and runs the idle state queries.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public class C1CommandHolder : Component, ISupportInitialize
    {
        ImageList imageList;
        bool stateUpdateOnIdle;
        Timer timer;

        public C1CommandHolder() { Commands = new C1Commands(this); }

        /// <summary>Shared switch for the idle state queries of all holders; the project turns it off while it updates states.</summary>
        public static bool UseIdleTimer { get; set; } = true;

        public C1Commands Commands { get; }

        /// <summary>The form the commands belong to; the idle queries stop once it is disposed.</summary>
        public Control Owner { get; set; }

        public ImageList ImageList { get => imageList; set { imageList = value; RefreshCommands(); } }

        public bool SmoothImages { get; set; }

        /// <summary>While set, each command with a CommandStateQuery handler is asked for its state when the application is idle.</summary>
        public bool StateUpdateOnIdle
        {
            get => stateUpdateOnIdle;
            set
            {
                stateUpdateOnIdle = value;
                if (value && timer == null)
                {
                    // A short timer rather than Application.Idle: handlers that touch other controls would otherwise keep the queue busy.
                    timer = new Timer { Interval = 200 };
                    timer.Tick += QueryStates;
                }
                if (timer != null) timer.Enabled = value;
            }
        }

        public void SetC1ContextMenu(Control control, C1ContextMenu contextMenu) => control.ContextMenuStrip = contextMenu?.Strip;

        internal Image GetImage(int index) =>
            imageList != null && index >= 0 && index < imageList.Images.Count ? imageList.Images[index] : null;

        void QueryStates(object sender, EventArgs e)
        {
            if (Owner != null && Owner.IsDisposed) timer.Stop();
            else if (UseIdleTimer)
                foreach (var command in new List<C1Command>(Commands)) command.QueryState();
        }

        void RefreshCommands()
        {
            foreach (var command in Commands) command.Changed();
        }

        void ISupportInitialize.BeginInit() { }

        // The designer loads the image list after assigning it, so images are shown again here.
        void ISupportInitialize.EndInit() => RefreshCommands();

        protected override void Dispose(bool disposing)
        {
            if (disposing) timer?.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The commands of a holder.</summary>
    public class C1Commands : Collection<C1Command>
    {
        readonly C1CommandHolder holder;

        internal C1Commands(C1CommandHolder holder) { this.holder = holder; }

        protected override void InsertItem(int index, C1Command item)
        {
            base.InsertItem(index, item);
            item.Holder = holder;
        }
    }
}
