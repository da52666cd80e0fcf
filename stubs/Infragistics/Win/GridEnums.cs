// Stand-in for the Infragistics UltraGrid enumerations and event arguments (Infragistics.Win.UltraWinGrid).
using System;
using System.ComponentModel;
using System.Drawing.Printing;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Each enum here lists only a few of the members of the UltraWinGrid enum with the same name,
    /// and the library enums define more values. Because these members are numbered by position,
    /// their numeric values need not match the library's, so code should not rely on casts to or
    /// from int.
    /// </summary>
    public enum AllowAddNew { Default, No }
    public enum AllowRowSummaries { Default, False, True, BasedOnDataType }
    public enum AllowMultiCellOperation { Default, All, Copy, CopyWithHeaders }
    public enum Activation { AllowEdit, ActivateOnly }
    public enum AutoFitStyle { None, ResizeAllColumns }
    public enum AutoResizeColumnWidthOptions { All }
    public enum ButtonDisplayStyle { Default, Always, OnCellActivate }
    public enum CellClickAction { Default, EditAndSelectText, RowSelect }
    public enum CellDisplayStyle { Default, PlainText }
    public enum ClippingOverride { Default, Yes }
    public enum ColumnAutoSizeMode { Default, AllRowsInBand }
    public enum ColumnStyle { Default, Button }
    public enum FilterComparisionOperator { Equals, NotEquals }
    public enum FilterLogicalOperator { And, Or }
    public enum GroupBySummaryDisplayStyle { Default, SummaryCells }
    public enum HeaderClickAction { Default, SortMulti }
    public enum HeaderPlacement { Default, FixedOnTop }
    public enum PerformAutoSizeType { VisibleRows }
    public enum PropertyCategories { All }
    public enum RowSelectorHeaderStyle { Default, ColumnChooserButton }
    public enum RowSizing { Default, AutoFree }
    public enum SelectType { Default, Extended }
    public enum SummaryDisplayAreas { Default, BottomFixed }
    public enum SummaryType { Sum }
    public enum UltraGridAction { Copy, ExitEditMode, AboveCell, BelowCell, NextCellAllRows, PrevCellAllRows, FirstActivation }
    public enum ViewStyleBand { Default, OutlookGroupBy }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class DoubleClickCellEventArgs : CellEventArgs
    {
        public DoubleClickCellEventArgs(UltraGridCell cell) : base(cell) { }
    }

    public class AfterRowFilterChangedEventArgs : EventArgs
    {
        public AfterRowFilterChangedEventArgs(UltraGridColumn column, ColumnFilter filter) { Column = column; NewColumnFilter = filter; }
        public UltraGridColumn Column { get; }
        public ColumnFilter NewColumnFilter { get; }
    }

    public class FilterCellValueChangedEventArgs : EventArgs { }
    public class ClearAllFilterButtonClickedEventArgs : EventArgs { }

    public class SummaryValueChangedEventArgs : EventArgs
    {
        public SummaryValueChangedEventArgs(SummaryValue value) { SummaryValue = value; }
        public SummaryValue SummaryValue { get; }
    }

    public class PrintPreviewSettings
    {
        public double Zoom { get; set; } = 1;
        public int DialogLeft { get; set; }
        public int DialogTop { get; set; }
        public int DialogWidth { get; set; }
        public int DialogHeight { get; set; }
    }

    public class LogicalPageLayoutInfo
    {
        public int FitWidthToPages { get; set; }
        public string PageHeader { get; set; }
        public int PageHeaderHeight { get; set; }
        public Appearance PageHeaderAppearance { get; } = new Appearance();
        public UIElementBorderStyle PageHeaderBorderStyle { get; set; }
        public string PageFooter { get; set; }
        public int PageFooterHeight { get; set; }
        public Appearance PageFooterAppearance { get; } = new Appearance();
        public UIElementBorderStyle PageFooterBorderStyle { get; set; }
        public ClippingOverride ClippingOverride { get; set; }
    }

    public class CancelablePrintPreviewEventArgs : CancelEventArgs
    {
        public CancelablePrintPreviewEventArgs(PrintDocument document) { PrintDocument = document; }
        public PrintPreviewSettings PrintPreviewSettings { get; } = new PrintPreviewSettings();
        public LogicalPageLayoutInfo DefaultLogicalPageLayoutInfo { get; } = new LogicalPageLayoutInfo();
        public PrintDocument PrintDocument { get; }
    }
}
