Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' WebClient-compatible HTTP client that falls back to native WinINet if the
''' managed networking stack cannot even read from machine.config.
''' </summary>
Friend Class SafeWebClient
    Inherits WebClient

    ''' <summary>
    ''' Two minutes, in milliseconds. It is used for managed request timeouts and passed to the
    ''' native fallback.
    ''' </summary>
    Public Sub New()
        RequestTimeout = 120000
    End Sub

    ''' <summary>
    ''' Milliseconds; the native path raises any value under 1,000 to 1,000.
    ''' </summary>
    Public Property RequestTimeout As Integer

    ''' <summary>
    ''' Overloads shadows by signature. Calls through a SafeWebClient reference reach these methods,
    ''' but calls made through a WebClient-typed reference run the base methods with no fallback.
    ''' Relative addresses throw UriFormatException.
    ''' </summary>
    Public Overloads Sub DownloadFile(address As String, fileName As String)
        DownloadFile(New Uri(address, UriKind.Absolute), fileName)
    End Sub

    Public Overloads Sub DownloadFile(address As Uri, fileName As String)
        ' The flag is module-wide, so once it is set, every instance goes straight to WinINet.
        If FailSafeDownloader.ManagedNetworkingUnavailable Then
            FailSafeDownloader.DownloadFileNative(address.AbsoluteUri, fileName, RequestTimeout)
            Return
        End If

        ' Every managed failure is retried natively, but only configuration-type failures set the
        ' flag. A 404, for example, is retried and fails again natively with a WebException, and
        ' the next call tries the managed stack first again.
        Try
            MyBase.DownloadFile(address, fileName)
        Catch ex As Exception
            FailSafeDownloader.NoteManagedFailure(ex)
            ' Logged before the native attempt, so the managed error is recorded even when the
            ' native attempt throws too.
            TraceLog.WriteException("SafeWebClient.ManagedDownloadFailed.NativeFallback", ex, address.AbsoluteUri)
            FailSafeDownloader.DownloadFileNative(address.AbsoluteUri, fileName, RequestTimeout)
        End Try
    End Sub

    Public Overloads Function DownloadString(address As String) As String
        Return DownloadString(New Uri(address, UriKind.Absolute))
    End Function

    ''' <summary>
    ''' Uses the same routing as DownloadFile. The native result is read from a temp file by
    ''' File.ReadAllText, which detects a byte-order mark and otherwise assumes UTF-8, rather than
    ''' using this client's Encoding property.
    ''' </summary>
    Public Overloads Function DownloadString(address As Uri) As String
        If FailSafeDownloader.ManagedNetworkingUnavailable Then
            Return FailSafeDownloader.DownloadStringNative(address.AbsoluteUri, RequestTimeout)
        End If

        Try
            Return MyBase.DownloadString(address)
        Catch ex As Exception
            FailSafeDownloader.NoteManagedFailure(ex)
            TraceLog.WriteException("SafeWebClient.ManagedStringFailed.NativeFallback", ex, address.AbsoluteUri)
            Return FailSafeDownloader.DownloadStringNative(address.AbsoluteUri, RequestTimeout)
        End Try
    End Function

    Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
        ' Non-HTTP schemes and a null address keep the base WebClient behavior; HTTP and HTTPS
        ' requests are built here so RequestTimeout and redirects apply.
        If address Is Nothing OrElse
           (Not address.Scheme.Equals(Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) AndAlso
            Not address.Scheme.Equals(Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)) Then
            Return MyBase.GetWebRequest(address)
        End If

        Dim request As HttpWebRequest = SafeHttpRequestFactory.Create(address)
        request.Timeout = RequestTimeout
        request.ReadWriteTimeout = RequestTimeout
        request.AllowAutoRedirect = True

        ' Credentials and headers are copied here by hand because the base request setup is
        ' bypassed for HTTP.
        If Me.Credentials IsNot Nothing Then
            request.Credentials = Me.Credentials
        End If

        ApplyHeaders(request)
        Return request
    End Function

    ''' <summary>
    ''' Accept, Content-Type, Referer and User-Agent are restricted headers that HttpWebRequest
    ''' accepts only through properties, so they are mapped to those properties. Name matching
    ''' ignores case.
    ''' </summary>
    Private Sub ApplyHeaders(request As HttpWebRequest)
        If Me.Headers Is Nothing Then
            Return
        End If

        For Each headerName As String In Me.Headers.AllKeys
            Dim headerValue As String = Me.Headers(headerName)

            Select Case headerName.ToLowerInvariant()
                Case "accept"
                    request.Accept = headerValue
                Case "content-type"
                    request.ContentType = headerValue
                Case "referer"
                    request.Referer = headerValue
                Case "user-agent"
                    request.UserAgent = headerValue
                Case Else
                    ' Other restricted headers, such as Host or Connection, throw
                    ' ArgumentException here and are logged and dropped rather than failing the
                    ' request.
                    Try
                        request.Headers(headerName) = headerValue
                    Catch ex As ArgumentException
                        TraceLog.WriteException("SafeWebClient.HeaderIgnored", ex, headerName)
                    End Try
            End Select
        Next
    End Sub
