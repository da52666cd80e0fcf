<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSettings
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
        Me.BtnSaveChanges = New Infragistics.Win.Misc.UltraButton()
        Me.InboxControlStyler1 = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TbServerName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.TbDatabaseName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.TbSysadmPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.TbTorsatraLicenseKey = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.BtnTestConnectionToDb = New Infragistics.Win.Misc.UltraButton()
        Me.CmboBarcodeType = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        CType(Me.InboxControlStyler1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbServerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbDatabaseName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbSysadmPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbTorsatraLicenseKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmboBarcodeType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnSaveChanges
        '
        Me.BtnSaveChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSaveChanges.Location = New System.Drawing.Point(338, 104)
        Me.BtnSaveChanges.Name = "BtnSaveChanges"
        Me.BtnSaveChanges.Size = New System.Drawing.Size(129, 47)
        Me.BtnSaveChanges.TabIndex = 126
        Me.BtnSaveChanges.Text = "Save && Close"
        '
        'InboxControlStyler1
        '
        Me.InboxControlStyler1.ApplyAppStyling = Infragistics.Win.AppStyling.Runtime.ApplyAppStyling.Off
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(47, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label1.TabIndex = 131
        Me.Label1.Text = "Sql Server Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label2, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label2.TabIndex = 132
        Me.Label2.Text = "Visual Database Name:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(41, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label3, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label3.TabIndex = 133
        Me.Label3.Text = "TORSATRA License Key:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(41, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label4, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label4.TabIndex = 134
        Me.Label4.Text = "Sysadm Password:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(58, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.Label5, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Label5.TabIndex = 152
        Me.Label5.Text = "Barcode Type:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(150, 180)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(120, 13)
        Me.InboxControlStyler1.SetStyleSettings(Me.LinkLabel1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LinkLabel1.TabIndex = 153
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Microsoft Report Builder"
        '
        'TbServerName
        '
        Me.TbServerName.Location = New System.Drawing.Point(143, 26)
        Me.TbServerName.Name = "TbServerName"
        Me.TbServerName.Size = New System.Drawing.Size(180, 21)
        Me.TbServerName.TabIndex = 127
        '
        'TbDatabaseName
        '
        Me.TbDatabaseName.Location = New System.Drawing.Point(143, 52)
        Me.TbDatabaseName.Name = "TbDatabaseName"
        Me.TbDatabaseName.Size = New System.Drawing.Size(180, 21)
        Me.TbDatabaseName.TabIndex = 128
        '
        'TbSysadmPassword
        '
        Me.TbSysadmPassword.Location = New System.Drawing.Point(143, 78)
        Me.TbSysadmPassword.Name = "TbSysadmPassword"
        Me.TbSysadmPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TbSysadmPassword.Size = New System.Drawing.Size(180, 21)
        Me.TbSysadmPassword.TabIndex = 129
        '
        'TbTorsatraLicenseKey
        '
        Me.TbTorsatraLicenseKey.Location = New System.Drawing.Point(143, 104)
        Me.TbTorsatraLicenseKey.Name = "TbTorsatraLicenseKey"
        Me.TbTorsatraLicenseKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TbTorsatraLicenseKey.Size = New System.Drawing.Size(180, 21)
        Me.TbTorsatraLicenseKey.TabIndex = 130
        '
        'BtnTestConnectionToDb
        '
        Me.BtnTestConnectionToDb.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnTestConnectionToDb.Location = New System.Drawing.Point(338, 26)
        Me.BtnTestConnectionToDb.Name = "BtnTestConnectionToDb"
        Me.BtnTestConnectionToDb.Size = New System.Drawing.Size(129, 47)
        Me.BtnTestConnectionToDb.TabIndex = 135
        Me.BtnTestConnectionToDb.Text = "Test Connection to Db"
        '
        'CmboBarcodeType
        '
        Me.CmboBarcodeType.Location = New System.Drawing.Point(143, 130)
        Me.CmboBarcodeType.Name = "CmboBarcodeType"
        Me.CmboBarcodeType.Size = New System.Drawing.Size(180, 21)
        Me.CmboBarcodeType.TabIndex = 151
        '
        'FSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(491, 219)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmboBarcodeType)
        Me.Controls.Add(Me.BtnTestConnectionToDb)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TbTorsatraLicenseKey)
        Me.Controls.Add(Me.TbSysadmPassword)
        Me.Controls.Add(Me.TbDatabaseName)
        Me.Controls.Add(Me.TbServerName)
        Me.Controls.Add(Me.BtnSaveChanges)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.InboxControlStyler1.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings(Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "Settings"
        CType(Me.InboxControlStyler1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbServerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbDatabaseName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbSysadmPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbTorsatraLicenseKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmboBarcodeType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnSaveChanges As Infragistics.Win.Misc.UltraButton
    Friend WithEvents InboxControlStyler1 As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents TbServerName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TbDatabaseName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TbSysadmPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TbTorsatraLicenseKey As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtnTestConnectionToDb As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CmboBarcodeType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

End Class
