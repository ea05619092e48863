Imports System.IO

''' <summary>
''' File logging is limited to plain coarse file IO.
''' </summary>
Friend Module TraceLog
    Private ReadOnly SyncRoot As New Object()

    Friend Sub Write(stepName As String, Optional details As String = "")
        Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} | {1}{2}",
                                           DateTime.Now,
                                           If(stepName, ""),
                                           If(String.IsNullOrWhiteSpace(details), "", " | " & details.Replace(vbCr, " ").Replace(vbLf, " ")))

        Try
            Dim logPath As String = Path.Combine(Application.StartupPath, "updater-trace.log")
            If TryAppend(logPath, line) Then Return
        Catch
            ' Writing beside the updater can fail when setup installed it under
            ' Program Files. Fall back to the temp folder.
        End Try

        Try
            Dim fallbackRoot As String = Path.Combine(Path.GetTempPath(), "PmsUpdater")
            Directory.CreateDirectory(fallbackRoot)
            TryAppend(Path.Combine(fallbackRoot, "updater-trace.log"), line)
        Catch
            ' Logging must never stop updates or interrupt the UI.
        End Try
    End Sub

    Private Function TryAppend(logPath As String, line As String) As Boolean
        Try
            SyncLock SyncRoot
                File.AppendAllText(logPath, line & Environment.NewLine)
            End SyncLock
            Return True
        Catch
            Return False
        End Try
    End Function

    Friend Sub WriteException(stepName As String, ex As Exception, Optional details As String = "")
        Dim exceptionText As String = If(ex Is Nothing, "unknown exception", ex.GetType().FullName & ": " & ex.Message)
        Dim combined As String = If(String.IsNullOrWhiteSpace(details),
                                    exceptionText,
                                    details & " | " & exceptionText)
        Write(stepName, combined)
    End Sub
End Module
