Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Management
Imports System.ServiceProcess

Imports System.Threading
Imports System.Net.Mail
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after the package download finishes. It stops the backup service, copies selected
    ''' current files into a dated backup folder, extracts each selected package zip into a staging
    ''' folder and copies the staged files into the application folder. It then verifies each
    ''' package, updates manifests and mails a summary. Finally it either arranges a reboot or
    ''' launches the product executable. Each phase checks _stopRequested first and hands off to
    ''' FinishCanceledUpdate before returning.
    ''' </summary>
    Private Sub DownloadFileUnzip()
        ' The stopwatch is stopped only while it is still running, so a repeated call leaves the
        ' download time already shown on the label unchanged.
        If _packageDownloadStopwatch.IsRunning Then
            _packageDownloadStopwatch.Stop()
            lbdwtime.Text = FormatElapsedTime(_packageDownloadStopwatch.Elapsed)
        End If

        ' A cancel seen here returns before any service is stopped or any file is touched.
        If _stopRequested Then
            FinishCanceledUpdate()
            Return
        End If

        PictureBox1.Visible = False

        Dim restartRequired As Boolean = False

        ' The two stop attempts sit in separate Try blocks, so a failure in the first still lets
        ' the second run. A failure in either is only logged and never blocks the backup.
        Try
            StopServiceIfRunning("AutoBackupService", 10)
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_StopAutoBackupServicePrimary")
        End Try

        Try
            StopAutoBackupService(3, 10)
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_StopAutoBackupServiceSecondary")
        End Try

        ' The staging folder is emptied here with errors ignored. It is emptied again just before
        ' extraction, and a failure at that point is not swallowed.
        Try
            EnsureEmptyDir(Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS"))
        Catch ex As Exception
        End Try

        ' Called with False here and with True just before installation. What the flag changes
        ' lies inside that method.
        KillMatchingProcesses(False)

        Try
            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If

            ' Each step marker is written with the same text to both the email body and the log
            ' file, so the mailed summary and the log list steps in the same order.
            emailmsg.AppendLine("6. BACKUP START. " & DateTime.Now.ToString())
            File.AppendAllText(Logfilename, vbCrLf & "6. BACKUP START. " & DateTime.Now.ToString)

            PictureBox1.Visible = True
            lbbackupstatusImg.Image = My.Resources.doted
            _backupStopwatch.Restart()
            lbxStatus.Text = "Preparing backup..."
            ' The work runs inline with the form's message loop, so DoEvents and Update are what
            ' let the labels and progress bar repaint. The short sleep keeps each status visible.
            Application.DoEvents()
            lbstep.Text = "3/4"
            pbrDownload.Value = 0
            pbrDownload.Maximum = 100
            Me.Update()
            Threading.Thread.Sleep(300)

            Dim backupPath As String = ""
            Try
                ' The returned path is the target folder for every backed-up file. If no folder
                ' can be made, the update is cancelled before any package is opened.
                backupPath = MakeDatedBackupFolder(My.Application.Info.DirectoryPath, "PNet")
            Catch ex As Exception
                File.AppendAllText(Logfilename, vbCrLf & ex.Message)
                MsgBox(ex.Message, MsgBoxStyle.Information)
                SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_BackupFolder")
                ' Without a backup folder nothing is installed.
                FinishCanceledUpdate()
                Return
            End Try

            Try
                ' Explicit OLD-file exclusions (case-insensitive)
                Dim folderFiles() As String = GetBackupCandidateFiles()
                pbrDownload.Value = 0
                ' Math.Max keeps Maximum at least 1, so an empty candidate list never sets the
                ' progress bar maximum to zero.
                pbrDownload.Maximum = Math.Max(1, folderFiles.Length)

                For Each f As String In folderFiles
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If
                    pbrDownload.Increment(1)
                    Application.DoEvents()

                    Dim ext As String = Path.GetExtension(f).ToLowerInvariant()
                    ' Files ending in .old or .bak are never backed up, whatever their name, and
                    ' the extension test ignores case.
                    If ext = ".old" OrElse ext = ".bak" Then
                        ' Excluded from backup
                    Else
                        Dim fileName As String = Path.GetFileName(f)
                        Dim lowerName As String = fileName.ToLowerInvariant()

                        ' A file whose lower-cased name starts with "pms" and ends with
                        ' JkBackupMdb is always backed up. Any other file is backed up only when
                        ' its name without extension plus ".zip" is found in jkBackupFile. For
                        ' example, Reports.dll is kept only if ContainsText finds "Reports.zip".
                        If lowerName.StartsWith("pms") AndAlso lowerName.EndsWith(JkBackupMdb.ToLowerInvariant()) Then
                            ' Overwrite is True, so copying into a backup folder that already
                            ' holds the file replaces the earlier copy instead of throwing.
                            File.Copy(f, Path.Combine(backupPath, fileName), True)
                        Else
                            Dim namewithoutExt As String = Path.GetFileNameWithoutExtension(f)
                            If ContainsText(jkBackupFile, namewithoutExt & ".zip") Then
                                File.Copy(f, Path.Combine(backupPath, fileName), True)
                            End If
                        End If
                    End If
                Next

            Catch ex As Exception
                File.AppendAllText(Logfilename, vbCrLf & ex.Message)
                SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_BackupCopy")
                ' A full disk is detected by matching the exception's message text. In that case
                ' End ends the process at once, so FinishCanceledUpdate is never reached.
                If ex.Message.IndexOf("There is not enough space on the disk", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    MsgBox("There is not enough space on the disk", MsgBoxStyle.Exclamation)
                    End
                End If
                ' Any other failed copy leaves the backup incomplete, so nothing is installed.
                MsgBox(ex.Message, MsgBoxStyle.Information)
                FinishCanceledUpdate()
                Return
            End Try
            emailmsg.AppendLine("7. BACKUP COMPLETED. " & DateTime.Now.ToString())
            File.AppendAllText(Logfilename, vbCrLf & "7. BACKUP COMPLETED. " & DateTime.Now.ToString)

            PictureBox1.Visible = False
            lbbackupstatusImg.Image = My.Resources.i1
            _backupStopwatch.Stop()
            lbBackuptime.Text = FormatElapsedTime(_backupStopwatch.Elapsed)
            lbxStatus.Text = "Backup completed."
            lbbackupstatusImg.Tag = 2
            ' Records "PmsBackupCompleted" in arrValues under "pmsdninfo". The install phase below
            ' is gated the same way, through "PmsInstallingCompleted".
            JK_saveValues(arrValues, "PmsBackupCompleted", "pmsdninfo")
            Application.DoEvents()
            Me.Update()
            Threading.Thread.Sleep(300)
        Catch exc As Exception
            ' The inner handlers return on their own failures, so this handler only covers the
            ' remaining logging and UI steps. After it, flow still continues into installation.
            SafeLog(exc, "FrmUpdationStart_DownloadFileUnzip_BackupBlock")
            lbbackupstatusImg.Image = My.Resources.i1
        End Try
        Try
            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If

            ' When "PmsInstallingCompleted" is already recorded, the whole install is skipped.
            ' Only the status icon is set, and flow goes straight to launching the product.
            If JK_CheckValues(arrValues, "PmsInstallingCompleted") = False Then

                emailmsg.AppendLine("8. INSTALLING START. " & DateTime.Now.ToString())
                File.AppendAllText(Logfilename, vbCrLf & "8. INSTALLING START. " & DateTime.Now.ToString)

                PictureBox1.Visible = True
                lbinstallstatusImg.Image = My.Resources.doted
                _installationStopwatch.Restart()
                lbxStatus.Text = "Installing update..."
                Application.DoEvents()
                Me.Update()
                lbstep.Text = "4/4"
                pbrDownload.Value = 0
                pbrDownload.Maximum = 100
                Me.Update()

                ' If the running applications are not closed, the update is cancelled before any
                ' staged file is copied into the application folder.
                If Not ConfirmAndCloseRunningUserApplications() Then
                    FinishCanceledUpdate()
                    Return
                End If

                KillMatchingProcesses(True)

                ' tempUpdateDir receives every package's files at their relative paths. Its
                ' _extract subfolder holds each package's raw extraction only while that package
                ' is being processed.
                Dim tempUpdateDir As String = Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS")
                EnsureEmptyDir(tempUpdateDir)
                Dim extractRootDir As String = Path.Combine(tempUpdateDir, "_extract")
                EnsureEmptyDir(extractRootDir)
                Dim packageZipPaths As New ArrayList()

                ' With no explicit list, every zip in the download folder is considered. Otherwise
                ' only the listed entries are used, each cast to String, so the list must hold
                ' path strings. Both paths filter through ShouldProcessPackage.
                If installAllFile Is Nothing OrElse installAllFile.Count = 0 Then
                    For Each packageZip As String In Directory.GetFiles(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName), "*.zip")
                        If ShouldProcessPackage(packageZip) Then
                            packageZipPaths.Add(packageZip)
                        End If
                    Next
                Else
                    For Each packageEntry As Object In installAllFile
                        Dim packageZip As String = CType(packageEntry, String)
                        If ShouldProcessPackage(packageZip) Then
                            packageZipPaths.Add(packageZip)
                        End If
                    Next
                End If

                pbrDownload.Value = 0
                pbrDownload.Maximum = Math.Max(1, packageZipPaths.Count)

                ' A state object is added for every package before extraction starts. Packages
                ' that fail to extract therefore still reach verification and are counted in the
                ' totals.
                Dim installResults As New List(Of PackageInstallState)()
                For Each pack As Object In packageZipPaths

                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If

                    ' File name ka path mil gaya

                    Dim fileName As String = CType(pack, String)
                    ' ExtractionSucceeded starts False and becomes True only after the package's
                    ' contents reach the staging folder.
                    Dim installState As New PackageInstallState() With {
                        .PackageName = Path.GetFileName(fileName),
                        .ExtractionSucceeded = False
                    }
                    installResults.Add(installState)

                    ' Extract kar do zip file ko
                    Dim packageExtractPath As String = ""
                    Try
                        Try
                            ' A missing or zero-length zip throws into the inner catch. That
                            ' records a failure for this package only, and the loop moves on to
                            ' the next one.
                            If Not File.Exists(fileName) Then
                                Throw New FileNotFoundException("Downloaded package is missing.", fileName)
                            End If

                            If New FileInfo(fileName).Length = 0 Then
                                Throw New InvalidDataException("Downloaded package is empty: " & fileName)
                            End If

                            ' Each package extracts to _extract plus its zip name without
                            ' extension. The folder is emptied first because ExtractToDirectory
                            ' throws when a target file already exists.
                            Dim packageFolder As String = Path.GetFileNameWithoutExtension(fileName)
                            packageExtractPath = Path.Combine(extractRootDir, packageFolder)
                            File.AppendAllText(Logfilename, vbCrLf & "Extracting package: " & fileName & " -> " & packageExtractPath)
                            EnsureEmptyDir(packageExtractPath)
                            ZipFile.ExtractToDirectory(fileName, packageExtractPath)
                            Threading.Thread.Sleep(50)
                            File.AppendAllText(Logfilename, vbCrLf & "   " & Path.GetFileName(fileName))

                            If Directory.Exists(packageExtractPath) Then
                                ' All packages share one staging folder and the copy overwrites,
                                ' so a later package replaces an earlier package's file at the
                                ' same relative path. A package with no files still counts as
                                ' extracted but carries a failure message.
                                installState.Files.AddRange(CopyExtractedPackageContentsPreservingStructure(packageExtractPath, tempUpdateDir))
                                installState.ExtractionSucceeded = True
                                If installState.Files.Count = 0 Then
                                    installState.FailureMessage = "Package contains no installable files."
                                End If
                            Else
                                Throw New InvalidDataException("Package extraction folder was not created: " & packageExtractPath)
                            End If

                        Catch ex As Exception
                            installState.ExtractionSucceeded = False
                            installState.FailureMessage = ex.Message
                            File.AppendAllText(Logfilename, vbCrLf & "Package extraction failed: " & installState.PackageName & " - " & ex.Message)
                            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_" & installState.PackageName)
                        End Try

                    Finally
                        ' The per-package extraction folder is removed whether extraction
                        ' succeeded or failed. A failed delete is only logged.
                        If Not String.IsNullOrWhiteSpace(packageExtractPath) Then
                            Try
                                If Directory.Exists(packageExtractPath) Then
                                    Directory.Delete(packageExtractPath, True)
                                End If
                            Catch ex As Exception
                                SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_CleanupExtractFolder")
                            End Try
                        End If
                    End Try

                    ' code for increment progress bar

                    pbrDownload.Increment(1)
                    Application.DoEvents()
                    Me.Update()
                Next

                If _stopRequested Then
                    FinishCanceledUpdate()
                    Return
                End If

                Try
                    ' Removing _extract keeps raw extraction leftovers out of the tempUpdateDir
                    ' contents handed to CopyFileInWorkingdir.
                    If Directory.Exists(extractRootDir) Then
                        Directory.Delete(extractRootDir, True)
                    End If
                Catch ex As Exception
                    SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_CleanupExtractRoot")
                End Try

                ' Now copying files from temp update directory to installing directory

                restartRequired = CopyFileInWorkingdir(tempUpdateDir, My.Application.Info.DirectoryPath)

                ' By this point CopyFileInWorkingdir has returned a Boolean that is kept in
                ' restartRequired and narrowed below.
                If _stopRequested Then
                    FinishCanceledUpdate()
                    Return
                End If

                ' Each package is checked against the application folder by ValidatePackage. A
                ' failing package is held for post-restart handling only if the copy asked for a
                ' restart, its extraction succeeded and it had files.
                Dim successfulPackages As New List(Of String)()
                Dim failedPackages As New List(Of String)()
                Dim partialPackages As New List(Of PackageInstallState)()
                For Each result In installResults
                    Dim verification = PackageInstallVerifier.ValidatePackage(result, My.Application.Info.DirectoryPath)
                    If verification.Succeeded Then
                        successfulPackages.Add(result.PackageName)
                        File.AppendAllText(Logfilename, vbCrLf & "Package installed and verified: " & result.PackageName)
                    Else
                        result.FailureMessage = verification.FailureMessage
                        failedPackages.Add(result.PackageName)
                        File.AppendAllText(Logfilename, vbCrLf & "Package not promoted: " & result.PackageName & " - " & verification.FailureMessage)
                        If restartRequired AndAlso result.ExtractionSucceeded AndAlso result.Files.Count > 0 Then
                            partialPackages.Add(result)
                        End If
                    End If
                Next
                ' A restart survives only when some package is held. For example, if
                ' CopyFileInWorkingdir returned True but every package verified, partialPackages
                ' is empty and no reboot is arranged.
                restartRequired = restartRequired AndAlso partialPackages.Count > 0

                ' Needs at least one result and all of them verified. With 3 results and 2
                ' verified, this is False, and that value is passed to
                ' ApplyImmediatePackageManifest.
                Dim allDownloadedPackagesInstalled As Boolean = installResults.Count > 0 AndAlso successfulPackages.Count = installResults.Count
                Dim installationSucceeded As Boolean = False

                Try
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If

                    ' These throws land in the catch below, leaving installationSucceeded False
                    ' and sending flow to the failure branch. The same applies when no package
                    ' verified and none is held.
                    If Not EnsureRequiredLaunchExecutable() Then
                        Throw New Exception("Required launch executable is missing and could not be restored.")
                    End If

                    If successfulPackages.Count = 0 AndAlso partialPackages.Count = 0 Then
                        Throw New Exception("No package was installed successfully. Local updater.xml was not updated.")
                    End If

                    ApplyImmediatePackageManifest(successfulPackages, allDownloadedPackagesInstalled)
                    If restartRequired Then
                        SavePendingUpdateManifestForRestart(partialPackages)
                    End If
                    installationSucceeded = True

                    _installationStopwatch.Stop()
                    lbinstallingtime.Text = FormatElapsedTime(_installationStopwatch.Elapsed)

                    If failedPackages.Count = 0 Then
                        emailmsg.AppendLine("9. INSTALLATION COMPLETED. " & DateTime.Now.ToString())
                        emailmsg.AppendLine("10. UPDATION COMPLETED. " & DateTime.Now.ToString())
                    Else
                        emailmsg.AppendLine("9. INSTALLATION PARTIALLY COMPLETED. Successful=" & successfulPackages.Count & ", pending/failed=" & failedPackages.Count & ". " & DateTime.Now.ToString())
                    End If
                    emailmsg.AppendLine(" ***END*** ")
                    File.AppendAllText(Logfilename, vbCrLf & "9. PACKAGE INSTALL RESULT: successful=" & successfulPackages.Count & ", pending/failed=" & failedPackages.Count & ". " & DateTime.Now.ToString)
                    File.AppendAllText(Logfilename, vbCrLf & "***END***")

                    Dim pmsService As New com.telsavia.pmsWebService
                    ' The summary mail's subject carries RegistrationNo. Its body is the
                    ' accumulated emailmsg text, including the end marker.
                    pmsService.SendMail("autoupdate@reports.example", "AutoUpdate Information (Successful <" & RegistrationNo & "> )", emailmsg.ToString)
                Catch sendMailEx As Exception
                    File.AppendAllText(Logfilename, vbCrLf & sendMailEx.Message)
                    SafeLog(sendMailEx, "FrmUpdationStart_DownloadFileUnzip_SendMail")
                End Try

                ' On failure the form closes after two seconds without saving
                ' "PmsInstallingCompleted", so the next run attempts the install again.
                If Not installationSucceeded Then
                    PictureBox1.Visible = False
                    lbinstallstatusImg.Image = My.Resources.DelRed
                    lbxStatus.Text = "Installation failed. Local updater.xml was not updated."
                    Application.DoEvents()
                    Threading.Thread.Sleep(2000)
                    Me.Close()
                    Application.Exit()
                    Return
                End If

                ' Before prompting for the restart, this path deletes the download-state file,
                ' stops the service, writes a product code marker file and registers the
                ' executable to start again.
                If restartRequired Then

                    Dim datFile As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
                    If File.Exists(datFile) Then
                        Try
                            File.Delete(datFile)
                        Catch
                        End Try
                    End If

                    Try
                        StopServiceIfRunning("WinServiceAUNet4", 10)
                    Catch
                    End Try


                    ' Code For Restart System

                    Dim restartCode As String = ""
                    Dim strMsgText As String = ""
                    Dim strNotifer As String = ""
                    Try
                        ' ProdId 0 and 1 both map to the PMS code "01". Any other value outside 0
                        ' to 3 leaves all three variables at their initial values.
                        Select Case ProdId
                            Case 0, 1
                                restartCode = "01"
                                strMsgText = "Required Restart Your System To Finish PMS Installation."
                                strNotifer = "PMS Update"
                            Case 2
                                restartCode = "02"
                                strMsgText = "Required Restart Your System To Finish TMS Installation."
                                strNotifer = "TMS Update"
                            Case 3
                                restartCode = "03"
                                strMsgText = "Required Restart Your System To Finish LHMS Installation."
                                strNotifer = "LHMS Update"
                        End Select
                    Catch
                    End Try

                    ' Append is False, so the marker file holds only the current restart code.
                    My.Computer.FileSystem.WriteAllText(Path.Combine(My.Application.Info.DirectoryPath, "allowReStartSys.txt"), restartCode, False)
                    ' Writes the current executable path under the product name into the
                    ' machine-wide Run key, so Windows starts it at the next logon after the
                    ' reboot.
                    My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue(Application.ProductName, Application.ExecutablePath)

                    Me.Hide()

                    ' The machine reboots only if the prompt returns True. The shutdown arguments
                    ' force a restart after five seconds. Either way, End then stops this process.
                    If FrmRestartRequired.ShowRestartPrompt(Me, strMsgText, 60) Then
                        Process.Start("ShutDown", "-r -f -t 05")
                    End If

                    End
                Else
                    ' Without a restart the staging folder is deleted recursively. If that fails,
                    ' a plain Delete is tried, which only succeeds on an empty folder, and any
                    ' error there is ignored.
                    Try
                        If Directory.Exists(tempUpdateDir) Then
                            Directory.Delete(tempUpdateDir, True)
                        End If

                    Catch ex As Exception
                        Try
                            If Directory.Exists(tempUpdateDir) Then
                                Directory.Delete(tempUpdateDir)
                            End If
                        Catch
                        End Try
                    End Try
                    PictureBox1.Visible = False
                    lbinstallstatusImg.Tag = 2
                    lbinstallstatusImg.Image = My.Resources.i1
                    If failedPackages.Count = 0 Then
                        lbxStatus.Text = "Installation completed."
                    Else
                        lbxStatus.Text = "Installation partially completed. Failed packages will retry next update."
                    End If
                    ' "PmsInstallingCompleted" is saved even when some packages failed. The status
                    ' text says those packages are retried on the next update.
                    JK_saveValues(arrValues, "PmsInstallingCompleted", "pmsdninfo")
                    Application.DoEvents()
                    Me.Update()
                End If

            Else
                ' The install was already recorded as complete, so only the status icon is set.
                lbinstallstatusImg.Image = My.Resources.i1
            End If

            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If
            Threading.Thread.Sleep(500)

            ' Deletes the same download-state file as the restart branch. This path serves both
            ' the no-restart case and the skipped-install case.
            Dim datFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If File.Exists(datFilePath) Then
                Try : File.Delete(datFilePath) : Catch : End Try
            End If
            StopServiceIfRunning("WinServiceAUNet4", 10)

            Try
                ' Removes the updater's error-log folder under the startup path. A missing folder
                ' or any other delete error is ignored.
                My.Computer.FileSystem.DeleteDirectory(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog", FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch
            End Try


            Me.Hide()

            ' Launches the product executable that matches ProdId. For any other ProdId nothing is
            ' launched before the form closes.
            If ProdId = 0 OrElse ProdId = 1 Then
                installsoftware("Pmsw_Gst.exe", True)
            ElseIf ProdId = 2 Then
                installsoftware("TMS_Gst.exe", True)
            ElseIf ProdId = 3 Then
                installsoftware("LHMS.exe", True)
            End If

            ' End follows Close, so the process terminates here.
            Me.Close()
            End
            Application.Exit()
        Catch ex As Exception
            ' Any unexpected error in the install or launch path is logged. Flow then falls
            ' through to the close-and-exit lines below.
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_FinalCatch")
            File.AppendAllText(Logfilename, vbCrLf & ex.Message)
            Threading.Thread.Sleep(500)
        End Try


        Me.Close()
        Application.Exit()
        End

    End Sub

    ''' <summary>
    ''' Hours come from the floored TotalHours, so long durations do not wrap at a day. For example,
    ''' 26h 5m 9s gives "26:05:09" and 90 seconds gives "00:01:30".
    ''' </summary>
    Private Shared Function FormatElapsedTime(elapsed As TimeSpan) As String
        Dim totalHours As Integer = CInt(Math.Floor(elapsed.TotalHours))
        Return $"{totalHours:00}:{elapsed.Minutes:00}:{elapsed.Seconds:00}"
    End Function

    ''' <summary>
    ''' Copies every file under sourceRoot to the same relative path under destinationRoot. For each
    ''' copy it returns an expectation holding the path, length and file version, which becomes the
    ''' package's file list for verification. It returns an empty list on cancel, a missing source
    ''' or a blank destination.
    ''' </summary>
    Private Function CopyExtractedPackageContentsPreservingStructure(sourceRoot As String, destinationRoot As String) As List(Of PackageFileExpectation)
        Dim copiedFiles As New List(Of PackageFileExpectation)()

        If _stopRequested Then
            Return copiedFiles
        End If

        If String.IsNullOrWhiteSpace(sourceRoot) OrElse Not Directory.Exists(sourceRoot) Then
            Return copiedFiles
        End If

        If String.IsNullOrWhiteSpace(destinationRoot) Then
            Return copiedFiles
        End If

        If Not Directory.Exists(destinationRoot) Then
            Directory.CreateDirectory(destinationRoot)
        End If

        sourceRoot = Path.GetFullPath(sourceRoot).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        destinationRoot = Path.GetFullPath(destinationRoot)

        For Each sourceFile In Directory.GetFiles(sourceRoot, "*", SearchOption.AllDirectories)
            ' A cancel in the middle of the copy calls FinishCanceledUpdate here and returns only
            ' the files copied so far.
            If _stopRequested Then
                FinishCanceledUpdate()
                Return copiedFiles
            End If

            Dim fileName As String = Path.GetFileName(sourceFile)
            Dim upperName As String = fileName.ToUpperInvariant()
            ' The zip library DLL and any file whose upper-cased name contains PMSUPDATER are
            ' never staged.
            If upperName = "ICSHARPCODE.SHARPZIPLIB.DLL" OrElse upperName.Contains("PMSUPDATER") Then
                Continue For
            End If

            ' Under a path containing ENTRY_RPT_DEV or REPORT_RPT_DEV, only .accdb files are kept.
            ' For example, REPORT_RPT_DEV\a.rpt is skipped, while REPORT_RPT_DEV\db.accdb is
            ' copied.
            If (sourceFile.ToUpper.Contains("ENTRY_RPT_DEV") OrElse sourceFile.ToUpper.Contains("REPORT_RPT_DEV")) AndAlso Not sourceFile.ToUpper.EndsWith(".ACCDB") Then
                Continue For
            End If

            Dim relativePath As String = sourceFile.Substring(sourceRoot.Length).TrimStart("\"c, "/"c)
            Dim destinationPath As String = Path.Combine(destinationRoot, relativePath)
            Dim destinationDirectory As String = Path.GetDirectoryName(destinationPath)

            If Not String.IsNullOrWhiteSpace(destinationDirectory) AndAlso Not Directory.Exists(destinationDirectory) Then
                Directory.CreateDirectory(destinationDirectory)
            End If

            ' Length and version are read from the source file, which matches the destination once
            ' this overwriting copy succeeds.
            File.Copy(sourceFile, destinationPath, True)
            copiedFiles.Add(New PackageFileExpectation() With {
                .RelativePath = relativePath,
                .Length = New FileInfo(sourceFile).Length,
                .FileVersion = SafeFileVersion(sourceFile)
            })
            File.AppendAllText(Logfilename, vbCrLf & "   " & relativePath)
        Next

        Return copiedFiles
    End Function

    ''' <summary>
    ''' For packages held for reboot, this writes a merged manifest from the active and incoming
    ''' updater.xml into pending-updater.xml, keyed by their names. It also saves their state to
    ''' pending-package-state.xml. Errors are only logged, so the restart prompt still follows.
    ''' </summary>
    Private Sub SavePendingUpdateManifestForRestart(pendingPackages As IEnumerable(Of PackageInstallState))
        If _stopRequested Then
            Return
        End If

        Try
            Dim incomingUpdaterXml As String = IO.Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
            Dim activeUpdaterXml As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            Dim pendingUpdaterXml As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "pending-updater.xml")
            Dim pendingPackageState As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "pending-package-state.xml")
            ' ToList materialises the sequence once, so the merge, the state save and the logged
            ' count all see the same packages.
            Dim pendingPackageList As List(Of PackageInstallState) = pendingPackages.ToList()
            PackageManifestPromoter.WriteMergedManifest(
                activeUpdaterXml,
                incomingUpdaterXml,
                pendingPackageList.Select(Function(package) package.PackageName),
                pendingUpdaterXml)
            PendingPackageStateStore.Save(pendingPackageState, pendingPackageList)

            IO.File.AppendAllText(Logfilename, vbCrLf & "Pending package manifest saved for restart validation. Packages=" & pendingPackageList.Count & ". " & DateTime.Now.ToString())
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_SavePendingUpdateManifestForRestart")
        End Try
    End Sub

End Class
