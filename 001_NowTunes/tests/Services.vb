Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The servers the program publishes to: Debian's pyftpdlib on 127.0.0.1:21 (the port the program
''' uses) with the user nowtunes/secret and the folder /pub, and the web services replacement of
''' stubs/webservices as the HTTP proxy, with the catalogue and accounts of data/web.
''' </summary>
Public NotInheritable Class Services
    Implements IDisposable

    ''' <summary>
    ''' Each instance makes its own temporary folder, named with a new GUID, so runs never share
    ''' uploaded files; Dispose deletes it recursively.
    ''' </summary>
    Public ReadOnly FtpRoot As String = Path.Combine(Path.GetTempPath(), "nowtunes-ftp-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly WebData As String = Path.Combine(Path.GetTempPath(), "nowtunes-web-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Climbs five folders up from the test binary's folder to reach stubs, so it depends on how
    ''' deep the build output sits.
    ''' </summary>
    Public Shared ReadOnly Stubs As String = Path.GetFullPath(GetAppPath() & "../../../../../stubs/")
    Private ftp, web As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(FtpRoot, "pub"))
        Directory.CreateDirectory(Path.Combine(WebData, "images"))
        For Each file As String In Directory.GetFiles(GetAppPath() & "data/web", "*", SearchOption.AllDirectories)
            ' Each copy keeps its relative path by cutting off the source prefix, so
            ' data/web/images/a.png lands at WebData/images/a.png; a target subfolder must already
            ' exist, which is why images is created above.
            IO.File.Copy(file, WebData & file.Substring((GetAppPath() & "data/web").Length))
        Next
        ' The FTP server needs no free port, because it is fixed at 21.
        StartFtp()
        Dim port As Integer = FreePort()
        web = Run("""" & Stubs & "webservices/webservices.py"" " & port & " """ & WebData & """", port)
        ' Every request that goes through WebRequest's default proxy now reaches the stub instead
        ' of a real host.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
    End Sub

    ''' <summary>A loopback port that nothing listens on.</summary>
    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system choose an unused port; the listener stops before the number is
        ' returned, so the caller's server can bind it.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Shared Function Run(ByVal arguments As String, ByVal port As Integer) As Process
        ' Standard error is redirected and read asynchronously, so a full pipe cannot stall the
        ' server.
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", arguments) With {.UseShellExecute = False, .RedirectStandardError = True})
        server.BeginErrorReadLine()
        ' Polls up to 100 times, 100 ms apart (about ten seconds), until a connection succeeds;
        ' the first success returns the process.
        For i As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Return server
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("no server on port " & port)
    End Function

    Public Sub StartFtp()
        ' Skips the start while a server is still alive, because a second one could not bind port
        ' 21.
        If ftp IsNot Nothing AndAlso Not ftp.HasExited Then Return
        ' -d sets the root folder, -u and -P set the only login, and -w grants write access so
        ' uploads succeed.
        ftp = Run("-m pyftpdlib -i 127.0.0.1 -p 21 -d """ & FtpRoot & """ -u nowtunes -P secret -w", 21)
    End Sub

    Public Sub StopFtp()
        ' Waiting for exit makes the server unreachable before the caller goes on, and lets a
        ' later StartFtp bind port 21 again.
        ftp.Kill()
        ftp.WaitForExit()
    End Sub

    Public Function Uploaded(ByVal name As String) As String
        Return Path.Combine(FtpRoot, "pub", name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only still-running processes are killed, because Kill on an exited process throws.
        For Each server As Process In New Process() {ftp, web}
            If Not server.HasExited Then server.Kill()
        Next
        Directory.Delete(FtpRoot, True)
        Directory.Delete(WebData, True)
    End Sub

End Class
