''' <summary>
''' A real SMTP server (Debian's python3-aiosmtpd) on this machine's port 25, keeping each message
''' it receives as a file of a new maildir folder.
''' </summary>
Public Class MailSink
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mail-" & Guid.NewGuid().ToString())
    Private ReadOnly server As Process

    Public Sub New()
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox ""{0}""", Folder)) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        server.BeginErrorReadLine()
        server.BeginOutputReadLine()
        FtpServer.WaitUntilListening(25)
    End Sub

    ''' <summary>
    ''' The messages received, once there are count of them or half a minute has passed.
    ''' </summary>
    Public Function Messages(ByVal count As Integer) As List(Of String)
        Dim received As New List(Of String)
        Dim deadline As Date = Now.AddSeconds(30)
        Do
            If Directory.Exists(Path.Combine(Folder, "new")) Then received = Directory.GetFiles(Path.Combine(Folder, "new")).OrderBy(Function(f) File.GetLastWriteTime(f)).Select(Function(f) File.ReadAllText(f)).ToList()
            If received.Count >= count OrElse Now > deadline Then Return received
            Threading.Thread.Sleep(200)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub
End Class
