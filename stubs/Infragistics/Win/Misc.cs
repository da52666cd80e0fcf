// Stand-in for Infragistics.Win.Misc (UltraButton, UltraPanel, UltraSplitter) on Windows Forms controls.
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public class UltraButton : Button { }

    public class UltraPanel : Control
    {
        UIElementBorderStyle borderStyle;
        public UltraPanel() { SetStyle(ControlStyles.Selectable, false); Controls.Add(ClientArea); }
        public Panel ClientArea { get; } = new Panel { Dock = DockStyle.Fill };
        protected override void OnSizeChanged(System.EventArgs e) { ClientArea.Bounds = DisplayRectangle; base.OnSizeChanged(e); }
        public UIElementBorderStyle BorderStyle
        {
            get => borderStyle;
            // Only Solid draws a border in this stub; Infragistics also draws its other border
            // styles, which show none here.
            set { borderStyle = value; ClientArea.BorderStyle = value == UIElementBorderStyle.Solid ? System.Windows.Forms.BorderStyle.FixedSingle : System.Windows.Forms.BorderStyle.None; }
        }
    }

    public class UltraSplitter : Splitter
    {
        public int RestoreExtent { get; set; }
    }
}
