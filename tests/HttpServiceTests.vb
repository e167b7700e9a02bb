Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The program with this machine's Machine.xml, the web data folder and a user made as the Users
''' page makes them.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const User As String = "ann"
    Public Const Password As String = "Secret7"
    Public ReadOnly Program As RunningProgram

    Public Sub New()
        Dim settings As String = Path.Combine(RunningProgram.StartupFolder, "Application", "Settings")
        Directory.CreateDirectory(settings)
        ' Machine.xml is written before the program starts so that it is read at startup; the ID
        ' written here is what get_player_status returns later.
        File.WriteAllText(Path.Combine(settings, "Machine.xml"), "<Local_Machine><ID>Main Server.Kiosk</ID><Type>Player</Type><Address>127.0.0.1</Address></Local_Machine>")
        Program = New RunningProgram()
        TextToEncrypt = Password
        ' encrypt works through the shared TextToEncrypt and encrypted variables, so the input
        ' must be set before the call and the result read after it.
        encrypt()
        ' FolderWebData is joined to the file name with no separator, so that folder value has to
        ' end with one.
        Dim users As New IniFile(FolderWebData & "Userlogin.ini")
        users.IniWriteValue(User, "UserName", User)
        users.IniWriteValue(User, "UserPwd", encrypted)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once, after every test in the class, since xUnit shares the fixture across them.
        Program.Close()
    End Sub
End Class

Public Class HttpServiceTests
    Implements IClassFixture(Of ServiceFixture)

    ''' <summary>
    ''' Every request appends G inside its root element so the GARVATRO prefix is declared; without
    ''' it the body would not be namespace-valid XML.
    ''' </summary>
    Private Const G As String = "xmlns:GARVATRO=""http://www.dalrenor.com"""
    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal fixture As ServiceFixture)
        program = fixture.Program
    End Sub

    Private Shared Function Field(ByVal reply As String, ByVal name As String) As String
        ' Returns the text of the first GARVATRO element with that name. A reply without it gives
        ' an empty string, because a failed match's group value is empty.
        Return Regex.Match(reply, "<GARVATRO:" & name & ">([^<]*)</GARVATRO:" & name & ">").Groups(1).Value
    End Function

    Private Shared Function Hex(ByVal bytes As Byte()) As String
        ' Two lowercase hex digits per byte, so byte 10 becomes "0a" and a 16-byte MD5 becomes 32
        ' characters.
        Return String.Concat(bytes.Select(Function(b) b.ToString("x2")))
    End Function

    ''' <summary>
    ''' A fresh challenge, and the hash of the password with it as a player or dashboard signs.
    ''' </summary>
    Private Shared Function SignedFields(ByVal password As String, Optional ByVal user As String = ServiceFixture.User) As String
        ' Each call fetches a new challenge, so the hash built here is valid only for that one
        ' challenge.
        Dim challenge As String = Field(RunningProgram.Post("<GARVATRO:authenticate " & G & "/>"), "status")
        Dim md5 As String = Hex(New MD5CryptoServiceProvider().ComputeHash(Encoding.ASCII.GetBytes(password)))
        ' The hash is SHA-256 over the 32-character MD5 hex of the password followed by the
        ' 32-character challenge, which gives a 64-character input and a 64-character hex result.
        Dim hash As String = Hex(New SHA256Managed().ComputeHash(Encoding.ASCII.GetBytes(md5 & challenge)))
        ' The user name is sent as given and is not tied to the password, which is what lets the
        ' "carl" case reuse the right password.
        Return "<GARVATRO:username>" & user & "</GARVATRO:username><GARVATRO:hash>" & hash & "</GARVATRO:hash>"
    End Function

    <Fact>
    Public Sub AuthenticateGivesAFreshChallenge()
        Dim reply As String = RunningProgram.Post("<GARVATRO:authenticate " & G & "/>")
        Dim first As String = Field(reply, "status")
        Dim second As String = Field(RunningProgram.Post("<GARVATRO:authenticate " & G & "/>"), "status")
        ' The challenge is 32 lowercase hex characters, and two requests in a row must not return
        ' the same one.
        Assert.Matches("^[0-9a-f]{32}$", first)
        Assert.NotEqual(first, second)
        ' ParseChallenge in the program must read the same value out of the reply that Field does.
        Assert.Equal(first, ParseChallenge(reply))
    End Sub

    <Fact>
    Public Sub ServerStatusNeedsTheUsersHash()
        Dim reply As String = RunningProgram.Post("<GARVATRO:get_server_status " & G & ">" & SignedFields(ServiceFixture.Password) & "</GARVATRO:get_server_status>")
        Assert.Equal("Main Server is running", Field(reply, "status"))
        ' A refused request reports its message in the "text" element, not in "status".
        reply = RunningProgram.Post("<GARVATRO:get_server_status " & G & ">" & SignedFields("wrong") & "</GARVATRO:get_server_status>")
        Assert.Equal("Username or Password incorrect", Field(reply, "text"))
        ' A user who is not in the login file is refused whatever the password.
        reply = RunningProgram.Post("<GARVATRO:get_server_status " & G & ">" & SignedFields(ServiceFixture.Password, "carl") & "</GARVATRO:get_server_status>")
        Assert.Equal("Username or Password incorrect", Field(reply, "text"))
    End Sub

    <Fact>
    Public Sub NetworkStructureNeedsTheUsersHash()
        Dim reply As String = RunningProgram.Post("<GARVATRO:get_network_structure " & G & ">" & SignedFields(ServiceFixture.Password) & "</GARVATRO:get_network_structure>")
        Assert.Contains("<machine_id>Main Server</machine_id>", reply)
        reply = RunningProgram.Post("<GARVATRO:get_network_structure " & G & ">" & SignedFields("wrong") & "</GARVATRO:get_network_structure>")
        Assert.Equal("Username or Password incorrect", Field(reply, "text"))
        ' The refusal must also carry no part of the structure itself.
        Assert.DoesNotContain("network_structure>", reply)
    End Sub

    <Fact>
    Public Sub SetNetworkStructureKeepsTheOldOneAndShowsTheNew()
        Dim settings As String = Path.Combine(RunningProgram.StartupFolder, "Application", "Settings")
        ' The old file is read before the post so that the backup can be compared with it exactly.
        Dim before As String = File.ReadAllText(Path.Combine(settings, "NetworkStructure.xml"))
        Dim structureXml As String = "<network_structure><levels><level>System</level><level>Division 1</level></levels><groups/>" &
            "<subdivision><name>Main Server</name><machine_id>Main Server</machine_id><server><address>127.0.0.1</address></server><subdivisions>" &
            "<subdivision><name>Annex</name><machine_id>Main Server.Annex</machine_id><subdivisions/></subdivision></subdivisions></subdivision></network_structure>"
        Dim reply As String = RunningProgram.Post("<GARVATRO:set_network_structure " & G & ">" & structureXml & "</GARVATRO:set_network_structure>")

        Assert.Contains("set_network_structure_response", reply)
        ' The previous structure must be copied to NetworkStructure.bak.xml while the new one
        ' replaces NetworkStructure.xml.
        Assert.Equal(before, File.ReadAllText(Path.Combine(settings, "NetworkStructure.bak.xml")))
        Assert.Contains("<name>Annex</name>", File.ReadAllText(Path.Combine(settings, "NetworkStructure.xml")))
        ' The tree view is updated after the reply arrives, so the node is polled for with WaitFor
        ' rather than checked once.
        Assert.True(RunningProgram.WaitFor(Function() program.Form.GetNode("Annex", program.Form.treeViewNetworkStructure.Nodes) IsNot Nothing))
    End Sub

    <Fact>
    Public Sub PlayerStatusNamesThisMachine()
        Dim reply As String = RunningProgram.Post("<GARVATRO:get_player_status " & G & "/>")
        ' The reply joins the machine ID from Machine.xml and the status text with " @@ ".
        Assert.Equal("Main Server.Kiosk @@ Player is running", Field(reply, "status"))
    End Sub

    <Fact>
    Public Sub PlayerLogIsKeptAndShown()
        ' The part of the log before " @@ " names the player, and it becomes the log file name,
        ' here Log_P7.txt.
        Dim reply As String = RunningProgram.Post("<GARVATRO:push_player_log " & G & "><GARVATRO:log>P7 @@ Now playing Intro.mpg</GARVATRO:log></GARVATRO:push_player_log>")
        Assert.Equal("Received log message", Field(reply, "status"))
        Assert.Contains("Now playing Intro.mpg", File.ReadAllText(Path.Combine(FolderLogs, "Log_P7.txt")))
        Assert.True(RunningProgram.WaitFor(Function() program.Form.ListViewProcess.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = "Get player log message - P7 @@ Now playing Intro.mpg")))
    End Sub

    <Fact>
    Public Sub UpdatePlayerSchedulesFlagsThePlayersOnTheNextTick()
        program.AddPlayer("Hall", "127.0.0.1", "Hall.sch")
        ' The player is added in memory and then the structure is saved, so that the file the
        ' service reads also contains it.
        ServerProcess.GetServerProcess().SaveNetworkStructureFile(FilePathNetworkStructure)
        Dim statusFile As String = FilePathPlayerStatus
        ' Removing the status file first means its reappearance can only come from this request.
        If File.Exists(statusFile) Then File.Delete(statusFile)

        ' The player is named by its full machine ID, "Main Server.Hall", which also names its INI
        ' file inside the Hall folder.
        Dim reply As String = RunningProgram.Post("<GARVATRO:update_player_schedules " & G & "><GARVATRO:username>ann</GARVATRO:username><GARVATRO:hash>x</GARVATRO:hash><player>Main Server.Hall</player></GARVATRO:update_player_schedules>")
        Assert.Contains("update_player_schedules_response", reply)
        Dim ini As New IniFile(Path.Combine(FolderEIZPlayer, "Hall", "Main Server.Hall.INI"))
        ' UpdateReady is set later rather than before the reply, so it is polled for.
        Assert.True(RunningProgram.WaitFor(Function() ini.IniReadValue("Setting", "UpdateReady") = "1"))
        Assert.True(RunningProgram.WaitFor(Function() File.Exists(statusFile)))
    End Sub

    <Fact>
    Public Sub MonitorControlIsWrittenForEachPlayer()
        Dim player As NetworkSubdivision = program.AddPlayer("Foyer", "127.0.0.1")
        player.Monitor = New MonitorControlFile With {.FileName = "Generic.xml"}
        ServerProcess.GetServerProcess().SaveNetworkStructureFile(FilePathNetworkStructure)
        ' The schedule's Command is empty here, so the "POWER ON{CR}" found in the written file
        ' cannot have been copied from this input.
        File.WriteAllText(FolderWebData & "FoyerMonitor.xml", "<Schedules><Schedule><Time>08:00</Time><Name>PowerOn</Name><Command></Command></Schedule></Schedules>")

        Dim reply As String = RunningProgram.Post("<GARVATRO:send_monitor_control " & G & "><GARVATRO:username>ann</GARVATRO:username><GARVATRO:filename>FoyerMonitor.xml</GARVATRO:filename><player>Main Server.Foyer</player></GARVATRO:send_monitor_control>")

        Assert.Contains("send_monitor_control_response", reply)
        Dim written As New Xml.XmlDocument
        written.Load(Path.Combine(FolderEIZPlayer, "Foyer", "MonitorControl.xml"))
        Assert.Equal("9600", written.SelectSingleNode("/MonitorControl/PortSettings/BaudRate").InnerText)
        Assert.Equal("POWER ON{CR}", written.SelectSingleNode("/MonitorControl/Schedules/Schedule/Command").InnerText)
        ' Monitor control sets UpdateReady to "3", while a schedule update sets it to "1".
        Assert.Equal("3", New IniFile(Path.Combine(FolderEIZPlayer, "Foyer", "Main Server.Foyer.INI")).IniReadValue("Setting", "UpdateReady"))
    End Sub

    <Fact>
    Public Sub LoginChecksEachUsersOwnPassword()
        TextToEncrypt = "Bob9"
        encrypt()
        Dim users As New IniFile(FolderWebData & "Userlogin.ini")
        users.IniWriteValue("bob", "UserName", "bob")
        ' The second user is stored the same way as the fixture user, through the shared encrypt
        ' variables.
        users.IniWriteValue("bob", "UserPwd", encrypted)
        ' Login sends the password as typed, unlike the hashed requests built by SignedFields.
        Dim login As Func(Of String, String, String) = Function(user, password) Field(RunningProgram.Post("<GARVATRO:login " & G & "><GARVATRO:username>" & user & "</GARVATRO:username><GARVATRO:password>" & password & "</GARVATRO:password></GARVATRO:login>"), "status")

        Assert.Equal("Success", login(ServiceFixture.User, ServiceFixture.Password))
        Assert.Equal("Success", login("bob", "Bob9"))
        ' Crossing the two users' passwords must fail both ways, so each user is checked against
        ' their own entry only.
        Assert.Equal("Failure", login(ServiceFixture.User, "Bob9"))
        Assert.Equal("Failure", login("bob", ServiceFixture.Password))
        ' Nor does a user who is not in the file pass, with the last password checked or with none.
        Assert.Equal("Failure", login("carl", "Bob9"))
        Assert.Equal("Failure", login("carl", ""))
    End Sub

    <Fact>
    Public Sub BodyThatIsNotXmlIsAnError()
        Using client As New Net.WebClient
            ' The malformed body is posted with a plain WebClient straight to port 8081, and the
            ' error text must start with "XML Error (".
            Dim reply As String = client.UploadString("http://127.0.0.1:8081/", "this is <not xml")
            Assert.StartsWith("XML Error (", Field(reply, "text"))
        End Using
    End Sub
End Class
