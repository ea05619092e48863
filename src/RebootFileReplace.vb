Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Copies a replacement file into a staging folder beside the target and asks Windows to move it
''' over the target at the next restart, so a file that is locked now can still be replaced.
''' Failures return False and are logged rather than thrown.
''' </summary>
Friend Module RebootFileReplace

    ''' <summary>
    ''' These are Win32 MoveFileEx flags that are combined below; together they let the pending move
    ''' overwrite an existing target and defer the move until the system restarts.
    ''' </summary>
    Private Const MOVEFILE_REPLACE_EXISTING As Integer = &H1
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT As Integer = &H4

    ''' <summary>
    ''' SetLastError is needed so that Marshal.GetLastWin32Error can report why a False result
    ''' happened.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="MoveFileEx", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function MoveFileEx(existingFileName As String, newFileName As String, flags As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Forwards its arguments unchanged to StageAndSchedule.
    ''' </summary>
    Friend Function ScheduleReplaceOnReboot(sourceFilePath As String, targetFilePath As String, Optional logFilePath As String = "") As Boolean
        Return StageAndSchedule(sourceFilePath, targetFilePath, logFilePath)
    End Function

    ''' <summary>
    ''' Returns True only once Windows has accepted the delayed move. Input checks that fail return
    ''' False before anything is written, and any exception after staging deletes the staged copy.
    ''' </summary>
    Friend Function StageAndSchedule(sourceFilePath As String, targetFilePath As String, Optional logFilePath As String = "") As Boolean
        ' Declared outside the Try so that the Catch can find and delete a partially staged copy.
        Dim stagedPath As String = String.Empty

        Try
            If String.IsNullOrWhiteSpace(sourceFilePath) OrElse Not File.Exists(sourceFilePath) Then
                Return False
            End If

            If String.IsNullOrWhiteSpace(targetFilePath) Then
                Return False
            End If

            ' Two specific executable names are refused outright, so those targets are never
            ' scheduled for replacement.
            If Path.GetFileName(targetFilePath).Equals("PmsUpdaterAdvance.exe", StringComparison.OrdinalIgnoreCase) _
                OrElse Path.GetFileName(targetFilePath).Equals("PmsUpdater.exe", StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If

            ' GetDirectoryName gives nothing usable for a drive root or a bare file name, which
            ' leaves no folder to stage in.
            Dim targetFolder As String = Path.GetDirectoryName(targetFilePath)
            If String.IsNullOrWhiteSpace(targetFolder) Then
                Return False
            End If

            ' Staging in the target's own folder keeps the copy on the same volume. The GUID
            ' prefix in 32-digit form keeps repeated schedules for the same target from colliding.
            Dim stagingFolder As String = Path.Combine(targetFolder, ".pms-reboot-pending")
            Directory.CreateDirectory(stagingFolder)
            stagedPath = Path.Combine(stagingFolder, Guid.NewGuid().ToString("N") & "-" & Path.GetFileName(targetFilePath))
            File.Copy(sourceFilePath, stagedPath, True)

            ' Only lengths are compared, which catches a truncated copy. The throw routes to the
            ' Catch, which logs it and removes the staged file.
            If New FileInfo(stagedPath).Length <> New FileInfo(sourceFilePath).Length Then
                Throw New InvalidDataException("Restart replacement staging length mismatch.")
            End If

            Dim flags As Integer = MOVEFILE_REPLACE_EXISTING Or MOVEFILE_DELAY_UNTIL_REBOOT
            ' With delay-until-reboot, success only records the pending rename, and the staged
            ' file stays where it is until the restart.
            Dim scheduled As Boolean = MoveFileEx(stagedPath, targetFilePath, flags)
            If Not scheduled Then
                Throw New Win32Exception(Marshal.GetLastWin32Error(), "Windows rejected the delayed file replacement.")
            End If

            WriteLog(logFilePath, "Last-resort restart replacement scheduled. Source=" & sourceFilePath & " Staged=" & stagedPath & " Target=" & targetFilePath)
            Return True
        Catch ex As Exception
            WriteLog(logFilePath, "Last-resort restart replacement failed. Source=" & sourceFilePath & " Target=" & targetFilePath & " Error=" & ex.Message)
            ' Cleanup errors are swallowed so that the original failure still returns False.
            Try
                If Not String.IsNullOrWhiteSpace(stagedPath) AndAlso File.Exists(stagedPath) Then File.Delete(stagedPath)
            Catch
            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Logging never throws. A blank path skips the file append but still writes the trace. An
    ''' append failure also skips the trace write.
    ''' </summary>
    Private Sub WriteLog(logFilePath As String, message As String)
        Try
            If Not String.IsNullOrWhiteSpace(logFilePath) Then
                File.AppendAllText(logFilePath, Environment.NewLine & message)
            End If
            TraceLog.Write("RebootFileReplace", message)
        Catch
        End Try
    End Sub

End Module
