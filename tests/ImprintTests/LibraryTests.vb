' Tests of the JallaTroUIVb grid library: one test a job, and the rules they rest on.
Imports System.Drawing.Printing
Imports System.Net.Sockets
Imports System.Reflection
Imports BravoBex.LogicExtender
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports JallaTro
Imports JallaTroUIVb

''' <summary>
''' Each test gets a fresh instance of this class, as xUnit does for Fact methods, so every test
''' starts with its own form, grid and temporary folder, and Dispose undoes the shared-data changes
''' afterwards.
''' </summary>
Public Class LibraryTests
    Implements IDisposable

    ''' <summary>
    ''' A per-instance folder under the temp path, made unique by a GUID, so tests never share
    ''' configuration, layouts or downloads; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly oFolder As String = Path.Combine(Path.GetTempPath(), "LibraryTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oForm As New Form With {.Width = 900, .Height = 400}
    ''' <summary>
    ''' The grid's Name and Text feed the expected file names and titles further down, for example
    ''' the layout file DGV_TEST_ORDERS_LAYOUT.xml and the export name Test Orders (8).xlsx.
    ''' </summary>
    Private ReadOnly oGrid As New UltraGrid With {.Name = "DGV_TEST_ORDERS", .Text = "Test Orders (8)", .Dock = DockStyle.Fill}

    ''' <summary>
    ''' These initializers run before the constructor body, so they capture the shared app name and
    ''' folder before InitializeFoldersAndConfigDb replaces them with the test values.
    ''' </summary>
    Private ReadOnly oPreviousApp As String = TorsatraSharedData.MainAppName
    Private ReadOnly oPreviousFolder As String = TorsatraSharedData.MainAppFolder

    Public Sub New()
        ' Points all shared folders at the temp folder under the app name LibraryTests. The update
        ' tests rely on that name when they upload blobs named LibraryTests_1.0.zip and
        ' LibraryTests_99.1.zip.
        TorsatraSharedData.InitializeFoldersAndConfigDb("LibraryTests", oFolder)
        oForm.Controls.Add(oGrid)
        oGrid.DataSource = Orders()
        oForm.Show()
        ' The form is shown and pending messages are pumped so the grid builds its layout and rows
        ' before any test reads Bands(0) or Rows.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oForm.Dispose()
        ' Restores the shared folders only when a folder was recorded before the test. The form is
        ' disposed first so the grid lets go of its data before the temp folder is removed.
        If oPreviousFolder IsNot Nothing Then TorsatraSharedData.InitializeFoldersAndConfigDb(oPreviousApp, oPreviousFolder)
        Directory.Delete(oFolder, True)
    End Sub

    ''' <summary>
    ''' Walks up from the test binary's directory, one parent at a time, until a directory
    ''' containing stubs/sqlserver is found, and returns that stubs directory. Such a directory must
    ''' exist in some ancestor for the server-backed tests to run.
    ''' </summary>
    Private Shared Function StubsFolder() As String
        Dim oRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(oRoot, "stubs", "sqlserver"))
            oRoot = Path.GetDirectoryName(oRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(oRoot, "stubs")
    End Function

    ''' <summary>
    ''' Binding to port 0 makes the OS choose an unused loopback port. The listener is stopped right
    ''' away so a child server process can bind to the same number.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim oListener As New TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>
    ''' Starts an external process with its output redirected. With no port, it waits for the
    ''' process to finish and requires exit code 0. With a port, it returns once a TCP connection to
    ''' that port succeeds, so callers can use the server and must Kill it themselves in a Finally.
    ''' </summary>
    Private Shared Function Run(oFile As String, oArgs As String, Optional oPort As Integer = 0) As Process
        Run = Process.Start(New ProcessStartInfo(oFile, oArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        If oPort = 0 Then
            Run.WaitForExit()
            Assert.Equal(0, Run.ExitCode)
        Else
            ' Polls by opening and closing a client connection. A refused connection counts as not
            ' ready yet, and the assertion fails if WaitFor gives up within its 20000 limit.
            Assert.True(MsgBoxCatcher.WaitFor(Function()
                                                  Try
                                                      Using oClient As New TcpClient("127.0.0.1", oPort)
                                                          Return True
                                                      End Using
                                                  Catch ex As SocketException
                                                      Return False
                                                  End Try
                                              End Function, 20000))
        End If
    End Function

    ''' <summary>
    ''' Four rows in a fixed order that the tests trace by hand. Three are at site MAIN and one is
    ''' at EAST, and two MAIN rows have STATUS R. Columns cover strings, decimals and one integer so
    ''' that type-based formatting can be checked.
    ''' </summary>
    Private Shared Function Orders() As DataTable
        Dim oTable As New DataTable("ORDERS")
        oTable.Columns.Add("PART_ID", GetType(String))
        oTable.Columns.Add("SITE_ID", GetType(String))
        oTable.Columns.Add("STATUS", GetType(String))
        oTable.Columns.Add("ORDER_QTY", GetType(Decimal))
        oTable.Columns.Add("TOTAL_AMOUNT", GetType(Decimal))
        oTable.Columns.Add("MARGIN_PERCENT", GetType(Decimal))
        oTable.Columns.Add("UNIT_PRICE_QTY", GetType(Integer))
        oTable.Rows.Add("BRK-100", "MAIN", "R", 10, 40, 0.25, 1)
        oTable.Rows.Add("BLT-M8-30", "MAIN", "F", 500, 60, 0.4, 1)
        oTable.Rows.Add("PNL-200", "EAST", "C", 2, 380, 0.18, 1)
        oTable.Rows.Add("XYZ-999", "MAIN", "R", 3, 20, 0.05, 1)
        Return oTable
    End Function

    ''' <summary>
    ''' Looks a column up by key in the top band, the only band this flat table produces.
    ''' </summary>
    Private Function Column(oKey As String) As UltraGridColumn
        Return oGrid.DisplayLayout.Bands(0).Columns(oKey)
    End Function

    ''' <summary>
    ''' Simulates a context-menu click without a real mouse. It sets the helper's remembered cell,
    ''' makes the grid the menu's source control, and raises the item-click event. It depends on
    ''' non-public member names, so renaming them in the helper or in WinForms breaks every menu
    ''' test.
    ''' </summary>
    Private Sub ClickMenu(oItem As String, Optional oCell As UltraGridCell = Nothing)
        Dim oMenu As ContextMenuStrip = oGrid.ContextMenuStrip
        ' Writes the cell even when it is Nothing. The field is Shared, so a cell from an earlier
        ' click, or from an earlier test, would otherwise leak into menu items that take no cell.
        GetType(InfraWinHelper).GetField("LastTouchedCellForContextMenu", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, oCell)
        ' Menu handlers read SourceControl to find the grid. It is only set when a menu really
        ' opens, so it is forced here.
        GetType(ContextMenuStrip).GetMethod("SetSourceControl", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMenu, {oGrid})
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMenu, {New ToolStripItemClickedEventArgs(oMenu.Items(oItem))})
        ' Lets posted UI work, such as filter or row-count refreshes, run before the caller
        ' asserts.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Formatting_FollowsColumnKeysAndTypes()
        ' The expected formats go by key and type. UNIT_PRICE_QTY is an Integer column yet expects
        ' N2 like ORDER_QTY, TOTAL_AMOUNT gets currency and MARGIN_PERCENT gets a whole-number
        ' percent. SITE_ID is moved to the first visible position.
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Assert.Equal("C2", Column("TOTAL_AMOUNT").Format)
        Assert.Equal("P0", Column("MARGIN_PERCENT").Format)
        Assert.Equal("N2", Column("ORDER_QTY").Format)
        Assert.Equal("N2", Column("UNIT_PRICE_QTY").Format)
        Assert.Equal(Color.Blue, Column("PART_ID").CellAppearance.ForeColor)
        Assert.Equal(Color.Aquamarine, Column("SITE_ID").CellAppearance.BackColor)
        Assert.Equal(0, Column("SITE_ID").Header.VisiblePosition)
        Assert.NotNull(Column("STATUS").ValueBasedAppearance)
        Assert.Equal(HAlign.Right, Column("TOTAL_AMOUNT").CellAppearance.TextHAlign)
        Assert.Equal(HAlign.Right, Column("UNIT_PRICE_QTY").CellAppearance.TextHAlign)
        Assert.NotEqual(HAlign.Right, Column("PART_ID").CellAppearance.TextHAlign)
        Assert.NotNull(oGrid.ContextMenuStrip.Items("ToolCalculatedFields").Image)
    End Sub

    <Fact>
    Public Sub FriendlyCaptions_AutoSizeAndSummaries()
        ' A caption set before formatting is expected to survive, while PART_ID, still at its
        ' default caption, takes the friendly-name dictionary's text.
        Column("STATUS").Header.Caption = "State"
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Assert.Equal(ColumnsFriendlyNamesDictionary.FriendlyName("PART_ID"), Column("PART_ID").Header.Caption)
        Assert.Equal("State", Column("STATUS").Header.Caption)
        InfraWinHelper.AutoSize_DGV_Common(oGrid, False)
        Assert.Equal(AutoFitStyle.None, oGrid.DisplayLayout.AutoFitStyle)
        Assert.InRange(Column("PART_ID").Width, 1, 500)
        ' An unknown column name is expected to be skipped rather than fail, so only one summary
        ' exists, keyed "Tot" plus the column key.
        InfraWinHelper.AddGridDefaultSummaries(oGrid, {"TOTAL_AMOUNT", "NO_SUCH_COLUMN"})
        Assert.Equal(1, oGrid.DisplayLayout.Bands(0).Summaries.Count)
        Assert.Equal("{0:C2}", oGrid.DisplayLayout.Bands(0).Summaries("TotTOTAL_AMOUNT").DisplayFormat)
    End Sub

    <Fact>
    Public Sub FilterMenu_ConditionsAndRowCounts()
        Dim oLabel As New Label
        ' The callback passed here refreshes the label after each filter change. The label shows
        ' the filtered row count as "Orders (n)".
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False, Sub() InfraWinHelper.GetDgvRowCount_Common(oLabel, "Orders", oGrid, False, False))
        ' Row 0 has SITE_ID MAIN, so the filter keeps rows 0, 1 and 3, giving 3.
        ClickMenu("ToolFilterSelectedValue", oGrid.Rows(0).Cells("SITE_ID"))
        Dim oCondition = oGrid.DisplayLayout.Bands(0).ColumnFilters("SITE_ID").FilterConditions.Single
        Assert.Equal(FilterComparisionOperator.Equals, oCondition.ComparisionOperator)
        Assert.Equal("Orders (3)", oLabel.Text)
        ' Excluding row 0's STATUS R removes rows 0 and 3 among the MAIN rows and leaves only
        ' BLT-M8-30, giving 1.
        ClickMenu("ToolFilterExcludingSelectedValue", oGrid.Rows(0).Cells("STATUS"))
        Assert.Equal("Orders (1)", oLabel.Text)
        ClickMenu("ToolClearFilterSelectedColumn", oGrid.Rows(0).Cells("STATUS"))
        Assert.Equal("Orders (3)", oLabel.Text)
        ' Row 2 is PNL-200 at EAST. The expected count is 0, so the EAST condition is added beside
        ' the MAIN one and no row meets both.
        ClickMenu("ToolFilterSelectedValue", oGrid.Rows(2).Cells("SITE_ID"))
        Assert.Equal("Orders (0)", oLabel.Text)
        ClickMenu("ToolClearAllFilters")
        Assert.Equal("Orders (4)", oLabel.Text)
    End Sub

    <Fact>
    Public Sub GroupBy_ExpandCollapse_AndGroupCount()
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Dim oShown As DataGridView = oGrid
        Using oCatcher As New MsgBoxCatcher
            ClickMenu("ToolGroupBySelectedColumn", oGrid.Rows(0).Cells("SITE_ID"))
            Dim oText As String = ""
            ' Grouping by SITE_ID yields two groups, MAIN and EAST, over the four data rows.
            InfraWinHelper.GetDgvRowCount_Common2(oText, "Orders", oGrid, True)
            Assert.Equal("Orders (4) - Groups (2)", oText)
            Assert.Equal(2, oGrid.Rows.Cast(Of UltraGridRow).Count(Function(r) r.IsGroupByRow))
            ' The six rows are 4 data rows plus 2 group header rows. Collapsing leaves only the 2
            ' headers, and clearing the grouping returns the 4 plain rows.
            Assert.Equal(6, oShown.Rows.Count)
            ClickMenu("ToolCollapseAllGroups")
            Assert.Equal(2, oShown.Rows.Count)
            ClickMenu("ToolExpandAllGroups")
            Assert.Equal(6, oShown.Rows.Count)
            ClickMenu("ToolClearGroupByColumns")
            Assert.Equal(4, oShown.Rows.Count)
            Assert.False(oGrid.Rows(0).IsGroupByRow)
            ' No message box may appear during grouping or expanding.
            Assert.Empty(oCatcher.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub SendGridByEmail_AsksForOutlook_ThenLeavesTheGridInTheOutbox()
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Dim oOutbox As String = Path.Combine(oFolder, "outbox")
        ' The export is expected to land in this folder, which the test then reads.
        Environment.SetEnvironmentVariable("OUTLOOK_OUTBOX", oOutbox)
        Dim oShown As String = Nothing
        ' The handler records the mail item form's title and closes it, so the test does not block
        ' on a modal window.
        Using oCatcher As New MsgBoxCatcher(Sub(f)
                                                If f.Name = "OutlookMailItem" Then
                                                    oShown = f.Text
                                                    f.Close()
                                                End If
                                            End Sub)
            ' The first click happens with no mail client process running, so the only output
            ' expected is the prompt asking to open it.
            ClickMenu("ToolSendGridByEmail")
            Assert.Equal("BMS365: Please open Outlook and try again.", oCatcher.AllText)
            oCatcher.Texts.Clear()
            Dim oOutlook As String = Path.Combine(oFolder, "Outlook")
            ' A copy of the sleep binary, started under the client's expected process name for 60
            ' seconds, satisfies the running-process check. It is killed in Finally even if the
            ' click throws.
            File.Copy("/bin/sleep", oOutlook)
            Dim oProcess As Process = Process.Start(oOutlook, "60")
            Try
                ClickMenu("ToolSendGridByEmail")
            Finally
                oProcess.Kill()
            End Try
            Assert.Empty(oCatcher.Texts)
        End Using
        Assert.Equal("Export from BMS Test Orders (8).xlsx", oShown)
        Dim oMail As String = Directory.GetDirectories(oOutbox).Single
        Assert.Contains("Subject: Export from BMS Test Orders (8).xlsx", File.ReadAllText(Path.Combine(oMail, "message.txt")))
        ' MiniExcel without a header row keys cells by column letter, and sheet row 0 holds the
        ' headers. Since formatting moved SITE_ID to column A, column B holds PART_ID. Data rows
        ' follow the table order, so row 2 is BLT-M8-30 and row 3 is PNL-200.
        Dim oRows = MiniExcelLibs.MiniExcel.Query(Path.Combine(oMail, "Test Orders (8).xlsx")).Cast(Of IDictionary(Of String, Object)).ToList
        Assert.Equal({"PNL-200", "BLT-M8-30"}, {oRows(3)("B"), oRows(2)("B")})
    End Sub

    <Fact>
    Public Sub GridToDataTable_BothForms()
        ' With only EAST shown, the data-source copy still holds all 4 rows. The copy of the
        ' visible grid holds just PNL-200 and keeps the Decimal column type.
        oGrid.DisplayLayout.Bands(0).ColumnFilters("SITE_ID").FilterConditions.Add(FilterComparisionOperator.Equals, "EAST")
        Dim oAll As DataTable = InfraWinHelper.GetDatatableFromUltragridDataSource_Common(oGrid)
        Dim oShown As DataTable = InfraWinHelper.CopyUltraGridToDataTableCommon(oGrid)
        Assert.Equal(4, oAll.Rows.Count)
        Assert.Equal(1, oShown.Rows.Count)
        Assert.Equal("PNL-200", oShown.Rows(0)("PART_ID"))
        Assert.Equal(GetType(Decimal), oShown.Columns("TOTAL_AMOUNT").DataType)
    End Sub

    <Fact>
    Public Sub ExcelExport_ToPath()
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Dim oPath As String = Path.Combine(oFolder, "orders.xlsx")
        InfraWinHelper.ExcelExporterCommon(oGrid, oPath)
        Dim oBytes As Byte() = File.ReadAllBytes(oPath)
        ' An .xlsx file is a zip archive, so the file must start with the two zip signature bytes
        ' "PK".
        Assert.Equal("PK", Text.Encoding.ASCII.GetString(oBytes, 0, 2))
    End Sub

    <Fact>
    Public Sub GridLayouts_SaveLoadDelete()
        ' The layout file is expected at the grid's Name plus _LAYOUT.xml under the local app-data
        ' path.
        Dim oFile As String = Path.Combine(Application.LocalUserAppDataPath, "DGV_TEST_ORDERS_LAYOUT.xml")
        Column("STATUS").Hidden = True
        InfraWinHelper.SaveGridLayoutCommon(oGrid)
        Assert.True(File.Exists(oFile))
        Column("STATUS").Hidden = False
        ' This filter is added after the save, so loading the layout is expected to drop it and
        ' bring back all 4 rows, while the saved hidden STATUS column is restored.
        oGrid.DisplayLayout.Bands(0).ColumnFilters("SITE_ID").FilterConditions.Add(FilterComparisionOperator.Equals, "EAST")
        InfraWinHelper.LoadGridLayoutCommon(oGrid)
        Assert.True(Column("STATUS").Hidden)
        Assert.Equal(4, oGrid.Rows.FilteredInNonGroupByRowCount)
        InfraWinHelper.DeleteGridLayoutForSpecificGrid(oGrid)
        Assert.False(File.Exists(oFile))
    End Sub

    <Fact>
    Public Sub SmartViews_FolderNaming_SaveAndLoadWithOrWithoutFilters()
        oGrid.DisplayLayout.Bands(0).ColumnFilters("SITE_ID").FilterConditions.Add(FilterComparisionOperator.Equals, "EAST")
        Column("STATUS").Hidden = True
        ' Saves a view through the dialog with a filter and a hidden column in place. The catcher
        ' collects the confirmation text, and the dialog's data set must then hold exactly one
        ' view row.
        Using oDialog As New FSmartViewsCommon With {.oDGV = oGrid, .oLOAD_or_SAVE = "Save"}, oCatcher As New MsgBoxCatcher
            oDialog.Show()
            oDialog.TB_NAME.Text = "East: open/closed"
            oDialog.Btn_Save.PerformClick()
            Assert.Contains("Smart View saved.", oCatcher.AllText)
            Assert.Equal(1, oDialog.DsSmartViews.SMART_VEWS.Rows.Count)
        End Using
        Dim oViews As List(Of String) = InfraWinHelper.GetSmartViewsListForGrid(oGrid)
        Dim oView As String = oViews.Single
        Assert.Equal(Path.Combine(TorsatraSharedData.GridSmartViewsFolder, "DGV_TEST_ORDERS"), Path.GetDirectoryName(oView))
        ' The view file name is the name with special characters removed plus .lyt, in a subfolder
        ' named after the grid. A backup copy is expected in the backup folder.
        Assert.Equal(StringOperations.RemoveSpecialCharacters("East: open/closed") & ".lyt", Path.GetFileName(oView))
        Assert.NotEmpty(Directory.GetFiles(TorsatraSharedData.GridSmartViewsBackupFolder, "*", SearchOption.AllDirectories))

        oGrid.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        Column("STATUS").Hidden = False
        ' Applying with False restores the hidden column but not the filters, so all 4 rows
        ' remain. Applying with True also brings back the EAST filter, leaving 1.
        InfraWinHelper.ApplySmartViewToGrid(oGrid, oView, False)
        Assert.True(Column("STATUS").Hidden)
        Assert.Equal(4, oGrid.Rows.FilteredInNonGroupByRowCount)
        InfraWinHelper.ApplySmartViewToGrid(oGrid, oView, True)
        Assert.Equal(1, oGrid.Rows.FilteredInNonGroupByRowCount)

        Dim oResults As New UltraGrid With {.Name = "DGV_RESULTS", .Text = "Stock Audit (42)"}
        ' For this grid, views are expected under an Audits subfolder named after the grid text
        ' without its trailing count, "Stock Audit" rather than "Stock Audit (42)".
        Dim oAuditFolder As String = TorsatraSharedData.GridSmartViewsFolder & "\Audits\" & StringOperations.RemoveSpecialCharacters("Stock Audit")
        Directory.CreateDirectory(oAuditFolder)
        File.WriteAllText(oAuditFolder & "\Mine.lyt", "<Layout />")
        Assert.Equal("Mine.lyt", Path.GetFileName(InfraWinHelper.GetSmartViewsListForGrid(oResults).Single))
    End Sub

    <Fact>
    Public Sub CalculatedFields_FileRoundTrip_AndUnknownFormulaColumnsRemoved()
        Dim oDs As New DsFormulas
        Dim oRow As DsFormulas.FormulasRow = oDs.Formulas.NewRow
        oRow.FormulaName = "MARGIN_AMOUNT"
        oRow.FormulaExpression = "[TOTAL_AMOUNT] * [MARGIN_PERCENT]"
        oRow.DataType = "Decimal"
        oRow.DecimalPlaces = 3
        oRow.PositionInGrid = 1
        oDs.Formulas.Rows.Add(oRow)
        Directory.CreateDirectory(TorsatraSharedData.GridCalculatedFieldsFolder)
        ' Writes the formula file at the path the helper derives for this grid, so the next call
        ' reads it back.
        oDs.WriteXml(InfraWinHelper.CompletePathToCalculatedFieldsFileCommon(oGrid))

        Dim oRead As New DsFormulas
        ' Reading fills the passed data set and adds the column. Description, never set, reads
        ' back as an empty string, three decimal places give format N3, and row 0's value is 40 ×
        ' 0.25 = 10.
        InfraWinHelper.AddCalculatedFieldsToControlCommon(oGrid, oRead)
        Assert.Equal("[TOTAL_AMOUNT] * [MARGIN_PERCENT]", oRead.Formulas(0).FormulaExpression)
        Assert.Equal(3, oRead.Formulas(0).DecimalPlaces)
        Assert.Equal("", oRead.Formulas(0).Description)
        Assert.Equal("N3", Column("MARGIN_AMOUNT").Format)
        Assert.Equal(1, Column("MARGIN_AMOUNT").Header.VisiblePosition)
        Assert.Equal(10D, CDec(oGrid.Rows(0).Cells("MARGIN_AMOUNT").Value))

        File.Delete(InfraWinHelper.CompletePathToCalculatedFieldsFileCommon(oGrid))
        ' With the file gone, the formula column is expected to be removed while the bound data
        ' columns stay.
        InfraWinHelper.AddCalculatedFieldsToControlCommon(oGrid)
        Assert.False(oGrid.DisplayLayout.Bands(0).Columns.Exists("MARGIN_AMOUNT"))
        Assert.True(oGrid.DisplayLayout.Bands(0).Columns.Exists("TOTAL_AMOUNT"))
    End Sub

    <Fact>
    Public Sub FormulaBuilder_AddsEditsDeletesAndSaves()
        Using oBuilder As New FFormulaBuilder With {.CalculatedFieldsFolderPath = TorsatraSharedData.GridCalculatedFieldsFolder, .ControlToApplyFormulas = oGrid}, oCatcher As New MsgBoxCatcher
            oBuilder.Show()
            Assert.Contains("TOTAL_AMOUNT", oBuilder.LST_COLUMNS.Items.Cast(Of String))
            Dim oTable As DsFormulas.FormulasDataTable = oBuilder.DGV_FORMULAS.DataSource
            ' The second row reuses the existing column name ORDER_QTY, so the first save must be
            ' refused with an "already used" message. The save succeeds only after that row is
            ' deleted.
            oTable.Rows.Add("DOUBLE_QTY", "[ORDER_QTY] * 2", "Twice the quantity", "Integer", 0, 2)
            oTable.Rows.Add("ORDER_QTY", "[ORDER_QTY]", "", "Decimal", 2, 0)
            oBuilder.BtnSave.PerformClick()
            Assert.Contains("already used", oCatcher.AllText)
            oTable.Rows(1).Delete()
            oBuilder.BtnSave.PerformClick()
            Assert.Equal(DialogResult.OK, oBuilder.DialogResult)
        End Using
        InfraWinHelper.AddCalculatedFieldsToControlCommon(oGrid)
        Assert.Equal("N0", Column("DOUBLE_QTY").Format)
        ' Integer with 0 decimals gives format N0. Row 1 has ORDER_QTY 500, so DOUBLE_QTY is 1000.
        Assert.Equal(1000, CInt(oGrid.Rows(1).Cells("DOUBLE_QTY").Value))
    End Sub

    <Fact>
    Public Sub QuickDashboard_OpensWithTheGridTitle()
        Dim oTitle As String = Nothing
        Using oCatcher As New MsgBoxCatcher(Sub(f)
                                                If f.Name = "FRevealDashboardFromUltraGrid" Then
                                                    oTitle = f.Text
                                                    f.Close()
                                                End If
                                            End Sub)
            ' The dashboard title is expected to drop the grid text's trailing count "(8)".
            InfraWinHelper.CreateQuickDashboardFromUltragrid_Common(oGrid)
            Assert.Empty(oCatcher.Texts)
        End Using
        Assert.Equal("Quick Dashboard - Test Orders", oTitle)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAPartIdCell_WritesTheRequestFileAndOpensIt()
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, False)
        Dim oLog As String = Path.Combine(oFolder, "opened.log")
        Environment.SetEnvironmentVariable("OPENER_LOG", oLog)
        ' Finds the displayed column whose Tag is the PART_ID grid column, so the double-click
        ' hits row 0's PART_ID, BRK-100.
        Dim oColumn = oGrid.Columns.Cast(Of DataGridViewColumn).First(Function(c) CType(c.Tag, UltraGridColumn).Key = "PART_ID")
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, {New DataGridViewCellEventArgs(oColumn.Index, 0)})
        Dim oRequest As String = Path.Combine(Application.LocalUserAppDataPath, "BMS.VMX")
        ' The request file is written under local app data with a two-line body that ends with the
        ' clicked part ID.
        Assert.Equal("LSASTART" & vbCrLf & "VMPLNWIN~BRK-100", File.ReadAllText(oRequest))
        ' The test points OPENER_LOG at a file and then expects that file to appear and to end
        ' with the request file's path.
        Assert.True(MsgBoxCatcher.WaitFor(Function() File.Exists(oLog)))
        Assert.EndsWith(oRequest, File.ReadAllText(oLog).Trim)
    End Sub

    <Fact>
    Public Sub ArrowAndEnterKeysMoveLikeExcel()
        ' The formatting puts SITE_ID first; past the last column the right arrow goes on in the next row.
        InfraWinHelper.Format_DGV_and_Summaries_Common(oGrid, True)
        oGrid.Rows(0).Cells("UNIT_PRICE_QTY").Activate()
        ' Each step is a key, the expected row index and the expected column key. From row 0's
        ' last column, Right wraps to row 1's SITE_ID and Left wraps back. Down and Enter each
        ' move one row in the same column, and Up moves back.
        For Each oStep In {(Keys.Right, 1, "SITE_ID"), (Keys.Left, 0, "UNIT_PRICE_QTY"), (Keys.Down, 1, "UNIT_PRICE_QTY"), (Keys.Enter, 2, "UNIT_PRICE_QTY"), (Keys.Up, 1, "UNIT_PRICE_QTY")}
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, {New KeyEventArgs(oStep.Item1)})
            Assert.Equal(oStep.Item2, oGrid.ActiveCell.Row.Index)
            Assert.Equal(oStep.Item3, oGrid.ActiveCell.Column.Key)
        Next
    End Sub

    <Fact>
    Public Sub PrintPreview_PageSetup()
        ' The preview handler is expected to read the grid from this shared field, so it is set
        ' before the event is simulated.
        InfraWinHelper.oDGV_For_Printing_Common = oGrid
        Dim oArgs As New CancelablePrintPreviewEventArgs(New PrintDocument)
        InfraWinHelper.oDGV_For_Printing_InitializePrintPreview(oGrid, oArgs)
        Assert.True(oArgs.PrintDocument.DefaultPageSettings.Landscape)
        Assert.Equal(50, oArgs.PrintDocument.DefaultPageSettings.Margins.Left)
        Assert.Equal(1, oArgs.DefaultLogicalPageLayoutInfo.FitWidthToPages)
        ' The page header and document name use the grid's full Text, including its count.
        Assert.Equal("Test Orders (8)", oArgs.DefaultLogicalPageLayoutInfo.PageHeader)
        Assert.Equal("Test Orders (8)", oArgs.PrintDocument.DocumentName)
    End Sub

    <Fact>
    Public Sub LogicExtender_MissingParameterColumnStopsIt_AndAWorkerGetsItsErrors()
        Dim oTable As DataTable = oGrid.DataSource
        Dim oRule As New ExtendedQuery With {.Query = "SELECT DESCRIPTION FROM PART WHERE ID = @PART_NO", .QueryDescripton = "Part text", .IsActive = True}
        ' Port 1 on loopback is expected to have no listener, so any connection attempt fails.
        Dim oNoServer As String = "Data Source=127.0.0.1,1;Initial Catalog=NONE;User ID=x;Password=y"
        Using oCatcher As New MsgBoxCatcher
            ' The query names @PART_NO, but the table has no PART_NO column. The rule is expected
            ' to stop with a message before any query runs, leaving the table at its 7 columns.
            InfraWinHelper.AddInfoWithLogicExtenderCommon({oRule}, oTable, oGrid, oNoServer, Nothing)
            Assert.Contains("The parameter PART_NO defined in rule Part text does not exit.", oCatcher.AllText)
        End Using
        Assert.Equal(7, oTable.Columns.Count)
        oRule.Query = "SELECT DESCRIPTION FROM PART WHERE ID = @PART_ID"
        ' With a valid parameter but no server, and with a BackgroundWorker supplied, the failure
        ' is expected to reach the caller as an exception instead of a message box.
        Assert.ThrowsAny(Of Exception)(Sub() InfraWinHelper.AddInfoWithLogicExtenderCommon({oRule}, oTable, oGrid, oNoServer, New ComponentModel.BackgroundWorker))
    End Sub

    <Fact>
    Public Sub LogicExtender_AddsAColumnPerQueryFromTheSqlServerStandIn()
        Dim oStubs As String = Path.Combine(StubsFolder(), "sqlserver")
        Dim oData As String = Path.Combine(oFolder, "sql")
        Dim oPort As Integer = FreePort()
        ' Builds a sample DEMO database in the temp folder, then serves it over TDS on the free
        ' port. The later call returns once that port accepts connections.
        Run("python3", """" & Path.Combine(oStubs, "create_db.py") & """ """ & oData & """ DEMO --sample")
        Dim oServer As Process = Run("python3", """" & Path.Combine(oStubs, "tds_server.py") & """ --port " & oPort & " --data """ & oData & """", oPort)
        Try
            Dim oTable As DataTable = oGrid.DataSource
            ' The first rule's extra IS NOT NULL test still matches every row, since all PART_IDs
            ' are set. StartingColumnPosition sets where each new column appears, and MONEY2 is
            ' expected to become format C2.
            Dim oRules As New List(Of ExtendedQuery) From {
                New ExtendedQuery With {.Query = "SELECT UNIT_PRICE FROM PART WHERE ID = @PART_ID AND @PART_ID IS NOT NULL", .QueryDescripton = "Price", .IsActive = True, .StartingColumnPosition = 3,
                    .FieldFormat = BravoBex.Settings_eBoard.FieldFormat.MONEY2},
                New ExtendedQuery With {.Query = "SELECT DESCRIPTION AS PART_DESCRIPTION FROM PART WHERE ID = @PART_ID", .QueryDescripton = "Text", .Caption = "Description", .IsActive = True, .StartingColumnPosition = 1}}
            Using oCatcher As New MsgBoxCatcher
                InfraWinHelper.AddInfoWithLogicExtenderCommon(oRules, oTable, oGrid, "Data Source=127.0.0.1," & oPort & ";Initial Catalog=DEMO;User ID=SYSADM;Password=sysadm", Nothing)
                Assert.Empty(oCatcher.Texts)
            End Using
            ' Columns are named by the query's result column, so the alias PART_DESCRIPTION is
            ' used, with the rule's Caption applied. Row 3, XYZ-999, has no matching part and gets
            ' DBNull.
            Assert.Equal("Mounting bracket, steel", oTable.Rows(0)("PART_DESCRIPTION"))
            Assert.Equal("Description", oTable.Columns("PART_DESCRIPTION").Caption)
            Assert.Equal(0.12D, oTable.Rows(1)("UNIT_PRICE"))
            Assert.True(IsDBNull(oTable.Rows(3)("PART_DESCRIPTION")))
            Assert.Equal(1, Column("PART_DESCRIPTION").Header.VisiblePosition)
            Assert.Equal(GetType(Decimal), oTable.Columns("UNIT_PRICE").DataType)
            Assert.Equal("C2", Column("UNIT_PRICE").Format)
            ' Added columns are expected to be read-only in the grid: cells can be activated but
            ' not edited.
            Assert.Equal(Activation.ActivateOnly, Column("UNIT_PRICE").CellActivation)
        Finally
            ' Killed and awaited in Finally so the server never outlives a failing test.
            oServer.Kill()
            oServer.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheck_VersionComparisonAndLocalFiles()
        Dim oBlob As String = Nothing
        Dim oNames As String() = {"Imprint_24.1.0.0.zip", "Imprint_24.10.0.0.zip", "imprint_24.9.5.zip", "Other_99.0.zip", "Imprint_notes.txt", "Imprint_25.zip"}
        Assert.Equal(New Version(24, 10, 0, 0), AppVersionCtrol.GetNewestMainAppVersion(oNames, "Imprint", oBlob))
        Assert.Equal("Imprint_24.10.0.0.zip", oBlob)
        ' With no name for the app, the result is Nothing.
        Assert.Null(AppVersionCtrol.GetNewestMainAppVersion({"Other_1.0.zip"}, "Imprint", oBlob))

        Dim oLocal As String = TorsatraSharedData.TrialAddOnsFolder & "\BMSAddOnStock.dll"
        ' With no local file, any remote time counts as newer. Once the file exists, only a remote
        ' time after the file's write time counts.
        Assert.True(AppVersionCtrol.IsNewerThanLocalFile("BMSAddOnStock.dll", Now, TorsatraSharedData.TrialAddOnsFolder))
        File.WriteAllText(oLocal, "x")
        Assert.False(AppVersionCtrol.IsNewerThanLocalFile("BMSAddOnStock.dll", Now.AddDays(-1), TorsatraSharedData.TrialAddOnsFolder))
        Assert.True(AppVersionCtrol.IsNewerThanLocalFile("BMSAddOnStock.dll", Now.AddDays(1), TorsatraSharedData.TrialAddOnsFolder))
        Assert.True(AppVersionCtrol.IsNewerThanLocalFile("Sales.rdash", Now, TorsatraSharedData.TrialAddOnsFolder))
        ' The .rdash file counts as newer with no local copy, but readme.txt is expected to count
        ' as not newer even though it has no local copy.
        Assert.False(AppVersionCtrol.IsNewerThanLocalFile("readme.txt", Now, TorsatraSharedData.TrialAddOnsFolder))
    End Sub

    <Fact>
    Public Sub UpdateCheck_UnreachableContainerGivesAMessage()
        Dim oSettings = JallaTroUIVb.My.MySettings.Default
        Dim oUrl As String = oSettings.AzureContainerMainAppUpdateUrl
        ' Port 1 has no listener, so the check must fail and report it through a message box. The
        ' original URL is restored in Finally because the settings object is shared.
        oSettings("AzureContainerMainAppUpdateUrl") = "http://127.0.0.1:1/devstoreaccount1/mainapp-updates"
        Try
            Using oCatcher As New MsgBoxCatcher
                Dim oAppVerCtrol As New AppVersionCtrol With {.oCALLING_FORM = oForm}
                oAppVerCtrol.CheckIfMainAppOrAddOnsNewVersionIsAvailable()
                Assert.Contains("Error while checking for updates", oCatcher.AllText)
            End Using
        Finally
            oSettings("AzureContainerMainAppUpdateUrl") = oUrl
        End Try
        ' The restored default is expected to point at the local blob emulator's usual address.
        Assert.StartsWith("http://127.0.0.1:10000/devstoreaccount1/", oUrl)
    End Sub

    <Fact>
    Public Sub UpdateCheck_DownloadsFromAzurite_ThenNothingIsNewer()
        Dim oAzurite As String = Path.Combine(StubsFolder(), "azurite")
        Dim oPort As Integer = FreePort()
        Dim oEndpoint As String = "http://127.0.0.1:" & oPort & "/devstoreaccount1"
        ' Starts the blob emulator on a free port with storage in the temp folder. Run returns
        ' once the port accepts connections.
        Dim oServer As Process = Run(Path.Combine(oAzurite, "node_modules", ".bin", "azurite-blob"), "--blobHost 127.0.0.1 --blobPort " & oPort & " --location """ & Path.Combine(oFolder, "azurite") & """ --loose --skipApiVersionCheck --silent", oPort)
        Dim oSettings = JallaTroUIVb.My.MySettings.Default
        Dim oKeys As String() = {"AzureContainerMainAppUpdateUrl", "AzureContainerTrialAddOnsUpdateUrl", "AzureContainerRevealStdDashboardsUpdateUrl"}
        ' Saves the three container URLs so Finally can put them back whatever happens.
        Dim oUrls As String() = oKeys.Select(Function(k) CStr(oSettings(k))).ToArray
        Try
            Dim oFiles As String = Path.Combine(oFolder, "upload")
            Directory.CreateDirectory(oFiles)
            File.WriteAllText(Path.Combine(oFiles, "ReleaseNotes.txt"), "new version")
            File.WriteAllText(Path.Combine(oFiles, "BMSAddOnTest.dll"), "add-on")
            ' Builds a real zip holding ReleaseNotes.txt with Python's zipfile module. Each upload
            ' runs through Run and must exit with 0.
            Run("python3", "-m zipfile -c """ & Path.Combine(oFiles, "app.zip") & """ """ & Path.Combine(oFiles, "ReleaseNotes.txt") & """")
            Dim oPut As Action(Of String, String, String) = Sub(c, n, f) Run("python3", """" & Path.Combine(oAzurite, "put_blob.py") & """ " & c & " " & n & " """ & Path.Combine(oFiles, f) & """ --endpoint " & oEndpoint)
            ' The first archive of the new version is no zip file.
            For Each oBlob As String() In {({"mainapp-updates", "LibraryTests_1.0.zip", "ReleaseNotes.txt"}), ({"mainapp-updates", "LibraryTests_99.1.zip", "ReleaseNotes.txt"}),
                                           ({"trial-addons", "BMSAddOnTest.dll", "BMSAddOnTest.dll"}), ({"reveal-dashboards", "Sales.rdash", "ReleaseNotes.txt"})}
                oPut(oBlob(0), oBlob(1), oBlob(2))
            Next
            For i As Integer = 0 To 2
                ' Points the main-app, add-on and dashboard URLs at the three emulator containers,
                ' in the same order as oKeys.
                oSettings(oKeys(i)) = oEndpoint & "/" & {"mainapp-updates", "trial-addons", "reveal-dashboards"}(i)
            Next
            ' Runs the update check without its prompt; returns the messages it showed.
            Dim oCheck As Func(Of String) = Function()
                                                Using oCatcher As New MsgBoxCatcher
                                                    Call New AppVersionCtrol With {.oCALLING_FORM = oForm, .oPromptForDownload = False}.CheckIfMainAppOrAddOnsNewVersionIsAvailable()
                                                    Return oCatcher.AllText
                                                End Using
                                            End Function
            ' The newest blob, 99.1, is plain text, so unzipping is expected to fail. No relaunch
            ' is asked for and the form stays visible.
            Dim oText As String = oCheck()
            Assert.Contains("Error while unzipping file", oText)
            Assert.DoesNotContain("Please re-launch the app.", oText)
            Assert.True(oForm.Visible)
            ' Replacing that blob with the real zip makes the next check extract it into the app
            ' folder. A backup of the archive, the add-on and the dashboard are also expected to
            ' be downloaded, and the form is expected to be hidden.
            oPut("mainapp-updates", "LibraryTests_99.1.zip", "app.zip")
            oText = oCheck()
            Assert.Contains("Please re-launch the app.", oText)
            Assert.DoesNotContain("Error", oText)
            Assert.Equal("new version", File.ReadAllText(Path.Combine(TorsatraSharedData.MainAppFolder, "ReleaseNotes.txt")))
            Assert.True(File.Exists(Path.Combine(TorsatraSharedData.BackupsFolder, "LibraryTests_99.1.zip")))
            Assert.True(File.Exists(Path.Combine(TorsatraSharedData.TrialAddOnsFolder, "BMSAddOnTest.dll")))
            Assert.True(File.Exists(Path.Combine(TorsatraSharedData.RevealDashboardsForGridsTemplatesFolder, "Sales.rdash")))
            Assert.False(oForm.Visible)
            Using oOld As New FDownloadUpdateAzure With {.oAzureContainerMainAppUpdateUrl = oEndpoint & "/mainapp-updates", .oParentAppBackupsFolder = oFiles, .BlobToDownloadName = "LibraryTests_99.1.zip"}
                ' The older download path is called directly with no sender or event arguments. It
                ' must write a byte-for-byte copy of the blob into the given backups folder.
                oOld.BlobDownload_OLD(Nothing, Nothing)
            End Using
            Assert.Equal(File.ReadAllBytes(Path.Combine(oFiles, "app.zip")), File.ReadAllBytes(Path.Combine(oFiles, "LibraryTests_99.1.zip")))

            ' With no blob matching this app name, the check is expected to report that the
            ' running version is the latest.
            TorsatraSharedData.MainAppName = "NoSuchApp"
            Assert.Contains("You are running the latest version", oCheck())
        Finally
            For i As Integer = 0 To 2
                oSettings(oKeys(i)) = oUrls(i)
            Next
            oServer.Kill()
            oServer.WaitForExit()
        End Try
    End Sub
End Class
