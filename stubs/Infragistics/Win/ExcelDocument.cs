// Stand-in for the Infragistics Excel document model (Infragistics.Documents.Excel): a workbook of cells and cell
// formats, saved as a real .xlsx through MiniExcel.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using MiniExcelLibs;

namespace Infragistics.Documents.Excel
{
    public enum CellBorderLineStyle { Default, None }
    public enum ExcelDefaultableBoolean { Default, True, False }

    public class CellFill
    {
        CellFill(Color color) { Color = color; }
        public Color Color { get; }
        public static CellFill NoColor { get; } = new CellFill(Color.Empty);
        public static CellFill CreateSolidFill(Color color) => new CellFill(color);
    }

    public interface IWorksheetCellFormat
    {
        CellBorderLineStyle BottomBorderStyle { get; set; }
        CellBorderLineStyle TopBorderStyle { get; set; }
        CellBorderLineStyle LeftBorderStyle { get; set; }
        CellBorderLineStyle RightBorderStyle { get; set; }
        CellFill Fill { get; set; }
        WorkbookFont Font { get; }
        string FormatString { get; set; }
    }

    public class WorkbookFont
    {
        public ExcelDefaultableBoolean Bold { get; set; }
        public Color ColorInfo { get; set; }
    }

    class WorksheetCellFormat : IWorksheetCellFormat
    {
        public CellBorderLineStyle BottomBorderStyle { get; set; }
        public CellBorderLineStyle TopBorderStyle { get; set; }
        public CellBorderLineStyle LeftBorderStyle { get; set; }
        public CellBorderLineStyle RightBorderStyle { get; set; }
        public CellFill Fill { get; set; }
        public WorkbookFont Font { get; } = new WorkbookFont();
        public string FormatString { get; set; }
    }

    public class Workbook
    {
        public WorksheetCollection Worksheets { get; } = new WorksheetCollection();

        // Writes the first worksheet's values (formats are kept in the model only).
        public void Save(string path)
        {
            var sheet = Worksheets.FirstOrDefault();
            var rows = new List<Dictionary<string, object>>();
            if (sheet != null && sheet.Rows.Items.Count > 0)
            {
                int lastRow = sheet.Rows.Items.Keys.Max();
                int lastCol = sheet.Rows.Items.Values.SelectMany(r => r.Cells.Items.Keys).DefaultIfEmpty(0).Max();
                for (int r = 0; r <= lastRow; r++)
                {
                    var d = new Dictionary<string, object>();
                    sheet.Rows.Items.TryGetValue(r, out var row);
                    for (int c = 0; c <= lastCol; c++)
                    {
                        WorksheetCell cell = null;
                        row?.Cells.Items.TryGetValue(c, out cell);
                        d[ColumnName(c)] = Plain(cell?.Value);
                    }
                    rows.Add(d);
                }
            }
            MiniExcel.SaveAs(path, rows, printHeader: false, sheetName: sheet?.Name ?? "Sheet1", overwriteFile: true);
        }

        static object Plain(object v)
        {
            if (v == null || v is DBNull || v is byte[] || v is Image) return null;
            if (v is string || v is bool || v is DateTime || v is decimal || v is double || v is float || v is int || v is long || v is short || v is byte) return v;
            return Convert.ToString(v);
        }

        static string ColumnName(int c) => c < 26 ? ((char)('A' + c)).ToString() : ColumnName(c / 26 - 1) + (char)('A' + c % 26);
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        readonly List<Worksheet> sheets = new List<Worksheet>();
        /// <summary>
        /// Names are not checked here, so a repeated name is added as given. Infragistics rejects a
        /// name that another sheet of the workbook already uses.
        /// </summary>
        public Worksheet Add(string name) { var w = new Worksheet(name); sheets.Add(w); return w; }
        public Worksheet this[int index] => sheets[index];
        public int Count => sheets.Count;
        public IEnumerator<Worksheet> GetEnumerator() => sheets.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Worksheet
    {
        internal Worksheet(string name) { Name = name; }
        public string Name { get; }
        public IndexedCollection<WorksheetRow> Rows { get; } = new IndexedCollection<WorksheetRow>();
    }

    // Rows of a sheet and cells of a row: made on first use, by index.
    public class IndexedCollection<T> where T : new()
    {
        internal readonly Dictionary<int, T> Items = new Dictionary<int, T>();
        public T this[int index]
        {
            get
            {
                // Only negative indexes throw here. Infragistics also rejects an index past the
                // row or column limit of the workbook's file format.
                if (index < 0) throw new ArgumentOutOfRangeException(nameof(index));
                if (!Items.TryGetValue(index, out var item)) Items[index] = item = new T();
                return item;
            }
        }
    }

    public class WorksheetRow
    {
        public IndexedCollection<WorksheetCell> Cells { get; } = new IndexedCollection<WorksheetCell>();
    }

    public class WorksheetCell
    {
        public object Value { get; set; }
        public IWorksheetCellFormat CellFormat { get; } = new WorksheetCellFormat();
    }
}
