''' <summary>
''' The jobs that talk to the update server, through the stand-in in stubs/.
''' </summary>
Public Class ServerJobsTests
    ''' <summary>
    ''' Folder under the server root whose relative path mirrors the host and path of
    ''' ModComman.SourcePath, so files written here answer the updater's requests once the proxy
    ''' routes them to the local server.
    ''' </summary>
    Private Const Dfile As String = "telsavia.example/fl/dfile/"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test: the server starts
    ''' first, then the reset sets SourcePath and clears the program folder.
    ''' </summary>
    Public Sub New()
        UseStandInServer()
        ResetProgramFolder()
    End Sub

    <Fact>
    Public Sub CheckUpdateFindsANewerPackageAndSetsTheServerVersion()
        ' The server offers Pmsw_Gst.zip at 11.50.00 against the local 10.53.00, while Reports.zip
        ' matches at 2.0.0, so exactly one package is newer.
        ServerFile(Dfile & "updater.xml", Manifest("Pmsw_Gst.zip", "11.50.00", "Reports.zip", "2.0.0"))
        File.WriteAllText(Path.Combine(ProgramFolder, "updater.xml"), Manifest("Pmsw_Gst.zip", "10.53.00", "Reports.zip", "2.0.0"))

        Assert.True(ModComman.CheckUpdate(ModComman.SourcePath, ""))
        Assert.Equal("11.50.00", ModComman.newversion)
        Assert.StartsWith("New version is available", ModComman.ConfirmationCaption)
        ' CheckUpdate keeps the fetched server manifest in the AUPatch download folder.
        Assert.True(File.Exists(Path.Combine(ProgramFolder, "AUPatch", "updater.xml")))
    End Sub

    <Fact>
    Public Sub CheckUpdateIsFalseWhenNothingIsNewerOrTheFetchFails()
        ' Both manifests carry 11.50.00, so nothing is newer and the result is False.
        ServerFile(Dfile & "updater.xml", Manifest("Pmsw_Gst.zip", "11.50.00"))
        File.WriteAllText(Path.Combine(ProgramFolder, "updater.xml"), Manifest("Pmsw_Gst.zip", "11.50.00"))
        Assert.False(ModComman.CheckUpdate(ModComman.SourcePath, ""))
        Assert.StartsWith("Your software is up-to-date", ModComman.ConfirmationCaption)

        ' A path the server does not hold makes the fetch fail; this call also returns False but
        ' overwrites the caption left by the first call.
        Assert.False(ModComman.CheckUpdate("http://telsavia.example/no-such-server/", ""))
        Assert.StartsWith("The update server could not be reached.", ModComman.ConfirmationCaption)
    End Sub

    <Fact>
    Public Sub AvailabilitySummaryCountsThePackagesTheServerHolds()
        ' Only Pmsw_Gst.zip exists on the server, and the reset removed the local updater.xml, so
        ' both manifest entries count as packages but only one can be downloaded.
        ServerFile(Dfile & "Pmsw_Gst.zip", "zip")
        Dim serverXml As String = Path.Combine(ProgramFolder, "AUPatch", "updater.xml")
        File.WriteAllText(serverXml, Manifest("Pmsw_Gst.zip", "11.50.00", "Gone.zip", "1.0"))

        ' "Server2" only labels the summary and appears verbatim at the start of the display text.
        Dim summary = UpdateAvailabilityChecker.BuildSummary(ModComman.SourcePath, serverXml, Path.Combine(ProgramFolder, "updater.xml"), ProgramFolder, "Server2")

        Assert.Equal(2, summary.TotalUpdatePackages)
        Assert.Equal(1, summary.DownloadablePackages)
        Assert.Equal("Selected Server: Server2 | Ready to install: 1 | Skipped optional: 1", summary.ToDisplayText())
    End Sub

    <Fact>
    Public Sub WebServiceAnswersCredentialsAndTakesTheMail()
        ' The credentials file lies at the server root, outside the download folder.
        ServerFile("credentials.txt", "updater|PMS|Secret-1|PMS|administrator")
        Dim service As New com.telsavia.pmsWebService()

        ' The whole file content comes back as a single-element array.
        Assert.Equal({"updater|PMS|Secret-1|PMS|administrator"}, service.AutoUpdaterCredentialjk())
        service.SendMail("autoupdate@reports.example", "AutoUpdate Information", "1. UPDATION START")
        ' The server records each sent mail in mail.txt at its root, with a Subject header taken
        ' from the second argument.
        Assert.Contains("Subject: AutoUpdate Information", File.ReadAllText(Path.Combine(ServerRoot, "mail.txt")))
    End Sub

    <Fact>
    Public Sub MissingFileCheckerMarksEachFileOkOrNotFound()
        ' Only the exe is placed under download/PMSW, so the dll in the list below must be
        ' reported missing.
        ServerFile(Dfile & "download/PMSW/Pmsw_Gst.exe", "exe")
        Dim grid As New DataGridView()
        Dim allPresent As Boolean = True

        ' One grid row is added per name in list order; allPresent starts True and ends False, so
        ' the method clears it through the parameter when any file is missing.
        Call New Repair().MissingFileChecker(grid, allPresent, New List(Of String) From {"Pmsw_Gst.exe", "Gone.dll"}, "http://telsavia.example/fl/dfile/download/PMSW")

        Assert.Equal("OK", grid.Rows(0).Cells("colStatus").Value)
        Assert.Equal("Not Found", grid.Rows(1).Cells("colStatus").Value)
        Assert.False(allPresent)
    End Sub

    <Fact>
    Public Sub DownloadDropsAPackageTheServerLacksAndMarksItCurrent()
        ' The server holds Pmsw_Gst.zip but not Gone.zip, which the server manifest lists at 1.1
        ' against the local 1.0.
        ServerFile(Dfile & "Pmsw_Gst.zip", "zip")
        File.WriteAllText(Path.Combine(ProgramFolder, "AUPatch", "updater.xml"), Manifest("Pmsw_Gst.zip", "11.50.00", "Gone.zip", "1.1"))
        File.WriteAllText(Path.Combine(ProgramFolder, "updater.xml"), Manifest("Pmsw_Gst.zip", "10.53.00", "Gone.zip", "1.0"))
        Dim packages As New ArrayList From {"Pmsw_Gst.zip", "Gone.zip"}

        Using form As New FrmUpdationStart()
            ' The return value counts the packages removed: here 1, namely Gone.zip.
            Assert.Equal(1, CallPrivate(form, "RemoveUnavailablePackages", packages, ModComman.SourcePath))
        End Using

        ' The list passed in is changed in place.
        Assert.Equal({"Pmsw_Gst.zip"}, packages.Cast(Of String)())
        ' Gone.zip takes the server version 1.1 in the local manifest, so it no longer shows as
        ' newer, while Pmsw_Gst.zip stays at 10.53.00 and is still offered.
        Dim local = UpdaterXmlLoader.Load(Path.Combine(ProgramFolder, "updater.xml")).Root.Element("version")
        Assert.Equal("1.1", local.Element("Gone.zip").Value)
        Assert.Equal("10.53.00", local.Element("Pmsw_Gst.zip").Value)
    End Sub
End Class
