Public Class InstantCrawlTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    <Fact>
    Public Sub StopSendsTheStopCommandToThePlayers()
        Using player As New FtpServer(FTPUserID, FTPPassword)
            Directory.CreateDirectory(Path.Combine(player.Root, "Instant Crawl"))
            program.AddPlayer("CrawlStop", player.Host)
            program.Raise(program.Form.cmdStopInstantCrawl, "OnClick")

            Assert.Equal("@STOP_INSTANT_CRAWL", File.ReadAllText(MXInstantCrawlTxt).Trim())
            Assert.Equal("@STOP_INSTANT_CRAWL", File.ReadAllText(Path.Combine(player.Root, "Instant Crawl", "Instant.txt")).Trim())
            Assert.Equal("All crawls successfully stopped. See Activity Logs for details.", program.Form.lblInstantCrawlResponse.Text)
        End Using
    End Sub
End Class
