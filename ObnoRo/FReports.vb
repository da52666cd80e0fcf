' A Windows form that lists documents from a SQL database and shows and prints them through a
' local RDL report template picked from a folder. The template's first CommandText query runs
' twice: first with the filter parameter set and UNIQUE_ID null to fill the grid, then with the
' activated row's UNIQUE_ID and the filter null to feed the report, with a generated barcode image
' optionally added. Choosing a database reruns Starting, which rebuilds the connection string and
' reloads the templates. The oAllControlsLoaded flag holds back this work until Shown. A localhost
' TCP listener reads one line per client on pool threads, then applies it on the form thread to
' select a report and an ID and refill the grid.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml
Imports JallaTro
Imports JallaTroUIVb
Imports Humanizer
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports Microsoft.Reporting.WinForms
Imports Syncfusion.Windows.Forms.Barcode

Public Class FReports
    ''' <summary>
    ''' Rebuilt by Starting for the selected database. It is used both by the grid query and by the
    ''' report query.
    ''' </summary>
    Private oCSTRING_SYSADM As String = ""
    ''' <summary>
    ''' Grid data table. It is Nothing until the first template loads. ChangeReport replaces it with
    ''' a new empty table, and PopulateDtForDGV_IMPRINT_DOCS fills it.
    ''' </summary>
    Private Property dt As DataTable
    ''' <summary>
    ''' Text of the loaded template's first CommandText element. One query serves both the grid and
    ''' the report, and which parameter is passed as null tells the two uses apart.
    ''' </summary>
    Private Property oQueryFromReport As String
    ''' <summary>
    ''' Load fills controls, and the combos can raise ValueChanged before Shown. Starting,
    ''' ChangeReport and the report combo handler do nothing until Shown sets this to True.
    ''' </summary>
    Private Property oAllControlsLoaded As Boolean = False
    Public Property oBARCODE_TYPE As String = "QRBarcode"
    Private Sub FReports_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Local mode: the report definition is read from disk and the data is supplied by this
            ' form through ReportDataSource.
            Me.ReportViewer1.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Local
            Me.ReportViewer1.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.FullPage
            Me.ReportViewer1.ShowContextMenu = True

            'Load installed printer names into 'combo printers'
            For indexInstalledPrinters As Integer = 0 To PrinterSettings.InstalledPrinters.Count - 1
                ' Items are the printer names themselves, so CMBO_PRINTERS.Text can later go
                ' straight into PrinterSettings.PrinterName when printing.
                Me.CMBO_PRINTERS.Items.Add(PrinterSettings.InstalledPrinters(indexInstalledPrinters))
            Next

            UltraStatusBar1.Panels(0).Text = "Ver: " & TorsatraSharedData.MainAppVersion.ToString
            DGV_CMD_LINE_ARGS.Visible = CheckShowCommandLineDetails.Checked
            ' Gives a date-typed filter parameter a value even if Enter is pressed without picking
            ' a date.
            CalendarReportFilter.Value = Date.Now()

        Catch ex As Exception
            MsgBox("Error while opening TORSATRA Imprint" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "TORSATRA365")
        End Try
    End Sub

    Private Sub FReports_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        CMBO_DATABASES.DataSource = TorsatraSharedData.SqlDatabasesArray
        ' Assumes the shared array has at least one entry. Any ValueChanged raised here runs
        ' Starting while the flag is still False, so it exits, and Starting is called explicitly
        ' below.
        CMBO_DATABASES.Text = TorsatraSharedData.SqlDatabasesArray(0).Trim

        ' Must be set before Starting, which otherwise returns at once.
        oAllControlsLoaded = True
        Call Starting()
        ' This is set before StartSocketServer. Socket requests are read on a pool thread and
        ' handed to this form's thread with Invoke.
        Control.CheckForIllegalCrossThreadCalls = False
        ' Started only after Starting, so incoming socket requests find a template list and a
        ' connection string already in place.
        Call StartSocketServer()
    End Sub

    Private Sub FReports_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Persists My.Settings, including ComboReportNamesText, which GetAllReportTemplates
        ' checks.
        My.Settings.Save()
    End Sub

    Private Sub CMBO_DATABASES_ValueChanged(sender As Object, e As EventArgs) Handles CMBO_DATABASES.ValueChanged
        ' A database change reruns the full setup: new connection string, cleared viewer and
        ' filter, and a reloaded template list.
        Starting()
    End Sub

    Private Sub ComboReportNames_ValueChanged(sender As Object, e As EventArgs) Handles ComboReportNames.ValueChanged
        Try
            If Not oAllControlsLoaded Then Exit Sub

            ' The item's data value is the full file path; the humanized name is only display
            ' text.
            Dim oCompletePathToReportFile As String = CStr(ComboReportNames.Value)
            ' Text that does not resolve to an existing file is ignored without a message.
            If Not File.Exists(oCompletePathToReportFile) Then Exit Sub
            Call ChangeReport(oCompletePathToReportFile)
        Catch ex As Exception
            MsgBox("Error while changing report template." & vbNewLine & ex.Message,
                    MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try
    End Sub

    Private Sub DGV_IMPRINT_DOCS_AfterRowActivate(sender As Object, e As EventArgs) Handles DGV_IMPRINT_DOCS.AfterRowActivate
        Try

            ' Group-by header rows carry no data cells to read.
            If DGV_IMPRINT_DOCS.ActiveRow.IsGroupByRow Then Exit Sub

            If Not DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns.Exists("UNIQUE_ID") Then
                MsgBox("The selected report does not have a field called 'UNIQUE_ID' which is a requirement. Please check the online help. ", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "TORSATRA365")
                Exit Sub
            End If

            ' The value is passed as it is, with no conversion, and becomes the UNIQUE_ID SQL
            ' parameter in RefreshReport.
            Dim oUNIQUE_ID = DGV_IMPRINT_DOCS.ActiveRow.Cells("UNIQUE_ID").Value
            Call RefreshReport(oUNIQUE_ID)

        Catch ex As Exception
            MsgBox("Error while selecting document to print " & vbNewLine & ex.Message,
                    MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try
    End Sub

    Private Sub DGV_IMPRINT_DOCS_AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs) Handles DGV_IMPRINT_DOCS.AfterRowFilterChanged
        ' Keeps the row-count label matched to the rows the current filter lets through.
        UpdateGridRowCountAction()
    End Sub

    Private Sub TbReportFilter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TbReportFilter.KeyPress
        ' Enter runs the grid query. Marking the key handled stops the editor from processing it
        ' further.
        If Asc(e.KeyChar) = Keys.Enter Then
            Call PopulateDtForDGV_IMPRINT_DOCS()
            e.Handled = True
        End If
    End Sub

    Private Sub CalendarReportFilter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CalendarReportFilter.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then
            Call PopulateDtForDGV_IMPRINT_DOCS()
            e.Handled = True
        End If
    End Sub

    Private Sub CheckShowExtraColumns_CheckedChanged(sender As Object, e As EventArgs) Handles CheckShowExtraColumns.CheckedChanged
        ' Reapplies column visibility with the new checkbox state.
        Call FixColumns()
    End Sub


    Private Sub CheckShowCommandLineDetails_CheckedChanged(sender As Object, e As EventArgs) Handles CheckShowCommandLineDetails.CheckedChanged
        DGV_CMD_LINE_ARGS.Visible = CheckShowCommandLineDetails.Checked
    End Sub

    Private Sub Starting()
        Try
            If Not oAllControlsLoaded Then Exit Sub

            Me.Text = "TORSATRA Imprint \ " & Me.CMBO_DATABASES.Text

            ' Built from the shared server name and the selected catalog. The 5-second connect
            ' timeout makes an unreachable server fail quickly instead of hanging the form.
            oCSTRING_SYSADM =
                "Data Source=" & TorsatraSharedData.SqlServerName & ";" &
                "Initial Catalog=" & Me.CMBO_DATABASES.Text & ";" &
                "Persist Security Info=True;" &
                "User ID=SYSADM;" &
                "Password=" & TorsatraSharedData.SysadmPassword & ";" &
                "Connect Timeout=5"

            ' The viewer and filter are cleared first so nothing from the previous database stays
            ' on screen if loading the templates fails.
            ReportViewer1.Clear()
            TbReportFilter.Clear()
            ' GetAllReportTemplates ends in ChangeReport, which may query the database, so the
            ' connection string has to be assigned before this call.
            Call GetAllReportTemplates()
            Call SetBarcodeType()

            ' The shared info object is refreshed with the new connection string before it is
            ' handed to the new oChiv instance.
            Dim oVisualInfoAllLayers As New VisualInfoAllApps With {
                .ConnectionStringSysadmSql = oCSTRING_SYSADM
            }
            oVisualInfoAllLayers.RefreshVisualInfo()

            oChiv = New Chiv(New MainAppInfo With {
                                      .AppName = TorsatraSharedData.MainAppName,
                                      .AppVersion = TorsatraSharedData.MainAppVersion.ToString,
                                      .VisualInfoAllApps = oVisualInfoAllLayers})
            oChiv.TE("Started Imprint")

        Catch ex As Exception

            ' The inner exception message is appended because connection failures often carry the
            ' useful detail there.
            Dim oErr As String = "...." & vbNewLine & ex.Message
            If ex.InnerException IsNot Nothing Then
                oErr &= ": " & ex.InnerException.Message
            End If

            TorsatraSharedData.LOG_TO_FILE(oErr)

            MsgBox(oErr,
                   MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "TORSATRA365")
            oChiv.TE(oErr)

        End Try
    End Sub

    Private Sub GetAllReportTemplates()
        Try
            Me.ComboReportNames.Items.Clear()

            ' Every file in the folder is listed, with no filter on extension or name.
            Dim di As New IO.DirectoryInfo(TorsatraSharedData.RdlFilesFolder)
            Dim aryFi As IO.FileInfo() = di.GetFiles()
            Dim fi As IO.FileInfo

            For Each fi In aryFi
                ' Display text is the file name without extension run through Humanizer, e.g.
                ' "shipping_label.rdl" shows as "Shipping label".
                ComboReportNames.Items.Add(fi.FullName, Path.GetFileNameWithoutExtension(fi.FullName).Humanize)

            Next

            ' With an empty folder the grid and viewer stay as Starting cleared them.
            If Me.ComboReportNames.Items.Count = 0 Then
                MsgBox("There are no valid report templates." & vbNewLine &
                       "A valid template must contain the word 'label' in the name.",
                       MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "TORSATRA365")
                Exit Sub
            End If

            ' The first template is forced only when no saved selection text exists. Otherwise the
            ' combo's current value is kept.
            If String.IsNullOrEmpty(My.Settings.ComboReportNamesText) Then
                ComboReportNames.SelectedIndex = 0
            End If
            ' A Nothing or stale value is harmless here, because ChangeReport returns early when
            ' the file does not exist.
            Call ChangeReport(CStr(ComboReportNames.Value))

        Catch ex As Exception
            MsgBox("Error while getting list of report templates " & vbNewLine & ex.Message,
        MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try
    End Sub

    Private Sub ChangeReport(oCompletePathToReportFile As String)
        Try
            If Not oAllControlsLoaded Then Exit Sub

            ' Everything is cleared before the path is checked, so a rejected path leaves no stale
            ' report or rows from the previous template.
            UltraStatusBar1.Panels("RptPath").Text = "Rpt: " & oCompletePathToReportFile
            ReportViewer1.Clear()
            TbReportFilter.Clear()
            If Not IsNothing(dt) Then
                dt.Clear()
                UpdateGridRowCountAction()
            End If

            If Not File.Exists(oCompletePathToReportFile) Then Exit Sub
            ' The combo value can also come from a socket message, so only existing files whose
            ' full path lies under RdlFilesFolder are loaded.
            If Not IsInReportFolder(oCompletePathToReportFile) Then Exit Sub

            Dim XmlDoc As XmlDocument = New XmlDocument()
            ' Without a resolver, DTDs and external entities referenced by the template are not
            ' fetched while it is parsed.
            XmlDoc.XmlResolver = Nothing
            XmlDoc.Load(oCompletePathToReportFile)

            Dim nodeList As XmlNodeList = XmlDoc.GetElementsByTagName("CommandText")
            ' Only the first dataset's query is used. A template with no CommandText throws here,
            ' and the Catch below reports it.
            oQueryFromReport = nodeList.Item(0).InnerText.ToString

            ReportViewer1.LocalReport.EnableHyperlinks = True
            ReportViewer1.LocalReport.ReportPath = oCompletePathToReportFile
            ' Page size and margins are taken from the newly loaded definition, not carried over
            ' from the previous report.
            ReportViewer1.ResetPageSettings()

            ' The design expects exactly two parameters: UNIQUE_ID, which selects one document,
            ' and one filter parameter for the grid.
            If ReportViewer1.LocalReport.GetParameters.Count <> 2 Then
                MsgBox("The selected report does not contain the required number of parameters, which is 2." & vbNewLine &
                       "Also, one parameter must be called 'UNIQUE_ID'." & vbNewLine &
                       "Please check the online help.", MsgBoxStyle.Information,
                       "TORSATRA365")
                Exit Sub
            End If

            ' Case-insensitive name match. For parameters UNIQUE_ID and ORDER_DATE (DateTime),
            ' this picks ORDER_DATE, whose prompt labels the filter and which shows the calendar
            ' in place of the textbox.
            Dim oParamWithoutDocHdrId As ReportParameterInfo = ReportViewer1.LocalReport.GetParameters.FirstOrDefault(Function(x) x.Name.ToLower <> "UNIQUE_ID".ToLower)
            LBL_FILTER.Text = oParamWithoutDocHdrId.Prompt
            ' Other data types, such as Boolean, leave both filter controls as they were.
            Select Case oParamWithoutDocHdrId.DataType
                Case (ParameterDataType.DateTime)
                    TbReportFilter.Visible = False
                    CalendarReportFilter.Visible = True
                    CalendarReportFilter.Location = TbReportFilter.Location

                Case ParameterDataType.String, ParameterDataType.Float, ParameterDataType.Integer
                    TbReportFilter.Visible = True
                    CalendarReportFilter.Visible = False
                    If oParamWithoutDocHdrId.Values.Count > 0 Then
                        ' Pre-fills the filter with the parameter's first default value from the
                        ' template.
                        TbReportFilter.Value = oParamWithoutDocHdrId.Values.FirstOrDefault
                    End If
            End Select

            ' A fresh table keeps columns from the previous template's query out of the next fill.
            dt = New DataTable()
            If ChkAutoRefresh.Checked Then
                Call PopulateDtForDGV_IMPRINT_DOCS()
            End If

        Catch ex As Exception
            MsgBox("Error while changing report " & vbNewLine & ex.Message,
                    MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try
    End Sub

    Private Function IsInReportFolder(oPath As String) As Boolean
        Dim oBase As String = TorsatraSharedData.RdlFilesFolder
        ' An empty base folder falls back to the current directory.
        If String.IsNullOrEmpty(oBase) Then oBase = "."
        ' Exactly one trailing separator is kept, so a base of "C:\Rdl" does not match
        ' "C:\RdlOther\x.rdl".
        Dim oFullBase As String = Path.GetFullPath(oBase).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' GetFullPath resolves relative paths and ".." segments before the prefix test. The
        ' ordinal ignore-case comparison suits Windows paths.
        Dim oFullPath As String = Path.GetFullPath(oPath)
        Return oFullPath.StartsWith(oFullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub PopulateDtForDGV_IMPRINT_DOCS()
        Try
            ' The query is not run when AppValidated is False.
            If Not AppValidated Then
                MsgBox("This application has not being activated yet.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "TORSATRA365")
                Exit Sub
            End If

            Dim oReportFilter As Object
            ' Whichever filter control ChangeReport made visible supplies the value.
            If TbReportFilter.Visible Then
                oReportFilter = TbReportFilter.Value
            Else
                oReportFilter = CalendarReportFilter.Value
            End If

            Dim command As New SqlCommand
            Dim param As SqlParameter

            command.CommandText = oQueryFromReport
            For Each rptPrm As ReportParameterInfo In ReportViewer1.LocalReport.GetParameters
                param = New SqlParameter
                param.ParameterName = rptPrm.Name

                ' UNIQUE_ID goes in as DBNull and the other parameter carries the filter, so the
                ' template query must return the full list when UNIQUE_ID is null. Each parameter
                ' keeps the report's own name.
                If rptPrm.Name.ToLower = "UNIQUE_ID".ToLower Then
                    command.Parameters.AddWithValue(rptPrm.Name, System.DBNull.Value)
                Else
                    command.Parameters.AddWithValue(rptPrm.Name, If(oReportFilter Is Nothing, System.DBNull.Value, oReportFilter))
                End If

            Next

            ' Fills the same dt instance that the grid binds to next.
            Call SqlScriptsExecutor.GenericTableFillerSql(dt, command, oCSTRING_SYSADM, True)
            DGV_IMPRINT_DOCS.DataSource = dt
            Call InfraWinHelper.Format_DGV_and_Summaries_Common(Me.DGV_IMPRINT_DOCS, True, AddressOf UpdateGridRowCountAction)
            ' Runs after formatting so the hidden state and UNIQUE_ID's position apply to the
            ' newly bound columns.
            FixColumns()
            UpdateGridRowCountAction()


        Catch ex As Exception
            MsgBox("Error while gathering data " & vbNewLine & ex.Message,
                   MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try
    End Sub

    ''' <summary>
    ''' The inverse of PopulateDtForDGV_IMPRINT_DOCS: UNIQUE_ID receives the selected row's value
    ''' and the filter parameter is DBNull, so the query returns the rows for one document.
    ''' </summary>
    Private Sub RefreshReport(oReportFilter As Object)
        Try
            Dim oData As String = ""
            ' Barcode data is read from the grid's active row, not from the report query's result.
            ' The column is optional.
            If DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns.Exists("DATA_FOR_GENERATING_BARCODE_IMAGE") Then
                oData = DGV_IMPRINT_DOCS.ActiveRow.Cells("DATA_FOR_GENERATING_BARCODE_IMAGE").Value.ToString
            End If

            Dim conn As New SqlConnection
            conn.ConnectionString = oCSTRING_SYSADM

            Dim command As New SqlCommand(oQueryFromReport, conn)
            For Each rptPrm As ReportParameterInfo In ReportViewer1.LocalReport.GetParameters
                If rptPrm.Name.ToLower = "UNIQUE_ID".ToLower Then
                    command.Parameters.AddWithValue(rptPrm.Name, oReportFilter)
                Else
                    command.Parameters.AddWithValue(rptPrm.Name, System.DBNull.Value)
                End If

            Next

            ' CommandTimeout is in seconds.
            command.CommandTimeout = 3000000
            Dim da As SqlDataAdapter = New SqlDataAdapter()
            da.SelectCommand = command
            Dim ds As DataSet = New DataSet("Result")
            ' Fill opens and closes the connection itself, because the connection was closed when
            ' Fill started.
            da.Fill(ds)
            da.Dispose()
            command.Dispose()
            conn.Close()

            If Not String.IsNullOrWhiteSpace(oData) Then
                SfBarcode1.Text = oData
                Dim image1 As Image = SfBarcode1.ToImage()
                Dim io As MemoryStream = New System.IO.MemoryStream()
                image1.Save(io, System.Drawing.Imaging.ImageFormat.Png)
                image1.Dispose()

                ' Add a column to the table
                If ds.Tables(0).Columns.Contains("BARCODE_IMAGE") Then
                    ds.Tables(0).Columns.Remove("BARCODE_IMAGE")
                End If
                Dim imageColumn As New DataColumn
                imageColumn.ColumnName = "BARCODE_IMAGE"
                imageColumn.DataType = System.Type.GetType("System.Byte[]")
                ds.Tables(0).Columns.Add(imageColumn)

                ' Insert the picture into the table.
                ds.Tables(0).AsEnumerable().ElementAtOrDefault(0).Item("BARCODE_IMAGE") = io.ToArray()

            End If

            Dim datasource As New ReportDataSource()
            ' Binds to the template's first data source name only, matching the use of only the
            ' first CommandText.
            datasource.Name = ReportViewer1.LocalReport.GetDataSourceNames()(0)
            ReportViewer1.LocalReport.DataSources.Clear()
            datasource.Value = ds.Tables(0)
            ReportViewer1.LocalReport.DataSources.Add(datasource)
            ReportViewer1.RefreshReport()

            ' Print layout shows the pages as they will be printed.
            ReportViewer1.SetDisplayMode(DisplayMode.PrintLayout)


        Catch ex As Exception
            MsgBox("There was an error while creating the report." & vbNewLine & ex.Message, MsgBoxStyle.Critical, "TORSATRA365")
        End Try
    End Sub

    Private Sub UpdateGridRowCountAction()
        ' The count excludes group-by header rows and rows hidden by the grid filter.
        Lbl_Tot_row_number_DGVs.Text = "Total rows: " & DGV_IMPRINT_DOCS.Rows.FilteredInNonGroupByRowCount
        Call InfraWinHelper.AutoSize_DGV_Common(Me.DGV_IMPRINT_DOCS, True)

    End Sub

    ''' <summary>
    ''' The barcode helper columns are shown only when the checkbox is ticked. UNIQUE_ID, which row
    ''' activation depends on, is moved to the first position and highlighted.
    ''' </summary>
    Private Sub FixColumns()
        If DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns.Exists("BARCODE_IMAGE") Then
            DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns("BARCODE_IMAGE").Hidden = Not CheckShowExtraColumns.Checked
        End If
        If DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns.Exists("DATA_FOR_GENERATING_BARCODE_IMAGE") Then
            DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns("DATA_FOR_GENERATING_BARCODE_IMAGE").Hidden = Not CheckShowExtraColumns.Checked
        End If

        If DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns.Exists("UNIQUE_ID") Then
            DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns("UNIQUE_ID").Header.VisiblePosition = 0
            DGV_IMPRINT_DOCS.DisplayLayout.Bands(0).Columns("UNIQUE_ID").CellAppearance.BackColor = Color.Aqua

        End If
    End Sub


    Private Sub SetBarcodeType()
        Try
            ' With no barcode type set, the current symbology is kept.
            If IsNothing(ImprintSettings.BarcodeType) Then Exit Sub
            ' Only DataMatrix gets its own settings object. Other types keep whatever
            ' SymbologySettings were assigned earlier.
            If ImprintSettings.BarcodeType.ToString = "DataMatrix" Then
                Dim datamatrix As DataMatrixSetting = New DataMatrixSetting()
                datamatrix.XDimension = 8
                datamatrix.Encoding = DataMatrixEncoding.ASCII
                datamatrix.Size = DataMatrixSize.Auto
                SfBarcode1.SymbologySettings = datamatrix

            End If
            Dim oSymbology As BarcodeSymbolType
            ' Enum.Parse is case-sensitive here. A name that is not a BarcodeSymbolType member
            ' throws, and the status panel is then left unchanged.
            oSymbology = CType([Enum].Parse(GetType(BarcodeSymbolType), ImprintSettings.BarcodeType), BarcodeSymbolType)
            SfBarcode1.Symbology = oSymbology
            UltraStatusBar1.Panels("BarcodeType").Text = "Barcode: " & ImprintSettings.BarcodeType
        Catch ex As Exception
            MsgBox("Error while setting barcode  " & vbNewLine & ex.Message,
                        MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try

    End Sub


    Private Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Call PopulateDtForDGV_IMPRINT_DOCS()
    End Sub

    Private Sub Btn_Print_Click(sender As Object, e As EventArgs) Handles Btn_Print.Click
        Try
            Dim settings As System.Drawing.Printing.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
            ' The text is converted to the Short Copies property. Non-numeric or out-of-range text
            ' throws and is reported by the Catch.
            settings.Copies = Me.TB_NUMBER_OF_COPIES.Text
            settings.PrinterName = Me.CMBO_PRINTERS.Text
            ' The dialog opens with the chosen printer and copy count already selected.
            Me.ReportViewer1.PrintDialog(settings)
        Catch ex As Exception
            MsgBox("Error while printing label " & vbNewLine & ex.Message,
                        MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try

    End Sub

    Private Sub LblClose_Click(sender As Object, e As EventArgs) Handles LblClose.Click
        Me.Close()
    End Sub

    Private Sub BtnReadPageSettings_Click(sender As Object, e As EventArgs) Handles BtnReadPageSettings.Click
        ' Resetting first shows the template's own page settings, not changes made in an earlier
        ' print dialog.
        ReportViewer1.ResetPageSettings()
        Dim ops As System.Drawing.Printing.PageSettings = ReportViewer1.GetPageSettings()
        ' PageSettings.ToString gives one bracketed, comma-separated line, which is split here
        ' into one setting per line.
        MsgBox("Page Settings:" & vbNewLine & ops.ToString.Replace(", ", vbNewLine).Replace("[", "").Replace("]", ""), MsgBoxStyle.Information, "TORSATRA365")
    End Sub

    Private Sub LinkLabelHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelHelp.LinkClicked
        FFuncPples.ShowDialog()
    End Sub

    Private Sub BtnSettings_Click(sender As Object, e As EventArgs) Handles BtnSettings.Click
        Dim oSettings As New FSettings
        oSettings.ShowDialog()
        ' Reapplied after the dialog closes so a changed ImprintSettings.BarcodeType takes effect
        ' for the next barcode.
        Call SetBarcodeType()

    End Sub

    Private Sub BtnCheckForUpdates_Click(sender As Object, e As EventArgs) Handles BtnCheckForUpdates.Click
        Dim oAppVerCtrol As AppVersionCtrol = New AppVersionCtrol
        oAppVerCtrol.oCALLING_FORM = Me
        oAppVerCtrol.oPromptForDownload = True
        oAppVerCtrol.CheckIfMainAppOrAddOnsNewVersionIsAvailable()
    End Sub


    Private Sub UltraStatusBar1_ButtonClick(sender As Object, e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles UltraStatusBar1.ButtonClick
        ' These panel keys run the same actions as BtnSettings and BtnCheckForUpdates.
        Select Case e.Panel.Key
            Case "BtnSettings"
                Dim oSettings As New FSettings
                oSettings.ShowDialog()
                Call SetBarcodeType()

            Case "BtnCheckForUpdates"
                Dim oAppVerCtrol As AppVersionCtrol = New AppVersionCtrol
                oAppVerCtrol.oCALLING_FORM = Me
                oAppVerCtrol.oPromptForDownload = True
                oAppVerCtrol.CheckIfMainAppOrAddOnsNewVersionIsAvailable()

        End Select
    End Sub

    '===============================================
    '===============================================
    '=========SOCKET SERVER CAPABILITIES============
    ' 
    ' Some 3rd party app must send a command line to this socket
    '===============================================
    '===============================================
    Dim IsSocketServerRunning As Boolean = False
    ''' <summary>
    ''' The flag is also raised during StopSocketServer, so a client accepted then does not queue a
    ''' new accept loop.
    ''' </summary>
    Dim IsSocketServerTryingToStart As Boolean = False ' To avoid entering the function if a previous click is not done loading
    Dim Server As TcpListener
    ''' <summary>
    ''' Shared by pool threads and SendToSocketClients. Every access shown takes SyncLock on the
    ''' list itself.
    ''' </summary>
    Dim SocketClients As New List(Of TcpClient)

    Private Sub StartSocketServer()
        If Not IsSocketServerRunning Then
            ' Uses the Long form of the first address that localhost resolves to. The listener
            ' therefore accepts only local connections.
            Dim localhostAddressNumber As Long = Dns.Resolve("localhost").AddressList(0).Address
            Dim localhostAddress As New IPAddress(localhostAddressNumber)
            IsSocketServerTryingToStart = True
            Try

                ' If the port is already taken, Start throws, the Catch leaves
                ' IsSocketServerRunning False, and no socket requests are served.
                Server = New TcpListener(localhostAddress, 23370)
                Server.Start()
                IsSocketServerRunning = True
                ' One work item waits for a client. Each accepted client queues the next one, so
                ' there is always one pending accept.
                ThreadPool.QueueUserWorkItem(AddressOf HandleSocketClient)

            Catch ex As Exception
                IsSocketServerRunning = False
            End Try
            IsSocketServerTryingToStart = False
        End If
    End Sub

    Private Sub StopSocketServer()
        If IsSocketServerRunning Then
            IsSocketServerTryingToStart = True
            Try
                SyncLock SocketClients
                    For Each Client In SocketClients
                        Client.Close()
                    Next
                End SyncLock
                ' Stopping the listener makes a pending AcceptTcpClient throw, which ends the
                ' waiting work item through its outer Catch, where oClient is still Nothing.
                Server.Stop()
                IsSocketServerRunning = False
            Catch ex As Exception
                ' A client that fails to close does not keep the listener running.
                Server.Stop()
                IsSocketServerRunning = False
            End Try
            IsSocketServerTryingToStart = False
        End If
    End Sub

    Private Sub HandleSocketClient(state As Object)
        Dim oClient As TcpClient = Nothing
        Try
            Using Client = Server.AcceptTcpClient()
                ' The next accept is queued before reading, so a slow client does not hold up
                ' later ones.
                If Not IsSocketServerTryingToStart Then ThreadPool.QueueUserWorkItem(AddressOf HandleSocketClient)
                SyncLock SocketClients
                    SocketClients.Add(Client)
                End SyncLock
                oClient = Client

                ' The reader is not disposed, because disposing it would also close the client's
                ' network stream.
                Dim Sr As New StreamReader(Client.GetStream())
                Try
                    If Sr.BaseStream.CanRead Then
                        ' ReadLine blocks until a newline arrives or the stream ends. At end of
                        ' stream it returns Nothing.
                        Dim strg As String = Sr.ReadLine() ' Read one line, waiting for the input from the network stream
                        ' Rechecked after the blocking read, because the client may have
                        ' disconnected while the read was waiting.
                        If Client.Client.Connected AndAlso Client.Connected AndAlso Client.GetStream.CanRead Then

                            'Parse strg.
                            Dim oParsedCommandLineArgs As List(Of ParsedCommandLine) = ParseCommandLineArgumentsMessageFromSocket(strg)
                            ' This runs on a thread-pool thread. The binding and the controls are
                            ' changed on the form's thread, which Invoke waits for.
                            Me.Invoke(Sub()
                                          ParsedCommandLineBindingSource.DataSource = oParsedCommandLineArgs
                                          Call RefreshReportFromCommandLine(oParsedCommandLineArgs)
                                      End Sub)
                            ' Exit Sub leaves the Using block, which disposes the client. It skips
                            ' the SocketClients removal below the block, so the client is removed here.
                            SyncLock SocketClients
                                SocketClients.Remove(Client)
                            End SyncLock
                            Exit Sub

                        End If
                    End If
                Catch ex As Exception
                    ' The client disconnect
                    SyncLock SocketClients
                        ' Contains guards against the list entry having been removed already by
                        ' another path.
                        If SocketClients.Contains(Client) Then
                            SocketClients.Remove(Client)
                            Client.Close()
                        End If
                    End SyncLock
                End Try
            End Using
            ' Reached when the line was not handled, because the stream was unreadable or the
            ' client had gone. It drops the client from the shared list.
            SyncLock SocketClients
                If SocketClients.Contains(oClient) Then
                    SocketClients.Remove(oClient)
                    oClient.Close()
                End If
            End SyncLock
        Catch ex As Exception
            ' The client disconnected here
            SyncLock SocketClients
                If SocketClients.Contains(oClient) Then
                    SocketClients.Remove(oClient)
                    oClient.Close()
                End If
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Names are matched case-insensitively as substrings. A name such as "REPORT_ID" contains both
    ''' keys, so its value goes to both controls. Setting the report combo runs ChangeReport, which
    ''' clears the filter, so an ID that comes before a REPORT entry is lost. The ID always goes
    ''' into the textbox, even when the calendar is the visible filter. The grid query then runs
    ''' once.
    ''' </summary>
    Private Sub RefreshReportFromCommandLine(olistOfParsedCommandLines As List(Of ParsedCommandLine))
        Try
            For Each oParsedCommandLine In olistOfParsedCommandLines
                If oParsedCommandLine.Name.ToUpper.Contains("REPORT") Then
                    ComboReportNames.Value = oParsedCommandLine.Value
                End If
                If oParsedCommandLine.Name.ToUpper.Contains("ID") Then
                    TbReportFilter.Value = oParsedCommandLine.Value
                End If
            Next
            PopulateDtForDGV_IMPRINT_DOCS()
        Catch ex As Exception
            MsgBox("Error while refreshing report from command line " & vbNewLine & ex.Message,
            MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "TORSATRA365")
        End Try

    End Sub

    Public Function SendToSocketClients(Data As String) As Object
        ' The client count is read before taking the lock. With no server or no clients, nothing
        ' is written.
        If IsSocketServerRunning AndAlso SocketClients.Count > 0 Then
            Try
                SyncLock SocketClients
                    For Each Client As TcpClient In SocketClients
                        ' Writers are not disposed, so each client's stream stays open for later
                        ' messages. The first failed write ends the loop and returns False.
                        Dim Sw As New StreamWriter(Client.GetStream())
                        Sw.WriteLine(Data)
                        Sw.Flush()
                    Next
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End If
        ' The result is True unless a send failed, also when there was no client to send to.
        Return True
    End Function
End Class
