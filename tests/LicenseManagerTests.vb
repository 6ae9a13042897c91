Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs with HOME on a temporary folder (dotnet test -e HOME=...), where the key file lives.
''' </summary>
Public Class LicenseManagerTests
    Implements IDisposable

    Private server As Process

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only tests that started a server process have one to kill; the unreachable-server test
        ' starts none.
        If server IsNot Nothing Then server.Kill()
    End Sub

    Private Shared Function FreeLoopbackUrl() As String
        ' Port 0 lets the system pick a free loopback port; stopping the probe releases it for the
        ' server process to bind.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return $"http://127.0.0.1:{port}/"
    End Function

    ''' <summary>Points a new LicenseManager at the URL, starting the stand-in there when asked.</summary>
    Private Function ManagerAt(url As String, startServer As Boolean) As LicenseManager
        If startServer Then
            Dim stub = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServerStub.exe")
            server = Process.Start(New ProcessStartInfo("mono", $"""{stub}"" {url}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading the first output line waits for the stub's listening message, which it
            ' prints after its listener starts, so requests are not sent before it can accept
            ' them.
            server.StandardOutput.ReadLine()
        End If
        ' The variable is set before the manager is constructed, pointing it at this test's port.
        Environment.SetEnvironmentVariable("UNZIP_LICENSE_API", url)
        Return New LicenseManager()
    End Function

    <Fact>
    Public Async Function StoredKeyIsRefusedAndDeleted() As Task
        Dim manager = ManagerAt(FreeLoopbackUrl(), True)
        manager.SaveLicenseKey("any key")
        ' The stub answers every validate call with invalid_key; the test expects that refusal to
        ' also remove the saved key.
        Assert.Equal((False, "Chiave non valida."), Await manager.TestLicenseAsync(manager.LoadLicenseKey()))
        Assert.Equal("", manager.LoadLicenseKey())
    End Function

    <Fact>
    Public Async Function TrialRequestIsRefused() As Task
        Dim manager = ManagerAt(FreeLoopbackUrl(), True)
        Assert.Equal((False, "Attivazione fallita: Nessuna licenza disponibile."), Await manager.RequestActivationAsync("Mario Rossi", "mario@example.org"))
        Assert.Equal("", manager.LoadLicenseKey())
    End Function

    <Fact>
    Public Async Function UnreachableServerIsReported() As Task
        ' No server is started, so nothing listens on the port and each call fails to connect; the
        ' two methods report this with different messages.
        Dim manager = ManagerAt(FreeLoopbackUrl(), False)
        Assert.Equal((False, "Impossibile contattare il server licenze."), Await manager.TestLicenseAsync("any key"))
        Assert.Equal((False, "Server licenze non raggiungibile."), Await manager.RequestActivationAsync("Mario Rossi", "mario@example.org"))
    End Function
End Class