End Class

Friend Module SafeHttpRequestFactory
    ''' <summary>
    ''' Blank input gets an ArgumentException before Uri parsing; relative addresses throw
    ''' UriFormatException.
    ''' </summary>
    Public Function Create(address As String) As HttpWebRequest
        If String.IsNullOrWhiteSpace(address) Then
            Throw New ArgumentException("An HTTP URL is required.", NameOf(address))
        End If

        Return Create(New Uri(address, UriKind.Absolute))
    End Function

    Public Function Create(address As Uri) As HttpWebRequest
        If address Is Nothing Then
            Throw New ArgumentNullException(NameOf(address))
        End If

        ' Schemes other than http and https, compared case-insensitively, throw
        ' NotSupportedException.
        If Not address.Scheme.Equals(Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) AndAlso
           Not address.Scheme.Equals(Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("Only HTTP and HTTPS URLs are supported: " & address.AbsoluteUri)
        End If

        Return WebRequest.CreateHttp(address)
    End Function
End Module

''' <summary>
''' The WinINet fallback used once the managed stack fails; each call opens and closes its own
''' session and request handles.
''' </summary>
Friend Module FailSafeDownloader
    Private Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0
    ''' <summary>
    ''' Each open call combines four flags: fetch from the server, don't write the cache, keep the
    ''' connection and show no UI.
    ''' </summary>
    Private Const INTERNET_FLAG_RELOAD As Integer = &H80000000
    Private Const INTERNET_FLAG_NO_CACHE_WRITE As Integer = &H4000000
    Private Const INTERNET_FLAG_KEEP_CONNECTION As Integer = &H400000
    Private Const INTERNET_FLAG_NO_UI As Integer = &H200
    Private Const INTERNET_OPTION_CONNECT_TIMEOUT As Integer = 2
    Private Const INTERNET_OPTION_SEND_TIMEOUT As Integer = 5
    Private Const INTERNET_OPTION_RECEIVE_TIMEOUT As Integer = 6
    Private Const HTTP_QUERY_CONTENT_LENGTH As Integer = 5
    Private Const HTTP_QUERY_STATUS_CODE As Integer = 19
    Private Const HTTP_QUERY_FLAG_NUMBER As Integer = &H20000000

    ''' <summary>
    ''' An Integer rather than a Boolean so Interlocked can act on it: 0 while managed networking is
    ''' usable, 1 once flagged. Nothing here resets it, so it lasts for the life of the process.
    ''' </summary>
    Private _managedNetworkingUnavailable As Integer

    Public ReadOnly Property ManagedNetworkingUnavailable As Boolean
        Get
            ' CompareExchange with 0 and 0 is an atomic read: it stores 0 only where the value is
            ' already 0.
            Return Interlocked.CompareExchange(_managedNetworkingUnavailable, 0, 0) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Walks the InnerException chain and sets the flag if any level is a NullReferenceException or
    ''' a ConfigurationErrorsException. The latter is matched by full type name, so no reference to
    ''' its assembly is needed. A WebException wrapping that configuration error sets the flag; a
    ''' plain timeout does not.
    ''' </summary>
    Public Sub NoteManagedFailure(ex As Exception)
        Dim current As Exception = ex
        While current IsNot Nothing
            If TypeOf current Is NullReferenceException OrElse
               current.GetType().FullName.Equals("System.Configuration.ConfigurationErrorsException", StringComparison.Ordinal) Then
                Interlocked.Exchange(_managedNetworkingUnavailable, 1)
                Exit While
            End If
            current = current.InnerException
        End While
    End Sub

    ''' <summary>
    ''' Checks a URL without downloading it. The Range header asks for byte 0 only, a 2xx status
    ''' (206 included) is required, and one read must succeed. Failures come back as False with
    ''' details, not as exceptions.
    ''' </summary>
    Public Function TryProbeNative(url As String, timeoutMs As Integer, ByRef details As String) As Boolean
        Dim internet As IntPtr = IntPtr.Zero
        Dim request As IntPtr = IntPtr.Zero
        Try
            internet = OpenInternet(timeoutMs)
            Dim headers As String = "Range: bytes=0-0" & vbCrLf
            request = InternetOpenUrlW(internet, url, headers, headers.Length, INTERNET_FLAG_RELOAD Or INTERNET_FLAG_NO_CACHE_WRITE Or INTERNET_FLAG_KEEP_CONNECTION Or INTERNET_FLAG_NO_UI, IntPtr.Zero)
            If request = IntPtr.Zero Then Throw LastWinInetException("opening " & url)

            Dim status As Integer = QueryNumber(request, HTTP_QUERY_STATUS_CODE)
            If status < 200 OrElse status >= 300 Then
                details = "HTTP " & status.ToString() & " returned by native WinINet"
                Return False
            End If

            Dim probe(0) As Byte
            Dim probeRead As Integer
            ' A successful read of zero bytes still passes; only a failed read call throws.
            If Not InternetReadFile(request, probe, probe.Length, probeRead) Then
                Throw LastWinInetException("reading " & url)
            End If

            details = "HTTP " & status.ToString() & " via native WinINet"
            TraceLog.Write("NativeManifestProbe.PASS", url & " | " & details)
            Return True
        Catch ex As Exception
            details = ex.GetType().Name & ": " & ex.Message
            TraceLog.WriteException("NativeManifestProbe.FAIL", ex, url)
            Return False
        Finally
            ' Closed in Finally on every path; CloseHandle skips handles that are still zero.
            CloseHandle(request)
            CloseHandle(internet)
        End Try
    End Function

    Public Sub DownloadFileNative(url As String, destinationPath As String, timeoutMs As Integer,
                                  Optional cancelRequested As Func(Of Boolean) = Nothing,
                                  Optional progress As Action(Of Long, Long) = Nothing)
        Dim internet As IntPtr = IntPtr.Zero
        Dim request As IntPtr = IntPtr.Zero
        ' Data goes to this sibling file and replaces destinationPath only when complete, so a
        ' failed or canceled download leaves any earlier file intact.
        Dim tempPath As String = destinationPath & ".native-download"

        Try
            Dim parent As String = Path.GetDirectoryName(destinationPath)
            If Not String.IsNullOrWhiteSpace(parent) Then Directory.CreateDirectory(parent)
            ' Removes a leftover partial file from an earlier interrupted run.
            If File.Exists(tempPath) Then File.Delete(tempPath)

            internet = OpenInternet(timeoutMs)
            request = InternetOpenUrlW(internet, url, Nothing, 0, INTERNET_FLAG_RELOAD Or INTERNET_FLAG_NO_CACHE_WRITE Or INTERNET_FLAG_KEEP_CONNECTION Or INTERNET_FLAG_NO_UI, IntPtr.Zero)
            If request = IntPtr.Zero Then Throw LastWinInetException("opening " & url)

            Dim status As Integer = QueryNumber(request, HTTP_QUERY_STATUS_CODE)
            If status < 200 OrElse status >= 300 Then
                Throw New WebException("Native WinINet returned HTTP " & status.ToString() & " for " & url)
            End If

            ' Content-Length is optional; when it is absent the total is 0, and progress then
            ' reports a total of 0.
            Dim totalBytes As Long = Math.Max(0, QueryNumber(request, HTTP_QUERY_CONTENT_LENGTH, False))
            Dim downloadedBytes As Long = 0

            Using destination As New FileStream(tempPath, FileMode.Create, FileAccess.Write, FileShare.None)
                ' An upper bound of 65535 makes a 65,536-byte buffer.
                Dim buffer(65535) As Byte
                Dim read As Integer
                Do
                    ' Checked before each read, so a cancel request takes effect within one
                    ' buffer.
                    If cancelRequested IsNot Nothing AndAlso cancelRequested() Then
                        Throw New OperationCanceledException("Download canceled.")
                    End If

                    If Not InternetReadFile(request, buffer, buffer.Length, read) Then
                        Throw LastWinInetException("reading " & url)
                    End If
                    ' A successful read of zero bytes marks the end of the response.
                    If read = 0 Then Exit Do

                    destination.Write(buffer, 0, read)
                    downloadedBytes += read
                    If progress IsNot Nothing Then progress(downloadedBytes, totalBytes)
                Loop
                destination.Flush()
            End Using

            ' File.Move does not overwrite, so the old file is deleted first; between the two
            ' calls destinationPath does not exist.
            If File.Exists(destinationPath) Then File.Delete(destinationPath)
            File.Move(tempPath, destinationPath)
            TraceLog.Write("NativeDownload.PASS", url & " | Saved=" & destinationPath & " | Bytes=" & downloadedBytes.ToString())
        Catch
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
            Throw
        Finally
            CloseHandle(request)
            CloseHandle(internet)
        End Try
    End Sub

    Public Function DownloadStringNative(url As String, timeoutMs As Integer) As String
        ' A GUID in N format, 32 hex digits, keeps concurrent calls from sharing a temp file. The
        ' file is deleted in Finally whether or not the download succeeded.
        Dim tempPath As String = Path.Combine(Path.GetTempPath(), "PmsUpdater-native-" & Guid.NewGuid().ToString("N") & ".tmp")
        Try
            DownloadFileNative(url, tempPath, timeoutMs)
            Return File.ReadAllText(tempPath)
        Finally
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Opens a session with the system's preconfigured proxy settings and an agent string carrying
    ''' the application's product version.
    ''' </summary>
    Private Function OpenInternet(timeoutMs As Integer) As IntPtr
        Dim internet As IntPtr = InternetOpenW("PmsUpdater/" & Application.ProductVersion,
                                               INTERNET_OPEN_TYPE_PRECONFIG, Nothing, Nothing, 0)
        If internet = IntPtr.Zero Then Throw LastWinInetException("initializing WinINet")

        ' Applies one floor to all three timeouts: 120,000 stays 120,000, while 500 becomes 1,000.
        ' Failures when setting these options are ignored.
        Dim timeout As Integer = Math.Max(1000, timeoutMs)
        InternetSetOptionW(internet, INTERNET_OPTION_CONNECT_TIMEOUT, timeout, 4)
        InternetSetOptionW(internet, INTERNET_OPTION_SEND_TIMEOUT, timeout, 4)
        InternetSetOptionW(internet, INTERNET_OPTION_RECEIVE_TIMEOUT, timeout, 4)
        Return internet
    End Function

    Private Function QueryNumber(request As IntPtr, query As Integer, Optional required As Boolean = True) As Integer
        Dim value As Integer
        Dim [size] As Integer = 4
        Dim index As Integer
        ' The number flag makes WinINet return the header as a 32-bit integer. When the query
        ' fails and required is False, 0 is returned instead of throwing.
        If HttpQueryInfoW(request, query Or HTTP_QUERY_FLAG_NUMBER, value, [size], index) Then Return value
        If required Then Throw LastWinInetException("reading HTTP response information")
        Return 0
    End Function

    Private Function LastWinInetException(operation As String) As Exception
        ' Reads the error saved by SetLastError on the failing import, so this must run straight
        ' after that call.
        Dim code As Integer = Marshal.GetLastWin32Error()
        Return New Win32Exception(code, "WinINet failed while " & operation & " (error " & code.ToString() & ")")
    End Function

    ''' <summary>
    ''' Zero handles are skipped and close errors are swallowed, so cleanup in Finally cannot
    ''' replace the exception already in flight.
    ''' </summary>
    Private Sub CloseHandle(handle As IntPtr)
        If handle = IntPtr.Zero Then Return
        Try
            InternetCloseHandle(handle)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The W entry points take UTF-16 strings, matching CharSet.Unicode.
    ''' </summary>
    <DllImport("wininet.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Function InternetOpenW(agent As String, accessType As Integer, proxy As String, proxyBypass As String, flags As Integer) As IntPtr
    End Function

    <DllImport("wininet.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Function InternetOpenUrlW(internet As IntPtr, url As String, headers As String, headersLength As Integer, flags As Integer, context As IntPtr) As IntPtr
    End Function

    <DllImport("wininet.dll", SetLastError:=True)>
    Private Function InternetReadFile(fileHandle As IntPtr, buffer() As Byte, bytesToRead As Integer, ByRef bytesRead As Integer) As Boolean
    End Function

    <DllImport("wininet.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Function HttpQueryInfoW(request As IntPtr, infoLevel As Integer, ByRef buffer As Integer, ByRef bufferLength As Integer, ByRef index As Integer) As Boolean
    End Function

    <DllImport("wininet.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Function InternetSetOptionW(internet As IntPtr, optionCode As Integer, ByRef buffer As Integer, bufferLength As Integer) As Boolean
    End Function

    <DllImport("wininet.dll", SetLastError:=True)>
    Private Function InternetCloseHandle(handle As IntPtr) As Boolean
    End Function
End Module
