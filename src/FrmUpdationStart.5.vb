' Installs downloaded update files and then checks the result. It promotes the downloaded manifest
' into the local one, verifies that installed files match the update folder, and restores a
' missing launch executable, first from folders on disk and then from the downloaded ZIP. It also
' stops services and matching processes and copies a folder tree with version checks. The
' `_stopRequested` flag is shared: the apply and validate steps exit early when it is set, and
' cancelling the close-applications prompt sets it. Progress and errors go to the file in
' `Logfilename`, mostly through `SafeLog`, which never throws back to its caller.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports System.IO.Compression

Partial Public Class FrmUpdationStart
    Inherits Form

    ''' <summary>
    ''' Does one of three things: replaces the local manifest with the server copy, merges only the
    ''' verified packages into it, or just logs that nothing changed. If a stop was requested, the
    ''' local manifest is left untouched and nothing is logged.
    ''' </summary>
    Private Sub ApplyImmediatePackageManifest(successfulPackages As IEnumerable(Of String), allPackagesSucceeded As Boolean)
        If _stopRequested Then
            Exit Sub
        End If

        ' Both manifests are named updater.xml; the downloaded copy sits in the download folder
        ' under the application directory, and the local copy sits in the application directory
        ' itself.
        Dim downloadedManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
        Dim localManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
        ' The input is turned into a list once, so `Count` and `String.Join` below work on the
        ' same items without enumerating the source twice.
        Dim verifiedPackages As List(Of String) = successfulPackages.ToList()

        ' The full server manifest is used only when every package succeeded and
        ' `IncludeAdvancePackages` is set. For example, if all three packages succeeded but the
        ' flag is False, the merge branch runs with those three names.
        If allPackagesSucceeded AndAlso IncludeAdvancePackages Then
            PackageManifestPromoter.WriteServerManifest(downloadedManifestPath, localManifestPath)
            File.AppendAllText(Logfilename, vbNewLine & "All packages verified; complete updater.xml applied. " & DateTime.Now.ToString())
        ElseIf verifiedPackages.Count > 0 Then
            ' The local manifest is both an input and the output, so the merged result overwrites
            ' the file it was read from.
            PackageManifestPromoter.WriteMergedManifest(localManifestPath, downloadedManifestPath, verifiedPackages, localManifestPath)
            File.AppendAllText(Logfilename, vbNewLine & "Partial updater.xml applied for verified packages: " & String.Join(", ", verifiedPackages) & ". " & DateTime.Now.ToString())
        Else
            File.AppendAllText(Logfilename, vbNewLine & "No package version was promoted in local updater.xml. " & DateTime.Now.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Walks every file under the update folder, maps each one to the same relative path under the
    ''' install folder, and returns False at the first stop request, missing target or rejected
    ''' version. It returns True only after the whole tree passes.
    ''' </summary>
    Private Function ValidateInstalledFiles(updateFolder As String, installFolder As String) As Boolean
        Try
            If _stopRequested Then
                Return False
            End If

            If Not Directory.Exists(updateFolder) Then
                Return False
            End If

            For Each sourceFile As String In Directory.GetFiles(updateFolder, "*", SearchOption.AllDirectories)
                If _stopRequested Then
                    Return False
                End If

                Dim fileName As String = Path.GetFileName(sourceFile)
                Dim upperName As String = fileName.ToUpperInvariant()
                ' The name is uppercased, so these substrings match in any case. Matching files
                ' are never checked, whichever subfolder they are in.
                If upperName.Contains("PMSUPDATER") OrElse upperName.Contains("AUTOBACKUPSERVICE") OrElse upperName.Contains("ICSHARPCODE.SHARPZIPLIB") Then
                    Continue For
                End If

                ' The relative path is the source path with the update folder prefix removed. For
                ' example, "upd\bin\a.dll" under "upd" becomes "bin\a.dll"; the leading backslash
                ' is trimmed so `Path.Combine` does not treat it as rooted.
                Dim relativePath As String = sourceFile.Substring(updateFolder.Length).TrimStart("\"c)
                ' Skips any relative path that begins with "_extract", which covers the extraction
                ' folder and anything else whose name starts the same way.
                If relativePath.StartsWith("_extract", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If

                Dim targetFile As String = Path.Combine(installFolder, relativePath)
                If Not File.Exists(targetFile) Then
                    File.AppendAllText(Logfilename, vbNewLine & "Validation missing file: " & targetFile)
                    Return False
                End If

                ' Either version may be empty, because `SafeFileVersion` returns "" on error or
                ' Nothing for files without a version resource. In that case only existence is
                ' checked for the pair.
                Dim expectedVersion As String = SafeFileVersion(sourceFile)
                Dim installedVersion As String = SafeFileVersion(targetFile)
                If Not String.IsNullOrWhiteSpace(expectedVersion) AndAlso Not String.IsNullOrWhiteSpace(installedVersion) Then
                    ' Validation fails only when the comparer returns a positive value for
                    ' (installed, expected). A zero or negative result lets the file pass.
                    If UpdateManifestComparer.CompareVersions(installedVersion, expectedVersion) > 0 Then
                        File.AppendAllText(Logfilename, vbNewLine & "Validation version mismatch: " & targetFile & " installed=" & installedVersion & " expected=" & expectedVersion)
                        Return False
                    End If
                End If
            Next

            File.AppendAllText(Logfilename, vbNewLine & "Installed file validation completed. " & DateTime.Now.ToString())
            Return True
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_ValidateInstalledFiles")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True at once if the executable is already in the application directory. Otherwise it
    ''' tries the known folders and then the downloaded ZIP, in that order, and returns False if
    ''' both fail.
    ''' </summary>
    Private Function EnsureRequiredLaunchExecutable() As Boolean
        Try
            Dim exeName As String = GetRequiredLaunchExecutableName()
            Dim destinationPath As String = Path.Combine(My.Application.Info.DirectoryPath, exeName)

            If File.Exists(destinationPath) Then
                Return True
            End If

            File.AppendAllText(Logfilename, vbNewLine & "Required launch executable missing: " & destinationPath)

            If TryRestoreLaunchExecutableFromKnownLocations(exeName, destinationPath) Then
                Return True
            End If

            If TryRestoreLaunchExecutableFromDownloadedZip(exeName, destinationPath) Then
                Return True
            End If

            File.AppendAllText(Logfilename, vbNewLine & "Required launch executable is missing and could not be restored: " & destinationPath)
            Return False
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_EnsureRequiredLaunchExecutable")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The executable name comes only from `ProdId`; if reading `ProdId` throws, the error is
    ''' swallowed and the default name below is returned.
    ''' </summary>
    Private Function GetRequiredLaunchExecutableName() As String
        Try
            ' Any ProdId other than 2 or 3 falls through to "Pmsw_Gst.exe".
            Select Case ProdId
                Case 2
                    Return "TMS_Gst.exe"
                Case 3
                    Return "LHMS.exe"
            End Select
        Catch
        End Try

        Return "Pmsw_Gst.exe"
    End Function

    ''' <summary>
    ''' Candidates are tried in order: a subfolder named after the executable, then "app.publish",
    ''' then every "PNet*" folder with the most recently written first. The first copy that succeeds
    ''' wins.
    ''' </summary>
    Private Function TryRestoreLaunchExecutableFromKnownLocations(exeName As String, destinationPath As String) As Boolean
        Try
            Dim appRoot As String = My.Application.Info.DirectoryPath
            Dim exeFolderName As String = Path.GetFileNameWithoutExtension(exeName)
            Dim candidates As New List(Of String) From {
                Path.Combine(appRoot, exeFolderName, exeName),
                Path.Combine(appRoot, "app.publish", exeName)
            }

            Try
                ' If enumerating the "PNet*" folders fails, the error is swallowed so the first
                ' two candidates are still tried.
                For Each rollbackDir In Directory.GetDirectories(appRoot, "PNet*", SearchOption.TopDirectoryOnly).OrderByDescending(Function(path As String) Directory.GetLastWriteTime(path))
                    candidates.Add(Path.Combine(rollbackDir, exeName))
                Next
            Catch
            End Try

            For Each candidate In candidates
                If String.IsNullOrWhiteSpace(candidate) OrElse Not File.Exists(candidate) Then
                    Continue For
                End If

                Try
                    ' Overwrites any partial file at the destination. A failed copy is logged and
                    ' the next candidate is tried.
                    File.Copy(candidate, destinationPath, True)
                    If File.Exists(destinationPath) Then
                        File.AppendAllText(Logfilename, vbNewLine & "Required launch executable restored from: " & candidate)
                        Return True
                    End If
                Catch ex As Exception
                    SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromKnownLocations")
                End Try
            Next
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromKnownLocations")
        End Try

        Return False
    End Function

    Private Function TryRestoreLaunchExecutableFromDownloadedZip(exeName As String, destinationPath As String) As Boolean
        Dim zipPath As String
        Try
            ' The ZIP name is the executable's base name, so "LHMS.exe" is looked up as "LHMS.zip"
            ' in the download folder.
            zipPath = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, Path.GetFileNameWithoutExtension(exeName) & ".zip")
            If Not File.Exists(zipPath) Then
                Return False
            End If

            Using archive = ZipFile.OpenRead(zipPath)
                For Each entry In archive.Entries
                    ' Entries with an empty `Name` are folder entries in the archive, so they are
                    ' skipped.
                    If String.IsNullOrWhiteSpace(entry.Name) Then
                        Continue For
                    End If

                    ' Matches the executable by file name at any depth inside the archive,
                    ' ignoring case; the first matching entry is extracted.
                    If Not Path.GetFileName(entry.FullName).Equals(exeName, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If

                    Using source = entry.Open()
                        ' `File.Create` truncates any existing file at the destination before the
                        ' entry is streamed into it.
                        Using destination = File.Create(destinationPath)
                            source.CopyTo(destination)
                        End Using
                    End Using

                    If File.Exists(destinationPath) Then
                        File.AppendAllText(Logfilename, vbNewLine & "Required launch executable restored from downloaded ZIP: " & zipPath)
                        Return True
                    End If
                Next
            End Using
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromDownloadedZip")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns "" when reading the version throws. The result is Nothing when the file has no
    ''' version resource, so callers must handle both values.
    ''' </summary>
    Private Function SafeFileVersion(filePath As String) As String
        Try
            Return FileVersionInfo.GetVersionInfo(filePath).FileVersion
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the exception through the shared module logger and also, when a log file name is set,
    ''' as a one-line "[tag] message" entry. Any failure while logging is swallowed.
    ''' </summary>
    Private Sub SafeLog(ex As Exception, tag As String)
        Try
            ModComman.JK_LogWritterText(ex, tag)
            If Not String.IsNullOrEmpty(Logfilename) Then
                File.AppendAllText(Logfilename, vbNewLine & String.Format("[{0}] {1}", tag, ex.Message))
            End If
        Catch
        End Try
    End Sub
    Private Function ServiceExists(serviceName As String) As Boolean
        Try
            ' Any failure to list services is treated as the service not existing, so
            ' `StopServiceIfRunning` then does nothing.
            Return ServiceController.GetServices().Any(Function(s) s.ServiceName.Equals(serviceName, StringComparison.OrdinalIgnoreCase))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only a service that is Running or StartPending is told to stop, and the call waits up to
    ''' `timeoutSeconds` for it. If the wait times out, the exception is logged and the update goes
    ''' on.
    ''' </summary>
    Private Sub StopServiceIfRunning(serviceName As String, Optional timeoutSeconds As Integer = 10)
        Try
            If Not ServiceExists(serviceName) Then Return
            Using sc As New ServiceController(serviceName)
                sc.Refresh()
                Select Case sc.Status
                    Case ServiceControllerStatus.Running,
                         ServiceControllerStatus.StartPending
                        sc.Stop()
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(timeoutSeconds))
                    Case Else
                        ' already stopped/stop-pending/paused – no action needed
                End Select
            End Using
        Catch ex As InvalidOperationException
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        Catch ex As ComponentModel.Win32Exception
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        Catch ex As Exception
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the user does not press OK, and then sets `_stopRequested` so later
    ''' steps stop. When nothing matching is running, or an unexpected error occurs, it returns
    ''' True.
    ''' </summary>
    Private Function ConfirmAndCloseRunningUserApplications() As Boolean
        Try
            Dim runningProcesses As List(Of Process) = GetRunningUserApplicationProcesses()
            If runningProcesses.Count = 0 Then
                Return True
            End If

            ' Process names are de-duplicated ignoring case, so several instances of one program
            ' are listed once.
            Dim names As String = String.Join(", ", runningProcesses.Select(Function(p) p.ProcessName).Distinct(StringComparer.OrdinalIgnoreCase))
            Dim message As String = "PMS related applications are currently running:" & Environment.NewLine & names & Environment.NewLine & Environment.NewLine & "Please save your work before continuing. The updater can close these applications automatically."
            ' The second button, Cancel, is the default, so pressing Enter does not close the
            ' applications.
            Dim response As DialogResult = MessageBox.Show(message, "PMS Update", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

            If response <> DialogResult.OK Then
                _stopRequested = True
                Return False
            End If

            For Each proc As Process In runningProcesses
                Try
                    If proc.HasExited Then Continue For
                    ' Processes with a main window are first asked to close, with up to 5 seconds
                    ' to exit. Any process still running is then killed, with up to 2 more seconds
                    ' to exit.
                    If proc.MainWindowHandle <> IntPtr.Zero Then
                        proc.CloseMainWindow()
                        proc.WaitForExit(5000)
                    End If
                    If Not proc.HasExited Then
                        proc.Kill()
                        proc.WaitForExit(2000)
                    End If
                Catch ex As Exception
                    SafeLog(ex, "ConfirmAndCloseRunningUserApplications")
                End Try
            Next

            Return True
        Catch ex As Exception
            SafeLog(ex, "ConfirmAndCloseRunningUserApplications")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Collects every process, except the current one, whose uppercased name contains any
    ''' user-application target. Processes that throw while being inspected, for example because
    ''' they just exited, are skipped.
    ''' </summary>
    Private Function GetRunningUserApplicationProcesses() As List(Of Process)
        Dim matches As New List(Of Process)()
        Try
            Dim currentPid As Integer = Process.GetCurrentProcess().Id

            For Each proc As Process In Process.GetProcesses()
                Try
                    If proc.Id = currentPid Then Continue For
                    Dim pname As String = proc.ProcessName.ToUpperInvariant()
                    ' `UserApplicationTargets` builds a new array for each process it is checked
                    ' against.
                    If UserApplicationTargets().Any(Function(t) pname.Contains(t)) Then
                        matches.Add(proc)
                    End If
                Catch
                End Try
            Next
        Catch ex As Exception
            SafeLog(ex, "GetRunningUserApplicationProcesses")
        End Try
        Return matches
    End Function

    ''' <summary>
    ''' The entries are uppercase because they are compared against uppercased process names.
    ''' Matching is by substring, so "TMS" matches any name that contains it.
    ''' </summary>
    Private Function UserApplicationTargets() As String()
        Return New String() {
            "PMSW",
            "PMSR",
            "PMS-IE",
            "PMSGST",
            "REAL TIME",
            "PMSUT",
            "PMSLT",
            "PMSPRT",
            "PMSIMS",
            "PMSLOCAL",
            "PMSPROGRESS",
            "SPEED",
            "PMSM",
            "PMSCLO",
            "PMSAIO",
            "PMSPATCH",
            "PMSCOMM",
            "TMS",
            "LHMS"
        }
    End Function

    Private Function BackgroundProcessTargets() As String()
        Return New String() {
            "AUTOBACKUPSERVICE",
            "PMSAUTO",
            "WINSERVICEAUNET"
        }
    End Function

    Private Sub KillMatchingProcesses(Optional includeUserApplications As Boolean = False)
        ' Background-process targets are always included; user applications are added only when
        ' requested.
        Dim targets As List(Of String) = BackgroundProcessTargets().ToList()
        If includeUserApplications Then
            targets.AddRange(UserApplicationTargets())
        End If

        Dim currentPid As Integer = Process.GetCurrentProcess().Id
        Try
            For Each proc As Process In Process.GetProcesses()
                If proc.Id = currentPid Then Continue For
                Dim pname As String = proc.ProcessName.ToUpperInvariant()
                If targets.Any(Function(t) pname.Contains(t)) Then
                    Try
                        ' Killing is tried first; if `Kill` throws, `CloseMainWindow` is tried
                        ' instead. Either way, the loop waits up to 2 seconds for the process to
                        ' exit.
                        proc.Kill()
                    Catch
                        Try
                            proc.CloseMainWindow()
                        Catch
                        End Try
                    End Try
                    Try
                        proc.WaitForExit(2000)
                    Catch
                    End Try
                End If
            Next
        Catch ex As Exception
            SafeLog(ex, "KillMatchingProcesses")
        End Try

        ' Pauses one second after the sweep, even when no process matched.
        Thread.Sleep(1000)
    End Sub

    ' Robust delete for in-use files (extract folder), then recreate the folder
    Private Sub EnsureEmptyDir(path As String)
        Try
            If Directory.Exists(path) Then
                Try
                    ' A recursive delete is tried first. If it fails, files are deleted one by one
                    ' and then the top-level subfolders, and anything that still fails to delete
                    ' is left in place.
                    Directory.Delete(path, True)
                Catch
                    ' Fallback: enumerate & delete files, then dirs (best-effort)
                    For Each f As String In Directory.GetFiles(path, "*", SearchOption.AllDirectories)
                        Try : File.Delete(f) : Catch : End Try
                    Next
                    For Each d As String In Directory.GetDirectories(path, "*", SearchOption.TopDirectoryOnly)
                        Try : Directory.Delete(d, True) : Catch : End Try
                    Next
                End Try
            End If

            ' After a successful recursive delete, the folder is recreated empty; if the fallback
            ' path left the folder standing, this step is skipped.
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If
        Catch ex As Exception
            SafeLog(ex, $"EnsureEmptyDir({path})")
        End Try
    End Sub

    Private Function MakeDatedBackupFolder(basePath As String, prefix As String) As String
        ' Try base dated folder first
        Dim datedPath As String = Path.Combine(basePath, prefix & DateTime.Now.ToString("ddMMyyyy"))
        If Not Directory.Exists(datedPath) Then
            Directory.CreateDirectory(datedPath)
            Return datedPath
        Else
            ' The counter is appended directly, with no separator. If "Bk<date>" and "Bk<date>1"
            ' already exist, "Bk<date>2" is created and returned.
            Dim num = 1
            ' find first numbered suffix that doesn't exist
            Do While Directory.Exists(datedPath & num.ToString())
                num += 1
            Loop
            Dim uniquePath = datedPath & num.ToString()
            Directory.CreateDirectory(uniquePath)
            Return uniquePath
        End If
    End Function

    ' Copies updated files in Working directory(main folder) to actual folder
    Private Function CopyFileInWorkingdir_250219(sdirstr As String, ddirstr As String)
        ' get the file attributes for directory
        ' and separate the directory in different parts 
        Dim sdir As New DirectoryInfo(sdirstr)
        Dim ddir As New DirectoryInfo(ddirstr)

        ' sub directory of directory ddir
        Dim subdir As DirectoryInfo
        ' Recurses into every subfolder before copying this level's files, so the whole tree is
        ' mirrored into the destination. The function always returns Nothing.
        For Each dir As DirectoryInfo In sdir.GetDirectories()
            ' create subdirectory of directory ddir
            Try
                ' `CreateSubdirectory` returns the existing folder when it is already there. If it
                ' throws, a `DirectoryInfo` for the expected path is built so the recursion can
                ' continue.
                subdir = ddir.CreateSubdirectory(dir.Name)
            Catch ex As Exception
                subdir = New DirectoryInfo(ddir.FullName + "\" + dir.Name)
            End Try
            ' recursive call for Copyfile for each subfolder
            CopyFileInWorkingdir_250219(dir.FullName, subdir.FullName)
        Next
        Dim check As Integer = 0
        For Each filename As FileInfo In sdir.GetFiles()
            check = 0
            ' for copying the file get the reference files 
            ' from the directory where new files are to be created
            Dim newfile As New FileInfo(Path.Combine(ddir.FullName, filename.Name))
            ' check if file doesn't exist then create new file                
            Try
                If System.IO.File.Exists(newfile.FullName) Then
                    ' If file already exist then check for file version
                    If Not IsNothing(FileVersionInfo.GetVersionInfo(newfile.FullName).FileVersion) And Not IsNothing(FileVersionInfo.GetVersionInfo(filename.FullName).FileVersion) Then
                        ' When the comparer returns a negative value for (destination, source),
                        ' the file is left as it is. Zero or a positive value overwrites the
                        ' destination with the source.
                        If UpdateManifestComparer.CompareVersions(FileVersionInfo.GetVersionInfo(newfile.FullName).FileVersion, FileVersionInfo.GetVersionInfo(filename.FullName).FileVersion) < 0 Then
                            ' If file from PMS is old then don't replace or update old file with new file
                            check = 1
                        Else
                            filename.CopyTo(Path.Combine(ddir.FullName, filename.Name), True)
                            check = 1
                        End If
                    Else
                        ' If any of file is having empty version then replace with new file
                        check = 0
                    End If
                Else

                    ' A file that does not exist in the destination is always copied.
                    filename.CopyTo(Path.Combine(ddir.FullName, filename.Name), True)
                    check = 1
                End If
            Catch ex As Exception
                ' Any exception, such as a locked destination, resets `check` so the size rule
                ' below still runs for this file.
                check = 0
            End Try

            ' When no copy happened (a missing version or an exception), the source is copied only
            ' if it is smaller than an existing destination file.
            If (check = 0) Then
                If newfile.Exists AndAlso filename.Length < newfile.Length Then
                    filename.CopyTo(Path.Combine(ddir.FullName, filename.Name), True)
                    check = 1
                End If
            End If
        Next
        Return Nothing
    End Function

End Class
