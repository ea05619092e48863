Imports System.Net

''' <summary>
''' Holds counts taken from a manifest comparison and formats them as one line of display text.
''' </summary>
Public Class UpdateAvailabilitySummary

    Public Property ServerName As String = "Server"
    Public Property TotalUpdatePackages As Integer
    Public Property DownloadablePackages As Integer
    Public Property MissingServerPackages As Integer

    ''' <summary>
    ''' The skipped count appears only when something is also ready. Downloadable=3 with Missing=2
    ''' adds " | Skipped optional: 2", while Downloadable=0 with Missing=2 shows only "Ready to
    ''' install: 0".
    ''' </summary>
    Public Function ToDisplayText() As String
        Dim text As String = "Selected Server: " & ServerName & " | Ready to install: " & DownloadablePackages.ToString()

        If DownloadablePackages > 0 AndAlso MissingServerPackages > 0 Then
            text = text & " | Skipped optional: " & MissingServerPackages.ToString()
        End If

        Return text
    End Function

End Class

Public Class UpdateAvailabilityChecker

    ''' <summary>
    ''' Always returns a summary. An invalid comparison leaves every count at zero. An exception
    ''' inside the loop keeps the counts reached so far, so Total can then exceed Downloadable plus
    ''' Missing.
    ''' </summary>
    Public Shared Function BuildSummary(sourcePath As String,
                                        serverXmlPath As String,
                                        localXmlPath As String,
                                        installPath As String,
                                        serverName As String) As UpdateAvailabilitySummary
        Dim summary As New UpdateAvailabilitySummary() With {
            .ServerName = If(String.IsNullOrWhiteSpace(serverName), "Server", serverName)
        }

        Try
            Dim compare As UpdateManifestCompareResult = UpdateManifestComparer.CompareFiles(serverXmlPath, localXmlPath, installPath)
            If compare Is Nothing OrElse Not compare.IsValid Then
                Return summary
            End If

            summary.TotalUpdatePackages = compare.ChangedFiles.Count

            ' Each changed file costs one HEAD request, so Downloadable plus Missing equals Total
            ' when the loop completes.
            For Each item As UpdateFileChange In compare.ChangedFiles
                If IsPackageAvailable(sourcePath, item.FileName) Then
                    summary.DownloadablePackages += 1
                Else
                    summary.MissingServerPackages += 1
                End If
            Next
        Catch
        End Try

        Return summary
    End Function

    ''' <summary>
    ''' Reports a package as present only when a HEAD request to sourcePath joined with fileName
    ''' returns HTTP 200; blank inputs return False without a request.
    ''' </summary>
    Private Shared Function IsPackageAvailable(sourcePath As String, fileName As String) As Boolean
        If String.IsNullOrWhiteSpace(sourcePath) OrElse String.IsNullOrWhiteSpace(fileName) Then Return False

        Try
            ' Adds the slash only when it is missing: "pkgs" with "a.zip" gives "pkgs/a.zip", and
            ' so does "pkgs/".
            Dim root = If(sourcePath.EndsWith("/"), sourcePath, sourcePath & "/")
            Dim request As HttpWebRequest = CType(WebRequest.Create(root & fileName), HttpWebRequest)
            request.Method = "HEAD"
            ' Five-second limits bound each probe, since BuildSummary makes one probe per changed
            ' file.
            request.Timeout = 5000
            request.ReadWriteTimeout = 5000

            Using response = CType(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As WebException
            ' A non-success status arrives as a WebException that carries the response; closing
            ' that response frees the connection, and errors from closing it are ignored.
            Try
                Dim errResponse = TryCast(ex.Response, HttpWebResponse)
                If errResponse IsNot Nothing Then errResponse.Close()
            Catch
            End Try
            Return False
        Catch
            Return False
        End Try
    End Function

End Class
