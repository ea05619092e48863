' Stand-in for the Windows COM class Scripting.FileSystemObject, which Mono does not have.
' CreateObject finds it by its ProgId in this assembly beside the program. It holds only the
' members the updater calls, each doing the real file work.
Imports System.IO

<System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function FolderExists(folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    Public Function CreateFolder(folderPath As String) As String
        Return Directory.CreateDirectory(folderPath).FullName
    End Function

    Public Function FileExists(filePath As String) As Boolean
        Return File.Exists(filePath)
    End Function

    Public Function CreateTextFile(filePath As String, Optional overwrite As Boolean = True) As TextStream
        If Not overwrite AndAlso File.Exists(filePath) Then Throw New IOException("File already exists: " & filePath)
        Return New TextStream(New StreamWriter(filePath, False))
    End Function
End Class

Public Class TextStream
    Private ReadOnly _writer As StreamWriter

    Friend Sub New(writer As StreamWriter)
        _writer = writer
    End Sub

    Public Sub WriteLine(Optional text As String = "")
        _writer.WriteLine(text)
    End Sub

    Public Sub Close()
        _writer.Close()
    End Sub
End Class
