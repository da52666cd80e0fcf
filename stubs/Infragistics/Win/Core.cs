// Stand-in for the shared types of Infragistics.Win (appearances, font data, plain enums, editor buttons).
using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;

namespace Infragistics.Win
{
    // The controls change their window only on the thread that owns it, as Windows does for the real ones:
    // work asked for from another thread runs there, and that thread waits for it.
    internal static class OwnerThread
    {
        internal static bool Run(Control control, Action work)
        {
            if (!control.InvokeRequired || !control.IsHandleCreated) return false;
            // Mono wraps what the work throws; the caller gets it as it was thrown, as with .NET's Invoke.
            try { control.Invoke(work); }
            catch (TargetInvocationException e) when (e.InnerException != null) { ExceptionDispatchInfo.Capture(e.InnerException).Throw(); }
            return true;
        }
    }

    public enum DefaultableBoolean { Default, True, False }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum HeaderStyle { Default, Standard, XPThemed }
    public enum UIElementBorderStyle { Default, None, Solid }
    public enum DropDownStyle { Default, DropDown, DropDownList }
    public enum ToolTipImage { Default, None }

    public class FontData
    {
        public DefaultableBoolean Bold { get; set; }
        public DefaultableBoolean Italic { get; set; }
        public DefaultableBoolean Underline { get; set; }
        public DefaultableBoolean Strikeout { get; set; }
        public string BoldAsString { get => Bold.ToString(); set => Bold = Parse(value); }
        public string ItalicAsString { get => Italic.ToString(); set => Italic = Parse(value); }
        public string UnderlineAsString { get => Underline.ToString(); set => Underline = Parse(value); }
        public string StrikeoutAsString { get => Strikeout.ToString(); set => Strikeout = Parse(value); }
        public string Name { get; set; }
        public float SizeInPoints { get; set; }

        static DefaultableBoolean Parse(string s) => (DefaultableBoolean)Enum.Parse(typeof(DefaultableBoolean), s, true);

        // The font these data make from a base font; the base font itself when nothing is set.
        public Font ToFont(Font baseFont)
        {
            if (Name == null && SizeInPoints <= 0 && Bold == 0 && Italic == 0 && Underline == 0 && Strikeout == 0) return baseFont;
            var style = baseFont.Style;
            style = Flag(style, FontStyle.Bold, Bold);
            style = Flag(style, FontStyle.Italic, Italic);
            style = Flag(style, FontStyle.Underline, Underline);
            style = Flag(style, FontStyle.Strikeout, Strikeout);
            return new Font(Name ?? baseFont.FontFamily.Name, SizeInPoints > 0 ? SizeInPoints : baseFont.SizeInPoints, style, GraphicsUnit.Point);
        }

        static FontStyle Flag(FontStyle s, FontStyle f, DefaultableBoolean b) =>
            b == DefaultableBoolean.True ? s | f : b == DefaultableBoolean.False ? s & ~f : s;
    }

    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public Cursor Cursor { get; set; }
        public object Image { get; set; }
        public FontData FontData { get; } = new FontData();
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public string TextHAlignAsString { get => TextHAlign.ToString(); set => TextHAlign = (HAlign)Enum.Parse(typeof(HAlign), value, true); }
        public string TextVAlignAsString { get => TextVAlign.ToString(); set => TextVAlign = (VAlign)Enum.Parse(typeof(VAlign), value, true); }

        // Puts the colours, font and cursor that are set on a Windows Forms control.
        public void ApplyTo(Control c)
        {
            if (!BackColor.IsEmpty) c.BackColor = BackColor;
            if (!ForeColor.IsEmpty) c.ForeColor = ForeColor;
            if (Cursor != null) c.Cursor = Cursor;
            var f = FontData.ToFont(c.Font);
            if (f != c.Font) c.Font = f;
        }
    }

    public class EditorButton
    {
        public EditorButton(string key) { Key = key; }
        public string Key { get; set; }
        public Appearance Appearance { get; } = new Appearance();
    }

    public class EditorButtonEventArgs : EventArgs
    {
        public EditorButtonEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }

    // The text box a cell edits in.
    public class EmbeddableTextBoxWithUIPermissions : TextBox { }
}
