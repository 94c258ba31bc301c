/*
 * Shows a modal dialog in which the user builds a formula from typed text, six operator buttons, a
 * list of names from the caller and, optionally, a list of constant names read from a table. The
 * caller passes the names, the starting formula and two flags to ShowDialog, which fills both
 * lists and keeps the names in m_Names. ValidateFormula later checks against those same names when
 * OK is clicked. Every button click and list double-click goes through InsertItem_Click, which
 * writes into the formula box. After OK the trimmed text is read back through Formula; otherwise
 * Formula still holds the starting text.
 */
namespace WaterCost.Win
{
	using CommonCSharp.Const;
	using CustomFormula;
	using System;
	using System.Collections.Specialized;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Drawing;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using WaterCost.Module;

	// 公式定义对话框
    public class FormulaEditDlg : InheritsForms
    {
        // 成员变量
        [AccessedThroughProperty("PanelButtom")]
        private Panel _PanelButtom;

        [AccessedThroughProperty("ButtonOk")]
        private Button _ButtonOk;

		[AccessedThroughProperty("ListBoxConst")]
        private ListBox _ListBoxConst;

        [AccessedThroughProperty("ButtonCancel")]
        private Button _ButtonCancel;

        [AccessedThroughProperty("SplitterV")]
        private Splitter _SplitterV;

        [AccessedThroughProperty("ButtonAdd")]
        private Button _ButtonAdd;

        [AccessedThroughProperty("LabelConst")]
        private Label _LabelConst;

        [AccessedThroughProperty("ButtonRk")]
        private Button _ButtonRk;

        [AccessedThroughProperty("ButtonLk")]
        private Button _ButtonLk;

        [AccessedThroughProperty("PanelRight")]
        private Panel _PanelRight;

        [AccessedThroughProperty("ButtonDiv")]
        private Button _ButtonDiv;
        
        [AccessedThroughProperty("ButtonPower")]
        private Button _ButtonPower;
       
        [AccessedThroughProperty("ButtonSub")]
        private Button _ButtonSub;

        [AccessedThroughProperty("m_List")]
        private ListBox _m_List;

        [AccessedThroughProperty("m_TextBoxFormula")]
        private TextBox _m_TextBoxFormula;

        private IContainer components;

        // 内部集合，用于辅助校验
        private StringCollection m_Names;

        // 是否允许空
        private bool m_AllowEmpty;

        // 公式
        private string m_Formula;

        // 构造
        public FormulaEditDlg()
        {
            // Load and Activated can be hooked before the controls exist, because neither event
            // fires until the form is shown.
            this.Load += new EventHandler(this.FormulaEditDlg_Load);
            this.Activated += new EventHandler(this.FormulaEditDlg_Activated);
            // AttachInsertHandlers must run after InitializeComponent, since it subscribes to
            // controls created there; ButtonOk_Click is instead wired by the ButtonOk setter when
            // InitializeComponent assigns the button.
            this.InitializeComponent();
            this.AttachInsertHandlers();
        }

