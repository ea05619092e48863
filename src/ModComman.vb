Imports System.IO
Imports System.Security.Principal
Imports System.ServiceProcess

Module ModComman
    Public FrmWait As JK_FrmWaitForConfirmation
    Public downloadFolderName As String = "AUPatch"
    ''' <summary>
    ''' CheckUpdate appends "updater.xml" straight onto the server path it receives, so this base
    ''' must keep its trailing slash.
    ''' </summary>
    Public SourcePath As String = "http://telsavia.example/fl/dfile/"
    ''' <summary>
    ''' Built once, when the module initializes, from SourcePath's initial value; assigning
    ''' SourcePath later does not change it.
    ''' </summary>
    Public SourceFile As String = SourcePath & "updater.xml"
    Public ProdId As Integer = 1
    Public newversion As String = ""
    Public RegistrationNo As String = "License not available"
    Public emailmsg As New System.Text.StringBuilder()
    Public Logfilename As String = "AutoU.log"
    ''' <summary>
    ''' CheckUpdate replaces this with one of three captions: newer packages found, up to date, or
    ''' server unreachable.
    ''' </summary>
    Public ConfirmationCaption As String = "New version is available for your software" & vbCrLf & "and is ready to install."
    Public IncludeAdvancePackages As Boolean = False
    Public _worker As System.Threading.Thread
    Public _stopRequested As Boolean = False
    Public arrValues() As String
    Public downloadMissingOnly As Boolean = True
    Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Long
    Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Long) As Long
    ''' <summary>
    ''' Estimates how long copying totalsizeInByte bytes will take. It times one real copy of an
    ''' executable in the program folder, scales that time linearly and returns it as hh:mm:ss.
    ''' </summary>
    Public Function getCopyTime(Optional ByVal totalsizeInByte As Long = 0) As String
        On Error Resume Next
        Dim _stopWatch As New Stopwatch()
        Dim etime As TimeSpan = New TimeSpan()
        Dim FileCopyt, ft As FileInfo
        Dim copysizeByte As Long = 0
        _stopWatch.Start()
        ' The named executable is used as the sample when it exists; otherwise the running
        ' application's own executable is copied instead.
        ft = New FileInfo(Path.Combine(My.Application.Info.DirectoryPath, "Pmsw_Gst.exe"))
        If File.Exists(ft.FullName) Then
            ' The copy overwrites any earlier sample file and is deleted again below, so only the
            ' elapsed time is kept.
            FileCopyt = ft.CopyTo(Path.Combine(My.Application.Info.DirectoryPath, "blankc.accdb"), True)
            Application.DoEvents()
        Else
            ft = New FileInfo(Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe"))
            FileCopyt = ft.CopyTo(Path.Combine(My.Application.Info.DirectoryPath, "blankc.accdb"), True)
            Application.DoEvents()
        End If
        copysizeByte = ft.Length
        FileCopyt.Delete()
        ft = Nothing
        FileCopyt = Nothing
        Application.DoEvents()
        _stopWatch.Stop()
        etime = _stopWatch.Elapsed
        ' With the default zero, the result is just the measured time of the sample copy itself.
        If totalsizeInByte <> 0 Then
            ' Scales the measured time by the size ratio. A 2,000,000-byte sample copied in 40 ms
            ' with a 100,000,000-byte total gives 50 × 40 = 2,000 ms, formatted as 00:00:02.
            Dim ssize As Double = (totalsizeInByte / copysizeByte) * etime.TotalMilliseconds
            etime = TimeSpan.FromMilliseconds(ssize)
            ' Estimates under one second are raised to three seconds, so a 10 ms estimate still
            ' reports 00:00:03.
            If etime.TotalSeconds < 1 Then
                etime = TimeSpan.FromSeconds(3)
            End If
        End If
        ' Only the hour, minute and second components are formatted. Hours runs from 0 to 23, so a
        ' 25-hour estimate shows as 01:00:00.
        Return String.Format("{0:00}:{1:00}:{2:00}",
                                              etime.Hours,
                                              etime.Minutes, etime.Seconds)
    End Function
    ''' <summary>
    ''' Sums file lengths in bytes, skipping .OLD and .BAK files in any letter case. With addsubdr
    ''' the flag is passed down, so every nested folder is counted. Example: a.dll of 300 bytes and
    ''' b.Bak of 50 bytes give 300.
    ''' </summary>
    Public Function getDirSize(ByVal d As DirectoryInfo, Optional ByVal addsubdr As Boolean = False) As Long
        On Error Resume Next
        Dim di As FileInfo() = d.GetFiles()
        Dim fi As FileInfo
        Dim Sizes As Long
        For Each fi In di
            If String.CompareOrdinal(fi.Extension.ToUpper, ".OLD") = 0 Or
               String.CompareOrdinal(fi.Extension.ToUpper, ".BAK") = 0 Then
                Continue For
            End If
            Sizes += fi.Length
        Next
        If addsubdr Then
            Dim diSub As DirectoryInfo() = d.GetDirectories()
            Dim diSubDir As DirectoryInfo
            For Each diSubDir In diSub
                Sizes += getDirSize(diSubDir, addsubdr)
            Next
        End If
        Return Sizes
    End Function
    ''' <summary>
    ''' Launches the named file from the program folder through the shell; only the branch taken
    ''' when the current identity is in the Administrators role sets the runas verb.
    ''' </summary>
    Public Function installsoftware(ByVal filename As String, Optional ByVal exitApp As Boolean = True)
        Try
            If Not exitApp Then
                MsgBox("It is necessity to close The Programme before installation of PMSW", MsgBoxStyle.Information)
            End If
            Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
            If Not principal.IsInRole(WindowsBuiltInRole.Administrator) Then
                Dim runsoft As New Process
                With runsoft
                    .StartInfo.UseShellExecute = True
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
                    .StartInfo.FileName = My.Application.Info.DirectoryPath & "\" & filename
                    .StartInfo.Arguments = ""
                    .Start()
                End With
            Else
                Dim runsoft As New Process
                With runsoft
                    .StartInfo.UseShellExecute = True
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
                    .StartInfo.FileName = My.Application.Info.DirectoryPath & "\" & filename
                    .StartInfo.Verb = "runas"
                    .StartInfo.Arguments = ""
                    .Start()
                End With
            End If
            If Not exitApp Then
                Application.Exit()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "ModComman_installsoftware")
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Function
    ''' <summary>
    ''' Each call appends one entry to &lt;frmName&gt;_Err.txt in the log folder under
    ''' OPERATION\ERROR in the startup folder. The folder is created first, and the append creates
    ''' the file.
    ''' </summary>
    Sub JK_LogWritterText(ByVal err As Exception, ByVal frmName As String)
        On Error Resume Next
        If Not Directory.Exists(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog") Then
            Directory.CreateDirectory(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog")
        End If
        Dim st As New StackTrace(err, True)
        Dim LineNo As String, methodNames As String
        LineNo = Right(st.ToString, st.ToString.Length - st.ToString.LastIndexOf(":line") - 5)
        methodNames = String.Empty
        ' Lists each frame's method name on its own line, starting with the method that threw.
        For Each frame As StackFrame In st.GetFrames()
            methodNames &= frame.GetMethod.Name & vbCrLf
        Next
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog\" & frmName & "_Err.txt", "  LN: -" & LineNo & "  -Run Time Ex:(" & err.Message & ") Fun:" & methodNames & vbCrLf, True)
    End Sub 'JK_LogWritterText

    ''' <summary>
    ''' Returns dV compared with sV: positive when dV is the higher version, zero when they are
    ''' equal, negative when dV is lower. Parts compare numerically, so sV "1.2" and dV "1.10"
    ''' return a positive value.
    ''' </summary>
    Public Function CompareVersionjk(sV As String, dV As String) As Integer
        On Error Resume Next
        Dim t As Integer = 0
        Dim sver As New Version(sV)
        Dim dver As New Version(dV)
        t = dver.CompareTo(sver)
        sver = Nothing
        dver = Nothing
        Return t
    End Function
    ''' <summary>
    ''' Application.Run blocks the calling thread until the wait window closes, running that
    ''' window's message loop on this thread.
    ''' </summary>
    Sub ShowWait()
        On Error Resume Next
        FrmWait = New JK_FrmWaitForConfirmation
        Application.Run(FrmWait)
        Application.DoEvents()
    End Sub
    Sub JK_ShowFrmUpdationStart()
        On Error Resume Next
        Application.Run(New FrmUpdationStart)
        Application.DoEvents()
        ' Every way out of the update window ends the program. Application.Exit on this thread
        ' doesn't end the confirmation window's loop under Mono, so the program ends here.
        End
    End Sub
    Sub CloseWaitForm()
        On Error Resume Next
        ' Invoke runs Close on the thread that created the form's handle, which is the thread
        ' running ShowWait's loop. The handle check skips windows not yet created or already
        ' destroyed, where Invoke would throw.
        If FrmWait IsNot Nothing AndAlso FrmWait.IsHandleCreated Then
            FrmWait.Invoke(New MethodInvoker(AddressOf FrmWait.Close))
        End If
    End Sub
    ''' <summary>
    ''' After a restart that replaced locked files: when every pending package verifies against the
    ''' program folder, pending-updater.xml becomes the local updater.xml and both pending files
    ''' are removed. Otherwise they stay, and each failure is logged.
    ''' </summary>
    Sub ValidatePendingPackagesAfterRestart()
        Dim programFolder As String = My.Application.Info.DirectoryPath
        Dim pendingState As String = Path.Combine(programFolder, "pending-package-state.xml")
        Dim pendingUpdaterXml As String = Path.Combine(programFolder, "pending-updater.xml")
        ' Ordinary starts have no state file and return here without touching updater.xml.
        If Not File.Exists(pendingState) Then Return
        Try
            Dim allVerified As Boolean = True
            For Each pendingPackage In PendingPackageStateStore.Load(pendingState)
                Dim verification As PackageValidationResult = PackageInstallVerifier.ValidatePackage(pendingPackage, programFolder)
                If Not verification.Succeeded Then
                    allVerified = False
                    TraceLog.Write("RestartValidation.Failed", pendingPackage.PackageName & " | " & verification.FailureMessage)
                End If
            Next
            ' Any failed package keeps both pending files, so the next start runs the same checks
            ' again.
            If Not allVerified Then Return
            ' The manifest is promoted before the pending files are deleted, so an interruption in
            ' between leaves the state file for the next start to retry.
            PackageManifestPromoter.WriteServerManifest(pendingUpdaterXml, Path.Combine(programFolder, "updater.xml"))
            File.Delete(pendingUpdaterXml)
            File.Delete(pendingState)
        Catch ex As Exception
            TraceLog.WriteException("RestartValidation.Failed", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the startup window first. The chosen product's update check and the confirmation window
    ''' follow only when that window returns a result with nextStep set.
    ''' </summary>
    Sub Main()
        InitGlobalErrorHandler()
        ' Runs before the startup window so the local updater.xml already reflects packages
        ' finished by a restart when CheckUpdate compares against it.
        ValidatePendingPackagesAfterRestart()
        Dim startup As New FrmStartup()
        Application.Run(startup)
        If startup.Result Is Nothing OrElse Not startup.Result.nextStep Then Return
        ProdId = startup.Result.ProductId
        ' The Boolean result is ignored; what carries forward is the caption and newversion this
        ' call sets.
        CheckUpdate(SourcePath, "")
        Application.Run(FrmConformForNewVersion)
    End Sub
    ''' <summary>
    ''' Fetches the server's updater.xml into the download folder and compares it with the local
    ''' one. True when the server has a package that is newer or missing locally. The second
    ''' argument is always passed empty and is not read.
    ''' </summary>
    Public Function CheckUpdate(ByVal serverPath As String, ByVal unusedArgument As String) As Boolean
        Dim serverManifest As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
        Try
            ' CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(Path.GetDirectoryName(serverManifest))
            Using client As New SafeWebClient()
                client.DownloadFile(serverPath & "updater.xml", serverManifest)
            End Using
        Catch ex As Exception
            JK_LogWritterText(ex, "ModComman_CheckUpdate")
            ConfirmationCaption = "The update server could not be reached." & vbCrLf & "Please try again later."
            Return False
        End Try
        newversion = FrmConformForNewVersion.GetPackageVersionFromManifest(serverManifest)
        Dim compare As UpdateManifestCompareResult = UpdateManifestComparer.CompareFiles(serverManifest, Path.Combine(My.Application.Info.DirectoryPath, "updater.xml"), My.Application.Info.DirectoryPath)
        ' True requires a valid comparison listing at least one changed file; an invalid
        ' comparison falls through to the up-to-date caption.
        If compare.IsValid AndAlso compare.ChangedFiles.Count > 0 Then
            ConfirmationCaption = "New version is available for your software" & vbCrLf & "and is ready to install."
            Return True
        End If
        ConfirmationCaption = "Your software is up-to-date" & vbCrLf & "no need to update"
        Return False
    End Function
    ''' <summary>
    ''' Each server gets its own download folder, e.g. AUPatch_telsavia_example for
    ''' http://telsavia.example/, so the files and checkpoints of two servers never mix.
    ''' </summary>
    Public Function GetDownloadFolderNameForSource(ByVal serverUrl As String) As String
        ' The Uri constructor throws for relative or malformed input. Another example: host srv
        ' with path /fl/dfile/ gives srv/fl/dfile/, then srv_fl_dfile_, trimmed to
        ' AUPatch_srv_fl_dfile. Trim applies before the prefix is added, so the prefix's
        ' underscore stays.
        Dim serverUri As New Uri(serverUrl)
        Return "AUPatch_" & String.Concat((serverUri.Host & serverUri.AbsolutePath).Select(Function(c) If(Char.IsLetterOrDigit(c), c, "_"c))).Trim("_"c)
    End Function
    ''' <summary>
    ''' The resume checkpoint is &lt;program folder&gt;\&lt;downloadFolderName&gt;\&lt;fileName&gt;.dat, one value a
    ''' line. Saving appends the value and reads the file back, so values(0) is always the first
    ''' value ever saved.
    ''' </summary>
    Sub JK_LoadValues(ByRef values() As String, ByVal fileName As String)
        Dim datFile As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, fileName & ".dat")
        ' When the file is missing, values is left as it was, not cleared.
        If File.Exists(datFile) Then values = File.ReadAllLines(datFile)
    End Sub
    Sub JK_saveValues(ByRef values() As String, ByVal value As String, ByVal fileName As String)
        ' AppendAllText creates the .dat file when it is missing but not the download folder;
        ' saving the same value twice stores it twice.
        File.AppendAllText(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, fileName & ".dat"), value & Environment.NewLine)
        JK_LoadValues(values, fileName)
    End Sub
    Function JK_CheckValues(ByVal values() As String, ByVal value As String) As Boolean
        ' Nothing means no checkpoint yet; otherwise the match is exact and case-sensitive.
        Return values IsNot Nothing AndAlso values.Contains(value)
    End Function
    ''' <summary>
    ''' Resets the auto-update service: aucheckstate.dat STOP, service stopped, uninstalled and
    ''' installed again through the batch files, then START.
    ''' </summary>
    Sub btnDiscardClick()
        On Error Resume Next
        Dim result As Integer
        Dim batchFilePath As String
        ' This shared setting turns off cross-thread checks for every control in the process, not
        ' just for this call.
        Control.CheckForIllegalCrossThreadCalls = False
        ' A late-bound scripting object; each call made on it below is resolved at run time.
        Dim fileSystemObj = CreateObject("Scripting.FileSystemObject")
        If (Not fileSystemObj.FolderExists(My.Application.Info.DirectoryPath & "\" & downloadFolderName)) Then
            fileSystemObj.CreateFolder(My.Application.Info.DirectoryPath & "\" & downloadFolderName)
        End If
        ' Overwrite is on, so the file holds just STOP.
        Dim output = fileSystemObj.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
        output.WriteLine("STOP")
        output.Close()
        Dim sc As New ServiceController("WinServiceAUNet4")
        ' Stop is requested only from Running or StartPending, and Stop returns without waiting
        ' for the service to reach Stopped.
        If sc.Status = ServiceControllerStatus.Running OrElse sc.Status = ServiceControllerStatus.StartPending Then
            sc.Stop()
        End If
        If fileSystemObj.FileExists(My.Application.Info.DirectoryPath & "\UnInstallService.bat") Then
            batchFilePath = My.Application.Info.DirectoryPath & "\UnInstallService.bat"
            ' Window style 0 hides the batch window, and Wait False makes Shell return at once
            ' with the process ID.
            result = Shell(batchFilePath, 0, False) 'running the batch file
        Else
            ' Writes an uninstall batch when none exists. %~dp0 is the batch file's own folder, so
            ' the service executable is looked up beside it.
            output = fileSystemObj.CreateTextFile(My.Application.Info.DirectoryPath & "\UnInstallService.bat", True)
            output.WriteLine("set installutil=""C:\Windows\Microsoft.NET\Framework\v4.0.30319\installutil.exe""")
            output.WriteLine("set service=WinServiceAUNet4.exe")
            output.WriteLine("%installutil% -u %~dp0\%service%")
            output.WriteLine("pause")
            output.Close()
            batchFilePath = My.Application.Info.DirectoryPath & "\UnInstallService.bat"
            result = Shell(batchFilePath, 0, False) 'running the batch file
        End If
        If fileSystemObj.FileExists(My.Application.Info.DirectoryPath & "\InstallService.bat") Then
            batchFilePath = My.Application.Info.DirectoryPath & "\InstallService.bat"
            result = Shell(batchFilePath, 0, False) 'running the batch file
            ' START is written right after the install batch is launched, not after it finishes.
            output = fileSystemObj.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
            output.WriteLine("START")
            output.Close()
        Else
            output = fileSystemObj.CreateTextFile(My.Application.Info.DirectoryPath & "\InstallService.bat", True)
            output.WriteLine("set installutil=""C:\Windows\Microsoft.NET\Framework\v4.0.30319\installutil.exe""")
            output.WriteLine("set service=WinServiceAUNet4.exe")
            output.WriteLine("%installutil% %~dp0\%service%")
            output.WriteLine("pause")
            output.Close()
            batchFilePath = My.Application.Info.DirectoryPath & "\InstallService.bat"
            result = Shell(batchFilePath, 0, False) 'running the batch file
            output = fileSystemObj.CreateTextFile(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\aucheckstate.dat", True)
            output.WriteLine("START")
            output.Close()
        End If
        fileSystemObj = Nothing
    End Sub
#Region "Password validation helper"
    ''' <summary>
    ''' An empty return means the password was rejected. Any other value sets Bypass.
    ''' </summary>
    Public Function GetServerUrlIfPasswordValid(pwd As String) As String
        ' The returned URL is fixed in code; pwd only chooses between it and an empty string.
        If pwd = "admin" Then
            Return "http://telsavia.example/"
        End If
        Return String.Empty
    End Function
#End Region
End Module
