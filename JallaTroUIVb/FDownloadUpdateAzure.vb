Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models

''' <summary>
''' Downloads application updates from Azure Blob Storage containers on a background worker and
''' installs them locally. The DoWork handler saves the main application archive in the backups
''' folder and extracts it over the main folder. It then copies new or changed add-on and dashboard
''' files from their own containers, stopping at the first stage that fails. Status text and
''' percentages reach the form through ReportProgress, and a zero percentage hides the bar. The
''' completion handler closes this form and, only when DoWork stored True as its result, asks for a
''' relaunch and closes the calling form.
''' </summary>
Public Class FDownloadUpdateAzure
    Public Property oParentAppMainFolder As String
    Public Property oParentAppBackupsFolder As String
    Public Property oCustomAddOnsFolder As String
    Public Property oTrialAddOnsFolder As String
    Public Property oRevealDashboardsTemplatesFolder As String
    Public Property oAzureContainerMainAppUpdateUrl As String
    Public Property oAzureContainerTrialAddOnsUpdateUrl As String
    Public Property oAzureContainerRevealStdDashboardsUpdateUrl As String
    Public Property oAzureContainerCustomAddOnsUpdateUrl As String
    ''' <summary>
    ''' These three flags choose which stages DoWork runs, in the fixed order main app, then
    ''' add-ons, then dashboards.
    ''' </summary>
    Public Property NewMainAppVersionAvailable As Boolean = False
    Public Property NewAddOnsAvailable As Boolean = False
    Public Property NewDashboardsAvailable As Boolean = False
    Public Property oCALLING_FORM As Form
    ''' <summary>
    ''' The blob name is also used as the file name of the archive inside the backups folder.
    ''' </summary>
    Public Property BlobToDownloadName As String
    Private Property UnzippedFileOk As Boolean
    ''' <summary>
    ''' Set during the download and read later by UnzipFile and by the completion handler, which
    ''' deletes this file when the run is cancelled.
    ''' </summary>
    Private Property oZipFileCompletePath As String

    Public ProgressHandler As Progress(Of Integer)

    ''' <summary>
    ''' Main worker body: each stage that fails leaves e.Result unset, and the completion handler
    ''' reads that as "not ready".
    ''' </summary>
    Public Sub BlobDownload_Dec2022(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BGW_Download.DoWork
        Try
            If NewMainAppVersionAvailable Then

                Dim BlobContainerClient As BlobContainerClient = New BlobContainerClient(New Uri(oAzureContainerMainAppUpdateUrl))
                ' The archive is found by exact name match over a listing of the whole container.
                Dim ZipBlob As BlobItem = BlobContainerClient.GetBlobs.FirstOrDefault(Function(x) x.Name = BlobToDownloadName)
                If IsNothing(ZipBlob) = False Then
                    ' The property itself is changed, so the trailing backslash stays for later
                    ' runs.
                    If oParentAppBackupsFolder.EndsWith("\") = False Then
                        oParentAppBackupsFolder = oParentAppBackupsFolder & "\"
                    End If
                    oZipFileCompletePath = oParentAppBackupsFolder & BlobToDownloadName
                    ' Deleting first means the OpenOrCreate stream below starts from an empty file
                    ' and leaves no older bytes behind.
                    If System.IO.File.Exists(oZipFileCompletePath) Then
                        System.IO.File.Delete(oZipFileCompletePath)
                    End If
                    BGW_Download.ReportProgress(0, "Downloading upgrade to " & vbNewLine & oParentAppMainFolder & vbNewLine & "Please wait...")
                    Using downloadResponse As BlobDownloadInfo = BlobContainerClient.GetBlobClient(ZipBlob.Name).Download().Value
                        ' VB array bounds are upper indices, so this buffer holds 8193 bytes and
                        ' each Read asks for that many.
                        Dim bytes() As Byte = New Byte(8192) {}
                        Dim bytesToDownload As Long = downloadResponse.ContentLength
                        Dim totalReadSoFar As Integer = 0
                        Dim readLastTime As Integer = 1
                        Dim percent As Integer
                        Using fileStream As New System.IO.FileStream(oZipFileCompletePath, IO.FileMode.OpenOrCreate)
                            ' readLastTime starts at 1 so the loop body runs at least once; the
                            ' final Read returns 0, which writes nothing and reports 100 percent
                            ' once more.
                            While readLastTime > 0
                                readLastTime = downloadResponse.Content.Read(bytes, 0, bytes.Length)
                                fileStream.Write(bytes, 0, readLastTime)
                                totalReadSoFar += readLastTime
                                ' The Double quotient is rounded into an Integer. For example,
                                ' 4,194,304 of 8,388,608 bytes gives 0.5 * 100 = 50.
                                percent = (totalReadSoFar / bytesToDownload) * 100
                                ' Sizes are shown in megabytes to one decimal place, so a
                                ' ContentLength of 52,428,800 is shown as "50.0 Mb".
                                BGW_Download.ReportProgress(percent, "Total to Download: " & (bytesToDownload / 1024 / 1024).ToString("N1") & " Mb" & vbNewLine & "Remaining: " & ((bytesToDownload - totalReadSoFar) / 1024 / 1024).ToString("N1") & " Mb")
                            End While
                        End Using
                    End Using
                Else
                    ' Without the archive nothing is unzipped, so the installed version stays as it is.
                    Throw New FileNotFoundException("The upgrade file " & BlobToDownloadName & " was not found.")
                End If
                ' Each pause keeps the previous status message on screen for that long before the
                ' next one replaces it.
                Thread.Sleep(1500)
                BGW_Download.ReportProgress(0, "Unzipping upgrade file to: " & vbNewLine & oParentAppMainFolder)
                Thread.Sleep(2000)
                BGW_Download.ReportProgress(0, "Almost ready...")
                Thread.Sleep(2000)
                UnzipFile()
                ' UnzipFile only reports its failure through this flag, so the add-on and
                ' dashboard stages are skipped after a failed extraction.
                If Not UnzippedFileOk Then Exit Sub

            End If
            If NewAddOnsAvailable Then
                BGW_Download.ReportProgress(0, "Upgrading Add-Ons...")
                ' The trial container is always processed, while the custom container is only
                ' processed when its URL is not blank.
                If Not DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerTrialAddOnsUpdateUrl, oTrialAddOnsFolder) Then Exit Sub
                If String.IsNullOrWhiteSpace(oAzureContainerCustomAddOnsUpdateUrl) = False Then
                    If Not DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerCustomAddOnsUpdateUrl, oCustomAddOnsFolder) Then Exit Sub
                End If
            End If
            If NewDashboardsAvailable Then
                BGW_Download.ReportProgress(0, "Upgrading Dashboards...")
                If Not DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerRevealStdDashboardsUpdateUrl, oRevealDashboardsTemplatesFolder) Then Exit Sub
            End If
            ' Only a download that got here is reported as ready (an error or an early exit leaves the result empty).
            e.Result = True
        Catch ex As Exception
            MsgBox("Error while downloading upgrade" & vbNewLine & "Please exit the application and try again." & vbNewLine & ex.Message, vbCritical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Like the handler above, but the blob is copied with DownloadTo and no percentage is
    ''' reported. A missing archive still leads to an unzip attempt, the helper results do not stop
    ''' later stages, and e.Result is never set.
    ''' </summary>
    Private Sub BGW_Download_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Try
            If NewMainAppVersionAvailable Then

                Dim BlobContainerClient As BlobContainerClient = New BlobContainerClient(New Uri(oAzureContainerMainAppUpdateUrl))
                Dim ZipBlob As BlobItem = BlobContainerClient.GetBlobs.FirstOrDefault(Function(x) x.Name = BlobToDownloadName)
                If IsNothing(ZipBlob) = False Then
                    If oParentAppBackupsFolder.EndsWith("\") = False Then
                        oParentAppBackupsFolder = oParentAppBackupsFolder & "\"
                    End If
                    oZipFileCompletePath = oParentAppBackupsFolder & BlobToDownloadName
                    If System.IO.File.Exists(oZipFileCompletePath) Then
                        System.IO.File.Delete(oZipFileCompletePath)
                    End If
                    BGW_Download.ReportProgress(0, "Downloading upgrade to " & vbNewLine & oParentAppMainFolder & vbNewLine & "Please wait...")
                    Dim blobClient As BlobClient = BlobContainerClient.GetBlobClient(ZipBlob.Name)
                    Dim fileStream As IO.FileStream = File.OpenWrite(oZipFileCompletePath)
                    blobClient.DownloadTo(fileStream)
                    fileStream.Close()
                End If
                Thread.Sleep(1500)
                BGW_Download.ReportProgress(0, "Unzipping upgrade file to: " & vbNewLine & oParentAppMainFolder)
                Thread.Sleep(2000)
                BGW_Download.ReportProgress(0, "Almost ready...")
                Thread.Sleep(2000)
                UnzipFile()

            End If
            If NewAddOnsAvailable Then
                BGW_Download.ReportProgress(0, "Upgrading Add-Ons...")
                DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerTrialAddOnsUpdateUrl, oTrialAddOnsFolder)
                If String.IsNullOrWhiteSpace(oAzureContainerCustomAddOnsUpdateUrl) = False Then
                    DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerCustomAddOnsUpdateUrl, oCustomAddOnsFolder)
                End If
            End If
            If NewDashboardsAvailable Then
                BGW_Download.ReportProgress(0, "Upgrading Dashboards...")
                DownloadAddOnsOrRevealDashboardsUpdates(oAzureContainerRevealStdDashboardsUpdateUrl, oRevealDashboardsTemplatesFolder)
            End If

        Catch ex As Exception
            MsgBox("Error while downloading upgrade" & vbNewLine & "Please exit the application and try again." & vbNewLine & ex.Message, vbCritical, "BMS365")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True after every matching blob has been checked, and False after showing a message
    ''' box if anything throws.
    ''' </summary>
    Public Function DownloadAddOnsOrRevealDashboardsUpdates(AzureContainerUrl As String, DestinationFolder As String) As Boolean
        Try
            Dim BlobContainerClient As BlobContainerClient = New BlobContainerClient(New Uri(AzureContainerUrl))
            ' Only names starting with "BMSAddOn", or ending in "rdash", "dei" or "bsv", are
            ' copied; other blobs in the container are ignored.
            Dim ZipBlobs As System.Collections.Generic.IEnumerable(Of BlobItem) = BlobContainerClient.GetBlobs.Where(Function(x) x.Name.StartsWith("BMSAddOn") Or
                                                x.Name.EndsWith("rdash") Or
                                                x.Name.EndsWith("dei") Or
                                                x.Name.EndsWith("bsv"))
            For Each Blob As BlobItem In ZipBlobs
                Dim oDestinationFile As String = DestinationFolder & "\" & Blob.Name
                ' The blob's modification time becomes the local file's creation time below, so it
                ' serves as the version stamp for later runs.
                Dim oBlobLastModified As Date = Blob.Properties.LastModified.Value.DateTime
                If System.IO.File.Exists(oDestinationFile) Then
                    ' A file is downloaded again only when the blob changed after the stamp was
                    ' written. For example, a file stamped T is skipped while the blob's
                    ' LastModified is still T.
                    If File.GetCreationTime(oDestinationFile) < oBlobLastModified Then
                        Thread.Sleep(1000)
                        BGW_Download.ReportProgress(0, "Upgrading Add-Ons/Dashboards: " & Blob.Name)
                        BlobContainerClient.GetBlobClient(Blob.Name).DownloadTo(oDestinationFile)
                        File.SetCreationTime(oDestinationFile, oBlobLastModified)
                    End If
                Else
                    Thread.Sleep(1000)
                    BGW_Download.ReportProgress(0, "Upgrading Add-Ons/Dashboards: " & Blob.Name)
                    BlobContainerClient.GetBlobClient(Blob.Name).DownloadTo(oDestinationFile)
                    File.SetCreationTime(oDestinationFile, oBlobLastModified)
                End If


            Next
            Return True
        Catch ex As Exception
            MsgBox("Error while downloading Add-ons/Dashboards updates. " & vbNewLine & ex.Message, vbCritical, "BMS365")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Closes this form in every case. The success message appears and the calling form closes only
    ''' for a run that was not cancelled and whose result is True.
    ''' </summary>
    Private Sub BGW_Download_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGW_Download.RunWorkerCompleted
        Try
            ' A cancelled run may leave a partial archive, so it is removed before the user is
            ' told.
            If e.Cancelled Then
                If System.IO.File.Exists(oZipFileCompletePath) Then
                    System.IO.File.Delete(oZipFileCompletePath)
                End If
                MessageBox.Show("Download aborted!", "Aborted", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ProgressBarDownload.Value = 0
            End If
            Me.Opacity = 0
            Me.Close()
            ' OrElse keeps e.Result from being read on a cancelled run, where reading it throws.
            ' CBool of an unset result gives False.
            If e.Cancelled OrElse Not CBool(e.Result) Then Exit Sub
            MsgBox("The upgrade file(s) has been downloaded and the version is now ready." & vbNewLine & "Please re-launch the app.", vbInformation, "BMS365")
            oCALLING_FORM.Close()
        Catch ex As Exception
            MsgBox("There was a problem downloading the upgrade" & vbNewLine & "Please re-launch the app and try again", vbCritical, "BMS365")
        End Try
    End Sub
    Private Sub BGW_Download_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BGW_Download.ProgressChanged
        ' Status-only reports pass 0, which hides the bar instead of showing it empty.
        If e.ProgressPercentage = 0 Then
            ProgressBarDownload.Visible = False
        Else
            ProgressBarDownload.Visible = True
        End If
        lblStatus.Text = e.UserState.ToString
        Me.ProgressBarDownload.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' UnzippedFileOk is cleared first so that any exception leaves it False for the caller to
    ''' check.
    ''' </summary>
    Private Sub UnzipFile()
        Try
            UnzippedFileOk = False
            Dim ObsoletedExecFolder As String = oParentAppMainFolder & "\Excecutables"
            ' Both executable folders are removed with their contents, because
            ' ZipFile.ExtractToDirectory throws when a file it would write already exists.
            If My.Computer.FileSystem.DirectoryExists(ObsoletedExecFolder) Then
                System.IO.Directory.Delete(ObsoletedExecFolder, True)
            End If
            ObsoletedExecFolder = oParentAppMainFolder & "\Executable"
            If My.Computer.FileSystem.DirectoryExists(ObsoletedExecFolder) Then
                System.IO.Directory.Delete(ObsoletedExecFolder, True)
            End If
            ZipFile.ExtractToDirectory(oZipFileCompletePath, oParentAppMainFolder)
            UnzippedFileOk = True
        Catch ex As Exception
            MsgBox("Error while unzipping file" & vbNewLine & ex.Message, vbCritical, "BMS365")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text after the last slash or backslash, for example "C:\a\b.zip" gives "b.zip".
    ''' A path with no separator comes back whole, because LastIndexOf gives -1 and the substring
    ''' starts at 0. Empty or Nothing input gives "".
    ''' </summary>
    Private Function GetFileNameOnly(aFullPath As String) As String
        Try
            GetFileNameOnly = ""
            If aFullPath.Length > 0 Then
                aFullPath = aFullPath.Replace("\", "/")
                GetFileNameOnly = aFullPath.Substring(aFullPath.LastIndexOf("/") + 1)
            End If
        Catch ex As Exception
            GetFileNameOnly = ""
        End Try
    End Function

    ''' <summary>
    ''' Downloads the archive in ranged blocks of at most 1 MB and writes each block at its offset
    ''' in the file. A 2.5 MB blob is fetched as 1 MB, 1 MB and then 0.5 MB.
    ''' </summary>
    Public Sub BlobDownload_OLD(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim BlobContainerClient As BlobContainerClient = New BlobContainerClient(New Uri(oAzureContainerMainAppUpdateUrl))
        Dim ZipBlob As BlobItem = BlobContainerClient.GetBlobs.FirstOrDefault(Function(x) x.Name = BlobToDownloadName)

        If IsNothing(ZipBlob) = False Then
            If oParentAppBackupsFolder.EndsWith("\") = False Then
                oParentAppBackupsFolder = oParentAppBackupsFolder & "\"
            End If
            oZipFileCompletePath = oParentAppBackupsFolder & BlobToDownloadName
            If System.IO.File.Exists(oZipFileCompletePath) Then
                System.IO.File.Delete(oZipFileCompletePath)
            End If
            BGW_Download.ReportProgress(0, "Downloading upgrade to " & vbNewLine & oParentAppMainFolder & vbNewLine & "Please wait...")
            Dim blobClient As BlobClient = BlobContainerClient.GetBlobClient(ZipBlob.Name)
            ' Set block size to 1 MB (can be in range of 1-4 MB)
            Dim blockSize As Integer = 1024 * 1024
            ' Get the full length of the blob
            Dim length As Long = (blobClient.GetProperties().Value.ContentLength)
            Dim blobFullLength As Long = length
            Dim position As Long = 0
            ' Create new file to write to
            Dim fileStream As IO.FileStream = File.OpenWrite(oZipFileCompletePath)

            While length > 0
                ' reduce block size if length is smaller
                Dim currentBlockSize As Integer = CType(Math.Min(blockSize, length), Integer)
                ' The array has one element more than the block, and only the first
                ' currentBlockSize bytes are written to the file.
                Dim blockBytes(currentBlockSize) As Byte
                Using memoryStream As New IO.MemoryStream
                    ' get the next block
                    blobClient.DownloadStreaming(New BlobDownloadOptions With {.Range = New Azure.HttpRange(position, currentBlockSize)}).Value.Content.CopyTo(memoryStream)
                    memoryStream.Position = 0
                    memoryStream.Read(blockBytes, 0, currentBlockSize)
                    ' write to the file opened above
                    fileStream.Position = position
                    fileStream.Write(blockBytes, 0, currentBlockSize)

                    position += currentBlockSize
                    length -= currentBlockSize
                    If blobFullLength <= 0 Then
                        blobFullLength = 1
                    End If
                    ' The remaining count is rounded to whole megabytes. After the first block of
                    ' a 2,621,440-byte blob the bar shows 40 percent, and 1.5 remaining is rounded
                    ' to 2 because CInt rounds halves to even.
                    BGW_Download.ReportProgress((position / blobFullLength * 100), "Total Remaining: " & CInt(length / blockSize) & " Mb")
                End Using
            End While
            fileStream.Close()
        End If


    End Sub

    ''' <summary>
    ''' Downloads the named blob from the main app container into the application's own folder and
    ''' can be cancelled with the token.
    ''' </summary>
    Public Async Function DownloadAsync(imgName As String, cancelToken As CancellationToken) As Task
        Try
            Dim AzureContainer As BlobContainerClient = New BlobContainerClient(New Uri(oAzureContainerMainAppUpdateUrl))
            Dim ZipBlob As BlobClient = AzureContainer.GetBlobClient(imgName)

            Using fileStream As System.IO.FileStream = File.OpenWrite(My.Application.Info.DirectoryPath & "\" & imgName)
                Await ZipBlob.DownloadToAsync(fileStream, cancelToken)
            End Using
        Catch ex As OperationCanceledException
            ' Cancellation is thrown again as a new exception with a fixed message. Other
            ' exceptions reach the caller unchanged.
            Throw New OperationCanceledException("DownloadAsync canceled")
        End Try
    End Function

End Class
