Imports System.IO
Imports System.Windows.Forms
Imports System.Threading
Imports System.Net
Imports System.ServiceProcess
Imports System.Management
Imports System.Xml.Linq

''' <summary>
''' Confirmation window shown when a newer package is available. The user can install now, postpone,
''' or close, which also stops the background updater service. Double-clicking the source label asks
''' for a password that switches to another update server, downloads that server's manifest and
''' re-checks what can be downloaded.
''' </summary>
Public Class FrmConformForNewVersion
    ''' <summary>
    ''' Win32 show command passed to ShowWindow by btnmin_Click to minimize the form through its
    ''' handle.
    ''' </summary>
    Private Const SW_MINIMIZE As Integer = 6
    ''' <summary>
    ''' Window class style OR'd into CreateParams so the borderless form is drawn with a drop
    ''' shadow.
    ''' </summary>
    Private Const CS_DROPSHADOW As Integer = &H20000

    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    ''' <summary>
    ''' Runs btnDiscardClick first, then closes the form and exits the application, so the discard
    ''' work finishes before shutdown begins.
    ''' </summary>
    Private Sub btnDiscard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.Click
        On Error Resume Next
        btnDiscardClick()
        Me.Close()
        Application.Exit()
        End
        Exit Sub
ErrHandler:
        JK_LogWritterText(Err.GetException(), "FrmConformForNewVersion_btnDiscard_Click")
        MsgBox(Err.Description, MsgBoxStyle.Information)
        Resume Next
    End Sub

    ''' <summary>
    ''' Keyboard focus uses the same image swap as the mouse handlers, so tabbing onto the button
    ''' highlights it like hovering does.
    ''' </summary>
    Private Sub btnDiscard_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.Enter
        On Error Resume Next
        btnDiscard.BackgroundImage = My.Resources.h2
    End Sub

    Private Sub btnDiscard_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.Leave
        On Error Resume Next
        btnDiscard.BackgroundImage = My.Resources.later_button
    End Sub

    ''' <summary>
    ''' Queries WMI for the installed OS version, because Environment.OSVersion can report a lower
    ''' version to processes not manifested for newer Windows. It returns the first row's version,
    ''' and falls back to Environment.OSVersion when the query throws or yields no rows.
    ''' </summary>
    Private Function GetActualWindowsVersion() As Version
        Try
            Using searcher As New ManagementObjectSearcher("SELECT Version FROM Win32_OperatingSystem")
                For Each os As ManagementObject In searcher.Get()
                    Return New Version(os("Version").ToString())
                Next
            End Using
        Catch ex As Exception
            Return Environment.OSVersion.Version
        End Try
        Return Environment.OSVersion.Version
    End Function

    ''' <summary>
    ''' On systems with a major version of 10 or higher, the check is skipped and the update starts
    ''' at once. Older systems must first supply a password that matches an entry from the web
    ''' service.
    ''' </summary>
    Private Sub btnAllow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAllow.Click
        btnAllow.Enabled = True
        Dim actualOSVersion As Version = GetActualWindowsVersion()

        ' Check if operating system is older than Windows 10
        If actualOSVersion.Major < 10 Then
            ' For example, version 6.1.7601 is shown as "Windows 6.1".
            Dim osVersionName As String = String.Format("Windows {0}.{1}", actualOSVersion.Major, actualOSVersion.Minor)

            Dim alertMessage As String = String.Format("Your operating system ({0}) is older than Windows 10, which may not be fully supported.", osVersionName) &
                                  vbCrLf & vbCrLf &
                                  "For the best stability and security, please update your OS to Windows 10 or later." &
                                  vbCrLf & vbCrLf &
                                  "If you choose to continue without updating, you will need to enter the administrator password."

            ' TopMost is turned off so the InputBox is not hidden behind this form. It is restored
            ' on both the cancel path and the continue path.
            Dim originalTopMost As Boolean = Me.TopMost
            TopMost = False

            ' InputBox returns an empty string when cancelled, so Cancel, a blank entry and an
            ' all-space entry all end up in the cancel branch below.
            Dim adminPwd As String = InputBox(alertMessage & vbCrLf & "Please enter the administrator password to continue:", "Administrator Password").Trim()
            If String.IsNullOrEmpty(adminPwd) Then
                MessageBox.Show("No password entered. Operation cancelled.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                TopMost = originalTopMost
                Exit Sub
            End If
            TopMost = originalTopMost

            Dim pmsws As New com.telsavia.pmsWebService()
            Dim credentials As String() = Nothing
            Try
                ' A failed service call is only logged. credentials then stays Nothing and is
                ' handled by the same "unable to retrieve" branch as an empty result.
                credentials = pmsws.AutoUpdaterCredentialjk()
            Catch ex As Exception
                JK_LogWritterText(ex, "FrmConformForNewVersion_btnAllow_Click")
            End Try

            If credentials Is Nothing OrElse credentials.Length = 0 Then
                MessageBox.Show("Unable to retrieve credentials. Please contact your administrator.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim passwordMatched As Boolean = False
            For Each credential As String In credentials
                ' Each entry is split on the "|PMS|" delimiter, and only entries with at least
                ' three fields are considered. Field 1 is trimmed and compared case-sensitively.
                ' For example, "a|PMS|b|PMS|c" gives ["a","b","c"], and only "b" is compared.
                Dim parts As String() = credential.Split(New String() {"|PMS|"}, StringSplitOptions.None)
                If parts.Length >= 3 Then
                    If String.Equals(adminPwd, parts(1).Trim(), StringComparison.Ordinal) Then
                        passwordMatched = True
                        Exit For
                    End If
                End If
            Next

            If Not passwordMatched Then
                MessageBox.Show("Invalid administrator password. Operation cancelled.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Reached for OS version 10 and later, or after a password match. The advance-package
        ' choice is stored before the form hides.
        IncludeAdvancePackages = chkAdvance.Checked
        Me.Hide()
        ' The update UI runs on a separate high-priority thread. The form is only hidden, not
        ' closed, so this handler returns and the message loop keeps running.
        Dim mythreadobj As New Thread(AddressOf JK_ShowFrmUpdationStart)
        mythreadobj.Priority = ThreadPriority.Highest
        mythreadobj.Start()


    End Sub

    Private Sub btnAllow_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles btnAllow.Enter
        On Error Resume Next
        btnAllow.BackgroundImage = My.Resources.h1
    End Sub
    ''' <summary>
    ''' Shuts down in order: stop the timer, stop the worker thread, stop the updater service, then
    ''' exit the application.
    ''' </summary>
    Private Sub btnclose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnclose.Click
        If Timer1 IsNot Nothing Then
            Timer1.Stop()
        End If

        If _worker IsNot Nothing Then
            Try
                ' The stop flag is set before waiting, so the worker can end on its own. It gets 3
                ' seconds before it is interrupted, and any exception from this is ignored.
                _stopRequested = True

                If _worker.IsAlive Then
                    If Not _worker.Join(TimeSpan.FromSeconds(3)) Then
                        Try
                            _worker.Interrupt()
                        Catch
                        End Try
                    End If
                End If
            Catch
            End Try

        End If

        Try
            Dim svcName As String = "WinServiceAUNet4"

            ' The service's presence is checked first, because querying the status of a service
            ' that is not installed throws.
            Dim hasService = ServiceController.GetServices().
        Any(Function(s) s.ServiceName.Equals(svcName, StringComparison.OrdinalIgnoreCase))

            If hasService Then
                Using svc As New ServiceController(svcName)
                    ' Stop is issued when the status is Running, StartPending or ContinuePending.
                    ' For example, Stopped and Paused fail both parts of the test and are left
                    ' alone.
                    If Not (svc.Status <> ServiceControllerStatus.Running AndAlso
                   svc.Status <> ServiceControllerStatus.StartPending) OrElse
                   svc.Status = ServiceControllerStatus.ContinuePending Then
                        svc.Stop()
                        ' Waits up to 10 seconds. A timeout throws, and the empty Catch lets the
                        ' form still close and exit.
                        svc.WaitForStatus(ServiceControllerStatus.Stopped,
                                      TimeSpan.FromSeconds(10))
                    End If
                End Using
            End If

        Catch ex As Exception

        End Try

        Me.Close()
        Application.Exit()
    End Sub

    Private Sub btnAllow_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles btnAllow.Leave
        On Error Resume Next
        btnAllow.BackgroundImage = My.Resources.install_button
    End Sub

    ''' <summary>
    ''' When minimized, the form drops TopMost so it does not float over other windows. Any other
    ''' size change restarts Timer1.
    ''' </summary>
    Private Sub FrmConformForNewVersion_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        On Error Resume Next
        If Me.WindowState = FormWindowState.Minimized Then
            Me.TopMost = False
            Me.ShowInTaskbar = True
        Else
            Timer1.Start()
            Me.ShowInTaskbar = True
        End If
    End Sub

    Private Sub FrmConformForNewVersion_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        BringConfirmationToFront()
    End Sub

    ''' <summary>
    ''' Briefly sets TopMost so the form rises above other applications, then clears it in Finally.
    ''' The window is brought forward without staying pinned, even if a step throws.
    ''' </summary>
    Private Sub BringConfirmationToFront()
        Try
            Me.ShowInTaskbar = True
            Me.WindowState = FormWindowState.Normal
            Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
            Application.DoEvents()
        Finally
            Me.TopMost = False
        End Try
    End Sub

    ''' <summary>
    ''' Minimizes through the native ShowWindow call after clearing TopMost, so the form does not
    ''' stay in front once it is restored.
    ''' </summary>
    Private Sub btnmin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnmin.Click
        On Error Resume Next
        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False
        ShowWindow(Me.Handle, SW_MINIMIZE)
    End Sub
    ''' <summary>
    ''' Resets the advance-package choice and shows the current caption and versions. The
    ''' server-switch label is disabled for any ProdId above 1.
    ''' </summary>
    Private Sub FrmConformForNewVersion_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        On Error Resume Next
        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False
        chkAdvance.Checked = False
        IncludeAdvancePackages = False
        Label2.Text = ConfirmationCaption
        Application.DoEvents()
        If ProdId > 1 Then
            SourceLink.Enabled = False
        End If
        laboversion.Visible = True
        labnversion.Visible = True
        RefreshPackageVersionLabels()
        Application.DoEvents()
        BringConfirmationToFront()
    End Sub

    Private Sub btnDiscard_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.MouseEnter
        btnDiscard.BackgroundImage = My.Resources.h2
    End Sub
    Private Sub btnDiscard_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnDiscard.MouseLeave
        btnDiscard.BackgroundImage = My.Resources.later_button
    End Sub
    Private Sub btnAllow_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles btnAllow.MouseEnter
        btnAllow.BackgroundImage = My.Resources.h1
    End Sub

    Private Sub btnAllow_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnAllow.MouseLeave
        btnAllow.BackgroundImage = My.Resources.install_button
    End Sub


    Private Sub FrmConformForNewVersion_Move(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Move
        On Error Resume Next
    End Sub

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property
    ''' <summary>
    ''' Escape cancels the password entry. Enter with non-blank text validates the password and
    ''' switches the update source to the server it unlocks.
    ''' </summary>
    Private Sub txtpwd_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtpwd.KeyDown
        If e.KeyCode = Keys.Escape Then
            ResetPasswordUI()
            Exit Sub
        End If

        If e.KeyCode <> Keys.Enter OrElse String.IsNullOrWhiteSpace(txtpwd.Text) Then
            Exit Sub
        End If

        Dim pwd As String = txtpwd.Text.Trim()

        ' An empty result means the password matched no server. The password UI is then reset and
        ' the current source is kept.
        Dim serverUrl As String = GetServerUrlIfPasswordValid(pwd)
        If String.IsNullOrEmpty(serverUrl) Then
            MsgBox("Incorrect password.", MsgBoxStyle.Information)
            ResetPasswordUI()
            Exit Sub
        End If

        ' Hiding the focused box can raise txtpwd_LostFocus, which resets SourceLink. Setting the
        ' server label after this step keeps the selected server's name.
        txtpwd.Visible = False
        Dim serverName As String = GetServerDisplayName(serverUrl)
        SourceLink.Text = serverName & " Enable"
        SourceLink.Enabled = False
        btnAllow.Enabled = False

        ' Each source gets its own folder under the application directory, which keeps its
        ' manifest apart from the local one.
        downloadFolderName = GetDownloadFolderNameForSource(serverUrl)
        If Not Directory.Exists(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName)) Then
            Directory.CreateDirectory(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName))
        End If

        SourcePath = serverUrl
        ' Plain concatenation, so serverUrl must already end with a path separator for this to
        ' form the manifest URL.
        SourceFile = serverUrl & "updater.xml"
        ClearSelectedServerCheckpoint()

        ' The wait form runs on its own STA thread. CloseWaitForm is called on both the failure
        ' path and the normal path.
        Dim waitThread As New System.Threading.Thread(AddressOf ShowWait)
        waitThread.SetApartmentState(ApartmentState.STA)
        waitThread.Start()

        Dim updateAvailable As Boolean
        Dim updateSummary As UpdateAvailabilitySummary
        Try
            Using downloader As New WebClient()
                Dim savePath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
                ' Overwrites any manifest already in the source folder. If the download fails, the
                ' caption shows an error and the password UI is reset.
                downloader.DownloadFile(SourceFile, savePath)
            End Using
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_txtpwd_KeyDown")
            Label2.Text = "The update server could not be reached." & vbCrLf & "Please try again later."
            CloseWaitForm()
            ResetPasswordUI()
            Exit Sub
        End Try

        ' The summary is built after CheckUpdate, from the manifest just downloaded.
        updateAvailable = CheckUpdate(SourcePath, "")
        updateSummary = ShowUpdateSummary(serverName)

        ' Install is enabled only when an update exists and at least one package can actually be
        ' downloaded.
        If updateAvailable AndAlso updateSummary IsNot Nothing AndAlso updateSummary.DownloadablePackages > 0 Then
            Label2.Text = ConfirmationCaption
            RefreshPackageVersionLabels()
            btnAllow.Enabled = True
            btnAllow.Focus()
        Else
            ' Two up-to-date captions: one when the server lists packages but none are
            ' downloadable, and one when it lists none.
            If updateSummary IsNot Nothing AndAlso updateSummary.TotalUpdatePackages > 0 AndAlso updateSummary.DownloadablePackages = 0 Then
                ConfirmationCaption = "Your software is up-to-date with " & serverName.ToLowerInvariant() & vbCrLf & "no update is required."
            Else
                ConfirmationCaption = "Your software is up-to-date with " & serverName.ToLowerInvariant() & vbCrLf & "no need to update"
            End If
            Label2.Text = ConfirmationCaption
            RefreshPackageVersionLabels()
            btnAllow.Enabled = False
            btnDiscard.Focus()
        End If

        CloseWaitForm()

    End Sub

    ''' <summary>
    ''' Compares the downloaded server manifest with the local one and shows the result. On failure
    ''' it shows only the server name and returns Nothing, which the caller treats as no update.
    ''' </summary>
    Private Function ShowUpdateSummary(ByVal serverName As String) As UpdateAvailabilitySummary
        Try
            Dim serverManifest As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
            Dim localManifest As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            Dim summary As UpdateAvailabilitySummary = UpdateAvailabilityChecker.BuildSummary(SourcePath, serverManifest, localManifest, My.Application.Info.DirectoryPath, serverName)
            lblUpdateSummary.Text = summary.ToDisplayText()
            lblUpdateSummary.Visible = True
            Return summary
        Catch ex As Exception
            lblUpdateSummary.Text = "Selected Server: " & serverName
            lblUpdateSummary.Visible = True
            JK_LogWritterText(ex, "FrmConformForNewVersion_ShowUpdateSummary")
        End Try
        Return Nothing
    End Function

    Private Sub RefreshPackageVersionLabels()
        laboversion.Visible = True
        labnversion.Visible = True
        laboversion.Text = "Local Version: " & GetLocalPackageVersionForDisplay()
        labnversion.Text = "Server Version: " & GetServerPackageVersionForDisplay()
    End Sub

    Private Function GetLocalPackageVersionForDisplay() As String
        Return GetPackageVersionFromManifest(Path.Combine(My.Application.Info.DirectoryPath, "updater.xml"))
    End Function

    ''' <summary>
    ''' Reads the version from the manifest downloaded into the currently selected source folder.
    ''' </summary>
    Private Function GetServerPackageVersionForDisplay() As String
        Dim serverVersion As String = GetPackageVersionFromManifest(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml"))
        If Not String.IsNullOrWhiteSpace(serverVersion) Then
            Return serverVersion
        End If
        Return If(String.IsNullOrWhiteSpace(newversion), "0.0.0.0", newversion)
    End Function

    Friend Shared Function GetPackageVersionFromManifest(ByVal manifestPath As String) As String
        Try
            If String.IsNullOrWhiteSpace(manifestPath) OrElse Not File.Exists(manifestPath) Then
                Return "0.0.0.0"
            End If

            Dim packageName As String = GetProductPackageName()
            Dim doc As XDocument = UpdaterXmlLoader.Load(manifestPath)
            Dim packageElement As XElement = doc.Descendants().
                FirstOrDefault(Function(e) e.Name.LocalName.Equals(packageName, StringComparison.OrdinalIgnoreCase))

            If packageElement IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(packageElement.Value) Then
                Return packageElement.Value.Trim()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_GetPackageVersionFromManifest")
        End Try

        Return "0.0.0.0"
    End Function

    ''' <summary>
    ''' ProdId 2 and 3 have their own package names. Every other value, including 1, falls through
    ''' to the default name.
    ''' </summary>
    Friend Shared Function GetProductPackageName() As String
        Try
            Select Case ProdId
                Case 2
                    Return "TMS_Gst.zip"
                Case 3
                    Return "LHMS_Gst.zip"
                Case Else
            End Select
        Catch
        End Try

        Return "Pmsw_Gst.zip"
    End Function

    ''' <summary>
    ''' Deletes pmsdninfo.dat from the selected source folder before the new manifest is fetched. A
    ''' failed delete is logged and does not stop the server switch.
    ''' </summary>
    Private Sub ClearSelectedServerCheckpoint()
        Try
            Dim checkpointFile As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If File.Exists(checkpointFile) Then
                File.Delete(checkpointFile)
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmConformForNewVersion_ClearSelectedServerCheckpoint")
        End Try
    End Sub

    ''' <summary>
    ''' Matches host substrings, checking the alternate host first. Blank or unrecognised URLs are
    ''' named "Server2".
    ''' </summary>
    Private Function GetServerDisplayName(ByVal serverUrl As String) As String
        If String.IsNullOrWhiteSpace(serverUrl) Then
            Return "Server2"
        End If
        If serverUrl.IndexOf("vendor-alt.example", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "Server3"
        End If
        If serverUrl.IndexOf("vendor-main.example", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "Server2"
        End If
        Return "Server2"
    End Function

    ''' <summary>
    ''' Takes the value of the first "Pmsw_Gst.zip" child element found under any descendant. It
    ''' returns an empty string if loading throws.
    ''' </summary>
    Private Function GetServer2Version() As String
        Dim pmsserver2version As String = ""

        Try
            Dim xdoc As XDocument = UpdaterXmlLoader.Load(My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml")
            pmsserver2version = xdoc.Descendants().Elements("Pmsw_Gst.zip").Value
            Return pmsserver2version
        Catch ex As Exception
            Return pmsserver2version
        End Try
    End Function
    ''' <summary>
    ''' Double-clicking the source label swaps it for the password box used by txtpwd_KeyDown.
    ''' </summary>
    Private Sub SourceLink_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles SourceLink.DoubleClick
        On Error Resume Next
        SourceLink.Text = "Pwd:"
        SourceLink.Enabled = False
        txtpwd.Visible = True
        txtpwd.Focus()
    End Sub

    ''' <summary>
    ''' Any loss of focus discards the typed password and restores the default server label, the
    ''' same as ResetPasswordUI.
    ''' </summary>
    Private Sub txtpwd_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtpwd.LostFocus
        On Error Resume Next
        txtpwd.Text = ""
        txtpwd.Visible = False
        SourceLink.Text = "Server2"
        SourceLink.Enabled = True
        btnAllow.Focus()
    End Sub

    ''' <summary>
    ''' Runs the discard work and deletes the AUPatch folder with all its contents. It then reuses
    ''' btnAllow_Click, so the OS check and password gate still apply. Errors, such as a missing
    ''' folder, are skipped by On Error Resume Next.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        On Error Resume Next
        Control.CheckForIllegalCrossThreadCalls = False

        btnDiscardClick()

        My.Computer.FileSystem.DeleteDirectory(
        My.Application.Info.DirectoryPath & "\AUPatch",
        FileIO.DeleteDirectoryOption.DeleteAllContents
    )
        btnAllow_Click(sender, New System.EventArgs())

        Exit Sub
ErrHandler:
        JK_LogWritterText(Err.GetException(), "FrmConformForNewVersion_btnDiscard_Click")
        MsgBox(Err.Description, MsgBoxStyle.Information)
        Resume Next
    End Sub

    ''' <summary>
    ''' Restores the label and hides the password box. Focus goes back to the install button.
    ''' </summary>
    Private Sub ResetPasswordUI()
        txtpwd.Text = ""
        txtpwd.Visible = False
        SourceLink.Text = "Server2"
        SourceLink.Enabled = True
        btnAllow.Focus()
    End Sub
End Class
