''' <summary>
''' Asks for a restart after locked files were scheduled for replacement. The seconds count down
''' in the message; at zero the answer is a restart.
''' </summary>
Public Class FrmRestartRequired
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fixed text shown above the countdown. ShowCountdown rebuilds the whole label from it on each
    ''' tick, so only the seconds part changes.
    ''' </summary>
    Private ReadOnly _message As String
    ''' <summary>
    ''' Lowered by one on each timer tick. When it reaches zero or below, the dialog closes with
    ''' Yes.
    ''' </summary>
    Private _secondsLeft As Integer
    Private ReadOnly lblMessage As New System.Windows.Forms.Label() With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 80, .TextAlign = System.Drawing.ContentAlignment.MiddleCenter}
    ''' <summary>
    ''' Setting DialogResult on the button makes a click close the modal dialog with Yes, with no
    ''' Click handler. ShowRestartPrompt turns Yes into True.
    ''' </summary>
    Private ReadOnly btnRestart As New System.Windows.Forms.Button() With {.Text = "Restart Now", .DialogResult = System.Windows.Forms.DialogResult.Yes, .Location = New System.Drawing.Point(60, 90), .Size = New System.Drawing.Size(110, 30)}
    ''' <summary>
    ''' Closes the dialog with No, which ShowRestartPrompt returns as False.
    ''' </summary>
    Private ReadOnly btnLater As New System.Windows.Forms.Button() With {.Text = "Later", .DialogResult = System.Windows.Forms.DialogResult.No, .Location = New System.Drawing.Point(190, 90), .Size = New System.Drawing.Size(110, 30)}
    ''' <summary>
    ''' One tick per second. WithEvents lets tmrCountdown_Tick attach through its Handles clause.
    ''' </summary>
    Private WithEvents tmrCountdown As New System.Windows.Forms.Timer() With {.Interval = 1000}

    ''' <summary>
    ''' Private, so the form is only created through ShowRestartPrompt, which shows it modally and
    ''' disposes it.
    ''' </summary>
    Private Sub New(message As String, seconds As Integer)
        _message = message
        _secondsLeft = seconds
        Me.Text = "Restart Required"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ClientSize = New System.Drawing.Size(360, 135)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.TopMost = True
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblMessage, btnRestart, btnLater})
        ' Fills the label before the first tick, so the full count shows for the first second.
        ShowCountdown()
        tmrCountdown.Start()
    End Sub

    ''' <summary>
    ''' True when the user chose to restart or the countdown ran out.
    ''' </summary>
    Public Shared Function ShowRestartPrompt(owner As System.Windows.Forms.IWin32Window, message As String, seconds As Integer) As Boolean
        Using prompt As New FrmRestartRequired(message, seconds)
            ' Only Yes gives True. Closing the window from its title bar gives Cancel, and so
            ' False, like the Later button.
            Return prompt.ShowDialog(owner) = System.Windows.Forms.DialogResult.Yes
        End Using
    End Function

    Private Sub ShowCountdown()
        lblMessage.Text = _message & vbCrLf & vbCrLf & "The system restarts in " & _secondsLeft & " seconds."
    End Sub

    ''' <summary>
    ''' With seconds = 3 the label shows 3, then 2, 1 and 0 on the ticks, and the third tick closes
    ''' the dialog. A start of 0 or less closes it on the first tick.
    ''' </summary>
    Private Sub tmrCountdown_Tick(sender As Object, e As EventArgs) Handles tmrCountdown.Tick
        _secondsLeft -= 1
        ShowCountdown()
        If _secondsLeft <= 0 Then
            tmrCountdown.Stop()
            Me.DialogResult = System.Windows.Forms.DialogResult.Yes
        End If
    End Sub
End Class
