Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A real FTP server (Debian's pyftpdlib) on loopback, serving a new temporary folder with a
''' writable login, for as long as the test class lives.
''' </summary>
Public Class FtpServer
    Implements IDisposable

    Public Const User As String = "FTP_USERNAME"
    Public Const Password As String = "FTP_PASSWORD"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ftp-" & Guid.NewGuid().ToString())
    Public ReadOnly Port As Integer
    Private ReadOnly server As Process

    Public Sub New()
        Me.New(User, Password)
    End Sub

    Friend Sub New(ByVal login As String, ByVal loginPassword As String)
        Directory.CreateDirectory(Root)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -w -d ""{1}"" -u {2} -P {3}", Port, Root, login, loginPassword)) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        server.BeginErrorReadLine()
        server.BeginOutputReadLine()
        WaitUntilListening(Port)
    End Sub

    ''' <summary>
    ''' Waits up to ten seconds for a server to take connections on port of this machine.
    ''' </summary>
    Friend Shared Sub WaitUntilListening(ByVal serverPort As Integer)
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", serverPort)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Host As String
        Get
            Return "127.0.0.1:" & Port
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit()
        Directory.Delete(Root, True)
    End Sub
End Class
