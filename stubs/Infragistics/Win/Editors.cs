// Stand-in for the Infragistics editors (UltraTextEditor, UltraComboEditor, UltraCheckEditor) on Windows Forms controls.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public class ValueListItem
    {
        /// <summary>
        /// DataValue and DisplayText are fixed when the item is made; Infragistics lets both be set
        /// later.
        /// </summary>
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText; }
        public object DataValue { get; }
        public string DisplayText { get; }
        public override string ToString() => DisplayText;
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        Appearance appearance;
        public object Value { get => Text; set { if (!OwnerThread.Run(this, () => Value = value)) Text = value?.ToString() ?? ""; } }
        public Appearance Appearance { get => appearance; set { appearance = value; Apply(); } }
        void Apply()
        {
            if (appearance == null) return;
            appearance.ApplyTo(this);
            if (appearance.TextHAlign != HAlign.Default)
                TextAlign = appearance.TextHAlign == HAlign.Center ? HorizontalAlignment.Center : appearance.TextHAlign == HAlign.Right ? HorizontalAlignment.Right : HorizontalAlignment.Left;
        }
        public void BeginInit() { }
        public void EndInit() => Apply();
        // Mono's Binding throws on text that does not convert; .NET leaves the bound value as it was.
        protected override void OnTextChanged(EventArgs e) { try { base.OnTextChanged(e); } catch (ArgumentException) when (DataBindings.Count > 0) { } }
    }

    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        Appearance appearance;
        public Appearance Appearance { get => appearance; set { appearance = value; appearance?.ApplyTo(this); } }
        public Color BackColorInternal { get; set; }
        /// <summary>
        /// UseAppStyling and BackColorInternal are only stored and nothing reads them, unlike
        /// Infragistics, where UseAppStyling decides whether the application's style library
        /// applies to the control.
        /// </summary>
        public bool UseAppStyling { get; set; }
        public void BeginInit() { }
        public void EndInit() => appearance?.ApplyTo(this);
    }

    // Items of a combo editor: a data value and the text shown for it.
    public class ValueListItemsCollection
    {
        readonly UltraComboEditor owner;
        internal ValueListItemsCollection(UltraComboEditor owner) { this.owner = owner; }
        public int Count => owner.Box.Items.Count;
        public ValueListItem Add(object dataValue) => Add(dataValue, dataValue?.ToString());
        public ValueListItem Add(object dataValue, string displayText)
        {
            var item = new ValueListItem(dataValue, displayText);
            owner.Quietly(() => owner.Box.Items.Add(item));
            return item;
        }
        public void Clear() => owner.Quietly(() => owner.Box.Items.Clear());
    }

    // A combo box whose Value is the data value of the item its text shows; ValueChanged follows the Value.
    public class UltraComboEditor : Control, ISupportInitialize
    {
        internal readonly ComboBox Box = new ComboBox();
        object lastValue, dataSource;
        bool quiet;
        DropDownStyle dropDownStyle;

        public UltraComboEditor()
        {
            SetStyle(ControlStyles.Selectable, false);
            Items = new ValueListItemsCollection(this);
            Controls.Add(Box);
            Box.TextChanged += (s, e) => Changed(true);
            Box.SelectedIndexChanged += (s, e) => Changed(false);
            Box.SizeChanged += (s, e) => Height = Box.Height;
        }

        public ValueListItemsCollection Items { get; }
        public event EventHandler ValueChanged;
        /// <summary>
        /// ValueMember is stored but never read. DataSource adds each list item itself as the data
        /// value and shows its ToString text. Infragistics instead takes the data value from the
        /// ValueMember property and the shown text from DisplayMember.
        /// </summary>
        public string ValueMember { get; set; }

        public DropDownStyle DropDownStyle
        {
            get => dropDownStyle;
            set { dropDownStyle = value; Box.DropDownStyle = value == DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        public override string Text
        {
            get => Box.Text;
            set
            {
                if (OwnerThread.Run(this, () => Text = value)) return;
                int i = IndexOfText(value);
                if (i >= 0) Box.SelectedIndex = i;
                else { Box.SelectedIndex = -1; Box.Text = value ?? ""; }
            }
        }

        public object Value
        {
            get { int i = IndexOfText(Box.Text); return i < 0 ? null : ((ValueListItem)Box.Items[i]).DataValue; }
            set
            {
                if (OwnerThread.Run(this, () => Value = value)) return;
                for (int i = 0; i < Box.Items.Count; i++)
                    if (Equals(((ValueListItem)Box.Items[i]).DataValue, value)) { Box.SelectedIndex = i; return; }
                Text = value?.ToString();
            }
        }

        public int SelectedIndex { get => Box.SelectedIndex; set => Box.SelectedIndex = value; }

        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                Items.Clear();
                if (value is IEnumerable list) foreach (var o in list) Items.Add(o);
            }
        }

        // The selected item when it shows the text, else the first item that does.
        int IndexOfText(string text)
        {
            if (Box.SelectedIndex >= 0 && Box.Items[Box.SelectedIndex].ToString() == text) return Box.SelectedIndex;
            for (int i = 0; i < Box.Items.Count; i++) if (Box.Items[i].ToString() == text) return i;
            return -1;
        }

        internal void Quietly(Action change)
        {
            var text = Box.Text;
            quiet = true;
            try
            {
                change();
                if (Box.DropDownStyle == ComboBoxStyle.DropDown && Box.SelectedIndex < 0 && Box.Text != text) Box.Text = text;
            }
            finally { quiet = false; }
            lastValue = Value;
        }

        void Changed(bool textChanged)
        {
            if (textChanged) OnTextChanged(EventArgs.Empty);
            if (quiet) return;
            var v = Value;
            if (Equals(v, lastValue)) return;
            lastValue = v;
            ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); Height = Box.Height; }
        // The box fills the editor, also after the form's auto-scaling has scaled it as a child (its drop-down button stays in sight).
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); Box.Bounds = new Rectangle(0, 0, ClientSize.Width, Box.Height); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
