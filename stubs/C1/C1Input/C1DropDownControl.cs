// Stand-in for ComponentOne C1Input (C1.Win.C1Input): C1DropDownControl, a text box with a
// drop-down button that opens a form below it, and DropDownForm, a base for such forms.
// Written from the project's calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    [Flags]
    public enum DropDownControlButtonFlags { DropDown = 1 }

    /// <summary>A base for drop-down forms: borderless, placed by the control, told which control opened it.</summary>
    public class DropDownForm : Form
    {
        public DropDownForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
        }

        /// <summary>The control that opened the form; its Text is the value being edited.</summary>
        public C1DropDownControl OwnerControl { get; internal set; }

        public void CloseDropDown()
        {
            Hide();
            OwnerControl?.Focus();
        }
    }

    public class C1DropDownControl : UserControl, ISupportInitialize
    {
        /// <summary>The drop-down button; it takes no focus, so the text box keeps it.</summary>
        sealed class DropDownButton : Control
        {
            public DropDownButton() { SetStyle(ControlStyles.Selectable, false); }

            protected override void OnPaint(PaintEventArgs e) =>
                ControlPaint.DrawComboButton(e.Graphics, ClientRectangle, Enabled ? ButtonState.Normal : ButtonState.Inactive);
        }

        /// <summary>Closes the drop-down on a mouse press outside it; Deactivate alone needs a window manager.</summary>
        sealed class OutsideClickFilter : IMessageFilter
        {
            readonly C1DropDownControl owner;

            public OutsideClickFilter(C1DropDownControl owner) { this.owner = owner; }

            public bool PreFilterMessage(ref Message m)
            {
                const int leftButtonDown = 0x201, rightButtonDown = 0x204, middleButtonDown = 0x207, nonClientLeftButtonDown = 0xA1;
                if (m.Msg == leftButtonDown || m.Msg == rightButtonDown || m.Msg == middleButtonDown || m.Msg == nonClientLeftButtonDown)
                {
                    var target = Control.FromHandle(m.HWnd);
                    if (target != owner.button && (target == null || target.FindForm() != owner.dropDownForm)) owner.dropDownForm.Hide();
                }
                return false;
            }
        }

        readonly TextBox textBox = new TextBox { BorderStyle = BorderStyle.None, Dock = DockStyle.Fill };
        readonly DropDownButton button = new DropDownButton { Dock = DockStyle.Right, Width = 16 };
        readonly OutsideClickFilter outsideClickFilter;
        Form dropDownForm;

        public C1DropDownControl()
        {
            BorderStyle = BorderStyle.Fixed3D;
            Size = new Size(120, 20);
            Controls.Add(textBox);
            Controls.Add(button);
            outsideClickFilter = new OutsideClickFilter(this);
            button.MouseDown += (sender, e) => ToggleDropDown();
            textBox.TextChanged += (sender, e) => OnTextChanged(e);
            // Key events reach whoever hosts the control (a grid using it as an editor).
            textBox.KeyDown += (sender, e) => OnKeyDown(e);
            textBox.KeyPress += (sender, e) => OnKeyPress(e);
            textBox.KeyUp += (sender, e) => OnKeyUp(e);
        }

        [Browsable(true)]
        public override string Text { get => textBox.Text; set => textBox.Text = value; }

        public int MaxLength { get => textBox.MaxLength; set => textBox.MaxLength = value; }

        /// <summary>Stored only; the control shows no up/down buttons.</summary>
        public bool ShowUpDownButtons { get; set; }

        public DropDownControlButtonFlags VisibleButtons
        {
            get => button.Visible ? DropDownControlButtonFlags.DropDown : 0;
            set => button.Visible = (value & DropDownControlButtonFlags.DropDown) != 0;
        }

        public Form DropDownForm
        {
            get => dropDownForm;
            set
            {
                dropDownForm = value;
                if (value == null) return;
                value.Deactivate += (sender, e) => ((Form)sender).Hide();
                value.VisibleChanged += (sender, e) =>
                {
                    if (((Form)sender).Visible) Application.AddMessageFilter(outsideClickFilter);
                    else Application.RemoveMessageFilter(outsideClickFilter);
                };
            }
        }

        /// <summary>The full type name of the drop-down form, created on the first drop-down.</summary>
        public string DropDownFormClassName { get; set; }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            textBox.Focus();
        }

        void ToggleDropDown()
        {
            if (dropDownForm == null && !string.IsNullOrEmpty(DropDownFormClassName))
                foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    var type = assembly.GetType(DropDownFormClassName);
                    if (type != null) { DropDownForm = (Form)Activator.CreateInstance(type); break; }
                }
            if (dropDownForm == null) return;
            if (dropDownForm.Visible) { dropDownForm.Hide(); return; }
            if (dropDownForm is DropDownForm form) form.OwnerControl = this;
            dropDownForm.Location = PointToScreen(new Point(0, Height));
            dropDownForm.Owner = FindForm();
            dropDownForm.Show();
        }

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit() { }
    }
}
