Imports System.Xml

''' <summary>
''' The requests of the Misc page, sent to the server at the typed address: this program itself.
''' </summary>
Public Class OtherServerTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram
    ''' <summary>
    ''' The shared server singleton, whose structure and local machine ID the tests read.
    ''' </summary>
    Private ReadOnly server As ServerProcess = ServerProcess.GetServerProcess()

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    ''' <summary>
    ''' Chooses a request by its index in the task list and sends it to this machine's own address.
    ''' The running program is therefore both the sender and the receiver.
    ''' </summary>
    Private Sub Send(ByVal task As Integer)
        program.OnWindow(Sub()
                             program.Form.ListTasks.SelectedIndex = task
                             program.Form.txtServerIP.Text = "127.0.0.1"
                         End Sub)
        program.Raise(program.Form.ButtonConnectServer, "OnClick")
    End Sub

    ''' <summary>
    ''' Polls for up to thirty seconds. Each check reads the list on the window's thread, which owns
    ''' its items, and matches the second column, where the message text is shown.
    ''' </summary>
    Private Sub WaitForRow(ByVal list As ListView, ByVal text As String)
        Dim shown As Boolean = False
        Assert.True(RunningProgram.WaitFor(Function()
                                               program.OnWindow(Sub() shown = list.Items.Cast(Of ListViewItem)().Any(Function(item) item.SubItems(1).Text = text))
                                               Return shown
                                           End Function), "not shown: " & text)
    End Sub

    ''' <summary>
    ''' The log is shared with earlier tests, so lines that end with the text are counted rather
    ''' than just detected. A missing log counts as zero.
    ''' </summary>
    Private Function Logged(ByVal line As String) As Integer
        If Not File.Exists(FilePathLog) Then Return 0
        Return File.ReadAllLines(FilePathLog).Count(Function(entry) entry.EndsWith(line))
    End Function

    <Fact>
    Public Sub UnsignedStructureAndStatusRequestsAreRefused()
        ' Kept by reference, to prove that refused requests do not replace the structure object.
        Dim before As NetworkStructure = server.mNetworkStructure
        Dim refusals As Integer = Logged("PlayerRequestActions - Unkown message type")

        ' Each of these two requests is expected to add exactly one refusal line to the log.
        Send(0)
        Send(1)

        Assert.Same(before, server.mNetworkStructure)
        Assert.Equal(refusals + 2, Logged("PlayerRequestActions - Unkown message type"))
    End Sub

    <Fact>
    Public Sub AMediaStatusAnswerIsLogged()
        ' Counting before the send lets the assertion require exactly one new answer line.
        Dim answers As Integer = Logged("GetPlayerStatusResponseMessage: " & server.mLocalMachine.unitID & " @@ Player is running")

        Send(3)

        Assert.Equal(answers + 1, Logged("GetPlayerStatusResponseMessage: " & server.mLocalMachine.unitID & " @@ Player is running"))
    End Sub

    <Fact>
    Public Sub APushedLogMessageReachesTheActivityLog()
        Send(2)

        ' The pushed message arrives asynchronously, so the test waits for its row instead of
        ' checking at once.
        WaitForRow(program.Form.ListViewProcess, "Get player log message - " & server.mLocalMachine.unitID & " @@ Current display media - Spider.mpg")
    End Sub

    <Fact>
    Public Sub ASentStructureIsSavedAndShownByTheOtherServer()
        ' The new player puts a machine ID into the structure that only this test added. Deleting
        ' the file and clearing the settings list ensures that both are refilled by the structure
        ' that is received.
        Dim player As NetworkSubdivision = program.AddPlayer("Sent", "127.0.0.1")
        File.Delete(FilePathNetworkStructure)
        program.OnWindow(Sub() program.Form.ListViewSetting.Items.Clear())

        Send(4)

        Dim saved As New XmlDocument()
        saved.Load(FilePathNetworkStructure)
        Assert.NotNull(saved.SelectSingleNode("//subdivision[machine_id='" & player.MachineID & "']"))
        WaitForRow(program.Form.ListViewProcess, "Get new NetworkStructure from remote unit, update treeview")
        ' The file lists are shown again last; the window is closed only after that.
        WaitForRow(program.Form.ListViewSetting, "NetworkStructure.xml")
    End Sub
End Class

