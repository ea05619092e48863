Imports System.ComponentModel
Imports System.IO
Imports System.Net

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The download stage. Packages the server does not hold are dropped, the rest are downloaded
    ''' one after another from SourcePath into the download folder, then DownloadFileUnzip takes
    ''' over. The two flags come from jkHandleDowork and change nothing here.
    ''' </summary>
    Private Sub downloadfilesjk(ByVal backupFiles As ArrayList, ByVal downloadFiles As ArrayList, ByVal flag1 As Boolean, ByVal flag2 As Boolean)
        Try
            emailmsg.AppendLine("4. DOWNLOAD START. " & DateTime.Now.ToString())
            File.AppendAllText(Logfilename, vbCrLf & "4. DOWNLOAD START. " & DateTime.Now.ToString)
            Dim availableFiles As New ArrayList(downloadFiles)
            RemoveUnavailablePackages(availableFiles, SourcePath)
            For Each fileName As String In downloadFiles
                If Not availableFiles.Contains(fileName) Then installAllFile.Remove(DownloadedPackagePath(fileName))
            Next
            Label10.Visible = True
            lbtotalfile.Visible = True
            labdwnstatus.Visible = True
            lbdownloaded.Visible = True
            Label14.Visible = True
            lbremain.Visible = True
            lbtotalfile.Text = availableFiles.Count
            DownloadNextPackage(availableFiles, 0)
        Catch ex As OperationCanceledException
            FinishCanceledUpdate()
        End Try
    End Sub

    Private Function DownloadedPackagePath(ByVal fileName As String) As String
        Return My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + fileName
    End Function

    ''' <summary>
    ''' Downloads downloadFiles(index) through _activeDownloadClient, so a cancel stops it, and goes
    ''' on to the next one when it completes. A package that fails to download is not installed.
    ''' </summary>
    Private Sub DownloadNextPackage(ByVal downloadFiles As ArrayList, ByVal index As Integer)
        lbdownloaded.Text = index
        lbremain.Text = downloadFiles.Count - index
        If index >= downloadFiles.Count Then
            lbdwstatusImg.Image = My.Resources.i1
            emailmsg.AppendLine("5. DOWNLOAD COMPLETED. " & DateTime.Now.ToString())
            File.AppendAllText(Logfilename, vbCrLf & "5. DOWNLOAD COMPLETED. " & DateTime.Now.ToString)
            DownloadFileUnzip()
            Return
        End If

        Dim fileName As String = Convert.ToString(downloadFiles(index))
        Dim client As New WebClient()
        _activeDownloadClient = client
        lbxStatus.Text = "Downloading " & fileName & "..."
        AddHandler client.DownloadProgressChanged, Sub(sender As Object, e As DownloadProgressChangedEventArgs) Me.BeginInvoke(New DownloadProgressChangedEventHandler(AddressOf DownloadProgress), sender, e)
        AddHandler client.DownloadFileCompleted,
            Sub(sender As Object, e As AsyncCompletedEventArgs) Me.BeginInvoke(New MethodInvoker(Sub() PackageDownloaded(downloadFiles, index, fileName, e)))
        client.DownloadFileAsync(New Uri(SourcePath & fileName), DownloadedPackagePath(fileName))
    End Sub

    ''' <summary>
    ''' Runs on this form's thread, as the progress does: Mono raises WebClient's events on the
    ''' first UI thread.
    ''' </summary>
    Private Sub PackageDownloaded(ByVal downloadFiles As ArrayList, ByVal index As Integer, ByVal fileName As String, ByVal e As AsyncCompletedEventArgs)
        _activeDownloadClient = Nothing
        If _stopRequested OrElse e.Cancelled Then
            FinishCanceledUpdate()
            Return
        End If
        If e.Error IsNot Nothing Then
            SafeLog(e.Error, "FrmUpdationStart_PackageDownloaded_" & fileName)
            installAllFile.Remove(DownloadedPackagePath(fileName))
            Try : File.Delete(DownloadedPackagePath(fileName)) : Catch : End Try
        Else
            File.AppendAllText(Logfilename, vbCrLf & "Downloaded package: " & fileName)
        End If
        DownloadNextPackage(downloadFiles, index + 1)
    End Sub

    Private Function VerifyUpdateFileAvailable(ByVal url As String) As Boolean
        Return Repair.UrlFileExists(url)
    End Function

    ''' <summary>
    ''' The local updater.xml takes the server's entry for a package the server does not hold, so
    ''' the package is not asked for again.
    ''' </summary>
    Private Sub MarkSkippedPackageAsCurrent(ByVal packageName As String)
        Try
            Dim localManifest As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            PackageManifestPromoter.WriteMergedManifest(localManifest, Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml"), {packageName}, localManifest)
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_MarkSkippedPackageAsCurrent")
        End Try
    End Sub
End Class
