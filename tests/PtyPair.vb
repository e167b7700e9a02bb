''' <summary>
''' Two joined pseudo-terminals made by socat, standing in for a serial cable: the program opens
''' Near as its serial port and the test reads and writes Far.
''' </summary>
Public Class PtyPair
    Implements IDisposable

    Public ReadOnly Near As String
    Public ReadOnly Far As String
    Private ReadOnly socat As Process

    Public Sub New()
        Dim link As String = Path.Combine(Path.GetTempPath(), "serial-" & Guid.NewGuid().ToString("N"))
        Near = link & "A"
        Far = link & "B"
        socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", Near, Far)) With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            If File.Exists(Near) AndAlso File.Exists(Far) Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Public Sub Write(ByVal text As String)
        Using farEnd As New FileStream(Far, FileMode.Open, FileAccess.Write)
            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(text)
            farEnd.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not socat.HasExited Then socat.Kill()
        socat.WaitForExit()
    End Sub
End Class
