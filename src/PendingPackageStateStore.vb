' Persists per-package install state as XML and reads it back. Save writes each
' PackageInstallState as a package element with name, extracted and failure attributes, plus one
' file child per expectation, then swaps a temporary file into place. Load reverses this and
' treats a missing file as no pending packages.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Public NotInheritable Class PendingPackageStateStore
    Private Sub New()
    End Sub

    Public Shared Sub Save(path As String, packages As IEnumerable(Of PackageInstallState))
        If String.IsNullOrWhiteSpace(path) Then
            Throw New ArgumentException("Pending state path is required.", "path")
        End If

        Dim root As New XElement("pendingPackages")
        ' Null lists and null entries are skipped, and null strings are written as empty
        ' attributes, so Load reads "" rather than a missing value.
        For Each packageState In If(packages, Enumerable.Empty(Of PackageInstallState)())
            If packageState Is Nothing Then Continue For

            ' The Boolean attribute is written as "true" or "false", which Boolean.TryParse in
            ' Load accepts.
            Dim packageElement As New XElement("package", New XAttribute("name", If(packageState.PackageName, "")), New XAttribute("extracted", packageState.ExtractionSucceeded), New XAttribute("failure", If(packageState.FailureMessage, "")))
            For Each fileExpectation In If(packageState.Files, New List(Of PackageFileExpectation)())
                If fileExpectation Is Nothing Then Continue For

                ' Length uses the invariant culture so the number parses the same way under any
                ' locale.
                packageElement.Add(New XElement("file", New XAttribute("path", If(fileExpectation.RelativePath, "")), New XAttribute("length", fileExpectation.Length.ToString(CultureInfo.InvariantCulture)), New XAttribute("version", If(fileExpectation.FileVersion, ""))))
            Next

            root.Add(packageElement)
        Next

        WriteAtomically(New XDocument(root), path)
    End Sub

    Public Shared Function Load(path As String) As List(Of PackageInstallState)
        ' A blank path or absent file yields an empty list instead of an error, but a malformed
        ' file still throws from XDocument.Load.
        If String.IsNullOrWhiteSpace(path) OrElse Not File.Exists(path) Then
            Return New List(Of PackageInstallState)()
        End If

        Dim result As New List(Of PackageInstallState)()
        Dim document As XDocument = XDocument.Load(path)
        For Each packageElement In document.Root.Elements("package")
            Dim packageState As New PackageInstallState() With { _
                .PackageName = AttributeValue(packageElement, "name"), _
                .FailureMessage = AttributeValue(packageElement, "failure")}
            Dim extractedText As String = AttributeValue(packageElement, "extracted")
            Dim extracted As Boolean
            ' A missing or unparsable value leaves extracted False, so such packages read as not
            ' extracted.
            Boolean.TryParse(extractedText, extracted)
            packageState.ExtractionSucceeded = extracted

            For Each fileElement In packageElement.Elements("file")
                Dim length As Long
                ' A failed parse leaves length at 0, so length="12a" or a missing attribute gives
                ' 0.
                Long.TryParse(AttributeValue(fileElement, "length"), NumberStyles.Integer, CultureInfo.InvariantCulture, length)
                packageState.Files.Add(New PackageFileExpectation() With { _
                    .RelativePath = AttributeValue(fileElement, "path"), _
                    .Length = length, _
                    .FileVersion = AttributeValue(fileElement, "version")})
            Next

            result.Add(packageState)
        Next

        Return result
    End Function

    Private Shared Function AttributeValue(element As XElement, name As String) As String
        Dim attribute As XAttribute = element.Attribute(name)
        ' Missing attributes read as "", matching how Save writes nulls.
        Return If(attribute Is Nothing, "", attribute.Value)
    End Function

    ''' <summary>
    ''' Path validation happens in Save before this is called.
    ''' </summary>
    Private Shared Sub WriteAtomically(document As XDocument, outputPath As String)
        Dim targetPath As String = Path.GetFullPath(outputPath)
        Dim targetDirectory As String = Path.GetDirectoryName(targetPath)
        If Not String.IsNullOrWhiteSpace(targetDirectory) AndAlso Not Directory.Exists(targetDirectory) Then
            Directory.CreateDirectory(targetDirectory)
        End If

        Dim tempPath As String = targetPath & ".tmp." & Guid.NewGuid().ToString("N")
        Try
            document.Save(tempPath)
            If File.Exists(targetPath) Then
                File.Replace(tempPath, targetPath, Nothing, True)
            Else
                File.Move(tempPath, targetPath)
            End If
        Finally
            ' The temp file remains only if the save or swap failed, and this removes it.
            If File.Exists(tempPath) Then File.Delete(tempPath)
        End Try
    End Sub
End Class
