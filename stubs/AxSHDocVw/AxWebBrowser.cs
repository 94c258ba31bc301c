// Stand-in for the WebBrowser ActiveX wrapper (AxSHDocVw.AxWebBrowser). A browser is not rebuilt here:
// this plain control takes Navigate and shows the address it was sent to.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AxSHDocVw
{
    public class AxWebBrowser : Control, ISupportInitialize
    {
        public AxWebBrowser() { BackColor = SystemColors.Window; }

        /// <summary>The address of the last Navigate.</summary>
        public string LocationURL { get; private set; } = "";
        /// <summary>Script error dialogs off; there are no scripts here.</summary>
        public bool Silent { get; set; }
        public ContainerControl ContainingControl { get; set; }
        public AxHost.State OcxState { get; set; }

        public void Navigate(string url)
        {
            LocationURL = url ?? "";
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, LocationURL, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
