Imports System.Diagnostics
Imports System.Globalization
Imports System.IO

''' <summary>
''' Describes one file that the manifest comparison reports as changed; BuildSummary reads FileName
''' to probe the package source.
''' </summary>
Public Class UpdateFileChange
    Public Property FileName As String
    Public Property ServerVersion As String
    Public Property LocalVersion As String
    Public Property Reason As String
End Class

''' <summary>
''' Describes one file that a package should leave behind, relative to the install root. A blank
''' FileVersion skips the version check for that file.
''' </summary>
Public Class PackageFileExpectation
    Public Property RelativePath As String
    Public Property Length As Long
    Public Property FileVersion As String
End Class

''' <summary>
''' The constructor starts Files as an empty list, which ValidatePackage rejects with the no-files
''' message.
''' </summary>
Public Class PackageInstallState
    Public Sub New()
        Files = New List(Of PackageFileExpectation)()
    End Sub

    Public Property PackageName As String
    Public Property ExtractionSucceeded As Boolean
    Public Property FailureMessage As String
    Public Property Files As List(Of PackageFileExpectation)
End Class

Public Class PackageValidationResult
    Public Property PackageName As String
    Public Property Succeeded As Boolean
    Public Property FailureMessage As String
End Class

''' <summary>
''' A stateless checker; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class PackageInstallVerifier
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stops at the first failed check, so FailureMessage names one problem. The checks run in
    ''' order: state, extraction, file list and install folder, then for each file its path,
    ''' existence, version and size. Succeeded is True only when every file passes.
    ''' </summary>
    Public Shared Function ValidatePackage(state As PackageInstallState, installRoot As String) As PackageValidationResult
        ' The name is captured before the null check, so even a missing-state failure carries a
        ' PackageName, empty in that case.
        Dim result As New PackageValidationResult() With {
            .PackageName = If(state Is Nothing, "", state.PackageName),
            .Succeeded = False
        }

        Try
            If state Is Nothing Then
                Return Fail(result, "Package state is missing.")
            End If

            If Not state.ExtractionSucceeded Then
                Return Fail(result, "Package extraction failed. " & state.FailureMessage)
            End If

            If state.Files Is Nothing OrElse state.Files.Count = 0 Then
                Return Fail(result, "Package contains no installable files.")
            End If

            If String.IsNullOrWhiteSpace(installRoot) OrElse Not Directory.Exists(installRoot) Then
                Return Fail(result, "Install folder is missing.")
            End If

            ' Trimming separators and then adding exactly one makes the prefix test exact: a root
            ' of "C:\App\" becomes "C:\App\", so "C:\AppData\x" does not count as inside it.
            Dim basePath As String = Path.GetFullPath(installRoot).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim basePathWithSeparator As String = basePath & Path.DirectorySeparatorChar

            For Each expected In state.Files
                If expected Is Nothing OrElse String.IsNullOrWhiteSpace(expected.RelativePath) Then
                    Return Fail(result, "Expected file path is empty.")
                End If

                ' GetFullPath resolves ".." segments before the prefix test, so "..\other\x.dll"
                ' resolves outside the root and fails. A rooted RelativePath replaces basePath in
                ' Combine and is caught the same way.
                Dim targetPath As String = Path.GetFullPath(Path.Combine(basePath, expected.RelativePath))
                If Not targetPath.StartsWith(basePathWithSeparator, StringComparison.OrdinalIgnoreCase) Then
                    Return Fail(result, "Expected file path escapes the install folder: " & expected.RelativePath)
                End If

                If Not File.Exists(targetPath) Then
                    Return Fail(result, "Missing installed file: " & expected.RelativePath)
                End If

                Dim info As New FileInfo(targetPath)
                Dim expectedVersion As String = (If(expected.FileVersion, "")).Trim()
                Dim installedVersion As String = SafeFileVersion(targetPath)

                ' A blank expected version skips straight to the size check.
                If Not String.IsNullOrWhiteSpace(expectedVersion) Then
                    If String.IsNullOrWhiteSpace(installedVersion) Then
                        Return Fail(result, "Installed file version is unavailable: " & expected.RelativePath)
                    End If

                    ' Only the sign is used here. A positive result fails, a negative result
                    ' accepts the file without comparing sizes, and zero falls through to the size
                    ' check.
                    Dim versionCompare As Integer = UpdateManifestComparer.CompareVersions(installedVersion, expectedVersion)
                    If versionCompare > 0 Then
                        Return Fail(result, "Installed file version is older than expected: " & expected.RelativePath & " installed=" & installedVersion & " expected=" & expectedVersion)
                    End If

                    If versionCompare < 0 Then
                        Continue For
                    End If
                End If

                ' With no expected version, or equal versions, the byte length must match exactly;
                ' an expected Length of 0 therefore requires an empty file.
                If info.Length <> expected.Length Then
                    Return Fail(result, "Installed file size mismatch: " & expected.RelativePath & " installed=" & info.Length.ToString(CultureInfo.InvariantCulture) & " expected=" & expected.Length.ToString(CultureInfo.InvariantCulture))
                End If
            Next

            result.Succeeded = True
            result.FailureMessage = ""
            Return result
        Catch ex As Exception
            Return Fail(result, "Package validation error: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes and returns the same result object so that callers can Return Fail(...) in one step;
    ''' a null message becomes empty.
    ''' </summary>
    Private Shared Function Fail(result As PackageValidationResult, message As String) As PackageValidationResult
        result.Succeeded = False
        result.FailureMessage = (If(message, "")).Trim()
        Return result
    End Function

    ''' <summary>
    ''' Unreadable files, and files without version resources, give an empty string. ValidatePackage
    ''' treats that as a failure only when a version was expected.
    ''' </summary>
    Private Shared Function SafeFileVersion(filePath As String) As String
        Try
            Return (If(FileVersionInfo.GetVersionInfo(filePath).FileVersion, "")).Trim()
        Catch
            Return ""
        End Try
    End Function
End Class
