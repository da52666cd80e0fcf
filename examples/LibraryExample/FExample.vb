'Example of the libraries: a grid formatted by InfraWinHelper (right-click it for the context-menu jobs), the logic
'extender, grid layouts, print preview, the update check and the licence proxy. Argument: the data folder.
Imports System.Configuration
Imports BravoBex.LogicExtender
Imports BravoBex.Settings_eBoard
Imports Infragistics.Win.UltraWinGrid
Imports JallaTro
Imports JallaTroUIVb

''' <summary>
''' The form is built in code. Main creates the folders and config database first, so the helpers
''' that use TorsatraSharedData find them before the form loads.
''' </summary>
Public Class FExample
    Inherits Form

    Private ReadOnly DGV_EXAMPLE_ORDERS As New UltraGrid With {.Name = "DGV_EXAMPLE_ORDERS", .Text = "Example Orders", .Dock = DockStyle.Fill}
    Private ReadOnly LBL_ROWS As New Label With {.Name = "LBL_ROWS", .Dock = DockStyle.Bottom, .Height = 22}
    Private ReadOnly TOOLS As New ToolStrip With {.Dock = DockStyle.Top}
    ''' <summary>
    ''' Replaced on every LoadOrders call. The logic extender receives this same table.
    ''' </summary>
    Private oOrders As DataTable

    Public Shared Sub Main(args As String())
        Application.EnableVisualStyles()
        ' The data folder comes from the first argument. Without one, the relative name
        ' "LibraryExampleData" is used, resolved against the current directory.
        TorsatraSharedData.InitializeFoldersAndConfigDb("LibraryExample", If(args.Length > 0, args(0), "LibraryExampleData"))
        ' ShowDialog runs the message loop in place of Application.Run, and Main returns when the
        ' window closes.
        Call New FExample().ShowDialog()
    End Sub

    Public Sub New()
        Text = "JallaTroUIVb example - right-click the grid"
        ClientSize = New Size(1100, 420)
        ' The grid, added first, is docked last, so the label and the toolbar take their edges and
        ' the grid fills the rest.
        Controls.AddRange(New Control() {DGV_EXAMPLE_ORDERS, LBL_ROWS, TOOLS})
        TOOLS.Items.Add("Licence check", Nothing, AddressOf LicenceCheck)
        TOOLS.Items.Add("Logic extender", Nothing, AddressOf RunLogicExtender)
        TOOLS.Items.Add("Save layout", Nothing, Sub() InfraWinHelper.SaveGridLayoutCommon(DGV_EXAMPLE_ORDERS))
        TOOLS.Items.Add("Load layout", Nothing, Sub() InfraWinHelper.LoadGridLayoutCommon(DGV_EXAMPLE_ORDERS))
        TOOLS.Items.Add("Delete layout", Nothing, Sub() InfraWinHelper.DeleteGridLayoutForSpecificGrid(DGV_EXAMPLE_ORDERS))
        TOOLS.Items.Add("Grid to tables", Nothing, AddressOf GridToTables)
        TOOLS.Items.Add("Print preview", Nothing, AddressOf PrintPreview)
        TOOLS.Items.Add("Check for updates", Nothing, AddressOf CheckForUpdates)
        ' Reload builds a new table and formats the grid again, dropping any columns the logic
        ' extender added.
        TOOLS.Items.Add("Reload", Nothing, Sub() LoadOrders())
        LoadOrders()
        ' The handler is attached once, after LoadOrders has formatted the grid, so the row-count
        ' label follows every context-menu job. If the grid had no menu here, this line would
        ' throw.
        AddHandler DGV_EXAMPLE_ORDERS.ContextMenuStrip.ItemClicked, Sub() UpdateRowCount()
    End Sub

    Private Sub LoadOrders()
        oOrders = New DataTable("ORDERS")
        oOrders.Columns.Add("PART_ID", GetType(String))
        oOrders.Columns.Add("SITE_ID", GetType(String))
        oOrders.Columns.Add("STATUS", GetType(String))
        oOrders.Columns.Add("ORDER_QTY", GetType(Decimal))
        oOrders.Columns.Add("TOTAL_AMOUNT", GetType(Decimal))
        oOrders.Columns.Add("MARGIN_PERCENT", GetType(Decimal))
        ' Eight rows. BRK-100, PNL-200 and CBL-3M each appear on both sites, so grouping or
        ' summing by PART_ID gives two rows per part. The Double literals are converted to the
        ' Decimal columns, and margins are fractions such as 0.25.
        oOrders.Rows.Add("BRK-100", "MAIN", "R", 10, 42.5, 0.25)
        oOrders.Rows.Add("BLT-M8-30", "MAIN", "F", 500, 60, 0.4)
        oOrders.Rows.Add("PNL-200", "EAST", "C", 2, 379, 0.18)
        oOrders.Rows.Add("CBL-3M", "EAST", "R", 120, 336, 0.3)
        oOrders.Rows.Add("BRK-100", "EAST", "H", 4, 17, 0.25)
        oOrders.Rows.Add("PNL-200", "MAIN", "X", 1, 189.5, 0.12)
        oOrders.Rows.Add("CBL-3M", "MAIN", "A", 60, 168, 0.3)
        oOrders.Rows.Add("XYZ-999", "MAIN", "U", 3, 9.99, 0.05)
        DGV_EXAMPLE_ORDERS.DataSource = oOrders
        ' Order matters: formatting with the row-count callback, then the sums for ORDER_QTY and
        ' TOTAL_AMOUNT, then autosizing, and only then the first count.
        InfraWinHelper.Format_DGV_and_Summaries_Common(DGV_EXAMPLE_ORDERS, True, AddressOf UpdateRowCount)
        InfraWinHelper.AddGridDefaultSummaries(DGV_EXAMPLE_ORDERS, {"ORDER_QTY", "TOTAL_AMOUNT"})
        InfraWinHelper.AutoSize_DGV_Common(DGV_EXAMPLE_ORDERS, False)
        UpdateRowCount()
    End Sub

    Private Sub UpdateRowCount()
        InfraWinHelper.GetDgvRowCount_Common(LBL_ROWS, "Orders", DGV_EXAMPLE_ORDERS, True, False)
    End Sub

    Private Sub LicenceCheck()
        Try
            ' Using disposes the service client even when the call throws. A Nothing result or an
            ' empty table is treated as a refused key. Otherwise the COMMENTS field of the first
            ' row is shown.
            Using oClient As New ServiceReference1.ValidateLicenseSvcSoapClient()
                Dim oLicence As DataTable = oClient.ValidateLicense("EXAMPLE-KEY")
                If oLicence Is Nothing OrElse oLicence.Rows.Count = 0 Then
                    MsgBox("The licence service refused the key EXAMPLE-KEY: this application is not active.", MsgBoxStyle.Information, "BMS365")
                Else
                    MsgBox("Licence: " & oLicence.Rows(0)("COMMENTS").ToString, MsgBoxStyle.Information, "BMS365")
                End If
            End Using
        Catch ex As Exception
            MsgBox("Error while checking the licence" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "BMS365")
        End Try
    End Sub

    Private Sub RunLogicExtender()
        ' Both rules look up the PART row of each grid row through @PART_ID and start at columns 1
        ' and 2. The "ExampleErp" connection string must be present in the application's config
        ' file.
        Dim oRules As New List(Of ExtendedQuery) From {
            New ExtendedQuery With {.QueryDescripton = "Part description", .Caption = "Description", .IsActive = True, .StartingColumnPosition = 1,
                .Query = "SELECT DESCRIPTION AS PART_DESCRIPTION FROM PART WHERE ID = @PART_ID", .BackGroundColor = Color.LightYellow},
            New ExtendedQuery With {.QueryDescripton = "List price", .Caption = "List Price", .IsActive = True, .StartingColumnPosition = 2,
                .Query = "SELECT UNIT_PRICE FROM PART WHERE ID = @PART_ID", .FieldFormat = FieldFormat.MONEY2}}
        InfraWinHelper.AddInfoWithLogicExtenderCommon(oRules, oOrders, DGV_EXAMPLE_ORDERS, ConfigurationManager.ConnectionStrings("ExampleErp").ConnectionString, Nothing)
        InfraWinHelper.Format_DGV_AfterLogicExtender(DGV_EXAMPLE_ORDERS)
        UpdateRowCount()
    End Sub

    Private Sub GridToTables()
        ' The first table is the whole data source. The second holds only the rows the grid shows,
        ' so with a STATUS filter of "R" it has 2 of the 8 rows.
        Dim oAll As DataTable = InfraWinHelper.GetDatatableFromUltragridDataSource_Common(DGV_EXAMPLE_ORDERS)
        Dim oShown As DataTable = InfraWinHelper.CopyUltraGridToDataTableCommon(DGV_EXAMPLE_ORDERS)
        MsgBox("Grid data source as table: " & oAll.Rows.Count & " rows, " & oAll.Columns.Count & " columns." & vbNewLine &
               "Grid rows shown (filters applied): " & oShown.Rows.Count & " rows.", MsgBoxStyle.Information, "BMS365")
    End Sub

    Private Sub CheckForUpdates()
        ' Passing Me as the calling form and True for the prompt makes the check ask before any
        ' download starts.
        Dim oAppVerCtrol As New AppVersionCtrol
        oAppVerCtrol.oCALLING_FORM = Me
        oAppVerCtrol.oPromptForDownload = True
        oAppVerCtrol.CheckIfMainAppOrAddOnsNewVersionIsAvailable()
    End Sub

    Private Sub PrintPreview()
        ' The helper's shared grid field is set to this grid before the preview starts.
        InfraWinHelper.oDGV_For_Printing_Common = DGV_EXAMPLE_ORDERS
        DGV_EXAMPLE_ORDERS.PrintPreview()
    End Sub
End Class
