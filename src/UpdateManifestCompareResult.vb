''' <summary>
''' Comparison outcome: server package count, changed and skipped files, warnings and an error
''' message, starting valid with empty, non-null lists.
''' </summary>
Public Class UpdateManifestCompareResult
    Public Property TotalServerPackages As Integer
    Public Property ChangedFiles As List(Of UpdateFileChange) = New List(Of UpdateFileChange)()
    Public Property SkippedFiles As List(Of String) = New List(Of String)()
    Public Property Warnings As List(Of String) = New List(Of String)()
    Public Property IsValid As Boolean = True
    Public Property ErrorMessage As String
End Class
