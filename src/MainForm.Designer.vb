Partial Public Class MainForm
    Inherits Form

    Private WithEvents btnSelectFolder As Button
    Private WithEvents btnInfo As Button
    Private WithEvents btnExit As Button
    Private txtSelectedFolder As TextBox
    Private progressBar As ProgressBar
    Private lblProgress As Label
    Private lblStats As Label

    Private Sub InitializeComponent()
        ' === Form ===
        Text = "Welrerel ROM Extractor"
        ClientSize = New Size(684, 391)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen

        ' === Label titolo ===
        Dim lblTitle As New Label()
        lblTitle.Text = "Welrerel ROM Extractor v26.04"
        lblTitle.Font = New Font("Segoe UI", 16, FontStyle.Bold)
        lblTitle.ForeColor = Color.DarkCyan
        lblTitle.TextAlign = ContentAlignment.TopCenter
        lblTitle.Dock = DockStyle.Top
        lblTitle.Padding = New Padding(0, 10, 0, 0)
        lblTitle.Height = 50
        Controls.Add(lblTitle)

        ' === Label sottotitolo ===
        Dim lblSubtitle As New Label()
        lblSubtitle.Text = "Decompressione collezioni ROM / retrocomputing"
        lblSubtitle.ForeColor = Color.Gray
        lblSubtitle.TextAlign = ContentAlignment.TopCenter
        lblSubtitle.Location = New Point(0, 50)
        lblSubtitle.Size = New Size(684, 20)
        Controls.Add(lblSubtitle)

        ' === Label cartella ===
        Dim lblFolder As New Label()
        lblFolder.Text = "Cartella selezionata:"
        lblFolder.Location = New Point(30, 100)
        lblFolder.AutoSize = True
        Controls.Add(lblFolder)

        ' === TextBox cartella ===
        txtSelectedFolder = New TextBox()
        txtSelectedFolder.ReadOnly = True
        txtSelectedFolder.Location = New Point(30, 120)
        txtSelectedFolder.Size = New Size(624, 23)
        Controls.Add(txtSelectedFolder)

        ' === Pulsante Seleziona Cartella ===
        btnSelectFolder = New Button()
        btnSelectFolder.Text = "Seleziona cartella e decomprimi tutti i file ZIP"
        btnSelectFolder.Font = New Font("Segoe UI", 10)
        btnSelectFolder.Location = New Point(30, 160)
        btnSelectFolder.Size = New Size(624, 45)
        Controls.Add(btnSelectFolder)

        ' === Pulsante Info ===
        btnInfo = New Button()
        btnInfo.Text = "Mostra info sul software"
        btnInfo.Location = New Point(30, 220)
        btnInfo.Size = New Size(624, 35)
        Controls.Add(btnInfo)

        ' === Pulsante Esci ===
        btnExit = New Button()
        btnExit.Text = "Esci"
        btnExit.Location = New Point(30, 270)
        btnExit.Size = New Size(624, 35)
        Controls.Add(btnExit)

        ' === Panel progresso ===
        Dim panelProgress As New Panel()
        panelProgress.Dock = DockStyle.Bottom
        panelProgress.Height = 71

        progressBar = New ProgressBar()
        progressBar.Dock = DockStyle.Top
        progressBar.Height = 23
        progressBar.Visible = False
        panelProgress.Controls.Add(progressBar)

        lblProgress = New Label()
        lblProgress.Text = "In attesa..."
        lblProgress.Location = New Point(10, 26)
        lblProgress.Size = New Size(664, 22)
        lblProgress.Visible = False
        panelProgress.Controls.Add(lblProgress)

        lblStats = New Label()
        lblStats.Text = "Archivi: 0 | Dimensione: 0 B"
        lblStats.Location = New Point(10, 51)
        lblStats.Size = New Size(664, 20)
        lblStats.Visible = False
        panelProgress.Controls.Add(lblStats)

        Controls.Add(panelProgress)
    End Sub
End Class
