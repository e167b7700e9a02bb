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

    ''' <summary>
    ''' A server that takes each login with the password after it, e.g. ("ann", "secret").
    ''' </summary>
    Friend Sub New(ParamArray loginsAndPasswords() As String)
        Directory.CreateDirectory(Root)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim script As String = "import sys" & vbLf &
            "from pyftpdlib.authorizers import DummyAuthorizer" & vbLf &
            "from pyftpdlib.handlers import FTPHandler" & vbLf &
            "from pyftpdlib.servers import FTPServer" & vbLf &
            "FTPHandler.authorizer = DummyAuthorizer()" & vbLf &
            "for i in range(3, len(sys.argv), 2): FTPHandler.authorizer.add_user(sys.argv[i], sys.argv[i + 1], sys.argv[2], perm='elradfmwMT')" & vbLf &
            "FTPServer(('127.0.0.1', int(sys.argv[1])), FTPHandler).serve_forever()"
        Dim arguments As String = String.Join(" ", {"-c", script, Port.ToString(), Root}.Concat(loginsAndPasswords).Select(Function(a) """" & a.Replace("""", "\""") & """"))
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", arguments) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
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