''' <summary>
''' The FTP and Write XML buttons of the Misc page.
''' </summary>
Public Class MiscButtonTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    ''' <summary>
    ''' Both buttons of a pair take the server address from TextBox1, so it is set before each
    ''' click.
    ''' </summary>
    Private Sub Click(ByVal button As Button, ByVal address As String)
        program.OnWindow(Sub() program.Form.TextBox1.Text = address)
        program.Raise(button, "OnClick")
    End Sub

    <Fact>
    Public Sub FolderButtonsUploadAndDownloadTheLists()
        ' Both buttons log in with the FTP login of the program's settings.
        Dim user As String = FTPUserID
        Dim password As String = FTPPassword
        ' These settings are program-wide, so Finally restores them for later tests.
        FTPUserID = "Lister"
        FTPPassword = "Lists4"
        Try
            Using ftp As New FtpServer("Lister", "Lists4")
                File.WriteAllText(FolderLists & "\Up.txt", "up")
                Directory.CreateDirectory(Path.Combine(ftp.Root, "Lists"))
                File.WriteAllText(Path.Combine(ftp.Root, "Lists", "Down.txt"), "down")

                Click(program.Form.Button4, ftp.Host)
                Click(program.Form.Button5, ftp.Host)

                ' The upload lands in the server's bb folder, while the download takes its file
                ' from Lists.
                Assert.Equal("up", File.ReadAllText(Path.Combine(ftp.Root, "bb", "Up.txt")))
                Assert.Equal("down", File.ReadAllText(FolderLists & "\Down.txt"))
            End Using
        Finally
            FTPUserID = user
            FTPPassword = password
        End Try

        ' A file that does not reach the server is not logged as uploaded.
        Dim uploaded As Func(Of Integer) = Function() File.ReadAllLines(FilePathLog).Count(Function(line) line.EndsWith("Upload file: Up.txt"))
        Dim before As Integer = uploaded()
        ' By now the test server is gone, so an upload to this address must leave the count of
        ' upload lines unchanged.
        Click(program.Form.Button4, "127.0.0.1:1")
        Assert.Equal(before, uploaded())
    End Sub

    <Fact>
    Public Sub FileButtonsDownloadAndUploadAFile()
        Using ftp As New FtpServer("mx5player", "YOUR_FTP_PASSWORD", "EIZServer", "YOUR_FTP_PASSWORD")
            Directory.CreateDirectory(Path.Combine(ftp.Root, "Media"))
            File.WriteAllText(Path.Combine(ftp.Root, "Media", "Applications.jpg"), "picture")
            ' The program sends C:\Test.txt, which Mono takes as a folder "C:" in the working folder.
            Dim working As String = Environment.CurrentDirectory
            ' The working folder is moved under the server's disposable root, so the relative "C:"
            ' folder is created there. Finally restores it, because the setting applies to the
            ' whole process.
            Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(ftp.Root, "local")).FullName
            Directory.CreateDirectory("C:")
            File.WriteAllText("C:\Test.txt", "test")
            Try
                Click(program.Form.Button1, ftp.Host)
                Click(program.Form.Button2, ftp.Host)
            Finally
                Environment.CurrentDirectory = working
            End Try

            ' The download is stored in FolderMedia, and the upload is stored at the server root
            ' under a new name.
            Assert.Equal("picture", File.ReadAllText(FolderMedia & "\Applications.jpg"))
            Assert.Equal("test", File.ReadAllText(Path.Combine(ftp.Root, "NewTest.txt")))
            ' ListBox1 gets one line per finished transfer, in the order the buttons ran.
            program.OnWindow(Sub() Assert.Equal({"Finished downloading file - /Media/Applications.jpg", "Finished uploading file - NewTest.txt"}, program.Form.ListBox1.Items.Cast(Of String)().ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub WriteXmlButtonsWriteTheStructureAndAPlayerMessageIntoTheWorkingFolder()
        Dim working As String = Environment.CurrentDirectory
        Dim folder As String = Path.Combine(Path.GetTempPath(), "xml-" & Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        ' Both buttons write into the working folder, so a fresh temporary folder keeps their
        ' files apart and is deleted afterwards.
        Environment.CurrentDirectory = folder
        Try
            program.Raise(program.Form.ButtonWriteXML, "OnClick")
            program.Raise(program.Form.Button3, "OnClick")
        Finally
            Environment.CurrentDirectory = working
        End Try

        Dim written As New XmlDocument()
        written.Load(Path.Combine(folder, "NetworkStructure_new.xml"))
        ' The written structure must contain the live server's root machine ID.
        Assert.NotNull(written.SelectSingleNode("//subdivision[machine_id='" & ServerProcess.GetServerProcess().mNetworkStructure.RootDivision.MachineID & "']"))
        Assert.Contains("I am one player!", File.ReadAllText(Path.Combine(folder, "playerMsg.xml")))
        Directory.Delete(folder, True)
    End Sub
End Class
