Imports System.IO
Imports System.Security.Principal

Module ModComman
    Public FrmWait As JK_FrmWaitForConfirmation
    Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Long
    Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Long) As Long
    Public Function getCopyTime(Optional ByVal totalsizeInByte As Long = 0) As String
        On Error Resume Next
        Dim _stopWatch As New Stopwatch()
        Dim etime As TimeSpan = New TimeSpan()
        Dim FileCopyt, ft As FileInfo
        Dim copysizeByte As Long = 0
        Dim strtime As String = ""
        _stopWatch.Start()
        ft = New FileInfo(Path.Combine(My.Application.Info.DirectoryPath, "Pmsw_Gst.exe"))
        If File.Exists(ft.FullName) Then
            FileCopyt = ft.CopyTo(Path.Combine(My.Application.Info.DirectoryPath, "blankc.accdb"), True)
            Application.DoEvents()
        Else
            ft = New FileInfo(Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe"))
            FileCopyt = ft.CopyTo(Path.Combine(My.Application.Info.DirectoryPath, "blankc.accdb"), True)
            Application.DoEvents()
        End If
        copysizeByte = ft.Length
        FileCopyt.Delete()
        ft = Nothing
        FileCopyt = Nothing
        Application.DoEvents()
        _stopWatch.Stop()
        etime = _stopWatch.Elapsed
        If totalsizeInByte <> 0 Then
            Dim ssize As Double = (totalsizeInByte / copysizeByte) * etime.TotalMilliseconds
            etime = TimeSpan.FromMilliseconds(ssize)
            If etime.Seconds < 1 Then
                etime = TimeSpan.FromSeconds(3)
            End If
        End If
        strtime = String.Format("{0:00}:{1:00}:{2:00}",
                                              etime.Hours,
                                              etime.Minutes, etime.Seconds)
        Return strtime
    End Function
    Public Function getDirSize(ByVal d As DirectoryInfo, Optional ByVal addsubdr As Boolean = False) As Long
        On Error Resume Next
        Dim di As FileInfo() = d.GetFiles()
        Dim fi As FileInfo
        Dim Sizes As Long
        For Each fi In di
            If String.CompareOrdinal(fi.Extension.ToUpper, ".OLD") = 0 Or
               String.CompareOrdinal(fi.Extension.ToUpper, ".BAK") = 0 Then
                Continue For
            End If
            Sizes += fi.Length
        Next
        If addsubdr Then
            Dim diSub As DirectoryInfo() = d.GetDirectories()
            Dim diSubDir As DirectoryInfo
            For Each diSubDir In diSub
                Sizes += getDirSize(diSubDir, addsubdr)
            Next
        End If
        Return Sizes
    End Function
    Public Function installsoftware(ByVal filename As String, Optional ByVal exitApp As Boolean = True)
        Try
            If Not exitApp Then
                MsgBox("It is necessity to close The Programme before installation of PMSW", MsgBoxStyle.Information)
            End If
            Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
            If Not principal.IsInRole(WindowsBuiltInRole.Administrator) Then
                Dim runsoft As New Process
                With runsoft
                    .StartInfo.UseShellExecute = True
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
                    .StartInfo.FileName = My.Application.Info.DirectoryPath & "\" & filename
                    .StartInfo.Arguments = ""
                    .Start()
                End With
            Else
                Dim runsoft As New Process
                With runsoft
                    .StartInfo.UseShellExecute = True
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
                    .StartInfo.FileName = My.Application.Info.DirectoryPath & "\" & filename
                    .StartInfo.Verb = "runas"
                    .StartInfo.Arguments = ""
                    .Start()
                End With
            End If
            If Not exitApp Then
                Application.Exit()
            End If
        Catch ex As Exception
            JK_LogWritterText(ex, "ModComman_installsoftware")
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Function
    Sub JK_LogWritterText(ByVal err As Exception, ByVal frmName As String)
        On Error Resume Next
        If Not Directory.Exists(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog") Then
            Directory.CreateDirectory(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog")
        End If
        Dim st As New StackTrace(err, True)
        Dim LineNo As String, meno As String
        LineNo = Right(st.ToString, st.ToString.Length - st.ToString.LastIndexOf(":line") - 5)
        meno = String.Empty
        For Each st1 As StackFrame In st.GetFrames()
            meno = st1.GetMethod.Name & vbCrLf
        Next
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog\" & frmName & "_Err.txt", "  LN: -" & LineNo & "  -Run Time Ex:(" & err.Message & ") Fun:" & meno & vbCrLf, True)
    End Sub 'JK_LogWritterText

    Public Function CompareVersionjk(sV As String, dV As String) As Integer
        On Error Resume Next
        Dim t As Integer = 0
        Dim sver As New Version(sV)
        Dim dver As New Version(dV)
        t = dver.CompareTo(sver)
        sver = Nothing
        dver = Nothing
        Return t
    End Function
    Sub ShowWait()
        On Error Resume Next
        FrmWait = New JK_FrmWaitForConfirmation
        Application.Run(FrmWait)
        Application.DoEvents()
    End Sub
    Sub JK_ShowFrmUpdationStart()
        On Error Resume Next
        Application.Run(New FrmUpdationStart)
        Application.DoEvents()
    End Sub
End Module
