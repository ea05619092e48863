Imports System.Xml

''' <summary>
''' The rules the update rests on: manifest comparison, the advance policy, the resume checkpoint,
''' the manifest merge, the pending state and the package verification.
''' </summary>
Public Class UpdateRulesTests
    ''' <summary>
    ''' Each test instance gets its own temporary folder, so files written by one test never meet
    ''' another's.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "pms-rules-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ResetProgramFolder()
        Directory.CreateDirectory(_folder)
    End Sub

    ''' <summary>
    ''' Creates any parent folders first, so nested names such as update\Reports\templates.txt can
    ''' be written; returns the full path.
    ''' </summary>
    Private Function WriteFile(name As String, content As String) As String
        Dim fullPath As String = Path.Combine(_folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
        File.WriteAllText(fullPath, content)
        Return fullPath
    End Function

    <Fact>
    Public Sub CompareFilesListsPackagesNewerOnServerOrMissingLocally()
        ' The local manifest spells the package pmsw_gst.zip in lower case, yet the comparison
        ' still pairs it with Pmsw_Gst.zip.
        Dim server As String = WriteFile("server.xml", Manifest("Pmsw_Gst.zip", "11.50.00", "Reports.zip", "2.0.0", "New.zip", "1.0"))
        Dim local As String = WriteFile("local.xml", Manifest("pmsw_gst.zip", "10.53.00", "Reports.zip", "2.0.0"))

        Dim result = UpdateManifestComparer.CompareFiles(server, local, _folder)

        Assert.True(result.IsValid)
        Assert.Equal(3, result.TotalServerPackages)
        ' Changed files keep the server manifest's order: Pmsw_Gst.zip, newer at 11.50.00 against
        ' 10.53.00, then New.zip, which is absent locally.
        Assert.Equal({"Pmsw_Gst.zip", "New.zip"}, result.ChangedFiles.Select(Function(c) c.FileName))
        Assert.Equal("10.53.00", result.ChangedFiles(0).LocalVersion)
        ' Reports.zip has the same 2.0.0 on both sides, so it is skipped, not changed.
        Assert.Equal({"Reports.zip"}, result.SkippedFiles)
        ' With no local manifest file, all three server packages count as changed.
        Assert.Equal(3, UpdateManifestComparer.CompareFiles(server, Path.Combine(_folder, "none.xml"), _folder).ChangedFiles.Count)
    End Sub

    <Fact>
    Public Sub CompareFilesReportsAnUnreadableManifest()
        Dim server As String = WriteFile("server.xml", Manifest("Pmsw_Gst.zip", "11.50.00"))
        Dim emptyFile As String = WriteFile("empty.xml", "")

        ' An empty file on either side gives an invalid result rather than an exception.
        Dim brokenServer = UpdateManifestComparer.CompareFiles(emptyFile, server, _folder)
        Dim brokenLocal = UpdateManifestComparer.CompareFiles(server, emptyFile, _folder)

        Assert.False(brokenServer.IsValid)
        ' DownloadFileCallBack2 fetches the manifest again on exactly this text.
        Assert.Contains("Root element is missing.", brokenServer.ErrorMessage)
        Assert.False(brokenLocal.IsValid)
        ' Loading the empty file directly does throw, which shows the comparer catches the parse
        ' error.
        Assert.Throws(Of XmlException)(Function() UpdaterXmlLoader.Load(emptyFile))
        ' The sign is positive when the second argument is the higher version: 11.50.00 against
        ' 10.53.00 gives a result above zero.
        Assert.True(UpdateManifestComparer.CompareVersions("10.53.00", "11.50.00") > 0)
        Assert.True(UpdateManifestComparer.CompareVersions("11.50.00", "10.53.00") < 0)
    End Sub

    <Fact>
    Public Sub AdvancePackagesPassOnlyWhenChosen()
        ' Advance packages are refused unless chosen; a full path in upper case is still
        ' recognised, while an ordinary package passes either way.
        Assert.False(AdvancePackagePolicy.ShouldProcess("PmsAdvance.zip", False))
        Assert.False(AdvancePackagePolicy.ShouldProcess(ProgramFolder & "\AUPatch\ANALYTICS.ZIP", False))
        Assert.True(AdvancePackagePolicy.ShouldProcess("Analytics.zip", True))
        Assert.True(AdvancePackagePolicy.ShouldProcess("Pmsw_Gst.zip", False))
    End Sub

    <Fact>
    Public Sub CheckpointKeepsTheDownloadModeFirstOnAFreshAndAResumedRun()
        ' As DownloadFileCallBack2 does it: ReDim, load, save the mode.
        ReDim ModComman.arrValues(0)
        ' Fresh run: the reset emptied AUPatch, so nothing is loaded and "False" becomes the first
        ' saved value, followed by the step marker.
        ModComman.JK_LoadValues(ModComman.arrValues, "pmsdninfo")
        ModComman.JK_saveValues(ModComman.arrValues, "False", "pmsdninfo")
        ModComman.JK_saveValues(ModComman.arrValues, "PmsBackupCompleted", "pmsdninfo")
        Assert.Equal("False", ModComman.arrValues(0))

        ' Resumed run: the load reads back both values saved above.
        ReDim ModComman.arrValues(0)
        ModComman.JK_LoadValues(ModComman.arrValues, "pmsdninfo")
        ModComman.JK_saveValues(ModComman.arrValues, "True", "pmsdninfo")

        ' Saving "True" after the reload leaves index 0 as "False", so the mode chosen on the
        ' first run wins.
        Assert.Equal("False", ModComman.arrValues(0))
        ' Only the marker actually saved is found; PmsInstallingCompleted was never written.
        Assert.True(ModComman.JK_CheckValues(ModComman.arrValues, "PmsBackupCompleted"))
        Assert.False(ModComman.JK_CheckValues(ModComman.arrValues, "PmsInstallingCompleted"))
        ' The checkpoint is persisted as pmsdninfo.dat inside the download folder.
        Assert.True(File.Exists(Path.Combine(ProgramFolder, "AUPatch", "pmsdninfo.dat")))
    End Sub

    <Fact>
    Public Sub MergePromotesOnlyTheListedPackages()
        ' Reports.zip is newer on the server (2.1.0) but is not listed, so it keeps its local
        ' 2.0.0.
        Dim server As String = WriteFile("server.xml", Manifest("Pmsw_Gst.zip", "11.50.00", "Reports.zip", "2.1.0", "New.zip", "1.0"))
        Dim local As String = WriteFile("local.xml", Manifest("Pmsw_Gst.zip", "10.53.00", "Reports.zip", "2.0.0"))

        ' Input and output are the same local path, so the merge overwrites the local manifest.
        PackageManifestPromoter.WriteMergedManifest(local, server, {"Pmsw_Gst.zip", "New.zip"}, local)

        Dim version = UpdaterXmlLoader.Load(local).Root.Element("version")
        ' Listed packages take the server version, and New.zip, absent locally, is appended after
        ' the existing entries.
        Assert.Equal({"11.50.00", "2.0.0", "1.0"}, version.Elements().Select(Function(e) e.Value))
        ' Listing a package the server manifest does not hold throws InvalidDataException.
        Assert.Throws(Of InvalidDataException)(Sub() PackageManifestPromoter.WriteMergedManifest(local, server, {"Gone.zip"}, local))
    End Sub

    <Fact>
    Public Sub PendingStateReadsBackWhatWasSaved()
        Dim statePath As String = Path.Combine(_folder, "pending-package-state.xml")
        Dim state As New PackageInstallState() With {.PackageName = "Pmsw_Gst.zip", .ExtractionSucceeded = True}
        state.Files.Add(New PackageFileExpectation() With {.RelativePath = "Reports\a.txt", .Length = 5, .FileVersion = "1.2.3.4"})

        PendingPackageStateStore.Save(statePath, {state})
        ' Save then Load round-trips a package with its name, extraction flag and expected files.
        Dim loaded = PendingPackageStateStore.Load(statePath).Single()

        Assert.Equal("Pmsw_Gst.zip", loaded.PackageName)
        Assert.True(loaded.ExtractionSucceeded)
        Assert.Equal("Reports\a.txt", loaded.Files.Single().RelativePath)
        Assert.Equal(5L, loaded.Files.Single().Length)
        ' A missing state file loads as an empty set rather than throwing.
        Assert.Empty(PendingPackageStateStore.Load(Path.Combine(_folder, "missing.xml")))
    End Sub

    <Fact>
    Public Sub VerificationChecksEachInstalledFile()
        ' Five bytes, matching the expected Length of 5 set below.
        WriteFile("a.txt", "12345")
        Dim state As New PackageInstallState() With {.PackageName = "A.zip", .ExtractionSucceeded = True}
        state.Files.Add(New PackageFileExpectation() With {.RelativePath = "a.txt", .Length = 5})
        Assert.True(PackageInstallVerifier.ValidatePackage(state, _folder).Succeeded)

        ' Each later step changes one expectation: a length of 6 against 5 bytes, then a name that
        ' does not exist, then a path climbing out of the folder through "..".
        state.Files(0).Length = 6
        Assert.Contains("size mismatch", PackageInstallVerifier.ValidatePackage(state, _folder).FailureMessage)
        state.Files(0).RelativePath = "b.txt"
        Assert.Contains("Missing installed file", PackageInstallVerifier.ValidatePackage(state, _folder).FailureMessage)
        state.Files(0).RelativePath = Path.Combine("..", "a.txt")
        Assert.Contains("escapes the install folder", PackageInstallVerifier.ValidatePackage(state, _folder).FailureMessage)
        ' With extraction marked as failed, validation does not succeed.
        state.ExtractionSucceeded = False
        Assert.False(PackageInstallVerifier.ValidatePackage(state, _folder).Succeeded)
    End Sub

    <Fact>
    Public Sub InstallCopyReplacesOlderFilesKeepsNewerOnesAndLeavesTheSourceWhole()
        ' FileVersion 1.0.0.0 and 8.0.x.
        Dim olderFile As String = GetType(FrmStartup).Assembly.Location
        ' lib.dll is newer in the source than in the target, while old.dll is older in the source
        ' than in the target.
        Dim newerFile As String = GetType(System.Resources.Extensions.DeserializingResourceReader).Assembly.Location
        Dim source As String = Directory.CreateDirectory(Path.Combine(_folder, "update")).FullName
        Dim target As String = Directory.CreateDirectory(Path.Combine(_folder, "install")).FullName
        File.Copy(newerFile, Path.Combine(source, "lib.dll"))
        File.Copy(olderFile, Path.Combine(target, "lib.dll"))
        File.Copy(olderFile, Path.Combine(source, "old.dll"))
        File.Copy(newerFile, Path.Combine(target, "old.dll"))

        Using form As New FrmUpdationStart()
            ' Both target files end up identical to the newer assembly: lib.dll is replaced, and
            ' old.dll keeps its newer copy instead of being downgraded.
            CallPrivate(form, "CopyFileInWorkingdir_250219", source, target)
            Assert.Equal(File.ReadAllBytes(newerFile), File.ReadAllBytes(Path.Combine(target, "lib.dll")))
            Assert.Equal(File.ReadAllBytes(newerFile), File.ReadAllBytes(Path.Combine(target, "old.dll")))

            ' A file in the install folder has the name of a package folder, so that folder can't be made.
            WriteFile(Path.Combine("update", "Reports", "templates.txt"), "Report templates 2.1")
            ' An empty file named Reports in the install folder takes the name of the package
            ' folder.
            WriteFile(Path.Combine("install", "Reports"), "")
            ' The copy still returns True despite the blocked folder.
            Assert.True(CallPrivate(form, "CopyFileInWorkingdir", source, target))
            ' The source copy of the report template is left in place, not moved.
            Assert.Equal("Report templates 2.1", File.ReadAllText(Path.Combine(source, "Reports", "templates.txt")))
        End Using
    End Sub
End Class
