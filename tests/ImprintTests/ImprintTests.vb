' Tests of Imprint (ObnoRo): one short test a job, run through the program's own classes as Module1 joins them,
' against the SQL Server stand-in holding the sample ERP database; plus the rules those jobs rest on.
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports JallaTro
Imports ObnoRo

''' <summary>
''' Shared helpers for the tests. The python SQL Server script is started once per run and the
''' licence script only on demand. FReports is opened in the state Module1.Main leaves, and its
''' private members are reached through reflection.
''' </summary>
Friend Module Imprint
    ''' <summary>
    ''' Db is created with --sample data. Db2 is created without it, so searches against Db2 return
    ''' no rows.
    ''' </summary>
    Public Const Db As String = "ERPDEMO"
    Public Const Db2 As String = "ERPEMPTY"
    ''' <summary>
    ''' Caches the server process and its name for the whole run. Only the first ErpServer call
    ''' starts anything.
    ''' </summary>
    Private oServer As Process
    Private oServerName As String

    ''' <summary>
    ''' Walks up from the test binaries' folder to the first ancestor that contains "stubs", then
    ''' joins the parts under it: ("sqlserver", "create_db.py") gives
    ''' &lt;ancestor&gt;\stubs\sqlserver\create_db.py. If no ancestor has "stubs", d becomes Nothing
    ''' and the loop throws.
    ''' </summary>
    Public Function Stub(ParamArray parts() As String) As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        Loop
        Return Path.Combine({d.FullName, "stubs"}.Concat(parts).ToArray())
    End Function

    ''' <summary>The SQL Server stand-in with the sample database, started once for the run.</summary>
    Public Function ErpServer() As String
        If oServer Is Nothing Then
            ' Both databases are written to one fixed temp folder.
            Dim oData = Path.Combine(Path.GetTempPath(), "ImprintTests-erp")
            For Each oArgs In {Db & " --sample", Db2}
                ' ReadToEnd waits until each create script closes its output, so both databases
                ' exist before the next script runs and before the server starts.
                Process.Start(New ProcessStartInfo("python3", $"""{Stub("sqlserver", "create_db.py")}"" ""{oData}"" {oArgs}") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd()
            Next
            ' Port 0 lets the system pick a free port. The listener is stopped at once so the
            ' server script can bind that port.
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Dim oPort = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            oServer = Process.Start(New ProcessStartInfo("python3", $"""{Stub("sqlserver", "tds_server.py")}"" --data ""{oData}"" --port {oPort} --password sysadm") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Both unload and process exit kill the server, so it ends with the test run.
            Dim kill As EventHandler = Sub(s, e) If Not oServer.HasExited Then oServer.Kill()
            AddHandler AppDomain.CurrentDomain.DomainUnload, kill
            AddHandler AppDomain.CurrentDomain.ProcessExit, kill
            ' Reading one line waits for the server's first output before the name is handed to
            ' any connection.
            oServer.StandardOutput.ReadLine()
            oServerName = "127.0.0.1," & oPort
        End If
        Return oServerName
    End Function

    ''' <summary>The licence stand-in on the port of the test's App.config, started unless one answers there already.</summary>
    Public Sub LicenceServer()
        ' Connects to port 8731 and disposes the client at once. A refused connection raises
        ' SocketException and gives False.
        Dim up As Func(Of Boolean) = Function()
                                         Try
                                             Using New TcpClient("127.0.0.1", 8731)
                                             End Using
                                             Return True
                                         Catch ex As SocketException
                                             Return False
                                         End Try
                                     End Function
        ' If a server already answers, whether from an earlier test or another run, it is reused
        ' and no process is started.
        If up() Then Exit Sub
        Dim p = Process.Start(New ProcessStartInfo("python3", $"""{Stub("licence", "licence_server.py")}"" --port 8731") With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) If Not p.HasExited Then p.Kill()
        ' WaitFor polls up, and the test fails if it returns False.
        Assert.True(MsgBoxCatcher.WaitFor(up))
    End Sub

    ''' <summary>Folders, connection, templates and licence outcome as Module1.Main leaves them; then the main window shown.</summary>
    Public Function OpenReports(validated As Boolean) As FReports
        ' Each call uses a fresh GUID-named folder, so tests never share templates or config
        ' files.
        TorsatraSharedData.InitializeFoldersAndConfigDb("Imprint", Path.Combine(Path.GetTempPath(), "ImprintTests", Guid.NewGuid.ToString("N")))
        TorsatraSharedData.SqlServerName = ErpServer()
        TorsatraSharedData.SqlDatabasesArray = {Db, Db2}
        TorsatraSharedData.SysadmPassword = "sysadm"
        ImprintSettings.BarcodeType = "QRBarcode"
        ' Resets the persisted settings that closing FReports writes, so an earlier test's
        ' template, copies or check boxes do not carry over.
        With Global.ObnoRo.My.MySettings.Default
            .ComboReportNamesText = ""
            .ChkAutoRefresh = False
            .LabelNumberOfCopies = 1
            .CheckShowCommandLineDetailsChecked = False
        End With
        ' Copies the templates the same way Main does. The private method is found by name, so
        ' renaming it makes GetMethod return Nothing and this line throw.
        GetType(Module1).GetMethod("CopyReportTemplatesToRdlFolder", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Module1.AppValidated = validated
        Dim f As New FReports
        f.Show()
        ' A filled template combo marks the window as loaded.
        MsgBoxCatcher.WaitFor(Function() f.ComboReportNames.Items.Count > 0)
        Return f
    End Function

    Public Sub CloseReports(f As FReports)
        ' The private socket server is stopped through reflection before the window closes.
        GetType(FReports).GetMethod("StopSocketServer", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
        f.Close()
    End Sub

    ''' <summary>Runs the steps on the opened main window with a message-box catcher (given onForm for other modal forms), then closes the window.</summary>
    Public Sub WithReports(validated As Boolean, steps As Action(Of FReports, MsgBoxCatcher), Optional onForm As Action(Of Form) = Nothing)
        ' The steps run inside Try/Finally, so the window closes even when an assertion fails, and
        ' only then is the catcher disposed.
        Using c As New MsgBoxCatcher(onForm)
            Dim f = OpenReports(validated)
            Try
                steps(f, c)
            Finally
                CloseReports(f)
            End Try
        End Using
    End Sub

    Public Function Rdl(name As String) As String
        ' Template paths are full paths in the rdl folder: "A" gives <RdlFilesFolder>\A.rdl. They
        ' are also the values of the combo items.
        Return Path.Combine(TorsatraSharedData.RdlFilesFolder, name & ".rdl")
    End Function

    Public Sub SelectTemplate(f As FReports, name As String)
        ' Setting Value to the full path switches templates exactly as a user selection does.
        f.ComboReportNames.Value = Rdl(name)
    End Sub

    Public Function Grid(f As FReports) As Infragistics.Win.UltraWinGrid.UltraGrid
        Return CType(GetType(FReports).GetProperty("DGV_IMPRINT_DOCS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Infragistics.Win.UltraWinGrid.UltraGrid)
    End Function

    Public Function Viewer(f As FReports) As Microsoft.Reporting.WinForms.ReportViewer
        Return CType(GetType(FReports).GetProperty("ReportViewer1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Microsoft.Reporting.WinForms.ReportViewer)
    End Function

    Public Function RowCount(f As FReports) As Integer
        ' Counts the rows that pass the grid's filters, without group-by rows, unlike Rows.Count.
        Return Grid(f).Rows.FilteredInNonGroupByRowCount
    End Function
End Module

Public Class ImprintJobs

    ''' <summary>
    ''' Runs Module1.Main from an empty working folder with no stored server or password. The
    ''' handler fills and saves the settings form once, records the main window's state, and closes
    ''' that window, which lets Main return.
    ''' </summary>
    <Fact> Public Sub FirstStartShowsSettingsSavesThemAndOpensTheMainWindow()
        Dim oWork = Path.Combine(Path.GetTempPath(), "ImprintTests", "start-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(oWork)
        Dim oOldDir = Environment.CurrentDirectory
        Environment.CurrentDirectory = oWork
        TorsatraSharedData.SqlServerName = Nothing
        ImprintSettings.SqlServerName = Nothing
        ImprintSettings.EncryptSysPwd = Nothing
        Module1.AppValidated = False
        LicenceServer()
        Dim oSettingsSeen As Boolean, oTemplates As Integer, oDatabase As String = Nothing, oListening As Boolean
        Try
            Using c As New MsgBoxCatcher(
                Sub(frm)
                    Dim s = TryCast(frm, FSettings)
                    ' oSettingsSeen makes sure the settings form is filled and saved only once,
                    ' however often the handler is called.
                    If s IsNot Nothing AndAlso s.Visible AndAlso Not oSettingsSeen Then
                        oSettingsSeen = True
                        s.TbServerName.Text = ErpServer()
                        s.TbDatabaseName.Text = Db
                        s.TbSysadmPassword.Text = "sysadm"
                        s.CmboBarcodeType.Text = "DataMatrix"
                        s.BtnSaveChanges.PerformClick()
                    End If
                    Dim r = TryCast(frm, FReports)
                    ' Waits until the main window is visible and has templates. Closing it is what
                    ' ends Main.
                    If r IsNot Nothing AndAlso r.ComboReportNames.Items.Count > 0 AndAlso r.Visible Then
                        oTemplates = r.ComboReportNames.Items.Count
                        oDatabase = r.CMBO_DATABASES.Text
                        oListening = CBool(GetType(FReports).GetField("IsSocketServerRunning", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(r))
                        CloseReports(r)
                    End If
                End Sub)
                Module1.Main()
                Assert.True(oSettingsSeen)
                ' The licence server refuses the key, so Main shows the "not active" message and
                ' AppValidated stays False.
                Assert.Contains("This application is not active.", c.AllText)
            End Using
            Dim oConfig = Path.Combine(TorsatraSharedData.ConfigFilesFolder, "ImprintConfig.json")
            Assert.True(File.Exists(oConfig))
            ' The saved config must not contain the password in plain text, while the in-memory
            ' value is restored.
            Assert.DoesNotContain("sysadm", File.ReadAllText(oConfig))
            Assert.Equal("sysadm", TorsatraSharedData.SysadmPassword)
            Assert.Equal(Db, oDatabase)
            ' Four templates are copied in: the two labels and the two trace reports used by the
            ' other tests.
            Assert.Equal(4, oTemplates)
            Assert.Equal(4, Directory.GetFiles(TorsatraSharedData.RdlFilesFolder, "*.rdl").Length)
            Assert.True(File.Exists(Path.Combine(TorsatraSharedData.ConfigFilesFolder, "AppIcon.ico")))
            Assert.True(oListening)
            Assert.False(Module1.AppValidated)
        Finally
            Environment.CurrentDirectory = oOldDir
        End Try
    End Sub

    ''' <summary>
    ''' Stores the password encrypted, then expects the form to show it decrypted. Three connection
    ''' tests follow, with good values, a wrong password and an empty server name, each giving its
    ''' own message in that order.
    ''' </summary>
    <Fact> Public Sub SettingsShowStoredValuesAndTestTheConnection()
        ImprintSettings.SqlServerName = ErpServer()
        ImprintSettings.SqlDatabaseName = Db
        ImprintSettings.EncryptSysPwd = EncryptXml.EncryptText("sysadm", "ENCRYPTION-KEY-PLACEHOLDER")
        ImprintSettings.BarcodeType = "QRBarcode"
        Using c As New MsgBoxCatcher, s As New FSettings
            s.Show()
            Assert.Equal("sysadm", s.TbSysadmPassword.Text)
            Assert.Equal("QRBarcode", s.CmboBarcodeType.Text)
            s.BtnTestConnectionToDb.PerformClick()
            s.TbSysadmPassword.Text = "wrong"
            s.BtnTestConnectionToDb.PerformClick()
            s.TbServerName.Text = ""
            s.BtnTestConnectionToDb.PerformClick()
            ' Passing AllText as the message prints every caught text when the count is wrong.
            Assert.True(c.Texts.Count = 3, c.AllText)
            Assert.Contains("Visual version: 9.0.8", c.Texts(0))
            Assert.Contains("Error while testing connection", c.Texts(1))
            Assert.Contains("The SQL Server Name missing", c.Texts(2))
        End Using
    End Sub

    ''' <summary>
    ''' Each entry reads "template|filter label|date filter?".
    ''' "Part_Trace_By_Transaction_Date|Transactions since|True" expects the date picker shown and
    ''' the text box hidden. The combo text is the file name with underscores turned into spaces.
    ''' </summary>
    <Fact> Public Sub TemplatesSwitchFilterLabelAndType()
        WithReports(True, Sub(f, c)
                              Assert.Equal("TORSATRA Imprint \ " & Db, f.Text)
                              For Each t In {"Part_Identification_Label|Part ID|False", "Location_Identification_Label|Location ID|False",
                                             "Part_Trace_By_Transaction_Date|Transactions since|True", "Part_Trace_By_Transaction_Id|Transaction ID|False"}
                                  Dim p = t.Split("|"c)
                                  SelectTemplate(f, p(0))
                                  Assert.Equal(p(0).Replace("_", " "), f.ComboReportNames.Text)
                                  Assert.Equal(p(1), f.LBL_FILTER.Text)
                                  Assert.Equal(CBool(p(2)), f.CalendarReportFilter.Visible)
                                  Assert.Equal(Not CBool(p(2)), f.TbReportFilter.Visible)
                              Next
                              ' Switching to Db2 keeps the last template selected and changes the
                              ' title. With no data, the search finds 0 rows and shows no message.
                              f.CMBO_DATABASES.Value = Db2
                              Assert.Equal("TORSATRA Imprint \ " & Db2, f.Text)
                              Assert.Equal("Part Trace By Transaction Id", f.ComboReportNames.Text)
                              Assert.Equal("Transaction ID", f.LBL_FILTER.Text)
                              f.BtnSearch.PerformClick()
                              Assert.Equal("Total rows: 0", f.Lbl_Tot_row_number_DGVs.Text)
                              Assert.Empty(c.Texts)
                          End Sub)
    End Sub

    <Fact> Public Sub RefreshIsBehindTheLicenceGate()
        ' With validated False, a search must show the not-activated message and leave the grid
        ' with no rows.
        WithReports(False, Sub(f, c)
                               SelectTemplate(f, "Part_Identification_Label")
                               f.BtnSearch.PerformClick()
                               Assert.Contains("has not being activated", c.AllText)
                               Assert.Equal(0, Grid(f).Rows.Count)
                           End Sub)
    End Sub

    <Fact> Public Sub RefreshListsDocumentsFormatted()
        ' The sample has four parts. Filtering on BRK-100 leaves 1. The date filter finds 4
        ' transactions, and transaction id 1003 finds 1.
        WithReports(True, Sub(f, c)
                              SelectTemplate(f, "Part_Identification_Label")
                              f.BtnSearch.PerformClick()
                              Assert.Equal(4, RowCount(f))
                              Assert.Equal("Total rows: 4", f.Lbl_Tot_row_number_DGVs.Text)
                              Dim cols = Grid(f).DisplayLayout.Bands(0).Columns
                              ' UNIQUE_ID comes first with an aqua background. The barcode data
                              ' column stays hidden until extra columns are shown.
                              Assert.Equal(0, cols("UNIQUE_ID").Header.VisiblePosition)
                              Assert.Equal(Color.Aqua, cols("UNIQUE_ID").CellAppearance.BackColor)
                              Assert.True(cols("DATA_FOR_GENERATING_BARCODE_IMAGE").Hidden)
                              f.CheckShowExtraColumns.Checked = True
                              Assert.False(cols("DATA_FOR_GENERATING_BARCODE_IMAGE").Hidden)
                              f.TbReportFilter.Value = "BRK-100"
                              f.BtnSearch.PerformClick()
                              Assert.Equal("Total rows: 1", f.Lbl_Tot_row_number_DGVs.Text)
                              SelectTemplate(f, "Part_Trace_By_Transaction_Date")
                              f.CalendarReportFilter.Value = New Date(2026, 2, 10)
                              f.BtnSearch.PerformClick()
                              Assert.Equal(4, RowCount(f))
                              SelectTemplate(f, "Part_Trace_By_Transaction_Id")
                              f.TbReportFilter.Value = "1003"
                              f.BtnSearch.PerformClick()
                              Assert.Equal(1, RowCount(f))
                              Assert.Empty(c.Texts)
                          End Sub)
    End Sub

    <Fact> Public Sub SelectingARowRendersItsLabelWithABarcode()
        ' Activating row 1 puts only that row into the viewer's "Labels" data source. The PNG in
        ' BARCODE_IMAGE must decode with ZXing back to the text it was made from.
        WithReports(True, Sub(f, c)
                              SelectTemplate(f, "Location_Identification_Label")
                              f.BtnSearch.PerformClick()
                              Grid(f).Rows(1).Activate()
                              Dim dt = CType(Viewer(f).LocalReport.DataSources(0).Value, DataTable)
                              Assert.Equal(1, dt.Rows.Count)
                              Assert.Equal(Grid(f).Rows(1).Cells("UNIQUE_ID").Value, dt.Rows(0)("UNIQUE_ID"))
                              Dim png = CType(dt.Rows(0)("BARCODE_IMAGE"), Byte())
                              Dim scanned = New ZXing.BarcodeReader().Decode(New Bitmap(New MemoryStream(png)))
                              Assert.Equal(CStr(dt.Rows(0)("DATA_FOR_GENERATING_BARCODE_IMAGE")), scanned.Text)
                              Assert.Equal("Labels", Viewer(f).LocalReport.DataSources(0).Name)
                              Assert.Empty(c.Texts)
                          End Sub)
    End Sub

    <Fact> Public Sub TemplateWithoutUniqueIdColumnGivesAMessage()
        WithReports(True, Sub(f, c)
                              ' Writes a copy of a label whose query no longer selects UNIQUE_ID.
                              ' Activating a row must then give the missing-field message.
                              File.WriteAllText(Rdl("No_Id_Label"), File.ReadAllText(Rdl("Location_Identification_Label")).Replace("SELECT L.ID AS UNIQUE_ID,", "SELECT"))
                              f.ComboReportNames.Items.Add(Rdl("No_Id_Label"), "No id label")
                              SelectTemplate(f, "No_Id_Label")
                              f.BtnSearch.PerformClick()
                              Grid(f).Rows(0).Activate()
                              Assert.Contains("does not have a field called 'UNIQUE_ID'", c.AllText)
                          End Sub)
    End Sub

    <Fact> Public Sub BadCopiesAndPageSettingsGiveMessages()
        ' "two" is not a number, so printing gives an error message. Reading page settings gives a
        ' second message that reports Landscape=True for this template.
        WithReports(True, Sub(f, c)
                              SelectTemplate(f, "Part_Trace_By_Transaction_Id")
                              f.TB_NUMBER_OF_COPIES.Text = "two"
                              f.Btn_Print.PerformClick()
                              f.BtnReadPageSettings.PerformClick()
                              Assert.Equal(2, c.Texts.Count)
                              Assert.Contains("Error while printing label", c.Texts(0))
                              Assert.Contains("Page Settings:", c.Texts(1))
                              Assert.Contains("Landscape=True", c.Texts(1))
                          End Sub)
    End Sub

    <Fact> Public Sub SocketCommandSwitchesTemplateFillsFilterAndLists()
        ' Sends "~report=<path>~id=SHIP" to port 23370, then checks that the window switched
        ' template, filled the filter with SHIP, found 1 row and parsed two arguments.
        WithReports(True, Sub(f, c)
                              SelectTemplate(f, "Part_Identification_Label")
                              Dim oThread As Integer
                              ' Records the thread on which the binding source changed, to compare
                              ' it with the test's own window thread.
                              AddHandler f.ParsedCommandLineBindingSource.DataSourceChanged, Sub() oThread = Threading.Thread.CurrentThread.ManagedThreadId
                              Using t As New TcpClient("localhost", 23370), w As New StreamWriter(t.GetStream())
                                  w.WriteLine("~report=" & Rdl("Location_Identification_Label") & "~id=SHIP")
                                  w.Flush()
                                  ' The program closes the connection once it has handled the line on its own thread.
                                  Dim oEnd = t.GetStream().ReadAsync(New Byte(0) {}, 0, 1)
                                  Assert.True(MsgBoxCatcher.WaitFor(Function() oEnd.IsCompleted, 20000))
                              End Using
                              Assert.Equal(1, RowCount(f))
                              ' Handled on the window's thread; the handled client leaves the server's list.
                              Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, oThread)
                              Assert.Empty(CType(GetType(FReports).GetField("SocketClients", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), List(Of TcpClient)))
                              f.CheckShowCommandLineDetails.Checked = True
                              Assert.True(f.DGV_CMD_LINE_ARGS.Visible)
                              Assert.Equal(2, f.DGV_CMD_LINE_ARGS.Rows.Count)
                              Assert.Equal(Rdl("Location_Identification_Label"), f.ComboReportNames.Value)
                              Assert.Equal("SHIP", f.TbReportFilter.Text)
                              Assert.Empty(c.Texts)
                          End Sub)
    End Sub

    <Fact> Public Sub FunctioningPrinciplesTextComesFromTheFormResources()
        ' Checks that the form's resource text mentions UNIQUE_ID and port 23370, and that the
        ' form has an icon.
        Using f As New FFuncPples
            Assert.Contains("UNIQUE_ID", f.UltraFormattedTextEditor1.Text)
            Assert.Contains("23370", f.UltraFormattedTextEditor1.Text)
            Assert.NotNull(f.Icon)
        End Using
    End Sub

    <Fact> Public Sub SettingsFromTheStatusBarAndTheBarcodeTypeFollows()
        ' Points the config file to a fresh temp path. The private status-bar handler is invoked
        ' through reflection, and onForm saves DataMatrix in the settings form it opens. The panel
        ' text and the JSON file must both show it.
        Module1.oCompletePathToConfigFile = Path.Combine(Path.GetTempPath(), "ImprintTests", Guid.NewGuid.ToString("N") & ".json")
        Dim saveDataMatrix As Action(Of Form) = Sub(frm)
                                                    Dim s = TryCast(frm, FSettings)
                                                    If s IsNot Nothing AndAlso s.Visible Then
                                                        s.CmboBarcodeType.Text = "DataMatrix"
                                                        s.BtnSaveChanges.PerformClick()
                                                    End If
                                                End Sub
        WithReports(True, Sub(f, c)
                              GetType(FReports).GetMethod("UltraStatusBar1_ButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f,
                                  {f.UltraStatusBar1, New Infragistics.Win.UltraWinStatusBar.PanelEventArgs(f.UltraStatusBar1.Panels("BtnSettings"))})
                              Assert.Equal("Barcode: DataMatrix", f.UltraStatusBar1.Panels("BarcodeType").Text)
                              Assert.Contains("""DataMatrix""", File.ReadAllText(Module1.oCompletePathToConfigFile))
                              Assert.Empty(c.Texts)
                          End Sub, saveDataMatrix)
    End Sub

    <Fact> Public Sub ClosingRemembersPrinterCopiesTemplateAndCheckBoxes()
        ' Uses OpenReports directly rather than WithReports, because the assertions read the
        ' settings after the window has closed.
        Using c As New MsgBoxCatcher
            Dim f = OpenReports(True)
            SelectTemplate(f, "Location_Identification_Label")
            f.TB_NUMBER_OF_COPIES.Text = "3"
            f.ChkAutoRefresh.Checked = True
            f.CheckShowCommandLineDetails.Checked = True
            CloseReports(f)
            With Global.ObnoRo.My.MySettings.Default
                Assert.Equal(3, .LabelNumberOfCopies)
                Assert.True(.ChkAutoRefresh)
                Assert.True(.CheckShowCommandLineDetailsChecked)
                Assert.Equal("Location Identification Label", .ComboReportNamesText)
            End With
        End Using
    End Sub
End Class

Public Class ImprintRules

    ''' <summary>
    ''' Deletes the PART_ID parameter from a copy of the template. The cut starts at its two-space
    ''' indent and runs 19 characters past the start of "&lt;/ReportParameter&gt;" (18 characters),
    ''' so one more character after the tag goes too. Selecting that copy must report that 2
    ''' parameters are required.
    ''' </summary>
    <Fact> Public Sub ATemplateNeedsExactlyTwoParameters()
        WithReports(True, Sub(f, c)
                              Dim x = File.ReadAllText(Rdl("Part_Identification_Label"))
                              Dim i = x.IndexOf("  <ReportParameter Name=""PART_ID""")
                              File.WriteAllText(Rdl("One_Param_Label"), x.Remove(i, x.IndexOf("</ReportParameter>", i) + 19 - i))
                              f.ComboReportNames.Items.Add(Rdl("One_Param_Label"), "One param label")
                              SelectTemplate(f, "One_Param_Label")
                              Assert.Contains("required number of parameters, which is 2", c.AllText)
                          End Sub)
    End Sub

    <Fact> Public Sub OnlyTemplatesInTheRdlFolderAreLoaded()
        WithReports(True, Sub(f, c)
                              ' IsInReportFolder must reject a sibling folder whose name only
                              ' begins with the rdl folder's name, and a path that leaves the
                              ' folder through "..".
                              Dim isIn = Function(p As String) CBool(GetType(FReports).GetMethod("IsInReportFolder", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {p}))
                              Dim oRdl = TorsatraSharedData.RdlFilesFolder
                              Assert.True(isIn(Rdl("Part_Identification_Label")))
                              Assert.False(isIn(oRdl & "2" & Path.DirectorySeparatorChar & "x.rdl"))
                              Assert.False(isIn(Path.Combine(oRdl, "..", "x.rdl")))

                              SelectTemplate(f, "Part_Identification_Label")
                              ' A template copied outside the folder is refused on selection: the
                              ' viewer keeps the earlier report and its "Part ID" filter label.
                              Dim oOutside = Path.Combine(Path.GetDirectoryName(oRdl), "Outside_Label.rdl")
                              File.Copy(Rdl("Part_Trace_By_Transaction_Date"), oOutside)
                              f.ComboReportNames.Items.Add(oOutside, "Outside label")
                              f.ComboReportNames.Value = oOutside
                              Assert.Equal(Rdl("Part_Identification_Label"), Viewer(f).LocalReport.ReportPath)
                              Assert.Equal("Part ID", f.LBL_FILTER.Text)
                          End Sub)
    End Sub

    <Fact> Public Sub SocketMessagesParseIntoNameValuePairs()
        ' "~" separates entries. A leading "-" or "/" is stripped from names and values are
        ' trimmed (" 2 " gives "2"). "empty=" and "noequals" yield no pair, leaving 3.
        Dim l = Module1.ParseCommandLineArgumentsMessageFromSocket("~report=C:\Rdl\A_Label.rdl~-id=BRK-100~/copies= 2 ~empty=~noequals")
        Assert.Equal({"report", "id", "copies"}, l.Select(Function(p) p.Name).ToArray())
        Assert.Equal({"C:\Rdl\A_Label.rdl", "BRK-100", "2"}, l.Select(Function(p) p.Value).ToArray())
    End Sub

    <Fact> Public Sub TheBarcodeColumnIsOptionalAndMayBeNull()
        ' Tries a template with the barcode column removed and one with it set to NULL. In neither
        ' case does the viewer's table get BARCODE_IMAGE, and no message appears.
        WithReports(True, Sub(f, c)
                              For Each oColumn In {"", " NULL AS DATA_FOR_GENERATING_BARCODE_IMAGE,"}
                                  ' The names come from the replacement's length: "Plain_Label0"
                                  ' and "Plain_Label43".
                                  Dim oName = "Plain_Label" & oColumn.Length
                                  File.WriteAllText(Rdl(oName), File.ReadAllText(Rdl("Part_Identification_Label")).Replace(" P.ID AS DATA_FOR_GENERATING_BARCODE_IMAGE,", oColumn))
                                  f.ComboReportNames.Items.Add(Rdl(oName), oName)
                                  SelectTemplate(f, oName)
                                  f.BtnSearch.PerformClick()
                                  Grid(f).Rows(0).Activate()
                                  Dim dt = CType(Viewer(f).LocalReport.DataSources(0).Value, DataTable)
                                  Assert.False(dt.Columns.Contains("BARCODE_IMAGE"))
                                  Assert.Empty(c.Texts)
                              Next
                          End Sub)
    End Sub
End Class
