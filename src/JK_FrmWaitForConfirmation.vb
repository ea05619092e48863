''' <summary>
''' A small "please wait" window. ModComman.ShowWait runs it on its own thread and CloseWaitForm
''' closes it from another.
''' </summary>
Public Class JK_FrmWaitForConfirmation
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "PMS Update"
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ClientSize = New System.Drawing.Size(260, 60)
        Me.TopMost = True
        Me.ShowInTaskbar = False
        Me.Controls.Add(New System.Windows.Forms.Label() With {
            .Text = "Please wait...",
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Font = New System.Drawing.Font("Arial", 11.25!)})
    End Sub
End Class
