Public Class InstantCrawlTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    Private Shared Function Player() As FtpServer
        ' The server accepts the program's own FTP login as well as a second one, and the Instant
        ' Crawl folder is created up front because the program writes its files into it.
        Dim server As New FtpServer(FTPUserID, FTPPassword, "PLAYER_USERNAME", "PLAYER_PASSWORD")
        Directory.CreateDirectory(Path.Combine(server.Root, "Instant Crawl"))
        Return server
    End Function

    <Fact>
    Public Sub SendPushesTheFormattedCrawlAndReportsAPlayerThatCannotBeReached()
        Using reached As FtpServer = Player()
            Dim found As NetworkSubdivision = program.AddPlayer("CrawlReached", reached.Host)
            Dim lost As NetworkSubdivision = program.AddPlayer("CrawlLost", "127.0.0.1:1")
            Dim form As MainForm = program.Form
            Dim sent As String = Path.Combine(reached.Root, "Instant Crawl", "MXInstantCrawl.rtf")
            program.OnWindow(Sub()
                                 form.TabMainForm.SelectedTab = form.tabpageInstantCrawl
                                 form.rtbInstantCrawl.Text = ""
                                 ' With empty text the send must do nothing: no file is uploaded
                                 ' and the response label stays empty.
                                 form.lblInstantCrawlResponse.Text = ""
                             End Sub)
            program.Raise(form.cmdSendInstantCrawl, "OnClick")
            Assert.False(File.Exists(sent))
            Assert.Equal("", form.lblInstantCrawlResponse.Text)

            program.OnWindow(Sub()
                                 form.rtbInstantCrawl.Text = "Lunch is served"
                                 ' The text is selected before the Bold click so that the whole
                                 ' text is made bold.
                                 form.rtbInstantCrawl.SelectAll()
                                 form.txtInstantCrawlDwell.Text = "15"
                             End Sub)
            program.Raise(form.btnBold, "OnClick")
            program.Raise(form.cmdSendInstantCrawl, "OnClick")

            ' In the regex, "\\b" matches a literal backslash and b, the RTF bold control word,
            ' and the next character must not be a lowercase letter, so a longer word starting
            ' with b does not count.
            Assert.Matches("\\b[^a-z].*Lunch is served", File.ReadAllText(sent))
            ' The dwell typed in the box is written to the .inst file under the InstantCrawl
            ' section.
            Assert.Equal("15", GetValueFromINIFile(Path.Combine(reached.Root, "Instant Crawl", "MXInstantCrawl.inst"), "InstantCrawl", "Dwell"))
            Assert.Equal("@START_INSTANT_CRAWL", File.ReadAllText(Path.Combine(reached.Root, "Instant Crawl", "Instant.txt")).Trim())
            ' The label names only the player that could not be reached, even though the other one
            ' succeeded.
            Assert.Equal("Error sending the crawl to 127.0.0.1:1. See Activity Logs for details.", form.lblInstantCrawlResponse.Text)
            Assert.Equal("Lunch is served", Global.DalreNor.TalvaZa.Server.My.MySettings.Default.InstantCrawlText)
            ' Removing both players keeps them out of the sends made by later tests in this shared
            ' program.
            program.RemovePlayer(found)
            program.RemovePlayer(lost)
        End Using
    End Sub

    <Fact>
    Public Sub DashboardAlertIsPushedAndItsStatusesAnswered()
        Using reached As FtpServer = Player()
            Dim found As NetworkSubdivision = program.AddPlayer("AlertReached", reached.Host)
            Dim lost As NetworkSubdivision = program.AddPlayer("AlertLost", "127.0.0.1:1")
            Directory.CreateDirectory(Path.Combine(reached.Root, "Data"))
            File.WriteAllText(Path.Combine(reached.Root, "Data", "AlertReached.jpg"), "screen")
            ' The image folder must exist before the capture is copied into it.
            Directory.CreateDirectory(FolderWebImages)
            Const G As String = "xmlns:GARVATRO=""http://www.dalrenor.com"""

            ' A player listed twice, as in two of the dashboard's groups, has one status.
            Assert.Contains("send_player_alerts_response", RunningProgram.Post("<GARVATRO:send_player_alerts " & G & "><GARVATRO:username>ann</GARVATRO:username><GARVATRO:status>@START_INSTANT_CRAWL</GARVATRO:status><GARVATRO:dwell>20</GARVATRO:dwell><GARVATRO:alert>Leave by the {east} door</GARVATRO:alert><GARVATRO:player>AlertReached</GARVATRO:player><GARVATRO:player>AlertLost</GARVATRO:player><GARVATRO:player>AlertLost</GARVATRO:player></GARVATRO:send_player_alerts>"))
            ' The alert status is asked for after the send, and it holds one entry per distinct
            ' player name.
            Dim answer As String = RunningProgram.Post("<GARVATRO:get_player_alert_status " & G & "/>")

            Assert.Contains("<player><name>AlertReached</name><status>Success</status></player>", answer)
            Assert.Contains("<player><name>AlertLost</name><status>Failure</status></player>", answer)
            ' RTF uses braces to delimit groups, so the braces in the alert text must be escaped
            ' as \{ and \} in the uploaded file.
            Assert.Contains("Leave by the \{east\} door", File.ReadAllText(Path.Combine(reached.Root, "Instant Crawl", "MXInstantCrawl.rtf")))
            Dim capture As String = FolderWebImages & "AlertReached.jpg"
            ' The capture is copied from the player in the background, so the loop polls every 200
            ' ms for up to 30 seconds before the content is checked.
            Dim deadline As Date = Now.AddSeconds(30)
            While Not File.Exists(capture) AndAlso Now < deadline
                Threading.Thread.Sleep(200)
            End While
            Assert.Equal("screen", File.ReadAllText(capture))
            program.RemovePlayer(found)
            program.RemovePlayer(lost)
        End Using
    End Sub

    <Fact>
    Public Sub StopSendsTheStopCommandToThePlayers()
        Using player As New FtpServer(FTPUserID, FTPPassword)
            Directory.CreateDirectory(Path.Combine(player.Root, "Instant Crawl"))
            Dim stopped As NetworkSubdivision = program.AddPlayer("CrawlStop", player.Host)
            ' Stop is clicked with no crawl text set up; it needs only the registered players.
            program.Raise(program.Form.cmdStopInstantCrawl, "OnClick")

            ' The stop command is written to the local MXInstantCrawlTxt file as well as uploaded
            ' to the player.
            Assert.Equal("@STOP_INSTANT_CRAWL", File.ReadAllText(MXInstantCrawlTxt).Trim())
            Assert.Equal("@STOP_INSTANT_CRAWL", File.ReadAllText(Path.Combine(player.Root, "Instant Crawl", "Instant.txt")).Trim())
            Assert.Equal("All crawls successfully stopped. See Activity Logs for details.", program.Form.lblInstantCrawlResponse.Text)
            program.RemovePlayer(stopped)
        End Using
    End Sub
End Class
