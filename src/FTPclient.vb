Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' A client for one FTP server. Remote paths are taken from the login folder, written with "/"
''' or "\"; every call returns False or an empty result on failure instead of throwing.
''' </summary>
Public Class FTPclient
    ''' <summary>
    ''' Credentials are kept per instance, and each request gets a new NetworkCredential built from
    ''' these three fields.
    ''' </summary>
    Private ReadOnly _hostname As String
    Private ReadOnly _username As String
    Private ReadOnly _password As String

    Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String)
        _hostname = Hostname
        _username = Username
        _password = Password
    End Sub

    Private Function GetRequest(ByVal remotePath As String, ByVal method As String) As FtpWebRequest
        Dim path As String = remotePath.Replace("\", "/").TrimStart("/"c)
        Dim request As FtpWebRequest = CType(WebRequest.Create(New Uri("ftp://" & _hostname & "/" & path)), FtpWebRequest)
        request.Credentials = New NetworkCredential(_username, _password)
        request.Method = method
        ' Binary mode transfers bytes unchanged, so images and text files arrive exactly as
        ' stored.
        request.UseBinary = True
        request.UsePassive = True
        ' With KeepAlive off, the connection closes after each request, so every public call opens
        ' its own connection and calls share no session state.
        request.KeepAlive = False
        Return request
    End Function

    ''' <summary>
    ''' Runs a command that carries no data; True when the server accepts it.
    ''' </summary>
    Private Function Execute(ByVal request As FtpWebRequest) As Boolean
        Try
            ' GetResponse throws a WebException for an error reply, so reaching the next line
            ' means the server accepted the command. The response is only disposed.
            Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives "" on any failure, so a failed listing and an empty folder look the same to
    ''' ListDirectory and FTPdirectory.
    ''' </summary>
    Private Function GetText(ByVal request As FtpWebRequest) As String
        Try
            Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The timeout is in milliseconds and covers both waiting for the server and each stream read
    ''' or write. For example, 100000 allows 100 seconds.
    ''' </summary>
    Public Function Upload(ByVal localFilename As String, ByVal targetFilename As String, ByVal timeout As Integer) As Boolean
        Try
            Dim request As FtpWebRequest = GetRequest(targetFilename, WebRequestMethods.Ftp.UploadFile)
            request.Timeout = timeout
            request.ReadWriteTimeout = timeout
            ' The local file is opened before any data is sent, so a missing local file throws
            ' here and Upload returns False.
            Using source As FileStream = File.OpenRead(localFilename)
                request.ContentLength = source.Length
                Using target As Stream = request.GetRequestStream()
                    source.CopyTo(target)
                End Using
            End Using
            ' The final response follows the closed request stream and carries the server's
            ' end-of-transfer status. A failure here returns False even though the bytes were
            ' already sent.
            Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Download(ByVal sourceFilename As String, ByVal localFilename As String, ByVal PermitOverwrite As Boolean) As Boolean
        ' Refuses an existing local file unless overwriting is permitted.
        If File.Exists(localFilename) AndAlso Not PermitOverwrite Then Return False
        ' The data lands in a side file first, for example "shot.jpg.part" for "shot.jpg", so a
        ' partial transfer never appears under the real name.
        Dim tempFile As String = localFilename & ".part"
        Try
            Dim request As FtpWebRequest = GetRequest(sourceFilename, WebRequestMethods.Ftp.DownloadFile)
            Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                Using source As Stream = response.GetResponseStream()
                    Using target As FileStream = File.Create(tempFile)
                        source.CopyTo(target)
                    End Using
                End Using
            End Using
            ' The old file is deleted first because File.Move throws when the destination exists.
            If File.Exists(localFilename) Then File.Delete(localFilename)
            File.Move(tempFile, localFilename)
            Return True
        Catch ex As Exception
            ' Removes the partial side file. A failure during the transfer leaves any earlier
            ' local file as it was.
            If File.Exists(tempFile) Then File.Delete(tempFile)
            Return False
        End Try
    End Function

    Public Function Download(ByVal file As FTPfileInfo, ByVal localFilename As String, ByVal PermitOverwrite As Boolean) As Boolean
        ' FullName comes from FTPfileInfo.Parse and already includes the listed folder.
        Return Download(file.FullName, localFilename, PermitOverwrite)
    End Function

    Public Function FtpFileExists(ByVal filename As String) As Boolean
        ' Existence is tested by asking for the file's timestamp. Any failure, including a network
        ' error, reads as not existing.
        Return Execute(GetRequest(filename, WebRequestMethods.Ftp.GetDateTimestamp))
    End Function

    Public Function FtpRename(ByVal sourceFilename As String, ByVal newName As String) As Boolean
        Dim request As FtpWebRequest = GetRequest(sourceFilename, WebRequestMethods.Ftp.Rename)
        ' The new name has its separators normalised but keeps any leading slash, and the server
        ' interprets it as given.
        request.RenameTo = newName.Replace("\", "/")
        Return Execute(request)
    End Function

    Public Function FtpDelete(ByVal filename As String) As Boolean
        Return Execute(GetRequest(filename, WebRequestMethods.Ftp.DeleteFile))
    End Function

    Public Function FtpCreateDirectory(ByVal dirpath As String) As Boolean
        Return Execute(GetRequest(dirpath, WebRequestMethods.Ftp.MakeDirectory))
    End Function

    ''' <summary>
    ''' The names in a folder, as the server's name list gives them.
    ''' </summary>
    Public Function ListDirectory(ByVal directory As String) As List(Of String)
        Dim names As New List(Of String)
        Dim text As String = GetText(GetRequest(directory, WebRequestMethods.Ftp.ListDirectory))
        For Each line As String In text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ' Only the last path segment is kept, so a server that lists "images/a.jpg" gives
            ' "a.jpg".
            names.Add(line.Replace("\", "/").Split("/"c).Last())
        Next
        Return names
    End Function

    Public Function ListDirectoryDetail(ByVal directory As String) As FTPdirectory
        ' The folder is passed along so each entry's FullName can be built from it.
        Return New FTPdirectory(GetText(GetRequest(directory, WebRequestMethods.Ftp.ListDirectoryDetails)), directory)
    End Function
End Class

''' <summary>
''' The entries of a folder listing, in the server's order.
''' </summary>
Public Class FTPdirectory
    Inherits List(Of FTPfileInfo)

    ''' <summary>
    ''' An empty list, used by GetFiles to collect its results.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal listing As String, ByVal path As String)
        For Each line As String In listing.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim entry As FTPfileInfo = FTPfileInfo.Parse(line, path)
            ' Lines that fit neither format, such as a "total 12" header, give Nothing and are
            ' skipped.
            If entry IsNot Nothing Then Me.Add(entry)
        Next
    End Sub

    ''' <summary>
    ''' The files (no folders) whose extension is ext; "" gives every file.
    ''' </summary>
    Public Function GetFiles(ByVal ext As String) As FTPdirectory
        Dim result As New FTPdirectory
        For Each entry As FTPfileInfo In Me
            ' Leading dots are stripped on both sides and case is ignored, so ".JPG" and "jpg"
            ' both match "a.jpg". Folders are excluded even when ext is "".
            If Not entry.IsDirectory AndAlso (ext = "" OrElse String.Equals(System.IO.Path.GetExtension(entry.Filename).TrimStart("."c), ext.TrimStart("."c), StringComparison.OrdinalIgnoreCase)) Then
                result.Add(entry)
            End If
        Next
        Return result
    End Function
End Class

''' <summary>
''' One line of a folder listing, in the Unix form (-rw-r--r-- 1 owner group size date name) or
''' the DOS form (date time &lt;DIR&gt;|size name).
''' </summary>
Public Class FTPfileInfo
    ''' <summary>
    ''' The pattern reads the type letter, nine or more permission characters, the link count,
    ''' owner, group and size, then the month, the day and a time or year. The name is the rest of
    ''' the line after one space, so names with spaces survive, and a link keeps its " -&gt; target"
    ''' text.
    ''' </summary>
    Private Shared ReadOnly UnixLine As New Regex("^(?<kind>[-dl])\S{9}\S*\s+\d+\s+\S+\s+\S+\s+\d+\s+\w{3}\s+\d{1,2}\s+[\d:]{4,5}\s(?<name>.+)$")
    ''' <summary>
    ''' The date is two-digit month and day with a two- or four-digit year. The time has an AM or PM
    ''' suffix, followed by "&lt;DIR&gt;" or a size.
    ''' </summary>
    Private Shared ReadOnly DosLine As New Regex("^\d{2}-\d{2}-\d{2,4}\s+\d{1,2}:\d{2}[AaPp][Mm]\s+(?<kind><DIR>|\d+)\s+(?<name>.+)$")

    Public Filename As String
    Public FullName As String
    Public IsDirectory As Boolean

    Public Shared Function Parse(ByVal line As String, ByVal path As String) As FTPfileInfo
        Dim m As Match = UnixLine.Match(line)
        ' The Unix form is tried first and the DOS form only when it fails.
        If Not m.Success Then m = DosLine.Match(line)
        If Not m.Success Then Return Nothing
        Dim info As New FTPfileInfo
        info.Filename = m.Groups("name").Value.Trim()
        ' Links ("l") count as files, not directories.
        info.IsDirectory = (m.Groups("kind").Value = "d" OrElse m.Groups("kind").Value = "<DIR>")
        Dim folder As String = path.Replace("\", "/")
        ' For example, path "images" with "a.jpg" gives "images/a.jpg", and an empty path gives
        ' just "a.jpg".
        If folder <> "" AndAlso Not folder.EndsWith("/") Then folder &= "/"
        info.FullName = folder & info.Filename
        Return info
    End Function
End Class
