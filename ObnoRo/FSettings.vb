' Provides a settings window for the SQL Server connection, the sysadm password, a license key and
' a barcode type. The fields are loaded from ImprintSettings when the form opens and written back
' to the config file at oCompletePathToConfigFile on save. The password is kept encrypted in the
' settings and decrypted only for display, using the same key in both directions. The connection
' test reads the text boxes directly, so unsaved edits can be checked before saving.
Imports JallaTro
Imports JallaTro.JsonHelper
Imports Syncfusion.Windows.Forms.Barcode
Imports System.Data.SqlClient
Imports JallaTro.EncryptXml

Public Class FSettings
    Private Sub FSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            TbServerName.Text = ImprintSettings.SqlServerName
            TbDatabaseName.Text = ImprintSettings.SqlDatabaseName
            TbSysadmPassword.Text = If(IsNothing(ImprintSettings.EncryptSysPwd), "", DecryptText(ImprintSettings.EncryptSysPwd, "ENCRYPTION-KEY-PLACEHOLDER"))
            TbTorsatraLicenseKey.Text = ImprintSettings.TorsatraLicenseKey

            '------------------------
            For Each oItem As Object In [Enum].GetValues(GetType(BarcodeSymbolType))
                CmboBarcodeType.Items.Add(oItem)
            Next

            CmboBarcodeType.Text = ImprintSettings.BarcodeType


        Catch ex As Exception
            MsgBox("Error while opening Settings window." & vbNewLine & ex.Message, vbOKOnly + vbCritical, "TORSATRA365")
        End Try
    End Sub

    Private Sub BtnSaveChanges_Click(sender As Object, e As EventArgs) Handles BtnSaveChanges.Click

        Try

            ImprintSettings.SqlServerName = TbServerName.Text
            ImprintSettings.SqlDatabaseName = TbDatabaseName.Text
            ' An empty password box is still encrypted and stored, so EncryptSysPwd is no longer
            ' Nothing after any save.
            ImprintSettings.EncryptSysPwd = EncryptText(TbSysadmPassword.Text, "ENCRYPTION-KEY-PLACEHOLDER")
            ImprintSettings.TorsatraLicenseKey = TbTorsatraLicenseKey.Text
            ImprintSettings.BarcodeType = CmboBarcodeType.Text


            ' The values are assigned through the ImprintSettings type itself, and then a fresh
            ' instance is handed to SaveToJson for serialization.
            SharedJsonSerializerUtility.SaveToJson(oCompletePathToConfigFile, New ImprintSettings())

            ' Close runs only after a successful save, so a failure keeps the window open, while
            ' the settings assigned above stay changed in memory.
            Me.Close()

        Catch ex As Exception
            MsgBox("Error while saving config changes. " & vbNewLine & ex.Message, vbOKOnly + vbCritical, "TORSATRA365")
        End Try
    End Sub

    Private Sub BtnTestConnectionToDb_Click(sender As Object, e As EventArgs) Handles BtnTestConnectionToDb.Click
        TestConnectionToDb()
    End Sub

    Private Sub TestConnectionToDb()

        Try
            Dim oMessage As String = ""

            ' try to open the connection to Visual database (DBVERSION)
            If String.IsNullOrEmpty(TbServerName.Text) Then
                ' The checks run in order, and only the first empty field is reported before
                ' leaving.
                MsgBox("The SQL Server Name missing", vbOKOnly + vbInformation, "TORSATRA365")
                Exit Sub
            ElseIf String.IsNullOrEmpty(TbDatabaseName.Text) Then
                MsgBox("The Database Name(s) is missing", vbOKOnly + vbInformation, "TORSATRA365")
                Exit Sub
            ElseIf String.IsNullOrEmpty(TbSysadmPassword.Text) Then
                MsgBox("The SYSADM is missing ", vbOKOnly + vbInformation, "TORSATRA365")
                Exit Sub
            End If

            oMessage = "SQL Server Name: " & TbServerName.Text & vbNewLine & vbNewLine

            Dim oBuilder As New SqlConnectionStringBuilder()
            oBuilder.DataSource = TbServerName.Text
            oBuilder.InitialCatalog = TbDatabaseName.Text
            oBuilder.PersistSecurityInfo = True
            ' The login is SQL authentication with the fixed user SYSADM; a 5-second timeout keeps
            ' a wrong server name from stalling the UI for long.
            oBuilder.UserID = "SYSADM"
            oBuilder.Password = TbSysadmPassword.Text
            oBuilder.ConnectTimeout = 5
            Dim oConnectionString As String = oBuilder.ConnectionString

            Dim dt As New DataTable
            Dim x As XElement = <s><![CDATA[

SELECT        DBVERSION
FROM            APPLICATION_GLOBAL

 ]]></s>
            Dim sSqlCmd As String = x.Value

            Dim oSqlConnection As New SqlConnection(oConnectionString)
            Dim oSqlCommand As SqlCommand = oSqlConnection.CreateCommand
            oSqlCommand.CommandText = sSqlCmd
            oSqlCommand.CommandType = CommandType.Text

            Dim da As New SqlDataAdapter(oSqlCommand)
            ' Fill opens the closed connection itself, and any login or query failure jumps to the
            ' catch below.
            da.Fill(dt)
            oSqlConnection.Close()
            oSqlConnection.Dispose()

            ' A reachable database whose table has no rows still ends up in the "Cannot connect"
            ' branch.
            If dt.Rows.Count > 0 Then

                oMessage &= "Successfully connected to database: " + TbDatabaseName.Text + vbNewLine +
                            "Visual version: " + dt.Rows(0)("DBVERSION").ToString + vbNewLine + vbNewLine
            Else
                oMessage &= "Cannot connect to database " + TbDatabaseName.Text + vbNewLine + vbNewLine
            End If

            dt = Nothing

            MsgBox(oMessage, vbInformation + vbOKOnly, "TORSATRA365")
        Catch ex As Exception
            MsgBox("Error while testing connection to SQL database " & vbNewLine & ex.Message, vbOKOnly + vbCritical, "TORSATRA365")
        End Try

    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Hands a fixed download page address to DesktopOpener.Open.
        DesktopOpener.Open("https://www.microsoft.com/en-us/download/details.aspx?id=53613")
    End Sub

End Class
