' Formats Infragistics UltraGrid controls and gives them shared tools: value-based styling, a
' right-click menu for copying, filtering, grouping, layouts, formulas, dashboards, workbook
' export and email, SQL-driven extra columns, and double-click record launching.
' Format_DGV_and_Summaries_Common is the usual entry point. It restyles a grid, attaches the
' handlers, then runs AddCalculatedFieldsToControlCommon, AddFriendlyColumnNames and
' AddContextMenuToGrid in that order. Menu actions rely on DGV_MouseUp having already stored the
' right-clicked cell in a Shared field. All state is Shared, so every grid in the process shares
' it, and a grid's Name keys its layout, formula and smart view files.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports JallaTro
Imports BmsRevealDashboards.UI
Imports BravoBex
Imports Humanizer
Imports Infragistics.Documents.Excel
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.SupportDialogs.ConditionalFormatting
Imports Infragistics.Win.SupportDialogs.FilterUIProvider
Imports Infragistics.Win.UltraWinCalcManager
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport

#End Region

''' <summary>
''' Every member is Shared, so the class is used without instances. Event handlers attached to many
''' grids all run here and can tell grids apart only through sender or the grid's Name.
''' </summary>
Public Class InfraWinHelper
    ''' <summary>
    ''' Set each time a context menu opens, to the grid the menu was opened on; the menu-enabling
    ''' checks read its Name.
    ''' </summary>
    Private Shared Property myGrid As UltraGrid
    ''' <summary>
    ''' Holds only the menu created most recently. Each grid keeps its own menu through its
    ''' ContextMenuStrip property, so this field is not a way to reach a particular grid's menu.
    ''' </summary>
    Private Shared MyContextMenu As ContextMenuStrip
    ''' <summary>
    ''' Cell under the pointer at the last right-button release on any formatted grid, or Nothing
    ''' when the pointer was not over a cell. Filter, group and conditional-format menu actions read
    ''' it and most clear it afterwards, so each of those actions needs a fresh right-click.
    ''' </summary>
    Private Shared LastTouchedCellForContextMenu As UltraGridCell
    ''' <summary>
    ''' Optional; every use checks it for Nothing first, so leaving it unset only skips those calls.
    ''' </summary>
    Public Shared Property oChiv As Chiv
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on oDGV_For_Printing_InitializePrintPreview works.
    ''' Only the grid currently assigned here gets that print-preview setup, and its Text becomes
    ''' the page header and document name.
    ''' </summary>
    Public Shared WithEvents oDGV_For_Printing_Common As UltraGrid
    Friend Shared WithEvents UltraFormattedLinkLabel1 As UltraFormattedLinkLabel
    ''' <summary>
    ''' Grid Names for which the Quick Dashboard item is disabled. These lists are checked with
    ''' List.Contains, an exact, case-sensitive match, so each entry must equal the grid's Name
    ''' character for character.
    ''' </summary>
    Private Shared ReadOnly DisableDashboardsFor As New List(Of String)(New String() {"DGV_RESULTS___", "DGV_TRACE_FIX_SUMMARY", "DGV_SMARTVIEWS", "DGV_SINGLE_SIGNON", "DGV_LOGIC_DEF", "DGV_ACC_GROUPS", "DGV_IMPRINT_DOCS"})
    Private Shared ReadOnly DisableConditionalFormattingFor As New List(Of String)(New String() {"DGV_DW_SUMMARY"})
    ''' <summary>
    ''' Grid Names for which both Save Smart View and Load Smart View are disabled.
    ''' </summary>
    Private Shared ReadOnly DisableSmartViewsFor As New List(Of String)(New String() {"DGV_AUDITS", "DGV_DW_SUMMARY", "DGV_TRACE_FIX_SUMMARY", "DGV_RESULTS___", "DGV_DATA_COLLECTION", "DGV_INV_EVOLUTION", "DGV_PERMISSION_CTRL", "DGV_SMARTVIEWS", "DGV_SINGLE_SIGNON", "DGV_LOGIC_DEF", "DGV_ACC_GROUPS", "DGV_REPORTS", "DGV_RULES_DEFINITIONS", "DGV_RULES_EXECUTION", "DGV_IMPRINT_DOCS"})
    'The SmartViews features add a toolbar bar above the grid, and the grid UI shrinks, Besides the SmartView functionality, it gets messed up when Filers are clreared. Therefore, FIlters are active only when a smartView is loaded ( or when Excel grid emulator is implemented)

    Private Shared ReadOnly DisableCalculatedFieldsFor As New List(Of String)(New String() {"DGV_AUDITS", "DGV_DW_SUMMARY", "DGV_TRACE_FIX_SUMMARY", "DGV_RESULTS", "DGV_DATA_COLLECTION", "DGV_INV_EVOLUTION", "DGV_PERMISSION_CTRL", "DGV_SMARTVIEWS", "DGV_SINGLE_SIGNON", "DGV_LOGIC_DEF", "DGV_ACC_GROUPS", "DGV_REPORTS", "DGV_RULES_DEFINITIONS", "DGV_RULES_EXECUTION", "DGV_IMPRINT_DOCS"})
    ''' <summary>
    ''' Grid Names for which all four grouping items (group, clear groups, expand, collapse) are
    ''' disabled.
    ''' </summary>
    Private Shared ReadOnly DisableGroupByFor As New List(Of String)(New String() {"DGV_PERMISSION_CTRL", "DGV_DW_SUMMARY", "DGV_SMARTVIEWS", "DGV_SINGLE_SIGNON", "DGV_LOGIC_DEF", "DGV_ACC_GROUPS", "DGV_REPORTS", "DGV_RULES_DEFINITIONS", "DGV_RULES_EXECUTION", "DGV_IMPRINT_DOCS"})

    ''' <summary>
    ''' Restyles every band and column of the grid and wires the shared handlers. Calling it again
    ''' on the same grid is fine, because each handler is removed before it is added. Sorting,
    ''' grouping and band-0 filters are cleared on each call, so reformatting after a user's changes
    ''' resets them. Any exception stops the remaining steps and shows a message instead of
    ''' propagating.
    ''' </summary>
    Public Shared Sub Format_DGV_and_Summaries_Common(oDGV As UltraGrid, Optional AddExcelBehaviour As Boolean = False)
        ' Always True. `Select Case AUTOSUMMARIES` therefore runs the first Case whose Boolean
        ' expression is True, and `AUTOSUMMARIES = (...)` is simply that expression.
        Dim AUTOSUMMARIES As Boolean = True
        Try
            ' New Appearance objects on each call; they are used only by the STATUS value-based
            ' appearance built below.
            Dim FormatAppTotal As New Infragistics.Win.Appearance
            Dim FormatAppClosedItems2 As New Infragistics.Win.Appearance
            Dim FormatAppLateItems3 As New Infragistics.Win.Appearance
            Dim FormatAppChangedItems4 As New Infragistics.Win.Appearance
            Dim FormatAppOpenItems5 As New Infragistics.Win.Appearance
            Dim FormatAppClosedItems6 As New Infragistics.Win.Appearance
            Dim FormatAppClosedItems7 As New Infragistics.Win.Appearance

            Dim FormatAppClosedItems1 As New Infragistics.Win.Appearance


            'Milestones color scheme https://www.color-hex.com/color-palette/36735
            FormatAppTotal.BackColor = Color.FromArgb(164, 186, 41) '#a4ba29
            FormatAppTotal.ForeColor = Color.FromArgb(248, 251, 238) '#f8fbee

            FormatAppClosedItems2.BackColor = Color.FromArgb(33, 110, 153) '#216e99
            FormatAppClosedItems2.ForeColor = Color.FromArgb(245, 252, 254) '#f5fcfe

            FormatAppLateItems3.BackColor = Color.FromArgb(158, 115, 193) '#9e73c1
            FormatAppLateItems3.ForeColor = Color.FromArgb(248, 245, 250) '#f8f5fa 

            FormatAppChangedItems4.BackColor = Color.FromArgb(211, 64, 75) '#d3404b 
            FormatAppChangedItems4.ForeColor = Color.FromArgb(253, 223, 243) '#fddff3
            FormatAppOpenItems5.BackColor = Color.FromArgb(68, 172, 214) '#44acd6
            FormatAppOpenItems5.ForeColor = Color.FromArgb(245, 252, 254) '#f5fcfe

            FormatAppClosedItems6.BackColor = Color.FromArgb(121, 59, 172) '#793bac
            FormatAppClosedItems6.ForeColor = Color.FromArgb(250, 248, 252) '#faf8fc

            FormatAppClosedItems7.BackColor = Color.FromArgb(158, 115, 193) '#9e73c1
            FormatAppClosedItems7.ForeColor = Color.FromArgb(248, 245, 250) '#f8f5fa


            FormatAppClosedItems1.BackColor = Color.FromArgb(120, 220, 150)
            FormatAppClosedItems1.ForeColor = Color.FromArgb(50, 10, 20)


            ' Conditions and appearances pair by position: a STATUS cell equal to R gets
            ' FormatAppTotal, F gets FormatAppClosedItems2, and so on down to A, which gets
            ' FormatAppClosedItems1. Adding a status means adding a condition and an appearance at
            ' the same index. This one object is shared by every STATUS column formatted in this
            ' call.
            Dim AppearanceStatus As New ConditionValueAppearance(New Infragistics.Win.ICondition() _
                                 {
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "R", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "F", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "C", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "X", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "H", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "p", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "U", False, GetType(String)),
                                 New Infragistics.Win.OperatorCondition(Infragistics.Win.ConditionOperator.Equals, "A", False, GetType(String))},
                                 New Infragistics.Win.Appearance() _
                           {
                           FormatAppTotal,
                           FormatAppClosedItems2,
                           FormatAppLateItems3,
                           FormatAppChangedItems4,
                           FormatAppOpenItems5,
                           FormatAppClosedItems6, ' {BackColor=#793bac, ForeColor=#faf8fc}
                           FormatAppClosedItems7,
                           FormatAppClosedItems1})


            'Display autofilters
            Dim FormatFilter = New Infragistics.Win.SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider
            ' A new filter UI provider on each call replaces any earlier one on the layout
            ' Override, so it applies to every band that does not override it.
            oDGV.DisplayLayout.Override.FilterUIProvider = FormatFilter
            'Handlers for recalculation of summaries 
            RemoveHandler oDGV.SummaryValueChanged, AddressOf DGV_SummaryValueChanged
            ' Removing before adding keeps exactly one subscription even when the grid is
            ' formatted many times; removing a handler that was never added does nothing.
            AddHandler oDGV.SummaryValueChanged, AddressOf DGV_SummaryValueChanged
            'Handler to open corresponding treeview form on double-click on grid
            RemoveHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell
            AddHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell

            'CONTEXT MENU
            RemoveHandler oDGV.MouseUp, AddressOf DGV_MouseUp
            AddHandler oDGV.MouseUp, AddressOf DGV_MouseUp

            ' Repeats the pair above; the net result is still a single DoubleClickCell
            ' subscription.
            RemoveHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell
            AddHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell


            ' This only adds the key handler. A later call with False does not remove a handler
            ' added by an earlier call with True.
            If AddExcelBehaviour Then
                RemoveHandler oDGV.KeyDown, AddressOf DGV_KeyDown 'this is an EXCEL Behaviour Key-Down , only when AddExcelBehaviour=TRUE
                AddHandler oDGV.KeyDown, AddressOf DGV_KeyDown 'this is an EXCEL Behaviour Key-Down , only when AddExcelBehaviour=TRUE
            End If


            'Column Scroll Region for Freezing a number of columns and having the others scroll when scrolling left and right.
            oDGV.DisplayLayout.ColScrollRegions.Clear()

            'Row Scrolll Region for Freezing a number of columns and having the others scroll when scrolling top and bottom.
            oDGV.DisplayLayout.RowScrollRegions.Clear()
            ' Group-by columns are stored in SortedColumns, so this also ungroups band 0. Only
            ' band 0 loses its sort and filters.
            oDGV.DisplayLayout.Bands(0).SortedColumns.Clear()
            oDGV.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
            'DO NOT REMOVE SUMMARIES WHEN GRID GETS REFORMATTED
            oDGV.DisplayLayout.Override.ResetSummaryValueAppearance()
            oDGV.DisplayLayout.Override.ResetSummaryFooterAppearance()
            oDGV.DisplayLayout.Override.ResetSummaryDisplayArea()
            oDGV.DisplayLayout.Override.HeaderStyle = HeaderStyle.XPThemed
            oDGV.DisplayLayout.Override.HeaderPlacement = HeaderPlacement.FixedOnTop
            oDGV.DisplayLayout.Override.GroupByRowAppearance.FontData.Bold = DefaultableBoolean.True
            oDGV.DisplayLayout.Override.GroupBySummaryDisplayStyle = GroupBySummaryDisplayStyle.SummaryCells
            oDGV.DisplayLayout.Override.SummaryFooterCaptionVisible = DefaultableBoolean.[False]
            oDGV.DisplayLayout.Override.SummaryValueAppearance.FontData.Bold = DefaultableBoolean.True
            ' The three resets above return summary appearance and display area to their defaults
            ' before fresh values are applied, so repeated calls do not pile up summary styling.
            oDGV.DisplayLayout.Override.SummaryDisplayArea = SummaryDisplayAreas.BottomFixed 'BottomFixed

            'Select Type Code
            oDGV.DisplayLayout.Override.SelectTypeRow = SelectType.Extended '18 OCT 2018
            ' Extended selection lets Ctrl and Shift pick several cells, rows or columns. The Copy
            ' menu action counts selected cells to decide whether to include headers.
            oDGV.DisplayLayout.Override.SelectTypeCell = SelectType.Extended '18 OCT 2018
            oDGV.DisplayLayout.Override.SelectTypeCol = SelectType.Extended '18 OCT 2018

            oDGV.DisplayLayout.SelectionOverlayBorderColor = Color.DarkOrange
            oDGV.DisplayLayout.SelectionOverlayColor = Color.Orange '18 OCT 2018
            oDGV.DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.True

            'Cell Multi Select Code

            oDGV.DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All


            oDGV.DisplayLayout.UseFixedHeaders = True

            'Active Cell Code
            oDGV.DisplayLayout.Override.CellClickAction = CellClickAction.EditAndSelectText
            oDGV.DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.True

            oDGV.DisplayLayout.Override.ActiveCellAppearance.BorderColor = Color.MediumPurple

            oDGV.DisplayLayout.Override.ActiveCellBorderThickness = 2

            ' One Appearance instance is assigned, not copied, to every link-style column in this
            ' call. Changing a property of one such column's CellAppearance later therefore
            ' changes all of them.
            Dim STYLEBLUEUnderlineCursor As New Infragistics.Win.Appearance
            STYLEBLUEUnderlineCursor.ForeColor = Color.Blue
            STYLEBLUEUnderlineCursor.FontData.Underline = DefaultableBoolean.True
            STYLEBLUEUnderlineCursor.Cursor = Cursors.Hand

            ' Walks every band, including child bands, so the key-name rules apply to columns at
            ' any level. Calculated fields, autosizing and most menu actions work on band 0 only.
            Dim bandEnumerator As BandEnumerator = oDGV.DisplayLayout.Bands.GetEnumerator
            While (bandEnumerator.MoveNext())
                Dim oBand As UltraGridBand = bandEnumerator.Current
                Dim colEnumerator As ColumnEnumerator = oDGV.DisplayLayout.Bands(oBand.Index).Columns.GetEnumerator
                While (colEnumerator.MoveNext())
                    Dim oColumName As UltraGridColumn = colEnumerator.Current
                    ' Row summaries are switched off for every column.
                    ' AddCalculatedFieldsToControlCommon, which runs after this loop, turns them
                    ' back on (BasedOnDataType) only for formula columns.
                    oColumName.AllowRowSummaries = AllowRowSummaries.False
                    ' Right-aligns columns whose type name contains DEC or INT, such as
                    ' System.Decimal, System.Int32 or System.Int64. System.Double and
                    ' System.Single do not match and stay left-aligned.
                    If AUTOSUMMARIES = (oColumName.DataType.ToString.ToUpper.Contains("DEC") Or oColumName.DataType.ToString.ToUpper.Contains("INT")) Then
                        oColumName.CellAppearance.TextHAlign = HAlign.Right
                    End If
                    ' Cases are tried in order and the first match wins, so order settles
                    ' overlaps. PERCENT_COST contains COST and is formatted C2, never P0.
                    ' UNIT_QTY_AMOUNT skips the money case because it contains QTY, and lands on
                    ' N2. A key like SITE_CURR stops at SITE and never gets the CURR colour.
                    Select Case AUTOSUMMARIES
                        Case (oColumName.Key.ToUpper.Contains("AMOUNT") Or oColumName.Key.ToUpper.Contains("AMT") Or oColumName.Key.ToUpper.Contains("AMNT") Or oColumName.Key.ToUpper.Contains("PRICE") Or oColumName.Key.ToUpper.Contains("ACT_FREIGHT") Or oColumName.Key.ToUpper.Contains("COST") Or oColumName.Key.ToUpper.Contains("REVENUE") Or oColumName.Key.ToUpper.Contains("CHARGE") Or oColumName.Key.ToUpper.Contains("DEBIT") Or oColumName.Key.ToUpper.Contains("CREDIT") Or oColumName.Key.ToUpper.Contains("BALANCE")) And Not oColumName.Key.ToUpper.Contains("QTY")
                            oColumName.Format = "C2"
                        ' P0 multiplies by 100 and rounds to a whole number, so 0.256 shows as
                        ' about 26 percent; the culture decides where the symbol goes.
                        Case oColumName.Key.ToUpper.Contains("PERCENT")
                            oColumName.Format = "P0"
                        Case oColumName.Key.ToUpper.Contains("QTY")
                            oColumName.Format = "N2"
                        ' Keys that DGV_DoubleClickCell can open get the blue, underlined,
                        ' hand-cursor look. Most entries match anywhere in the key, while the PART
                        ' variants must equal the whole key.
                        Case (oColumName.Key.ToUpper.Contains("PURC_ORDER_ID") Or oColumName.Key.ToUpper.Contains("PO_ID") Or oColumName.Key.ToUpper.Contains("POID") Or oColumName.Key.ToUpper.Contains("PO ID") Or oColumName.Key.ToUpper.Contains("CUST_ORDER_ID") Or oColumName.Key.ToUpper.Contains("CO_ID") Or oColumName.Key.ToUpper.Contains("CUSTORDERS") Or oColumName.Key.ToUpper.Contains("CUST_ORDER") Or oColumName.Key.ToUpper.Contains("BASE_ID") Or oColumName.Key.ToUpper.Contains("RECEIVER_ID") Or oColumName.Key.ToUpper = "PART_ID" Or oColumName.Key.ToUpper = "PARTID" Or oColumName.Key.ToUpper = "PART" Or oColumName.Key.ToUpper = "PART ID" Or oColumName.Key.ToUpper.Contains("ACCOUNT_ID") Or oColumName.Key.ToUpper.Contains("INVOICE_ID") Or oColumName.Key.ToUpper.Contains("QUOTE_ID") Or oColumName.Key.ToUpper.Contains("PACKLIST_ID") Or oColumName.Key.ToUpper.Contains("PACKLISTS") Or oColumName.Key.ToUpper.Contains("VOUCHER_ID"))
                            oColumName.CellAppearance = STYLEBLUEUnderlineCursor
                        ' Site columns move to the first visible position. If several keys contain
                        ' SITE, the one processed last ends up first.
                        Case (oColumName.Key.ToUpper.Contains("SITE"))
                            oColumName.CellAppearance.BackColor = Color.Aquamarine
                            oColumName.Header.VisiblePosition = 0
                        Case (oColumName.Key.ToUpper.Contains("CURR"))
                            oColumName.CellAppearance.BackColor = Color.WhiteSmoke
                        ' Centres the code and applies the status colours built above.
                        Case (oColumName.Key.ToUpper.Contains("STATUS"))
                            oColumName.CellAppearance.TextHAlign = HAlign.Center
                            oColumName.ValueBasedAppearance = AppearanceStatus
                        Case (oColumName.Key.ToUpper.Contains("FORMATTED")) 'WE ADDED FORMATTED in the KEY name of the column and adding in the column formula =[LONG_TEXT]. The font ancounter characters with non UTF format.
                            oColumName.CellClickAction = CellClickAction.EditAndSelectText
                            ' A new editor is created for each matching column on every call. It
                            ' carries a CopyHtml button that shows when the cell is activated, and
                            ' the button's click handler sends Ctrl+C to whatever control has
                            ' focus.
                            Dim myTextEditor = New UltraFormattedTextEditor()
                            AddHandler myTextEditor.EditorButtonClick, AddressOf MyUltraFormattedTextEditor_EditorButtonClick
                            Dim editorButtonRight As EditorButton = New EditorButton("CopyHtml")
                            editorButtonRight.Appearance.Image = My.Resources.Copy
                            myTextEditor.ButtonsRight.Add(editorButtonRight)
                            myTextEditor.ScrollBarDisplayStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarDisplayStyle.ScrollableAsRequired
                            oColumName.EditorComponent = myTextEditor
                            oColumName.ButtonDisplayStyle = ButtonDisplayStyle.OnCellActivate
                            oColumName.CellAppearance.BackColor = Color.AliceBlue

                        ' Clicking a FLAG cell selects the whole row instead of entering edit
                        ' mode.
                        Case oColumName.Key.ToUpper = "FLAG"
                            oColumName.CellClickAction = CellClickAction.RowSelect
                    End Select
                End While
            End While
            ' These run after the column loop. Formula columns added here are not touched by the
            ' key-name rules above, but they do get friendly captions. Any exception in this
            ' method ends the remaining steps with a message.
            AddCalculatedFieldsToControlCommon(oDGV)
            ' Runs after calculated fields are added, so formula columns, whose caption still
            ' equals their key, also get a friendly caption.
            AddFriendlyColumnNames(oDGV)
            ' Does nothing for a grid that already has a ContextMenuStrip, so a designer-assigned
            ' menu is kept and repeated calls do not build duplicates.
            AddContextMenuToGrid(oDGV)
        Catch ex As Exception
            ' Errors are reported but not rethrown, so callers carry on with a partly formatted
            ' grid.
            MsgBox("Error while formatting grid " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Same formatting, plus an optional callback. The filter menu actions invoke it through
    ''' UpdateRowCountLabel so the caller can refresh its row count.
    ''' </summary>
    Public Shared Sub Format_DGV_and_Summaries_Common(oDGV As UltraGrid, Optional AddExcelBehaviour As Boolean = False, Optional UpdateRowCountLabelMethod As Action = Nothing)
        'By setting UpdateRowCointlabelMethod you instruct the Format_DGV_and_Summaries_Common to add this action to grid.Tag and then run it when 'Clear filters' is triggered from the right click context menu
        If Not IsNothing(UpdateRowCountLabelMethod) Then
            ' Overwrites whatever the grid's Tag held. When no callback is passed, the Tag is left
            ' as it was, including any callback stored by an earlier call.
            oDGV.Tag = UpdateRowCountLabelMethod
        End If
        ' Two arguments bind to the two-parameter overload above, because Visual Basic prefers the
        ' candidate that needs no optional default filled in.
        Format_DGV_and_Summaries_Common(oDGV, AddExcelBehaviour)
    End Sub

    ''' <summary>
    ''' This is obsolete, added only for compatibility with older Add-Ons. It does not have the Excel behaviour. The newer method has the same mane *** Do Not Delete
    ''' </summary>
    ''' <param name="oDGV"></param>
    <Obsolete("This is obsolete, added only for compatibility with older Add-Ons. It does not have the Excel behaviour. The newer method has the same mane *** Do Not Delete")>
    Public Shared Sub Format_DGV_and_Summaries_Common(oDGV As UltraGrid)
        ' Reduced formatting, with no status colours, context menu, calculated fields, friendly
        ' captions or key handler. A call that passes only the grid binds here rather than to the
        ' overloads above, since this one needs no optional default.
        Dim AUTOSUMMARIES As Boolean = True
        Try
            'Display autofilters
            Dim FormatFilter = New Infragistics.Win.SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider
            oDGV.DisplayLayout.Override.FilterUIProvider = FormatFilter
            'Handlers for recalculation of summaries 
            RemoveHandler oDGV.SummaryValueChanged, AddressOf DGV_SummaryValueChanged
            ' Each handler is removed before it is added, so repeated calls keep one subscription
            ' each. MouseUp and KeyDown are not attached in this overload.
            RemoveHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell

            AddHandler oDGV.SummaryValueChanged, AddressOf DGV_SummaryValueChanged
            AddHandler oDGV.DoubleClickCell, AddressOf DGV_DoubleClickCell

            'Column Scroll Region for Freezing a number of columns and having the others scroll when scrolling left and right.
            oDGV.DisplayLayout.ColScrollRegions.Clear()

            'Row Scrolll Region for Freezing a number of columns and having the others scroll when scrolling top and bottom.
            oDGV.DisplayLayout.RowScrollRegions.Clear()
            ' Clears band-0 sorting, grouping and filters on each call, as the main overload does.
            oDGV.DisplayLayout.Bands(0).SortedColumns.Clear()
            oDGV.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
            'DO NOT REMOVE SUMMARIES WHEN GRID GETS REFORMATTED
            oDGV.DisplayLayout.Override.ResetSummaryValueAppearance()
            oDGV.DisplayLayout.Override.ResetSummaryFooterAppearance()
            oDGV.DisplayLayout.Override.ResetSummaryDisplayArea()
            oDGV.DisplayLayout.Override.HeaderStyle = HeaderStyle.XPThemed
            oDGV.DisplayLayout.Override.HeaderPlacement = HeaderPlacement.FixedOnTop
            oDGV.DisplayLayout.Override.GroupByRowAppearance.FontData.Bold = DefaultableBoolean.True
            oDGV.DisplayLayout.Override.GroupBySummaryDisplayStyle = GroupBySummaryDisplayStyle.SummaryCells
            oDGV.DisplayLayout.Override.SummaryFooterCaptionVisible = DefaultableBoolean.[False]
            oDGV.DisplayLayout.Override.SummaryValueAppearance.FontData.Bold = DefaultableBoolean.True
            oDGV.DisplayLayout.Override.SummaryDisplayArea = SummaryDisplayAreas.BottomFixed 'BottomFixed

            'Select Type Code
            oDGV.DisplayLayout.Override.SelectTypeRow = SelectType.Extended '18 OCT 2018
            oDGV.DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.True

            'Cell Multi Select Code
            oDGV.DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All


            Dim STYLEBLUEUnderlineCursor As New Infragistics.Win.Appearance
            STYLEBLUEUnderlineCursor.ForeColor = Color.Blue
            STYLEBLUEUnderlineCursor.FontData.Underline = DefaultableBoolean.True
            STYLEBLUEUnderlineCursor.Cursor = Cursors.Hand

            Dim bandEnumerator As BandEnumerator = oDGV.DisplayLayout.Bands.GetEnumerator
            While (bandEnumerator.MoveNext())
                Dim oBand As UltraGridBand = bandEnumerator.Current
                Dim colEnumerator As ColumnEnumerator = oDGV.DisplayLayout.Bands(oBand.Index).Columns.GetEnumerator
                While (colEnumerator.MoveNext())
                    Dim oColumName As UltraGridColumn = colEnumerator.Current
                    ' Same right-alignment test as the main overload: DEC or INT in the type name.
                    If AUTOSUMMARIES = (oColumName.DataType.ToString.ToUpper.Contains("DEC") Or oColumName.DataType.ToString.ToUpper.Contains("INT")) Then
                        oColumName.CellAppearance.TextHAlign = HAlign.Right
                    End If
                    ' A shorter rule list than the main overload: no PERCENT, SITE, CURR, STATUS,
                    ' FORMATTED or FLAG handling, and fewer money and link keys. The first match
                    ' still wins.
                    Select Case AUTOSUMMARIES
                        Case (oColumName.Key.ToUpper.Contains("AMOUNT") Or oColumName.Key.ToUpper.Contains("AMT") Or oColumName.Key.ToUpper.Contains("AMNT") Or oColumName.Key.ToUpper.Contains("PRICE") Or oColumName.Key.ToUpper.Contains("COST") Or oColumName.Key.ToUpper.Contains("CHARGE") Or oColumName.Key.ToUpper.Contains("DEBIT") Or oColumName.Key.ToUpper.Contains("CREDIT") Or oColumName.Key.ToUpper.Contains("BALANCE")) And Not oColumName.Key.ToUpper.Contains("QTY")
                            oColumName.Format = "C2"
                        Case oColumName.Key.ToUpper.Contains("QTY")
                            oColumName.Format = "N2"
                        Case (oColumName.Key.ToUpper.Contains("PURC_ORDER_ID") Or oColumName.Key.ToUpper.Contains("PO_ID") Or oColumName.Key.ToUpper.Contains("POID") Or oColumName.Key.ToUpper.Contains("PO ID") Or oColumName.Key.ToUpper.Contains("CUST_ORDER_ID") Or oColumName.Key.ToUpper.Contains("CO_ID") Or oColumName.Key.ToUpper.Contains("CUSTORDERS") Or oColumName.Key.ToUpper.Contains("CUST_ORDER") Or oColumName.Key.ToUpper.Contains("BASE_ID") Or oColumName.Key.ToUpper.Contains("RECEIVER_ID") Or oColumName.Key.ToUpper = "PART_ID" Or oColumName.Key.ToUpper = "PARTID" Or oColumName.Key.ToUpper = "PART" Or oColumName.Key.ToUpper = "PART ID" Or oColumName.Key.ToUpper.Contains("ACCOUNT_ID") Or oColumName.Key.ToUpper.Contains("INVOICE_ID") Or oColumName.Key.ToUpper.Contains("PACKLIST_ID") Or oColumName.Key.ToUpper.Contains("PACKLISTS"))
                            oColumName.CellAppearance = STYLEBLUEUnderlineCursor

                    End Select
                End While
            End While

        Catch ex As Exception
            MsgBox("Error while formatting grid " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces a column's caption with ColumnsFriendlyNamesDictionary.FriendlyName of its key, in
    ''' every band. It does so only while the caption still equals the key, so captions set by a
    ''' DataTable, a loaded layout or earlier code are kept, and repeated calls change nothing
    ''' further.
    ''' </summary>
    Public Shared Sub AddFriendlyColumnNames(oDGV As UltraGrid)
        Try
            Dim bandEnumerator As BandEnumerator = oDGV.DisplayLayout.Bands.GetEnumerator
            While (bandEnumerator.MoveNext())
                Dim oBand As UltraGridBand = bandEnumerator.Current
                Dim colEnumerator As ColumnEnumerator = oDGV.DisplayLayout.Bands(oBand.Index).Columns.GetEnumerator
                While (colEnumerator.MoveNext())
                    Dim oColumName As UltraGridColumn = colEnumerator.Current
                    If oColumName.Key = oColumName.Header.Caption Then
                        oColumName.Header.Caption = ColumnsFriendlyNamesDictionary. _
                            FriendlyName(oColumName.Key)
                    End If
                End While
            End While
        Catch ex As Exception
            MsgBox("Error while adding friendly names to columns " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Sizes band-0 columns to their content, capping each width at 500. Grids with more than 1500
    ''' rows are skipped unless oForceToRun is True. Any error is swallowed, leaving whatever widths
    ''' had been set before it occurred.
    ''' </summary>
    Public Shared Sub AutoSize_DGV_Common(oDGV As UltraGrid, oForceToRun As Boolean)
        ' THIS IS A VERY SLOOOOOOW RUNNING METHOD, DO NOT RUN IT FOR GRID MORE THAN 1500 RECORDS.
        ' To force running :AutosizeDGV(oTheDataGrid, True) ---> will autosize even if it has more than 1500 records
        Try
            If oDGV.Rows.Count > 1500 AndAlso oForceToRun = False Then
                Exit Sub
            End If
            ' Turning off auto-fit stops the grid from stretching or shrinking the widths set
            ' below to fill the control.
            oDGV.DisplayLayout.AutoFitStyle = AutoFitStyle.None

            Dim colEnumerator As ColumnEnumerator = oDGV.DisplayLayout.Bands(0).Columns.GetEnumerator
            While (colEnumerator.MoveNext())
                Dim oColumName As UltraGridColumn = colEnumerator.Current
                oColumName.AutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
                ' The width is measured from the rows currently visible. AllRowsInBand governs
                ' what a user's double-click on the column edge measures.
                oColumName.Width = oColumName.CalculateAutoResizeWidth(PerformAutoSizeType.VisibleRows, AutoResizeColumnWidthOptions.All)
                ' Caps very wide text columns; for example, a calculated width of 820 becomes 500.
                If oColumName.Width > 500 Then
                    oColumName.Width = 500
                End If

            End While
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Exports the grid to a workbook. With no path, it asks for one in a save dialog and opens the
    ''' saved file. With a path, it writes there silently, which SendGridByEmail uses for its
    ''' attachment. Errors are shown in a message box and not rethrown, so a caller can only tell
    ''' the export failed by checking for the file.
    ''' </summary>
    Public Shared Sub ExcelExporterCommon(oDGV As UltraGrid, Optional oTempPathForEmailAttachment As String = "")
        'This procedure created a separate attachments folder so that the Excel exporter can be used for file exports and also for <send grid>, by using a temp folder
        Try
            ' A new exporter on each call; the handlers below are attached to this instance only.
            Dim oUltraGridExcelExporter As New UltraGridExcelExporter
            oUltraGridExcelExporter.BandSpacing = BandSpacing.None

            ' The summary handlers turn grid summaries into plain workbook values with a fixed
            ' two-decimal format.
            AddHandler oUltraGridExcelExporter.SummaryCellExporting, AddressOf oUltraGridExcelExporter_SummaryCellExporting
            AddHandler oUltraGridExcelExporter.SummaryCellExported, AddressOf oUltraGridExcelExporter_SummaryCellExported


            AddHandler oUltraGridExcelExporter.RowExported, AddressOf oUltraGridExcelExporter_RowExported
            ' Maps the N0 to N3 and C0 to C3 column formats to workbook number formats.
            AddHandler oUltraGridExcelExporter.InitializeColumn, AddressOf oUltraGridExcelExporter_InitializeColumn
            If oTempPathForEmailAttachment = "" Then
                Dim dlg As New SaveFileDialog
                dlg.Filter = "Excel Files|*.xlsx;*.xls"
                dlg.FilterIndex = 1
                dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                ' The grid Text becomes the suggested file name, with colons turned into spaces
                ' and slashes and dots into underscores. For example, Orders: 5/1.2 becomes Orders
                ' 5_1_2, with two spaces.
                dlg.FileName = oDGV.Text.Replace(":", " ").
                    Replace("/", "_").Replace(".", "_")
                dlg.AddExtension = True
                ' Cancelling the dialog exports nothing. On OK, the saved path is passed to
                ' DesktopOpener.Open straight after the export.
                If dlg.ShowDialog() = DialogResult.OK Then
                    Dim outputLocation As String = dlg.FileName
                    oUltraGridExcelExporter.Export(oDGV, outputLocation)
                    DesktopOpener.Open(outputLocation)
                End If

            Else


                ' The caller must make sure the folder exists. The file is written without a
                ' dialog and is not opened.
                oUltraGridExcelExporter.Export(oDGV, oTempPathForEmailAttachment)

            End If

        Catch ex As Exception
            MsgBox("Error while Exporting to Excel" & vbCrLf & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Replaces every band-0 summary with a Sum for each listed column key that exists; keys not in
    ''' the band are skipped silently. Each summary is keyed Tot plus the column key, so AMOUNT
    ''' gives TotAMOUNT.
    ''' </summary>
    Public Shared Sub AddGridDefaultSummaries(oDGV As UltraGrid, KeyOfColumnsToSummarizeAsStringArray As String())
        Try
            ' Clearing first removes summaries added by a user or an earlier call, so only the
            ' listed columns keep totals.
            oDGV.DisplayLayout.Bands(0).Summaries.Clear()
            With oDGV.DisplayLayout.Bands(0)
                For Each s As String In KeyOfColumnsToSummarizeAsStringArray
                    If .Columns.Exists(s) Then
                        .Summaries.Add("Tot" & s, SummaryType.Sum, .Columns(s))
                        With .Summaries("Tot" & s)
                            .Appearance.TextHAlign = HAlign.Right
                            .DisplayFormat = "{0:###,###,###.00}"
                            ' Overrides the fixed pattern set just before with the source column's
                            ' own format: a C2 column gives {0:C2}, and a column with no Format
                            ' gives {0:}, which shows the value's default text.
                            ' DGV_SummaryValueChanged applies the same rule again on every
                            ' recalculation.
                            .DisplayFormat = "{0:" & .SourceColumn.Format & "}"
                            .Appearance.FontData.Bold = DefaultableBoolean.True
                        End With
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox("Error while adding Summaries to grid (AddGridDefaultSummaries)" & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub

    ''' <summary>
    ''' Builds text like Orders (120), or Orders (120) - Groups (3) when AddGroupsCount is True. It
    ''' writes the text to the label, the band-0 header and the grid Text, as the flags ask. The row
    ''' count is FilteredInNonGroupByRowCount, which leaves out rows hidden by filters and group-by
    ''' rows.
    ''' </summary>
    Public Shared Sub GetDgvRowCount_Common(LabelToUpdate As Label, LabelWording As String, oDGV As UltraGrid, Optional AddGroupsCount As Boolean = False, Optional UpdateUltraGridBandZeroCaption As Boolean = False, Optional UpdateUltraGridText As Boolean = False)
        Try
            Dim RowCountString As String = ""
            If Not AddGroupsCount Then
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ")"

            Else
                Dim GroupCount As Integer = 0
                ' Enumerates only the top-level row collection, so when grouping on two columns
                ' only the outer groups are counted.
                Dim Rowenum As RowEnumerator = oDGV.Rows.GetEnumerator
                While Rowenum.MoveNext
                    If Rowenum.Current.IsGroupByRow Then
                        GroupCount = GroupCount + 1
                    End If
                End While
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ") - Groups (" & GroupCount & ")"
            End If

            ' A Nothing label is allowed, so the method can be used just to set the band header or
            ' the grid Text.
            If Not IsNothing(LabelToUpdate) Then
                LabelToUpdate.Text = RowCountString
            End If

            If UpdateUltraGridBandZeroCaption Then
                ' The header is made visible first, so the caption shows even on grids that
                ' normally hide band headers.
                oDGV.DisplayLayout.Bands(0).HeaderVisible = True
                oDGV.DisplayLayout.Bands(0).Header.Caption = RowCountString

            End If
            If UpdateUltraGridText Then
                oDGV.Text = RowCountString
            End If
        Catch ex As Exception
            MsgBox("Error while updating rows count " & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub

    ''' <summary>
    ''' Same as the overload above, without the option to write the grid Text.
    ''' </summary>
    Public Shared Sub GetDgvRowCount_Common(LabelToUpdate As Label, LabelWording As String, oDGV As UltraGrid, Optional AddGroupsCount As Boolean = False, Optional UpdateUltraGridBandZeroCaption As Boolean = False)
        Try
            Dim RowCountString As String = ""
            If Not AddGroupsCount Then
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ")"

            Else
                Dim GroupCount As Integer = 0
                Dim Rowenum As RowEnumerator = oDGV.Rows.GetEnumerator
                While Rowenum.MoveNext
                    If Rowenum.Current.IsGroupByRow Then
                        GroupCount = GroupCount + 1
                    End If
                End While
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ") - Groups (" & GroupCount & ")"
            End If

            If Not IsNothing(LabelToUpdate) Then
                LabelToUpdate.Text = RowCountString
            End If

            If UpdateUltraGridBandZeroCaption Then
                oDGV.DisplayLayout.Bands(0).HeaderVisible = True
                oDGV.DisplayLayout.Bands(0).Header.Caption = RowCountString
            End If
        Catch ex As Exception
            MsgBox("Error while updating rows count. " & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text through a ByRef String instead of a label. Passing a property such as
    ''' SomeLabel.Text works, because Visual Basic copies the value back into the property after the
    ''' call.
    ''' </summary>
    Public Shared Sub GetDgvRowCount_Common2(ByRef ControlToUpdateText As String, LabelWording As String, oDGV As UltraGrid, Optional AddGroupsCount As Boolean = False, Optional UpdateUltraGridBandZeroCaption As Boolean = False, Optional UpdateUltraGridText As Boolean = False)
        Try
            Dim RowCountString As String = ""
            If Not AddGroupsCount Then
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ")"

            Else
                Dim GroupCount As Integer = 0
                Dim Rowenum As RowEnumerator = oDGV.Rows.GetEnumerator
                While Rowenum.MoveNext
                    If Rowenum.Current.IsGroupByRow Then
                        GroupCount = GroupCount + 1
                    End If
                End While
                RowCountString = LabelWording & " (" & oDGV.Rows.FilteredInNonGroupByRowCount & ") - Groups (" & GroupCount & ")"
            End If

            ' A string holding Nothing is left as Nothing. Only a caller whose string already has
            ' a value, even an empty one, receives the count text.
            If Not IsNothing(ControlToUpdateText) Then
                ControlToUpdateText = RowCountString
            End If

            If UpdateUltraGridBandZeroCaption Then
                oDGV.DisplayLayout.Bands(0).HeaderVisible = True
                oDGV.DisplayLayout.Bands(0).Header.Caption = RowCountString

            End If
            If UpdateUltraGridText Then
                oDGV.Text = RowCountString
            End If
        Catch ex As Exception
            MsgBox("Error while updating rows count 2." & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub

    ''' <summary>
    ''' Opens a modal dashboard window built from the grid's data. If a dashboard window for a grid
    ''' with the same Name is already open, it rebinds that window to this grid and refreshes it
    ''' instead of opening another.
    ''' </summary>
    Public Shared Sub CreateQuickDashboardFromUltragrid_Common(oDGV As UltraGrid, Optional oDashboardFromAppResource As Object = Nothing)
        'oDashboardFromAppResource is passed ByVal which means that is a copy of the original memory pointer. Therefore adding or modifying datasources and bindings results in the original Reveal dashboard in the resources being permanently changed (because the memory pointer points to the original location).
        'Now (Jan 2024) oDashboardFromAppResource is converted to XML and a copy of an object created from XML is passed as the oDashboardFromAppResource
        Try
            ' Forms are matched by the Name FRevealDashboardFromUltraGrid and grids by Name only,
            ' so two grids that share a Name on different forms share one dashboard window.
            For Each openForm As Form In Application.OpenForms
                If openForm.Name = "FRevealDashboardFromUltraGrid" Then
                    Dim myForm = TryCast(openForm, FRevealDashboardFromUltraGrid)
                    If myForm.Grid.Name = oDGV.Name Then
                        myForm.Grid = oDGV
                        myForm.RefreshData()
                        Exit Sub
                    End If
                End If
            Next

            Dim oREVEAL As New FRevealDashboardFromUltraGrid
            'Grid is set after the next 3 rows; this is the reason we have ImportDashboard and ImportDashboardForDataTable inside FRevealDashboardFromUltraGrid.
            oREVEAL.PathToFolderForDashboards = TorsatraSharedData.RevealDashboardsForGridsFolder
            oREVEAL.PathToFolderForDashboardsBackups = TorsatraSharedData.RevealDashboardsForGridsBackupsFolder
            oREVEAL.PathToFolderForDashboardsTemplates = TorsatraSharedData.RevealDashboardsForGridsTemplatesFolder
            oREVEAL.Grid = oDGV
            oREVEAL.DashboardFromAppResource = oDashboardFromAppResource
            ' The title is the grid Text up to its first parenthesis, trimmed, so a count suffix
            ' added by GetDgvRowCount_Common is dropped: Open Orders (152) gives Open Orders. Text
            ' with no parenthesis is used whole.
            oREVEAL.DashboardTitle = oDGV.Text.Split("("c)(0).Trim
            oREVEAL.Text = "Quick Dashboard - " & oDGV.Text.Split("("c)(0).Trim
            ' ShowDialog blocks until the dashboard closes, so the statements after it run only
            ' then.
            oREVEAL.ShowDialog()
            If Not IsNothing(oChiv) Then
                oChiv.TE("Refreshed Dashboard for " & oDGV.Name)
            End If

        Catch ex As Exception
            MsgBox("Error while creating dashboard" & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

#Region "GRID LAYOUT PROCEDURES "
    ''' <summary>
    ''' Writes the grid's display layout to LocalUserAppDataPath\&lt;GridName&gt;_LAYOUT.xml,
    ''' overwriting any earlier file; errors are ignored silently. Application.LocalUserAppDataPath
    ''' includes the product version, so layouts saved under one version are not found by another.
    ''' </summary>
    Public Shared Sub SaveGridLayoutCommon(DGV As UltraGrid)

        Try
            Dim layoutPath As String = Application.LocalUserAppDataPath
            DGV.DisplayLayout.SaveAsXml(layoutPath & "\" & DGV.Name & "_LAYOUT.xml")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes every saved layout file for all grids of this user and product version. Any error,
    ''' such as a locked file, stops the loop silently; files already deleted stay deleted.
    ''' </summary>
    Public Shared Sub DeleteAllGridLayoutFiles()
        Try
            Dim di As New DirectoryInfo(Application.LocalUserAppDataPath)
            For Each file In di.GetFiles("*_LAYOUT.xml")
                file.Delete()
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Uses the grid Name as the GetFiles search pattern, so normally at most one file matches.
    ''' </summary>
    Public Shared Sub DeleteGridLayoutForSpecificGrid(DGV As UltraGrid)
        Try
            Dim di As New DirectoryInfo(Application.LocalUserAppDataPath)
            For Each file In di.GetFiles(DGV.Name & "_LAYOUT.xml")
                file.Delete()
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the layout saved by SaveGridLayoutCommon for a grid of this Name, then clears column
    ''' filters on every band so a saved filter never hides rows on load. A missing file or bad XML
    ''' raises an error whose message is passed to oChiv.TE when oChiv is set.
    ''' </summary>
    Public Shared Sub LoadGridLayoutCommon(DGV As UltraGrid)

        Try
            Dim layoutPath As String = Application.LocalUserAppDataPath
            DGV.DisplayLayout.LoadFromXml(layoutPath & "\" & DGV.Name & "_LAYOUT.xml")
            For i As Integer = 0 To DGV.DisplayLayout.Bands.Count - 1
                DGV.DisplayLayout.Bands(i).ColumnFilters.ClearAllFilters()
            Next

        Catch ex As Exception
            If Not IsNothing(oChiv) Then
                oChiv.TE("Error loading Grid-Layout. " & ex.Message)
            End If
        End Try

    End Sub

#End Region 'GRID LAYOUT
#Region "PRINTING EXCEL AND SUMMARIES"
    ''' <summary>
    ''' Sets up print preview for the grid in oDGV_For_Printing_Common: a dialog filling the working
    ''' area at 100 percent zoom, landscape pages, the grid Text as a centred header and the
    ''' document name, and a page-number footer.
    ''' </summary>
    Public Shared Sub oDGV_For_Printing_InitializePrintPreview(sender As Object, e As CancelablePrintPreviewEventArgs) Handles oDGV_For_Printing_Common.InitializePrintPreview
        Try
            e.PrintPreviewSettings.Zoom = 1
            e.PrintPreviewSettings.DialogLeft = SystemInformation.WorkingArea.X
            e.PrintPreviewSettings.DialogTop = SystemInformation.WorkingArea.Y
            e.PrintPreviewSettings.DialogWidth = SystemInformation.WorkingArea.Width
            e.PrintPreviewSettings.DialogHeight = SystemInformation.WorkingArea.Height

            ' All columns are scaled to fit one page across; rows still run onto as many pages as
            ' needed.
            e.DefaultLogicalPageLayoutInfo.FitWidthToPages = 1
            e.DefaultLogicalPageLayoutInfo.PageHeader = oDGV_For_Printing_Common.Text
            e.DefaultLogicalPageLayoutInfo.PageHeaderHeight = 30
            e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.FontData.SizeInPoints = 14
            e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextHAlign = HAlign.Center
            e.DefaultLogicalPageLayoutInfo.PageHeaderAppearance.TextVAlign = VAlign.Middle
            e.DefaultLogicalPageLayoutInfo.PageHeaderBorderStyle = UIElementBorderStyle.Solid
            ' <#> is replaced by the page number on each printed page.
            e.DefaultLogicalPageLayoutInfo.PageFooter = "Page <#>."
            e.DefaultLogicalPageLayoutInfo.PageFooterHeight = 30
            e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.TextHAlign = HAlign.Right
            e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.TextVAlign = VAlign.Middle

            e.DefaultLogicalPageLayoutInfo.PageFooterAppearance.FontData.Italic = DefaultableBoolean.True
            e.DefaultLogicalPageLayoutInfo.PageFooterBorderStyle = UIElementBorderStyle.Solid

            e.DefaultLogicalPageLayoutInfo.ClippingOverride = ClippingOverride.Yes
            e.PrintDocument.DocumentName = oDGV_For_Printing_Common.Text
            ' Page margins are in hundredths of an inch, so 50 is half an inch on each side.
            e.PrintDocument.DefaultPageSettings.Margins.Bottom = 50
            e.PrintDocument.DefaultPageSettings.Margins.Top = 50
            e.PrintDocument.DefaultPageSettings.Margins.Left = 50
            e.PrintDocument.DefaultPageSettings.Margins.Right = 50
            e.PrintDocument.DefaultPageSettings.Landscape = True

        Catch ex As Exception
            MsgBox("Error while printing" & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
#End Region 'PRINTING EXCEL AND SUMMARIES
#Region "CONVERT FROM GRID TO DATATABLE"
    ''' <summary>
    ''' Copies band-0 columns (key and type) and every top-level row into a new DataTable. Unlike
    ''' CopyUltraGridToDataTableCommon, it includes rows hidden by filters. Any error shows a
    ''' message and returns Nothing, so callers must check for it.
    ''' </summary>
    Public Shared Function GetDatatableFromUltragridDataSource_Common(oDGV As UltraGrid) As DataTable
        Try
            Dim dTable As New DataTable
            Dim colEnumerator As ColumnEnumerator = oDGV.DisplayLayout.Bands(0).Columns.GetEnumerator
            Dim aColumn As UltraGridColumn
            While (colEnumerator.MoveNext())
                aColumn = colEnumerator.Current
                dTable.Columns.Add(aColumn.Key, aColumn.DataType)
            End While
            For Each aRow As UltraGridRow In oDGV.Rows
                Dim objectArray As New List(Of Object)

                ' Values are collected in cell-collection order and added by position. They land
                ' in the right DataTable columns only when that order matches the band's column
                ' order used above.
                With aRow.Cells.GetEnumerator
                    While .MoveNext
                        Dim aCell As UltraGridCell = .Current
                        objectArray.Add(aCell.Value)
                    End While
                End With
                ' Rows.Add converts each value to its column's type and throws if a value cannot
                ' be stored, which ends the whole copy.
                dTable.Rows.Add(objectArray.ToArray)
            Next
            Return dTable
        Catch ex As Exception
            MsgBox("Error while converting Grid to Table" & vbCrLf & ex.Message,
                           MsgBoxStyle.Critical, "BMS365")
            Return Nothing
        End Try
    End Function

#End Region 'CONVERT FROM GRID TO DATATABLE

#Region " CONCTROL WITH CALCULATED FIELDS"
    ' This code works with ANY control
    Public Shared Sub AddCalculatedFieldsToControlCommon(ControlToApplyFormulas As Control, Optional Ds As DsFormulas = Nothing)
        'Please note FFormulaBuilder.vb where a local copy of this method is present besides  AddCalculatedFieldsToUltraGrid
        ' Both have to change simultaneously when add-ons updates are done.
        Try
            'Handle for situations when DS is a new and wasn't loaded in the calling code
            If Ds Is Nothing Then
                ' Callers can pass their own DsFormulas to receive the loaded formulas; it is the
                ' same object, so it is filled in place.
                Ds = New DsFormulas
            End If

            ' Formulas are stored per control Name; for example, a grid named DGV_ORDERS reads
            ' DGV_ORDERS_Formulas.xml from the shared calculated-fields folder.
            Dim CalculatedFieldsFilePath As String = CompletePathToCalculatedFieldsFileCommon(ControlToApplyFormulas)
            ' Clearing first means a missing file leaves zero formulas. The removal pass at the
            ' end then drops every formula column from band 0, so deleting the file removes a
            ' grid's calculated fields on the next call.
            Ds.Clear()
            If File.Exists(CalculatedFieldsFilePath) Then
                Ds.ReadXml(CalculatedFieldsFilePath)
            End If

            'Add to each column use the following syntax:
            Dim ControlAsUltraGrid As UltraGrid = TryCast(ControlToApplyFormulas, UltraGrid)
            ' For other controls, the formulas are only read into Ds.
            If ControlAsUltraGrid Is Nothing Then 'CONTROL is not a UltraGrid . Eventually use this method to handle other controls here 
                Exit Sub
            End If


            'Add calc Manager (DISCONNECTED FORM BINDING MODEL has its own call Me.UltraCalcManager1.SetCalcReference(Me.UltraDataSource1))
            If IsNothing(ControlAsUltraGrid.CalcManager) Then
                ' Formula columns are evaluated only through a calc manager, so one is created
                ' when the grid has none.
                ControlAsUltraGrid.CalcManager = New UltraCalcManager
            End If

            If Ds.Formulas.Count > 0 Then
                'ADD HEADERS FOR CALCULATED FIELDS
                Dim MyColumn As String
                For ii As Integer = 0 To Ds.Formulas.Count - 1
                    ' Optional fields missing from the XML come back as DBNull. They get defaults
                    ' here because reading DBNull through the typed properties would throw.
                    If IsDBNull(Ds.Formulas(ii).Item("DecimalPlaces")) Then
                        Ds.Formulas(ii).DecimalPlaces = 0
                    End If
                    If IsDBNull(Ds.Formulas(ii).Item("Description")) Then
                        Ds.Formulas(ii).Description = ""
                    End If
                    If IsDBNull(Ds.Formulas(ii).Item("FormulaExpression")) Then
                        Ds.Formulas(ii).FormulaExpression = ""
                    End If
                    If IsDBNull(Ds.Formulas(ii).Item("DataType")) Then
                        Ds.Formulas(ii).DataType = ""
                    End If

                    MyColumn = Ds.Formulas(ii).FormulaName
                    ' FormulaName is the column key. An existing column with that key, bound or
                    ' not, receives the formula and styling, and a second formula with the same
                    ' name overwrites the first one's settings.
                    If Not ControlAsUltraGrid.DisplayLayout.Bands(0).Columns.Exists(MyColumn) Then
                        ControlAsUltraGrid.DisplayLayout.Bands(0).Columns.Add(MyColumn)
                    End If
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Formula = Ds.Formulas(ii).FormulaExpression
                    'Add Column Header style:
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.Appearance.BackColor = Color.LightGreen
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.Appearance.BackColor2 = Color.LightGreen
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.Appearance.ForeColor = Color.DarkBlue
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.Appearance.FontData.Bold = DefaultableBoolean.True

                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.ToolTipText = "Description: " & vbCrLf & Ds.Formulas(ii).Description _
                        & vbCrLf & vbCrLf & "Formula: " & vbCrLf & Ds.Formulas(ii).FormulaExpression

                    ' Turns row summaries back on for formula columns, which
                    ' Format_DGV_and_Summaries_Common switched off for every column.
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).AllowRowSummaries = AllowRowSummaries.BasedOnDataType
                    ' PositionInGrid sets the visible position. Columns are placed in file order,
                    ' so later formulas can shift earlier ones.
                    ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Header.VisiblePosition = Ds.Formulas(ii).PositionInGrid ' move it to various positions

                    ' Any other DataType text, including the empty default, leaves the column's
                    ' type and format as they were.
                    Select Case Ds.Formulas(ii).DataType 'Should be set up when create/edit formula
                        Case "Percent"
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).DataType = Type.GetType("System.Decimal")
                            ' DecimalPlaces sets the precision: with 1, Format is P1 and 0.256
                            ' shows as about 25.6 percent.
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Format = "P" & Ds.Formulas(ii).DecimalPlaces
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).CellAppearance.TextHAlign = HAlign.Right

                        Case "Decimal"
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).DataType = Type.GetType("System.Decimal")
                            ' For example, DecimalPlaces 2 gives N2, so 1234.5 shows as 1,234.50
                            ' in an English culture.
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Format = "N" & Ds.Formulas(ii).DecimalPlaces
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).CellAppearance.TextHAlign = HAlign.Right
                        Case "Integer"
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).DataType = Type.GetType("System.Int32") '(Int32)
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).CellAppearance.TextHAlign = HAlign.Right
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).Format = "N0"
                        Case "Bit"
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).DataType = Type.GetType("System.Boolean")
                        Case "Date"
                            ControlAsUltraGrid.DisplayLayout.Bands(0).Columns(MyColumn).DataType = Type.GetType("System.DateTime")
                    End Select
                Next
            End If

            'Remove Unnecessary Key 
            ' A copy of the columns is walked, because columns are removed from the band inside the loop.
            For Each aColumn As UltraGridColumn In ControlAsUltraGrid.DisplayLayout.Bands(0).Columns.Cast(Of UltraGridColumn).ToList
                'Remove Columns with empty formula from grid (because a field was just added to the grid from the field list and then the formula dialog was cancelled...so a calculated field has no formula at DS)
                If Not String.IsNullOrWhiteSpace(aColumn.Formula) Then  'formula is here
                    ' Single quotes in the key are doubled for the DataTable filter expression, so
                    ' O'Brien becomes 'O''Brien'. A band-0 column with a non-blank Formula and no
                    ' row in Ds is removed, whatever added it.
                    If Ds.Formulas.Select("FormulaName = " & "'" & aColumn.Key.Replace("'", "''") & "'").Count = 0 Then
                        ControlAsUltraGrid.DisplayLayout.Bands(0).Columns.Remove(aColumn)
                    End If
                End If
            Next

        Catch ex As Exception
            MsgBox("Error while adding calculated fields " + vbCrLf + ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' No check is made that the folder exists; File.Exists in the caller simply returns False when
    ''' it does not.
    ''' </summary>
    Public Shared Function CompletePathToCalculatedFieldsFileCommon(ControlToApplyFormulas As Control) As String
        Return TorsatraSharedData.GridCalculatedFieldsFolder & "\" & ControlToApplyFormulas.Name & "_Formulas.xml"
    End Function
#End Region 'CONTROL WITH CALCULATED FIELDS


#Region "SMART VIEWS FUNCTIONALITY"
#Region "SMART VIEWS DIALOG FUNCTIONALITY (COMMUN)"
    ''' <summary>
    ''' Returns the full path of every file in the grid's smart view folder, whatever the extension.
    ''' It returns an empty list when the folder is missing or an error occurs.
    ''' </summary>
    Public Shared Function GetSmartViewsListForGrid(oDGV As UltraGrid) As List(Of String)
        Dim SmartViewsList As New List(Of String)
        Try
            Dim CorrectFolderPath As String
            ' Only the grid named exactly DGV_RESULTS uses a per-report folder under Audits. That
            ' folder is named from the grid's Text before the first parenthesis, passed through
            ' StringOperations.RemoveSpecialCharacters. Every other grid uses a folder named after
            ' its Name.
            If oDGV.Name = "DGV_RESULTS" Then
                CorrectFolderPath = TorsatraSharedData.GridSmartViewsFolder & "\Audits\" &
                    StringOperations.RemoveSpecialCharacters(oDGV.Text.Split("("c)(0).Trim)
            Else
                CorrectFolderPath = TorsatraSharedData.GridSmartViewsFolder & "\" & oDGV.Name
            End If

            If My.Computer.FileSystem.DirectoryExists(CorrectFolderPath) = False Then
                Return SmartViewsList
            End If

            Dim directoryInfo As New DirectoryInfo(CorrectFolderPath)
            For Each aFile As FileInfo In directoryInfo.GetFiles()
                SmartViewsList.Add(aFile.FullName)
            Next

            Return SmartViewsList
        Catch ex As Exception
            MsgBox("Error while getting list of SmartViews " + vbCrLf + ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
            Return SmartViewsList
        End Try

    End Function

    ''' <summary>
    ''' Replaces the grid's whole display layout with the one in the file. Unless oKeepFilters is
    ''' True, filters saved with the view are cleared on every band.
    ''' </summary>
    Public Shared Sub ApplySmartViewToGrid(iDGV As UltraGrid, oPathToGridLayoutFile As String, Optional oKeepFilters As Boolean = False)
        Try
            iDGV.DisplayLayout.LoadFromXml(oPathToGridLayoutFile)
            If Not oKeepFilters Then
                For i As Integer = 0 To iDGV.DisplayLayout.Bands.Count - 1
                    iDGV.DisplayLayout.Bands(i).ColumnFilters.ClearAllFilters()
                Next
            End If
            ' Assigned after the load, so the filter UI provider is in place on the layout just
            ' loaded.
            Dim FormatFilter = New Infragistics.Win.SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider
            iDGV.DisplayLayout.Override.FilterUIProvider = FormatFilter
        Catch ex As Exception
            MsgBox("Error while loading smart views ..." & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub
    ''' <summary>
    ''' Copies band-0 columns, with their captions, and only the rows not filtered out into a new
    ''' DataTable.
    ''' </summary>
    Public Shared Function CopyUltraGridToDataTableCommon(ByRef uGrid As UltraGrid) As DataTable
        Dim dt As DataTable = New DataTable()
        Dim dr As DataRow
        Dim dc As DataColumn

        For Each col As UltraGridColumn In uGrid.DisplayLayout.Bands(0).Columns
            dc = New DataColumn
            dc.Caption = col.Header.Caption
            dc.ColumnName = col.Key
            dc.DataType = col.DataType
            dt.Columns.Add(dc)
        Next

        For Each rw As UltraGridRow In uGrid.Rows
            If Not rw.IsFilteredOut Then
                dr = dt.NewRow
                For Each col As UltraGridColumn In uGrid.DisplayLayout.Bands(0).Columns
                    ' A value that cannot be stored in its column is skipped and that cell stays
                    ' DBNull, for example text in an Int32 column; the row is still added.
                    Try
                        dr(col.Key) = rw.Cells(col.Key).Value
                    Catch ex As Exception

                    End Try
                Next
                dt.Rows.Add(dr)
            End If
        Next
        Return dt
    End Function

#End Region

#End Region 'SMART VIEWS DIALOG FUNCTIONALITY


    ''' <summary>
    ''' For each extended query (rule), runs its SQL once per input row with that row's values as
    ''' parameters. It writes the first result row into new or existing columns of oInput, then
    ''' positions and formats those columns in the grid. Rules run in ascending
    ''' StartingColumnPosition order. With a BackgroundWorker, progress is reported per row and
    ''' cancellation is checked after each row.
    ''' </summary>
    Public Shared Sub AddInfoWithLogicExtenderCommon(ActiveExtendedQueriesListForSelectedModule As IEnumerable(Of BravoBex.LogicExtender.ExtendedQuery), ByRef oInput As DataTable, ByRef oDGV As UltraGrid, Cstring As String, oBGW As System.ComponentModel.BackgroundWorker, Optional oProgress As IProgress(Of ProgressMsgWithPercentage) = Nothing)
        ' Filter rules by ModuleName (Value of Key "MODULE_NAME" in appsetting Section)
        ' Sort the rules in collection by StartingColumnPosition then by Data only Rules (with no extra Insert Columns)
        ' run each Rule one at a time
        ' connect to BMS365 ORM and get List of Extenders suitable for provided Module
        ' oProgress added only for compatibilty with Invenory (Forecasting Add-On) even if is a BGW here
        Try
            ' One message object is reused for every progress report.
            Dim MyProgressMsgWithPercentage As New ProgressMsgWithPercentage
            ' OrderBy is stable, so rules with equal StartingColumnPosition keep their input
            ' order.
            For Each oEQ As LogicExtender.ExtendedQuery In ActiveExtendedQueriesListForSelectedModule.OrderBy(Function(s) s.StartingColumnPosition)
                oInput.CaseSensitive = False
                Dim oWhatSQLReturns As New DataTable

                ' Every "@word" token in the rule's SQL counts as a parameter, including tokens
                ' inside string literals or comments. Each one must name a column of oInput, whose
                ' row values are bound to it below. A parameter used twice is bound once.
                Dim ParametersList As List(Of String) = (From m As Match In System.Text.RegularExpressions.Regex.Matches(oEQ.Query, "\@\w+") Select m.Value).Distinct(StringComparer.OrdinalIgnoreCase).ToList
                ' First pass: the query runs once with every parameter set to DBNull, only to
                ' learn the shape of its result. SqlDataAdapter.Fill opens and closes the
                ' connection itself.
                Using conn As New SqlConnection(Cstring)
                    Dim comm = New SqlCommand(oEQ.Query, conn)
                    For Each aParameter As String In ParametersList
                        ' Parameter names are looked up as oInput column names without the @, so
                        ' @PART_ID needs a PART_ID column.
                        If oInput.Columns.Contains(aParameter.Trim.Replace("@", "")) = False Then
                            MsgBox("The parameter " & aParameter.Trim.Replace("@", "") & " defined in rule " & oEQ.QueryDescripton & " does not exit. " & vbCrLf &
                                   "The Logic Extender will not run.", MsgBoxStyle.Critical, "BMS365")
                            ' A missing column ends the whole method, so later rules do not run
                            ' either, even when a BackgroundWorker is in use.
                            Exit Sub
                        Else
                            comm.Parameters.AddWithValue(aParameter, DBNull.Value)

                        End If
                    Next
                    Using da As SqlDataAdapter = New SqlDataAdapter()
                        da.SelectCommand = comm
                        da.Fill(oWhatSQLReturns)
                    End Using
                    comm = Nothing
                End Using

                'ADD COLUMNS TO DATATABLE
                For Each uc As System.Data.DataColumn In oWhatSQLReturns.Columns
                    ' Result columns already in oInput are reused and their values overwritten.
                    ' Only new names are added, typed like the SQL result and allowing nulls.
                    If oInput.Columns.Contains(uc.ColumnName) = False Then
                        Dim oColumnI = New System.Data.DataColumn
                        oColumnI.ColumnName = uc.ColumnName
                        ' A rule that returns a single column and has a Caption gives that column
                        ' its caption; multi-column results keep plain names.
                        If oWhatSQLReturns.Columns.Count = 1 AndAlso Not String.IsNullOrEmpty(oEQ.Caption) Then
                            oColumnI.Caption = oEQ.Caption
                        End If
                        oColumnI.DataType = uc.DataType
                        oColumnI.MaxLength = uc.MaxLength
                        oColumnI.AllowDBNull = True
                        oInput.Columns.Add(oColumnI)
                    End If
                Next

                'RULES PER COLUMN  -->INSERTING DATA IN DATATABLE FOR EVERY ROW
                Dim TotalRecords As Integer = oInput.Rows.Count
                ' ProgressNo counts from 1, so the last row reports 100 percent.
                Dim ProgressNo As Integer = 1
                Using conn As New SqlConnection(Cstring)
                    Dim comm = New SqlCommand(oEQ.Query, conn)
                    For Each arow As DataRow In oInput.Rows
                        ' Clear removes only rows. The result columns stay, and they are used
                        ' after the loop to position grid columns, even when oInput has no rows.
                        oWhatSQLReturns.Clear()
                        ' Parameters are rebuilt for each row from that row's values; nulls are
                        ' sent as DBNull.
                        comm.Parameters.Clear()
                        For Each aParameter As String In ParametersList
                            If Not IsDBNull(arow(aParameter.Trim.Replace("@", ""))) Then
                                comm.Parameters.AddWithValue(aParameter.Trim, arow(aParameter.Trim.Replace("@", "")))
                            Else
                                comm.Parameters.AddWithValue(aParameter.Trim, DBNull.Value)

                            End If
                        Next
                        Using da As SqlDataAdapter = New SqlDataAdapter()
                            da.SelectCommand = comm
                            da.Fill(oWhatSQLReturns)
                        End Using
                        ' Only the first result row is used. When a row's query returns nothing,
                        ' that row's columns keep their previous values, which for newly added
                        ' columns is DBNull.
                        If oWhatSQLReturns.Rows.Count > 0 Then
                            For Each uc As System.Data.DataColumn In oWhatSQLReturns.Columns
                                arow(uc.ColumnName) = oWhatSQLReturns(0)(uc)
                            Next
                        End If
                        If Not IsNothing(oBGW) Then
                            ' The percentage is a Double converted to Integer with rounding:
                            ' record 1 of 3 reports 33, and record 2 of 3 reports 67.
                            oBGW.ReportProgress((ProgressNo / TotalRecords) * 100, "Running Logic Extender." & vbCrLf & "Rule: " & oEQ.QueryDescripton & vbCrLf &
                                                "Record " & ProgressNo & " of " & TotalRecords)
                        End If
                        If Not IsNothing(oBGW) Then
                            ' Cancellation is noticed after each row. Rows already processed keep
                            ' their new values, and later rules do not run.
                            If oBGW.CancellationPending Then
                                Exit Sub
                            End If
                        End If
                        If Not IsNothing(oProgress) Then
                            MyProgressMsgWithPercentage.Percentage = (ProgressNo / TotalRecords) * 100
                            MyProgressMsgWithPercentage.Msg = "Running Logic Extender." & vbCrLf & "Rule: " & oEQ.QueryDescripton & vbCrLf &
                                                "Record " & ProgressNo & " of " & TotalRecords
                            oProgress.Report(MyProgressMsgWithPercentage)
                        End If
                        ProgressNo = ProgressNo + 1
                    Next
                    comm = Nothing
                End Using

                ' Add fields to grid columns from DataTable
                Dim ColumnPosition As Integer = oEQ.StartingColumnPosition
                ' oWhatSQLReturns still holds the last query's columns, so each result column
                ' present in the grid's band 0 is placed and formatted; columns not in band 0 are
                ' skipped.
                For Each uc As System.Data.DataColumn In oWhatSQLReturns.Columns
                    If oDGV.DisplayLayout.Bands(0).Columns.Exists(uc.ColumnName) Then
                        ' Positions run on from StartingColumnPosition: a start of 5 with three
                        ' result columns gives 5, 6 and 7.
                        oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Header.VisiblePosition = ColumnPosition
                        ColumnPosition = ColumnPosition + 1
                        ' Cells can be activated and copied but not edited.
                        oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).CellActivation = Activation.ActivateOnly
                        oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).CellMultiLine = DefaultableBoolean.True
                        oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).VertScrollBar = True
                        oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).AutoSizeMode = ColumnAutoSizeMode.AllRowsInBand ' New Sep 2024
                        If Not IsNothing(oEQ.BackGroundColor) Then
                            oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).CellAppearance.BackColor = oEQ.BackGroundColor
                        End If
                        ' An inactive rule still runs its SQL; its columns are only hidden.
                        If oEQ.IsActive = False Then
                            oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Hidden = True
                        End If
                        ' Other FieldFormat values leave the column's format unchanged.
                        If Not IsNothing(oEQ.FieldFormat) Then
                            Select Case oEQ.FieldFormat
                                Case Settings_eBoard.FieldFormat.MONEY2
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "C2"
                                Case Settings_eBoard.FieldFormat.DECIMAL_Numbers ' "##,###,####.0"
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "##,###,####.0"
                                Case Settings_eBoard.FieldFormat.DECIMAL_Numbers3 ' "##,###,####.000"
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "##,###,####.000"
                                Case Settings_eBoard.FieldFormat.DecimalNumbers_3Digits ' "##,###,####.000"
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "##,###,####.000"
                                Case Settings_eBoard.FieldFormat.DecimalNumbers_4Digits ' "##,###,####.0000"
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "##,###,####.0000"
                                Case Settings_eBoard.FieldFormat.INTEGER_NUMBER_COMMA ' "N0"
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "N0"
                                Case Settings_eBoard.FieldFormat.PERCENT0_Field
                                    oDGV.DisplayLayout.Bands(0).Columns(uc.ColumnName).Format = "P0"
                            End Select
                        End If
                    End If
                Next
                oWhatSQLReturns = Nothing
            Next
        Catch ex As Exception
            If IsNothing(oBGW) Then
                'MsgBox displayed only when no BGW is used (no BGW = design time)
                MsgBox("Error while running Logic Extender..." & vbCrLf & ex.Message,
                       MsgBoxStyle.Critical, "BMS365")
                Threading.Thread.Sleep(8000)
            Else
                ' With a BGW the error goes to its caller (the worker's e.Error), not a message box.
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reformats a grid after AddInfoWithLogicExtenderCommon has added columns. It applies full
    ''' formatting with Excel-style keys, lets row heights vary so multi-line extender cells can
    ''' grow, and autosizes unless the grid has more than 1500 rows.
    ''' </summary>
    Public Shared Sub Format_DGV_AfterLogicExtender(ByRef oDGV As UltraGrid)
        Try
            ' Reformatting clears sorting, grouping and band-0 filters, and applies the calculated
            ' fields again.
            Format_DGV_and_Summaries_Common(oDGV, True)
            oDGV.DisplayLayout.Override.RowSizing = RowSizing.AutoFree
            ' False keeps the 1500-row limit, so large grids keep their current widths.
            AutoSize_DGV_Common(oDGV, False)
        Catch ex As Exception
            MsgBox("Error while formatting grid after running Logic Extender " + vbCrLf + ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub


#Region "GRID CONTEXT MENU COMMON CODE"
    ''' <summary>
    ''' Builds a new ContextMenuStrip whose items are identified by Name. MyContextMenuItemClicked
    ''' dispatches on those Names and OpeningGridContextMenu disables items by Name, so renaming an
    ''' item means changing all three places.
    ''' </summary>
    Private Shared Sub AddContextMenuToGrid(oDGV As UltraGrid, Optional oRowCountLabel As Label = Nothing)
        'Shift+F10 has the same behavior as Menu Key (If panel had a ContextMenucStrip add it below).
        Try
            If Not IsNothing(oDGV.ContextMenuStrip) Then
                Exit Sub
            End If
            ' A new menu for each grid, so disabling items for one grid does not affect another
            ' grid's menu.
            MyContextMenu = New ContextMenuStrip()
            MyContextMenu.Name = "MyContextMenu"  'Desc. of the Context  name mybe used in programming.
            Dim MyToolStripMenuItem As New ToolStripMenuItem
            MyToolStripMenuItem.Name = "ToolCopy"  'Desc. of the Items 
            MyToolStripMenuItem.Text = "Copy"   'What you see in the Menu 
            MyToolStripMenuItem.Image = My.Resources.Clipboard_Copy
            MyContextMenu.Items.Add(MyToolStripMenuItem)

            Dim MyToolStripMenuItem40 As New ToolStripMenuItem
            MyToolStripMenuItem40.Name = "ToolExportWholeGridToExcel"
            MyToolStripMenuItem40.Text = "Export Grid to Excel"   'What you see in the Menu 
            MyToolStripMenuItem40.Image = My.Resources.excel_icon1
            MyContextMenu.Items.Add(MyToolStripMenuItem40)
            Dim myToolStripSeparator202 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator202)

            Dim MyToolStripMenuItem401 As New ToolStripMenuItem
            MyToolStripMenuItem401.Name = "ToolFilterSelectedValue"
            MyToolStripMenuItem401.Text = "Filter Selected Value"   'What you see in the Menu 
            MyToolStripMenuItem401.Image = My.Resources.FilterGreen
            MyContextMenu.Items.Add(MyToolStripMenuItem401)

            Dim MyToolStripMenuItem402 As New ToolStripMenuItem
            MyToolStripMenuItem402.Name = "ToolFilterExcludingSelectedValue"
            MyToolStripMenuItem402.Text = "Filter Excluding Selected Value"   'What you see in the Menu 
            MyToolStripMenuItem402.Image = My.Resources.FilterExcludeValue
            MyContextMenu.Items.Add(MyToolStripMenuItem402)

            Dim MyToolStripMenuItem403 As New ToolStripMenuItem
            MyToolStripMenuItem403.Name = "ToolClearFilterSelectedColumn"
            MyToolStripMenuItem403.Text = "Clear Filter Selected Column"   'What you see in the Menu 
            MyToolStripMenuItem403.Image = My.Resources.axFilterDeleteRed
            MyContextMenu.Items.Add(MyToolStripMenuItem403)

            Dim MyToolStripMenuItemALLFILTER As New ToolStripMenuItem
            MyToolStripMenuItemALLFILTER.Name = "ToolClearAllFilters"
            MyToolStripMenuItemALLFILTER.Text = "Clear All Filters"   'What you see in the Menu 
            MyToolStripMenuItemALLFILTER.Image = My.Resources.FilterRemove
            MyContextMenu.Items.Add(MyToolStripMenuItemALLFILTER)

            Dim myToolStripSeparator As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator)

            Dim MyToolStripMenuItemGROUP As New ToolStripMenuItem
            MyToolStripMenuItemGROUP.Name = "ToolGroupBySelectedColumn"
            MyToolStripMenuItemGROUP.Text = "Group by Selected Column"   'What you see in the Menu 
            MyToolStripMenuItemGROUP.Image = My.Resources.axOutlookGroup
            MyContextMenu.Items.Add(MyToolStripMenuItemGROUP)

            Dim MyToolStripMenuItemCLEARGROUP As New ToolStripMenuItem
            MyToolStripMenuItemCLEARGROUP.Name = "ToolClearGroupByColumns"
            MyToolStripMenuItemCLEARGROUP.Text = "Clear Group by Columns"   'What you see in the Menu 
            MyToolStripMenuItemCLEARGROUP.Image = My.Resources.axOutlookGroupCancel2
            MyContextMenu.Items.Add(MyToolStripMenuItemCLEARGROUP)

            Dim MyToolStripMenuItemGROUPEXPAND As New ToolStripMenuItem
            MyToolStripMenuItemGROUPEXPAND.Name = "ToolExpandAllGroups"
            MyToolStripMenuItemGROUPEXPAND.Text = "Expand All Groups"   'What you see in the Menu 
            MyToolStripMenuItemGROUPEXPAND.Image = My.Resources.ExpandAll
            MyContextMenu.Items.Add(MyToolStripMenuItemGROUPEXPAND)

            Dim MyToolStripMenuItemGROUPEXCOLLAPSE As New ToolStripMenuItem
            MyToolStripMenuItemGROUPEXCOLLAPSE.Name = "ToolCollapseAllGroups"
            MyToolStripMenuItemGROUPEXCOLLAPSE.Text = "Collapse All Groups"   'What you see in the Menu 
            MyToolStripMenuItemGROUPEXCOLLAPSE.Image = My.Resources.CollapseAll
            MyContextMenu.Items.Add(MyToolStripMenuItemGROUPEXCOLLAPSE)

            Dim myToolStripSeparator28 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator28)

            Dim MyToolStripMenuItem132 As New ToolStripMenuItem
            MyToolStripMenuItem132.Name = "ToolAddConditionalFormatting"
            MyToolStripMenuItem132.Text = "Add Conditional Format"   'What you see in the Menu 
            MyToolStripMenuItem132.Image = My.Resources.ConditionalFormat
            MyContextMenu.Items.Add(MyToolStripMenuItem132)

            Dim myToolStripSeparator21 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator21)

            Dim MyToolStripMenuItem10 As New ToolStripMenuItem
            MyToolStripMenuItem10.Name = "ToolSaveSmartView"
            MyToolStripMenuItem10.Text = "Save Smart View"   'What you see in the Menu 
            MyToolStripMenuItem10.Image = My.Resources.Save
            MyContextMenu.Items.Add(MyToolStripMenuItem10)

            Dim MyToolStripMenuItem11 As New ToolStripMenuItem
            MyToolStripMenuItem11.Name = "ToolLoadSmartView"
            MyToolStripMenuItem11.Text = "Load Smart View"   'What you see in the Menu 
            MyToolStripMenuItem11.Image = My.Resources.LoadView
            MyContextMenu.Items.Add(MyToolStripMenuItem11)

            Dim myToolStripSeparator22 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator22)

            Dim MyToolStripMenuItem16 As New ToolStripMenuItem
            MyToolStripMenuItem16.Name = "ToolCalculatedFields" 'CALCULATED FIELD
            MyToolStripMenuItem16.Text = "Calculated Fields"
            MyToolStripMenuItem16.Image = My.Resources.Formulas
            MyContextMenu.Items.Add(MyToolStripMenuItem16)

            Dim myToolStripSeparator29 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator29)

            Dim MyToolStripMenuItem17 As New ToolStripMenuItem
            MyToolStripMenuItem17.Name = "ToolCreateQuickDashboard"
            MyToolStripMenuItem17.Text = "Quick Dashboard"
            MyToolStripMenuItem17.Image = My.Resources.eb_dashboardNew
            MyContextMenu.Items.Add(MyToolStripMenuItem17)

            Dim myToolStripSeparator26 As New ToolStripSeparator
            MyContextMenu.Items.Add(myToolStripSeparator26)

            Dim MyToolStripMenuItem12 As New ToolStripMenuItem 'Send Grid by email
            MyToolStripMenuItem12.Name = "ToolSendGridByEmail"
            MyToolStripMenuItem12.Text = "Send Grid by Email"
            MyToolStripMenuItem12.Image = My.Resources.axExcelToEmail
            MyContextMenu.Items.Add(MyToolStripMenuItem12)

            Dim MyToolStripMenuItemRESETGRIDLAYOUT As New ToolStripMenuItem
            MyToolStripMenuItemRESETGRIDLAYOUT.Name = "ToolResetGridLayout"
            MyToolStripMenuItemRESETGRIDLAYOUT.Text = "Reset Grid Layout"
            MyToolStripMenuItemRESETGRIDLAYOUT.Image = My.Resources.eb_dashboard5

            ' Handlers are attached once per menu, since the early exit at the top prevents a
            ' second menu for the same grid.
            AddHandler MyContextMenu.ItemClicked, AddressOf MyContextMenuItemClicked
            AddHandler MyContextMenu.Opening, AddressOf OpeningGridContextMenu

            oDGV.ContextMenuStrip = MyContextMenu

        Catch ex As Exception
            MsgBox("Error while add Context Menu to Grid. " + vbCrLf + ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Runs before the menu shows. It records the grid in myGrid, cancels the menu when it was not
    ''' opened from an UltraGrid, and disables items for grids named in the Disable lists. Items are
    ''' only ever disabled here, never re-enabled.
    ''' </summary>
    Private Shared Sub OpeningGridContextMenu(sender As Object, e As System.ComponentModel.CancelEventArgs)
        myGrid = TryCast((TryCast(sender, ContextMenuStrip).SourceControl), UltraGrid)
        If myGrid Is Nothing Then
            ' When the source is not an UltraGrid, for example an in-place edit box, the menu is
            ' cancelled and does not show.
            e.Cancel = True
            Exit Sub
        End If
        If DisableConditionalFormattingFor.Contains(myGrid.Name) Then
            ' sender is typed Object, so these Items lookups are late-bound and need Option Strict
            ' Off. An item Name missing from the menu would raise an error at run time, and this
            ' handler has no Try.
            sender.Items("ToolAddConditionalFormatting").enabled = False
        End If
        If DisableDashboardsFor.Contains(myGrid.Name) Then
            sender.Items("ToolCreateQuickDashboard").enabled = False
        End If
        If DisableSmartViewsFor.Contains(myGrid.Name) Then
            sender.Items("ToolLoadSmartView").enabled = False
            sender.Items("ToolSaveSmartView").enabled = False
        End If
        If DisableCalculatedFieldsFor.Contains(myGrid.Name) Then
            sender.Items("ToolCalculatedFields").enabled = False
        End If
        If DisableGroupByFor.Contains(myGrid.Name) Then
            sender.Items("ToolGroupBySelectedColumn").enabled = False
            sender.Items("ToolClearGroupByColumns").enabled = False
            sender.Items("ToolExpandAllGroups").enabled = False
            sender.Items("ToolCollapseAllGroups").enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Handles every menu item. It finds the grid from the menu's SourceControl, then runs the
    ''' action named by the clicked item; errors in any action are shown in a message box.
    ''' </summary>
    Private Shared Sub MyContextMenuItemClicked(sender As Object, e As ToolStripItemClickedEventArgs)
        Try
            ' Types are compared exactly, so a class derived from UltraGrid is ignored. The
            ' in-place editor box is accepted, and its Parent is taken as the grid.
            If TryCast(sender, ContextMenuStrip).SourceControl.GetType IsNot GetType(UltraGrid) AndAlso TryCast(sender, ContextMenuStrip).SourceControl.GetType IsNot GetType(EmbeddableTextBoxWithUIPermissions) Then
                Exit Sub
            End If
            Dim oDGV As UltraGrid 'only ONE kind of grids would activate the ContextMenuStrip
            If TryCast(sender, ContextMenuStrip).SourceControl.GetType Is GetType(UltraGrid) Then
                oDGV = DirectCast(TryCast(sender, ContextMenuStrip).SourceControl, UltraGrid)
            Else 'GETS EMBEDDED UI
                oDGV = DirectCast(TryCast(sender, ContextMenuStrip).SourceControl.Parent, UltraGrid)
            End If

            If Not IsNothing(oChiv) Then
                oChiv.TE("Context menu from " & oDGV.Name)
            End If
            Select Case e.ClickedItem.Name
                Case "ToolCopy"
                    ' When no cell is active, the right-clicked cell is activated so that there is
                    ' something to copy.
                    If oDGV.ActiveCell Is Nothing AndAlso Not IsNothing(LastTouchedCellForContextMenu) Then
                        LastTouchedCellForContextMenu.Activate()
                    End If
                    ' One selected cell copies only its value; several cells are copied with
                    ' column headers. The chosen setting stays on the grid until the next
                    ' formatting call sets it back to All.
                    If oDGV.Selected.Cells.Count = 1 Then
                        oDGV.DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy
                    Else
                        oDGV.DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.CopyWithHeaders
                    End If
                    If oDGV.ActiveCell IsNot Nothing Then
                        oDGV.ActiveCell.CellDisplayStyle = CellDisplayStyle.PlainText
                    End If
                    oDGV.PerformAction(UltraGridAction.Copy)
                Case "ToolExportWholeGridToExcel"
                    ExcelExporterCommon(oDGV)
                    If Not IsNothing(oChiv) Then
                        oChiv.TE("Export Xls " & oDGV.Name)
                    End If
                Case "ToolFilterSelectedValue"
                    If LastTouchedCellForContextMenu Is Nothing Then
                        Exit Sub
                    End If
                    ' Conditions on a column are combined with And, so filtering twice on the same
                    ' column with different values, say STATUS = R and then STATUS = F, leaves no
                    ' rows. The filter is looked up on band 0 by the touched cell's column key.
                    oDGV.DisplayLayout.Bands(0).ColumnFilters(LastTouchedCellForContextMenu.Column.Key).LogicalOperator = FilterLogicalOperator.And
                    oDGV.DisplayLayout.Bands(0).ColumnFilters(LastTouchedCellForContextMenu.Column.Key).FilterConditions.Add(FilterComparisionOperator.Equals, LastTouchedCellForContextMenu.Value)
                    ' Cleared so the next filter action needs a new right-click.
                    LastTouchedCellForContextMenu = Nothing
                    ' Runs the callback stored in the grid's Tag by the three-parameter
                    ' Format_DGV_and_Summaries_Common, if there is one.
                    UpdateRowCountLabel(oDGV)

                Case "ToolFilterExcludingSelectedValue"
                    If LastTouchedCellForContextMenu Is Nothing Then
                        Exit Sub
                    End If
                    oDGV.DisplayLayout.Bands(0).ColumnFilters(LastTouchedCellForContextMenu.Column.Key).LogicalOperator = FilterLogicalOperator.And
                    ' Exclusions add up: excluding R and then F leaves only rows with neither
                    ' value.
                    oDGV.DisplayLayout.Bands(0).ColumnFilters(LastTouchedCellForContextMenu.Column.Key).FilterConditions.Add(FilterComparisionOperator.NotEquals, LastTouchedCellForContextMenu.Value)
                    LastTouchedCellForContextMenu = Nothing
                    UpdateRowCountLabel(oDGV)
                Case "ToolClearFilterSelectedColumn"
                    ' With no right-clicked cell, all band-0 filters are cleared rather than one
                    ' column's.
                    If IsNothing(LastTouchedCellForContextMenu) Then
                        oDGV.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                    Else
                        oDGV.DisplayLayout.Bands(0).ColumnFilters(LastTouchedCellForContextMenu.Column.Key).ClearFilterConditions()
                    End If
                    LastTouchedCellForContextMenu = Nothing
                    UpdateRowCountLabel(oDGV)
                Case "ToolClearAllFilters"
                    oDGV.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                    LastTouchedCellForContextMenu = Nothing
                    UpdateRowCountLabel(oDGV)
                Case "ToolGroupBySelectedColumn"
                    If LastTouchedCellForContextMenu Is Nothing Then
                        Exit Sub
                    End If
                    oDGV.DisplayLayout.Override.AllowGroupBy = DefaultableBoolean.True
                    oDGV.DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
                    ' Adds the column as an ascending group-by column; the third argument marks it
                    ' for grouping. Earlier groupings stay, so repeated use nests groups.
                    oDGV.DisplayLayout.Bands(0).SortedColumns.Add(LastTouchedCellForContextMenu.Column.Key, False, True)
                    LastTouchedCellForContextMenu = Nothing
                Case "ToolClearGroupByColumns"
                    oDGV.DisplayLayout.Bands(0).SortedColumns.Clear()
                Case "ToolExpandAllGroups"
                    ' True makes the expansion recursive, so nested groups open too.
                    oDGV.Rows.ExpandAll(True)
                Case "ToolCollapseAllGroups"
                    oDGV.Rows.CollapseAll(True)
                Case "ToolAddConditionalFormatting"
                    If Not IsNothing(LastTouchedCellForContextMenu) Then
                        Dim myCol As UltraGridColumn = LastTouchedCellForContextMenu.Column
                        ' The dialog edits rules for the right-clicked cell's column. Only when OK
                        ' is chosen does the result replace the column's value-based appearance,
                        ' such as the STATUS colours.
                        Dim dialog As New ConditionValueAppearanceForm(myCol)
                        dialog.StartPosition = FormStartPosition.CenterScreen
                        If DialogResult.OK = dialog.ShowDialog() Then
                            myCol.ValueBasedAppearance = dialog.ConditionValueAppearance
                        End If
                        LastTouchedCellForContextMenu = Nothing
                    End If
                    If Not IsNothing(oChiv) Then
                        oChiv.TE("Conditional formatting for " & oDGV.Name)
                    End If
                ' FSmartViewsCommon is told its mode through oLOAD_or_SAVE, as the exact text Load
                ' or Save.
                Case "ToolLoadSmartView"
                    Dim owFRM = New FSmartViewsCommon
                    owFRM.oLOAD_or_SAVE = "Load"
                    owFRM.oDGV = oDGV
                    owFRM.ShowDialog()
                    If Not IsNothing(oChiv) Then
                        oChiv.TE("Load SmartView for " & oDGV.Name)
                    End If
                Case "ToolSaveSmartView"
                    Dim owFRM = New FSmartViewsCommon
                    owFRM.oLOAD_or_SAVE = "Save"
                    owFRM.oDGV = oDGV
                    owFRM.ShowDialog()
                    If Not IsNothing(oChiv) Then
                        oChiv.TE("Saved SmartView for " & oDGV.Name)
                    End If
                Case "ToolCalculatedFields"   'Math Formula
                    Dim ow = New FFormulaBuilder()
                    ow.CalculatedFieldsFolderPath = TorsatraSharedData.GridCalculatedFieldsFolder
                    ow.ControlToApplyFormulas = oDGV
                    ow.ShowDialog()
                    ' Applies the formula file again after the builder closes, whether or not
                    ' anything changed; formulas removed in the builder lose their columns here.
                    AddCalculatedFieldsToControlCommon(oDGV)
                    If Not IsNothing(oChiv) Then
                        oChiv.TE("Open Formula builder for " & oDGV.Name)
                    End If

                Case "ToolCreateQuickDashboard"
                    CreateQuickDashboardFromUltragrid_Common(oDGV)

                Case "ToolSendGridByEmail"

                    SendGridByEmail(oDGV)


            End Select
        Catch ex As Exception
            MsgBox("Error while clicking on context menu " + vbCrLf + ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try


    End Sub
    ''' <summary>
    ''' Invokes the Action stored in Tag; a Tag that holds anything else, or nothing, is ignored.
    ''' </summary>
    Private Shared Sub UpdateRowCountLabel(oDGV As UltraGrid)
        If Not IsNothing(TryCast(oDGV.Tag, Action)) Then
            TryCast(oDGV.Tag, Action).Invoke()
        End If
    End Sub
#End Region 'GRID CONTEXT MENU

#Region "COMMON GRID EVENTS HANDLERS"
    ''' <summary>
    ''' On each right-button release, stores the cell under the pointer so that menu actions know
    ''' which column and value were meant. Over a header, a group row or empty space, GetContext
    ''' finds no cell and the field becomes Nothing.
    ''' </summary>
    Private Shared Sub DGV_MouseUp(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            Dim p As New Point(e.X, e.Y)
            LastTouchedCellForContextMenu = DirectCast(DirectCast(sender, UltraGrid).DisplayLayout.UIElement.ElementFromPoint(p).GetContext(GetType(UltraGridCell)), UltraGridCell)
        End If
    End Sub
    Private Shared Sub MyUltraFormattedTextEditor_EditorButtonClick(sender As Object, e As EditorButtonEventArgs)
        ' Sends Ctrl+C to the focused control, copying whatever text is selected in the cell
        ' editor.
        SendKeys.Send("^c")
    End Sub
    ''' <summary>
    ''' Runs whenever a summary value is recalculated and applies its format again. Summaries added
    ''' by users or by AddGridDefaultSummaries therefore follow the source column's Format; N2 gives
    ''' {0:N2}.
    ''' </summary>
    Private Shared Sub DGV_SummaryValueChanged(sender As Object, e As SummaryValueChangedEventArgs)
        Try
            ' Suppresses the calculating text that would otherwise show during recalculation.
            e.SummaryValue.SummarySettings.ShowCalculatingText = DefaultableBoolean.False
            e.SummaryValue.SummarySettings.DisplayFormat = "{0:" & e.SummaryValue.SummarySettings.SourceColumn.Format & "}"
            e.SummaryValue.SummarySettings.Appearance.TextHAlign = HAlign.Right
            e.SummaryValue.SummarySettings.GroupBySummaryValueAppearance.TextHAlign = HAlign.Right
            e.SummaryValue.SummarySettings.GroupBySummaryValueAppearance.TextVAlign = VAlign.Middle

        Catch ex As Exception
            MsgBox("Error while calculating total on grid...  " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

    Private Shared Sub DGV_FilterCellValueChanged(sender As Object, e As FilterCellValueChangedEventArgs)
    End Sub

    Private Shared Sub DGV_AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs)

    End Sub


    Private Shared Sub DGV_AfterClearAllFilterButtonClicked(sender As Object, e As ClearAllFilterButtonClickedEventArgs)
        'Just a test for DASHBOARDS REFRESH 6 APRIL 2023
        UpdateQuickRevealDashboardAfterDGVFilterChanged(TryCast(sender, UltraGrid))
    End Sub


    ''' <summary>
    ''' Refreshes open dashboard windows bound to a grid with the same Name. The loop stops at the
    ''' first dashboard window bound to a different grid, so windows after it are not checked.
    ''' </summary>
    Private Shared Sub UpdateQuickRevealDashboardAfterDGVFilterChanged(oDGV As UltraGrid)
        Try
            For Each openForm As Form In Application.OpenForms
                If openForm.Name = "FRevealDashboardFromUltraGrid" Then
                    Dim myForm = TryCast(openForm, FRevealDashboardFromUltraGrid)
                    If myForm.Grid.Name = oDGV.Name Then
                        myForm.Grid = oDGV
                        myForm.RefreshData()
                    Else
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("Error while refreshing dashboard" & vbCrLf & ex.Message,
                MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub
#End Region 'COMMON GRID EVENTS HANDLERS
#Region "EXPORT TO EXCEL COMMON CODE"
    ''' <summary>
    ''' Before a summary cell is written, forces a white background and black text and sets the
    ''' summary format to plain {0}. The raw value is exported, and SummaryCellExported applies its
    ''' own number format.
    ''' </summary>
    Private Shared Sub oUltraGridExcelExporter_SummaryCellExporting(ByVal sender As Object, ByVal e As SummaryCellExportingEventArgs)
        If e.Summary IsNot Nothing Then
            ' We are creating our own summary layout so we need to disable and reset the 
            ' appearances applied throught the ApplyCellAppearance event handler.
            e.Summary.Appearance.BackColor = Color.White
            e.Summary.Appearance.ForeColor = Color.Black

            ' We need to reset the format of the summary since it is formatting a date.
            ' There is no Excel format that will correspond to all customers' regional date settings
            e.Summary.SummarySettings.DisplayFormat = "{0}"
            e.Summary.SummarySettings.ShowCalculatingText = DefaultableBoolean.False
        End If

    End Sub
    ''' <summary>
    ''' After a summary cell is written, removes its borders and puts the raw summary value in it
    ''' with thousands separators and two decimals. So 1234567.5 shows as 1,234,567.50, whatever the
    ''' grid column's format.
    ''' </summary>
    Private Shared Sub oUltraGridExcelExporter_SummaryCellExported(sender As Object, e As SummaryCellExportedEventArgs)
        If e.Summary IsNot Nothing Then
            ' Assign the value of the summary to the cell in the current worksheet
            ' Since we want to show the summary at the bottom of the grouped column
            ' we will place it in a row after the band header row. 
            Dim oFormat As IWorksheetCellFormat = e.CurrentWorksheet.Rows(e.CurrentRowIndex).Cells(e.CurrentColumnIndex).CellFormat
            oFormat.BottomBorderStyle = CellBorderLineStyle.None
            oFormat.TopBorderStyle = CellBorderLineStyle.None
            oFormat.LeftBorderStyle = CellBorderLineStyle.None
            oFormat.RightBorderStyle = CellBorderLineStyle.None

            Dim oCell As WorksheetCell = e.CurrentWorksheet.Rows(e.CurrentRowIndex).Cells(e.CurrentColumnIndex)
            oCell.Value = e.Summary.Value
            oCell.CellFormat.FormatString = "###,###,###,##0.00"
        End If
    End Sub

    ''' <summary>
    ''' Grid formats N0 to N3 and C0 to C3 become workbook patterns with the same number of
    ''' decimals. Currency formats lose their symbol: C2 and N2 both give ###,###,###,##0.00. Other
    ''' formats, such as P0 or custom patterns, are not set here.
    ''' </summary>
    Private Shared Sub oUltraGridExcelExporter_InitializeColumn(ByVal sender As Object, ByVal e As InitializeColumnEventArgs)
        Try
            Select Case e.Column.Format
                Case "N0", "C0"
                    e.ExcelFormatStr = "###,###,###,##0"
                Case "N1", "C1"
                    e.ExcelFormatStr = "###,###,###,##0.0"
                Case "N2", "C2"
                    e.ExcelFormatStr = "###,###,###,##0.00"
                Case "N3", "C3"
                    e.ExcelFormatStr = "###,###,###,##0.000"
            End Select
        Catch ex As Exception
            MsgBox("Error while formatting Excel columns while exporting " + vbCrLf + ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

    Private Shared Sub oUltraGridExcelExporter_RowExported(ByVal sender As Object, ByVal e As RowExportedEventArgs)
        If e.GridRow.IsGroupByRow Then
            ' This logic is to allow the group by summary to work. Otherwise, it would overwrite
            ' the group by summary if we export the band header row (which houses our group by summary). 

            'Because i place the band header row before (not after) the group by row.
            Dim oFormat As IWorksheetCellFormat = e.CurrentWorksheet.Rows(e.CurrentRowIndex - 1).Cells(e.CurrentColumnIndex).CellFormat
            oFormat.BottomBorderStyle = CellBorderLineStyle.None
            oFormat.TopBorderStyle = CellBorderLineStyle.None
            oFormat.LeftBorderStyle = CellBorderLineStyle.None
            oFormat.RightBorderStyle = CellBorderLineStyle.None
            oFormat.Fill = CellFill.NoColor
            oFormat.Font.ColorInfo = Color.Black
            oFormat.Font.Bold = ExcelDefaultableBoolean.True

        End If
        ' For summary rows, the cell in the worksheet row above gets a red fill.
        If e.GridRow.IsSummaryRow Then
            e.CurrentWorksheet.Rows(e.CurrentRowIndex - 1).Cells(e.CurrentColumnIndex).CellFormat.Fill = CellFill.CreateSolidFill(Color.Red)
        End If
    End Sub
    Private Shared Sub oUltraGridExcelExporter_CellExported(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ExcelExport.CellExportedEventArgs)
        Dim oFormat As IWorksheetCellFormat = e.CurrentWorksheet.Rows(e.CurrentRowIndex).Cells(e.CurrentColumnIndex).CellFormat

        Dim oCell As WorksheetCell = e.CurrentWorksheet.Rows(e.CurrentRowIndex).Cells(e.CurrentColumnIndex)
        oCell.Value = e.Value
        oCell.CellFormat.FormatString = "###,###,###,##0.00"
    End Sub

#End Region 'EXPORT TO EXCEL COMMON CODE (the link to the code is below the code)
#Region "- EXCEL BEHAVIOUR FOR DGVs"
    ''' <summary>
    ''' Excel-like keys: the arrows and Enter leave edit mode, move one cell, mark the key handled
    ''' so the grid's own handling is skipped, then activate the new cell. Enter moves down, like
    ''' the Down arrow. sender is Object, so PerformAction is late-bound.
    ''' </summary>
    Private Shared Sub DGV_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Down
                sender.PerformAction(UltraGridAction.ExitEditMode, False, False)
                sender.PerformAction(UltraGridAction.BelowCell, False, False)
                e.Handled = True
                sender.PerformAction(UltraGridAction.FirstActivation, False, False)
            Case Keys.Up
                sender.PerformAction(UltraGridAction.ExitEditMode, False, False)
                sender.PerformAction(UltraGridAction.AboveCell, False, False)
                e.Handled = True
                sender.PerformAction(UltraGridAction.FirstActivation, False, False)
            Case Keys.Right
                sender.PerformAction(UltraGridAction.ExitEditMode, False, False)
                sender.PerformAction(UltraGridAction.NextCellAllRows, False, False)
                e.Handled = True
                sender.PerformAction(UltraGridAction.FirstActivation, False, False)
            Case Keys.Left
                sender.PerformAction(UltraGridAction.ExitEditMode, False, False)
                sender.PerformAction(UltraGridAction.PrevCellAllRows, False, False)
                e.Handled = True
                sender.PerformAction(UltraGridAction.FirstActivation, False, False)
            Case Keys.Enter
                sender.PerformAction(UltraGridAction.ExitEditMode, False, False)
                sender.PerformAction(UltraGridAction.BelowCell, False, False)
                e.Handled = True
                sender.PerformAction(UltraGridAction.FirstActivation, False, False)

        End Select

    End Sub
#End Region '- EXCEL BEHAVIOUR FOR DGVs
#Region "DOUBLE CLICK VISUAL MFG ( OPEN EXCEL RECORD )"
    ''' <summary>
    ''' Opens the record behind a double-clicked cell through OPEN_VISUAL_MFG, choosing the program
    ''' code from the column key. Keys are compared whole, except ACCOUNT_ID and QUOTE_ID, which
    ''' match anywhere in the key, and cases are tried in order. DBNull cells open nothing, but the
    ''' cell is still activated.
    ''' </summary>
    Private Shared Sub DGV_DoubleClickCell(sender As Object, e As DoubleClickCellEventArgs)
        Try
            If Not IsDBNull(e.Cell.Value) Then
                Select Case True
                    Case e.Cell.Column.Key.ToUpper = "PART_ID" Or e.Cell.Column.Key.ToUpper = "PARTID" Or e.Cell.Column.Key.ToUpper = "PART" Or e.Cell.Column.Key.ToUpper = "PART ID"
                        OPEN_VISUAL_MFG("VMPLNWIN", e.Cell.Value)
                    Case e.Cell.Column.Key.ToUpper = "CUST_ORDER_ID" Or e.Cell.Column.Key.ToUpper = "CO_ID" Or e.Cell.Column.Key.ToUpper = "CUSTORDERS" Or e.Cell.Column.Key.ToUpper = "CUST_ORDER"
                        OPEN_VISUAL_MFG("VMORDENT", e.Cell.Value)
                    Case e.Cell.Column.Key.ToUpper = "PURC_ORDER_ID" Or e.Cell.Column.Key.ToUpper = "PO_ID" Or e.Cell.Column.Key.ToUpper = "POID" Or e.Cell.Column.Key.ToUpper = "PO ID"
                        OPEN_VISUAL_MFG("VMPURENT", e.Cell.Value)
                    Case e.Cell.Column.Key.ToUpper = "RECEIVER_ID"
                        OPEN_VISUAL_MFG("VMRCVENT", e.Cell.Value)
                    Case e.Cell.Column.Key.ToUpper = "INVOICE_ID"
                        OPEN_VISUAL_MFG("VFARIENT", e.Cell.Value)
                    Case e.Cell.Column.Key.ToUpper = "PACKLIST_ID" Or e.Cell.Column.Key.ToUpper = "PACKLISTS"
                        OPEN_VISUAL_MFG("VMSHPENT", e.Cell.Value)

                    Case e.Cell.Column.Key.ToUpper.Contains("ACCOUNT_ID")
                        OPEN_VISUAL_MFG("VFGLAWIN", e.Cell.Value)

                    Case e.Cell.Column.Key.ToUpper.Contains("QUOTE_ID")
                        OPEN_VISUAL_MFG("VMESTWIN", e.Cell.Value)

                    ' Work orders also need the lot. The document id is built as ~W~base~lot~0~~~,
                    ' so base W100 and lot 2 give ~W~W100~2~0~~~; with no lot column, the lot part
                    ' is empty: ~W~W100~~0~~~.
                    Case e.Cell.Column.Key.ToUpper = "BASE_ID" Or e.Cell.Column.Key.ToUpper = "WORKORDER_BASE_ID"
                        Dim VMPROGRAM As String = "VMMFGWIN"
                        Dim DOC_ID As String
                        Dim oLotId As String = ""
                        If e.Cell.Row.Cells.Exists("WORKORDER_LOT_ID") Then
                            oLotId = e.Cell.Row.Cells("WORKORDER_LOT_ID").Value
                        End If
                        ' LOT_ID is read after WORKORDER_LOT_ID, so it wins when both exist.
                        If e.Cell.Row.Cells.Exists("LOT_ID") Then
                            oLotId = e.Cell.Row.Cells("LOT_ID").Value
                        End If

                        DOC_ID = "~W~" & e.Cell.Value & "~" & oLotId & "~" & "0" & "~~~"
                        OPEN_VISUAL_MFG(VMPROGRAM, DOC_ID)
                    Case e.Cell.Column.Key.ToUpper = "VOUCHER_ID"
                        OPEN_VISUAL_MFG("VFAPIENT", e.Cell.Value)

                End Select
            End If
            e.Cell.Activate()
            TryCast(sender, UltraGrid).PerformAction(UltraGridAction.FirstActivation)
        Catch ex As Exception
            MsgBox("Error while trying to open Visual Mfg." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try

    End Sub
    ''' <summary>
    ''' Writes a two-line ASCII file, LSASTART and then program~id, to BMS.VMX in the local app data
    ''' folder and passes its path to DesktopOpener.Open. VMORDENT with CO123 writes VMORDENT~CO123
    ''' as the second line. The name is fixed, so each call overwrites the previous file, and a
    ''' blank or whitespace id does nothing.
    ''' </summary>
    Private Shared Sub OPEN_VISUAL_MFG(VMPROGRAM As String, DOC_ID As String)
        Try
            'LSASTART
            'VFAPIENT~09~83204
            If String.IsNullOrWhiteSpace(DOC_ID) Then
                Exit Sub
            End If
            Dim oFolderPath = Application.LocalUserAppDataPath
            Dim oStringContent As String = "LSASTART" & vbCrLf & VMPROGRAM & "~" & DOC_ID
            My.Computer.FileSystem.WriteAllText(oFolderPath & "\BMS.VMX", oStringContent, False, System.Text.Encoding.ASCII)
            DesktopOpener.Open(oFolderPath & "\BMS.VMX")
        Catch ex As Exception
            MsgBox("Error while trying to open Visual link." & vbCrLf & ex.Message, MsgBoxStyle.Information, "BMS365")
        End Try
    End Sub
#End Region 'DOUBLE CLICK VISUAL MFG ( OPEN EXCEL RECORD )
#Region "SEND EMAIL"
    ''' <summary>
    ''' Exports the grid to a workbook in a fresh temporary folder, attaches it to a new mail item,
    ''' shows the item modally and then sends it, then deletes the file and folder. It needs a
    ''' running Outlook process; otherwise the user is asked to open it and nothing is created.
    ''' </summary>
    Private Shared Sub SendGridByEmail(oDGV As UltraGrid)
        'https://stackoverflow.com/questions/11067677/send-predefined-text-while-sending-email-in-outlook
        'https://stackoverflow.com/questions/34908052/error-when-trying-to-add-an-attachment-to-an-email-using-outlook-in-visual-basi
        'https://docs.microsoft.com/en-us/dotnet/api/outlook.OLAttachmentType?view=outlook-pia
        'https://docs.microsoft.com/en-us/dotnet/api/outlook.addAttachment?view=outlook-pia
        'https://docs.microsoft.com/en-us/dotnet/api/outlook.attachment.configurevalues?view=outlook-pia
        Try
            If Not IsOutlookRunning() Then
                MsgBox("Please open Outlook and try again.", MsgBoxStyle.Information, "BMS365")
                Exit Sub
            End If
            Dim myItem As Microsoft.Office.Interop.Outlook._MailItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook.MailItem)
            Dim AttachmentFile As Object = Nothing
            Dim oFileName As String = oDGV.Text.Replace(":", " ").Replace("/", "_").Replace(".", "_") & ".xlsx"
            ' A new GUID folder on each call keeps files from separate sends apart, while the file
            ' inside keeps the grid-based name used for the attachment.
            Dim oTempPath = Application.UserAppDataPath & "\" & System.Guid.NewGuid().ToString
            Dim oAttachmentFilePath = oTempPath & "\" & oFileName
            If Not Directory.Exists(oTempPath) Then
                Directory.CreateDirectory(oTempPath)
            End If
            ' Passing a path makes ExcelExporterCommon export without a dialog and without opening
            ' the file.
            ExcelExporterCommon(oDGV, oAttachmentFilePath)

            myItem.To = "EnterEmail@xyz.com"
            myItem.Subject = "Export from BMS " & oFileName
            myItem.HTMLBody = myItem.HTMLBody & vbCrLf & AttachmentFile
            myItem.Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal
            ' The last argument is the attachment's display name, which matches the file name.
            myItem.Attachments.Add(oAttachmentFilePath, Microsoft.Office.Interop.Outlook.OlAttachmentType.olEmbeddeditem, 1, oFileName)
            ' True makes Display modal, so the statements after it wait until the user closes the
            ' mail window.
            myItem.Display(True)
            myItem.Send()
            ' Clean-up runs only when no earlier step threw; after an error, the temporary folder
            ' remains.
            If File.Exists(oAttachmentFilePath) Then
                File.Delete(oAttachmentFilePath)
            End If
            If Directory.Exists(oTempPath) Then
                Directory.Delete(oTempPath, True)
            End If

        Catch ex As Exception
            MsgBox("Error while sending email ... " & vbCrLf & ex.Message,
                                           MsgBoxStyle.Critical, "BMS365")

        End Try
    End Sub
#End Region 'SEND EMAIL

#Region "STATIC METHODS"
    Private Shared Function IsOutlookRunning() As Boolean
        ' Process names are given without the .exe extension; any process with this name counts as
        ' running.
        If Process.GetProcessesByName("Outlook").Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


#End Region 'STATIC METHODS

End Class
'Formatting Infragistics grid https://help.infragistics.com/Help/Doc/WinForms/2018.2/CLR4.0/html/Appearances_Best_Practices.html
' Infragistics Excel Export to  https://help.infragistics.com/Help/Doc/WinForms/2017.1/CLR4.0/html/UltraGridExcelExporter.htm
' Infragistics Excel Exportdeya to Excel (how Infragistics deals with bands and grouping ) https://help.infragistics.com/Help/Doc/WinForms/2017.1/CLR4.0/html/UltraGridExcelExporter.htm