        // 释放
        protected override void Dispose(bool disposing)
        {
            if ((disposing && ((this.components != null))))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal virtual TextBox m_TextBoxFormula
        {
            get
            {
                return this._m_TextBoxFormula;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._m_TextBoxFormula = value;
            }
        }

        internal virtual Button ButtonOk
        {
            get
            {
                return this._ButtonOk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // The setter moves the Click subscription from the old button to the new one, so
                // reassigning ButtonOk never leaves ButtonOk_Click attached twice or left on a
                // discarded button.
                if ((this._ButtonOk != null))
                {
                    this._ButtonOk.Click -= new EventHandler(this.ButtonOk_Click);
                }
                this._ButtonOk = value;
                if ((this._ButtonOk != null))
                {
                    this._ButtonOk.Click += new EventHandler(this.ButtonOk_Click);
                }
            }
        }

        internal virtual Button ButtonCancel
        {
            get
            {
                return this._ButtonCancel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonCancel = value;
            }
        }

        internal virtual ListBox m_List
        {
            get
            {
                return this._m_List;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._m_List = value;
            }
        }

        internal virtual Button ButtonAdd
        {
            get
            {
                return this._ButtonAdd;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonAdd = value;
            }
        }

        internal virtual Button ButtonSub
        {
            get
            {
                return this._ButtonSub;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonSub = value;
            }
        }

        internal virtual Button ButtonPower
        {
            get
            {
                return this._ButtonPower;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonPower = value;
            }
        }

        internal virtual Button ButtonDiv
        {
            get
            {
                return this._ButtonDiv;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonDiv = value;
            }
        }

        internal virtual Button ButtonLk
        {
            get
            {
                return this._ButtonLk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonLk = value;
            }
        }

        internal virtual Button ButtonRk
        {
            get
            {
                return this._ButtonRk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ButtonRk = value;
            }
        }

        internal virtual Panel PanelButtom
        {
            get
            {
                return this._PanelButtom;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._PanelButtom = value;
            }
        }

        internal virtual Panel PanelRight
        {
            get
            {
                return this._PanelRight;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._PanelRight = value;
            }
        }
        
        internal virtual Label LabelConst
        {
            get
            {
                return this._LabelConst;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._LabelConst = value;
            }
        }
        
        internal virtual ListBox ListBoxConst
        {
            get
            {
                return this._ListBoxConst;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ListBoxConst = value;
            }
        }
        
        internal virtual Splitter SplitterV
        {
            get
            {
                return this._SplitterV;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SplitterV = value;
            }
        }
        
        /// <summary>
        /// Lays out the multiline formula box at the top, OK and Cancel to its right, a row of six
        /// operator buttons below, and a bottom panel with the name list, a splitter and the hidden
        /// constants panel. In the 374-pixel bottom panel, the 133-pixel right panel and 3-pixel
        /// splitter dock right, leaving m_List 374 - 133 - 3 = 238 pixels. Cancel carries
        /// DialogResult.Cancel and closes the dialog by itself; OK is the AcceptButton but has no
        /// DialogResult, so closing on OK depends on ButtonOk_Click. The client area 0x194 by 0xfb
        /// is 404 by 251.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.m_TextBoxFormula = new TextBox();
            this.ButtonOk = new Button();
            this.ButtonCancel = new Button();
            this.m_List = new ListBox();
            this.ButtonAdd = new Button();
            this.ButtonSub = new Button();
            this.ButtonPower = new Button();
            this.ButtonDiv = new Button();
            this.ButtonLk = new Button();
            this.ButtonRk = new Button();
            this.PanelButtom = new Panel();
            this.SplitterV = new Splitter();
            this.PanelRight = new Panel();
            this.LabelConst = new Label();
            this.ListBoxConst = new ListBox();
            this.PanelButtom.SuspendLayout();
            this.PanelRight.SuspendLayout();
            this.SuspendLayout();
            Point location = new Point(14, 10);
            this.m_TextBoxFormula.Location = location;
            this.m_TextBoxFormula.Multiline = true;
            this.m_TextBoxFormula.Name = c.AAyrgOPWg.AGndvYpds("bQBfAFQAZQB4AHQAQgBvAHgARgBvAHIAbQB1AGwAYQA=");
            Size size = new Size(308, 71);
            this.m_TextBoxFormula.Size = size;
            this.m_TextBoxFormula.TabIndex = 0;
            this.m_TextBoxFormula.Text = "";
            this.ButtonOk.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonOk.FlatStyle = FlatStyle.System;
            Point point2 = new Point(330, 15);
            this.ButtonOk.Location = point2;
            this.ButtonOk.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4ATwBrAA==");
            Size size2 = new Size(62, 26);
            this.ButtonOk.Size = size2;
            this.ButtonOk.TabIndex = 1;
            this.ButtonOk.Text = c.AAyrgOPWg.AGndvYpds("bniaWygAJgBPACkA");
            this.ButtonCancel.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonCancel.DialogResult = DialogResult.Cancel;
            this.ButtonCancel.FlatStyle = FlatStyle.System;
            Point point3 = new Point(330, 50);
            this.ButtonCancel.Location = point3;
            this.ButtonCancel.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AQwBhAG4AYwBlAGwA");
            Size size3 = new Size(62, 26);
            this.ButtonCancel.Size = size3;
            this.ButtonCancel.TabIndex = 2;
            this.ButtonCancel.Text = c.AAyrgOPWg.AGndvYpds("1lOIbSgAJgBDACkA");
            this.m_List.Dock = DockStyle.Fill;
            this.m_List.ItemHeight = 12;
            Point point4 = new Point(0, 0);
            this.m_List.Location = point4;
            this.m_List.Name = c.AAyrgOPWg.AGndvYpds("bQBfAEwAaQBzAHQA");
            Size size4 = new Size(238, 124);
            this.m_List.Size = size4;
            this.m_List.TabIndex = 3;
            this.ButtonAdd.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonAdd.FlatStyle = FlatStyle.System;
            Point point5 = new Point(14, 87);
            this.ButtonAdd.Location = point5;
            this.ButtonAdd.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AQQBkAGQA");
            Size size5 = new Size(29, 22);
            this.ButtonAdd.Size = size5;
            this.ButtonAdd.TabIndex = 4;
            this.ButtonAdd.Text = c.AAyrgOPWg.AGndvYpds("KwA=");
            this.ButtonSub.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonSub.FlatStyle = FlatStyle.System;
            Point point6 = new Point(46, 87);
            this.ButtonSub.Location = point6;
            this.ButtonSub.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AUwB1AGIA");
            Size size6 = new Size(29, 22);
            this.ButtonSub.Size = size6;
            this.ButtonSub.TabIndex = 5;
            this.ButtonSub.Text = c.AAyrgOPWg.AGndvYpds("LQA=");
            this.ButtonPower.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonPower.FlatStyle = FlatStyle.System;
            Point point7 = new Point(78, 87);
            this.ButtonPower.Location = point7;
            this.ButtonPower.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AUABvAHcAZQByAA==");
            Size size7 = new Size(29, 22);
            this.ButtonPower.Size = size7;
            this.ButtonPower.TabIndex = 6;
            this.ButtonPower.Text = c.AAyrgOPWg.AGndvYpds("KgA=");
            this.ButtonDiv.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonDiv.FlatStyle = FlatStyle.System;
            Point point8 = new Point(110, 87);
            this.ButtonDiv.Location = point8;
            this.ButtonDiv.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4ARABpAHYA");
            Size size8 = new Size(29, 22);
            this.ButtonDiv.Size = size8;
            this.ButtonDiv.TabIndex = 7;
            this.ButtonDiv.Text = c.AAyrgOPWg.AGndvYpds("LwA=");
            this.ButtonLk.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonLk.FlatStyle = FlatStyle.System;
            Point point9 = new Point(142, 87);
            this.ButtonLk.Location = point9;
            this.ButtonLk.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4ATABrAA==");
            Size size9 = new Size(29, 22);
            this.ButtonLk.Size = size9;
            this.ButtonLk.TabIndex = 8;
            this.ButtonLk.Text = c.AAyrgOPWg.AGndvYpds("KAA=");
            this.ButtonRk.BackColor = Color.FromArgb(((int)(0)), ((int)(236)), ((int)(233)), ((int)(216)));
            this.ButtonRk.FlatStyle = FlatStyle.System;
            Point point10 = new Point(174, 87);
            this.ButtonRk.Location = point10;
            this.ButtonRk.Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AUgBrAA==");
            Size size10 = new Size(29, 22);
            this.ButtonRk.Size = size10;
            this.ButtonRk.TabIndex = 9;
            this.ButtonRk.Text = c.AAyrgOPWg.AGndvYpds("KQA=");
            this.PanelButtom.Controls.Add(this.m_List);
            this.PanelButtom.Controls.Add(this.SplitterV);
            this.PanelButtom.Controls.Add(this.PanelRight);
            Point point11 = new Point(14, 113);
            this.PanelButtom.Location = point11;
            this.PanelButtom.Name = c.AAyrgOPWg.AGndvYpds("UABhAG4AZQBsAEIAdQB0AHQAbwBtAA==");
            Size size11 = new Size(374, 124);
            this.PanelButtom.Size = size11;
            this.PanelButtom.TabIndex = 12;
            this.SplitterV.Dock = DockStyle.Right;
            Point point12 = new Point(238, 0);
            this.SplitterV.Location = point12;
            this.SplitterV.Name = c.AAyrgOPWg.AGndvYpds("UwBwAGwAaQB0AHQAZQByAFYA");
            Size size12 = new Size(3, 124);
            this.SplitterV.Size = size12;
            this.SplitterV.TabIndex = 5;
            this.SplitterV.TabStop = false;
            this.PanelRight.Controls.Add(this.LabelConst);
            this.PanelRight.Controls.Add(this.ListBoxConst);
            this.PanelRight.Dock = DockStyle.Right;
            Point point13 = new Point(241, 0);
            this.PanelRight.Location = point13;
            this.PanelRight.Name = c.AAyrgOPWg.AGndvYpds("UABhAG4AZQBsAFIAaQBnAGgAdAA=");
            Size size13 = new Size(133, 124);
            this.PanelRight.Size = size13;
            this.PanelRight.TabIndex = 6;
            this.PanelRight.Visible = false;
            this.LabelConst.Dock = DockStyle.Fill;
            Point point14 = new Point(0, 0);
            this.LabelConst.Location = point14;
            this.LabelConst.Name = c.AAyrgOPWg.AGndvYpds("TABhAGIAZQBsAEMAbwBuAHMAdAA=");
            Size size14 = new Size(133, 24);
            this.LabelConst.Size = size14;
            this.LabelConst.TabIndex = 5;
            this.LabelConst.Text = c.AAyrgOPWg.AGndvYpds("IAA4Xs+RF1JoiA==");
            this.LabelConst.TextAlign = ContentAlignment.MiddleCenter;
            this.ListBoxConst.Dock = DockStyle.Bottom;
            this.ListBoxConst.ItemHeight = 12;
            Point point15 = new Point(0, 24);
            this.ListBoxConst.Location = point15;
            this.ListBoxConst.Name = c.AAyrgOPWg.AGndvYpds("TABpAHMAdABCAG8AeABDAG8AbgBzAHQA");
            Size size15 = new Size(133, 100);
            this.ListBoxConst.Size = size15;
            this.ListBoxConst.TabIndex = 4;
            this.AcceptButton = this.ButtonOk;
            Size baseSize = new Size(6, 14);
            this.AutoScaleBaseSize = baseSize;
            Size size16 = new Size(0x194, 0xfb);
            this.ClientSize = size16;
            this.Controls.Add(this.PanelButtom);
            this.Controls.Add(this.ButtonRk);
            this.Controls.Add(this.ButtonLk);
            this.Controls.Add(this.ButtonDiv);
            this.Controls.Add(this.ButtonPower);
            this.Controls.Add(this.ButtonSub);
            this.Controls.Add(this.ButtonAdd);
            this.Controls.Add(this.ButtonCancel);
            this.Controls.Add(this.ButtonOk);
            this.Controls.Add(this.m_TextBoxFormula);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = c.AAyrgOPWg.AGndvYpds("RgBvAHIAbQB1AGwAYQBFAGQAaQB0AEQAbABnAA==");
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = c.AAyrgOPWg.AGndvYpds("bFEPXxZ/kY9oVg==");
            this.PanelButtom.ResumeLayout(false);
            this.PanelRight.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        
        private void FormulaEditDlg_Load(object sender, System.EventArgs e)
        {
            // The background follows the configured UI theme each time the form loads.
            if ((Setting.UITheme == UIConfig.UIThemeEnum.Office2003))
            {
                this.BackColor = Color.WhiteSmoke;
            }
            else
            {
                this.BackColor = SystemColors.Control;
            }
        }
        
        // 对话框
        public DialogResult ShowDialog(StringCollection list, string formula, bool bNeedConst, bool allowEmpty)
        {
            // A null formula is treated as empty, so the text box and m_Formula never hold null.
            if ((formula == null))
            {
                this.m_TextBoxFormula.Text = "";
            }
            else
            {
                this.m_TextBoxFormula.Text = formula;
            }
            this.m_AllowEmpty = allowEmpty;
            // m_Formula starts as the initial text, so Formula returns the unchanged input if the
            // dialog is cancelled or closed.
            this.m_Formula = this.m_TextBoxFormula.Text;
            // The caller's collection is kept by reference, so the constant names added below and
            // the later check on OK both act on that same object.
            this.m_Names = list;
            // Clearing first keeps a second call on the same instance from doubling the list
            // entries.
            this.m_List.Items.Clear();
            // 加列表
            if ((((this.m_Names != null) 
                        && (this.m_Names.Count > 0))))
            {
                StringEnumerator enumerator = this.m_Names.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    string name = enumerator.Current;
                    this.m_List.Items.Add(name);
                }
            }
            // 需要常量
            if (bNeedConst)
            {
                this.SplitterV.Visible = true;
                this.PanelRight.Visible = true;
                this.ListBoxConst.Items.Clear();
                
                // GetConstNames returns a one-element array even when its table has no rows, so
                // that single element still goes into m_Names and the list box.
                string[] constNames = this.GetConstNames();
                if ((this.m_Names == null))
                {
                    this.m_Names = new StringCollection();
                }
                int first = 0;
                int index;
                for (index = first; (index <= (constNames.Length - 1)); index = (index + 1))
                {
                    // Constant names are added to the same collection the caller passed in, so the
                    // check on confirm accepts them. The caller's collection keeps these extra
                    // entries after the dialog closes. A null list is replaced by a new collection
                    // before this loop.
                    m_Names.Add(constNames[index]);
                }
                // The list box gets the same names that were just added to m_Names, so a
                // double-clicked constant always passes the name check.
                this.ListBoxConst.Items.AddRange(constNames);
            }
            else
            {
                // Both are hidden here rather than left at their designer state, because the
                // splitter starts visible and a previous call on this instance may have shown the
                // panel.
                this.SplitterV.Visible = false;
                this.PanelRight.Visible = false;
            }
            // Blocks until ButtonOk_Click sets OK or Cancel closes the form, and returns that
            // result to the caller.
            return base.ShowDialog();
        }
        
