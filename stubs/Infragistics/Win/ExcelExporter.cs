// Stand-in for the Infragistics grid Excel exporter (Infragistics.Win.UltraWinGrid.ExcelExport): writes the grid's
// visible columns and rows, then its summaries, to a workbook and raises the exporter's events.
using System;
using System.ComponentModel;
using System.Linq;
using Infragistics.Documents.Excel;

namespace Infragistics.Win.UltraWinGrid.ExcelExport
{
    public enum BandSpacing { Default, None }

    public class InitializeColumnEventArgs : EventArgs
    {
        internal InitializeColumnEventArgs(UltraGridColumn column) { Column = column; }
        public UltraGridColumn Column { get; }
        public string ExcelFormatStr { get; set; }
    }

    public class ExportEventArgs : EventArgs
    {
        internal ExportEventArgs(Worksheet sheet, int row, int column) { CurrentWorksheet = sheet; CurrentRowIndex = row; CurrentColumnIndex = column; }
        public Worksheet CurrentWorksheet { get; }
        public int CurrentRowIndex { get; }
        public int CurrentColumnIndex { get; }
    }

    public class CellExportedEventArgs : ExportEventArgs
    {
        internal CellExportedEventArgs(Worksheet sheet, int row, int column, UltraGridCell cell) : base(sheet, row, column) { GridCell = cell; }
        public UltraGridCell GridCell { get; }
        public object Value => GridCell.Value;
    }

    public class RowExportedEventArgs : ExportEventArgs
    {
        internal RowExportedEventArgs(Worksheet sheet, int row, int column, UltraGridRow gridRow) : base(sheet, row, column) { GridRow = gridRow; }
        public UltraGridRow GridRow { get; }
    }

    public class SummaryCellExportingEventArgs : ExportEventArgs
    {
        internal SummaryCellExportingEventArgs(Worksheet sheet, int row, int column, SummaryValue summary) : base(sheet, row, column) { Summary = summary; }
        public SummaryValue Summary { get; }
        public bool Cancel { get; set; }
    }

    public class SummaryCellExportedEventArgs : ExportEventArgs
    {
        internal SummaryCellExportedEventArgs(Worksheet sheet, int row, int column, SummaryValue summary) : base(sheet, row, column) { Summary = summary; }
        public SummaryValue Summary { get; }
    }

    public class UltraGridExcelExporter : Component
    {
        public BandSpacing BandSpacing { get; set; }
        public event EventHandler<InitializeColumnEventArgs> InitializeColumn;
        public event EventHandler<CellExportedEventArgs> CellExported;
        public event EventHandler<RowExportedEventArgs> RowExported;
        public event EventHandler<SummaryCellExportingEventArgs> SummaryCellExporting;
        public event EventHandler<SummaryCellExportedEventArgs> SummaryCellExported;

        public Workbook Export(UltraGrid grid, string fileName)
        {
            var book = new Workbook();
            var sheet = book.Worksheets.Add("Sheet1");
            var cols = grid.VisibleColumns();
            var formats = new string[cols.Count];
            for (int c = 0; c < cols.Count; c++)
            {
                var e = new InitializeColumnEventArgs(cols[c]);
                InitializeColumn?.Invoke(this, e);
                formats[c] = e.ExcelFormatStr;
                var h = sheet.Rows[0].Cells[c];
                h.Value = cols[c].Header.Caption;
                h.CellFormat.Font.Bold = ExcelDefaultableBoolean.True;
            }
            int r = 1;
            // Only band 0's data rows that pass the filters are written, flat and in sort order.
            // Group-by rows and child bands are not exported, unlike Infragistics, which writes
            // the grid's hierarchy and group-by rows.
            foreach (var row in grid.ViewRows.ToList())
            {
                for (int c = 0; c < cols.Count; c++)
                {
                    var cell = sheet.Rows[r].Cells[c];
                    // Only the value and the column's format string reach the sheet. The grid's
                    // cell appearances (colors, fonts, alignment) are not copied, unlike
                    // Infragistics, which carries them into the cell formats.
                    cell.Value = row.Cells[cols[c]].Value;
                    cell.CellFormat.FormatString = formats[c];
                    CellExported?.Invoke(this, new CellExportedEventArgs(sheet, r, c, row.Cells[cols[c]]));
                }
                r++;
                RowExported?.Invoke(this, new RowExportedEventArgs(sheet, r, 0, row));
            }
            foreach (var s in grid.DisplayLayout.Bands[0].Summaries)
            {
                int c = cols.IndexOf(s.SourceColumn);
                if (c < 0) continue;
                var sv = s.CopyValue();
                var e = new SummaryCellExportingEventArgs(sheet, r, c, sv);
                SummaryCellExporting?.Invoke(this, e);
                if (e.Cancel) continue;
                var cell = sheet.Rows[r].Cells[c];
                cell.Value = sv.Value;
                cell.CellFormat.FormatString = formats[c];
                cell.CellFormat.Font.Bold = ExcelDefaultableBoolean.True;
                SummaryCellExported?.Invoke(this, new SummaryCellExportedEventArgs(sheet, r, c, sv));
            }
            book.Save(fileName);
            return book;
        }
    }
}
