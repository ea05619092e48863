' Runs the update window: its cancel, close and minimize buttons, keeping it in front when shown,
' and a Load handler that starts the update. Both cancel buttons ask first, with No as the
' default, and only on Yes call RequestUpdaterCancel. Load records the installed and server
' versions in emailmsg and a new run log named by Logfilename, mails that summary through the web
' service, then downloads updater.xml asynchronously with a WebClient kept in
' _activeDownloadClient. Progress events store the total size in TotalBytesToReceivejk, and
' completion is passed back onto the form's thread into DownloadFileCallBack2, with stw timing the
' download.
Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Xml
Imports System.Xml.XPath
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports PmsUpdater.com.telsavia
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports PmsUpdater.ModComman
Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

#Region "Form held client trying to cancel the running update"

    Private Sub BtnDiscard_Click(sender As Object, e As EventArgs) Handles btnDiscard.Click
        ' CheckForIllegalCrossThreadCalls is a shared Control property, so setting it here turns
        ' off cross-thread checks for every control in the process, not just this form.
        CheckForIllegalCrossThreadCalls = False

        Try
            ' Button2 is the default, so pressing Enter answers No and a stray keypress does not
            ' cancel the update.
            Dim result As DialogResult = MessageBox.Show("Cancel the update?" & Environment.NewLine & "You can run the updater again later.", "PMS Update",
                                                      MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            ' Reached only after Yes. Any exception is logged under a tag that names this button,
            ' so the log shows which control was used.
            RequestUpdaterCancel()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_btnDiscard_Click4")
        End Try


    End Sub

    Private Sub BtnDiscard_Enter(sender As Object, e As EventArgs) Handles btnDiscard.Enter
        ' Focus entering the button shows the highlighted image, and BtnDiscard_Leave puts back
        ' the normal one.
        btnDiscard.Image = My.Resources.cancel_h
    End Sub

    Private Sub BtnDiscard_Leave(sender As Object, e As EventArgs) Handles btnDiscard.Leave
        btnDiscard.Image = My.Resources.cancel
    End Sub

    Private Sub Btnclose_Click(sender As Object, e As EventArgs) Handles btnclose.Click
        CheckForIllegalCrossThreadCalls = False
        Try
            ' Asks the same question as the discard button, but logs under its own tag.
            Dim result As DialogResult = MessageBox.Show("Cancel the update?" & Environment.NewLine & "You can run the updater again later.", "PMS Update",
                                                      MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            RequestUpdaterCancel()
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_btnclose_Click4")
        End Try


    End Sub


    Private Sub btnmin_Click(sender As Object, e As EventArgs) Handles btnmin.Click
        ' Errors from the window calls below are ignored, so minimizing can never raise an
        ' exception to the user.
        On Error Resume Next
        Me.ShowInTaskbar = True
        ' TopMost is cleared before minimizing so the window does not stay pinned above others
        ' once it is restored.
        Me.TopMost = False
        SwitchToThisWindow(Me.Handle, True)
        ShowWindow(Me.Handle, SW_MINIMIZE)

        Application.DoEvents()
    End Sub

    Private Sub FrmUpdationStart_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error Resume Next
        ' The window keeps its taskbar button in both states. Only the minimized case also clears
        ' TopMost.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.TopMost = False
            Me.ShowInTaskbar = True
            Application.DoEvents()

        Else
            Me.ShowInTaskbar = True

            Application.DoEvents()
        End If
    End Sub

    Private Sub FrmUpdationStart_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        BringUpdaterToFront()
    End Sub

    Private Sub BringUpdaterToFront()
        Try
            Me.ShowInTaskbar = True
            Me.WindowState = FormWindowState.Normal
            ' TopMost is turned on just long enough to raise and activate the window. Finally
            ' clears it even if activation throws, so the form is not left always-on-top.
            Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
            Application.DoEvents()
        Finally
            Me.TopMost = False
        End Try
    End Sub
#End Region

#Region "Form Load"

    Private Sub FrmUpdationStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = True
        Me.TopMost = False
        lbpercent.Visible = True
        ProgressBar2.Visible = True

        ' Panel4 gets a fixed size and position, 100 pixels below the top of the form.
        Panel4.Size = New Size(507, 301)

        Panel4.Location = New Point(0, 100)

        Panel4.Visible = True
        Application.DoEvents()
        ' The step indicator starts at the first of four steps.
        lbstep.Text = "1/4"

        Application.DoEvents()
        Label10.Visible = False
        lbtotalfile.Visible = False
        labdwnstatus.Visible = False
        lbdownloaded.Visible = False
        Label14.Visible = False
        lbremain.Visible = False

        Application.DoEvents()
        Try
            Dim PvXtraProVersion As String = "1.0.0.0"
            Try
                If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Pmsw_Gst.exe") Then
                    Dim vInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\Pmsw_Gst.exe")

                    PvXtraProVersion = vInfo.FileVersion
                Else
                    PvXtraProVersion = "1.0.0.0"
                End If
            Catch ex As Exception

            End Try

            emailmsg.AppendLine("Current Version : " & PvXtraProVersion & " | Server Version : " & newversion)
        Catch ex As Exception

        End Try

        Try
            ' Removes the file named by the old Logfilename before a new, timestamped name is
            ' chosen.
            File.Delete(Logfilename)
            If RegistrationNo = "License not available" Then
                ' The "hh" in the format is a 12-hour clock, so a morning run and an afternoon run
                ' at the same clock time produce the same digits.
                Logfilename = "AutoU_" & Format(Date.Now, "ddMMyyyyhhmmss") & ".log"
            Else
                Logfilename = "AutoU_" & RegistrationNo & "_" & Format(Date.Now, "ddMMyyyyhhmmss") & ".log"
            End If

            ' The run log opens with the version summary already in emailmsg. The start line is
            ' added to both the buffer and the log, so the mail carries it too.
            System.IO.File.AppendAllText(Logfilename, emailmsg.ToString)
            System.IO.File.AppendAllText(Logfilename, vbNewLine)
            System.IO.File.AppendAllText(Logfilename, vbNewLine)
            emailmsg.AppendLine()
            emailmsg.AppendLine()
            emailmsg.AppendLine("1. UPDATION START " & Date.Now.ToString)

            System.IO.File.AppendAllText(Logfilename, "1. UPDATION START " & Date.Now.ToString)
            Dim wbjk = New com.telsavia.pmsWebService()
            ' If the mail or logging fails, the error goes to both the error log and the run log,
            ' and Load still goes on to the download.
            wbjk.SendMail("update-info@mail.example", "AutoUpdate Information (Start <" & RegistrationNo & "> )", emailmsg.ToString)
        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FrmUpdationStart_Load")
            System.IO.File.AppendAllText(Logfilename, vbNewLine)
            System.IO.File.AppendAllText(Logfilename, ex.Message)
        End Try

        Try
            ' The download folder is created under the application directory when it does not
            ' exist yet.
            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\" & downloadFolderName) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\" & downloadFolderName)
            End If
            System.IO.File.AppendAllText(Logfilename, vbNewLine & "Selected SourcePath: " & SourcePath)
            System.IO.File.AppendAllText(Logfilename, vbNewLine & "Selected SourceFile: " & SourceFile)
            System.IO.File.AppendAllText(Logfilename, vbNewLine & "Selected download folder: " & IO.Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName))

            Dim client = New WebClient()
            ' Kept in a field because client goes out of scope when Load returns while the
            ' download is still running.
            _activeDownloadClient = client
            ' New Uri throws when SourceFile is not an absolute URI. That jumps to the Catch
            ' below, which ends the application.
            Dim manifestUri = New Uri(SourceFile)
            ' The manifest is always saved as updater.xml in the download folder.
            Dim manifestPath = My.Application.Info.DirectoryPath & "\" & downloadFolderName & "\updater.xml"

            AddHandler client.DownloadProgressChanged, AddressOf DownloadProgressCallback

            ' The lambda adapts the two-argument DownloadFileCompleted event to the three-argument
            ' callback, always passing False, and runs it on this form's thread (Mono raises the
            ' event on the first UI thread).
            AddHandler client.DownloadFileCompleted, Sub(a, k) Me.BeginInvoke(New MethodInvoker(Sub() DownloadFileCallBack2(a, k, False)))
            ' A new stopwatch is started just before the download begins, so its elapsed time
            ' measures this download.
            stw = New Stopwatch()

            stw.Start()
            client.DownloadFileAsync(manifestUri, manifestPath)
            Application.DoEvents()

        Catch ex As Exception
            JK_LogWritterText(ex, "FrmUpdationStart_FrmUpdationStart_Load2")
            System.IO.File.AppendAllText(Logfilename, vbNewLine)
            System.IO.File.AppendAllText(Logfilename, ex.Message)
            ' If the download cannot be started, the form closes, the message loop is told to
            ' exit, and End then stops the process at once.
            Me.Close()
            Application.Exit()
            End
        End Try
    End Sub
#End Region

#Region "Download Progress"

    Private Sub DownloadProgressCallback(sender As Object, e As DownloadProgressChangedEventArgs)
        CheckForIllegalCrossThreadCalls = False
        ' WebClient reports -1 when the server sends no length.
        TotalBytesToReceivejk = e.TotalBytesToReceive

    End Sub

    Private Sub DownloadProgress(sender As Object, e As DownloadProgressChangedEventArgs)
        ' The bar and the label show the same percentage; for example, 42 gives the label "42 %".
        ProgressBar2.Value = e.ProgressPercentage
        lbpercent.Text = e.ProgressPercentage & " %"
    End Sub

#End Region

    Private Function ContainsText(values As ArrayList, value As String) As Boolean
        ' A missing list counts as no match, not as an error.
        If values Is Nothing Then Return False
        For Each item In values
            ' Matching is ordinal and ignores case, so "Setup.EXE" matches "setup.exe". Items that
            ' are not strings are compared by their Convert.ToString text.
            If String.Equals(Convert.ToString(item), value, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
End Class
