<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FReports
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim DateButton1 As Infragistics.Win.UltraWinSchedule.CalendarCombo.DateButton = New Infragistics.Win.UltraWinSchedule.CalendarCombo.DateButton()
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Automatically refreshes the list of documents as soon as a label template is selected. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Since there are no filters, this may delay the initial load for a f" &
        "ew moments.", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("ParsedCommandLine", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Value")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("TimeReceived")
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FReports))
        Me.BtnSettings = New Infragistics.Win.Misc.UltraButton()
        Me.TbReportFilter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ReportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.LBL_FILTER = New System.Windows.Forms.Label()
        Me.BtnSearch = New Infragistics.Win.Misc.UltraButton()
        Me.Btn_Print = New Infragistics.Win.Misc.UltraButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TB_NUMBER_OF_COPIES = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Lbl_Tot_row_number_DGVs = New System.Windows.Forms.Label()
        Me.DGV_IMPRINT_DOCS = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.PanelDocuments = New Infragistics.Win.Misc.UltraPanel()
        Me.PanelLabels = New Infragistics.Win.Misc.UltraPanel()
        Me.CheckShowCommandLineDetails = New System.Windows.Forms.CheckBox()
        Me.CheckShowExtraColumns = New System.Windows.Forms.CheckBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PanelMenu = New Infragistics.Win.Misc.UltraPanel()
        Me.CalendarReportFilter = New Infragistics.Win.UltraWinSchedule.UltraCalendarCombo()
        Me.BtnCheckForUpdates = New Infragistics.Win.Misc.UltraButton()
        Me.LinkLabelHelp = New System.Windows.Forms.LinkLabel()
        Me.ChkAutoRefresh = New System.Windows.Forms.CheckBox()
        Me.ComboReportNames = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LabelTitulo = New System.Windows.Forms.Label()
        Me.CMBO_DATABASES = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.InboxControlStyler1 = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.LblClose = New System.Windows.Forms.Label()
        Me.BtnReadPageSettings = New Infragistics.Win.Misc.UltraButton()
        Me.SfBarcode1 = New Syncfusion.Windows.Forms.Barcode.SfBarcode()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.DGV_CMD_LINE_ARGS = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.PanelReportViewer = New Infragistics.Win.Misc.UltraPanel()
        Me.CMBO_PRINTERS = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.UltraStatusBar1 = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.UltraSplitter1 = New Infragistics.Win.Misc.UltraSplitter()
        Me.ParsedCommandLineBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.TbReportFilter,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TB_NUMBER_OF_COPIES,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.DGV_IMPRINT_DOCS,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelDocuments.ClientArea.SuspendLayout
        Me.PanelDocuments.SuspendLayout
        Me.PanelLabels.ClientArea.SuspendLayout
        Me.PanelLabels.SuspendLayout
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelMenu.ClientArea.SuspendLayout
        Me.PanelMenu.SuspendLayout
        CType(Me.CalendarReportFilter,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ComboReportNames,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.CMBO_DATABASES,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.InboxControlStyler1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.DGV_CMD_LINE_ARGS,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelReportViewer.ClientArea.SuspendLayout
        Me.PanelReportViewer.SuspendLayout
        CType(Me.CMBO_PRINTERS,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.UltraStatusBar1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ParsedCommandLineBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'BtnSettings
        '
        Me.BtnSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.BtnSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.BtnSettings.Location = New System.Drawing.Point(943, 43)
        Me.BtnSettings.Name = "BtnSettings"
        Me.BtnSettings.Size = New System.Drawing.Size(53, 25)
        Me.BtnSettings.TabIndex = 154
        Me.BtnSettings.Text = "Settings"
        Me.BtnSettings.Visible = false
        '
        'TbReportFilter
        '
        Appearance1.FontData.BoldAsString = "True"
        Appearance1.FontData.SizeInPoints = 11!
        Appearance1.TextHAlignAsString = "Center"
        Appearance1.TextVAlignAsString = "Middle"
        Me.TbReportFilter.Appearance = Appearance1
        Me.TbReportFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 10!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.TbReportFilter.Location = New System.Drawing.Point(220, 44)
        Me.TbReportFilter.Name = "TbReportFilter"
        Me.TbReportFilter.Size = New System.Drawing.Size(254, 26)
        Me.TbReportFilter.TabIndex = 6
        '
        'ReportViewer1
        '
        Me.ReportViewer1.Location = New System.Drawing.Point(154, 24)
        Me.ReportViewer1.Name = "ReportViewer1"
        Me.ReportViewer1.ServerReport.BearerToken = Nothing
        Me.ReportViewer1.ShowBackButton = false
        Me.ReportViewer1.ShowContextMenu = false
        Me.ReportViewer1.ShowCredentialPrompts = false
        Me.ReportViewer1.ShowDocumentMapButton = false
        Me.ReportViewer1.ShowFindControls = false
        Me.ReportViewer1.ShowPageNavigationControls = false
        Me.ReportViewer1.ShowParameterPrompts = false
        Me.ReportViewer1.ShowPromptAreaButton = false
        Me.ReportViewer1.ShowRefreshButton = false
        Me.ReportViewer1.ShowStopButton = false
        Me.ReportViewer1.ShowZoomControl = false
        Me.ReportViewer1.Size = New System.Drawing.Size(351, 251)
        Me.ReportViewer1.TabIndex = 3
        Me.ReportViewer1.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.PageWidth
        '
        'LBL_FILTER
        '
        Me.LBL_FILTER.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LBL_FILTER.ForeColor = System.Drawing.Color.DarkBlue
        Me.LBL_FILTER.Location = New System.Drawing.Point(12, 48)
        Me.LBL_FILTER.Name = "LBL_FILTER"
        Me.LBL_FILTER.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LBL_FILTER.Size = New System.Drawing.Size(202, 19)
        Me.InboxControlStyler1.SetStyleSettings(Me.LBL_FILTER, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LBL_FILTER.TabIndex = 4
        Me.LBL_FILTER.Text = "Filter"
        Me.LBL_FILTER.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnSearch
        '
        Me.BtnSearch.Location = New System.Drawing.Point(480, 44)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.Size = New System.Drawing.Size(70, 26)
        Me.BtnSearch.TabIndex = 5
        Me.BtnSearch.Text = "Refresh"
        '
        'Btn_Print
        '
        Me.Btn_Print.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.830189!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Btn_Print.Location = New System.Drawing.Point(577, 89)
        Me.Btn_Print.Name = "Btn_Print"
        Me.Btn_Print.Size = New System.Drawing.Size(164, 53)
        Me.Btn_Print.TabIndex = 10
        Me.Btn_Print.Text = "Print"
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(531, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Printer:"
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(522, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label2, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Copies#:"
        '
        'TB_NUMBER_OF_COPIES
        '
        Appearance2.TextHAlignAsString = "Center"
        Me.TB_NUMBER_OF_COPIES.Appearance = Appearance2
        Me.TB_NUMBER_OF_COPIES.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "LabelNumberOfCopies", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TB_NUMBER_OF_COPIES.Location = New System.Drawing.Point(577, 62)
        Me.TB_NUMBER_OF_COPIES.Name = "TB_NUMBER_OF_COPIES"
        Me.TB_NUMBER_OF_COPIES.Size = New System.Drawing.Size(47, 21)
        Me.TB_NUMBER_OF_COPIES.TabIndex = 14
        Me.TB_NUMBER_OF_COPIES.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label3.Location = New System.Drawing.Point(352, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(236, 15)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label3, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Select a row to print the desired document"
        '
        'Lbl_Tot_row_number_DGVs
        '
        Me.Lbl_Tot_row_number_DGVs.AutoSize = true
        Me.Lbl_Tot_row_number_DGVs.Location = New System.Drawing.Point(8, 8)
        Me.Lbl_Tot_row_number_DGVs.Name = "Lbl_Tot_row_number_DGVs"
        Me.Lbl_Tot_row_number_DGVs.Size = New System.Drawing.Size(64, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Lbl_Tot_row_number_DGVs, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Lbl_Tot_row_number_DGVs.TabIndex = 126
        Me.Lbl_Tot_row_number_DGVs.Text = "Total Rows:"
        '
        'DGV_IMPRINT_DOCS
        '
        Appearance10.BackColor = System.Drawing.Color.Orange
        Appearance10.BackColor2 = System.Drawing.Color.Orange
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.ActiveRowAppearance = Appearance10
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Appearance11.TextHAlignAsString = "Center"
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.HeaderAppearance = Appearance11
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance12.BackColor = System.Drawing.Color.Orange
        Appearance12.BackColor2 = System.Drawing.Color.Orange
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.HotTrackCellAppearance = Appearance12
        Appearance13.BackColor = System.Drawing.Color.Orange
        Appearance13.BackColor2 = System.Drawing.Color.Orange
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.HotTrackRowAppearance = Appearance13
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
        Me.DGV_IMPRINT_DOCS.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
        Me.DGV_IMPRINT_DOCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_IMPRINT_DOCS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.DGV_IMPRINT_DOCS.Location = New System.Drawing.Point(0, 28)
        Me.DGV_IMPRINT_DOCS.Name = "DGV_IMPRINT_DOCS"
        Me.DGV_IMPRINT_DOCS.Size = New System.Drawing.Size(1263, 136)
        Me.DGV_IMPRINT_DOCS.TabIndex = 2
        Me.DGV_IMPRINT_DOCS.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'PanelDocuments
        '
        Me.PanelDocuments.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'PanelDocuments.ClientArea
        '
        Me.PanelDocuments.ClientArea.Controls.Add(Me.DGV_IMPRINT_DOCS)
        Me.PanelDocuments.ClientArea.Controls.Add(Me.PanelLabels)
        Me.PanelDocuments.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelDocuments.Location = New System.Drawing.Point(0, 86)
        Me.PanelDocuments.Name = "PanelDocuments"
        Me.PanelDocuments.Size = New System.Drawing.Size(1265, 166)
        Me.PanelDocuments.TabIndex = 7
        '
        'PanelLabels
        '
        '
        'PanelLabels.ClientArea
        '
        Me.PanelLabels.ClientArea.Controls.Add(Me.CheckShowCommandLineDetails)
        Me.PanelLabels.ClientArea.Controls.Add(Me.Lbl_Tot_row_number_DGVs)
        Me.PanelLabels.ClientArea.Controls.Add(Me.CheckShowExtraColumns)
        Me.PanelLabels.ClientArea.Controls.Add(Me.Label3)
        Me.PanelLabels.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLabels.Location = New System.Drawing.Point(0, 0)
        Me.PanelLabels.Name = "PanelLabels"
        Me.PanelLabels.Size = New System.Drawing.Size(1263, 28)
        Me.PanelLabels.TabIndex = 153
        '
        'CheckShowCommandLineDetails
        '
        Me.CheckShowCommandLineDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CheckShowCommandLineDetails.AutoSize = true
        Me.CheckShowCommandLineDetails.Checked = My.MySettings.Default.CheckShowCommandLineDetailsChecked
        Me.CheckShowCommandLineDetails.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "CheckShowCommandLineDetailsChecked", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CheckShowCommandLineDetails.Location = New System.Drawing.Point(942, 7)
        Me.CheckShowCommandLineDetails.Name = "CheckShowCommandLineDetails"
        Me.CheckShowCommandLineDetails.Size = New System.Drawing.Size(135, 17)
        Me.InboxControlStyler1.SetStyleSettings(Me.CheckShowCommandLineDetails, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.CheckShowCommandLineDetails.TabIndex = 154
        Me.CheckShowCommandLineDetails.Text = "Show Cmd Line Details"
        Me.CheckShowCommandLineDetails.UseVisualStyleBackColor = true
        '
        'CheckShowExtraColumns
        '
        Me.CheckShowExtraColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CheckShowExtraColumns.AutoSize = true
        Me.CheckShowExtraColumns.Location = New System.Drawing.Point(1121, 7)
        Me.CheckShowExtraColumns.Name = "CheckShowExtraColumns"
        Me.CheckShowExtraColumns.Size = New System.Drawing.Size(110, 17)
        Me.InboxControlStyler1.SetStyleSettings(Me.CheckShowExtraColumns, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.CheckShowExtraColumns.TabIndex = 152
        Me.CheckShowExtraColumns.Text = "Show Extra Fields"
        Me.CheckShowExtraColumns.UseVisualStyleBackColor = true
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.TORSATRA365_Logo_Apps
        Me.PictureBox2.Location = New System.Drawing.Point(609, 11)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(132, 29)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InboxControlStyler1.SetStyleSettings(Me.PictureBox2, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.PictureBox2.TabIndex = 129
        Me.PictureBox2.TabStop = false
        '
        'PanelMenu
        '
        '
        'PanelMenu.ClientArea
        '
        Me.PanelMenu.ClientArea.Controls.Add(Me.CalendarReportFilter)
        Me.PanelMenu.ClientArea.Controls.Add(Me.BtnCheckForUpdates)
        Me.PanelMenu.ClientArea.Controls.Add(Me.BtnSettings)
        Me.PanelMenu.ClientArea.Controls.Add(Me.LinkLabelHelp)
        Me.PanelMenu.ClientArea.Controls.Add(Me.ChkAutoRefresh)
        Me.PanelMenu.ClientArea.Controls.Add(Me.ComboReportNames)
        Me.PanelMenu.ClientArea.Controls.Add(Me.Label5)
        Me.PanelMenu.ClientArea.Controls.Add(Me.LabelTitulo)
        Me.PanelMenu.ClientArea.Controls.Add(Me.CMBO_DATABASES)
        Me.PanelMenu.ClientArea.Controls.Add(Me.PictureBox2)
        Me.PanelMenu.ClientArea.Controls.Add(Me.BtnSearch)
        Me.PanelMenu.ClientArea.Controls.Add(Me.LBL_FILTER)
        Me.PanelMenu.ClientArea.Controls.Add(Me.TbReportFilter)
        Me.PanelMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMenu.Location = New System.Drawing.Point(0, 0)
        Me.PanelMenu.Name = "PanelMenu"
        Me.PanelMenu.Size = New System.Drawing.Size(1265, 86)
        Me.PanelMenu.TabIndex = 132
        '
        'CalendarReportFilter
        '
        Appearance14.FontData.SizeInPoints = 12!
        Me.CalendarReportFilter.Appearance = Appearance14
        Me.CalendarReportFilter.DateButtons.Add(DateButton1)
        Me.CalendarReportFilter.Location = New System.Drawing.Point(556, 48)
        Me.CalendarReportFilter.Name = "CalendarReportFilter"
        Me.CalendarReportFilter.NonAutoSizeHeight = 21
        Me.CalendarReportFilter.Size = New System.Drawing.Size(126, 25)
        Me.CalendarReportFilter.TabIndex = 156
        Me.CalendarReportFilter.Visible = false
        '
        'BtnCheckForUpdates
        '
        Me.BtnCheckForUpdates.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.BtnCheckForUpdates.Font = New System.Drawing.Font("Microsoft Sans Serif", 7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.BtnCheckForUpdates.Location = New System.Drawing.Point(846, 43)
        Me.BtnCheckForUpdates.Name = "BtnCheckForUpdates"
        Me.BtnCheckForUpdates.Size = New System.Drawing.Size(91, 25)
        Me.BtnCheckForUpdates.TabIndex = 155
        Me.BtnCheckForUpdates.Text = "Check For Updates"
        Me.BtnCheckForUpdates.Visible = false
        '
        'LinkLabelHelp
        '
        Me.LinkLabelHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LinkLabelHelp.AutoSize = true
        Me.LinkLabelHelp.Location = New System.Drawing.Point(1222, 57)
        Me.LinkLabelHelp.Name = "LinkLabelHelp"
        Me.LinkLabelHelp.Size = New System.Drawing.Size(29, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.LinkLabelHelp, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LinkLabelHelp.TabIndex = 154
        Me.LinkLabelHelp.TabStop = true
        Me.LinkLabelHelp.Text = "Help"
        Me.LinkLabelHelp.Visible = false
        '
        'ChkAutoRefresh
        '
        Me.ChkAutoRefresh.AutoSize = true
        Me.ChkAutoRefresh.Checked = My.MySettings.Default.ChkAutoRefresh
        Me.ChkAutoRefresh.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ChkAutoRefresh", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ChkAutoRefresh.Location = New System.Drawing.Point(483, 16)
        Me.ChkAutoRefresh.Name = "ChkAutoRefresh"
        Me.ChkAutoRefresh.Size = New System.Drawing.Size(88, 17)
        Me.InboxControlStyler1.SetStyleSettings(Me.ChkAutoRefresh, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.ChkAutoRefresh.TabIndex = 153
        Me.ChkAutoRefresh.Text = "Auto Refresh"
        UltraToolTipInfo1.ToolTipText = "Automatically refreshes the list of documents as soon as a label template is sele"& _ 
    "cted. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Since there are no filters, this may delay the initial load for a few moments."
        Me.UltraToolTipManager1.SetUltraToolTip(Me.ChkAutoRefresh, UltraToolTipInfo1)
        Me.ChkAutoRefresh.UseVisualStyleBackColor = true
        '
        'ComboReportNames
        '
        Me.ComboReportNames.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ComboReportNamesText", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ComboReportNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 10!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ComboReportNames.Location = New System.Drawing.Point(220, 11)
        Me.ComboReportNames.Name = "ComboReportNames"
        Me.ComboReportNames.Size = New System.Drawing.Size(257, 24)
        Me.ComboReportNames.TabIndex = 130
        Me.ComboReportNames.Text = My.MySettings.Default.ComboReportNamesText
        Me.ComboReportNames.ValueMember = ""
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = true
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label5.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label5.Location = New System.Drawing.Point(126, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 20)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label5, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label5.TabIndex = 116
        Me.Label5.Text = "Template:"
        '
        'LabelTitulo
        '
        Me.LabelTitulo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LabelTitulo.AutoSize = true
        Me.LabelTitulo.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelTitulo.ForeColor = System.Drawing.Color.DarkBlue
        Me.LabelTitulo.Location = New System.Drawing.Point(1003, 11)
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.Size = New System.Drawing.Size(92, 20)
        Me.InboxControlStyler1.SetStyleSettings(Me.LabelTitulo, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LabelTitulo.TabIndex = 113
        Me.LabelTitulo.Text = "Database:"
        '
        'CMBO_DATABASES
        '
        Me.CMBO_DATABASES.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CMBO_DATABASES.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.CMBO_DATABASES.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.CMBO_DATABASES.Location = New System.Drawing.Point(1101, 7)
        Me.CMBO_DATABASES.Name = "CMBO_DATABASES"
        Me.CMBO_DATABASES.Size = New System.Drawing.Size(150, 28)
        Me.CMBO_DATABASES.TabIndex = 112
        '
        'InboxControlStyler1
        '
        '
        'LblClose
        '
        Me.LblClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LblClose.AutoSize = true
        Me.LblClose.Location = New System.Drawing.Point(1241, 553)
        Me.LblClose.Name = "LblClose"
        Me.LblClose.Size = New System.Drawing.Size(12, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.LblClose, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LblClose.TabIndex = 146
        Me.LblClose.Text = "x"
        '
        'BtnReadPageSettings
        '
        Me.BtnReadPageSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.BtnReadPageSettings.Location = New System.Drawing.Point(12, 156)
        Me.BtnReadPageSettings.Name = "BtnReadPageSettings"
        Me.BtnReadPageSettings.Size = New System.Drawing.Size(120, 25)
        Me.BtnReadPageSettings.TabIndex = 148
        Me.BtnReadPageSettings.Text = "Reset Page Settings"
        '
        'SfBarcode1
        '
        Me.SfBarcode1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SfBarcode1.DarkBarColor = System.Drawing.Color.Black
        Me.SfBarcode1.DisplayText = true
        Me.SfBarcode1.LightBarColor = System.Drawing.Color.White
        Me.SfBarcode1.Location = New System.Drawing.Point(12, 30)
        Me.SfBarcode1.Name = "SfBarcode1"
        Me.SfBarcode1.Size = New System.Drawing.Size(120, 120)
        Me.SfBarcode1.Symbology = Syncfusion.Windows.Forms.Barcode.BarcodeSymbolType.QRBarcode
        Me.SfBarcode1.SymbologySettings = Nothing
        Me.SfBarcode1.TabIndex = 149
        Me.SfBarcode1.TextAlignment = Syncfusion.Windows.Forms.Barcode.BarcodeTextAlignment.Center
        Me.SfBarcode1.TextColor = System.Drawing.Color.Black
        Me.SfBarcode1.TextGapHeight = 0!
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'DGV_CMD_LINE_ARGS
        '
        Me.DGV_CMD_LINE_ARGS.DataSource = Me.ParsedCommandLineBindingSource
        Me.DGV_CMD_LINE_ARGS.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn1.Header.Caption = "Parameter Name"
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Width = 144
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn2.Width = 135
        UltraGridColumn3.Format = "f"
        UltraGridColumn3.Header.Caption = "Time"
        UltraGridColumn3.Header.VisiblePosition = 2
        UltraGridColumn3.Width = 95
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3})
        Me.DGV_CMD_LINE_ARGS.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.DGV_CMD_LINE_ARGS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.DGV_CMD_LINE_ARGS.Location = New System.Drawing.Point(577, 148)
        Me.DGV_CMD_LINE_ARGS.Name = "DGV_CMD_LINE_ARGS"
        Me.DGV_CMD_LINE_ARGS.Size = New System.Drawing.Size(395, 127)
        Me.DGV_CMD_LINE_ARGS.TabIndex = 153
        Me.DGV_CMD_LINE_ARGS.Text = "Cmd Line Args"
        Me.DGV_CMD_LINE_ARGS.Visible = false
        '
        'PanelReportViewer
        '
        '
        'PanelReportViewer.ClientArea
        '
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.ReportViewer1)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.DGV_CMD_LINE_ARGS)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.SfBarcode1)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.BtnReadPageSettings)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.CMBO_PRINTERS)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.Btn_Print)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.Label2)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.Label1)
        Me.PanelReportViewer.ClientArea.Controls.Add(Me.TB_NUMBER_OF_COPIES)
        Me.PanelReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelReportViewer.Location = New System.Drawing.Point(0, 258)
        Me.PanelReportViewer.Name = "PanelReportViewer"
        Me.PanelReportViewer.Size = New System.Drawing.Size(1265, 294)
        Me.PanelReportViewer.TabIndex = 154
        '
        'CMBO_PRINTERS
        '
        Me.CMBO_PRINTERS.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "LabelPrinterName", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CMBO_PRINTERS.Location = New System.Drawing.Point(577, 35)
        Me.CMBO_PRINTERS.Name = "CMBO_PRINTERS"
        Me.CMBO_PRINTERS.Size = New System.Drawing.Size(164, 21)
        Me.CMBO_PRINTERS.TabIndex = 25
        Me.CMBO_PRINTERS.Text = My.MySettings.Default.LabelPrinterName
        '
        'UltraStatusBar1
        '
        Me.UltraStatusBar1.Location = New System.Drawing.Point(0, 552)
        Me.UltraStatusBar1.Name = "UltraStatusBar1"
        Appearance15.FontData.SizeInPoints = 8!
        Me.UltraStatusBar1.PanelAppearance = Appearance15
        UltraStatusPanel1.Text = "v"
        UltraStatusPanel1.Width = 150
        UltraStatusPanel2.Key = "BarcodeType"
        UltraStatusPanel2.Width = 150
        UltraStatusPanel3.Key = "RptPath"
        UltraStatusPanel3.Width = 580
        UltraStatusPanel4.Key = "BtnCheckForUpdates"
        UltraStatusPanel4.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel4.Text = "Check For Updates"
        UltraStatusPanel4.Width = 150
        UltraStatusPanel5.Control = Me.BtnSettings
        UltraStatusPanel5.Key = "BtnSettings"
        UltraStatusPanel5.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel5.Text = "Settings"
        UltraStatusPanel5.Width = 60
        Me.UltraStatusBar1.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5})
        Me.UltraStatusBar1.Size = New System.Drawing.Size(1265, 23)
        Me.UltraStatusBar1.TabIndex = 155
        Me.UltraStatusBar1.Text = "UltraStatusBar1"
        Me.UltraStatusBar1.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2007
        '
        'UltraSplitter1
        '
        Me.UltraSplitter1.BackColor = System.Drawing.Color.FromArgb(CType(CType(216,Byte),Integer), CType(CType(232,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.UltraSplitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraSplitter1.Location = New System.Drawing.Point(0, 252)
        Me.UltraSplitter1.Name = "UltraSplitter1"
        Me.UltraSplitter1.RestoreExtent = 166
        Me.UltraSplitter1.Size = New System.Drawing.Size(1265, 6)
        Me.UltraSplitter1.TabIndex = 156
        '
        'ParsedCommandLineBindingSource
        '
        Me.ParsedCommandLineBindingSource.DataSource = GetType(ParsedCommandLine)
        '
        'FReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216,Byte),Integer), CType(CType(232,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1265, 575)
        Me.Controls.Add(Me.PanelReportViewer)
        Me.Controls.Add(Me.UltraSplitter1)
        Me.Controls.Add(Me.PanelDocuments)
        Me.Controls.Add(Me.UltraStatusBar1)
        Me.Controls.Add(Me.LblClose)
        Me.Controls.Add(Me.PanelMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(1700, 1000)
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(16, 400)
        Me.Name = "FReports"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.InboxControlStyler1.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "TORSATRA365"
        CType(Me.TbReportFilter,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TB_NUMBER_OF_COPIES,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.DGV_IMPRINT_DOCS,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelDocuments.ClientArea.ResumeLayout(false)
        Me.PanelDocuments.ResumeLayout(false)
        Me.PanelLabels.ClientArea.ResumeLayout(false)
        Me.PanelLabels.ClientArea.PerformLayout
        Me.PanelLabels.ResumeLayout(false)
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelMenu.ClientArea.ResumeLayout(false)
        Me.PanelMenu.ClientArea.PerformLayout
        Me.PanelMenu.ResumeLayout(false)
        CType(Me.CalendarReportFilter,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ComboReportNames,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.CMBO_DATABASES,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.InboxControlStyler1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.DGV_CMD_LINE_ARGS,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelReportViewer.ClientArea.ResumeLayout(false)
        Me.PanelReportViewer.ClientArea.PerformLayout
        Me.PanelReportViewer.ResumeLayout(false)
        CType(Me.CMBO_PRINTERS,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.UltraStatusBar1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ParsedCommandLineBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents LBL_FILTER As Label
    Friend WithEvents BtnSearch As Infragistics.Win.Misc.UltraButton
    Friend WithEvents TbReportFilter As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Btn_Print As Infragistics.Win.Misc.UltraButton
    Friend WithEvents TB_NUMBER_OF_COPIES As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents CMBO_PRINTERS As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents Label3 As Label
    Friend WithEvents Lbl_Tot_row_number_DGVs As Label
    Private WithEvents DGV_IMPRINT_DOCS As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents PanelDocuments As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PanelMenu As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents LabelTitulo As Label
    Friend WithEvents CMBO_DATABASES As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents Label5 As Label
    Friend WithEvents InboxControlStyler1 As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents ComboReportNames As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents LblClose As Label
    Private WithEvents ReportViewer1 As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents BtnReadPageSettings As Infragistics.Win.Misc.UltraButton
    Friend WithEvents SfBarcode1 As Syncfusion.Windows.Forms.Barcode.SfBarcode
    Friend WithEvents CheckShowExtraColumns As CheckBox
    Friend WithEvents ChkAutoRefresh As CheckBox
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents DGV_CMD_LINE_ARGS As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents ParsedCommandLineBindingSource As BindingSource
    Friend WithEvents CheckShowCommandLineDetails As CheckBox
    Friend WithEvents LinkLabelHelp As LinkLabel
    Friend WithEvents PanelReportViewer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraStatusBar1 As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents PanelLabels As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraSplitter1 As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents BtnSettings As Infragistics.Win.Misc.UltraButton
    Friend WithEvents BtnCheckForUpdates As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CalendarReportFilter As Infragistics.Win.UltraWinSchedule.UltraCalendarCombo
End Class
