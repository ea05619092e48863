''' <summary>
''' The start's error logging switch, the logging calls and ModComman's helpers. Their logs go
''' beside the program: under a test host, beside the test host.
''' </summary>
Public Class LoggingAndHelpersTests
    Public Sub New()
        ' Each test starts from a fresh program folder.
        ResetProgramFolder()
    End Sub

    <Fact>
    Public Sub ErrorLogASwitchesOnTheGlobalExceptionLog()
        Dim errorLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        ' The mere presence of ErrorLogA.txt beside the program, even empty, switches on the
        ' global exception log.
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLogA.txt"), "")

        GlobalErrorHandler.InitGlobalErrorHandler()
        Try
            ' Mono raises no FirstChanceException; a form's unhandled exception comes this way.
            Application.OnThreadException(New InvalidOperationException("a form failed"))
        Finally
            ' The handlers are removed in Finally, so later tests in the same process do not log
            ' their exceptions into ErrorLog.txt.
            RemoveHandler AppDomain.CurrentDomain.FirstChanceException, AddressOf GlobalErrorHandler.LogException
            RemoveHandler Application.ThreadException, AddressOf GlobalErrorHandler.OnThreadException
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf GlobalErrorHandler.OnUnhandledException
        End Try
        ' This entry has no space after the colon, unlike the INFO entries LogMessage writes,
        ' checked below.
        Assert.Contains("""message"":""a form failed""", File.ReadAllText(errorLog))
    End Sub

    <Fact>
    Public Sub LogMessageWritesTheOperationLineAndAnInfoEntry()
        Dim operationLog As String = Path.Combine(Application.StartupPath, "OPERATION", "PMSWNET.txt")

        GlobalErrorHandler.LogMessage("package verified", "DownloadFileUnzip", "FrmUpdationStart")

        ' The arguments go in as message, method and class, but the line ends with them in the
        ' reverse order: class, method, message.
        Assert.EndsWith(": FrmUpdationStart : DownloadFileUnzip : package verified", File.ReadAllLines(operationLog).Last())
        Assert.Contains("""level"": ""INFO""", File.ReadAllText(Path.Combine(Application.StartupPath, "ErrorLog.txt")))

        ' Another writer holds PMSWNET.txt: that line is lost, the call still returns and writes its entry.
        Using held As New FileStream(operationLog, FileMode.Append, FileAccess.Write, FileShare.None)
            GlobalErrorHandler.LogMessage("log held", "DownloadFileUnzip", "FrmUpdationStart")
        End Using
        Assert.Contains("""message"": ""log held""", File.ReadAllText(Path.Combine(Application.StartupPath, "ErrorLog.txt")))
    End Sub

    <Fact>
    Public Sub HelpersCompareVersionsSizeFoldersAndKeepErrorFiles()
        ' Returns 1 when the second version is newer, and 0 when both are equal.
        Assert.Equal(1, ModComman.CompareVersionjk("10.53.00", "11.50.00"))
        Assert.Equal(0, ModComman.CompareVersionjk("11.50", "11.50"))

        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pms-size-" & Guid.NewGuid().ToString("N")))
        File.WriteAllBytes(Path.Combine(folder.FullName, "a.dll"), New Byte(9) {})
        File.WriteAllBytes(Path.Combine(folder.FullName, "a.OLD"), New Byte(99) {})
        File.WriteAllBytes(Path.Combine(folder.CreateSubdirectory("sub").FullName, "b.dll"), New Byte(4) {})
        ' Files are a.dll (10 bytes), a.OLD (100) and sub/b.dll (5). The default size, 10, counts
        ' only top-level files. With True it is 15, adding the subfolder. .OLD files are left out
        ' in both cases, or the totals would be 110 and 115.
        Assert.Equal(10L, ModComman.getDirSize(folder))
        Assert.Equal(15L, ModComman.getDirSize(folder, True))

        ' One second formats as three two-digit fields, hh:mm:ss.
        Assert.Matches("^\d\d:\d\d:\d\d$", ModComman.getCopyTime(1000))

        ModComman.JK_LogWritterText(New IOException("disk full"), "HelpersTest")
        ' The file name is the tag plus _Err.txt under OPERATION\ERROR\PmsUpdaterLog. The entry
        ' wraps the exception message as Run Time Ex:(message).
        Dim errorFile As String = Path.Combine(Application.StartupPath, "OPERATION", "ERROR", "PmsUpdaterLog", "HelpersTest_Err.txt")
        Assert.Contains("Run Time Ex:(disk full)", File.ReadAllText(errorFile))

        Dim tracker As String = Path.Combine(Application.StartupPath, "OPERATION", "errorlog", "tracker.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(tracker))
        File.WriteAllText(tracker, "")
        ' The name given is the file name without .txt, inside OPERATION\errorlog.
        Call New clsPmsErrorLog().pmsDeleteExceptionTrackerFilejk("tracker")
        Assert.False(File.Exists(tracker))
    End Sub

    <Fact>
    Public Sub RestartValidationPromotesThePendingManifestOnlyWhenEveryPackageVerifies()
        Dim installed As String = Path.Combine(ProgramFolder, "Reports", "templates.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(installed))
        File.WriteAllText(installed, "12345")
        Dim pendingState As String = Path.Combine(ProgramFolder, "pending-package-state.xml")
        Dim pendingManifest As String = Path.Combine(ProgramFolder, "pending-updater.xml")
        Dim localManifest As String = Path.Combine(ProgramFolder, "updater.xml")
        File.WriteAllText(localManifest, Manifest("Reports.zip", "2.0.0"))
        File.WriteAllText(pendingManifest, Manifest("Reports.zip", "2.1.0"))
        Dim state As New PackageInstallState() With {.PackageName = "Reports.zip", .ExtractionSucceeded = True}
        ' The installed file holds 5 bytes but the expectation says 6. Verification fails, so the
        ' pending state and manifest stay and the local manifest keeps 2.0.0.
        state.Files.Add(New PackageFileExpectation() With {.RelativePath = Path.Combine("Reports", "templates.txt"), .Length = 6})

        PendingPackageStateStore.Save(pendingState, {state})
        ModComman.ValidatePendingPackagesAfterRestart()
        Assert.True(File.Exists(pendingState))
        Assert.True(File.Exists(pendingManifest))
        Assert.Contains("2.0.0", File.ReadAllText(localManifest))

        ' With the length now matching, every package verifies. The pending files are removed and
        ' the local manifest takes 2.1.0.
        state.Files(0).Length = 5
        PendingPackageStateStore.Save(pendingState, {state})
        ModComman.ValidatePendingPackagesAfterRestart()
        Assert.False(File.Exists(pendingState))
        Assert.False(File.Exists(pendingManifest))
        Assert.Contains("2.1.0", File.ReadAllText(localManifest))
    End Sub
End Class
