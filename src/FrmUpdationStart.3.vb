' Drives the middle of an update, from the finished manifest download to the start of package
' downloading, and handles cancelling it. DownloadFileCallBack2 compares the downloaded
' updater.xml with the installed one. It fills jkBackupFile, a local name list and installAllFile
' with package names that pass IsPlainPackageFileName and ShouldProcessPackage. It then starts a
' thread whose jkHandleDowork posts downloadfilesjk back to the form's thread. Cancelling works
' through the shared _stopRequested flag: RequestUpdaterCancel only sets it and cancels
' _activeDownloadClient, and loops that poll it call FinishCanceledUpdate, which cleans up and
' ends the process.
Imports System.Net
Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.ServiceProcess
Imports System.Linq

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns every file in the application folder, top level only, whose base name matches an
    ''' entry in jkBackupFile, whatever its extension, except .old, .bak and .zip files. For
    ''' example, the entry "Report.zip" gives the pattern "Report.*", which can match Report.exe and
    ''' Report.dll but not Report.bak. An exception, or a cancel request during the loop, returns
    ''' only the files gathered so far.
    ''' </summary>
    Private Function GetBackupCandidateFiles() As String()
        Dim backupFiles As New List(Of String)()
        ' Full paths are compared case-insensitively, so two entries with the same base name, such
        ' as A.zip and A.dat, add each matching file once.
        Dim seenFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Try
            For Each backupFileItem As Object In jkBackupFile
                If _stopRequested Then
                    Exit For
                End If

                Dim backupFileName As String = Convert.ToString(backupFileItem)
                If String.IsNullOrWhiteSpace(backupFileName) Then
                    Continue For
                End If

                ' Only the base name is searched, so a package entry finds the installed files
                ' that share its name under any extension.
                Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(backupFileName)
                If String.IsNullOrWhiteSpace(fileNameWithoutExtension) Then
                    Continue For
                End If

                For Each candidateFile As String In Directory.GetFiles(My.Application.Info.DirectoryPath, fileNameWithoutExtension & ".*", SearchOption.TopDirectoryOnly)
                    Dim extension As String = Path.GetExtension(candidateFile).ToLowerInvariant()

                    ' Files with these extensions are left out of the candidate list.
                    If extension = ".old" OrElse extension = ".bak" Then
                        Continue For
                    End If

                    ' Zip files are also left out, so a package archive with the same base name
                    ' never becomes a backup candidate.
                    If extension = ".zip" Then
                        Continue For
                    End If

                    If seenFiles.Add(candidateFile) Then
                        backupFiles.Add(candidateFile)
                    End If
                Next
            Next
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_GetBackupCandidateFiles")
        End Try

        Return backupFiles.ToArray()
    End Function

    ''' <summary>
    ''' Repeated calls do nothing once _cancelInProgress is set. This method only raises the flags
    ''' and cancels an active download. Cleanup and exit happen later in FinishCanceledUpdate, when
    ''' a loop or the download callback sees _stopRequested.
    ''' </summary>
    Private Sub RequestUpdaterCancel()
        If _cancelInProgress Then
            Return
        End If

        _cancelInProgress = True
        _stopRequested = True

        ' The UI changes sit in their own Try block, so a failure there still lets the download be
        ' cancelled below. DoEvents lets the new status text paint.
        Try
            btnDiscard.Enabled = False
            lbxStatus.Text = "Canceling update..."
            lbvstatus.Text = "Canceling update..."
            PictureBox1.Visible = True
            lbpercent.Visible = False
            ProgressBar2.Visible = False
            Application.DoEvents()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_RequestUpdaterCancel_UI")
        End Try

        Try
            ' After CancelAsync, a WebClient completes with Cancelled set. DownloadFileCallBack2
            ' treats that, or the raised flag, as a cancellation.
            If _activeDownloadClient IsNot Nothing AndAlso _activeDownloadClient.IsBusy Then
                _activeDownloadClient.CancelAsync()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_RequestUpdaterCancel_Download")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the cancel flag into an OperationCanceledException, so code that runs in a long
    ''' sequence can stop by unwinding instead of polling at each step.
    ''' </summary>
    Private Sub ThrowIfUpdateCanceled()
        If _stopRequested Then
            Throw New OperationCanceledException("Update canceled by user.")
        End If
    End Sub

    ''' <summary>
    ''' Each cleanup step has its own Try block, so one failure does not skip the rest. The method
    ''' always ends with Application.Exit, so callers must not expect to continue after it.
    ''' </summary>
    Private Sub FinishCanceledUpdate()
        Try
            _stopRequested = True
            If _activeDownloadClient IsNot Nothing AndAlso _activeDownloadClient.IsBusy Then
                _activeDownloadClient.CancelAsync()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_CancelDownload")
        End Try

        Try
            ' Removing the info dat file means that the check before downloading, which proceeds
            ' when this file exists, will not find it from this run.
            Dim infoDatFile As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If New FileInfo(infoDatFile).Exists Then
                IO.File.Delete(infoDatFile)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_InfoDat")
        End Try

        Try
            ' The whole fixed-name update folder under the application directory is deleted
            ' recursively, together with anything downloaded into it.
            Dim downloadFolder As String = Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS")
            If Directory.Exists(downloadFolder) Then
                Directory.Delete(downloadFolder, True)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_Temp")
        End Try

        Try
            PictureBox1.Visible = False
            lbdwstatusImg.Image = My.Resources.DelRed
            ' Only the backup and install indicators whose Tag is 0 are set to the red image. Any
            ' other Tag leaves the current image in place.
            If lbbackupstatusImg.Tag = 0 Then
                lbbackupstatusImg.Image = My.Resources.DelRed
            End If
            If lbinstallstatusImg.Tag = 0 Then
                lbinstallstatusImg.Image = My.Resources.DelRed
            End If
            lbxStatus.Text = "Update canceled."
            lbvstatus.Text = "Update canceled."
            Application.DoEvents()
            MessageBox.Show("Update canceled. No update completed.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FinishCanceledUpdate_UI")
        End Try

        Try
            ' Failures here and in Me.Close are ignored, so the process still reaches
            ' Application.Exit.
            FrmConformForNewVersion.Close()
        Catch
        End Try

        Try
            Me.Close()
        Catch
        End Try

        Application.Exit()
    End Sub

    Private Sub FrmUpdationStart_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub


    ''' <summary>
    ''' Handles an asynchronous download's completion. It checks for a cancel, records the elapsed
    ''' time, builds the package lists from the downloaded manifest and starts the download worker,
    ''' or exits when there is nothing to do.
    ''' </summary>
    Private Sub DownloadFileCallBack2(sender As Object, e As AsyncCompletedEventArgs, Optional MissingOnly As Boolean = False)

        ' Turns off cross-thread control checks so the code below can set controls whatever thread
        ' raises this callback.
        Control.CheckForIllegalCrossThreadCalls = False
        _activeDownloadClient = Nothing
        ' Cancellation is checked before the stopwatch stops. On that path FinishCanceledUpdate
        ' ends the application, and the Return only leaves this method.
        If _stopRequested OrElse e.Cancelled Then
            FinishCanceledUpdate()
            Return
        End If
        stw.Stop()

        ts = stw.Elapsed
        ElapsedMillisecondsjk = ts.TotalMilliseconds
        Try
            lbpercent.Visible = False
            ProgressBar2.Visible = False
            Panel4.Visible = True
            ' arrValues is resized to one slot and loaded from the "pmsdninfo" store, and the
            ' current downloadMissingOnly is saved there. downloadMissingOnly is then read back
            ' from slot 0 and decides the mode below.
            ReDim arrValues(0)
            JK_LoadValues(arrValues, "pmsdninfo")
            Application.DoEvents()
            JK_saveValues(arrValues, downloadMissingOnly.ToString, "pmsdninfo")
            Application.DoEvents()
            downloadMissingOnly = arrValues(0)
            Application.DoEvents()
            ' The backup list is cleared so it holds only the names chosen from this manifest.
            jkBackupFile.Clear()
            ' When pms.accdb is found in the application folder, JkBackupMdb is set to ".accdb".
            If File.Exists(My.Application.Info.DirectoryPath + "\" + "pms.accdb") Then
                JkBackupMdb = ".accdb"
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack2")
            IO.File.AppendAllText(Logfilename, vbCrLf)
            IO.File.AppendAllText(Logfilename, ex.Message)
        End Try
        MissingOnly = downloadMissingOnly
        Dim looptime As Integer = 0
        Dim isVersionAndNot As Boolean = False
        pbrDownload.Maximum = 100
        Application.DoEvents()


        ' On success the loop body runs once and leaves at the Exit Do at its end. Only the retry
        ' path in the Catch block repeats it, with Continue Do.
        Do
            Try
                Dim newManifestFile As String = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "updater.xml"
                Dim currentManifestFile As String = My.Application.Info.DirectoryPath + "\" + "updater.xml"
                Dim newManifestXml = UpdaterXmlLoader.Load(newManifestFile)

                Dim filesNames As New ArrayList()
                Dim manifestElements As IEnumerable(Of XElement) = newManifestXml.Descendants()

                ' An invalid comparison is thrown as an exception, so it reaches the Catch block
                ' below. Unless its message matches the retry text, it is logged and the
                ' application exits.
                Dim updateCompareResult = UpdateManifestComparer.CompareFiles(newManifestFile, currentManifestFile, My.Application.Info.DirectoryPath)
                If Not updateCompareResult.IsValid Then
                    Throw New Exception(updateCompareResult.ErrorMessage)
                End If

                Dim progressStep As Integer = 0
                Dim totalFileCount As Integer
                ' Missing-only mode counts the changed files that pass the advance-package policy.
                ' Otherwise every descendant element is counted except updater and version. For
                ' example, an updater root holding version, A.zip and B.zip gives a count of 2.
                If MissingOnly Then
                    totalFileCount = updateCompareResult.ChangedFiles.Where(Function(change) AdvancePackagePolicy.ShouldProcess(change.FileName, IncludeAdvancePackages)).Count()
                Else
                    totalFileCount = manifestElements.Where(Function(element) Not element.Name.LocalName.Equals("updater", StringComparison.OrdinalIgnoreCase) AndAlso Not element.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase) AndAlso AdvancePackagePolicy.ShouldProcess(element.Name.LocalName, IncludeAdvancePackages)).Count()
                End If

                lbtotalFiles.Text = totalFileCount
                ProgressBar1.Value = 0
                lbtotalvFiles.Text = 0
                ' Math.Max keeps the bar's maximum at 1 or more, so a count of 0 still gives a
                ' valid range.
                ProgressBar1.Maximum = Math.Max(1, totalFileCount)
                progressStep = 1
                Application.DoEvents()
                emailmsg.AppendLine("2. VERIFICATION START. " + System.DateTime.Now.ToString())
                IO.File.AppendAllText(Logfilename, vbCrLf)
                IO.File.AppendAllText(Logfilename, "2. VERIFICATION START. " + System.DateTime.Now.ToString())

                If Not MissingOnly Then
                    ' In full mode each element's name, not its value, is taken as a package file
                    ' name. Descendants includes elements at every depth.
                    For Each element In manifestElements
                        If _stopRequested Then
                            FinishCanceledUpdate()
                            Return
                        End If

                        Dim elementName As String = element.Name.LocalName.Trim()
                        If elementName.Equals("updater", StringComparison.OrdinalIgnoreCase) OrElse elementName.Equals("version", StringComparison.OrdinalIgnoreCase) Then
                            Continue For
                        End If
                        ' GetInvalidFileNameChars includes path separators, so a name such as
                        ' "sub\a.zip" is skipped. Paths built from the name then stay directly
                        ' inside the download folder.
                        If Not IsPlainPackageFileName(elementName) Then
                            Continue For
                        End If
                        If Not ShouldProcessPackage(elementName) Then
                            Continue For
                        End If

                        ' One name feeds three lists: the names to back up, the names to download,
                        ' and the full paths to install from the download folder.
                        jkBackupFile.Add(elementName)
                        filesNames.Add(elementName)
                        installAllFile.Add(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + elementName)
                        ' The label takes the bar's value before this increment, so after the
                        ' first file it shows 0 while the bar shows 1.
                        lbtotalvFiles.Text = ProgressBar1.Value
                        ProgressBar1.Increment(progressStep)
                        Application.DoEvents()

                    Next
                Else

                    ' Missing-only mode uses only the files the comparer reported as changed, with
                    ' the same name and policy filters as full mode.
                    For Each change In updateCompareResult.ChangedFiles
                        If _stopRequested Then
                            FinishCanceledUpdate()
                            Return
                        End If

                        Dim elementName As String = change.FileName.Trim()
                        If String.IsNullOrWhiteSpace(elementName) Then
                            Continue For
                        End If
                        If Not IsPlainPackageFileName(elementName) Then
                            Continue For
                        End If
                        If Not ShouldProcessPackage(elementName) Then
                            Continue For
                        End If

                        lbtotalvFiles.Text = ProgressBar1.Value
                        ProgressBar1.Increment(progressStep)
                        Application.DoEvents()
                        Try
                            jkBackupFile.Add(elementName)
                        Catch ex As Exception

                        End Try
                        filesNames.Add(elementName)
                        installAllFile.Add(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + elementName)
                        Application.DoEvents()
                    Next
                    ' No package is queued and pmsdninfo.dat holds no install of an earlier run
                    ' waiting after its backup, so there is nothing to install. The code reports the
                    ' version, removes the dat file, stops the service, closes and ends the process.
                    If filesNames.Count = 0 Then
                        If JK_CheckValues(arrValues, "PmsBackupCompleted") = False Then
                            Dim xmlFileDownloaded As XDocument = UpdaterXmlLoader.Load(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "updater.xml")
                            Dim versionAvailable As IEnumerable(Of XElement) = xmlFileDownloaded.Descendants()
                            ' The version text shown to the user comes from a product-specific
                            ' manifest element. ProdId 2 or 3 replaces the default element's
                            ' value.
                            newversion = versionAvailable.Elements("Pmsw_Gst.zip").Value
                            If ProdId = 2 Then
                                newversion = versionAvailable.Elements("TMS_Gst.zip").Value
                            ElseIf ProdId = 3 Then
                                newversion = versionAvailable.Elements("LHMS_Gst.zip").Value
                            End If
                            ' The installed manifest is replaced with the downloaded one only in
                            ' the Else branch. When advance packages were skipped, the old
                            ' manifest stays in place.
                            If _advancePackagesSkipped Then
                                MessageBox.Show("Advance update was not selected." & vbCrLf & "PmsAdvance.zip and Analytics.zip were skipped.", "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Try
                                    IO.File.AppendAllText(Logfilename, vbCrLf & "No standard package required an update. Advance packages were skipped.")
                                Catch
                                End Try
                            Else
                                MessageBox.Show("Your Software Is Updated ." & vbCrLf & "Version " & newversion, "PMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Try
                                    If New FileInfo(newManifestFile).Exists Then
                                        ' The old manifest is deleted, then the new one is copied
                                        ' in with overwrite on.
                                        File.Delete(currentManifestFile)
                                        File.Copy(newManifestFile, currentManifestFile, True)
                                        Application.DoEvents()
                                    End If
                                Catch ex As Exception
                                    JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack25")
                                End Try
                            End If

                            Try
                                If New FileInfo(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "pmsdninfo.dat").Exists Then
                                    File.Delete(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "pmsdninfo.dat")
                                End If
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack26")
                            End Try
                            Try
                                Application.DoEvents()
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack27")
                            End Try

                            Try
                                ' Stops the Windows service of this fixed name. A failure, for
                                ' example when it is not running, is only logged.
                                Dim servicejk As New ServiceController("WinServiceAUNet4")
                                servicejk.Stop()
                                servicejk.Refresh()
                            Catch ex As Exception
                                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack28")
                            End Try
                            ' After the form closes and btnDiscardClick runs, End stops the
                            ' process at once, so no code after this block runs on this path.
                            Me.Close()
                            btnDiscardClick()

                            End

                        End If
                    End If
                    'end of check file
                End If

                emailmsg.AppendLine("3. VERIFICATION COMPLETED. " + System.DateTime.Now.ToString())
                IO.File.AppendAllText(Logfilename, vbCrLf)
                IO.File.AppendAllText(Logfilename, "3. VERIFICATION COMPLETED. " + System.DateTime.Now.ToString())
                lbvstatus.Text = "Verification completed."
                Application.DoEvents()
                ' These sleeps block the form's thread, so the status text stays on screen before
                ' the view switches to step 2 of 4.
                Thread.Sleep(1000)
                lbdwtime.Text = "00:00:00"
                Application.DoEvents()
                Panel4.Visible = False
                Application.DoEvents()
                lbpercent.Visible = True
                ProgressBar2.Visible = True
                lbstep.Text = "2/4"
                Application.DoEvents()
                Thread.Sleep(400)
                lbBackuptime.Text = "00:00:00"
                lbinstallingtime.Text = "00:00:00"
                Me.Label5.Text = "          Completion time depends on the update size and internet speed."
                Application.DoEvents()
                ' The download starts when any package is queued or when the info dat file from an
                ' earlier run still exists. Otherwise the form closes and the process ends. Or
                ' evaluates both sides.
                If filesNames.Count > 0 Or (File.Exists(My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "pmsdninfo.dat")) Then
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Exit Do
                    End If
                    PictureBox1.Visible = True
                    lbdwstatusImg.Image = My.Resources.doted
                    lbxStatus.Text = "Downloading update..."
                    Application.DoEvents()
                    Me.Update()
                    ' jkDownloadFile hands the list to jkHandleDowork, which passes it to
                    ' downloadfilesjk together with jkBackupFile.
                    jkDownloadFile = filesNames
                    _packageDownloadStopwatch.Restart()
                    ' The thread only posts the download back to the form's thread, as
                    ' jkHandleDowork shows. Highest priority applies to that short hop.
                    _worker = New System.Threading.Thread(AddressOf Me.jkHandleDowork)
                    _worker.Priority = Threading.ThreadPriority.Highest


                    _worker.Start(Me)
                    Application.DoEvents()
                Else
                    Me.Close()
                    Application.Exit()
                    End
                End If
            Catch ex As Exception

                JK_LogWritterText(ex, "FrmUpdationStart_DownloadFileCallBack29")
                ' Only an exception whose message contains this exact text, which XmlException
                ' gives for an empty XML file, fetches the server's updater.xml into the download
                ' folder again, waits for it and loops, at most three times. Any other error, or a
                ' fourth, is logged and the application exits.
                If ex.Message.Contains("Root element is missing.") AndAlso looptime < 3 Then
                    ' The manifest is deleted and fetched again synchronously from SourceFile. The
                    ' client is kept in _activeDownloadClient, so a cancel request can reach it. A
                    ' failed fetch is only logged, and the loop then parses again, retrying or
                    ' exiting as before.
                    looptime += 1
                    Dim destfilename As String = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + "updater.xml"
                    File.Delete(destfilename)
                    Dim wdclient As New WebClient()
                    _activeDownloadClient = wdclient
                    Dim SourceURI = New Uri(SourceFile)
                    Try
                        wdclient.DownloadFile(SourceURI, destfilename)
                    Catch downloadEx As Exception
                        JK_LogWritterText(downloadEx, "FrmUpdationStart_DownloadFileCallBack30")
                    End Try
                    Continue Do
                End If
                ' Any other error ends the application after its message is written to the log
                ' file.
                IO.File.AppendAllText(Logfilename, vbCrLf)
                IO.File.AppendAllText(Logfilename, ex.Message)
                Me.Close()
                Application.Exit()
                End


            End Try
            ' A pass that reached the end of the Try block, with or without starting the worker,
            ' leaves the loop here.
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Accepts only a bare file name. Empty text, "." or "..", and any text with an invalid
    ''' file-name character, including path separators, return False. For example, "a.zip" passes
    ''' and "sub\a.zip" fails.
    ''' </summary>
    Private Shared Function IsPlainPackageFileName(ByVal fileName As String) As Boolean
        If String.IsNullOrWhiteSpace(fileName) Then
            Return False
        End If
        If fileName = "." OrElse fileName = ".." Then
            Return False
        End If
        Return fileName.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Returns the advance-package policy's answer. A rejected package also sets
    ''' _advancePackagesSkipped, which later picks the message for the no-update case, and logs the
    ''' skip. Each rejecting call logs again, so a name checked in several places can appear more
    ''' than once in the log.
    ''' </summary>
    Private Function ShouldProcessPackage(ByVal packageNameOrPath As String) As Boolean

        If AdvancePackagePolicy.ShouldProcess(packageNameOrPath, IncludeAdvancePackages) Then
            Return True
        End If

        _advancePackagesSkipped = True
        Try
            If Not String.IsNullOrWhiteSpace(Logfilename) Then
                IO.File.AppendAllText(Logfilename, vbCrLf & "Skipped Advance package: " & Path.GetFileName(packageNameOrPath))
            End If
        Catch
        End Try
        Return False
    End Function


    ''' <summary>
    ''' sender is this form, passed by _worker.Start(Me). On the worker thread InvokeRequired is
    ''' true and the call is marshalled back. Either way downloadfilesjk is posted to this window's
    ''' own thread, so the download and what follows it run there.
    ''' </summary>
    Public Sub jkHandleDowork(ByVal sender As Object)
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            If sender.InvokeRequired Then
                sender.Invoke(New jkoperationjk(AddressOf jkHandleDowork), New Object() {sender})
            Else


                Try
                    ' BeginInvoke queues the call and returns, so the download runs later on the
                    ' form's thread. The Try block here catches only failures in queueing it.
                    Me.BeginInvoke(New MethodInvoker(Sub() downloadfilesjk(jkBackupFile, jkDownloadFile, True, False)))
                Catch ex As Exception
                    JK_LogWritterText(ex, "FrmUpdationStart_jkHandleDowork")
                    IO.File.AppendAllText(Logfilename, vbCrLf)
                    IO.File.AppendAllText(Logfilename, ex.Message)
                End Try

            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_jkHandleDowork2")
            IO.File.AppendAllText(Logfilename, vbCrLf)
            IO.File.AppendAllText(Logfilename, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the list from the end so that RemoveAt never shifts an entry not yet visited. For
    ''' example, with [A, B, C], removing C at index 2 leaves A and B at 0 and 1. Blank names and
    ''' names rejected by policy are removed without being counted. Only packages missing on the
    ''' server add to the returned count.
    ''' </summary>
    Private Function RemoveUnavailablePackages(ByVal filesNames As ArrayList, ByVal sourcePath As String) As Integer

        Dim skippedCount As Integer = 0
        For index As Integer = filesNames.Count - 1 To 0 Step -1
            ' A cancel request throws out of the method and leaves the list partly pruned, so
            ' callers must handle OperationCanceledException.
            If _stopRequested Then
                Throw New OperationCanceledException("Update canceled by user.")
            End If

            Dim fileName As String = Convert.ToString(filesNames(index))
            If String.IsNullOrWhiteSpace(fileName) Then
                filesNames.RemoveAt(index)
                Continue For
            End If

            If Not ShouldProcessPackage(fileName) Then
                filesNames.RemoveAt(index)
                Continue For
            End If

            ' sourcePath and the name are joined with no separator, so sourcePath must already end
            ' with one.
            If Not VerifyUpdateFileAvailable(sourcePath + fileName) Then
                skippedCount += 1
                ' The missing package is passed to MarkSkippedPackageAsCurrent and logged before
                ' it is removed from the list.
                MarkSkippedPackageAsCurrent(fileName)
                IO.File.AppendAllText(Logfilename, vbCrLf & "Skipped missing server package: " & fileName)
                filesNames.RemoveAt(index)
            End If
        Next

        Return skippedCount

    End Function

End Class
