/*
 * Options dialog with a tree of categories on the left and a panel on the right that holds one
 * settings control per category. Load builds the tree nodes, tags each node with its control and
 * adds that control to the panel. Selecting a node hides every panel control, lets the chosen one
 * load its values and then shows it. OK asks every tagged control to save, and disposing the form
 * disposes those controls through the same tags. The tagged controls must implement ISubOption,
 * because selection and OK both cast to it.
 */
namespace WaterCost.Win {
    public class ToolOption : InheritsForms {

        public ToolOption(System.Windows.Forms.Form owner) {
            // Load is wired before InitializeComponent, but the handler runs only when the form is
            // shown, and by then ownerForm has been stored.
            base.Load += new System.EventHandler(ToolOption_Load);
            InitializeComponent();
            ownerForm = owner;
        }

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing) {
            // The option controls are disposed first through the tree's node tags, which needs
            // TreeViewOption to still exist, and the designer container is disposed after them.
            if (disposing) {
                DisposeOptions();
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private System.Windows.Forms.Form ownerForm;
        private System.ComponentModel.IContainer components;

        #region 載入 Windows Form 設計工具產生的程式碼
        //Required by the Windows Form Designer
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ToolOption));
            TreeViewOption = new System.Windows.Forms.TreeView();
            ImageListOption = new System.Windows.Forms.ImageList(components);
            Label_Line = new System.Windows.Forms.Label();
            ButtonOk = new System.Windows.Forms.Button();
            ButtonCancel = new System.Windows.Forms.Button();
            PanelOption = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            TreeViewOption.ImageList = ImageListOption;
            System.Windows.Forms.TreeView treeView1 = TreeViewOption;
            System.Drawing.Point location = new System.Drawing.Point(5, 5);
            ((System.Windows.Forms.Control)treeView1).Location = location;
            ((System.Windows.Forms.Control)TreeViewOption).Name = c.AAyrgOPWg.AGndvYpds("VAByAGUAZQBWAGkAZQB3AE8AcAB0AGkAbwBuAA==");
            TreeViewOption.SelectedImageIndex = 1;
            TreeViewOption.ShowRootLines = false;
            System.Windows.Forms.TreeView treeView2 = TreeViewOption;
            System.Drawing.Size size = new System.Drawing.Size(151, 277);
            ((System.Windows.Forms.Control)treeView2).Size = size;
            ((System.Windows.Forms.Control)TreeViewOption).TabIndex = 0;
            System.Windows.Forms.ImageList imageList = ImageListOption;
            size = new System.Drawing.Size(16, 16);
            imageList.ImageSize = size;
            ImageListOption.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject(c.AAyrgOPWg.AGndvYpds("SQBtAGEAZwBlAEwAaQBzAHQATwBwAHQAaQBvAG4ALgBJAG0AYQBnAGUAUwB0AHIAZQBhAG0A"))));
            ImageListOption.TransparentColor = System.Drawing.Color.White;
            Label_Line.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            Label_Line.FlatStyle = System.Windows.Forms.FlatStyle.System;
            System.Windows.Forms.Label lineLabel1 = Label_Line;
            location = new System.Drawing.Point(167, 280);
            ((System.Windows.Forms.Control)lineLabel1).Location = location;
            ((System.Windows.Forms.Control)Label_Line).Name = c.AAyrgOPWg.AGndvYpds("TABhAGIAZQBsAF8ATABpAG4AZQA=");
            System.Windows.Forms.Label lineLabel2 = Label_Line;
            size = new System.Drawing.Size(422, 2);
            ((System.Windows.Forms.Control)lineLabel2).Size = size;
            ((System.Windows.Forms.Control)Label_Line).TabIndex = 1;
            ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            ((System.Windows.Forms.ButtonBase)ButtonOk).FlatStyle = System.Windows.Forms.FlatStyle.System;
            System.Windows.Forms.Button okButton = ButtonOk;
            location = new System.Drawing.Point(420, 293);
            ((System.Windows.Forms.Control)okButton).Location = location;
            ((System.Windows.Forms.Control)ButtonOk).Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4ATwBrAA==");
            ((System.Windows.Forms.Control)ButtonOk).TabIndex = 2;
            ((System.Windows.Forms.Control)ButtonOk).Text = c.AAyrgOPWg.AGndvYpds("bniaWw==");
            ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            ((System.Windows.Forms.ButtonBase)ButtonCancel).FlatStyle = System.Windows.Forms.FlatStyle.System;
            System.Windows.Forms.Button cancelButton = ButtonCancel;
            location = new System.Drawing.Point(506, 293);
            ((System.Windows.Forms.Control)cancelButton).Location = location;
            ((System.Windows.Forms.Control)ButtonCancel).Name = c.AAyrgOPWg.AGndvYpds("QgB1AHQAdABvAG4AQwBhAG4AYwBlAGwA");
            ((System.Windows.Forms.Control)ButtonCancel).TabIndex = 3;
            ((System.Windows.Forms.Control)ButtonCancel).Text = c.AAyrgOPWg.AGndvYpds("1lOIbQ==");
            System.Windows.Forms.Panel panel1 = PanelOption;
            location = new System.Drawing.Point(167, 5);
            ((System.Windows.Forms.Control)panel1).Location = location;
            ((System.Windows.Forms.Control)PanelOption).Name = c.AAyrgOPWg.AGndvYpds("UABhAG4AZQBsAE8AcAB0AGkAbwBuAA==");
            System.Windows.Forms.Panel panel2 = PanelOption;
            size = new System.Drawing.Size(422, 271);
            ((System.Windows.Forms.Control)panel2).Size = size;
            ((System.Windows.Forms.Control)PanelOption).TabIndex = 5;
            AcceptButton = ButtonOk;
            ToolOption formScale = this;
            size = new System.Drawing.Size(6, 14);
            formScale.AutoScaleBaseSize = size;
            CancelButton = ButtonCancel;
            ToolOption formClient = this;
            size = new System.Drawing.Size(601, 327);
            formClient.ClientSize = size;
            this.Controls.Add((System.Windows.Forms.Control)PanelOption);
            this.Controls.Add((System.Windows.Forms.Control)ButtonCancel);
            this.Controls.Add((System.Windows.Forms.Control)ButtonOk);
            this.Controls.Add((System.Windows.Forms.Control)Label_Line);
            this.Controls.Add((System.Windows.Forms.Control)TreeViewOption);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            this.Name = c.AAyrgOPWg.AGndvYpds("VABvAG8AbABPAHAAdABpAG8AbgA=");
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = c.AAyrgOPWg.AGndvYpds("CZB5mA==");
            this.ResumeLayout(false);
        }

        //NOTE: 以下為 Windows Form 設計工具所需的項目
        //可以使用 Windows Form 設計工具進行修改。
        //請不要使用程式碼編輯器進行修改。
        internal virtual System.Windows.Forms.TreeView TreeViewOption {
            get {
                return _TreeViewOption;
            }
            // Synchronized makes the setter lock on this form instance while it swaps the handler.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Moves the AfterSelect handler from the old tree to the new one, so assigning the
                // tree in InitializeComponent is what connects selection handling.
                if (_TreeViewOption != null) {
                    _TreeViewOption.AfterSelect -= new System.Windows.Forms.TreeViewEventHandler(TreeViewOption_AfterSelect);
                }
                _TreeViewOption = value;
                if (_TreeViewOption != null) {
                    _TreeViewOption.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(TreeViewOption_AfterSelect);
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("TreeViewOption")]
        private System.Windows.Forms.TreeView _TreeViewOption;
        internal virtual System.Windows.Forms.Label Label_Line {
            get {
                return _Label_Line;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (_Label_Line != null) {
                }
                _Label_Line = value;
                if (_Label_Line != null) {
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("Label_Line")]
        private System.Windows.Forms.Label _Label_Line;
        internal virtual System.Windows.Forms.Button ButtonOk {
            get {
                return _ButtonOk;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Same rewiring for Click. Together with the DialogResult.OK set in
                // InitializeComponent, a click runs ButtonOk_Click and a modal dialog returns OK.
                if (_ButtonOk != null) {
                    ((System.Windows.Forms.Control)_ButtonOk).Click -= new System.EventHandler(ButtonOk_Click);
                }
                _ButtonOk = value;
                if (_ButtonOk != null) {
                    ((System.Windows.Forms.Control)_ButtonOk).Click += new System.EventHandler(ButtonOk_Click);
                }
            }
        }

        [System.Runtime.CompilerServices.AccessedThroughProperty("ButtonOk")]
        private System.Windows.Forms.Button _ButtonOk;
        internal virtual System.Windows.Forms.Button ButtonCancel {
            get {
                return _ButtonCancel;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (_ButtonCancel != null) {
                }
                _ButtonCancel = value;
                if (_ButtonCancel != null) {
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("ButtonCancel")]
        private System.Windows.Forms.Button _ButtonCancel;
        internal virtual System.Windows.Forms.Panel PanelOption {
            get {
                return _PanelOption;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (_PanelOption != null) {
                }
                _PanelOption = value;
                if (_PanelOption != null) {
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("PanelOption")]
        private System.Windows.Forms.Panel _PanelOption;
        internal virtual System.Windows.Forms.ImageList ImageListOption {
            get {
                return _ImageListOption;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (_ImageListOption != null) {
                }
                _ImageListOption = value;
                if (_ImageListOption != null) {
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("ImageListOption")]
        private System.Windows.Forms.ImageList _ImageListOption;
        #endregion

        /// <summary>
        /// 載入「設定」畫面設定項目
        /// </summary>
        /// <param name="sender">原本設計師產生的預設參數，可忽略</param>
        /// <param name="e">原本設計師產生的預設參數，可忽略</param>
        /// <remarks></remarks>
        private void ToolOption_Load(object sender, System.EventArgs e) {
            // The Office2003 theme gets a WhiteSmoke background; any other theme uses the system
            // control colour.
            if ((Setting.UITheme) == UIConfig.UIThemeEnum.Office2003) {
                BackColor = System.Drawing.Color.WhiteSmoke;
            } else {
                BackColor = System.Drawing.SystemColors.Control;
            }

            System.Windows.Forms.Control optionControl;
            System.Windows.Forms.TreeNode node;
            // nodes points at the tree's root collection, so adding to it adds root-level nodes.
            System.Windows.Forms.TreeNodeCollection nodes = TreeViewOption.Nodes;

            //User Interface
            node = new System.Windows.Forms.TreeNode((WaterCost.Win.Resources.Res.Instance)[c.AAyrgOPWg.AGndvYpds("VABPAE8ATABfAE8AUABUAEkATwBOAF8ATgBPAEQARQBfADAAMQA=")]);
            // The UI page is given the owner form, and the node tag and the panel both hold this
            // same control instance.
            optionControl = new Option_UI(ownerForm);
            node.Tag = optionControl;
            PanelOption.Controls.Add(optionControl);
            nodes.Add(node);

            //Login
            node = new System.Windows.Forms.TreeNode((WaterCost.Win.Resources.Res.Instance)[c.AAyrgOPWg.AGndvYpds("VABPAE8ATABfAE8AUABUAEkATwBOAF8ATgBPAEQARQBfADAAMgA=")]);
            // The login page's flag compares the owner's full runtime type name with a fixed
            // string. It is false only when the two match exactly, and true for any other owner
            // type.
            optionControl = new Option_Login(!((object)(ownerForm)).GetType().ToString().Equals(c.AAyrgOPWg.AGndvYpds("VwBhAHQAZQByAEMAbwBzAHQALgBGAG8AdQBuAGQAYQB0AGkAbwBuAC4ARgBvAHIAbQBGAG8AdQBuAGQAYQB0AGkAbwBuAA==")));
            PanelOption.Controls.Add(optionControl);
            node.Tag = optionControl;
            nodes.Add(node);
            nodes = null;
        }

        /// <summary>
        /// 釋放設定項目所佔用的資源
        /// </summary>
        /// <remarks></remarks>
        private void DisposeOptions() {
            // Walks only the top-level nodes, which covers every node because Load adds nodes only
            // at the root.
            foreach (System.Windows.Forms.TreeNode node in TreeViewOption.Nodes) {
                if (node.Tag != null) {
                    ((System.Windows.Forms.Control)node.Tag).Dispose();
                }
            }
        }
        /// <summary>
        /// 選擇某個設定項目時，需顯示或隱藏哪個控制項
        /// </summary>
        /// <param name="sender">可忽略，原本設計師產生的預設參數</param>
        /// <param name="e">可忽略，原本設計師產生的預設參數</param>
        /// <remarks></remarks>
        private void TreeViewOption_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e) {
            // Hiding all panel controls first leaves only the selected page visible; selecting a
            // node without a tag leaves the panel empty.
            foreach (System.Windows.Forms.Control control in PanelOption.Controls) {
                control.Visible = false;
            }
            // LoadOption is called on every selection, not just the first, and always before the
            // control becomes visible.
            if (e.Node.Tag != null) {
                ((ISubOption)e.Node.Tag).LoadOption();
                ((System.Windows.Forms.Control)e.Node.Tag).Visible = true;
            }
        }

        /// <summary>
        /// 存檔
        /// </summary>
        /// <param name="sender">可忽略，原本設計師產生的預設參數</param>
        /// <param name="e">可忽略，原本設計師產生的預設參數</param>
        /// <remarks></remarks>
        private void ButtonOk_Click(object sender, System.EventArgs e) {
            // Every tagged page saves, not only the visible one, including pages never selected
            // and so never passed through LoadOption.
            foreach (System.Windows.Forms.TreeNode node in TreeViewOption.Nodes) {
                if (node.Tag != null) {
                    ((ISubOption)node.Tag).SaveOption();
                }
            }
        }
    }
}
