// Stand-in for the Infragistics UltraGrid object model (Infragistics.Win.UltraWinGrid): layout, bands, columns,
// rows, cells, column filters, sorted columns and summaries.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Infragistics.Win.CalcEngine;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridLayout
    {
        readonly UltraGrid grid;
        AutoFitStyle autoFit;

        internal UltraGridLayout(UltraGrid grid)
        {
            this.grid = grid;
            Bands = new BandsCollection(grid);
            BandsSerializer = new BandsSerializer(this);
        }

        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public BandsCollection Bands { get; }
        public BandsSerializer BandsSerializer { get; }
        public AutoFitStyle AutoFitStyle { get => autoFit; set { autoFit = value; grid.LayoutChanged(); } }
        public List<object> ColScrollRegions { get; } = new List<object>();
        public List<object> RowScrollRegions { get; } = new List<object>();
        public Color SelectionOverlayBorderColor { get; set; }
        public Color SelectionOverlayColor { get; set; }
        public bool UseFixedHeaders { get; set; }
        public ViewStyleBand ViewStyleBand { get; set; }
        public UIElement UIElement => new UIElement(grid.ContextAt, Point.Empty);
        public UltraGridRow ActiveRow => grid.ActiveRow;

        public void SaveAsXml(string path) => SaveAsXml(path, PropertyCategories.All);

        // Writes the columns (hidden, position, width, caption, format, formula), the sort and the filters of each band.
        public void SaveAsXml(string path, PropertyCategories categories)
        {
            // The categories argument is ignored in this stub, so every column, sort and filter is
            // always written, whereas Infragistics saves only the property categories it is given.
            grid.EnsureData();
            var root = new XElement("Layout");
            foreach (var band in Bands)
            {
                var b = new XElement("Band", new XAttribute("key", band.Key ?? ""));
                var order = band.Columns.Ordered;
                foreach (var c in band.Columns.Items)
                    b.Add(new XElement("Column", new XAttribute("key", c.Key), new XAttribute("hidden", c.Hidden), new XAttribute("position", order.IndexOf(c)),
                        new XAttribute("width", c.Width), new XAttribute("caption", c.Header.Caption ?? ""), new XAttribute("format", c.Format ?? ""),
                        new XAttribute("formula", c.Formula ?? ""), new XAttribute("unbound", c.Unbound), new XAttribute("type", c.DataTypeSet?.FullName ?? "")));
                foreach (var s in band.SortedColumns.Entries)
                    b.Add(new XElement("Sort", new XAttribute("key", s.Column.Key), new XAttribute("descending", s.Descending), new XAttribute("groupBy", s.GroupBy)));
                foreach (var f in band.ColumnFilters.Filters)
                    foreach (var fc in f.FilterConditions)
                        b.Add(new XElement("Filter", new XAttribute("key", f.Key), new XAttribute("operator", fc.ComparisionOperator), new XAttribute("logical", f.LogicalOperator),
                            new XAttribute("type", Values.IsNull(fc.CompareValue) ? "" : fc.CompareValue.GetType().FullName),
                            new XAttribute("value", Values.IsNull(fc.CompareValue) ? "" : Convert.ToString(fc.CompareValue, CultureInfo.InvariantCulture))));
                root.Add(b);
            }
            root.Save(path);
        }

        public void LoadFromXml(string path)
        {
            if (OwnerThread.Run(grid, () => LoadFromXml(path))) return;
            grid.EnsureData();
            var root = XElement.Load(path);
            int i = 0;
            bool filtered = false;
            foreach (var b in root.Elements("Band"))
            {
                if (i >= Bands.Count) break;
                var band = Bands[i++];
                var positions = new List<KeyValuePair<int, UltraGridColumn>>();
                foreach (var x in b.Elements("Column"))
                {
                    string key = (string)x.Attribute("key");
                    var c = band.Columns.Find(key);
                    if (c == null)
                    {
                        if (!(bool)x.Attribute("unbound")) continue;
                        c = new UltraGridColumn(key, 0);
                        band.Columns.AddInternal(c);
                    }
                    var type = (string)x.Attribute("type");
                    if (!string.IsNullOrEmpty(type)) c.DataTypeSet = Type.GetType(type);
                    c.HiddenValue = (bool)x.Attribute("hidden");
                    c.WidthValue = (int)x.Attribute("width");
                    c.Header.CaptionValue = (string)x.Attribute("caption");
                    c.FormatValue = NullIfEmpty((string)x.Attribute("format"));
                    c.FormulaValue = NullIfEmpty((string)x.Attribute("formula"));
                    positions.Add(new KeyValuePair<int, UltraGridColumn>((int)x.Attribute("position"), c));
                }
                band.Columns.SetOrder(positions.OrderBy(p => p.Key).Select(p => p.Value).ToList());
                band.SortedColumns.Entries.Clear();
                foreach (var x in b.Elements("Sort"))
                {
                    var c = band.Columns.Find((string)x.Attribute("key"));
                    if (c != null) band.SortedColumns.Entries.Add(new SortEntry(c, (bool)x.Attribute("descending"), (bool)x.Attribute("groupBy")));
                }
                filtered |= band.ColumnFilters.Filters.Any(f => f.FilterConditions.Count > 0);
                band.ColumnFilters.Filters.Clear();
                foreach (var x in b.Elements("Filter"))
                {
                    var f = band.ColumnFilters.Get((string)x.Attribute("key"));
                    f.LogicalOperator = (FilterLogicalOperator)Enum.Parse(typeof(FilterLogicalOperator), (string)x.Attribute("logical"));
                    var t = Type.GetType((string)x.Attribute("type") ?? "");
                    object v = t == null ? DBNull.Value : Convert.ChangeType((string)x.Attribute("value"), t, CultureInfo.InvariantCulture);
                    f.FilterConditions.Items.Add(new FilterCondition((FilterComparisionOperator)Enum.Parse(typeof(FilterComparisionOperator), (string)x.Attribute("operator")), v));
                    filtered = true;
                }
            }
            grid.FormulaChanged();
            if (filtered) grid.FiltersChanged(null, null);
        }

        static string NullIfEmpty(string s) => string.IsNullOrEmpty(s) ? null : s;
    }

    public class BandsSerializer
    {
        readonly UltraGridLayout layout;
        internal BandsSerializer(UltraGridLayout layout) { this.layout = layout; }

        // The designer's band replaces band 0; its columns are matched to the data by key.
        public void Add(UltraGridBand band) => layout.Bands.SetBand0(band);
    }

    public class Enumerator<T> : IEnumerator<T>
    {
        readonly T[] items;
        int i = -1;
        internal Enumerator(IEnumerable<T> items) { this.items = items.ToArray(); }
        public T Current => items[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < items.Length;
        public void Reset() => i = -1;
        public void Dispose() { }
    }

    public class BandEnumerator : Enumerator<UltraGridBand> { internal BandEnumerator(IEnumerable<UltraGridBand> i) : base(i) { } }
    public class ColumnEnumerator : Enumerator<UltraGridColumn> { internal ColumnEnumerator(IEnumerable<UltraGridColumn> i) : base(i) { } }
    public class RowEnumerator : Enumerator<UltraGridRow> { internal RowEnumerator(IEnumerable<UltraGridRow> i) : base(i) { } }

    public class BandsCollection : IEnumerable<UltraGridBand>
    {
        readonly UltraGrid grid;
        readonly List<UltraGridBand> bands = new List<UltraGridBand>();
        internal BandsCollection(UltraGrid grid) { this.grid = grid; SetBand0(new UltraGridBand("", -1)); }

        internal void SetBand0(UltraGridBand band)
        {
            band.Grid = grid;
            if (bands.Count == 0) bands.Add(band); else bands[0] = band;
            grid.DataChanged();
        }

        public UltraGridBand this[int index] => bands[index];
        public int Count => bands.Count;
        public BandEnumerator GetEnumerator() => new BandEnumerator(bands);
        IEnumerator<UltraGridBand> IEnumerable<UltraGridBand>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BandHeader
    {
        public string Caption { get; set; }
    }

    public class UltraGridBand
    {
        public UltraGridBand(string key, int parentIndex)
        {
            Key = key;
            Columns = new ColumnsCollection(this);
            SortedColumns = new SortedColumnsCollection(this);
            ColumnFilters = new ColumnFiltersCollection(this);
            Summaries = new SummarySettingsCollection(this);
        }
        internal UltraGrid Grid;
        // Columns, sorts, filters and summaries change on the thread that owns the grid's window.
        internal bool OnOwner(Action work) => Grid != null && OwnerThread.Run(Grid, work);
        public string Key { get; }
        /// <summary>
        /// Index is fixed at 0 in this stub, while in Infragistics it is the band's position in the
        /// layout's Bands collection.
        /// </summary>
        public int Index => 0;
        public ColumnsCollection Columns { get; }
        public SortedColumnsCollection SortedColumns { get; }
        public ColumnFiltersCollection ColumnFilters { get; }
        public SummarySettingsCollection Summaries { get; }
        public BandHeader Header { get; } = new BandHeader();
        public bool HeaderVisible { get; set; }
    }

    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        readonly UltraGridBand band;
        internal readonly List<UltraGridColumn> Items = new List<UltraGridColumn>();
        readonly List<UltraGridColumn> order = new List<UltraGridColumn>();
        internal ColumnsCollection(UltraGridBand band) { this.band = band; }

        void Ensure() => band.Grid?.EnsureData();
        internal List<UltraGridColumn> Ordered => order.ToList();
        internal UltraGridColumn Find(string key) => Items.FirstOrDefault(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));
        internal bool Contains(UltraGridColumn c) => Items.Contains(c);

        public UltraGridColumn this[string key] { get { Ensure(); return Find(key) ?? throw new ArgumentException("Key not found: " + key, nameof(key)); } }
        public UltraGridColumn this[int index] { get { Ensure(); return Items[index]; } }
        public int Count { get { Ensure(); return Items.Count; } }
        public bool Exists(string key) { Ensure(); return Find(key) != null; }

        public UltraGridColumn Add(string key)
        {
            UltraGridColumn added = null;
            if (band.OnOwner(() => added = Add(key))) return added;
            Ensure();
            var c = new UltraGridColumn(key, 0);
            AddInternal(c);
            band.Grid?.ApplyView();
            return c;
        }

        public void Remove(UltraGridColumn column)
        {
            if (band.OnOwner(() => Remove(column))) return;
            Ensure();
            Items.Remove(column);
            order.Remove(column);
            band.SortedColumns.Entries.RemoveAll(s => s.Column == column);
            band.Summaries.Items.RemoveAll(s => s.SourceColumn == column);
            column.Band = null;
            band.Grid?.ApplyView();
        }

        public void AddRange(object[] columns)
        {
            foreach (UltraGridColumn c in columns) AddInternal(c);
            SetOrder(order.OrderBy(c => c.PendingPosition < 0 ? int.MaxValue : c.PendingPosition).ToList());
        }

        internal void AddInternal(UltraGridColumn c)
        {
            c.Band = band;
            Items.Add(c);
            order.Add(c);
        }

        internal void Move(UltraGridColumn c, int position)
        {
            order.Remove(c);
            order.Insert(Math.Max(0, Math.Min(order.Count, position)), c);
        }

        internal void SetOrder(List<UltraGridColumn> first)
        {
            var rest = order.Where(c => !first.Contains(c)).ToList();
            order.Clear();
            order.AddRange(first.Where(Items.Contains));
            order.AddRange(rest);
        }

        // Bound columns follow the list's properties; designer and unbound columns stay.
        internal void Reconcile(PropertyDescriptorCollection props, Func<PropertyDescriptor, string> caption)
        {
            foreach (var c in Items) if (!c.Unbound) c.Prop = null;
            foreach (PropertyDescriptor p in props)
            {
                if (typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(byte[])) continue;
                var c = Find(p.Name);
                if (c == null) { c = new UltraGridColumn(p.Name) { DefaultCaption = caption(p), Designer = false }; AddInternal(c); }
                if (!c.Unbound) c.Prop = p;
            }
            foreach (var c in Items.ToList())
                if (!c.Unbound && c.Prop == null && !c.Designer) { Items.Remove(c); order.Remove(c); c.Band = null; }
        }

        public ColumnEnumerator GetEnumerator() { Ensure(); return new ColumnEnumerator(Items); }
        IEnumerator<UltraGridColumn> IEnumerable<UltraGridColumn>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ColumnHeader
    {
        readonly UltraGridColumn column;
        string caption, toolTip;
        Appearance appearance;
        internal ColumnHeader(UltraGridColumn column) { this.column = column; }
        internal string CaptionValue { set => caption = value; }
        internal Appearance AppearanceIfAny => appearance;
        public string Caption { get => caption ?? column.DefaultCaption ?? column.Key; set { caption = value; column.Changed(); } }
        public string ToolTipText { get => toolTip; set { toolTip = value; column.Changed(); } }
        public Appearance Appearance { get { if (appearance == null) { appearance = new Appearance(); column.Changed(); } return appearance; } set { appearance = value; column.Changed(); } }

        public int VisiblePosition
        {
            get => column.Band == null ? column.PendingPosition : column.Band.Columns.Ordered.IndexOf(column);
            set
            {
                if (column.Band == null) column.PendingPosition = value;
                else if (!column.Band.OnOwner(() => VisiblePosition = value)) { column.Band.Columns.Move(column, value); column.Changed(); }
            }
        }
    }

    public class UltraGridColumn
    {
        bool hidden;
        int width = 100;
        string format, formula;
        Appearance cellAppearance;
        ConditionValueAppearance valueBased;
        internal PropertyDescriptor Prop;
        internal DataGridViewColumn Dgv;
        internal UltraGridBand Band;
        internal string DefaultCaption;
        internal int PendingPosition = -1;
        internal Type DataTypeSet;
        internal FormulaEvaluator Evaluator;

        public UltraGridColumn(string key) { Key = key; Header = new ColumnHeader(this); Designer = true; }
        public UltraGridColumn(string key, int nonBoundPosition) : this(key) { Unbound = true; }

        internal bool Designer { get; set; }
        internal bool Unbound { get; }
        internal void Changed() => Band?.Grid?.LayoutChanged();
        internal bool HiddenValue { set => hidden = value; }
        internal int WidthValue { set => width = value; }
        internal string FormatValue { set => format = value; }
        internal string FormulaValue { set { formula = value; Evaluator = null; } }
        internal Appearance CellAppearanceIfAny => cellAppearance;

        public string Key { get; }
        public ColumnHeader Header { get; }
        public bool Hidden { get => hidden; set { hidden = value; Changed(); } }
        public int Width { get => width; set { width = value; Changed(); } }
        public string Format { get => format; set { format = value; Changed(); } }
        public Appearance CellAppearance { get => cellAppearance ?? (cellAppearance = new Appearance()); set { cellAppearance = value; Changed(); } }
        public ConditionValueAppearance ValueBasedAppearance { get => valueBased; set { valueBased = value; Changed(); } }
        public Type DataType { get => DataTypeSet ?? Prop?.PropertyType ?? (string.IsNullOrEmpty(formula) ? typeof(string) : typeof(object)); set { DataTypeSet = value; Band?.Grid?.FormulaChanged(); } }
        public string Formula { get => formula; set { FormulaValue = value; Band?.Grid?.FormulaChanged(); } }
        public object DefaultCellValue { get; set; }
        public string NullText { get; set; }
        public ColumnStyle Style { get; set; }
        public ButtonDisplayStyle ButtonDisplayStyle { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public Activation CellActivation { get; set; }
        public DefaultableBoolean CellMultiLine { get; set; }
        public bool VertScrollBar { get; set; }
        public ColumnAutoSizeMode AutoSizeMode { get; set; }
        public AllowRowSummaries AllowRowSummaries { get; set; }
        public object EditorComponent { get; set; }

        /// <summary>
        /// Both arguments are ignored in this stub, which only measures the column through the
        /// grid, or else returns the current width; in Infragistics the auto-size type and the
        /// resize options change the width that is computed.
        /// </summary>
        public int CalculateAutoResizeWidth(PerformAutoSizeType type, AutoResizeColumnWidthOptions options) => Band?.Grid?.MeasureColumn(this) ?? width;
    }

    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        readonly UltraGrid grid;
        internal RowsCollection(UltraGrid grid) { this.grid = grid; }
        public int Count => grid.TopRows.Count;
        public UltraGridRow this[int index] => grid.TopRows[index];
        public int FilteredInNonGroupByRowCount => grid.ViewRows.Count;
        public void ExpandAll(bool recursive) => grid.Expand(true, recursive);
        public void CollapseAll(bool recursive) => grid.Expand(false, recursive);
        public RowEnumerator GetEnumerator() => new RowEnumerator(grid.TopRows);
        IEnumerator<UltraGridRow> IEnumerable<UltraGridRow>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridRow
    {
        readonly UltraGrid grid;
        internal readonly Dictionary<UltraGridColumn, UltraGridCell> CellMap = new Dictionary<UltraGridColumn, UltraGridCell>();
        internal UltraGridRow(UltraGrid grid) { this.grid = grid; Cells = new CellsCollection(this); }
        internal UltraGrid Grid => grid;
        internal int ListIndex;
        internal void ClearCache() { foreach (var c in CellMap.Values) c.ClearCache(); }

        // A group-by row: the grouped column and value, its rows (data rows or the next level's group-by rows)
        // and the number of data rows under it.
        internal UltraGridColumn GroupColumn;
        internal object GroupValue;
        internal List<UltraGridRow> Children;
        internal int Level, ItemCount;
        internal bool Expanded = true;

        public object ListObject { get; internal set; }
        public int Index { get; internal set; }
        public UltraGridBand Band => grid.Band;
        public CellsCollection Cells { get; }
        public bool IsGroupByRow => GroupColumn != null;
        /// <summary>
        /// Always false in this stub, unlike Infragistics, where summary rows report true.
        /// </summary>
        public bool IsSummaryRow => false;
        public bool IsFilteredOut { get; internal set; }
        public bool Activate() => grid.Activate(this, null);
    }

    public class CellsCollection : IEnumerable<UltraGridCell>
    {
        readonly UltraGridRow row;
        internal CellsCollection(UltraGridRow row) { this.row = row; }

        public UltraGridCell this[UltraGridColumn column]
        {
            get
            {
                if (!row.CellMap.TryGetValue(column, out var cell)) row.CellMap[column] = cell = new UltraGridCell(row, column);
                return cell;
            }
        }
        public UltraGridCell this[string key] => this[row.Band.Columns[key]];
        public UltraGridCell this[int index] => this[row.Band.Columns[index]];
        public int Count => row.Band.Columns.Count;
        public bool Exists(string key) => row.Band.Columns.Exists(key);
        public IEnumerator<UltraGridCell> GetEnumerator() => new Enumerator<UltraGridCell>(row.Band.Columns.Items.Select(c => this[c]));
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridCell
    {
        object unboundValue, formulaValue;
        bool computed;
        Image image;
        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }
        internal void ClearCache() { computed = false; formulaValue = null; image = null; }

        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
        public CellDisplayStyle CellDisplayStyle { get; set; }
        public bool Activate() => Row.Grid.Activate(Row, Column);

        public object Value
        {
            get
            {
                if (!string.IsNullOrEmpty(Column.Formula))
                {
                    if (Row.Grid.CalcManager == null) return null;
                    if (!computed)
                    {
                        if (Column.Evaluator == null) Column.Evaluator = new FormulaEvaluator(Column);
                        formulaValue = Column.Evaluator.Evaluate(Row);
                        computed = true;
                    }
                    return formulaValue;
                }
                if (Column.Prop != null && Row.ListObject != null)
                {
                    try { return Column.Prop.GetValue(Row.ListObject); } catch (Exception) { return null; }
                }
                return unboundValue ?? Column.DefaultCellValue;
            }
            set
            {
                if (Column.Prop == null) { unboundValue = value; return; }
                var t = Nullable.GetUnderlyingType(Column.Prop.PropertyType) ?? Column.Prop.PropertyType;
                object v = value;
                if (Values.IsNull(v) || (v is string s && s.Length == 0 && t != typeof(string)))
                    v = Row.ListObject is System.Data.DataRowView ? (object)DBNull.Value : null;
                else if (!t.IsInstanceOfType(v) && v is IConvertible) v = Convert.ChangeType(v, t, CultureInfo.CurrentCulture);
                Column.Prop.SetValue(Row.ListObject, v);
                (Row.ListObject as IEditableObject)?.EndEdit();
            }
        }

        internal Image Image()
        {
            if (image == null)
            {
                var v = Value;
                if (v is Image i) image = i;
                else if (v is byte[] b && b.Length > 0)
                    try { image = System.Drawing.Image.FromStream(new MemoryStream(b)); } catch (Exception) { }
            }
            return image;
        }
    }

    public class ColumnFiltersCollection : IEnumerable<ColumnFilter>
    {
        readonly UltraGridBand band;
        internal readonly List<ColumnFilter> Filters = new List<ColumnFilter>();
        internal ColumnFiltersCollection(UltraGridBand band) { this.band = band; }

        internal ColumnFilter Get(string key)
        {
            ColumnFilter found = null;
            if (band.OnOwner(() => found = Get(key))) return found;
            var f = Filters.FirstOrDefault(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
            if (f == null) Filters.Add(f = new ColumnFilter(band, key));
            return f;
        }

        public ColumnFilter this[string key] => Get(key);
        public ColumnFilter this[UltraGridColumn column] => Get(column.Key);

        public void ClearAllFilters()
        {
            if (band.OnOwner(ClearAllFilters)) return;
            bool any = Filters.Any(f => f.FilterConditions.Count > 0);
            Filters.Clear();
            if (any) band.Grid?.FiltersChanged(null, null);
        }

        internal bool Passes(UltraGridRow row) => Filters.All(f => f.Passes(row));
        public IEnumerator<ColumnFilter> GetEnumerator() => Filters.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ColumnFilter
    {
        readonly UltraGridBand band;
        internal ColumnFilter(UltraGridBand band, string key) { this.band = band; Key = key; FilterConditions = new FilterConditionsCollection(this); }
        internal UltraGridBand Band => band;
        internal string Key { get; }
        public UltraGridColumn Column => band.Columns.Find(Key);
        public FilterLogicalOperator LogicalOperator { get; set; }
        public FilterConditionsCollection FilterConditions { get; }

        public void ClearFilterConditions()
        {
            if (band.OnOwner(ClearFilterConditions) || FilterConditions.Count == 0) return;
            FilterConditions.Items.Clear();
            Changed();
        }

        internal void Changed() => band.Grid?.FiltersChanged(Column, this);

        internal bool Passes(UltraGridRow row)
        {
            var col = Column;
            if (col == null || FilterConditions.Count == 0) return true;
            var v = row.Cells[col].Value;
            return LogicalOperator == FilterLogicalOperator.And
                ? FilterConditions.Items.All(c => c.Matches(v))
                : FilterConditions.Items.Any(c => c.Matches(v));
        }
    }

    public class FilterConditionsCollection : IEnumerable<FilterCondition>
    {
        readonly ColumnFilter filter;
        internal readonly List<FilterCondition> Items = new List<FilterCondition>();
        internal FilterConditionsCollection(ColumnFilter filter) { this.filter = filter; }
        public int Count => Items.Count;

        public FilterCondition Add(FilterComparisionOperator op, object compareValue)
        {
            FilterCondition added = null;
            if (filter.Band.OnOwner(() => added = Add(op, compareValue))) return added;
            var c = new FilterCondition(op, compareValue);
            Items.Add(c);
            filter.Changed();
            return c;
        }

        public IEnumerator<FilterCondition> GetEnumerator() => Items.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class FilterCondition
    {
        internal FilterCondition(FilterComparisionOperator op, object compareValue) { ComparisionOperator = op; CompareValue = compareValue; }
        public FilterComparisionOperator ComparisionOperator { get; }
        public object CompareValue { get; }
        /// <summary>
        /// Only Equals is treated as equality in this stub, and every other operator acts as
        /// not-equal; in Infragistics, operators such as GreaterThan, LessThan, Like or StartsWith
        /// each compare the value their own way.
        /// </summary>
        internal bool Matches(object v) => ComparisionOperator == FilterComparisionOperator.Equals ? Values.Equal(v, CompareValue) : !Values.Equal(v, CompareValue);
    }

    internal class SortEntry
    {
        internal SortEntry(UltraGridColumn column, bool descending, bool groupBy) { Column = column; Descending = descending; GroupBy = groupBy; }
        internal UltraGridColumn Column { get; }
        internal bool Descending { get; }
        internal bool GroupBy { get; }
    }

    // Sorted and group-by columns; the rows are grouped by the group-by columns, in their order, before any other sort.
    public class SortedColumnsCollection
    {
        readonly UltraGridBand band;
        internal readonly List<SortEntry> Entries = new List<SortEntry>();
        internal SortedColumnsCollection(UltraGridBand band) { this.band = band; }
        public int Count => Entries.Count;

        public UltraGridColumn Add(string key, bool descending, bool groupBy)
        {
            UltraGridColumn added = null;
            if (band.OnOwner(() => added = Add(key, descending, groupBy))) return added;
            var c = band.Columns[key];
            Entries.RemoveAll(s => s.Column == c);
            Entries.Add(new SortEntry(c, descending, groupBy));
            band.Grid?.ApplyView();
            return c;
        }

        public void Clear()
        {
            if (band.OnOwner(Clear) || Entries.Count == 0) return;
            Entries.Clear();
            band.Grid?.ApplyView();
        }
    }

    public class SummarySettingsCollection : IEnumerable<SummarySettings>
    {
        readonly UltraGridBand band;
        internal readonly List<SummarySettings> Items = new List<SummarySettings>();
        internal SummarySettingsCollection(UltraGridBand band) { this.band = band; }
        public int Count => Items.Count;
        public SummarySettings this[string key] => Items.First(s => string.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase));

        public SummarySettings Add(string key, SummaryType type, UltraGridColumn sourceColumn)
        {
            SummarySettings added = null;
            if (band.OnOwner(() => added = Add(key, type, sourceColumn))) return added;
            if (Items.Any(s => string.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase))) throw new ArgumentException("A summary with this key already exists: " + key);
            var s = new SummarySettings(band, key, type, sourceColumn);
            Items.Add(s);
            band.Grid?.ApplyView();
            return s;
        }

        public void Clear()
        {
            if (band.OnOwner(Clear) || Items.Count == 0) return;
            Items.Clear();
            band.Grid?.ApplyView();
        }

        public IEnumerator<SummarySettings> GetEnumerator() => Items.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SummarySettings
    {
        readonly UltraGridBand band;
        string displayFormat = "{0}";
        internal SummarySettings(UltraGridBand band, string key, SummaryType type, UltraGridColumn source)
        {
            this.band = band; Key = key; SummaryType = type; SourceColumn = source; SummaryValue = new SummaryValue(this);
        }
        internal SummaryValue SummaryValue { get; }
        public string Key { get; }
        public SummaryType SummaryType { get; }
        public UltraGridColumn SourceColumn { get; }
        public string DisplayFormat { get => displayFormat; set { displayFormat = value; band.Grid?.Invalidate(); } }
        public Appearance Appearance { get; } = new Appearance();
        public Appearance GroupBySummaryValueAppearance { get; } = new Appearance();
        public DefaultableBoolean ShowCalculatingText { get; set; }

        // A detached copy of the summary and its value, for handlers that must not change the grid's own settings.
        internal SummaryValue CopyValue()
        {
            var s = new SummarySettings(band, Key, SummaryType, SourceColumn) { displayFormat = displayFormat, ShowCalculatingText = ShowCalculatingText };
            s.SummaryValue.Value = SummaryValue.Value;
            s.SummaryValue.Computed = SummaryValue.Computed;
            return s.SummaryValue;
        }
    }

    public class SummaryValue
    {
        internal SummaryValue(SummarySettings settings) { SummarySettings = settings; }
        internal bool Computed;
        public SummarySettings SummarySettings { get; }
        public object Value { get; internal set; }
        public Appearance Appearance { get; } = new Appearance();

        internal string Text
        {
            get
            {
                try { return string.Format(CultureInfo.CurrentCulture, SummarySettings.DisplayFormat ?? "{0}", Value); }
                catch (FormatException) { return Convert.ToString(Value, CultureInfo.CurrentCulture); }
            }
        }
    }
}
