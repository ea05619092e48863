Imports System.IO

''' <summary>
''' Loads an updater.xml. An empty file fails with XmlException "Root element is missing.".
''' </summary>
Public NotInheritable Class UpdaterXmlLoader
    Private Sub New()
    End Sub

    Public Shared Function Load(path As String) As XDocument
        Return XDocument.Load(path)
    End Function
End Class

''' <summary>
''' Compares the packages under the version node of the server and local manifests.
''' </summary>
Public NotInheritable Class UpdateManifestComparer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Greater than 0 when incomingVersion is newer than currentVersion.
    ''' </summary>
    Public Shared Function CompareVersions(currentVersion As String, incomingVersion As String) As Integer
        Return CompareVersionjk(currentVersion, incomingVersion)
    End Function

    ''' <summary>
    ''' A package is changed when the local manifest lacks it or the server's version is newer; with
    ''' no local manifest every package is changed. A manifest that cannot be read gives IsValid
    ''' False with the error's message.
    ''' </summary>
    Public Shared Function CompareFiles(serverXmlPath As String, localXmlPath As String, installPath As String) As UpdateManifestCompareResult
        Dim result As New UpdateManifestCompareResult()
        Try
            Dim serverPackages As List(Of XElement) = PackageElements(UpdaterXmlLoader.Load(serverXmlPath))
            Dim localPackages As List(Of XElement) = If(File.Exists(localXmlPath), PackageElements(UpdaterXmlLoader.Load(localXmlPath)), New List(Of XElement)())
            result.TotalServerPackages = serverPackages.Count
            For Each serverPackage In serverPackages
                Dim name As String = serverPackage.Name.LocalName
                Dim localPackage As XElement = localPackages.FirstOrDefault(Function(element) element.Name.LocalName.Equals(name, StringComparison.OrdinalIgnoreCase))
                Dim change As New UpdateFileChange() With {
                    .FileName = name,
                    .ServerVersion = serverPackage.Value.Trim(),
                    .LocalVersion = If(localPackage Is Nothing, "", localPackage.Value.Trim())
                }
                If localPackage Is Nothing Then
                    change.Reason = "Missing from local updater.xml"
                ElseIf CompareVersions(change.LocalVersion, change.ServerVersion) > 0 Then
                    change.Reason = "Newer version on server"
                Else
                    result.SkippedFiles.Add(name)
                    Continue For
                End If
                result.ChangedFiles.Add(change)
            Next
        Catch ex As Exception
            result.IsValid = False
            result.ErrorMessage = ex.Message
        End Try
        Return result
    End Function

    Private Shared Function PackageElements(document As XDocument) As List(Of XElement)
        Dim versionNode As XElement = document.Descendants().FirstOrDefault(Function(element) element.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
        Return If(versionNode Is Nothing, New List(Of XElement)(), versionNode.Elements().ToList())
    End Function
End Class

''' <summary>
''' PmsAdvance.zip and Analytics.zip are processed only when advance packages are chosen.
''' </summary>
Public NotInheritable Class AdvancePackagePolicy
    Private Sub New()
    End Sub

    Private Shared ReadOnly AdvancePackages As String() = {"PmsAdvance.zip", "Analytics.zip"}

    Public Shared Function ShouldProcess(packageNameOrPath As String, includeAdvance As Boolean) As Boolean
        If includeAdvance Then Return True
        Dim fileName As String = If(packageNameOrPath, "").Split("\"c, "/"c).Last().Trim()
        Return Not AdvancePackages.Contains(fileName, StringComparer.OrdinalIgnoreCase)
    End Function
End Class
