' Produces updater manifests. CreateMergedDocument copies the local manifest. For each successful
' package, it replaces or appends the same-named child of the version element with a copy taken
' from the server manifest, and all other packages stay local. WriteMergedManifest loads both
' files and writes that merge, while WriteServerManifest writes the server manifest unchanged.
' Both writers save through WriteDocumentAtomically, which writes a temporary file and then swaps
' it into place.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Public NotInheritable Class PackageManifestPromoter
    Private Sub New()
    End Sub

    Public Shared Function CreateMergedDocument(localDocument As XDocument, _
                                                 serverDocument As XDocument, _
                                                 successfulPackages As IEnumerable(Of String)) As XDocument
        If localDocument Is Nothing Then
            Throw New ArgumentNullException("localDocument")
        End If

        If serverDocument Is Nothing Then
            Throw New ArgumentNullException("serverDocument")
        End If

        ' The merge works on a copy, so the caller's local document is unchanged even when a
        ' missing server package aborts the merge partway.
        Dim mergedDocument As New XDocument(localDocument)
        Dim localVersionNode As XElement = FindVersionNode(mergedDocument)
        Dim serverVersionNode As XElement = FindVersionNode(serverDocument)
        ' A null package list means no packages. The set drops names that differ only in case, but
        ' trimming comes later, so "a" and " a" both pass and each replaces the same element.
        Dim packages As New HashSet(Of String)(If(successfulPackages, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)

        For Each packageName In packages
            If String.IsNullOrWhiteSpace(packageName) Then Continue For

            Dim normalizedPackageName As String = packageName.Trim()
            ' Example: local version holds <a/> and <b/>, server holds <A v="2"/> and <c/>, and
            ' the packages are {"a","c"}. A copy of <A v="2"/> replaces <a/>, <c/> is appended and
            ' <b/> stays.
            Dim serverPackage As XElement = serverVersionNode.Elements() _
                .FirstOrDefault(Function(element) element.Name.LocalName.Equals(normalizedPackageName, StringComparison.OrdinalIgnoreCase))
            If serverPackage Is Nothing Then
                Throw New InvalidDataException("Package is missing from server updater.xml: " & normalizedPackageName)
            End If

            Dim localPackage As XElement = localVersionNode.Elements() _
                .FirstOrDefault(Function(element) element.Name.LocalName.Equals(normalizedPackageName, StringComparison.OrdinalIgnoreCase))
            If localPackage Is Nothing Then
                localVersionNode.Add(New XElement(serverPackage))
            Else
                ' Inserting a copy leaves the server tree untouched, and the element name comes
                ' from the server, so its casing may change.
                localPackage.ReplaceWith(New XElement(serverPackage))
            End If
        Next

        Return mergedDocument
    End Function

    Public Shared Sub WriteMergedManifest(localManifestPath As String, serverManifestPath As String, _
                                           successfulPackages As IEnumerable(Of String), outputManifestPath As String)
        Dim localDocument As XDocument = UpdaterXmlLoader.Load(localManifestPath)
        Dim serverDocument As XDocument = UpdaterXmlLoader.Load(serverManifestPath)
        WriteDocumentAtomically(CreateMergedDocument(localDocument, serverDocument, successfulPackages), outputManifestPath)
    End Sub

    Public Shared Sub WriteServerManifest(serverManifestPath As String, outputManifestPath As String)
        WriteDocumentAtomically(UpdaterXmlLoader.Load(serverManifestPath), outputManifestPath)
    End Sub

    Private Shared Function FindVersionNode(document As XDocument) As XElement
        ' Descendants includes the root, so the first element named version in any case, at any
        ' depth in document order, is used.
        Dim versionNode As XElement = document.Descendants() _
            .FirstOrDefault(Function(element) element.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
        If versionNode Is Nothing Then
            Throw New InvalidDataException("updater.xml does not contain a version node.")
        End If

        Return versionNode
    End Function

    Private Shared Sub WriteDocumentAtomically(document As XDocument, outputPath As String)
        If String.IsNullOrWhiteSpace(outputPath) Then
            Throw New ArgumentException("Output manifest path is required.", "outputPath")
        End If

        Dim targetPath As String = Path.GetFullPath(outputPath)
        Dim targetDirectory As String = Path.GetDirectoryName(targetPath)
        If Not String.IsNullOrWhiteSpace(targetDirectory) AndAlso Not Directory.Exists(targetDirectory) Then
            Directory.CreateDirectory(targetDirectory)
        End If

        ' The GUID suffix gives each call its own temporary name beside the target.
        Dim tempPath As String = targetPath & ".tmp." & Guid.NewGuid().ToString("N")
        Try
            document.Save(tempPath)
            If File.Exists(targetPath) Then
                ' File.Replace swaps the existing target for the temp file without a backup and
                ' ignores metadata merge errors. File.Move is used when there is no target yet.
                File.Replace(tempPath, targetPath, Nothing, True)
            Else
                File.Move(tempPath, targetPath)
            End If
        Finally
            ' The temp file still exists only if saving or swapping failed, so this cleans up
            ' after failure.
            If File.Exists(tempPath) Then File.Delete(tempPath)
        End Try
    End Sub
End Class
