''' <summary>
''' Dialog that collects a name and email, passes them to the injected license manager for online
''' activation, and reports the outcome through DialogResult: OK on success, Cancel when the user
''' cancels.
''' </summary>
Public Class ActivationForm

    Private licenseManager As LicenseManager

    Public Sub New(ByVal manager As LicenseManager)
        InitializeComponent()
        Me.licenseManager = manager
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Async Sub btnActivate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActivate.Click
        If String.IsNullOrWhiteSpace(txtName.Text) OrElse String.IsNullOrWhiteSpace(txtEmail.Text) Then
            MessageBox.Show("Nome e email sono obbligatori.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Both buttons are disabled while the request is pending, so the dialog can't be closed or
        ' activation resubmitted mid-request; the failure branch re-enables them.
        btnActivate.Enabled = False
        btnCancel.Enabled = False
        lblStatus.Text = "Attivazione in corso..."

        ' The awaited call returns a tuple: Item1 is the success flag, and Item2 is the message
        ' shown to the user in either branch.
        Dim result = Await licenseManager.RequestActivationAsync(txtName.Text.Trim(), txtEmail.Text.Trim())

        If result.Item1 Then
            MessageBox.Show(result.Item2, "Successo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(result.Item2, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnActivate.Enabled = True
            btnCancel.Enabled = True
            lblStatus.Text = "Serve una connessione internet."
        End If
    End Sub

End Class
