// Stand-in for Infragistics.Win.UltraWinStatusBar on a StatusStrip: text panels and button panels raising ButtonClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinStatusBar
{
    public enum PanelStyle { Text, Button }
    public enum ViewStyle { Default, Office2007 }

    public class UltraStatusPanel
    {
        string text;
        internal ToolStripItem Item;
        public string Key { get; set; }
        /// <summary>
        /// Width is applied only when AddRange adds the panel; later changes do nothing here,
        /// unlike Infragistics, which resizes the panel.
        /// </summary>
        public int Width { get; set; }
        public PanelStyle Style { get; set; }
        /// <summary>
        /// The control is stored but never placed on the bar in this stub; Infragistics hosts it
        /// inside a container panel.
        /// </summary>
        public Control Control { get; set; }
        public string Text { get => text; set { text = value; if (Item != null) Item.Text = value; } }
    }

    public class PanelEventArgs : EventArgs
    {
        public PanelEventArgs(UltraStatusPanel panel) { Panel = panel; }
        public UltraStatusPanel Panel { get; }
    }

    public class StatusPanelsCollection
    {
        readonly UltraStatusBar bar;
        readonly List<UltraStatusPanel> panels = new List<UltraStatusPanel>();
        internal StatusPanelsCollection(UltraStatusBar bar) { this.bar = bar; }
        public UltraStatusPanel this[int index] => panels[index];
        public UltraStatusPanel this[string key] => panels.First(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase));
        public void AddRange(UltraStatusPanel[] items)
        {
            foreach (var p in items)
            {
                if (p.Style == PanelStyle.Button)
                {
                    p.Item = new ToolStripButton();
                    p.Item.Click += (s, e) => bar.OnButtonClick(new PanelEventArgs(p));
                }
                else p.Item = new ToolStripStatusLabel { BorderSides = ToolStripStatusLabelBorderSides.All, BorderStyle = Border3DStyle.SunkenOuter };
                p.Item.Text = p.Text;
                p.Item.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
                if (p.Width > 0) { p.Item.AutoSize = false; p.Item.Width = p.Width; }
                panels.Add(p);
                bar.Items.Add(p.Item);
            }
        }
    }

    public class UltraStatusBar : StatusStrip, ISupportInitialize
    {
        public UltraStatusBar() { Panels = new StatusPanelsCollection(this); }
        public StatusPanelsCollection Panels { get; }
        public Appearance PanelAppearance { get; set; }
        /// <summary>
        /// Only stored; the bar looks the same for either value, unlike Infragistics.
        /// </summary>
        public ViewStyle ViewStyle { get; set; }
        public event EventHandler<PanelEventArgs> ButtonClick;
        protected internal virtual void OnButtonClick(PanelEventArgs e) => ButtonClick?.Invoke(this, e);
        public void BeginInit() { }
        public void EndInit() => PanelAppearance?.ApplyTo(this);
    }
}
