// Stand-in for the Infragistics conditional-formatting dialog (Infragistics.Win.SupportDialogs.ConditionalFormatting):
// one rule (operator, value, colours) added in front of the column's existing ones.
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

namespace Infragistics.Win.SupportDialogs.ConditionalFormatting
{
    public class ConditionValueAppearanceForm : Form
    {
        readonly UltraGridColumn column;
        readonly ComboBox op = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(12, 32), Width = 150 };
        readonly TextBox value = new TextBox { Location = new Point(170, 32), Width = 170 };
        readonly Label sample = new Label { Text = "Sample", TextAlign = ContentAlignment.MiddleCenter, BorderStyle = BorderStyle.FixedSingle, Location = new Point(12, 70), Size = new Size(150, 24), BackColor = Color.Yellow, ForeColor = Color.Black };

        public ConditionValueAppearanceForm(UltraGridColumn column)
        {
            this.column = column;
            Text = "Conditional Formatting - " + column.Header.Caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(352, 146);
            op.Items.AddRange(Enum.GetNames(typeof(ConditionOperator)).Cast<object>().ToArray());
            op.SelectedIndex = 0;
            var back = new Button { Text = "Back Colour...", Location = new Point(170, 70), Width = 84 };
            var fore = new Button { Text = "Fore Colour...", Location = new Point(256, 70), Width = 84 };
            back.Click += (s, e) => sample.BackColor = Pick(sample.BackColor);
            fore.Click += (s, e) => sample.ForeColor = Pick(sample.ForeColor);
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(184, 110) };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(265, 110) };
            ok.Click += (s, e) => Build();
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.AddRange(new Control[] { new Label { Text = "When the value", Location = new Point(12, 12), AutoSize = true }, op, value, sample, back, fore, ok, cancel });
        }

        public ConditionValueAppearance ConditionValueAppearance { get; private set; }

        Color Pick(Color current)
        {
            using (var d = new ColorDialog { Color = current })
                return d.ShowDialog(this) == DialogResult.OK ? d.Color : current;
        }

        void Build()
        {
            var type = Nullable.GetUnderlyingType(column.DataType) ?? column.DataType;
            object v = value.Text;
            try { if (type != typeof(string) && type != typeof(object)) v = Convert.ChangeType(value.Text, type, CultureInfo.CurrentCulture); }
            catch (Exception) { type = typeof(string); }
            var condition = new OperatorCondition((ConditionOperator)Enum.Parse(typeof(ConditionOperator), (string)op.SelectedItem), v, false, type);
            var appearance = new Appearance { BackColor = sample.BackColor, ForeColor = sample.ForeColor };
            var old = column.ValueBasedAppearance;
            // The existing rules are kept as they are and cannot be edited or removed in this
            // form, unlike the Infragistics dialog, which edits the whole list of conditions.
            ConditionValueAppearance = new ConditionValueAppearance(
                new ICondition[] { condition }.Concat(old?.Conditions ?? new ICondition[0]).ToArray(),
                new[] { appearance }.Concat(old?.Appearances ?? new Appearance[0]).ToArray());
        }
    }
}
