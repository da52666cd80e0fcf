// Stand-in for Infragistics.Win.UltraWinToolTip on the Windows Forms ToolTip.
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipInfo
    {
        /// <summary>
        /// Title, image and enabled are ignored here; Infragistics shows the title and image.
        /// </summary>
        public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled) { ToolTipText = toolTipText; }
        public string ToolTipText { get; set; }
    }

    public class UltraToolTipManager : Component
    {
        readonly ToolTip tip = new ToolTip();
        public UltraToolTipManager(IContainer container) { container.Add(this); }
        public Control ContainingControl { get; set; }
        public void SetUltraToolTip(Control control, UltraToolTipInfo info) => tip.SetToolTip(control, info.ToolTipText);
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }
}