        /// <summary>
        /// The six operator buttons and both lists share one handler, which tells them apart by
        /// sender.
        /// </summary>
        private void AttachInsertHandlers()
        {
            this.ButtonAdd.Click += new EventHandler(this.InsertItem_Click);
            this.ButtonSub.Click += new EventHandler(this.InsertItem_Click);
            this.ButtonPower.Click += new EventHandler(this.InsertItem_Click);
            this.ButtonDiv.Click += new EventHandler(this.InsertItem_Click);
            this.ButtonLk.Click += new EventHandler(this.InsertItem_Click);
            this.ButtonRk.Click += new EventHandler(this.InsertItem_Click);
            this.m_List.DoubleClick += new EventHandler(this.InsertItem_Click);
            this.ListBoxConst.DoubleClick += new EventHandler(this.InsertItem_Click);
        }
        
        // 点击，加公式信息
        private void InsertItem_Click(object sender, System.EventArgs e)
        {
            // Focus comes first so that SelectedText below replaces the current selection, or
            // inserts at the caret. Example: with text "a" and the caret at its end,
            // double-clicking name "B" gives "aB".
            this.m_TextBoxFormula.Focus();
            if ((sender == this.m_List))
            {
                // A double-click on an empty area of the list leaves SelectedIndex at -1, which is
                // skipped.
                if ((this.m_List.SelectedIndex >= 0))
                {
                    this.m_TextBoxFormula.SelectedText = this.m_List.SelectedItem.ToString();
                }
            }
            else if ((sender == this.ListBoxConst))
            {
                if ((this.ListBoxConst.SelectedIndex >= 0))
                {
                    // A constant replaces the whole formula instead of being inserted at the
                    // caret.
                    this.m_TextBoxFormula.Text = this.ListBoxConst.SelectedItem.ToString();
                }
            }
            else
            {
                // Any other sender is one of the six operator buttons, whose caption text is
                // inserted.
                this.m_TextBoxFormula.SelectedText = ((Control)sender).Text;
            }
        }

