Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.Threading
Imports System.Threading.Thread
Imports System.IO.Compression
Imports System.Runtime.ExceptionServices

Module GlobalErrorHandler
    <ThreadStatic> Private _writingLogEntry As Boolean

    ''' <summary>
    ''' Handles all uncaught exception within the application which otherwise would have resulted in application crash.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitGlobalErrorHandler()
        ' Define the path in the base directory for the log files
        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        ' The presence of ErrorLogA.txt or ErrorLogM.txt is the switch for global logging.
        Dim errorLogPathA As String = System.IO.Path.Combine(baseDirectory, "ErrorLogA.txt")
        Dim errorLogPathM As String = System.IO.Path.Combine(baseDirectory, "ErrorLogM.txt")

        ' Check if either of the error log files exists
        If File.Exists(errorLogPathA) OrElse File.Exists(errorLogPathM) Then
            ' Attach global exception handlers only if one of the error log files exists
            AddHandler AppDomain.CurrentDomain.FirstChanceException, AddressOf LogException
            ' FirstChanceException fires for every thrown exception, including ones caught later.
            ' With logging on, handled exceptions are written as well.
            AddHandler Application.ThreadException, AddressOf OnThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
        End If
    End Sub

    Public Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
        ' Wrapping in FirstChanceExceptionEventArgs lets all three sources share LogException.
        LogException(sender, New FirstChanceExceptionEventArgs(e.Exception))
    End Sub

    Public Sub OnUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        ' ExceptionObject may be a non-Exception object. Those are not logged.
        If TypeOf e.ExceptionObject Is Exception Then
            LogException(sender, New FirstChanceExceptionEventArgs(DirectCast(e.ExceptionObject, Exception)))
        End If
    End Sub

    ''' <summary>
    ''' Runs synchronously on the thread that threw. It writes a JSON-style entry to ErrorLog.txt
    ''' and, when ErrorLogM.txt exists, shows that entry in a message box.
    ''' </summary>
    Public Sub LogException(sender As Object, e As System.Runtime.ExceptionServices.FirstChanceExceptionEventArgs)
        ' An exception thrown while the entry is appended raises FirstChanceException on this
        ' thread again; that one is not logged, so the handler does not call itself without end.
        If _writingLogEntry Then Return

        ' Define the path in the base directory for the log file
        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim errorLogPath As String = System.IO.Path.Combine(baseDirectory, "ErrorLog.txt")

        ' Gather error details
        Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Dim exceptionMessage As String = e.Exception.Message
        Dim source As String = If(e.Exception.Source, "Unknown Source")
        Dim target As String = If(e.Exception.TargetSite?.ToString(), "Unknown Method")

        ' Capture the full stack trace, including line number
        Dim stackTraceText As String = ""

        Try
            ' Use StackTrace to get detailed stack frames including line numbers
            Dim trace As New StackTrace(e.Exception, True)
            ' The frames are the exception's own, from where it was thrown. Its StackTrace text is
            ' used only when no frames were captured.
            Dim frames As StackFrame() = trace.GetFrames()

            If frames IsNot Nothing Then
                For Each frame As StackFrame In frames
                    If frame IsNot Nothing Then
                        Dim method As MethodBase = frame.GetMethod()
                        Dim methodName As String = If(method?.Name, "UnknownMethod")  ' Fallback if method name is not available
                        Dim declaringType As String = If(method?.DeclaringType?.FullName, "UnknownType")  ' Get full type name (class and namespace)
                        Dim fileName As String = If(frame.GetFileName(), "UnknownFile")  ' Get filename (if available)
                        ' GetFileLineNumber and GetFileColumnNumber return 0 when no symbol
                        ' information is available.
                        Dim lineNumber As Integer = frame.GetFileLineNumber()  ' Get line number (if available)
                        Dim columnNumber As Integer = frame.GetFileColumnNumber()  ' Get column (if available)

                        ' Append detailed information to the stack trace, including line number and column
                        stackTraceText &= $"{declaringType}.{methodName} (in {fileName}:{lineNumber}:{columnNumber})" & vbCrLf
                    End If
                Next
            End If

            If String.IsNullOrWhiteSpace(stackTraceText) Then
                ' If no stack trace was captured, use the default one from the exception
                stackTraceText = If(e.Exception.StackTrace, "No Stack Trace Available")
            End If
        Catch ex As Exception
            stackTraceText = "Stack trace extraction failed: " & ex.Message
        End Try

        ' If no stack trace was captured, use the default one from the exception
        If String.IsNullOrWhiteSpace(stackTraceText) Then
            stackTraceText = If(e.Exception.StackTrace, "No Stack Trace Available")
        End If

        ' Format log entry as JSON
        Dim logEntry As String = "{" & vbCrLf &
                             """timestamp"":""" & timestamp & """," & vbCrLf &
                             """message"":""" & exceptionMessage.Replace("""", "'") & """," & vbCrLf &
                             """source"":""" & source & """," & vbCrLf &
                             """target"":""" & target & """," & vbCrLf &
                             """stackTrace"":""" & stackTraceText.Replace("""", "'").Replace(vbCrLf, " \ " & vbCrLf) & """" & vbCrLf &
                             "}" & vbCrLf

        ' Log the error to ErrorLog.txt in the base directory
        ' Log the error to ErrorLog.txt and check if ErrorLogM.txt exists (for message box)
        ' Path for ErrorLogM.txt to check for the message box
        Dim baseDirectorym As String = Application.StartupPath
        Dim errorLogPathM As String = System.IO.Path.Combine(baseDirectorym, "ErrorLogM.txt")

        ' Check if ErrorLogM.txt exists before showing the message box
        If File.Exists(errorLogPathM) AndAlso exceptionMessage <> "Unknown error." AndAlso exceptionMessage <> "Only TrueType fonts are supported. This is not a TrueType font." Then
            Try
                ' The box blocks the throwing thread until it is dismissed.
                MessageBox.Show(logEntry, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch
                ' Suppress any error during message box display
            End Try
        End If

        ' Try to log to the file
        Try
            ' Each entry opens, appends and closes the file. Failures are ignored so the handler
            ' itself does not throw here.
            _writingLogEntry = True
            File.AppendAllText(errorLogPath, logEntry)
        Catch
            ' Suppress logging errors if the log file cannot be written
        End Try
        _writingLogEntry = False

    End Sub

    ''' <summary>
    ''' Displays in a set location User-Interface controls like ToolTips and Messageboxes.
    ''' </summary>
    ''' <param name="exceptionMessage">Mesage to display, usually the message inside the main function exception object.</param>
    ''' <param name="functionName">The function name to display. Please use nameof while calling to ensure no name spelling mistakes.</param>
    ''' <param name="formName">The form name to display. Please use nameof while calling to ensure no name spelling mistakes.</param>
    ''' <remarks>Performs additional checks, and logs corresponding Stacktrace if neccessary.</remarks>
    Public Sub LogMessage(exceptionMessage As String, functionName As String, formName As String)
        ' Create the "OPERATION" folder if it doesn't exist
        Dim operationFolderPath As String = Path.Combine(Application.StartupPath, "OPERATION")
        ' LogMessage appends a plain line to OPERATION\PMSWNET.txt and a JSON entry with level
        ' INFO to ErrorLog.txt. It shows a box only when ErrorLogM.txt exists.
        Dim logFilePath As String = Path.Combine(operationFolderPath, "PMSWNET.txt")

        Dim errorLogDefaultPath As String = Path.Combine(Application.StartupPath, "ErrorLog.txt")
        Dim errorLogMPath As String = Path.Combine(Application.StartupPath, "ErrorLogM.txt")


        ' Ensure the "OPERATION" folder exists
        If Not Directory.Exists(operationFolderPath) Then
            ' This runs outside any Try, so a failure here reaches the caller.
            Directory.CreateDirectory(operationFolderPath)
        End If

        ' Get current timestamp
        Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")

        ' Format the message with timestamp
        Dim formattedMessage As String = $"{timestamp}: {formName} : {functionName} : {exceptionMessage}"

        ' Try to log to PMSWNET.txt
        Try
            ' Use FileStream with exclusive access (FileShare.None) to avoid file sharing issues
            Using fs As New FileStream(logFilePath, FileMode.Append, FileAccess.Write, FileShare.None)
                ' FileShare.None makes a concurrent writer fail with an IOException, which is
                ' handled by the direct append in the Catch.
                Using sw As New StreamWriter(fs)
                    ' Append the formatted message
                    sw.WriteLine(formattedMessage)
                End Using
            End Using
        Catch ex As Exception
            ' Catch any file access issues and log the error. When the file is still held, the
            ' line is lost.
            Try
                File.AppendAllText(logFilePath, $"[ERROR WHILE LOGGING PMSWNET] {DateTime.Now}: {ex.Message}: {functionName}: {formName}: {exceptionMessage}" & Environment.NewLine)
            Catch
            End Try
        End Try

        ' Format log entry as JSON
        Dim logEntry As String = "{" & vbCrLf &
                             "  ""level"": ""INFO""," & vbCrLf &
                             $"  ""timestamp"": ""{timestamp}""," & vbCrLf &
                             $"  ""form"": ""{formName}""," & vbCrLf &
                             $"  ""function"": ""{functionName}""," & vbCrLf &
                             $"  ""message"": ""{exceptionMessage.Replace("""", "'")}""" & vbCrLf &
                             "}" & vbCrLf

        ' Log the error to ErrorLog.txt in the base directory
        Try
            ' ErrorLog.txt is shared with LogException, so INFO entries and exception entries
            ' interleave.
            File.AppendAllText(errorLogDefaultPath, logEntry)
        Catch
            ' Suppress logging errors if the log file cannot be written
        End Try

        ' Check if ErrorLogM.txt exists before showing the message box
        If File.Exists(errorLogMPath) Then
            Try
                ' Show the message box with the timestamp included
                MessageBox.Show(formattedMessage, "Log Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch
                ' Suppress any error during message box display
            End Try
        End If
    End Sub

End Module
