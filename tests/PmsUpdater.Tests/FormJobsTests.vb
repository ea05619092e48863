Imports System.Reflection

''' <summary>
''' The jobs of the three windows, each through the form's own handler, with the stand-in server.
''' </summary>
Public Class FormJobsTests
    Private Const Dfile As String = "telsavia.example/fl/dfile/"

    ''' <summary>
    ''' xUnit builds a new instance for each fact. Every test therefore starts from a fresh program
    ''' folder and a server manifest listing two packages.
    ''' </summary>
    Public Sub New()
        UseStandInServer()
        ResetProgramFolder()
        ServerFile(Dfile & "updater.xml", Manifest("Pmsw_Gst.zip", "11.50.00", "Reports.zip", "2.1.0"))
        ServerFile(Dfile & "download/PMSW/softwarelist.json", "{}")
    End Sub

    <Fact>
    Public Sub StartupOpensWithTheRequirementsGridAndNextHeldBack()
        Using form As New FrmStartup()
            form.Show()
            ' Pumps pending window messages, so work the form queues while it opens is done before
            ' the checks.
            Application.DoEvents()

            Dim row = form.DataGridViewRequrments.Rows(0)
            Assert.Equal(".NET Framework 4.7.2", row.Cells("colItem").Value)
            ' There is no .NET Framework registry key under Mono and the server has no installer.
            Assert.Equal("No", row.Cells("colInstalled").Value)
            Assert.False(form.btnNext.Enabled)
            Assert.Equal("Some requirements are missing. Please resolve them before proceeding.", form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ChangingTheFolderListsTheFilesMissingThere()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pms-install-" & Guid.NewGuid().ToString("N"))).FullName
        ' An empty Reports.zip still counts as present. Of the two packages in the server
        ' manifest, only Pmsw_Gst.zip is then missing, so exactly one row is expected.
        File.WriteAllText(Path.Combine(folder, "Reports.zip"), "")
        Using form As New FrmStartup()
            form.Show()
            Application.DoEvents()

            CallPrivate(form, "ApplyInstallPath", folder)

            Assert.Equal(folder, form.Result.InstallPath)
            Dim missing = form.DataGridViewRequrments.Rows.Cast(Of DataGridViewRow)().ToList()
            Assert.Equal(1, missing.Count)
            Assert.Equal("Pmsw_Gst.zip", missing(0).Cells("colFile").Value)
            Assert.Equal(Path.Combine(folder, "Pmsw_Gst.zip"), missing(0).Cells("colExpectedPath").Value)
            ' The download URL is the Dfile folder, then download/PMSW/, then the file name.
            Assert.Equal("http://telsavia.example/fl/dfile/download/PMSW/Pmsw_Gst.zip", missing(0).Cells("colDownloadUrl").Value)
            Assert.False(form.btnNext.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BypassPasswordEnablesNextAndNextEndsTheChecks()
        Using form As New FrmStartup()
            form.Show()
            Application.DoEvents()
            form.txtPasswordBypass.Text = "admin"

            ' Focus changes are not simulated, so the LostFocus handler is called directly to
            ' apply the bypass text.
            CallPrivate(form, "txtPasswordBypass_LostFocus", form.txtPasswordBypass, EventArgs.Empty)
            Assert.True(form.Result.Bypass)
            Assert.True(form.btnNext.Enabled)

            form.btnNext.Focus()
            CallPrivate(form, "BtnNext_Click", form.btnNext, EventArgs.Empty)
            Assert.True(form.Result.nextStep)
            Assert.True(form.Result.Bypass)
            ' After Next, Result keeps both flags and the form is no longer visible, while it is
            ' still inside the Using block.
            Assert.False(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ConfirmationShowsLocalAndServerVersionsOfTheProductPackage()
        ' Local 10.53.00 against pending 11.50.00 in AUPatch. The form shows the Pmsw_Gst.zip
        ' version of each manifest.
        File.WriteAllText(Path.Combine(ProgramFolder, "updater.xml"), Manifest("Pmsw_Gst.zip", "10.53.00", "TMS_Gst.zip", "3.0"))
        File.WriteAllText(Path.Combine(ProgramFolder, "AUPatch", "updater.xml"), Manifest("Pmsw_Gst.zip", "11.50.00", "TMS_Gst.zip", "3.1"))
        ModComman.ConfirmationCaption = "New version is available"

        Using form As New FrmConformForNewVersion()
            form.Show()
            Application.DoEvents()
            Assert.Equal("Local Version: 10.53.00", form.laboversion.Text)
            Assert.Equal("Server Version: 11.50.00", form.labnversion.Text)
            Assert.Equal("New version is available", form.Label2.Text)
        End Using
        ModComman.ProdId = 2
        ' With ProdId 2 the version read is that of TMS_Gst.zip (3.1), not Pmsw_Gst.zip
        ' (11.50.00), from the same manifest.
        Assert.Equal("3.1", FrmConformForNewVersion.GetPackageVersionFromManifest(Path.Combine(ProgramFolder, "AUPatch", "updater.xml")))
    End Sub

    <Fact>
    Public Sub LaterResetsTheAutoUpdateService()
        ' Runs the Later path without a form. The checks below show it writes START to
        ' aucheckstate.dat and writes both service batch files.
        ModComman.btnDiscardClick()

        Assert.Equal("START", File.ReadAllText(Path.Combine(ProgramFolder, "AUPatch", "aucheckstate.dat")).Trim())
        Assert.Contains("installutil", File.ReadAllText(Path.Combine(ProgramFolder, "UnInstallService.bat")))
        Assert.True(File.Exists(Path.Combine(ProgramFolder, "InstallService.bat")))
    End Sub

    <Fact>
    Public Sub SwitchingServerFetchesItsManifestAndShowsWhatCanBeInstalled()
        ' Both packages on this server are newer than the local ones (11.50.00 over 10.53.00,
        ' 2.1.0 over 2.0.0), but only Pmsw_Gst.zip is put on the server. The summary counts one
        ' ready to install and one skipped.
        ServerFile("telsavia.example/updater.xml", Manifest("Pmsw_Gst.zip", "11.50.00", "Reports.zip", "2.1.0"))
        ServerFile("telsavia.example/Pmsw_Gst.zip", "zip")
        File.WriteAllText(Path.Combine(ProgramFolder, "updater.xml"), Manifest("Pmsw_Gst.zip", "10.53.00", "Reports.zip", "2.0.0"))

        Using form As New FrmConformForNewVersion()
            form.Show()
            Application.DoEvents()
            form.txtpwd.Text = "admin"
            CallPrivate(form, "txtpwd_KeyDown", form.txtpwd, New KeyEventArgs(Keys.Enter))

            ' The download folder is named from the server's host with its dot replaced by an
            ' underscore: telsavia.example becomes AUPatch_telsavia_example.
            Assert.Equal("AUPatch_telsavia_example", ModComman.downloadFolderName)
            Assert.Equal("http://telsavia.example/updater.xml", ModComman.SourceFile)
            Assert.Equal("Selected Server: Server2 | Ready to install: 1 | Skipped optional: 1", form.lblUpdateSummary.Text)
            Assert.Equal("Server Version: 11.50.00", form.labnversion.Text)
            Assert.True(form.btnAllow.Enabled)
        End Using

        ' A server that can't give its updater.xml: the caption says so and the link can be tried again.
        File.Delete(Path.Combine(ServerRoot, "telsavia.example", "updater.xml"))
        Using form As New FrmConformForNewVersion()
            form.Show()
            Application.DoEvents()
            form.txtpwd.Text = "admin"
            CallPrivate(form, "txtpwd_KeyDown", form.txtpwd, New KeyEventArgs(Keys.Enter))

            Assert.Equal("The update server could not be reached." & vbCrLf & "Please try again later.", form.Label2.Text)
            Assert.True(form.SourceLink.Enabled)
            ' No wait window may stay open after the failed fetch.
            Assert.Empty(Application.OpenForms.OfType(Of JK_FrmWaitForConfirmation)())
        End Using
    End Sub

    <Fact>
    Public Sub CancelButtonHoverSwapsItsImage()
        Using form As New FrmUpdationStart()
            ' OnMouseEnter is protected, so it is called by reflection to raise MouseEnter without
            ' a real mouse.
            Dim raise = GetType(Control).GetMethod("OnMouseEnter", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.Null(form.btnDiscard.Image)
            raise.Invoke(form.btnDiscard, {EventArgs.Empty})
            Dim hovered = form.btnDiscard.Image
            Assert.NotNull(hovered)
            GetType(Control).GetMethod("OnMouseLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.btnDiscard, {EventArgs.Empty})
            ' Leaving must replace the hover image, not keep it.
            Assert.NotSame(hovered, form.btnDiscard.Image)
        End Using
    End Sub

    <Fact>
    Public Sub CancelRequestStopsTheRunAndSaysSo()
        Using form As New FrmUpdationStart()
            CallPrivate(form, "RequestUpdaterCancel")

            Assert.True(ModComman._stopRequested)
            Assert.False(form.btnDiscard.Enabled)
            Assert.Equal("Canceling update...", form.lbxStatus.Text)
            ' Once a stop has been requested, RemoveUnavailablePackages throws. Reflection wraps
            ' whatever it throws in TargetInvocationException.
            Assert.Throws(Of TargetInvocationException)(Function() CallPrivate(form, "RemoveUnavailablePackages", New ArrayList From {"Pmsw_Gst.zip"}, ModComman.SourcePath))
        End Using
    End Sub
End Class
