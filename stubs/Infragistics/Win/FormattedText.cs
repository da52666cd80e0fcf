// Stand-in for Infragistics.Win.FormattedLinkLabel (UltraFormattedTextEditor showing its formatted Value as plain text)
// and the UltraWinScrollBar display style.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Infragistics.Win.UltraWinScrollBar;

namespace Infragistics.Win.UltraWinScrollBar
{
    public enum ScrollBarDisplayStyle { Default, ScrollableAsRequired }
}

namespace Infragistics.Win.FormattedLinkLabel
{
    public class EditorButtonsCollection : Collection<EditorButton>
    {
        internal Action<EditorButton> Added;
        protected override void InsertItem(int index, EditorButton item) { base.InsertItem(index, item); Added?.Invoke(item); }
    }

    public class UltraFormattedTextEditor : TextBox
    {
        object value;
        Appearance appearance;

        public UltraFormattedTextEditor()
        {
            Multiline = true;
            ReadOnly = true;
            BackColor = SystemColors.Window;
            ScrollBars = ScrollBars.Vertical;
            ButtonsRight.Added = b =>
            {
                var button = new Button { Dock = DockStyle.Right, Width = 22, Image = b.Appearance.Image as Image, Text = b.Appearance.Image == null ? b.Key : "" };
                button.Click += (s, e) => { Focus(); SelectAll(); EditorButtonClick?.Invoke(this, new EditorButtonEventArgs(b)); };
                Controls.Add(button);
            };
        }

        public object Value { get => value; set { this.value = value; Text = Plain(value?.ToString()); } }
        public Appearance Appearance { get => appearance; set { appearance = value; appearance?.ApplyTo(this); } }
        public bool UseAppStyling { get; set; }
        public EditorButtonsCollection ButtonsRight { get; } = new EditorButtonsCollection();
        /// <summary>
        /// Only stored: the vertical scroll bar set in the constructor always shows, whereas
        /// ScrollableAsRequired in Infragistics shows it only when the text overflows.
        /// </summary>
        public ScrollBarDisplayStyle ScrollBarDisplayStyle { get; set; }
        public event EventHandler<EditorButtonEventArgs> EditorButtonClick;

        // Formatted text is an HTML-like markup: line-breaking tags become new lines, other tags are dropped.
        static string Plain(string s)
        {
            if (s == null) return "";
            s = Regex.Replace(s, @"<br\s*/?>|</p>|</div>|</li>", "\n", RegexOptions.IgnoreCase);
            s = WebUtility.HtmlDecode(Regex.Replace(s, "<[^>]*>", ""));
            return Regex.Replace(s, "\r?\n", "\r\n");
        }
    }

    /// <summary>
    /// An empty control that shows no text, unlike Infragistics, which renders formatted text with
    /// links.
    /// </summary>
    public class UltraFormattedLinkLabel : Control { }
}
