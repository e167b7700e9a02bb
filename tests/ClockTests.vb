''' <summary>
''' The window's clock: its every-second check of PlayersToUpdate.txt and its ten-minute jobs.
''' </summary>
Public Class ClockTests
    Implements IDisposable

    ' Each test has a program of its own: the clock's jobs reload the network structure under the
    ' tree and keep the players that they find.
    Private ReadOnly program As New RunningProgram()
    ''' <summary>
    ''' The process object these tests read the network structure from and save it through; the
    ''' clock's jobs reload that structure, so a player counts only once it has been saved or added
    ''' there.
    ''' </summary>
    Private ReadOnly server As ServerProcess = ServerProcess.GetServerProcess()

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing after each test leaves the next test a program of its own, since xUnit makes a
        ' new ClockTests instance for every test.
        program.Close()
    End Sub

    ''' <summary>
    ''' Selects the root, as the preview that the ten-minute tick refreshes first needs a selected
    ''' machine, sets the clock's count to ten minutes and waits for that tick to end.
    ''' </summary>
    Private Sub TenMinutesPass()
        ' Node 0 is the tree's root; the selection is made through OnWindow so the control is
        ' touched on the thread that owns it.
        program.OnWindow(Sub() program.Form.treeViewNetworkStructure.SelectedNode = program.Form.treeViewNetworkStructure.Nodes(0))
        ' A count of 600 makes the next tick the ten-minute one, and the count passing 600 shows
        ' that tick has run; a False from WaitFor fails the test.
        program.ClockCount = 600
        Assert.True(RunningProgram.WaitFor(Function() program.ClockCount > 600))
    End Sub

    Private Shared Function Setting(ByVal player As NetworkSubdivision, ByVal key As String) As String
        ' Reads a key from the [Setting] section of the player's own INI,
        ' FolderEIZPlayer\<name>\<MachineID>.INI; for example, the player "Flagged" with machine
        ' ID M reads Flagged\M.INI.
        Return GetValueFromINIFile(FolderEIZPlayer & "\" & player.Name & "\" & player.MachineID & ".INI", "Setting", key)
    End Function

    <Fact>
    Public Sub PlayersToUpdateFlagsEachPlayerWithASchedule()
        ' Only this player gets a schedule file name; the unscheduled one shows that the flag
        ' depends on having a schedule.
        Dim scheduled As NetworkSubdivision = program.AddPlayer("Flagged", "127.0.0.1", "Week.sch")
        Dim unscheduled As NetworkSubdivision = program.AddPlayer("Unflagged", "127.0.0.1")
        ' Saved to the structure file so that the clock's reload finds both players.
        program.OnWindow(Sub() server.SaveNetworkStructureFile(FilePathNetworkStructure))

        ' The file's presence is what the every-second check acts on; it deletes the file once
        ' handled.
        File.WriteAllText(FolderSettings & "\PlayersToUpdate.txt", "")

        ' Waits on both conditions together: the trigger file gone and the scheduled player's
        ' UpdateReady set to 1.
        Assert.True(RunningProgram.WaitFor(Function() Not File.Exists(FolderSettings & "\PlayersToUpdate.txt") AndAlso Setting(scheduled, "UpdateReady") = "1"))
        ' Checked only after the wait, so the pass that flagged the scheduled player has already
        ' run.
        Assert.Equal("0", Setting(unscheduled, "UpdateReady"))
    End Sub

    <Fact>
    Public Sub AutoSenseAddsAPlayerWhoseIniAppears()
        Dim root As String = server.mNetworkStructure.RootDivision.Name
        Directory.CreateDirectory(FolderEIZPlayer & "\Sensed")
        ' The INI sits in a folder named Sensed, and its Name key is the root's name plus
        ' ".Sensed"; the test expects that value as the new player's MachineID and Address as its
        ' player address.
        File.WriteAllText(FolderEIZPlayer & "\Sensed\" & root & ".Sensed.INI", "[Setting]" & vbCrLf & "Name=" & root & ".Sensed" & vbCrLf & "Type=0" & vbCrLf & "Address=127.0.0.1" & vbCrLf)
        ' Auto-sense must be on for the ten-minute job to pick up the INI.
        program.OnWindow(Sub() program.Form.chkAutoSense.Checked = True)

        TenMinutesPass()

        Dim sensed As NetworkSubdivision = Nothing
        Assert.True(RunningProgram.WaitFor(Function()
                                ' Each poll reads the root's subdivisions on the window's thread,
                                ' where the tick adds the player.
                                program.OnWindow(Sub() sensed = server.mNetworkStructure.RootDivision.Subdivisions.FirstOrDefault(Function(s) s.Name = "Sensed"))
                                Return sensed IsNot Nothing
                            End Function))
        Assert.Equal(root & ".Sensed", sensed.MachineID)
        Assert.Equal("127.0.0.1", sensed.Player.Address)
        program.OnWindow(Sub() Assert.Contains(program.Form.treeViewNetworkStructure.Nodes(0).Nodes.Cast(Of TreeNode)(), Function(node) node.Text = "Sensed"))
        program.OnWindow(Sub() program.Form.chkAutoSense.Checked = False)
    End Sub

    <Fact>
    Public Sub AnActivatedPlaylistIsMergedIntoThePlayersSetsAndTheWebFilesRewritten()
        Dim player As NetworkSubdivision = program.AddPlayer("Merged", "127.0.0.1", "Day.sch")
        ' The Day.sch line names Main.set for 08:00, so Main.set is the set that the playlist
        ' merge targets.
        File.WriteAllText(FolderSchedules & "\Day.sch", "08:00,Main.set" & vbCrLf)
        File.WriteAllText(FolderSets & "\Main.set", "[Layer1]" & vbCrLf & "Layer=2" & vbCrLf & "Type=Video" & vbCrLf & "On=False" & vbCrLf & "Old.mpg" & vbCrLf)
        Directory.CreateDirectory(FolderPlaylists & "\Morning")
        File.WriteAllText(FolderPlaylists & "\Morning\Morning.set", "[Layer1]" & vbCrLf & "Layer=2" & vbCrLf & "On=True" & vbCrLf & "Sunrise.mpg" & vbCrLf)
        ' The [Merged] section matches the player's name, with Activate=True and Shuffle=False, so
        ' the merge keeps the playlist's order.
        File.WriteAllText(FilePathPlaylists, "[Merged]" & vbCrLf & "Name=Merged" & vbCrLf & "Playlists=Morning" & vbCrLf & "CurrentPlaylist=Morning" & vbCrLf & "Shuffle=False" & vbCrLf & "Activate=True" & vbCrLf)

        TenMinutesPass()

        Dim merged As String = FolderEIZPlayer & "\Merged\Main.set"
        Assert.True(RunningProgram.WaitFor(Function() File.Exists(merged)))
        ' The player's own header lines stay (Type=Video, On=False) and the playlist's item comes
        ' before the existing one: Sunrise.mpg, then Old.mpg.
        Assert.Equal({"[Layer1]", "Layer=2", "Type=Video", "On=False", "Sunrise.mpg", "Old.mpg"}, File.ReadAllLines(merged))
        Assert.True(RunningProgram.WaitFor(Function() Setting(player, "UpdateReady") = "1"))
        ' Once the tick has run, the playlists file is rewritten beginning with a [System] section
        ' and still holds the player's entry.
        Assert.True(RunningProgram.WaitFor(Function() File.ReadAllText(FilePathPlaylists).StartsWith("[System]")))
        Assert.Contains("Name=Merged", File.ReadAllText(FilePathPlaylists))
        Assert.Contains("Name=Merged", File.ReadAllText(FolderWebData & "PlayerStatus.ini"))
    End Sub

    <Fact>
    Public Sub AShufflePlaylistIsMergedInRandomOrderAtTheTenMinuteTick()
        Dim player As NetworkSubdivision = program.AddPlayer("Shuffled", "127.0.0.1", "Night.sch")
        File.WriteAllText(FolderSchedules & "\Night.sch", "20:00,Late.set" & vbCrLf)
        File.WriteAllText(FolderSets & "\Late.set", "[Layer1]" & vbCrLf & "Layer=3" & vbCrLf & "On=False" & vbCrLf & "Old.mpg" & vbCrLf)
        Directory.CreateDirectory(FolderPlaylists & "\Evening")
        File.WriteAllText(FolderPlaylists & "\Evening\Evening.set", "[Layer1]" & vbCrLf & "Layer=3" & vbCrLf & "On=True" & vbCrLf & "Dusk.mpg" & vbCrLf & "Stars.mpg" & vbCrLf)
        program.OnWindow(Sub() player.Playlists = New SubdivisionPlaylists With {.Playlists = "Evening", .CurrentPlaylist = "Evening", .Shuffle = True})
        ' Merged while the player's settings were written within its upload frequency's minutes.
        Dim settings As New IniFile(FolderEIZPlayer & "\Shuffled\" & player.MachineID & ".INI")
        settings.IniWriteValue("Setting", "UploadFrequency", "1440")

        TenMinutesPass()

        Dim merged As String = FolderEIZPlayer & "\Shuffled\Late.set"
        Assert.True(RunningProgram.WaitFor(Function() File.Exists(merged)))
        Dim lines As String() = File.ReadAllLines(merged)
        ' Every line outside the two inserted items keeps its place: the three header lines first,
        ' then Old.mpg.
        Assert.Equal({"[Layer1]", "Layer=3", "On=False", "Old.mpg"}, lines.Take(3).Concat(lines.Skip(5)))
        ' The two playlist items are sorted before comparing, as shuffle leaves their order
        ' random.
        Assert.Equal({"Dusk.mpg", "Stars.mpg"}, lines.Skip(3).Take(2).OrderBy(Function(line) line))
        Assert.True(RunningProgram.WaitFor(Function() Setting(player, "UpdateReady") = "1"))
    End Sub
End Class
