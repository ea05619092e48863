' Stand-in for the update server (telsavia.example and the other servers the updater names) and
' its pmsWebService SOAP web service, which can't be reached here. It listens on 127.0.0.1 and
' answers for any host name, so the updater's own URLs reach it through the proxy setting.
' GET and HEAD serve <root>/<host>/<path> (404 when missing). A SOAP POST is answered from the
' root: SendMail appends the mail to mail.txt, AutoUpdaterCredentialjk returns the lines of
' credentials.txt.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class UpdateServer
    Private ReadOnly _root As String
    Private ReadOnly _listener As TcpListener

    Public Sub New(root As String, port As Integer)
        _root = Path.GetFullPath(root)
        _listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start()
        _listener.Start()
        Dim acceptThread As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        acceptThread.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client As TcpClient = _listener.AcceptTcpClient()
                Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                worker.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim requestLine() As String = ReadLine(stream).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Do
                    Dim line As String = ReadLine(stream)
                    If line.Length = 0 Then Exit Do
                    Dim colon As Integer = line.IndexOf(":"c)
                    If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Loop
                Dim method As String = requestLine(0).ToUpperInvariant()
                ' A proxied request names the whole URL; a direct one names the path and a Host header.
                Dim target As Uri = If(requestLine(1).StartsWith("/"), New Uri("http://" & headers("Host") & requestLine(1)), New Uri(requestLine(1)))
                If headers.ContainsKey("Expect") Then Send(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
                Dim read As Integer = 0
                While read < body.Length
                    read += stream.Read(body, read, body.Length - read)
                End While

                ' Any POST, whatever its path, is answered here as SOAP and dispatched on the name
                ' of the Body's first element. An ASP.NET .asmx service instead routes by the
                ' request's SOAPAction header.
                If method = "POST" Then
                    Respond(stream, method, 200, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(AnswerSoap(Encoding.UTF8.GetString(body))))
                Else
                    Dim filePath As String = Path.Combine(_root, target.Host, Uri.UnescapeDataString(target.AbsolutePath).TrimStart("/"c))
                    If File.Exists(filePath) Then
                        Respond(stream, method, 200, "application/octet-stream", File.ReadAllBytes(filePath))
                    Else
                        Respond(stream, method, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"))
                    End If
                End If
            Catch ex As Exception
                ' An unknown call or any other failure only writes to the console and closes the
                ' connection with no HTTP response. An ASP.NET web service would answer with HTTP
                ' 500 and a SOAP Fault, so a client sees a connection error here where it would
                ' get a SoapException.
                Console.Error.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    Private Function AnswerSoap(requestXml As String) As String
        Dim soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim call1 As XElement = XDocument.Parse(requestXml).Descendants(soap + "Body").Elements().First()
        Dim ns As XNamespace = call1.Name.Namespace
        Dim answer As XElement
        Select Case call1.Name.LocalName
            Case "SendMail"
                File.AppendAllText(Path.Combine(_root, "mail.txt"),
                                   "To: " & call1.Element(ns + "to").Value & vbCrLf &
                                   "Subject: " & call1.Element(ns + "subject").Value & vbCrLf & vbCrLf &
                                   call1.Element(ns + "body").Value & vbCrLf & "----" & vbCrLf)
                answer = New XElement(ns + "SendMailResponse")
            Case "AutoUpdaterCredentialjk"
                answer = New XElement(ns + "AutoUpdaterCredentialjkResponse",
                                      New XElement(ns + "AutoUpdaterCredentialjkResult",
                                                   File.ReadAllLines(Path.Combine(_root, "credentials.txt")).Select(Function(line) New XElement(ns + "string", line))))
            Case Else
                Throw New InvalidOperationException("Unknown web service call: " & call1.Name.LocalName)
        End Select
        Return New XDocument(New XElement(soap + "Envelope", New XElement(soap + "Body", answer))).ToString()
    End Function

    Private Shared Sub Respond(stream As NetworkStream, method As String, status As Integer, contentType As String, content As Byte())
        Send(stream, "HTTP/1.1 " & status & If(status = 200, " OK", " Not Found") & vbCrLf &
                     "Content-Type: " & contentType & vbCrLf &
                     "Content-Length: " & content.Length & vbCrLf &
                     "Connection: close" & vbCrLf & vbCrLf)
        If method <> "HEAD" Then stream.Write(content, 0, content.Length)
    End Sub

    Private Shared Sub Send(stream As NetworkStream, text As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Shared Function ReadLine(stream As NetworkStream) As String
        Dim line As New StringBuilder()
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then line.Append(ChrW(b))
        Loop
        Return line.ToString()
    End Function
End Class

Public Module Program
    ''' <summary>
    ''' UpdateServerStub.exe ROOT PORT: serves ROOT on 127.0.0.1:PORT until the process is ended.
    ''' </summary>
    Public Sub Main(args As String())
        Dim server As New UpdateServer(args(0), CInt(args(1)))
        server.Start()
        Console.WriteLine("Update server stand-in on 127.0.0.1:" & server.Port & " serving " & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
