// Stand-in for Infragistics.Win.AppStyling (application style library loading and the styler of plain controls): styling only.
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace Infragistics.Win.AppStyling
{
    public static class StyleManager
    {
        /// <summary>
        /// Ignores the stream here, whereas Infragistics loads and applies the style library it
        /// holds.
        /// </summary>
        public static void Load(Stream stream) { }
    }
}

namespace Infragistics.Win.AppStyling.Runtime
{
    public enum ApplyAppStyling { Default, On, Off }

    public class InboxControlStyleSettings
    {
        public InboxControlStyleSettings(DefaultableBoolean useAppStyling) { }
    }

    public class InboxControlStyler : Component, ISupportInitialize
    {
        public InboxControlStyler(IContainer container) { container.Add(this); }
        public ApplyAppStyling ApplyAppStyling { get; set; }
        public void SetStyleSettings(Control control, InboxControlStyleSettings settings) { }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
