// Stand-in for the Infragistics WPF property grid (XamPropertyGrid) and its XAML namespace mapping.
using System;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.infragistics.com/xaml", "Infragistics.Controls.Editors")]

namespace Infragistics.Controls.Editors
{
    public class XamPropertyGrid : Control
    {
        public object SelectedObject { get; set; }
        public bool IsCategorized { get; set; }
        /// <summary>
        /// Never raised in this stub, which shows no grid; the real grid raises it when a value is
        /// edited.
        /// </summary>
        public event EventHandler<PropertyItemEventArgs> PropertyItemValueChanged;
    }

    public class PropertyItemEventArgs : EventArgs
    {
        public PropertyItemEventArgs(PropertyItem item) { PropertyItem = item; }
        public PropertyItem PropertyItem { get; }
    }

    public class PropertyItem
    {
        public PropertyItem(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; }
    }
}
