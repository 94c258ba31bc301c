/*
 * Shows a borderless, topmost, centred splash window with a background image, and checks every 500
 * ms until other code sets ReadyToClose. It then stops its timer and closes itself. The timer
 * starts enabled from InitializeComponent, and the SplashTimer property setter attaches its Tick
 * handler.
 */
namespace WaterCost.Win.Splash {
    internal class SplashForm : WaterCost.Win.InheritsForms {

        public SplashForm() {
            // This is set before InitializeComponent enables the timer, so no tick can see a true
            // value before the caller asks for it.
            readyToClose = false;
            InitializeComponent();
        }

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void SplashTimer_Tick(System.Object sender, System.EventArgs e) {
            if (readyToClose) {
                // Disabling the timer first stops later ticks from calling Close again on a form
                // that is already closing.
                SplashTimer.Enabled = false;
                Close();
            }
        }

        private bool readyToClose;
        /// <summary>
        /// Other code writes this flag. The change takes effect on the next timer tick, so closing
        /// can lag by up to one 500 ms interval.
        /// </summary>
        public bool ReadyToClose {
            get {
                return readyToClose;
            }

            set {
                readyToClose = value;
            }
        }



        #region 載入 Windows Form 設計工具產生的程式碼
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SplashForm));
            SplashTimer = new System.Windows.Forms.Timer(components);
            Label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            SplashTimer.Enabled = true;
            SplashTimer.Interval = 500;
            ((System.Windows.Forms.Control)Label1).BackColor = System.Drawing.Color.White;
            ((System.Windows.Forms.Control)Label1).Font = new System.Drawing.Font(c.AAyrgOPWg.AGndvYpds("0Z5TTw=="), 14.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            System.Windows.Forms.Label splashLabel1 = Label1;
            System.Drawing.Point location = new System.Drawing.Point(264, 200);
            ((System.Windows.Forms.Control)splashLabel1).Location = location;
            ((System.Windows.Forms.Control)Label1).Name = c.AAyrgOPWg.AGndvYpds("TABhAGIAZQBsADEA");
            System.Windows.Forms.Label splashLabel2 = Label1;
            System.Drawing.Size size = new System.Drawing.Size(88, 24);
            ((System.Windows.Forms.Control)splashLabel2).Size = size;
            ((System.Windows.Forms.Control)Label1).TabIndex = 0;
            ((System.Windows.Forms.Control)Label1).Text = c.AAyrgOPWg.AGndvYpds("MgAwADAANwAuADEAMAA=");
            ((System.Windows.Forms.Control)Label1).Visible = false;
            AutoScale = false;
            SplashForm formScale = this;
            size = new System.Drawing.Size(6, 14);
            formScale.AutoScaleBaseSize = size;
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject(c.AAyrgOPWg.AGndvYpds("JAB0AGgAaQBzAC4AQgBhAGMAawBnAHIAbwB1AG4AZABJAG0AYQBnAGUA"))));
            SplashForm formClient = this;
            size = new System.Drawing.Size(640, 480);
            formClient.ClientSize = size;
            ControlBox = false;
            this.Controls.Add((System.Windows.Forms.Control)Label1);
            this.Cursor = System.Windows.Forms.Cursors.AppStarting;
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            Icon = ((System.Drawing.Icon)(resources.GetObject(c.AAyrgOPWg.AGndvYpds("JAB0AGgAaQBzAC4ASQBjAG8AbgA="))));
            this.Name = c.AAyrgOPWg.AGndvYpds("UwBwAGwAYQBzAGgARgBvAHIAbQBFAHgA");
            ShowInTaskbar = false;
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = c.AAyrgOPWg.AGndvYpds("L1SoUg==");
            TopMost = true;
            this.ResumeLayout(false);
        }

        //NOTE: 以下為 Windows Form 設計工具所需的項目
        //可以使用 Windows Form 設計工具進行修改。
        //請不要使用程式碼編輯器進行修改。
        internal virtual System.Windows.Forms.Timer SplashTimer {
            get {
                return _SplashTimer;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Detaches the handler from the old timer and attaches it to the new one, so
                // replacing the timer never leaves two timers driving SplashTimer_Tick.
                if (_SplashTimer != null) {
                    _SplashTimer.Tick -= new System.EventHandler(SplashTimer_Tick);
                }
                _SplashTimer = value;
                if (_SplashTimer != null) {
                    _SplashTimer.Tick += new System.EventHandler(SplashTimer_Tick);
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("SplashTimer")]
        private System.Windows.Forms.Timer _SplashTimer;
        internal virtual System.Windows.Forms.Label Label1 {
            get {
                return _Label1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (_Label1 != null) {
                }
                _Label1 = value;
                if (_Label1 != null) {
                }
            }
        }
        [System.Runtime.CompilerServices.AccessedThroughProperty("Label1")]
        private System.Windows.Forms.Label _Label1;
        #endregion
    }
}
