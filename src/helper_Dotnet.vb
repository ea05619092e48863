Imports Microsoft.Win32
Imports System.Diagnostics

''' <summary>
''' Checks the .NET Framework 4.7.2 requirement, runs a bundled installer silently if it is absent,
''' and reports the progress in a grid.
''' </summary>
Public Class helper_Dotnet

    ''' <summary>
    ''' Runs on the calling thread and can block it for up to the installer timeout, ten minutes by
    ''' default. allRequiredStatus ends False if the requirement is still unmet.
    ''' </summary>
    Public Sub LoadDotNetRequirementRow(ByRef grid As DataGridView, ByRef allRequiredStatus As Boolean)

        ' Columns are created only for an empty grid; a grid that already has columns must include
        ' these three names, or the cell lookups below throw.
        If grid.Columns.Count = 0 Then
            grid.Columns.Clear()
            grid.Columns.Add("colItem", "all list")
            grid.Columns.Add("colInstalled", "installed")
            grid.Columns.Add("colStatus", "status")

            grid.Columns("colItem").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            grid.Columns("colInstalled").Width = 120
            grid.Columns("colStatus").Width = 180

            grid.AllowUserToAddRows = False
            grid.RowHeadersVisible = False
            grid.ReadOnly = True
        End If

        ' Rows are rebuilt and the flag is reset on every call, so repeated calls reflect the
        ' machine's current state.
        grid.Rows.Clear()
        allRequiredStatus = True

        Dim items As New List(Of String) From {
            ".NET Framework 4.7.2"
        }

        For Each item In items
            Dim rowIndex As Integer = grid.Rows.Add()
            Dim row As DataGridViewRow = grid.Rows(rowIndex)
            row.Cells("colItem").Value = item

            ' Only this item has a check; any other list entry would get a name and nothing else.
            If item <> ".NET Framework 4.7.2" Then
                Continue For
            End If

            Dim installed As Boolean = IsDotNet472Installed()
            row.Cells("colInstalled").Value = If(installed, "Yes", "No")

            If installed Then
                row.Cells("colStatus").Value = "OK"
            Else
                row.Cells("colStatus").Value = "Installing silently..."
                ' Refresh repaints the status before the blocking install starts, because the UI
                ' thread cannot paint during the wait.
                grid.Refresh()

                ' The installer is expected in the application's startup folder; without it the
                ' row reports the installer as missing and the requirement fails.
                Dim installerPath As String = IO.Path.Combine(Application.StartupPath, "NDP472-KB4054530-x86-x64-AllOS-ENU.exe")

                If Not IO.File.Exists(installerPath) Then
                    row.Cells("colStatus").Value = "Installer missing"
                    allRequiredStatus = False
                Else
                    Dim installedNow As Boolean = TryInstallDotNet472Silently(installerPath)
                    ' Install success comes from the registry check inside
                    ' TryInstallDotNet472Silently, not from the installer's exit code.
                    row.Cells("colInstalled").Value = If(installedNow, "Yes", "No")
                    row.Cells("colStatus").Value = If(installedNow, "Installed", "Install failed")
                    If Not installedNow Then allRequiredStatus = False
                End If
            End If
        Next
    End Sub

    Friend Function IsDotNet472Installed() As Boolean
        Try
            Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", False)
                If key Is Nothing Then Return False

                ' A missing Release value defaults to 0, which fails the threshold.
                Dim releaseObj As Object = key.GetValue("Release", 0)
                Dim release As Integer = 0
                ' Going through ToString and TryParse also accepts a value stored as text; a
                ' failed parse leaves release at 0.
                If releaseObj IsNot Nothing Then Integer.TryParse(releaseObj.ToString(), release)

                ' 461808 = 4.7.2
                Return release >= 461808
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if the installer exits within timeoutMs and the registry then shows the
    ''' version. A timeout kills the process and returns False, and so does any failure to start it.
    ''' </summary>
    Friend Function TryInstallDotNet472Silently(installerPath As String, Optional timeoutMs As Integer = 600000) As Boolean
        Try
            ' With UseShellExecute False no elevation prompt appears, so the installer runs with
            ' the caller's rights; /quiet /norestart suppress its UI and any automatic restart.
            Dim psi As New ProcessStartInfo With {
                .FileName = installerPath,
                .Arguments = "/quiet /norestart",
                .UseShellExecute = False,
                .CreateNoWindow = True,
                .WindowStyle = ProcessWindowStyle.Hidden
            }

            Using p = Process.Start(psi)
                Dim finished As Boolean = p.WaitForExit(timeoutMs)
                If Not finished Then
                    ' Errors from Kill, such as the process exiting at that same moment, are
                    ' ignored.
                    Try : p.Kill() : Catch : End Try
                    Return False
                End If

                Return IsDotNet472Installed()
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
