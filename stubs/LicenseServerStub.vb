' Stand-in for the licence server, which cannot be had here: it issues no key and always refuses.
' Start: mono LicenseServerStub.exe http://127.0.0.1:PORT/ and point UNZIP_LICENSE_API at that URL.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.Json

Module LicenseServerStub

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("Listening on " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim action As String = ""
            Try
                Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8), body As JsonDocument = JsonDocument.Parse(reader.ReadToEnd())
                    Dim value As JsonElement
                    If body.RootElement.TryGetProperty("action", value) Then action = value.GetString()
                End Using
            Catch ex As JsonException
            End Try
            Dim reply As Byte() = Encoding.UTF8.GetBytes(JsonSerializer.Serialize(Refusal(action)))
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(reply, 0, reply.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Every reply says "valid": false. No key was ever issued here, so every key is unknown.
    ''' </summary>
    Private Function Refusal(ByVal action As String) As Dictionary(Of String, Object)
        Select Case action
            Case "validate"
                Return New Dictionary(Of String, Object) From {{"valid", False}, {"code", "invalid_key"}, {"message", "Chiave sconosciuta."}}
            Case "request_trial"
                Return New Dictionary(Of String, Object) From {{"valid", False}, {"code", "activation_refused"}, {"message", "Nessuna licenza disponibile."}}
            Case Else
                Return New Dictionary(Of String, Object) From {{"valid", False}, {"message", "Azione sconosciuta."}}
        End Select
    End Function

End Module
