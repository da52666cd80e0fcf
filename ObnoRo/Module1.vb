' Starts the desktop reporting app and checks its license before it opens the main reports form.
' Main runs a fixed sequence: set app defaults, load the UI style, initialise shared folders,
' create the logging object, load settings, copy report templates, validate the license, then show
' the form. The license check calls a SOAP web service through GetValidationMsg. When the service
' cannot be reached, it falls back to an encrypted last-validated date kept in the settings.
' Module-level fields carry the logger, the config file path and the validation result to later
' code.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports JallaTro
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Module1

    ''' <summary>
    ''' Global logger. It is created in Main only after the shared folders are initialised, so code
    ''' that may run earlier checks it for Nothing before logging.
    ''' </summary>
    Public Property oChiv As Chiv
    ''' <summary>
    ''' Set only by LoadSettingsFromFile. Main later saves the settings to this path after a
    ''' successful license check, so it stays empty if settings were never loaded from file.
    ''' </summary>
    Public oCompletePathToConfigFile As String = ""
    ''' <summary>
    ''' Becomes True either when the web service confirms the license or when the offline 30-day
    ''' grace period still applies. It stays False otherwise.
    ''' </summary>
    Public AppValidated As Boolean = False

    ''' <summary>
    ''' Each step depends on the ones before it. Any exception skips the rest, including showing the
    ''' form, and is reported through a message box, the log file and, if it exists, the logger.
    ''' </summary>
    Sub Main()

        Try

            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' Registers the control-library license before any of its controls are created.
            Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")


            ' ===========================================================================================================================
            ' Sets the name of the App
            ' =========================================================================================================================== 

            If IsNothing(JallaTro.TorsatraSharedData.MainAppName) Then
                ' Defaults are applied only when no app name has been set yet, so values set
                ' earlier in the process are kept.
                JallaTro.TorsatraSharedData.MainAppName = "Imprint"
                JallaTro.TorsatraSharedData.CurrentUser = "SYSADM"
            End If


            ' Loads the embedded style resource before any form is built, so every form picks up
            ' the style.
            Dim oStream = assembly.GetManifestResourceStream("ObnoRo.TORSATRA_IG_Light_2013_11_25.isl")
            StyleManager.Load(oStream)
            oStream.Dispose()

            ' =========================================================================================================================== 
            ' This sub must be called before any other call to any CHIV or to calls to the DB or calls to any TorsatraSharedData method or to 
            ' ShowAppsErrorDialog method 
            ' =========================================================================================================================== 


            JallaTro.TorsatraSharedData.InitializeFoldersAndConfigDb("Imprint", "D:\Ficticious V drive\DotNetApps\TORSATRA-Imprint")

            ' =========================================================================================================================== 
            ' Next line instantiates the Global Chiv object used for logging errors and other messages in all Apps 
            ' ===========================================================================================================================   
            oChiv = New Chiv(TorsatraSharedData.MainAppName, TorsatraSharedData.MainAppVersion.ToString, "", "")

            ' Settings come from the JSON file only when no SQL server name is known yet.
            If IsNothing(TorsatraSharedData.SqlServerName) Then
                LoadSettingsFromFile()
            End If

            ' Must run after folder initialisation, because it writes into the shared report
            ' folder.
            CopyReportTemplatesToRdlFolder()

            ' Returns Nothing when the service call fails, an empty table when the license is
            ' unknown, or rows whose COMMENTS column is checked below.
            Dim dtValidation As DataTable = GetValidationMsg(ImprintSettings.TorsatraLicenseKey)


            ' =========================================================================================================================== 
            ' NOTE that all comparisons (of the License Id and the Expiration Date) must be done in upper case 
            ' =========================================================================================================================== 
            If IsNothing(dtValidation) Then
                ' Web service is down

                If CDate(EncryptXml.DecryptText(ImprintSettings.LastLicenseValidatedDateEncrypted, "YOUR-ENCRYPTION-PASSPHRASE")).AddDays(30) > Now Then
                    ' Offline grace period: the stored date is decrypted and accepted for 30 days.
                    ' For example, a date validated 20 days ago plus 30 days lies 10 days ahead,
                    ' so the app is treated as validated.
                    MsgBox("The License Id was not validated, some functionality may not be available ", vbCritical, "TELVENEX")
                    oChiv.TE("Started app with License stored in settings")
                    AppValidated = True ' this is not database validation, it was validated by the settings application
                Else
                    MsgBox("This application is not active.", vbInformation, "TELVENEX")
                End If
            Else
                Dim licenseMsg As String = ""
                If dtValidation.Rows.Count > 0 Then
                    ' Only the first row is read, upper-cased so the match below is
                    ' case-insensitive. With no rows, the message stays empty and the check fails.
                    licenseMsg = dtValidation(0).Item("COMMENTS").ToString.ToUpper
                End If
                ' The upper-cased comment must contain the app name for the license to count.
                If licenseMsg.Contains("IMPRINT") Then

                    ' Refreshes the encrypted date and message so a later offline start has a
                    ' fresh 30-day window, then saves the settings to the config file.
                    ImprintSettings.LastLicenseValidatedDateEncrypted = EncryptXml.EncryptText(Date.Today.ToString, "YOUR-ENCRYPTION-PASSPHRASE")
                    ImprintSettings.LastLicenseValidatedKeyMsgEncrypted = EncryptXml.EncryptText(licenseMsg, "YOUR-ENCRYPTION-PASSPHRASE")
                    JsonHelper.SharedJsonSerializerUtility.SaveToJson(Module1.oCompletePathToConfigFile, New ImprintSettings())
                    AppValidated = True
                Else
                    MsgBox("This application is not active.", vbInformation, "TELVENEX")
                End If
            End If

            ' The form is shown in every license branch. AppValidated records whether validation
            ' succeeded.
            Dim oForm As New FReports
            oForm.WindowState = FormWindowState.Normal
            oForm.StartPosition = FormStartPosition.CenterScreen
            ' Called before the modal form opens, because ShowDialog blocks until the form closes.
            CreateShortCut("Shortcut to TORSATRA-Imprint")
            oForm.ShowDialog()

        Catch ex As Exception
            ' Appends the inner exception message, when present, after a colon to give more
            ' detail.
            Dim msg As String = "Error while opening Imprint." & vbCrLf & ex.Message
            If ex.InnerException IsNot Nothing Then
                msg &= ": " & ex.InnerException.Message
            End If
            MsgBox(msg, MsgBoxStyle.Information, "TELVENEX")
            TorsatraSharedData.LOG_TO_FILE(msg)
            If Not IsNothing(oChiv) Then  ' oChiv might not have been instantiated yet
                oChiv.TE(msg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' When the config file is missing, the settings form is shown modally first, then the JSON
    ''' file is read. Errors only raise a message box, so Main continues with whatever values were
    ''' set.
    ''' </summary>
    Private Sub LoadSettingsFromFile()
        Try
            oCompletePathToConfigFile = TorsatraSharedData.ConfigFilesFolder & "\ImprintConfig.json"
            If Not System.IO.File.Exists(oCompletePathToConfigFile) Then
                Dim oForm As New FSettings
                oForm.ShowDialog()
            End If

            Dim oSetting = JsonHelper.SharedJsonSerializerUtility.LoadFromJson(Of ImprintSettings)(oCompletePathToConfigFile)

            ' Copies settings into the shared data only when no server name is known yet, so an
            ' existing configuration is not overwritten.
            If IsNothing(TorsatraSharedData.SqlServerName) Then
                TorsatraSharedData.SqlServerName = ImprintSettings.SqlServerName
                ' Database names are comma separated and trimmed, so "Db1, Db2" becomes
                ' {"Db1","Db2"}.
                TorsatraSharedData.SqlDatabasesArray = ImprintSettings.SqlDatabaseName.Split(","c).Select(Function(x) x.Trim).ToArray
                TorsatraSharedData.SysadmPassword = EncryptXml.DecryptText(ImprintSettings.EncryptSysPwd, "ENCRYPTION-KEY-PLACEHOLDER")
            End If
        Catch ex As Exception
            MsgBox("Error while loading settings " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "TELVENEX")
        End Try

    End Sub

    ''' <summary>
    ''' Parses a socket message of "~"-separated name=value pairs into a list. On error it shows a
    ''' message and returns the pairs parsed so far.
    ''' </summary>
    Public Function ParseCommandLineArgumentsMessageFromSocket(oMsg As String) As List(Of ParsedCommandLine)
        Dim listParsedArguments As New List(Of ParsedCommandLine)
        Try
            ' Split the message on "~"
            ' we had to change from "/" to "~" because file paths have a "/" in them
            For Each eachArgument As String In oMsg.Split("~"c)

                ' Empty pieces and pieces without "=" are skipped.
                If (Not String.IsNullOrEmpty(eachArgument)) AndAlso eachArgument.Contains("=") Then
                    Dim parsed As New ParsedCommandLine
                    ' Only the first "=" splits the pair, so a value may contain further "="
                    ' signs.
                    Dim pos As Integer = eachArgument.IndexOf("=")
                    ' Pairs with nothing after "=" are dropped. For "key=", pos is 3 and Length-1
                    ' is 3, so the pair is skipped.
                    If pos < (eachArgument.Length - 1) Then
                        ' One leading "-" or "/" is stripped from the name. For "-file=C:\a.txt",
                        ' pos is 5, the name is Substring(1,4) = "file" and the value is
                        ' "C:\a.txt".
                        If eachArgument.StartsWith("-") OrElse eachArgument.StartsWith("/") Then
                            parsed.Name = eachArgument.Substring(1, pos - 1).Trim
                        Else
                            parsed.Name = eachArgument.Substring(0, pos).Trim
                        End If
                        parsed.Value = eachArgument.Substring(pos + 1).Trim
                        listParsedArguments.Add(parsed)
                    End If
                End If
            Next
            Return listParsedArguments
        Catch ex As Exception
            MsgBox("Error while parsing command line arguments. " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "TELVENEX")
            Return listParsedArguments
        End Try

    End Function

    ' ======================================================================================================
    ' Creates a copy of the report templates (rdl files) from the App's resources 
    ' into the Rdl folder
    ' ======================================================================================================
    Private Sub CopyReportTemplatesToRdlFolder()
        ' Each template is written only if its file is missing, so existing files are left as they
        ' are. An exception stops the remaining copies and only shows a message.
        Try

            Dim rdlFilePath As String = TorsatraSharedData.RdlFilesFolder & "\Part_Identification_Label.rdl"
            If Not My.Computer.FileSystem.FileExists(rdlFilePath) Then
                File.WriteAllBytes(rdlFilePath, My.Resources.Part_Identification_Label)
            End If

            rdlFilePath = TorsatraSharedData.RdlFilesFolder & "\Location_Identification_Label.rdl"
            If Not My.Computer.FileSystem.FileExists(rdlFilePath) Then
                File.WriteAllBytes(rdlFilePath, My.Resources.Location_Identification_Label)
            End If
            rdlFilePath = TorsatraSharedData.RdlFilesFolder & "\Part_Trace_By_Transaction_Date.rdl"
            If Not My.Computer.FileSystem.FileExists(rdlFilePath) Then
                File.WriteAllBytes(rdlFilePath, My.Resources.Part_Trace_By_Transaction_Date)
            End If
            rdlFilePath = TorsatraSharedData.RdlFilesFolder & "\Part_Trace_By_Transaction_Id.rdl"
            If Not My.Computer.FileSystem.FileExists(rdlFilePath) Then
                File.WriteAllBytes(rdlFilePath, My.Resources.Part_Trace_By_Transaction_Id)
            End If
        Catch ex As Exception
            MsgBox("Error while replacing report templates " & vbCrLf & ex.Message, MsgBoxStyle.Critical, "TELVENEX")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True at once if the shortcut already exists. Otherwise it writes the icon file,
    ''' builds the .lnk pointing at the setup executable, and returns False after logging any error.
    ''' </summary>
    Public Function CreateShortCut(shortcutName As String) As Boolean

        Try
            Dim appDataFolderPath = TorsatraSharedData.MainAppFolder
            If My.Computer.FileSystem.FileExists(appDataFolderPath & "\" & shortcutName & ".lnk") Then Return True

            Dim myTorsatraIcon As Icon = My.Resources.Barcode
            Dim completePathToIconFile As String = TorsatraSharedData.ConfigFilesFolder & "\AppIcon.ico"
            ' FileMode.Create overwrites any earlier icon file at this path.
            Using br As New FileStream(completePathToIconFile, FileMode.Create)
                myTorsatraIcon.Save(br)
            End Using

            Dim targetPath As String
            Dim workingDirectory As String
            Dim WSH As New IWshRuntimeLibrary.WshShell
            targetPath = TorsatraSharedData.MainAppFolder & "\Executable\Setup.exe"
            workingDirectory = TorsatraSharedData.MainAppFolder & "\Executable"
            Dim shortcut As IWshRuntimeLibrary.IWshShortcut = CType(WSH.CreateShortcut(appDataFolderPath & "\" & shortcutName & ".lnk"), IWshRuntimeLibrary.IWshShortcut)
            shortcut.TargetPath = targetPath
            ' A WindowStyle of 1 opens the target in a normal window.
            shortcut.WindowStyle = 1
            shortcut.Description = shortcutName
            shortcut.WorkingDirectory = workingDirectory
            shortcut.IconLocation = completePathToIconFile
            shortcut.Save()
            Return True
        Catch ex As Exception
            Dim msg As String = "Error while creating shortcut." & vbCrLf & ex.Message
            If ex.InnerException IsNot Nothing Then
                msg &= ": " & ex.InnerException.Message
            End If
            TorsatraSharedData.LOG_TO_FILE(msg)
            MsgBox(msg, MsgBoxStyle.Information, "TELVENEX")
            oChiv.TE(msg)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Calls the license web service and logs the outcome. Any exception is logged and turned into
    ''' Nothing, which Main treats as the service being unreachable and answers with the offline
    ''' grace-period check.
    ''' </summary>
    Private Function GetValidationMsg(oLicenseId As String) As DataTable
        Try
            Dim oSvc As New ServiceReference1.ValidateLicenseSvcSoapClient
            Dim dt As New DataTable

            dt = oSvc.ValidateLicense(oLicenseId)
            ' A non-empty result is logged with the customer id, OS name and environment info. An
            ' empty result is logged as a wrong license.
            If dt.Rows.Count > 0 Then
                If Not IsNothing(oChiv) Then  ' oChiv might not have been istantiated yet
                    oChiv.TE("WS Lic Validator --> Customer Id: " & dt(0).Item("CUSTOMER_ID") & " - " & My.Computer.Info.OSFullName & " - " & TorsatraSharedData.GetDotNetAndEnvironmentInfo)
                End If
            Else
                If Not IsNothing(oChiv) Then
                    oChiv.TE("WS Lic Validator returned 0 rows/wrong lic")
                End If
            End If
            Return dt
        Catch ex As Exception
            'we have been returning 1 and raising a msg box, this not a good idea when you push out fixes during the night, many invalid programming errors were reported
            'the concern was that if a customer did not perform a ws check, who shut down the program? Here there is a problem
            ' 1) PROGRAM ERRORS MUST NOT SHUT DOWN THE PROGRAM
            ' 2) EVEN IF LIC FAILS IN PRODUCTION THERE IS DOUBLE PROTECTION WITH SETTINGS LIC ID AND PERIODIC RECHECK IN ORDER
            ' NOT TO SHUT DOWN THE PROGRAM IN CASE OF A PROGRAMMING ERROR

            If Not IsNothing(oChiv) Then
                oChiv.TE("WS Lic Validator Error. - " & ex.Message)
            End If

            ' Returning Nothing instead of throwing lets Main keep running on the offline
            ' fallback.
            Return Nothing
        End Try

    End Function


End Module

#Region "service reference stuff"
Namespace ServiceReference1
''' <summary>
''' Service contract used by the SOAP client in GetValidationMsg. The configuration name links it to
''' endpoint settings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
<System.ServiceModel.ServiceContractAttribute(Namespace:="http://telvenex.com", ConfigurationName:="ServiceReference1.ValidateLicenseSvcSoap")> _
Public Interface ValidateLicenseSvcSoap

    ''' <summary>
    ''' Sends the license id and receives a DataTable. Main reads its first row's COMMENTS column,
    ''' and GetValidationMsg logs its CUSTOMER_ID.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://telvenex.com/ValidateLicense", ReplyAction:="*")> _
    <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)> _
    Function ValidateLicense(ByVal contractId As String) As System.Data.DataTable

    ''' <summary>
    ''' Task-based form of the same operation, using the same SOAP action.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://telvenex.com/ValidateLicense", ReplyAction:="*")> _
    Function ValidateLicenseAsync(ByVal contractId As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)

End Interface
End Namespace
#End Region
