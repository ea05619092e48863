Imports System.Net
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program folder the updater works in, the update server stand-in shared by the tests, and
''' calls into the forms' private members.
''' </summary>
Friend Module TestSupport
    Private _server As UpdateServerStub.UpdateServer
    Friend ReadOnly ServerRoot As String = Path.Combine(Path.GetTempPath(), "pms-tests-" & Guid.NewGuid().ToString("N"))

    Friend ReadOnly ProgramFolder As String = Path.GetDirectoryName(GetType(FrmStartup).Assembly.Location)

    ''' <summary>
    ''' Starts the stand-in once and sends every web request of the process to it.
    ''' </summary>
    Friend Sub UseStandInServer()
        If _server Is Nothing Then
            _server = New UpdateServerStub.UpdateServer(ServerRoot, 0)
            _server.Start()
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & _server.Port & "/")
        End If
    End Sub

    ''' <summary>
    ''' Writes a file of the stand-in's root, e.g. ServerFile("telsavia.example/fl/dfile/updater.xml", ...).
    ''' </summary>
    Friend Sub ServerFile(relativePath As String, content As String)
        Dim fullPath As String = Path.Combine(ServerRoot, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
        File.WriteAllText(fullPath, content)
    End Sub

    Friend Function Manifest(ParamArray packages As String()) As String
        Dim version As New XElement("version")
        For i As Integer = 0 To packages.Length - 1 Step 2
            version.Add(New XElement(packages(i), packages(i + 1)))
        Next
        Return New XDocument(New XElement("updater", version)).ToString()
    End Function

    ''' <summary>
    ''' Clears what an earlier test left in the program folder and the shared state.
    ''' </summary>
    Friend Sub ResetProgramFolder()
        ' Under a test host the updater's My.Application has no entry assembly; it is given
        ' PmsUpdater.exe, as when the program runs.
        Dim myProject As Type = GetType(FrmStartup).Assembly.GetType("PmsUpdater.My.MyProject")
        Dim application As Object = myProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        GetType(Microsoft.VisualBasic.ApplicationServices.ApplicationBase).GetField("m_AssemblyInfo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(application, New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(FrmStartup).Assembly))
        For Each folder In Directory.GetDirectories(ProgramFolder, "AUPatch*")
            Directory.Delete(folder, True)
        Next
        For Each name In {"updater.xml", "pending-updater.xml", "pending-package-state.xml", "ErrorLog.txt", "ErrorLogA.txt", "ErrorLogM.txt"}
            File.Delete(Path.Combine(ProgramFolder, name))
        Next
        Directory.CreateDirectory(Path.Combine(ProgramFolder, "AUPatch"))
        ModComman.downloadFolderName = "AUPatch"
        ModComman.SourcePath = "http://telsavia.example/fl/dfile/"
        ModComman.SourceFile = ModComman.SourcePath & "updater.xml"
        ModComman.ProdId = 1
        ModComman.IncludeAdvancePackages = False
        ModComman._stopRequested = False
        ModComman.Logfilename = Path.Combine(Path.GetTempPath(), "pms-tests-update.log")
    End Sub

    Friend Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function
End Module