        // 公式结果
        public string Formula
        {
            // Holds the initial text until OK passes validation, and the trimmed text afterwards.
            get
            {
                return this.m_Formula;
            }
        }
        
        // 自动聚焦
        private void FormulaEditDlg_Activated(object sender, System.EventArgs e)
        {
            // Putting the caret at the end makes later insertions append unless the user moves it.
            this.m_TextBoxFormula.Focus();
            this.m_TextBoxFormula.SelectionStart = this.m_TextBoxFormula.Text.Length;
        }
        
        
        // 获取所有的计算常量
        private string[] GetConstNames()
        {
            // Reads the cell at column index 2 of every row of the table; each such cell must hold
            // a string for the cast to succeed.
            GljConst constTable = new GljConst(ConstEnum.watercost);
            if ((constTable.MouduleTable.Rows.Count > 0))
            {
                // Array.CreateInstance with a string element type yields the same array as new
                // string[count], which allows the cast below.
                Array array = Array.CreateInstance(typeof(string), constTable.MouduleTable.Rows.Count);
                string[] names = ((string[])(array));
                int first = 0;
                int last = (constTable.MouduleTable.Rows.Count - 1);
                int index = first;
                for (; (index <= last); index = (index + 1))
                {
                    names[index] = (string)constTable.MouduleTable.Rows[index][2];
                }
                return names;
            }
            else
            {
                // With no rows, a single-element array is returned instead of an empty one.
                return new string[] {
                        ""};
            }
        }
        
