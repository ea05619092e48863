Imports System.Net

''' <summary>
''' Checks a list of files against a remote base URL and shows one result row per file in a grid.
''' </summary>
Public Class Repair

    ''' <summary>
    ''' Rebuilds the grid rows on every call and probes each fileList entry over HTTP.
    ''' allRequiredStatus ends False if any file is not found, and stays True for an empty list.
    ''' </summary>
    Public Sub MissingFileChecker(ByRef grid As DataGridView,
                                  ByRef allRequiredStatus As Boolean,
                                  fileList As List(Of String),
                                  baseUrl As String)

        ' Stops a bound data source from generating columns beyond the four defined below.
        grid.AutoGenerateColumns = False

        ' Build columns only once
        If grid.Columns.Count = 0 Then
            grid.Columns.Clear()

            Dim colFile = New DataGridViewTextBoxColumn()
            colFile.Name = "colFile"
            colFile.HeaderText = "File Name"
            colFile.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            grid.Columns.Add(colFile)

            Dim colPre = New DataGridViewTextBoxColumn()
            colPre.Name = "colPreinstalled"
            colPre.HeaderText = "Preinstalled"
            colPre.Width = 120
            grid.Columns.Add(colPre)

            Dim colPost = New DataGridViewTextBoxColumn()
            colPost.Name = "colPostInstall"
            colPost.HeaderText = "PostInstall"
            colPost.Width = 120
            grid.Columns.Add(colPost)

            Dim colStatus = New DataGridViewTextBoxColumn()
            colStatus.Name = "colStatus"
            colStatus.HeaderText = "Status"
            colStatus.Width = 150
            grid.Columns.Add(colStatus)

            grid.AllowUserToAddRows = False
            grid.RowHeadersVisible = False
            grid.ReadOnly = True
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End If

        ' Clearing the rows and resetting the flag first makes the call repeatable; the loop can
        ' only lower the flag.
        grid.Rows.Clear()
        allRequiredStatus = True

        For Each f In fileList
            ' TrimEnd avoids a double slash: a base ending in "/files/" with the entry "a.dll"
            ' gives ".../files/a.dll".
            Dim fileUrl As String = baseUrl.TrimEnd("/"c) & "/" & f

            Dim statusText As String
            ' The defaults describe a found file, and all three texts change together when the
            ' probe fails.
            Dim preinstallText As String = "Yes"
            Dim postInstallText As String = "Available"

            If UrlFileExists(fileUrl) Then
                statusText = "OK"
            Else
                statusText = "Not Found"
                preinstallText = "No"
                postInstallText = "MISSING"
                allRequiredStatus = False
            End If

            ' The values follow the column order built above: file, preinstalled, post-install,
            ' status.
            grid.Rows.Add(New Object() {
                f,
                preinstallText,   ' Preinstalled
                postInstallText,  ' PostInstall
                statusText        ' Status
            })
        Next

    End Sub

    ' HTTP HEAD based existence check
    Friend Shared Function UrlFileExists(url As String) As Boolean
        ' Only a 200 response counts as present. Any error, including a non-success status that
        ' GetResponse raises as an exception, is treated as missing.
        Try
            Dim req As HttpWebRequest = SafeHttpRequestFactory.Create(url)
            req.Method = "HEAD"   ' fast check, no body

            ' Using disposes the response so that its connection is released before the next probe
            ' in the loop.
            Using resp = CType(req.GetResponse(), HttpWebResponse)
                Return (resp.StatusCode = HttpStatusCode.OK)
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
