<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSmartViewsCommon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("SMART_VEWS", -1)
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SMARTVIEW_NAME")
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FILE_PATH")
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Load", 0)
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Delete", 1)
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.DGV_SMARTVIEWS = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.SMART_VEWSBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DsSmartViews = New JallaTroUIVb.DsSmartViews()
        Me.TB_NAME = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Btn_Save = New Infragistics.Win.Misc.UltraButton()
        Me.LBL_NAME = New System.Windows.Forms.Label()
        Me.CHK_ENABLE_DELETING = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ChkKeepDGVFilters = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.InboxControlStyler1 = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        CType(Me.DGV_SMARTVIEWS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SMART_VEWSBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsSmartViews, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TB_NAME, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CHK_ENABLE_DELETING, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkKeepDGVFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxControlStyler1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGV_SMARTVIEWS
        '
        Me.DGV_SMARTVIEWS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DGV_SMARTVIEWS.DataSource = Me.SMART_VEWSBindingSource
        Me.DGV_SMARTVIEWS.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn7.Header.Caption = "Smart View Name"
        UltraGridColumn7.Header.VisiblePosition = 0
        UltraGridColumn7.Width = 264
        UltraGridColumn8.Header.VisiblePosition = 1
        UltraGridColumn8.Hidden = True
        UltraGridColumn8.Width = 100
        UltraGridColumn9.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
        Appearance3.TextHAlignAsString = "Center"
        UltraGridColumn9.CellAppearance = Appearance3
        UltraGridColumn9.DefaultCellValue = "Load"
        UltraGridColumn9.Header.VisiblePosition = 2
        UltraGridColumn9.NullText = "Load"
        UltraGridColumn9.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
        UltraGridColumn9.Width = 79
        UltraGridColumn10.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
        Appearance4.TextHAlignAsString = "Center"
        UltraGridColumn10.CellAppearance = Appearance4
        UltraGridColumn10.Header.VisiblePosition = 3
        UltraGridColumn10.Hidden = True
        UltraGridColumn10.NullText = "Delete"
        UltraGridColumn10.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
        UltraGridColumn10.Width = 83
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn7, UltraGridColumn8, UltraGridColumn9, UltraGridColumn10})
        Me.DGV_SMARTVIEWS.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Me.DGV_SMARTVIEWS.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.DGV_SMARTVIEWS.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.DGV_SMARTVIEWS.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.DGV_SMARTVIEWS.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
        Me.DGV_SMARTVIEWS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGV_SMARTVIEWS.Location = New System.Drawing.Point(12, 41)
        Me.DGV_SMARTVIEWS.Name = "DGV_SMARTVIEWS"
        Me.DGV_SMARTVIEWS.Size = New System.Drawing.Size(364, 212)
        Me.DGV_SMARTVIEWS.TabIndex = 0
        '
        'SMART_VEWSBindingSource
        '
        Me.SMART_VEWSBindingSource.DataMember = "SMART_VEWS"
        Me.SMART_VEWSBindingSource.DataSource = Me.DsSmartViews
        '
        'DsSmartViews
        '
        Me.DsSmartViews.DataSetName = "DsSmartViews"
        Me.DsSmartViews.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TB_NAME
        '
        Me.TB_NAME.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB_NAME.Location = New System.Drawing.Point(118, 12)
        Me.TB_NAME.Name = "TB_NAME"
        Me.TB_NAME.Size = New System.Drawing.Size(212, 21)
        Me.TB_NAME.TabIndex = 1
        '
        'Btn_Save
        '
        Me.Btn_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Save.Location = New System.Drawing.Point(336, 12)
        Me.Btn_Save.Name = "Btn_Save"
        Me.Btn_Save.Size = New System.Drawing.Size(40, 23)
        Me.Btn_Save.TabIndex = 2
        Me.Btn_Save.Text = "Save"
        '
        'LBL_NAME
        '
        Me.LBL_NAME.AutoSize = True
        Me.LBL_NAME.Location = New System.Drawing.Point(13, 15)
        Me.LBL_NAME.Name = "LBL_NAME"
        Me.LBL_NAME.Size = New System.Drawing.Size(91, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.LBL_NAME, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LBL_NAME.TabIndex = 3
        Me.LBL_NAME.Text = "Smart View Name"
        '
        'CHK_ENABLE_DELETING
        '
        Me.CHK_ENABLE_DELETING.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Appearance5.FontData.SizeInPoints = 9.0!
        Me.CHK_ENABLE_DELETING.Appearance = Appearance5
        Me.CHK_ENABLE_DELETING.BackColor = System.Drawing.Color.Transparent
        Me.CHK_ENABLE_DELETING.BackColorInternal = System.Drawing.Color.Transparent
        Me.CHK_ENABLE_DELETING.Location = New System.Drawing.Point(12, 259)
        Me.CHK_ENABLE_DELETING.Name = "CHK_ENABLE_DELETING"
        Me.CHK_ENABLE_DELETING.Size = New System.Drawing.Size(148, 20)
        Me.CHK_ENABLE_DELETING.TabIndex = 88
        Me.CHK_ENABLE_DELETING.Text = "Enable Deleting views"
        Me.CHK_ENABLE_DELETING.UseAppStyling = False
        '
        'ChkKeepDGVFilters
        '
        Me.ChkKeepDGVFilters.BackColor = System.Drawing.Color.Transparent
        Me.ChkKeepDGVFilters.BackColorInternal = System.Drawing.Color.Transparent
        Me.ChkKeepDGVFilters.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkKeepDGVFilters.Checked = My.MySettings.Default.LTKeepSmartViewsFilters
        Me.ChkKeepDGVFilters.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "LTKeepSmartViewsFilters", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ChkKeepDGVFilters.Location = New System.Drawing.Point(16, 12)
        Me.ChkKeepDGVFilters.Name = "ChkKeepDGVFilters"
        Me.ChkKeepDGVFilters.Size = New System.Drawing.Size(96, 20)
        Me.ChkKeepDGVFilters.TabIndex = 89
        Me.ChkKeepDGVFilters.Text = "Keep Filters"
        Me.ChkKeepDGVFilters.UseAppStyling = False
        Me.ChkKeepDGVFilters.Visible = False
        '
        'FSmartViewsCommon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(388, 284)
        Me.Controls.Add(Me.ChkKeepDGVFilters)
        Me.Controls.Add(Me.CHK_ENABLE_DELETING)
        Me.Controls.Add(Me.LBL_NAME)
        Me.Controls.Add(Me.Btn_Save)
        Me.Controls.Add(Me.TB_NAME)
        Me.Controls.Add(Me.DGV_SMARTVIEWS)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSmartViewsCommon"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.InboxControlStyler1.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "Smart Views for grids"
        CType(Me.DGV_SMARTVIEWS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SMART_VEWSBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsSmartViews, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TB_NAME, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CHK_ENABLE_DELETING, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkKeepDGVFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxControlStyler1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DGV_SMARTVIEWS As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents SMART_VEWSBindingSource As BindingSource
    Friend WithEvents DsSmartViews As JallaTroUIVb.DsSmartViews
    Friend WithEvents TB_NAME As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Btn_Save As Infragistics.Win.Misc.UltraButton
    Friend WithEvents LBL_NAME As Label
    Friend WithEvents CHK_ENABLE_DELETING As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ChkKeepDGVFilters As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents InboxControlStyler1 As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
End Class
