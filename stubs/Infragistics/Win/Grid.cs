// Stand-in for the Infragistics UltraGrid control (Infragistics.Win.UltraWinGrid): a DataGridView in virtual mode
// over the bound list, with its own rows, filters, sorting, summaries, formula columns and layout files.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.UltraWinCalcManager;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
        object dataSource;
        IList list;
        IBindingList bindingList;
        readonly List<UltraGridRow> all = new List<UltraGridRow>();
        readonly List<UltraGridRow> view = new List<UltraGridRow>();
        // The top-level rows (the group-by rows while grouped) and the rows as shown (group lines and the rows of expanded groups).
        readonly List<UltraGridRow> top = new List<UltraGridRow>();
        readonly List<UltraGridRow> display = new List<UltraGridRow>();
        readonly RowsCollection rows;
        readonly Dictionary<Appearance, Font> fonts = new Dictionary<Appearance, Font>();
        UltraGridRow activeRow;
        UltraGridColumn activeColumn;
        UltraCalcManager calcManager;
        bool dataDirty, pending, rightClick;
        int quiet;

        public UltraGrid()
        {
            DisplayLayout = new UltraGridLayout(this);
            rows = new RowsCollection(this);
            VirtualMode = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToOrderColumns = true;
            SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            BackgroundColor = SystemColors.Window;
            RowHeadersWidth = 24;
        }

        public event EventHandler AfterRowActivate;
        public event EventHandler<AfterRowFilterChangedEventArgs> AfterRowFilterChanged;
        public event EventHandler<DoubleClickCellEventArgs> DoubleClickCell;
        public event EventHandler<CellEventArgs> ClickCellButton;
        public event EventHandler<SummaryValueChangedEventArgs> SummaryValueChanged;
        public event EventHandler<CancelablePrintPreviewEventArgs> InitializePrintPreview;

        public UltraGridLayout DisplayLayout { get; }
        public DefaultableBoolean UseFlatMode { get; set; }

        public new object DataSource
        {
            get => dataSource;
            set
            {
                if (bindingList != null) bindingList.ListChanged -= OnListChanged;
                dataSource = value;
                list = value == null ? null : ListBindingHelper.GetList(value) as IList;
                bindingList = list as IBindingList;
                if (bindingList != null) bindingList.ListChanged += OnListChanged;
                DataChanged();
            }
        }

        public UltraCalcManager CalcManager
        {
            get => calcManager;
            set { calcManager = value; FormulaChanged(); }
        }

        public new RowsCollection Rows { get { EnsureData(); return rows; } }

        public UltraGridRow ActiveRow { get { EnsureData(); return activeRow; } }

        public UltraGridCell ActiveCell
        {
            get
            {
                EnsureData();
                return activeRow == null || activeRow.IsGroupByRow || activeColumn == null || activeColumn.Band == null ? null : activeRow.Cells[activeColumn];
            }
        }

        public Selected Selected
        {
            get
            {
                var cells = new List<UltraGridCell>();
                foreach (DataGridViewCell c in SelectedCells)
                    if (DataRowAt(c.RowIndex) is UltraGridRow row && ColumnAt(c.ColumnIndex) != null) cells.Add(row.Cells[ColumnAt(c.ColumnIndex)]);
                return new Selected(cells);
            }
        }

        /// <summary>
        /// Only band 0 is used throughout, so the bound list's items appear as flat rows with no
        /// child bands. Infragistics shows related child lists as nested bands.
        /// </summary>
        internal UltraGridBand Band => DisplayLayout.Bands[0];
        internal IList<UltraGridRow> AllRows { get { EnsureData(); return all; } }
        internal IList<UltraGridRow> ViewRows { get { EnsureData(); return view; } }
        internal IList<UltraGridRow> TopRows { get { EnsureData(); return top; } }

        UltraGridRow RowAt(int index) => index >= 0 && index < display.Count ? display[index] : null;
        UltraGridRow DataRowAt(int index) => RowAt(index) is UltraGridRow row && !row.IsGroupByRow ? row : null;

        void OnListChanged(object sender, ListChangedEventArgs e) => DataChanged();

        internal void DataChanged()
        {
            dataDirty = true;
            if (IsHandleCreated && !pending)
            {
                pending = true;
                BeginInvoke(new Action(() => { pending = false; if (!IsDisposed) EnsureData(); }));
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && bindingList != null) bindingList.ListChanged -= OnListChanged;
            base.Dispose(disposing);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            EnsureData();
        }

        // Reads the bound list again: columns follow its properties, rows keep their identity by list item.
        internal void EnsureData()
        {
            if (OwnerThread.Run(this, EnsureData) || !dataDirty) return;
            dataDirty = false;
            var props = list == null ? new PropertyDescriptorCollection(null) : ListBindingHelper.GetListItemProperties(list);
            var table = (list as DataView ?? (list as BindingSource)?.List as DataView)?.Table;
            Band.Columns.Reconcile(props, p => table != null && table.Columns.Contains(p.Name) ? table.Columns[p.Name].Caption : p.DisplayName);
            foreach (var c in Band.Columns.Items) c.Evaluator = null;
            var old = new Dictionary<object, UltraGridRow>();
            foreach (var r in all) old[Identity(r.ListObject)] = r;
            all.Clear();
            for (int i = 0; list != null && i < list.Count; i++)
            {
                var item = list[i];
                if (!old.TryGetValue(Identity(item), out var row)) row = new UltraGridRow(this);
                row.ListObject = item;
                row.ListIndex = i;
                row.ClearCache();
                all.Add(row);
            }
            ApplyView();
        }

        static object Identity(object o) => o is DataRowView v ? v.Row : o ?? DBNull.Value;

        // Sorts, filters and sums the rows, then shows them. A pending edit is ended first, while its row is still at its place.
        internal void ApplyView()
        {
            if (OwnerThread.Run(this, ApplyView)) return;
            if (IsCurrentCellInEditMode && !EndEdit()) CancelEdit();
            if (dataDirty) { EnsureData(); return; }
            var band = Band;
            IOrderedEnumerable<UltraGridRow> ordered = null;
            foreach (var s in band.SortedColumns.Entries.Where(s => band.Columns.Contains(s.Column)).OrderBy(s => !s.GroupBy))
            {
                var col = s.Column;
                var cmp = Comparer<object>.Create((a, b) => Values.Compare(a, b));
                ordered = ordered == null
                    ? (s.Descending ? all.OrderByDescending(r => r.Cells[col].Value, cmp) : all.OrderBy(r => r.Cells[col].Value, cmp))
                    : (s.Descending ? ordered.ThenByDescending(r => r.Cells[col].Value, cmp) : ordered.ThenBy(r => r.Cells[col].Value, cmp));
            }
            var rows2 = (ordered != null ? ordered.ThenBy(r => r.ListIndex) : all.OrderBy(r => r.ListIndex)).ToList();
            all.Clear();
            all.AddRange(rows2);
            view.Clear();
            for (int i = 0; i < all.Count; i++)
            {
                all[i].Index = i;
                all[i].IsFilteredOut = !band.ColumnFilters.Passes(all[i]);
                if (!all[i].IsFilteredOut) view.Add(all[i]);
            }
            var groupBy = band.SortedColumns.Entries.Where(s => s.GroupBy && band.Columns.Contains(s.Column)).Select(s => s.Column).ToList();
            top.Clear();
            top.AddRange(groupBy.Count == 0 ? all : Group(view, groupBy, 0));
            // Each summary here is the decimal sum of its source column over the rows that pass
            // the filters. Null, text, bool and values that do not convert count as 0.
            // Infragistics computes each summary by its type, such as count, average, minimum or
            // maximum.
            foreach (var s in band.Summaries)
            {
                object sum = view.Sum(r => Numeric(r.Cells[s.SourceColumn].Value));
                var sv = s.SummaryValue;
                if (!Equals(sv.Value, sum) || !sv.Computed)
                {
                    sv.Value = sum;
                    sv.Computed = true;
                    SummaryValueChanged?.Invoke(this, new SummaryValueChangedEventArgs(sv));
                }
            }
            RefreshDisplay();
        }

        // One group-by row per value of the level's column, in the rows' sorted order, over the next level's groups or the data rows.
        List<UltraGridRow> Group(List<UltraGridRow> rows, List<UltraGridColumn> columns, int level)
        {
            var groups = new List<UltraGridRow>();
            foreach (var r in rows)
            {
                var v = r.Cells[columns[level]].Value;
                var g = groups.LastOrDefault();
                if (g == null || !Values.Equal(g.GroupValue, v, true))
                    groups.Add(g = new UltraGridRow(this) { GroupColumn = columns[level], GroupValue = v, Level = level, Children = new List<UltraGridRow>(), Index = groups.Count });
                g.Children.Add(r);
            }
            foreach (var g in groups)
            {
                g.ItemCount = g.Children.Count;
                if (level + 1 < columns.Count) g.Children = Group(g.Children, columns, level + 1);
            }
            return groups;
        }

        internal void Expand(bool expanded, bool recursive)
        {
            if (OwnerThread.Run(this, () => Expand(expanded, recursive))) return;
            EnsureData();
            SetExpanded(top, expanded, recursive);
            RefreshDisplay();
        }

        static void SetExpanded(List<UltraGridRow> rows, bool expanded, bool recursive)
        {
            foreach (var g in rows.Where(r => r.IsGroupByRow))
            {
                g.Expanded = expanded;
                if (recursive) SetExpanded(g.Children, expanded, true);
            }
        }

        void AddShown(List<UltraGridRow> rows)
        {
            foreach (var r in rows)
            {
                display.Add(r);
                if (r.IsGroupByRow && r.Expanded) AddShown(r.Children);
            }
        }

        static decimal Numeric(object v)
        {
            if (Values.IsNull(v) || v is string || v is bool) return 0;
            try { return Convert.ToDecimal(v, CultureInfo.CurrentCulture); } catch (Exception) { return 0; }
        }

        bool SummaryRowShown => Band.Summaries.Count > 0;

        void RefreshDisplay()
        {
            quiet++;
            try
            {
                fonts.Clear();
                SyncColumns();
                RowCount = 0;
                ShowRows();
            }
            finally { quiet--; }
            Invalidate();
        }

        // Sets the row count (data rows and the summary row) and puts the current cell back on the active row.
        void ShowRows()
        {
            display.Clear();
            if (top.Any(r => r.IsGroupByRow)) AddShown(top); else display.AddRange(view);
            int n = display.Count + (SummaryRowShown ? 1 : 0);
            if (base.Rows.Count != n) { RowCount = 0; RowCount = n; }
            RestoreCurrentCell();
        }

        void RestoreCurrentCell()
        {
            int ri = activeRow == null ? -1 : display.IndexOf(activeRow);
            if (ri < 0) activeRow = null;
            var dc = activeColumn?.Dgv != null && activeColumn.Dgv.Visible && activeColumn.Dgv.DataGridView == this ? activeColumn.Dgv : FirstVisibleColumn();
            var target = ri < 0 || dc == null ? null : base.Rows[ri].Cells[dc.Index];
            if (CurrentCell != target) CurrentCell = target;
        }

        DataGridViewColumn FirstVisibleColumn() => Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).FirstOrDefault();

        internal void LayoutChanged()
        {
            if (OwnerThread.Run(this, LayoutChanged) || dataDirty) return;
            quiet++;
            try { SyncColumns(); ShowRows(); } finally { quiet--; }
            Invalidate();
        }

        internal void FiltersChanged(UltraGridColumn column, ColumnFilter filter)
        {
            ApplyView();
            AfterRowFilterChanged?.Invoke(this, new AfterRowFilterChangedEventArgs(column, filter));
        }

        internal void FormulaChanged()
        {
            if (OwnerThread.Run(this, FormulaChanged)) return;
            foreach (var r in all) r.ClearCache();
            if (!dataDirty) ApplyView();
        }

        static Type DgvColumnType(UltraGridColumn c)
        {
            if (c.Style == ColumnStyle.Button) return typeof(DataGridViewButtonColumn);
            var t = Nullable.GetUnderlyingType(c.DataType) ?? c.DataType;
            if (t == typeof(bool)) return typeof(DataGridViewCheckBoxColumn);
            if (t == typeof(byte[]) || typeof(Image).IsAssignableFrom(t)) return typeof(DataGridViewImageColumn);
            return typeof(DataGridViewTextBoxColumn);
        }

        // Makes the DataGridView's columns follow band 0: type, order, visibility, captions, widths, sort glyphs.
        void SyncColumns()
        {
            var band = Band;
            var ov = DisplayLayout.Override;
            var order = band.Columns.Ordered;
            for (int i = Columns.Count - 1; i >= 0; i--)
            {
                var c = Columns[i].Tag as UltraGridColumn;
                if (c == null || c.Band != band || c.Dgv != Columns[i] || Columns[i].GetType() != DgvColumnType(c)) Columns.RemoveAt(i);
            }
            AutoSizeColumnsMode = DisplayLayout.AutoFitStyle == AutoFitStyle.ResizeAllColumns ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
            ReadOnly = ov.AllowUpdate == DefaultableBoolean.False;
            RowHeadersVisible = ov.RowSelectors != DefaultableBoolean.False;
            MultiSelect = true;
            if (ov.HeaderAppearance != null && ov.HeaderAppearance.TextHAlign != HAlign.Default)
                ColumnHeadersDefaultCellStyle.Alignment = Align(ov.HeaderAppearance.TextHAlign);
            foreach (var c in order)
                if (c.Dgv == null || c.Dgv.DataGridView != this) Columns.Add(NewColumn(c));
            // Columns are shown in the order they were added (moving them by DisplayIndex differs between runtimes).
            if (!Columns.Cast<DataGridViewColumn>().OrderBy(d => d.DisplayIndex).Select(d => d.Tag).SequenceEqual(order))
            {
                Columns.Clear();
                foreach (var c in order) Columns.Add(NewColumn(c));
            }
            foreach (var c in order)
            {
                var d = c.Dgv;
                d.HeaderText = c.Header.Caption;
                d.ToolTipText = c.Header.ToolTipText ?? "";
                d.Visible = !c.Hidden;
                d.ReadOnly = c.CellActivation == Activation.ActivateOnly || !string.IsNullOrEmpty(c.Formula) || (c.Prop != null && c.Prop.IsReadOnly);
                if (AutoSizeColumnsMode == DataGridViewAutoSizeColumnsMode.Fill) d.FillWeight = Math.Max(1, c.Width);
                else d.Width = Math.Max(5, c.Width);
                var ha = c.Header.AppearanceIfAny;
                if (ha != null && !ha.BackColor.IsEmpty) { EnableHeadersVisualStyles = false; d.HeaderCell.Style.BackColor = ha.BackColor; }
                if (ha != null && !ha.ForeColor.IsEmpty) d.HeaderCell.Style.ForeColor = ha.ForeColor;
                var s = band.SortedColumns.Entries.FirstOrDefault(x => x.Column == c);
                d.HeaderCell.SortGlyphDirection = s == null ? SortOrder.None : s.Descending ? SortOrder.Descending : SortOrder.Ascending;
            }
        }

        static DataGridViewColumn NewColumn(UltraGridColumn c)
        {
            var d = (DataGridViewColumn)Activator.CreateInstance(DgvColumnType(c));
            d.Tag = c;
            d.Name = c.Key;
            d.SortMode = DataGridViewColumnSortMode.Programmatic;
            if (d is DataGridViewImageColumn ic) ic.ImageLayout = DataGridViewImageCellLayout.Zoom;
            return c.Dgv = d;
        }

        internal UltraGridColumn ColumnAt(int index) => index >= 0 && index < Columns.Count ? Columns[index].Tag as UltraGridColumn : null;

        static DataGridViewContentAlignment Align(HAlign h) =>
            h == HAlign.Right ? DataGridViewContentAlignment.MiddleRight : h == HAlign.Center ? DataGridViewContentAlignment.MiddleCenter : DataGridViewContentAlignment.MiddleLeft;

        void ApplyAppearance(Appearance a, DataGridViewCellStyle style)
        {
            if (a == null) return;
            if (!a.BackColor.IsEmpty) style.BackColor = a.BackColor;
            if (!a.ForeColor.IsEmpty) style.ForeColor = a.ForeColor;
            if (a.TextHAlign != HAlign.Default) style.Alignment = Align(a.TextHAlign);
            if (a.FontData.Bold != DefaultableBoolean.Default || a.FontData.Underline != DefaultableBoolean.Default || a.FontData.Italic != DefaultableBoolean.Default || a.FontData.SizeInPoints > 0)
            {
                if (!fonts.TryGetValue(a, out var f)) fonts[a] = f = a.FontData.ToFont(Font);
                style.Font = f;
            }
        }

        internal static string FormatValue(UltraGridColumn col, object v)
        {
            if (Values.IsNull(v)) return col.NullText ?? "";
            if (v is byte[] || v is Image) return "";
            if (!string.IsNullOrEmpty(col.Format) && v is IFormattable f)
            {
                try { return f.ToString(col.Format, CultureInfo.CurrentCulture); } catch (FormatException) { }
            }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        internal string SummaryText(UltraGridColumn col) =>
            string.Join(Environment.NewLine, Band.Summaries.Where(s => s.SourceColumn == col).Select(s => s.SummaryValue.Text));

        protected override void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(e);
            var col = ColumnAt(e.ColumnIndex);
            if (col == null || e.RowIndex < 0) return;
            if (e.RowIndex >= display.Count) { e.Value = col.Dgv is DataGridViewTextBoxColumn ? SummaryText(col) : null; return; }
            if (display[e.RowIndex].IsGroupByRow) return;
            var cell = display[e.RowIndex].Cells[col];
            var v = cell.Value;
            if (col.Dgv is DataGridViewImageColumn) e.Value = cell.Image();
            else if (col.Dgv is DataGridViewCheckBoxColumn) e.Value = v is bool b && b;
            else e.Value = v;
        }

        protected override void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            base.OnCellValuePushed(e);
            var col = ColumnAt(e.ColumnIndex);
            var row = DataRowAt(e.RowIndex);
            if (col != null && row != null) row.Cells[col].Value = e.Value;
        }

        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            var col = ColumnAt(e.ColumnIndex);
            if (col != null && e.RowIndex >= 0)
            {
                if (e.RowIndex >= display.Count)
                {
                    e.CellStyle.BackColor = Color.Gainsboro;
                    e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                    if (!fonts.TryGetValue(DisplayLayout.Override.SummaryValueAppearance, out var bold)) fonts[DisplayLayout.Override.SummaryValueAppearance] = bold = new Font(Font, FontStyle.Bold);
                    e.CellStyle.Font = bold;
                    e.FormattingApplied = e.Value is string;
                }
                else if (!display[e.RowIndex].IsGroupByRow)
                {
                    var row = display[e.RowIndex];
                    var value = row.Cells[col].Value;
                    ApplyAppearance(col.CellAppearanceIfAny, e.CellStyle);
                    ApplyAppearance(col.ValueBasedAppearance?.Resolve(value), e.CellStyle);
                    var ar = DisplayLayout.Override.ActiveRowAppearance;
                    if (row == activeRow && ar != null && !ar.BackColor.IsEmpty)
                    {
                        e.CellStyle.BackColor = e.CellStyle.SelectionBackColor = ar.BackColor;
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor;
                    }
                    if (col.Dgv is DataGridViewTextBoxColumn || col.Dgv is DataGridViewButtonColumn)
                    {
                        e.Value = FormatValue(col, Values.IsNull(value) && col.Style == ColumnStyle.Button ? col.DefaultCellValue : value);
                        e.FormattingApplied = true;
                    }
                }
            }
            base.OnCellFormatting(e);
        }

        // A group-by row is one line across the grid: the column's caption, the value and the number of its rows.
        protected override void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e)
        {
            base.OnRowPostPaint(e);
            var g = RowAt(e.RowIndex);
            if (g == null || !g.IsGroupByRow) return;
            var a = DisplayLayout.Override.GroupByRowAppearance;
            int left = e.RowBounds.Left + (RowHeadersVisible ? RowHeadersWidth : 0);
            var r = new Rectangle(left, e.RowBounds.Top, Math.Max(e.RowBounds.Right, ClientSize.Width) - left, e.RowBounds.Height - 1);
            if (!fonts.TryGetValue(a, out var font)) fonts[a] = font = a.FontData.ToFont(Font);
            using (var back = new SolidBrush(a.BackColor.IsEmpty ? SystemColors.Control : a.BackColor)) e.Graphics.FillRectangle(back, r);
            if (g == activeRow) e.Graphics.DrawRectangle(SystemPens.Highlight, r);
            var text = new string(' ', 4 * g.Level) + (g.Expanded ? "- " : "+ ") + g.GroupColumn.Header.Caption + ": " + FormatValue(g.GroupColumn, g.GroupValue)
                + " (" + g.ItemCount + (g.ItemCount == 1 ? " item)" : " items)");
            TextRenderer.DrawText(e.Graphics, text, font, r, a.ForeColor.IsEmpty ? SystemColors.ControlText : a.ForeColor, TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            if (quiet > 0) return;
            var cc = CurrentCell;
            if (cc == null) return;
            activeColumn = ColumnAt(cc.ColumnIndex) ?? activeColumn;
            var row = RowAt(cc.RowIndex);
            if (row != null && row != activeRow)
            {
                activeRow = row;
                Invalidate();
                AfterRowActivate?.Invoke(this, EventArgs.Empty);
            }
        }

        internal bool Activate(UltraGridRow row, UltraGridColumn col)
        {
            bool done = false;
            if (OwnerThread.Run(this, () => done = Activate(row, col))) return done;
            EnsureData();
            int ri = display.IndexOf(row);
            var dc = col?.Dgv != null && col.Dgv.DataGridView == this && col.Dgv.Visible ? col.Dgv : FirstVisibleColumn();
            if (col != null) activeColumn = col;
            if (ri >= 0 && dc != null)
            {
                var target = base.Rows[ri].Cells[dc.Index];
                if (CurrentCell != target) CurrentCell = target;
                return true;
            }
            if (row == activeRow) return true;
            activeRow = row;
            AfterRowActivate?.Invoke(this, EventArgs.Empty);
            return true;
        }

        protected override void OnCellDoubleClick(DataGridViewCellEventArgs e)
        {
            base.OnCellDoubleClick(e);
            var col = ColumnAt(e.ColumnIndex);
            var row = DataRowAt(e.RowIndex);
            if (col != null && row != null) DoubleClickCell?.Invoke(this, new DoubleClickCellEventArgs(row.Cells[col]));
        }

        protected override void OnCellContentClick(DataGridViewCellEventArgs e)
        {
            base.OnCellContentClick(e);
            var col = ColumnAt(e.ColumnIndex);
            var row = DataRowAt(e.RowIndex);
            if (col != null && col.Style == ColumnStyle.Button && row != null)
            {
                Activate(row, col);
                ClickCellButton?.Invoke(this, new CellEventArgs(row.Cells[col]));
            }
        }

        // A right-click (the context menu) does not start editing the current cell.
        protected override void OnMouseDown(MouseEventArgs e)
        {
            rightClick = e.Button == MouseButtons.Right;
            try { base.OnMouseDown(e); } finally { rightClick = false; }
        }

        protected override bool SetCurrentCellAddressCore(int columnIndex, int rowIndex, bool setAnchorCellAddress, bool validateCurrentCell, bool throughMouseClick) =>
            base.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick && !rightClick);

        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            var col = ColumnAt(e.ColumnIndex);
            if (col == null || e.Button != MouseButtons.Left || col.Style == ColumnStyle.Button) return;
            // A left click sorts whatever HeaderClickAction is set to, since this class never
            // reads that setting. In Infragistics a header click sorts only when HeaderClickAction
            // asks for sorting.
            var sorted = Band.SortedColumns;
            var s = sorted.Entries.FirstOrDefault(x => x.Column == col);
            bool desc = s != null && !s.Descending;
            // Group-by columns stay; a click on one turns the order of its groups.
            if ((ModifierKeys & Keys.Control) == 0) sorted.Entries.RemoveAll(x => !x.GroupBy && x != s);
            int i = sorted.Entries.IndexOf(s);
            var entry = new SortEntry(col, desc, s != null && s.GroupBy);
            if (i < 0) sorted.Entries.Add(entry); else sorted.Entries[i] = entry;
            ApplyView();
        }

        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            var col = e.Column.Tag as UltraGridColumn;
            if (quiet == 0 && col != null && AutoSizeColumnsMode == DataGridViewAutoSizeColumnsMode.None) col.WidthValue = e.Column.Width;
        }

        protected override void OnColumnDisplayIndexChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnDisplayIndexChanged(e);
            if (quiet > 0) return;
            var ordered = Columns.Cast<DataGridViewColumn>().OrderBy(c => c.DisplayIndex).Select(c => c.Tag as UltraGridColumn).Where(c => c != null).ToList();
            Band.Columns.SetOrder(ordered);
        }

        // The handlers of KeyDown may take a key (e.Handled); the grid then leaves it alone.
        protected override bool ProcessDataGridViewKey(KeyEventArgs e) => e.Handled || base.ProcessDataGridViewKey(e);

        protected override bool ProcessDialogKey(Keys keyData)
        {
            if ((keyData & Keys.KeyCode) == Keys.Enter)
            {
                OnKeyDown(new KeyEventArgs(keyData));
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        public bool PerformAction(UltraGridAction action) => PerformAction(action, false, false);

        public bool PerformAction(UltraGridAction action, bool shift, bool control)
        {
            bool done = false;
            if (OwnerThread.Run(this, () => done = PerformAction(action, shift, control))) return done;
            EnsureData();
            switch (action)
            {
                case UltraGridAction.Copy: return Copy();
                case UltraGridAction.ExitEditMode: return EndEdit();
                case UltraGridAction.AboveCell: return Move(-1, 0);
                case UltraGridAction.BelowCell: return Move(1, 0);
                case UltraGridAction.NextCellAllRows: return Move(0, 1);
                case UltraGridAction.PrevCellAllRows: return Move(0, -1);
                // Every other action does nothing and still reports success. Infragistics carries
                // out each UltraGridAction, such as expanding rows or moving to the first row.
                default: return true;
            }
        }

        bool Move(int dr, int dc)
        {
            var cols = Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
            if (display.Count == 0 || cols.Count == 0) return false;
            var cc = CurrentCell;
            int r = cc == null || cc.RowIndex >= display.Count ? 0 : cc.RowIndex;
            int ci = cc == null ? 0 : Math.Max(0, cols.IndexOf(Columns[cc.ColumnIndex]));
            if (cc != null)
            {
                if (dr != 0) r = Math.Max(0, Math.Min(display.Count - 1, r + dr));
                ci += dc;
                if (ci >= cols.Count) { if (r < display.Count - 1) { r++; ci = 0; } else ci = cols.Count - 1; }
                if (ci < 0) { if (r > 0) { r--; ci = cols.Count - 1; } else ci = 0; }
            }
            CurrentCell = base.Rows[r].Cells[cols[ci].Index];
            return true;
        }

        bool Copy()
        {
            EndEdit();
            var cells = SelectedCells.Cast<DataGridViewCell>().Where(c => DataRowAt(c.RowIndex) != null && ColumnAt(c.ColumnIndex) != null).ToList();
            if (cells.Count == 0 && CurrentCell != null && DataRowAt(CurrentCell.RowIndex) != null) cells.Add(CurrentCell);
            if (cells.Count == 0) return false;
            var rowIdx = cells.Select(c => c.RowIndex).Distinct().OrderBy(i => i).ToList();
            var cols = cells.Select(c => Columns[c.ColumnIndex]).Distinct().OrderBy(c => c.DisplayIndex).ToList();
            var set = new HashSet<long>(cells.Select(c => (long)c.RowIndex << 20 | (long)c.ColumnIndex));
            var sb = new StringBuilder();
            if (cells.Count > 1 && DisplayLayout.Override.AllowMultiCellOperations == AllowMultiCellOperation.CopyWithHeaders)
                sb.Append(string.Join("\t", cols.Select(c => c.HeaderText))).Append("\r\n");
            foreach (var r in rowIdx)
                sb.Append(string.Join("\t", cols.Select(c => set.Contains((long)r << 20 | (long)c.Index) ? FormatValue((UltraGridColumn)c.Tag, display[r].Cells[(UltraGridColumn)c.Tag].Value) : ""))).Append("\r\n");
            Clipboard.SetText(sb.ToString().TrimEnd('\r', '\n'));
            return true;
        }

        // The cell, row or column under a point of the grid.
        internal object ContextAt(Point p, Type type)
        {
            EnsureData();
            var hit = HitTest(p.X, p.Y);
            var col = ColumnAt(hit.ColumnIndex);
            var row = hit.Type == DataGridViewHitTestType.Cell ? RowAt(hit.RowIndex) : null;
            if (type == typeof(UltraGridCell)) return row != null && !row.IsGroupByRow && col != null ? row.Cells[col] : null;
            if (type == typeof(UltraGridRow)) return row;
            if (type == typeof(UltraGridColumn)) return col;
            return null;
        }

        internal int MeasureColumn(UltraGridColumn col)
        {
            EnsureData();
            int w = TextRenderer.MeasureText(col.Header.Caption ?? "", Font).Width + 24;
            foreach (var r in view.Take(2000))
                w = Math.Max(w, TextRenderer.MeasureText(FormatValue(col, r.Cells[col].Value), Font).Width + 12);
            var st = SummaryText(col);
            if (st.Length > 0) w = Math.Max(w, TextRenderer.MeasureText(st, Font).Width + 12);
            return w;
        }

        internal List<UltraGridColumn> VisibleColumns() { EnsureData(); return Band.Columns.Ordered.Where(c => !c.Hidden).ToList(); }

        public void PrintPreview()
        {
            EnsureData();
            var doc = new PrintDocument();
            var args = new CancelablePrintPreviewEventArgs(doc);
            InitializePrintPreview?.Invoke(this, args);
            if (args.Cancel) return;
            int next = 0, page = 0;
            doc.BeginPrint += (s, a) => { next = 0; page = 0; };
            doc.PrintPage += (s, a) => { next = PrintPage(a, args.DefaultLogicalPageLayoutInfo, next, ++page); a.HasMorePages = next < view.Count; };
            using (var dlg = new PrintPreviewDialog { Document = doc })
            {
                var st = args.PrintPreviewSettings;
                if (st.DialogWidth > 0 && st.DialogHeight > 0)
                {
                    dlg.StartPosition = FormStartPosition.Manual;
                    dlg.Bounds = new Rectangle(st.DialogLeft, st.DialogTop, st.DialogWidth, st.DialogHeight);
                }
                dlg.PrintPreviewControl.Zoom = st.Zoom > 0 ? st.Zoom : 1;
                dlg.ShowDialog(FindForm());
            }
        }

        int PrintPage(PrintPageEventArgs a, LogicalPageLayoutInfo info, int start, int page)
        {
            var g = a.Graphics;
            var b = a.MarginBounds;
            var cols = VisibleColumns();
            float total = Math.Max(1, cols.Sum(c => c.Width));
            // Columns are scaled into one page width whenever they are wider than the page or
            // FitWidthToPages is above 0, whatever its number. Infragistics can spread a wide grid
            // over several pages across. Only the data rows that pass the filters are printed
            // here, with no group-by rows, summaries or cell appearances.
            float scale = info.FitWidthToPages > 0 || total > b.Width ? b.Width / total : 1;
            using (var bold = new Font(Font, FontStyle.Bold))
            using (var hf = new Font(Font.FontFamily, info.PageHeaderAppearance.FontData.SizeInPoints > 0 ? info.PageHeaderAppearance.FontData.SizeInPoints : Font.SizeInPoints))
            {
                var center = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
                float y = b.Top;
                if (!string.IsNullOrEmpty(info.PageHeader))
                {
                    var hr = new RectangleF(b.Left, y, b.Width, Math.Max(info.PageHeaderHeight, hf.Height));
                    g.DrawString(info.PageHeader, hf, Brushes.Black, hr, center);
                    if (info.PageHeaderBorderStyle == UIElementBorderStyle.Solid) g.DrawRectangle(Pens.Black, hr.X, hr.Y, hr.Width, hr.Height);
                    y += hr.Height + 4;
                }
                float footerH = string.IsNullOrEmpty(info.PageFooter) ? 0 : Math.Max(info.PageFooterHeight, Font.Height);
                float lineH = Font.GetHeight(g) + 4;
                float x = b.Left;
                foreach (var c in cols) { g.DrawString(c.Header.Caption, bold, Brushes.Black, new RectangleF(x, y, c.Width * scale, lineH)); x += c.Width * scale; }
                y += lineH;
                int i = start;
                for (; i < view.Count && y + lineH <= b.Bottom - footerH; i++, y += lineH)
                {
                    x = b.Left;
                    foreach (var c in cols) { g.DrawString(FormatValue(c, view[i].Cells[c].Value), Font, Brushes.Black, new RectangleF(x, y, c.Width * scale, lineH)); x += c.Width * scale; }
                }
                if (footerH > 0)
                {
                    var fr = new RectangleF(b.Left, b.Bottom - footerH, b.Width, footerH);
                    g.DrawString(info.PageFooter.Replace("<#>", page.ToString()), Font, Brushes.Black, fr, new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center });
                    if (info.PageFooterBorderStyle == UIElementBorderStyle.Solid) g.DrawRectangle(Pens.Black, fr.X, fr.Y, fr.Width, fr.Height);
                }
                return i == start && i < view.Count ? i + 1 : i;
            }
        }
    }

    /// <summary>
    /// Only the selected cells are given; the Infragistics Selected object also holds the selected
    /// rows and columns.
    /// </summary>
    public class Selected
    {
        internal Selected(List<UltraGridCell> cells) { Cells = cells; }
        public List<UltraGridCell> Cells { get; }
    }

    /// <summary>
    /// UltraGrid reads only a few of these: AllowUpdate, RowSelectors, AllowMultiCellOperations,
    /// the alignment of HeaderAppearance, the back color of ActiveRowAppearance and
    /// GroupByRowAppearance. SummaryValueAppearance serves only as the cache key for a bold font.
    /// The grid never reads the other settings, whereas Infragistics applies each of them.
    /// </summary>
    public class UltraGridOverride
    {
        Appearance summaryValue, summaryFooter, groupByRow, activeCell;
        public Appearance ActiveRowAppearance { get; set; }
        public Appearance HeaderAppearance { get; set; }
        public Appearance HotTrackCellAppearance { get; set; }
        public Appearance HotTrackRowAppearance { get; set; }
        public Appearance ActiveCellAppearance { get => activeCell ?? (activeCell = new Appearance()); set => activeCell = value; }
        public Appearance GroupByRowAppearance { get => groupByRow ?? (groupByRow = new Appearance()); set => groupByRow = value; }
        public Appearance SummaryValueAppearance { get => summaryValue ?? (summaryValue = new Appearance()); set => summaryValue = value; }
        public Appearance SummaryFooterAppearance { get => summaryFooter ?? (summaryFooter = new Appearance()); set => summaryFooter = value; }
        public void ResetSummaryValueAppearance() => summaryValue = null;
        public void ResetSummaryFooterAppearance() => summaryFooter = null;
        public void ResetSummaryDisplayArea() => SummaryDisplayArea = SummaryDisplayAreas.Default;
        public AllowAddNew AllowAddNew { get; set; }
        public DefaultableBoolean AllowDelete { get; set; }
        public DefaultableBoolean AllowRowFiltering { get; set; }
        public DefaultableBoolean AllowUpdate { get; set; }
        public DefaultableBoolean AllowGroupBy { get; set; }
        public DefaultableBoolean RowSelectors { get; set; }
        public DefaultableBoolean SummaryFooterCaptionVisible { get; set; }
        public DefaultableBoolean SelectedAppearancesEnabled { get; set; }
        public DefaultableBoolean ActiveAppearancesEnabled { get; set; }
        public HeaderClickAction HeaderClickAction { get; set; }
        public RowSelectorHeaderStyle RowSelectorHeaderStyle { get; set; }
        public HeaderStyle HeaderStyle { get; set; }
        public HeaderPlacement HeaderPlacement { get; set; }
        public GroupBySummaryDisplayStyle GroupBySummaryDisplayStyle { get; set; }
        public SummaryDisplayAreas SummaryDisplayArea { get; set; }
        public SelectType SelectTypeRow { get; set; }
        public SelectType SelectTypeCell { get; set; }
        public SelectType SelectTypeCol { get; set; }
        public AllowMultiCellOperation AllowMultiCellOperations { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public int ActiveCellBorderThickness { get; set; }
        public RowSizing RowSizing { get; set; }
        public SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider FilterUIProvider { get; set; }
    }
}

namespace Infragistics.Win
{
    // An element of a control's surface: what lies under a point.
    public class UIElement
    {
        readonly Func<Point, Type, object> resolve;
        readonly Point point;
        internal UIElement(Func<Point, Type, object> resolve, Point point) { this.resolve = resolve; this.point = point; }
        public UIElement ElementFromPoint(Point p) => new UIElement(resolve, p);
        public object GetContext(Type type) => resolve(point, type);
    }
}

namespace Infragistics.Win.SupportDialogs.FilterUIProvider
{
    /// <summary>
    /// An empty component, so setting it gives no filter drop-downs, unlike Infragistics, which
    /// shows its Excel-style filter menu in the column headers.
    /// </summary>
    public class UltraGridFilterUIProvider : Component { }
}