        // 确定，校验公式
        private void ButtonOk_Click(object sender, System.EventArgs e)
        {
            bool valid = true;
            // The wait cursor covers only the validation and is reset before the outcome is
            // handled.
            this.Cursor = Cursors.WaitCursor;
            // Whitespace-only text counts as empty and is accepted only when the caller allowed an
            // empty formula.
            if ((this.m_TextBoxFormula.Text.Trim().Length == 0))
            {
                valid = this.m_AllowEmpty;
            }
            else
            {
                // The untrimmed text is validated, but the trimmed text is what gets stored.
                valid = FormulaEditDlg.ValidateFormula(this.m_TextBoxFormula.Text, this.m_Names);
            }
            this.Cursor = Cursors.Default;
            if (valid)
            {
                this.m_Formula = this.m_TextBoxFormula.Text.Trim();
                // Setting DialogResult closes the modal dialog and makes ShowDialog return OK.
                this.DialogResult = DialogResult.OK;
            }
            else
            {
                // On failure DialogResult stays unset, so the dialog remains open for the user to
                // correct the formula.
                b.ACJroXLq.ADJV1HnCDmXd(c.AAyrgOPWg.AGndvYpds("RgBPAE0AVQBMAEEAXwBWAEEATABJAEQAXwBFAFIAUgBPAFIA"));
            }
        }
        
        // 验证公式
        public static bool ValidateFormula(string formula, StringCollection list)
        {
            // The parser returns the names used in the formula; a null or empty result rejects it,
            // so a non-empty formula from which no names are extracted is still invalid.
            FormulaParser parser = new FormulaParser();
            string[] names = parser.SetFormula(formula);
            // 无内容
            if (((names == null) 
                        || (names.Length == 0)))
            {
                return false;
            }
            
            // 校验列表
            int first = 0;
            int index;
            int last = (names.Length - 1);
            index = first;
            for (; (index <= last); index = (index + 1))
            {
                // Every extracted name must appear in list, and StringCollection.Contains compares
                // case-sensitively. Example: list {A, B} and names {A, C} fail at C; a null list
                // fails on the first name.
                if (((list == null) || !list.Contains(names[index])))
                {
                    return false;
                }
            }
            
            // Reached only when at least one name was found and all of them are in the list.
            return true;
        }
    }
}
