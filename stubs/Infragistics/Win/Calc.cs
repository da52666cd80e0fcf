// Stand-in for the Infragistics calc manager (Infragistics.Win.UltraWinCalcManager) and its formula engine
// (Infragistics.Win.CalcEngine): a grid column's formula is evaluated through DataColumn.Expression.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using Infragistics.Win.UltraWinGrid;

namespace Infragistics.Win.UltraWinCalcManager
{
    // A grid with a calc manager computes the Formula of its columns.
    public class UltraCalcManager : Component
    {
    }
}

namespace Infragistics.Win.CalcEngine
{
    // One formula column: a one-row DataTable holds the referenced cells and an expression column computes the result.
    internal class FormulaEvaluator
    {
        readonly UltraGridColumn target;
        readonly DataTable table;
        readonly DataColumn result;
        readonly List<KeyValuePair<UltraGridColumn, DataColumn>> refs = new List<KeyValuePair<UltraGridColumn, DataColumn>>();

        internal FormulaEvaluator(UltraGridColumn target)
        {
            this.target = target;
            try
            {
                var names = new List<string>();
                var expression = Translate(target.Formula, names);
                table = new DataTable();
                foreach (var n in names.Distinct(StringComparer.OrdinalIgnoreCase))
                {
                    var c = target.Band.Columns.Find(n);
                    if (c == null || c == target) throw new ArgumentException("Unknown column in formula: " + n);
                    refs.Add(new KeyValuePair<UltraGridColumn, DataColumn>(c, table.Columns.Add(c.Key, Nullable.GetUnderlyingType(c.DataType) ?? c.DataType)));
                }
                result = table.Columns.Add("\u0001", typeof(object), expression);
                table.Rows.Add(table.NewRow());
            }
            catch (Exception) { table = null; }
        }

        internal object Evaluate(UltraGridRow row)
        {
            // An unknown or self-referencing column, or an expression the DataTable rejects, left
            // table null in the constructor. Every row then gets DBNull here instead of the
            // formula error that Infragistics shows.
            if (table == null) return DBNull.Value;
            try
            {
                var r = table.Rows[0];
                r.BeginEdit();
                foreach (var p in refs)
                {
                    var v = row.Cells[p.Key].Value;
                    r[p.Value] = Values.IsNull(v) ? DBNull.Value : v;
                }
                r.EndEdit();
                var value = r[result];
                var t = target.DataType;
                t = Nullable.GetUnderlyingType(t) ?? t;
                if (!Values.IsNull(value) && t != typeof(object) && !t.IsInstanceOfType(value)) value = Convert.ChangeType(value, t, CultureInfo.CurrentCulture);
                return value;
            }
            catch (Exception) { return DBNull.Value; }
        }

        // The formula's syntax to DataColumn.Expression: [path/COLUMN] -> [COLUMN], "text" -> 'text', & -> +, != -> <>, if( -> IIF(.
        internal static string Translate(string formula, List<string> names)
        {
            var sb = new StringBuilder();
            int i = 0;
            while (i < formula.Length)
            {
                char ch = formula[i];
                if (ch == '"')
                {
                    var lit = new StringBuilder();
                    int j = i + 1;
                    for (; j < formula.Length; j++)
                    {
                        if (formula[j] == '"' && j + 1 < formula.Length && formula[j + 1] == '"') { lit.Append('"'); j++; }
                        else if (formula[j] == '"') break;
                        else lit.Append(formula[j]);
                    }
                    sb.Append('\'').Append(lit.ToString().Replace("'", "''")).Append('\'');
                    i = j + 1;
                }
                else if (ch == '[')
                {
                    var name = new StringBuilder();
                    int j = i + 1;
                    for (; j < formula.Length && formula[j] != ']'; j++)
                    {
                        if (formula[j] == '\\' && j + 1 < formula.Length) j++;
                        name.Append(formula[j]);
                    }
                    var n = name.ToString();
                    // Only the name after the last / is kept, and the constructor looks it up in
                    // the column's own band. Infragistics resolves the whole path, which can point
                    // into other bands.
                    n = n.Substring(n.LastIndexOf('/') + 1).Trim();
                    names.Add(n);
                    sb.Append('[').Append(n.Replace("\\", "\\\\").Replace("]", "\\]")).Append(']');
                    i = j + 1;
                }
                else if (ch == '&') { sb.Append('+'); i++; }
                else if (ch == '!' && i + 1 < formula.Length && formula[i + 1] == '=') { sb.Append("<>"); i += 2; }
                else if (char.IsLetter(ch))
                {
                    int j = i;
                    while (j < formula.Length && (char.IsLetterOrDigit(formula[j]) || formula[j] == '_')) j++;
                    var word = formula.Substring(i, j - i);
                    int k = j;
                    while (k < formula.Length && formula[k] == ' ') k++;
                    // Any function name other than if is copied as written. Only functions that
                    // DataColumn.Expression also knows work here, not the rest of the Infragistics
                    // function set.
                    sb.Append(k < formula.Length && formula[k] == '(' && word.Equals("if", StringComparison.OrdinalIgnoreCase) ? "IIF" : word);
                    i = j;
                }
                else { sb.Append(ch); i++; }
            }
            return sb.ToString();
        }
    }
}
