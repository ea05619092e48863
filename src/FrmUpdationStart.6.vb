' Copies an update folder tree into a working folder and controls a Windows service named
' AutoBackupService. CopyFileInWorkingdir walks the source recursively and decides for each file,
' first by file version and then by size, whether to overwrite it. Any file it cannot delete or
' overwrite goes to ScheduleLockedFileForRestart for replacement at the next reboot, and its
' Boolean result reports whether anything failed or was deferred. The service helpers stop the
' service with retries, look it up, or delete its executable through WMI.
' StartProcessAsAdministrator launches a program through the shell, and the rest gives the form a
' drop shadow and hover images.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading
Imports System.IO.Compression
Imports System.Management
Imports System.ServiceProcess
Imports System.Threading.Thread

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when any step in this folder or below failed or was deferred to reboot, and
    ''' False when every file was copied or deliberately kept. _stopRequested is checked before each
    ''' folder and file, so a stop returns the flag built up so far and leaves the rest uncopied.
    ''' </summary>
    Private Function CopyFileInWorkingdir(ByVal sdirstr As String, ByVal ddirstr As String) As Boolean
        Dim bRes As Boolean = False
        Try
            If _stopRequested Then Return bRes

            Dim sDir As New DirectoryInfo(sdirstr)
            Dim dDir As New DirectoryInfo(ddirstr)

            Dim ddDir As DirectoryInfo
            For Each srcDir As DirectoryInfo In sDir.GetDirectories()
                If _stopRequested Then Return bRes

                Try
                    ddDir = dDir.CreateSubdirectory(srcDir.Name)
                Catch ex As Exception
                    ' If the subfolder cannot be created, the recursion still runs against its
                    ' expected path, and any copy that then fails sets the flag.
                    ddDir = New DirectoryInfo(dDir.FullName & "\" & srcDir.Name)
                End Try

                ' A True from a subfolder is kept, and a False never clears a True already set.
                bRes = If(CopyFileInWorkingdir(srcDir.FullName, ddDir.FullName), True, bRes)
            Next

            Dim dFile As FileInfo
            ' 0 means the file still needs handling and 1 means it is done or must be left alone.
            ' Both the version pass and the size pass below act only while it is 0.
            Dim bCopyFileInFolder As Integer = 0
            For Each srcFile As FileInfo In sDir.GetFiles()
                If _stopRequested Then Return bRes

                bCopyFileInFolder = 0

                dFile = New FileInfo(Path.Combine(dDir.FullName, srcFile.Name))

                Try
                    ' Any file whose upper-cased name contains one of these four markers is set to
                    ' 1 here, so neither pass copies it.
                    If srcFile.Name.ToUpper().Contains("ICSHARPCODE.SHARPZIPLIB") = True Then
                        bCopyFileInFolder = 1
                    ElseIf srcFile.Name.ToUpper().Contains("PMSPLUGIN") = True Then
                        bCopyFileInFolder = 1
                    ElseIf srcFile.Name.ToUpper().Contains("PMSUPDATER") = True Then
                        bCopyFileInFolder = 1
                    ElseIf srcFile.Name.ToUpper().Contains("AUTOBACKUPSERVICE") = True Then
                        bCopyFileInFolder = 1
                    Else
                        bCopyFileInFolder = 0
                    End If
                Catch ex As Exception
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir")
                End Try

                Try
                    If bCopyFileInFolder = 0 Then
                        If File.Exists(dFile.FullName) = True Then
                            ' The version rule decides only when both files carry a file version.
                            ' If either lacks one, the flag stays 0 and the size pass handles the
                            ' file.
                            If (Not IsNothing(FileVersionInfo.GetVersionInfo(dFile.FullName).FileVersion()) And Not IsNothing(FileVersionInfo.GetVersionInfo(srcFile.FullName).FileVersion)) Then
                                ' A False answer marks the file done without copying it, so the
                                ' destination is kept.
                                If ShouldCopyVersionedFile(dFile.FullName, srcFile.FullName) Then

                                    Try
                                        ' A failed delete is scheduled for reboot, but the
                                        ' overwriting copy is still tried. If that copy succeeds,
                                        ' the flag becomes 1 and the size pass skips the file.
                                        dFile.Delete()
                                    Catch ex As Exception
                                        bRes = True
                                        ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                                    End Try
                                    Try
                                        srcFile.CopyTo(Path.Combine(dDir.FullName, srcFile.Name), True)
                                        Application.DoEvents()
                                        bCopyFileInFolder = 1
                                    Catch ex As Exception
                                        ' A failed copy leaves the flag at 0, so the size pass
                                        ' tries the same file again.
                                        bRes = True
                                        ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                                        ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir1")
                                    End Try
                                Else
                                    bCopyFileInFolder = 1
                                End If
                            Else
                                bCopyFileInFolder = 0
                            End If
                        Else
                            Try
                                srcFile.CopyTo(Path.Combine(dDir.FullName, srcFile.Name), True)
                                Application.DoEvents()
                                bCopyFileInFolder = 1
                            Catch ex As Exception
                                bRes = True
                                ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    ' An unexpected error in the version pass resets the flag to 0, so the size
                    ' pass still attempts the file.
                    bRes = True
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir2")
                    bCopyFileInFolder = 0
                End Try

                Try
                    If bCopyFileInFolder = 0 Then
                        ' Reached for unversioned files and for files the version pass could not
                        ' copy. A 1 MB source over a 1 MB destination is not larger, so it takes
                        ' the delete-then-copy branch. A 2 MB source over a 1 MB destination
                        ' overwrites directly. Reading Length of a destination that does not exist
                        ' throws, which this pass's outer catch logs and flags.
                        If Not (srcFile.Length > dFile.Length) Then
                            Try
                                Try
                                    dFile.Delete()
                                Catch ex As Exception
                                    bRes = True
                                    ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                                End Try
                                srcFile.CopyTo(Path.Combine(dDir.FullName, srcFile.Name), True)
                                Application.DoEvents()
                                bCopyFileInFolder = 1
                            Catch ex As Exception
                                bRes = True
                                ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                                ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir3")
                            End Try
                        Else
                            Try
                                srcFile.CopyTo(Path.Combine(dDir.FullName, srcFile.Name), True)
                                Application.DoEvents()
                                bCopyFileInFolder = 1
                            Catch ex As Exception
                                bRes = True
                                ScheduleLockedFileForRestart(srcFile.FullName, dFile.FullName)
                                ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir3")
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    bRes = True
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir4")
                End Try
            Next
        Catch ex As Exception
            ' Errors outside the per-file handlers, such as listing a folder that does not exist,
            ' only set the flag and are not logged.
            bRes = True
        End Try


        Return bRes
    End Function

    ''' <summary>
    ''' Failures while scheduling are only logged, so the copy loop continues with the next file.
    ''' </summary>
    Private Sub ScheduleLockedFileForRestart(ByVal sourceFilePath As String, ByVal targetFilePath As String)
        Try
            RebootFileReplace.ScheduleReplaceOnReboot(sourceFilePath, targetFilePath, Logfilename)
        Catch ex As Exception
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_ScheduleLockedFileForRestart")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when both versions are non-blank and CompareVersions of the existing
    ''' version against the incoming one gives zero or more. A blank version or any exception
    ''' returns False, and the caller then keeps the existing file.
    ''' </summary>
    Private Function ShouldCopyVersionedFile(ByVal existingFilePath As String, ByVal incomingFilePath As String) As Boolean
        Try
            Dim currentVersion As String = FileVersionInfo.GetVersionInfo(existingFilePath).FileVersion
            Dim incomingVersion As String = FileVersionInfo.GetVersionInfo(incomingFilePath).FileVersion

            If String.IsNullOrWhiteSpace(currentVersion) OrElse String.IsNullOrWhiteSpace(incomingVersion) Then
                Return False
            End If

            Return UpdateManifestComparer.CompareVersions(currentVersion, incomingVersion) >= 0
        Catch ex As Exception
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_ShouldCopyVersionedFile")
            Return False
        End Try
    End Function


    Private Sub btnDiscard_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.MouseEnter
        On Error Resume Next
        btnDiscard.Image = My.Resources.cancel_h
    End Sub

    Private Sub btnDiscard_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiscard.MouseLeave
        On Error Resume Next
        btnDiscard.Image = My.Resources.cancel
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The drop-shadow class style is ORed into the base parameters, and the window reads
            ' them when its handle is created.
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the service is absent, already stopped, stops within waitSeconds, or
    ''' reports native error 1062 on stop, and False once every attempt fails. The loop runs retries
    ''' + 1 times, so the defaults give four attempts, each waiting up to 10 seconds and then
    ''' pausing 500 ms.
    ''' </summary>
    Public Function StopAutoBackupService(Optional retries As Integer = 3, Optional waitSeconds As Integer = 10) As Boolean
        Try
            Dim services = System.ServiceProcess.ServiceController.GetServices()
            Dim svcController = services.FirstOrDefault(Function(s) s.ServiceName.Equals("AutoBackupService", StringComparison.OrdinalIgnoreCase))
            If svcController Is Nothing Then
                Return True 'service not installed
            End If

            Using s = svcController
                For i = 0 To retries
                    s.Refresh()
                    If s.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                        Return True
                    ElseIf s.Status = ServiceProcess.ServiceControllerStatus.StopPending Then
                        Try
                            ' A timeout here is swallowed. StopPending is not in the list below,
                            ' so the attempt only sleeps and the status is read again.
                            s.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(waitSeconds))
                            Return True
                        Catch
                        End Try
                    End If

                    If s.Status = ServiceProcess.ServiceControllerStatus.Running OrElse
                   s.Status = ServiceProcess.ServiceControllerStatus.StartPending OrElse
                   s.Status = ServiceProcess.ServiceControllerStatus.ContinuePending OrElse
                   s.Status = ServiceProcess.ServiceControllerStatus.PausePending OrElse
                   s.Status = ServiceProcess.ServiceControllerStatus.Paused Then
                        Try
                            s.Stop()
                            s.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(waitSeconds))
                            Return True
                        Catch ioe As InvalidOperationException
                            ' Stop can wrap the native error inside an InvalidOperationException,
                            ' so the inner code is checked here as well as on a bare
                            ' Win32Exception below.
                            Dim win32Error = TryCast(ioe.InnerException, System.ComponentModel.Win32Exception)
                            If win32Error IsNot Nothing AndAlso win32Error.NativeErrorCode = 1062 Then
                                Return True
                            End If
                            SafeLog(ioe, "StopAutoBackupService.InvalidOperationException")
                        Catch ex As System.ComponentModel.Win32Exception
                            If ex.NativeErrorCode = 1062 Then
                                Return True
                            End If
                            SafeLog(ex, "StopAutoBackupService.Win32Exception")
                        Catch ex As Exception
                            SafeLog(ex, "StopAutoBackupService.GeneralStopError")
                        End Try
                    End If
                    Threading.Thread.Sleep(500)
                Next
            End Using
        Catch ex As Exception
            SafeLog(ex, "StopAutoBackupService.Outer")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Deletes the executable whenever the service exists in any state other than Running,
    ''' including pending states. Only the first name match is handled, and the results go to the
    ''' console.
    ''' </summary>
    Sub CheckAndDeleteAutoBackupServiceExe()
        Dim serviceNamejk As String = "AutoBackupService"
        Dim serviceFound As Boolean = False

        For Each svc As System.ServiceProcess.ServiceController In System.ServiceProcess.ServiceController.GetServices()
            If svc.ServiceName.Equals(serviceNamejk, StringComparison.OrdinalIgnoreCase) Then
                serviceFound = True

                If svc.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                    DeleteServiceExecutable(serviceNamejk)
                Else
                    Console.WriteLine($"{serviceNamejk} is running.")
                End If

                Exit For
            End If
        Next

        If Not serviceFound Then
            Console.WriteLine($"Service '{serviceNamejk}' not found.")
        End If
    End Sub


    Private Sub DeleteServiceExecutable(serviceName As String)
        Try
            ' Backslashes and single quotes are escaped so the name fits inside the quoted WQL
            ' string literal.
            Dim query As String = $"SELECT * FROM Win32_Service WHERE Name = '{serviceName.Replace("\", "\\").Replace("'", "\'")}'"
            Dim searcher As New System.Management.ManagementObjectSearcher(query)
            For Each wmiService As System.Management.ManagementObject In searcher.Get()
                Dim pathName As String = wmiService("PathName").ToString()
                ' PathName can carry arguments after the executable. A quoted path runs to its
                ' closing quote; otherwise the first space-separated token is the executable path.
                Dim pathParts As String() = If(pathName.StartsWith(""""), pathName.Substring(1).Split(""""c), pathName.Split(" "c))
                ' For example, "C:\Svc\a.exe" -k loses its leading quote, is split at the closing
                ' quote, and yields C:\Svc\a.exe. Trim removes any quote left on an unquoted
                ' token.
                Dim executablePath As String = pathParts(0).Trim(""""c)

                If File.Exists(executablePath) Then
                    File.Delete(executablePath)
                    Console.WriteLine($"Deleted executable: {executablePath}")
                Else
                    Console.WriteLine($"Executable not found: {executablePath}")
                End If
            Next
        Catch ex As Exception
            ' Any failure, such as a locked file, is only written to the console and is not
            ' rethrown.
            Console.WriteLine($"Error deleting executable: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Compares upper-cased names, so the match ignores case. Returns the first matching
    ''' controller, or Nothing when none matches or listing services throws. With no declared return
    ''' type, the result is an Object.
    ''' </summary>
    Public Function GetAutoBackupService()
        Try
            Dim AllSrvc() As ServiceController = ServiceController.GetServices
            For iCntr As Integer = 0 To AllSrvc.Length - 1

                If AllSrvc(iCntr).ServiceName.ToUpper = "AutoBackupService".ToUpper Then
                    Return AllSrvc(iCntr)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' runas = 0 sets the runas verb, which asks Windows for elevation, and any other value starts
    ''' the program normally. show maps 0 to Normal, 1 to Hidden, 2 to Minimized and 3 to Maximized,
    ''' and other values keep the default style.
    ''' </summary>
    Public Sub StartProcessAsAdministrator(path As String, Optional runas As Integer = 0, Optional show As Integer = 0)
        ' Every failure, including a declined elevation prompt, is ignored, and the caller gets no
        ' result.
        On Error Resume Next
        Dim startinfo As ProcessStartInfo = New ProcessStartInfo()

        startinfo.FileName = path

        If runas = 0 Then
            startinfo.Verb = "runas"
        End If

        startinfo.Arguments = ""

        If show = 0 Then
            startinfo.WindowStyle = ProcessWindowStyle.Normal
        ElseIf show = 1 Then
            startinfo.WindowStyle = ProcessWindowStyle.Hidden
        ElseIf show = 2 Then
            startinfo.WindowStyle = ProcessWindowStyle.Minimized
        ElseIf show = 3 Then
            startinfo.WindowStyle = ProcessWindowStyle.Maximized
        End If

        startinfo.UseShellExecute = True  'Requests elevation

        Process.Start(startinfo)
    End Sub

End Class
