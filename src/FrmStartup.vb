' Runs a startup form that checks prerequisites and records the user's choices in a StartupResult.
' On load it checks for .NET Framework 4.7.2 (downloading and silently installing it when absent),
' looks for a marker file and fetches a per-product list, then enables Next from
' Result.allRequiredStatus. Choosing a folder or pressing Repair downloads updater.xml, turns its
' version child elements into file names and lists the ones missing from the folder, with download
' URLs built from the selected product's base. A valid bypass password sets Result.Bypass and
' enables Next whatever the checks found. All network calls run synchronously on the UI thread, so
' SetStatus pumps messages to keep the status label repainting.
Imports System.IO
Imports System.Net
Imports System.Xml
Partial Class FrmStartup
    ''' <summary>
    ''' Holds the outcome of the form and stays on it as the public Result field, so its values can
    ''' still be read after Close.
    ''' </summary>
    Public Class StartupResult
        Public Property Bypass As Boolean = False
        ''' <summary>
        ''' Starts as the application's own directory and is replaced only by ApplyInstallPath once
        ''' a folder has been validated.
        ''' </summary>
        Public Property InstallPath As String = My.Application.Info.DirectoryPath
        Public Property ProductId As Integer = 1
        ''' <summary>
        ''' Stays False unless Next is clicked, which tells a closed form that was simply dismissed
        ''' apart from one the user accepted.
        ''' </summary>
        Public Property nextStep As Boolean = False
        Public Property allRequiredStatus As Boolean = False

    End Class
    Public Result As StartupResult
    ''' <summary>
    ''' WebClient subclass that puts a per-request timeout, in milliseconds, on every WebRequest it
    ''' creates; the default of 6000 is six seconds.
    ''' </summary>
    Private Class WebClientEx
        Inherits WebClient
        Public Property RequestTimeout As Integer = 6000
        Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
            Dim req = MyBase.GetWebRequest(address)
            If req IsNot Nothing Then req.Timeout = RequestTimeout
            Return req
        End Function
    End Class
    ''' <summary>
    ''' Errors are swallowed so a status update can never break a check. DoEvents lets the label
    ''' repaint between the blocking steps of Load.
    ''' </summary>
    Private Sub SetStatus(msg As String)
        Try
            lblStatus.Text = msg
            Application.DoEvents()
        Catch
        End Try
    End Sub
    Private Sub FrmStartup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnsureProductCombo()
        btnNext.Enabled = False
        Dim dotNetHelper As New helper_Dotnet()
        Text = "Startup Checks"
        Result = New StartupResult()
        dotNetHelper.LoadDotNetRequirementRow(DataGridViewRequrments, Result.allRequiredStatus)
        TextBoxFilePath.Text = Result.InstallPath
        If ComboBoxSoftwareSelection.Items.Count = 0 Then ComboBoxSoftwareSelection.Items.AddRange(New Object() {"PMS", "TMS", "LHMS"})
        ComboBoxSoftwareSelection.SelectedIndex = 0
        txtPasswordBypass.UseSystemPasswordChar = True
        lblPrompt.Text = "Bypass (optional):"
        CheckDotNet472Silently()
        CheckRecommendedFileSilently(Result.InstallPath)
        LoadSoftwareRequrmentListFromWeb()
        SetStatus("All checks completed.")
        ' The final enabled state of Next is decided here and overrides whatever
        ' CheckDotNet472Silently set earlier.
        If Result.allRequiredStatus Then
            btnNext.Enabled = True
        Else
            btnNext.Enabled = False
            SetStatus("Some requirements are missing. Please resolve them before proceeding.")
        End If
    End Sub
    Private Sub EnsureProductCombo()
        Try
            ComboBoxSoftwareSelection.Items.Clear()
            ComboBoxSoftwareSelection.Items.AddRange(New Object() {"PMS", "TMS", "LHMS"})
            ComboBoxSoftwareSelection.SelectedIndex = 0
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' An error during detection counts as "not present" and leads to an install attempt. A failed
    ''' download or install leaves installed False. Any other error is reported and leaves Next
    ''' enabled until Load resets it.
    ''' </summary>
    Private Sub CheckDotNet472Silently()
        Dim ver As String = "4.7.2"
        Try
            SetStatus($"Checking .NET Framework {ver} …")
            Dim present As Boolean = False
            Try
                present = IsDotNetVersionInstalled(ver)
            Catch
            End Try
            If present Then
                btnNext.Enabled = True
                SetStatus("System requirements OK.")
            Else
                SetStatus($".NET Framework {ver} not detected. Attempting silent install …")
                Dim installed As Boolean = False
                Try
                    installed = TryInstallRequirementsOnline()
                Catch
                End Try
                If installed Then
                    btnNext.Enabled = True
                    SetStatus($".NET Framework {ver} available.")
                Else
                    btnNext.Enabled = False
                    SetStatus($"Missing .NET Framework {ver}. Please install later.")
                End If
            End If
        Catch ex As Exception
            SetStatus($"System check error: {ex.Message}")
            btnNext.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Delegates to a new helper instance's 4.7.2 check.
    ''' </summary>
    Private Function IsDotNetVersionInstalled(ver As String) As Boolean
        Return New helper_Dotnet().IsDotNet472Installed()
    End Function
    ''' <summary>
    ''' Downloads the .NET Framework installer from the selected product's base URL beside the
    ''' program, then installs it silently. True when the framework is present afterwards.
    ''' </summary>
    Private Function TryInstallRequirementsOnline() As Boolean
        Dim installerName As String = "NDP472-KB4054530-x86-x64-AllOS-ENU.exe"
        Dim installerPath As String = Path.Combine(Application.StartupPath, installerName)
        Using cli As New WebClientEx() With {.RequestTimeout = 600000}
            cli.DownloadFile(GetBaseUrlForProduct(TryCast(ComboBoxSoftwareSelection.SelectedItem, String)) & installerName, installerPath)
        End Using
        Return New helper_Dotnet().TryInstallDotNet472Silently(installerPath)
    End Function
    ''' <summary>
    ''' Informational only: the result goes to the status label and does not change
    ''' allRequiredStatus or the Next button.
    ''' </summary>
    Private Sub CheckRecommendedFileSilently(installPath As String)
        Try
            Dim fp = Path.Combine(installPath, "RecommendedFile.dat")
            If File.Exists(fp) Then
                SetStatus("Required file found.")
            Else
                SetStatus("Required file not found in current path (info only).")
            End If
        Catch ex As Exception
            SetStatus($"Path check error: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Matching trims and ignores case, so " tms " picks the TMS folder. Blank or unrecognised
    ''' names fall back to the PMS base. Each result ends in "/" so a file name can be appended
    ''' directly.
    ''' </summary>
    Private Function GetBaseUrlForProduct(selectedProduct As String) As String
        If String.IsNullOrWhiteSpace(selectedProduct) Then selectedProduct = "PMS"
        Select Case selectedProduct.Trim().ToUpperInvariant()
            Case "PMS"
                Return "http://telsavia.example/fl/dfile/download/PMSW/"
            Case "TMS"
                Return "http://telsavia.example/fl/dfile/download/TMS/"
            Case "LHMS"
                Return "http://telsavia.example/fl/dfile/download/LHMS/"
            Case Else
                Return "http://telsavia.example/fl/dfile/download/PMSW/"
        End Select
    End Function
    Private Sub LoadSoftwareRequrmentListFromWeb()
        Try
            Try
                ' Lets the operating system choose the TLS version. If the assignment throws, the
                ' error is ignored and the download still runs.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault
            Catch
            End Try
            Dim selectedProduct = TryCast(ComboBoxSoftwareSelection.SelectedItem, String)
            If String.IsNullOrWhiteSpace(selectedProduct) Then selectedProduct = "PMS"
            Dim baseUrl As String = GetBaseUrlForProduct(selectedProduct)
            Dim jsonUrl As String = baseUrl & "softwarelist.json"
            Using cli As New WebClientEx() With {.RequestTimeout = 6000, .Encoding = System.Text.Encoding.UTF8}
                ' The success message below is reached only if this download finishes within six
                ' seconds; any failure goes to the catch instead.
                cli.DownloadString(jsonUrl)
            End Using
            SetStatus($"Software list loaded for {selectedProduct}.")
        Catch ex As Exception
            SetStatus($"Could not load software list: {ex.Message}")
        End Try
    End Sub
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        SetStatus("Ready. You can proceed when you're ready.")
        ' ProductId is set to 1 whatever product is selected in the combo.
        Result.ProductId = 1
        Result.nextStep = True
        Me.Close()
    End Sub
#Region "Folder change + refresh on-demand"
    ''' <summary>
    ''' Enter applies the typed path and suppresses the key. An empty box reaches ApplyInstallPath,
    ''' which shows the invalid-path warning.
    ''' </summary>
    Private Sub TextBoxFilePath_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxFilePath.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Dim newText As String = If(TextBoxFilePath.Text, String.Empty).Trim()
            ApplyInstallPath(newText)
        End If
    End Sub
    ''' <summary>
    ''' A blank box is skipped here, so leaving it empty raises no warning. A path already confirmed
    ''' with Enter is applied again when focus leaves.
    ''' </summary>
    Private Sub TextBoxFilePath_Leave(sender As Object, e As EventArgs) Handles TextBoxFilePath.Leave
        Dim newText As String = If(TextBoxFilePath.Text, String.Empty).Trim()
        If newText.Length > 0 Then ApplyInstallPath(newText)
    End Sub
#End Region
#Region "Password validation on focus lost"
    ''' <summary>
    ''' Any non-empty URL from the check counts as a valid password. A wrong one clears the box and
    ''' puts focus back on it, so the user stays there until the password is correct or removed.
    ''' </summary>
    Private Sub txtPasswordBypass_LostFocus(sender As Object, e As EventArgs) Handles txtPasswordBypass.LostFocus
        If txtPasswordBypass.Text.Length = 0 Then Exit Sub
        Dim serverUrl As String = GetServerUrlIfPasswordValid(txtPasswordBypass.Text)
        If String.IsNullOrEmpty(serverUrl) Then
            MsgBox("Incorrect password.", MsgBoxStyle.Information)
            txtPasswordBypass.Text = String.Empty
            txtPasswordBypass.Focus()
        Else
            Result.Bypass = True
            btnNext.Enabled = True
        End If
    End Sub
    Private Sub txtPasswordBypass_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPasswordBypass.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Moving focus away is what raises LostFocus, so Enter triggers the password check
            ' above.
            Me.SelectNextControl(txtPasswordBypass, True, True, True, True)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Only the first version element anywhere in the document is used, and each direct child
    ''' element's tag name (not its text) becomes a file name. For example, a version element with
    ''' children a.dll and b.exe yields ["a.dll", "b.exe"]. Malformed XML throws, and
    ''' RebuildMissingList catches it.
    ''' </summary>
    Private Function ParseUpdaterXmlToFilenames(xmlContent As String) As List(Of String)
        Dim files As New List(Of String)()
        Dim doc As New XmlDocument()
        ' With no resolver, DTDs and external entities referenced by the downloaded XML are not
        ' fetched.
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlContent)
        Dim versionNode As XmlNode = doc.SelectSingleNode("//version")
        If versionNode Is Nothing Then Return files
        For Each n As XmlNode In versionNode.ChildNodes
            If n.NodeType = XmlNodeType.Element Then
                Dim fn As String = n.Name.Trim()
                If Not String.IsNullOrEmpty(fn) Then
                    files.Add(fn)
                End If
            End If
        Next
        Return files
    End Function
    Private Function GetInstallFolder() As String
        Dim p As String = Nothing
        Try
            ' The null-conditional covers calls made before Load has created Result. A blank path
            ' then falls back to the startup folder.
            p = Result?.InstallPath
        Catch
        End Try
        If String.IsNullOrWhiteSpace(p) Then
            p = Application.StartupPath
        End If
        Return p
    End Function
    ''' <summary>
    ''' Each DataPropertyName matches a property of the anonymous rows built in RebuildMissingList,
    ''' so binding the list fills exactly these three columns. AutoGenerateColumns False keeps extra
    ''' columns from appearing.
    ''' </summary>
    Private Sub ResetGridForMissing()
        With DataGridViewRequrments
            .DataSource = Nothing
            .Columns.Clear()
            .Rows.Clear()
            .AutoGenerateColumns = False
            .RowHeadersVisible = False
            .AllowUserToAddRows = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
        End With
        Dim colFile As New DataGridViewTextBoxColumn() With {.Name = "colFile", .HeaderText = "File", .DataPropertyName = "File", .Width = 100}
        Dim colPath As New DataGridViewTextBoxColumn() With {.Name = "colExpectedPath", .HeaderText = "Expected Path", .DataPropertyName = "ExpectedPath", .Width = 420}
        Dim colUrl As New DataGridViewTextBoxColumn() With {.Name = "colDownloadUrl", .HeaderText = "Download URL", .DataPropertyName = "DownloadUrl", .Width = 360}
        DataGridViewRequrments.Columns.AddRange(New DataGridViewColumn() {colFile, colPath, colUrl})
    End Sub
    Private Sub btnRepair_Click(sender As Object, e As EventArgs) Handles btnRepair.Click
        RebuildMissingList()
    End Sub
    Private Sub btnChangePath_Click(sender As Object, e As EventArgs) Handles btnChangePath.Click
        Using fbd As New FolderBrowserDialog()
            fbd.Description = "Select the application install folder"
            fbd.ShowNewFolderButton = False
            Dim current = GetInstallFolder()
            If Directory.Exists(current) Then fbd.SelectedPath = current
            If fbd.ShowDialog(Me) = DialogResult.OK Then
                ApplyInstallPath(fbd.SelectedPath)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each validation failure warns and returns before anything changes, so Result.InstallPath
    ''' only ever holds an existing folder. GetFullPath resolves relative input against the
    ''' process's current directory.
    ''' </summary>
    Private Sub ApplyInstallPath(candidatePath As String)
        Try
            If String.IsNullOrWhiteSpace(candidatePath) Then
                MessageBox.Show("Please select a valid folder.", "Invalid Path", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim full As String
            Try
                full = Path.GetFullPath(candidatePath.Trim())
            Catch
                MessageBox.Show("The folder path format is invalid.", "Invalid Path", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
            If Not Directory.Exists(full) Then
                MessageBox.Show("The selected folder does not exist.", "Invalid Path", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Result.InstallPath = full
            TextBoxFilePath.Text = full
            SetStatus("Path updated. Rechecking contents…")
            CheckRecommendedFileSilently(full)
            RebuildMissingList()
        Catch ex As Exception
            SetStatus("Path apply error: " & ex.Message)
        End Try
    End Sub
    Private Sub RebuildMissingList()
        ' The file list always comes from this single address, while the download URLs use the
        ' selected product's base.
        Dim updaterUrl As String = "http://telsavia.example/fl/dfile/updater.xml"
        Try
            Dim xmlContent As String
            Using cli As New WebClient()
                xmlContent = cli.DownloadString(updaterUrl)
            End Using
            Dim fileNames As List(Of String) = ParseUpdaterXmlToFilenames(xmlContent)
            Dim product As String = TryCast(ComboBoxSoftwareSelection.SelectedItem, String)
            If String.IsNullOrWhiteSpace(product) Then product = "PMS"
            Dim baseUrl As String = GetBaseUrlForProduct(product)
            Dim installFolder As String = GetInstallFolder()
            ' The query is lazy: File.Exists runs only when ToList materialises it. For example,
            ' folder C:\App with names a.dll and b.exe, where only a.dll exists, gives one row:
            ' b.exe, C:\App\b.exe, base & "b.exe".
            Dim combined = fileNames.Select(Function(fn) New With {
                .File = fn,
                .ExpectedPath = Path.Combine(installFolder, fn),
                .DownloadUrl = baseUrl & fn
            })
            Dim missing = combined.Where(Function(x) Not File.Exists(x.ExpectedPath)).ToList()
            DataGridViewRequrments.AutoGenerateColumns = True
            ' The grid is unbound before ResetGridForMissing clears its columns and rows.
            ' Rebinding happens only after the new columns exist.
            DataGridViewRequrments.DataSource = Nothing
            ResetGridForMissing()
            DataGridViewRequrments.DataSource = missing
            Dim allOk As Boolean = (missing.Count = 0)
            ' This overwrites the status computed on load, so a folder with no missing files
            ' enables Next even if earlier checks failed.
            Result.allRequiredStatus = allOk
            If allOk Then
                btnNext.Enabled = True
                SetStatus("All required files are present for the selected folder.")
            Else
                btnNext.Enabled = False
                SetStatus($"Missing files in this folder: {missing.Count}.")
            End If
        Catch ex As Exception
            ' On any failure (download, XML or file check), the grid, status and Next button keep
            ' their previous state.
            MessageBox.Show("Failed to process updater.xml: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
