'Update check: compares the running app, the add-ons and the dashboards with the update containers' blobs and starts the download.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports JallaTro

''' <summary>
''' Checks the three update containers against the running app and the local folders, then hands
''' what it found to the download form. Set oCALLING_FORM, and oPromptForDownload if needed, before
''' calling CheckIfMainAppOrAddOnsNewVersionIsAvailable.
''' </summary>
Public Class AppVersionCtrol
    Public Property oCALLING_FORM As Form
    ''' <summary>
    ''' When False, no yes/no question is asked, and the download form opens as soon as anything
    ''' newer is found.
    ''' </summary>
    Public Property oPromptForDownload As Boolean = True

    ''' <summary>
    ''' Builds three flags (newer main app, newer add-ons, newer dashboards). It then either reports
    ''' that everything is up to date or opens the download form with those flags. Any exception
    ''' ends in one error message and nothing is downloaded, for example an unreachable container, a
    ''' relative or empty container URL, or a listing error.
    ''' </summary>
    Public Sub CheckIfMainAppOrAddOnsNewVersionIsAvailable()
        Try
            Dim oMainAppBlobName As String = Nothing
            ' oMainAppBlobName is filled ByRef with the name of the zip that holds the highest
            ' version. It stays Nothing when no blob name matches the pattern.
            Dim oNewestVersion As Version = GetNewestMainAppVersion(GetBlobs(My.Settings.AzureContainerMainAppUpdateUrl).Select(Function(b) b.Name), TorsatraSharedData.MainAppName, oMainAppBlobName)
            ' When no blob matches, oNewestVersion is Nothing, which counts as no new main app
            ' rather than as an error.
            Dim oNewMainApp As Boolean = oNewestVersion IsNot Nothing AndAlso oNewestVersion > TorsatraSharedData.MainAppVersion
            Dim oNewAddOns As Boolean = HasNewerBlobs(My.Settings.AzureContainerTrialAddOnsUpdateUrl, TorsatraSharedData.TrialAddOnsFolder)
            ' The custom add-ons container is optional. A blank setting skips it, and the trial
            ' result alone decides oNewAddOns.
            If String.IsNullOrWhiteSpace(My.Settings.AzureContainerCustomAddOnsUpdateUrl) = False Then
                ' Or-ing with the earlier value keeps a newer trial add-on counted even when no
                ' custom add-on is newer.
                oNewAddOns = HasNewerBlobs(My.Settings.AzureContainerCustomAddOnsUpdateUrl, TorsatraSharedData.CustomAddOnsFolder) Or oNewAddOns
            End If
            Dim oNewDashboards As Boolean = HasNewerBlobs(My.Settings.AzureContainerRevealStdDashboardsUpdateUrl, TorsatraSharedData.RevealDashboardsForGridsTemplatesFolder)

            If Not (oNewMainApp Or oNewAddOns Or oNewDashboards) Then
                MsgBox("You are running the latest version (" & TorsatraSharedData.MainAppVersion.ToString & ")." & vbNewLine & "Add-Ons and Dashboards are up to date.", vbInformation, "BMS365")
                Exit Sub
            End If
            If oPromptForDownload Then
                ' Lists only the kinds that are newer. With only dashboards newer, the text is
                ' "New updates are available:" followed by "- Dashboards". The main-app line reads
                ' oNewestVersion only when oNewMainApp is True, so it is never Nothing there.
                Dim oMsg As String = "New updates are available:" &
                    If(oNewMainApp, vbNewLine & "- " & TorsatraSharedData.MainAppName & " " & oNewestVersion.ToString, "") &
                    If(oNewAddOns, vbNewLine & "- Add-Ons", "") & If(oNewDashboards, vbNewLine & "- Dashboards", "") &
                    vbNewLine & vbNewLine & "Download now?"
                If MsgBox(oMsg, vbYesNo Or vbQuestion, "BMS365") <> MsgBoxResult.Yes Then Exit Sub
            End If

            ' The form receives every folder and container URL and the three flags.
            ' BlobToDownloadName is the zip chosen by GetNewestMainAppVersion, or Nothing when the
            ' main app is not newer.
            Dim oDownloadForm As New FDownloadUpdateAzure With {
                .oCALLING_FORM = oCALLING_FORM,
                .oParentAppMainFolder = TorsatraSharedData.MainAppFolder,
                .oParentAppBackupsFolder = TorsatraSharedData.BackupsFolder,
                .oTrialAddOnsFolder = TorsatraSharedData.TrialAddOnsFolder,
                .oCustomAddOnsFolder = TorsatraSharedData.CustomAddOnsFolder,
                .oRevealDashboardsTemplatesFolder = TorsatraSharedData.RevealDashboardsForGridsTemplatesFolder,
                .oAzureContainerMainAppUpdateUrl = My.Settings.AzureContainerMainAppUpdateUrl,
                .oAzureContainerTrialAddOnsUpdateUrl = My.Settings.AzureContainerTrialAddOnsUpdateUrl,
                .oAzureContainerCustomAddOnsUpdateUrl = My.Settings.AzureContainerCustomAddOnsUpdateUrl,
                .oAzureContainerRevealStdDashboardsUpdateUrl = My.Settings.AzureContainerRevealStdDashboardsUpdateUrl,
                .NewMainAppVersionAvailable = oNewMainApp,
                .NewAddOnsAvailable = oNewAddOns,
                .NewDashboardsAvailable = oNewDashboards,
                .BlobToDownloadName = oMainAppBlobName}
            ' The worker is started before ShowDialog because ShowDialog blocks until the form
            ' closes.
            oDownloadForm.BGW_Download.RunWorkerAsync()
            oDownloadForm.ShowDialog()

        Catch ex As Exception
            MsgBox("Error while checking for updates" & vbNewLine & ex.Message, vbCritical, "BMS365")
        End Try
    End Sub

    ''' <summary>
    ''' Accepts names of the form &lt;app name&gt;_&lt;version&gt;.zip, ignoring case, with two to
    ''' four numeric parts. Version compares part by part, so "App_2.10.0.zip" beats "App_2.9.5.zip"
    ''' because 10 &gt; 9, where a text comparison would pick 2.9.5. Non-matching names such as
    ''' "App_beta.zip" are skipped. oNewestBlobName is only written when a new best is found, so
    ''' with no match it keeps the value passed in.
    ''' </summary>
    Friend Shared Function GetNewestMainAppVersion(oBlobNames As IEnumerable(Of String), oMainAppName As String, ByRef oNewestBlobName As String) As Version
        Dim oNewest As Version = Nothing
        For Each oName As String In oBlobNames
            ' Regex.Escape makes any dot or other pattern character in the app name match
            ' literally.
            Dim oMatch As Match = Regex.Match(oName, "^" & Regex.Escape(oMainAppName) & "_(\d+(\.\d+){1,3})\.zip$", RegexOptions.IgnoreCase)
            If oMatch.Success Then
                Dim oVersion As Version = Version.Parse(oMatch.Groups(1).Value)
                If oNewest Is Nothing OrElse oVersion > oNewest Then
                    oNewest = oVersion
                    oNewestBlobName = oName
                End If
            End If
        Next
        Return oNewest
    End Function

    ''' <summary>
    ''' Only names with the add-on prefix, or ending in "rdash", "dei" or "bsv", are considered; any
    ''' other blob always returns False. A local copy is out of date when it is missing, or when its
    ''' creation time is earlier than the blob's last-modified time.
    ''' </summary>
    Friend Shared Function IsNewerThanLocalFile(oBlobName As String, oBlobLastModified As Date, oFolder As String) As Boolean
        If Not (oBlobName.StartsWith("BMSAddOn") Or oBlobName.EndsWith("rdash") Or oBlobName.EndsWith("dei") Or oBlobName.EndsWith("bsv")) Then Return False
        ' The folder and name are joined with a backslash: folder "C:\AddOns" and blob "X.dei"
        ' give "C:\AddOns\X.dei".
        Dim oLocalFile As String = oFolder & "\" & oBlobName
        Return Not File.Exists(oLocalFile) OrElse File.GetCreationTime(oLocalFile) < oBlobLastModified
    End Function

    Private Shared Function HasNewerBlobs(oContainerUrl As String, oFolder As String) As Boolean
        ' Any stops at the first blob that IsNewerThanLocalFile accepts. The result says only that
        ' some file is newer, not which one.
        Return GetBlobs(oContainerUrl).Any(Function(b) IsNewerThanLocalFile(b.Name, b.Properties.LastModified.Value.DateTime, oFolder))
    End Function

    ''' <summary>
    ''' Lists every blob of the container into memory. With MaxRetries set to 1, a failing request
    ''' is retried once before the exception reaches the caller's Try.
    ''' </summary>
    Private Shared Function GetBlobs(oContainerUrl As String) As List(Of BlobItem)
        Dim oOptions As New BlobClientOptions
        oOptions.Retry.MaxRetries = 1
        Return New BlobContainerClient(New Uri(oContainerUrl), oOptions).GetBlobs().ToList
    End Function
End Class
