' Checks and obtains product licenses from a remote JSON-over-HTTP endpoint, tied to a per-machine
' identifier. The constructor fixes the key file path in the user profile and reads the device id
' once, so every request reuses it. Validation and trial requests both build a JSON body, post it
' through InvokeLicenseApiAsync and turn the reply into a (success, message) tuple. The key file
' is shared state: validation deletes it on an "invalid_key" code, and a successful trial request
' overwrites it.
Imports System.IO
Imports System.Management
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

Public Class LicenseManager

    Private Const LICENSE_API As String = "https://license.example/license_api.php"
    Private Const PRODUCT_CODE As String = "UNZIP-WINDOWS"
    Private Const APP_VERSION As String = "26.04"
    Private Const PLATFORM As String = "windows"

    Private ReadOnly LICENSE_FILE As String
    ''' <summary>
    ''' A set environment variable overrides the built-in endpoint; If falls back only when the
    ''' variable is Nothing, so an empty value still overrides.
    ''' </summary>
    Private ReadOnly LICENSE_URL As String = If(Environment.GetEnvironmentVariable("UNZIP_LICENSE_API"), LICENSE_API)

    Public ReadOnly Property DeviceId As String

    Public Sub New()
        LICENSE_FILE = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".unzip_license")
        DeviceId = GetDeviceId()
    End Sub

    Private Function GetDeviceId() As String
        Try
            Dim searcher As New ManagementObjectSearcher("SELECT UUID FROM Win32_ComputerSystemProduct")
            ' Only the first returned row is used; no rows or any WMI failure yields the fixed
            ' unknown id.
            For Each obj As ManagementObject In searcher.Get()
                Dim uuid = obj("UUID").ToString()
                Return "WIN-" & uuid
            Next
            Return "WIN-UNKNOWN"
        Catch ex As Exception
            Return "WIN-UNKNOWN"
        End Try
    End Function

    Public Sub SaveLicenseKey(key As String)
        File.WriteAllText(LICENSE_FILE, key)
    End Sub

    Public Function LoadLicenseKey() As String
        If File.Exists(LICENSE_FILE) Then
            ' Trimmed so a trailing newline in the file is not sent as part of the key; a missing
            ' file gives an empty string.
            Return File.ReadAllText(LICENSE_FILE).Trim()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Network errors, the 15-second timeout and non-JSON bodies all become Nothing, which callers
    ''' report as an unreachable server. The HTTP status is not checked, so a JSON error body is
    ''' parsed like a normal reply.
    ''' </summary>
    Public Async Function InvokeLicenseApiAsync(jsonBody As String) As Task(Of JsonDocument)
        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(15)
                Dim content As New StringContent(jsonBody, Encoding.UTF8, "application/json")
                Dim response = Await client.PostAsync(LICENSE_URL, content)
                Dim responseBody = Await response.Content.ReadAsStringAsync()
                Return JsonDocument.Parse(responseBody)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Async Function TestLicenseAsync(key As String) As Task(Of (Boolean, String))
        Dim body = New Dictionary(Of String, Object) From {
            {"action", "validate"},
            {"product_code", PRODUCT_CODE},
            {"license_key", key},
            {"device_id", DeviceId},
            {"app_version", APP_VERSION},
            {"platform", PLATFORM}
        }
        Dim jsonBody = JsonSerializer.Serialize(body)
        Dim responseDoc = Await InvokeLicenseApiAsync(jsonBody)

        If responseDoc Is Nothing Then
            Return (False, "Impossibile contattare il server licenze.")
        End If

        Dim root = responseDoc.RootElement
        ' A missing "valid" property counts as false; GetBoolean throws if it is present but not a
        ' JSON boolean.
        Dim isValid As Boolean = If(root.TryGetProperty("valid", Nothing), root.GetProperty("valid").GetBoolean(), False)

        If isValid Then
            Return (True, "Licenza lifetime valida.")
        End If

        Dim code As String = If(root.TryGetProperty("code", Nothing), root.GetProperty("code").GetString(), "")
        Dim message As String = If(root.TryGetProperty("message", Nothing), root.GetProperty("message").GetString(), "Errore sconosciuto")

        ' Only "invalid_key" removes the stored key; suspended or revoked keys stay on disk, and
        ' unknown codes pass the server message through.
        Select Case code
            Case "invalid_key"
                If File.Exists(LICENSE_FILE) Then File.Delete(LICENSE_FILE)
                Return (False, "Chiave non valida.")
            Case "suspended", "revoked"
                Return (False, $"Licenza {code}. Contatta il supporto.")
            Case "activation_limit_reached"
                Return (False, "Limite dispositivi raggiunto.")
            Case Else
                Return (False, message)
        End Select
    End Function

    Public Async Function RequestActivationAsync(name As String, email As String) As Task(Of (Boolean, String))
        Dim body = New Dictionary(Of String, Object) From {
            {"action", "request_trial"},
            {"product_code", PRODUCT_CODE},
            {"device_id", DeviceId},
            {"app_version", APP_VERSION},
            {"platform", PLATFORM},
            {"customer_name", name},
            {"customer_email", email}
        }
        Dim jsonBody = JsonSerializer.Serialize(body)
        Dim responseDoc = Await InvokeLicenseApiAsync(jsonBody)

        If responseDoc Is Nothing Then
            Return (False, "Server licenze non raggiungibile.")
        End If

        Dim root = responseDoc.RootElement
        Dim isValid As Boolean = If(root.TryGetProperty("valid", Nothing), root.GetProperty("valid").GetBoolean(), False)
        Dim code As String = If(root.TryGetProperty("code", Nothing), root.GetProperty("code").GetString(), "")
        Dim hasKey As Boolean = root.TryGetProperty("issued_license_key", Nothing)
        Dim issuedKey As String = If(hasKey, root.GetProperty("issued_license_key").GetString(), "")

        ' Success needs a non-empty issued key plus either valid true or code "trial_active". For
        ' example, valid false with code "trial_active" and a key present saves that key and
        ' reports success.
        If (isValid OrElse code = "trial_active") AndAlso Not String.IsNullOrEmpty(issuedKey) Then
            SaveLicenseKey(issuedKey)
            Return (True, "Attivato con successo! Licenza lifetime.")
        End If

        Dim message As String = If(root.TryGetProperty("message", Nothing), root.GetProperty("message").GetString(), "Errore sconosciuto")
        Return (False, $"Attivazione fallita: {message}")
    End Function

End Class
