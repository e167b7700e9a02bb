''' <summary>
''' Runs FTPclient against one FtpServer that xUnit shares among all tests of this class. Files
''' placed under server.Root are what the client sees remotely, and what it uploads, renames or
''' deletes shows up there on disk. Each client call returns a Boolean or a listing, and the tests
''' check both that value and the files on the server side. An endpoint with no listener yields
''' False instead of an exception.
''' </summary>
Public Class FTPclientTests
    Implements IClassFixture(Of FtpServer)

    Private ReadOnly server As FtpServer
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so the GUID gives every test its own
    ''' local folder.
    ''' </summary>
    Private ReadOnly local As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New(ByVal server As FtpServer)
        Me.server = server
        Directory.CreateDirectory(local)
    End Sub

    <Fact>
    Public Sub UploadWithBackslashPathLandsInTheFolder()
        Directory.CreateDirectory(Path.Combine(server.Root, "MX EAS", "Remote"))
        File.WriteAllText(Path.Combine(local, "EASData.txt"), "RWT|Test")
        Dim client As New FTPclient(server.Host, FtpServer.User, FtpServer.Password)
        ' The remote path uses backslashes, and the test passes only if they act as folder
        ' separators so that the file lands inside MX EAS/Remote.
        Assert.True(client.Upload(Path.Combine(local, "EASData.txt"), "MX EAS\Remote\EASData.txt", 100000))
        Assert.Equal("RWT|Test", File.ReadAllText(Path.Combine(server.Root, "MX EAS", "Remote", "EASData.txt")))
    End Sub

    <Fact>
    Public Sub ListingAndDownloadOfAFolder()
        Directory.CreateDirectory(Path.Combine(server.Root, "Media", "Sub"))
        File.WriteAllText(Path.Combine(server.Root, "Media", "a.txt"), "first")
        File.WriteAllText(Path.Combine(server.Root, "Media", "b.jpg"), "second")
        Dim client As New FTPclient(server.Host, FtpServer.User, FtpServer.Password)

        ' Ordinal sorting fixes the expected order: "Sub" starts with a capital S (code 83), which
        ' sorts before lowercase a (97) and b.
        Assert.Equal({"Sub", "a.txt", "b.jpg"}, client.ListDirectory("Media").OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
        ' An empty filter keeps both files but leaves out the Sub folder, while the "jpg" filter
        ' on the next line keeps only b.jpg.
        Dim files As FTPdirectory = client.ListDirectoryDetail("Media/").GetFiles("")
        Assert.Equal({"a.txt", "b.jpg"}, files.Select(Function(f) f.Filename).OrderBy(Function(n) n).ToArray())
        Assert.Equal({"b.jpg"}, client.ListDirectoryDetail("Media/").GetFiles("jpg").Select(Function(f) f.Filename).ToArray())

        Dim target As String = Path.Combine(local, "a.txt")
        Assert.True(client.Download(files.First(Function(f) f.Filename = "a.txt"), target, True))
        Assert.Equal("first", File.ReadAllText(target))
        ' With False as its last argument, downloading onto the target that already exists returns
        ' False and leaves "first" in the file.
        Assert.False(client.Download("Media\b.jpg", target, False))
        Assert.Equal("first", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub RenameDeleteAndCreateDirectory()
        File.WriteAllText(Path.Combine(server.Root, "old.txt"), "x")
        Dim client As New FTPclient(server.Host, FtpServer.User, FtpServer.Password)
        ' FtpFileExists is checked before and after the rename, so a rename that only reported
        ' True without moving the file would fail.
        Assert.True(client.FtpFileExists("old.txt"))
        Assert.True(client.FtpRename("old.txt", "new.txt"))
        Assert.False(client.FtpFileExists("old.txt"))
        Assert.True(client.FtpDelete("new.txt"))
        Assert.False(File.Exists(Path.Combine(server.Root, "new.txt")))
        ' The directory name is given with a trailing slash, and the folder must still appear
        ' under the server root.
        Assert.True(client.FtpCreateDirectory("Sets/"))
        Assert.True(Directory.Exists(Path.Combine(server.Root, "Sets")))
    End Sub

    <Fact>
    Public Sub UploadToUnreachableServerReturnsFalse()
        File.WriteAllText(Path.Combine(local, "x.txt"), "x")
        ' Port 1 on loopback has no listener, so the connection fails and Upload has to report it
        ' as False.
        Dim client As New FTPclient("127.0.0.1:1", FtpServer.User, FtpServer.Password)
        Assert.False(client.Upload(Path.Combine(local, "x.txt"), "x.txt", 100000))
    End Sub
End Class
