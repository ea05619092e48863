''' <summary>
''' Deletes a named text file from the OPERATION\errorlog folder under the startup path when the
''' file exists, and ignores any error from the check or the deletion.
''' </summary>
Public Class clsPmsErrorLog
    Public Function pmsDeleteExceptionTrackerFilejk(ByVal fileName As String) As Integer
        Try
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt") = True Then
                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt")
            End If
        Catch ex As Exception
        End Try
    End Function
    Friend Sub pmsRuntimeExceptionTracker(ByVal err As ErrObject, v1 As String, v2 As Boolean)
    End Sub
End Class
