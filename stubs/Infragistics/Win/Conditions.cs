// Stand-in for the Infragistics value conditions (Infragistics.Win): operator conditions and value-based appearances.
using System;
using System.Globalization;

namespace Infragistics.Win
{
    /// <summary>
    /// This stub has fewer operators than the Infragistics enum, which also has negated and pattern
    /// forms such as DoesNotContain and Like.
    /// </summary>
    public enum ConditionOperator { Equals, NotEquals, GreaterThan, GreaterThanOrEqualTo, LessThan, LessThanOrEqualTo, Contains, StartsWith, EndsWith }

    public interface ICondition
    {
        bool Matches(object value);
    }

    public class OperatorCondition : ICondition
    {
        public OperatorCondition(ConditionOperator op, object compareValue, bool caseSensitive, Type compareType)
        {
            Operator = op; CompareValue = compareValue; CaseSensitive = caseSensitive; CompareType = compareType;
        }
        public ConditionOperator Operator { get; }
        public object CompareValue { get; }
        public bool CaseSensitive { get; }
        public Type CompareType { get; }

        public bool Matches(object value)
        {
            string s = Values.Text(value), c = Values.Text(CompareValue);
            var cmp = CaseSensitive ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase;
            switch (Operator)
            {
                case ConditionOperator.Equals: return Values.Equal(value, CompareValue, CaseSensitive);
                case ConditionOperator.NotEquals: return !Values.Equal(value, CompareValue, CaseSensitive);
                case ConditionOperator.Contains: return s.IndexOf(c, cmp) >= 0;
                case ConditionOperator.StartsWith: return s.StartsWith(c, cmp);
                case ConditionOperator.EndsWith: return s.EndsWith(c, cmp);
            }
            if (Values.IsNull(value) || Values.IsNull(CompareValue)) return false;
            int r = Values.Compare(value, CompareValue, CaseSensitive);
            switch (Operator)
            {
                case ConditionOperator.GreaterThan: return r > 0;
                case ConditionOperator.GreaterThanOrEqualTo: return r >= 0;
                case ConditionOperator.LessThan: return r < 0;
                default: return r <= 0;
            }
        }
    }

    // Conditions paired by position with appearances; the first matching condition gives the cell its appearance.
    public class ConditionValueAppearance
    {
        public ConditionValueAppearance(ICondition[] conditions, Appearance[] appearances)
        {
            Conditions = conditions ?? new ICondition[0]; Appearances = appearances ?? new Appearance[0];
        }
        public ICondition[] Conditions { get; }
        public Appearance[] Appearances { get; }

        internal Appearance Resolve(object value)
        {
            for (int i = 0; i < Conditions.Length && i < Appearances.Length; i++)
                if (Conditions[i] != null && Conditions[i].Matches(value)) return Appearances[i];
            return null;
        }
    }

    // Value comparisons shared by conditions, grid filters and sorting.
    internal static class Values
    {
        internal static bool IsNull(object v) => v == null || v is DBNull;

        internal static string Text(object v) => IsNull(v) ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);

        static bool Numeric(object v) => v is decimal || v is double || v is float || v is int || v is long || v is short || v is byte || v is uint || v is ulong || v is ushort || v is sbyte;

        internal static bool Equal(object a, object b, bool caseSensitive = false)
        {
            if (IsNull(a) || IsNull(b)) return IsNull(a) && IsNull(b);
            if (a is string || b is string)
                return string.Equals(Text(a), Text(b), caseSensitive ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase);
            return Compare(a, b, caseSensitive) == 0;
        }

        internal static int Compare(object a, object b, bool caseSensitive = false)
        {
            if (IsNull(a)) return IsNull(b) ? 0 : -1;
            if (IsNull(b)) return 1;
            try
            {
                if (Numeric(a) && Numeric(b)) return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
                if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
                if (a is IComparable c2 && !(a is string)) return c2.CompareTo(Convert.ChangeType(b, a.GetType(), CultureInfo.CurrentCulture));
            }
            catch (Exception) { }
            return string.Compare(Text(a), Text(b), caseSensitive ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
