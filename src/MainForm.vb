' Runs a license gate when the form loads, then lets the user pick a folder, scans it for ZIP
' archives and hands extraction to the engine while the form shows progress. The constructor
' subscribes to the engine's ProgressChanged and ExtractionCompleted events, and both handlers
' marshal themselves onto the UI thread. StartExtractionAsync disables the buttons and shows the
' progress controls. ResetUI restores them, either right after a scan that finds nothing or after
' the completion summary is dismissed. On load, a stored key is tested. If there is no usable key,
' the activation dialog must return OK or the application exits.
Partial Public Class MainForm

    Private licenseManager As LicenseManager
    Private extractionEngine As ExtractionEngine
    Private startTime As DateTime

    Public Sub New()
        InitializeComponent()
        licenseManager = New LicenseManager()
        extractionEngine = New ExtractionEngine()
        ' These handlers can be raised from a non-UI thread, which is why each handler checks
        ' InvokeRequired before touching controls.
        AddHandler extractionEngine.ProgressChanged, AddressOf OnProgressChanged
        AddHandler extractionEngine.ExtractionCompleted, AddressOf OnExtractionCompleted
    End Sub

    Private Sub OnProgressChanged(current As Integer, total As Integer, fileName As String, startTime As DateTime)
        ' Invoke re-enters this same method on the UI thread, and the Return stops the original
        ' call from also updating controls off-thread.
        If InvokeRequired Then
            Invoke(Sub() OnProgressChanged(current, total, fileName, startTime))
            Return
        End If

        ' Value must stay within 0..Maximum, and StartExtractionAsync sets Maximum to the archive
        ' count before extraction begins.
        progressBar.Value = current
        Dim elapsed = CInt((DateTime.Now - startTime).TotalSeconds)
        ' Extrapolates the average time per archive. For example, 20 s elapsed after 4 of 10
        ' archives gives 20*6/4 = 30 s remaining. When current is 0 the ETA is 0, which avoids
        ' dividing by zero.
        Dim etaSeconds = If(current > 0, CInt(elapsed * (total - current) / current), 0)
        ' With 4 of 10 archives done, this gives 400/10 = 40.
        Dim percent = CInt(current * 100 / total)

        lblProgress.Text = $"{percent}% ({current}/{total}) {fileName} | {ExtractionEngine.FormatDuration(elapsed)} | ETA {ExtractionEngine.FormatDuration(etaSeconds)}"
    End Sub

    Private Sub OnExtractionCompleted(okCount As Integer, errCount As Integer, totalFiles As Integer, freedSpace As Long, elapsedSeconds As Integer)
        If InvokeRequired Then
            Invoke(Sub() OnExtractionCompleted(okCount, errCount, totalFiles, freedSpace, elapsedSeconds))
            Return
        End If

        Dim summary As New System.Text.StringBuilder()
        summary.AppendLine("============== RIEPILOGO ==============")
        summary.AppendLine()
        summary.AppendLine($"Estratti:         {okCount}")
        summary.AppendLine($"Errori:           {errCount}")
        summary.AppendLine($"Tot. Archivi:     {totalFiles}")
        summary.AppendLine($"Spazio liberato:  {ExtractionEngine.FormatFileSize(freedSpace)}")
        summary.AppendLine($"Tempo:            {ExtractionEngine.FormatDuration(elapsedSeconds)}")
        summary.AppendLine()
        summary.AppendLine("========================================")

        MessageBox.Show(summary.ToString(), "Estrazione Completata", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Re-enables the buttons that StartExtractionAsync disabled and hides the progress
        ' controls for the next run.
        ResetUI()
    End Sub

    Private Sub ResetUI()
        progressBar.Visible = False
        lblProgress.Visible = False
        lblStats.Visible = False
        progressBar.Value = 0
        btnSelectFolder.Enabled = True
        btnInfo.Enabled = True
        btnExit.Enabled = True
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        Dim info As New System.Text.StringBuilder()
        info.AppendLine("Welrerel ROM Extractor v26.04")
        info.AppendLine()
        info.AppendLine("Copyright (c) 2026 Welrerel Software Solution")
        info.AppendLine("Licenza MIT - Piattaforma: Windows")
        info.AppendLine()
        info.AppendLine($"Device ID: {licenseManager.DeviceId}")

        MessageBox.Show(info.ToString(), "Informazioni", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Async Sub is needed because event handlers must be Subs, and Load returns before the license
    ''' check finishes.
    ''' </summary>
    Private Async Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Await CheckLicenseAsync()
    End Sub

    Private Async Function CheckLicenseAsync() As Task
        Dim existingKey = licenseManager.LoadLicenseKey()

        If Not String.IsNullOrEmpty(existingKey) Then
            Dim result = Await licenseManager.TestLicenseAsync(existingKey)
            ' Item1 is the pass flag and Item2 is the message shown on failure.
            If Not result.Item1 Then
                ' The key is read again after the failed test. The app exits with the error only
                ' if a key is still stored. If none is stored, control falls through to
                ' activation.
                existingKey = licenseManager.LoadLicenseKey()
                If Not String.IsNullOrEmpty(existingKey) Then
                    MessageBox.Show(result.Item2, "Errore Licenza", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Application.Exit()
                    Return
                End If
            End If
        End If

        ' Reached when no key was stored at startup, or when a failed test left no stored key.
        If String.IsNullOrEmpty(existingKey) Then
            Dim activationForm As New ActivationForm(licenseManager)
            ' Any dialog result other than OK closes the application.
            If activationForm.ShowDialog() <> DialogResult.OK Then
                Application.Exit()
            End If
        End If
    End Function

    Private Async Sub btnSelectFolder_Click(sender As Object, e As EventArgs) Handles btnSelectFolder.Click
        Using folderDialog As New FolderBrowserDialog()
            folderDialog.Description = "Seleziona la cartella con gli archivi ZIP"
            folderDialog.ShowNewFolderButton = False

            If folderDialog.ShowDialog() = DialogResult.OK Then
                txtSelectedFolder.Text = folderDialog.SelectedPath
                Await StartExtractionAsync(folderDialog.SelectedPath)
            End If
        End Using
    End Sub

    Private Async Function StartExtractionAsync(directory As String) As Task
        ' Locks out new runs and exit until ResetUI runs at completion or after an empty scan.
        btnSelectFolder.Enabled = False
        btnInfo.Enabled = False
        btnExit.Enabled = False
        progressBar.Visible = True
        lblProgress.Visible = True
        lblStats.Visible = True

        lblProgress.Text = "Scansione archivi in corso..."
        Dim scanResults = Await extractionEngine.ScanZipsAsync(directory)

        ' Item1 is the archive count and Item2 is the total compressed size in bytes.
        Dim totalFiles = scanResults.Item1
        Dim totalSize = scanResults.Item2

        ' An empty scan never reaches the engine's extraction, so the UI is reset here instead.
        If totalFiles = 0 Then
            MessageBox.Show("Nessun file ZIP trovato nella cartella selezionata.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ResetUI()
            Return
        End If

        lblStats.Text = $"Archivi trovati: {totalFiles} | Dimensione compressa: {ExtractionEngine.FormatFileSize(totalSize)}"
        progressBar.Maximum = totalFiles
        progressBar.Value = 0
        startTime = DateTime.Now

        ' Completion and the summary arrive through the ExtractionCompleted event rather than at
        ' this await.
        Await extractionEngine.StartExtractionAsync(directory)
    End Function
End Class
