''' <summary>
''' The window's clock: its every-second check of PlayersToUpdate.txt and its ten-minute jobs.
''' </summary>
Public Class ClockTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram
    Private ReadOnly server As ServerProcess = ServerProcess.GetServerProcess()

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    ''' <summary>
    ''' Selects the root, as the preview that the ten-minute tick refreshes first needs a selected
    ''' machine, and sets the clock's count to ten minutes.
    ''' </summary>
    Private Sub TenMinutesPass()
        program.OnWindow(Sub() program.Form.treeViewNetworkStructure.SelectedNode = program.Form.treeViewNetworkStructure.Nodes(0))
        program.SetClockCount(600)
    End Sub

    Private Shared Function Setting(ByVal player As NetworkSubdivision, ByVal key As String) As String
        Return GetValueFromINIFile(FolderEIZPlayer & "\" & player.Name & "\" & player.MachineID & ".INI", "Setting", key)
    End Function

    <Fact>
    Public Sub PlayersToUpdateFlagsEachPlayerWithASchedule()
        Dim scheduled As NetworkSubdivision = program.AddPlayer("Flagged", "127.0.0.1", "Week.sch")
        Dim unscheduled As NetworkSubdivision = program.AddPlayer("Unflagged", "127.0.0.1")
        program.OnWindow(Sub() server.SaveNetworkStructureFile(FilePathNetworkStructure))

        File.WriteAllText(FolderSettings & "\PlayersToUpdate.txt", "")

        Assert.True(RunningProgram.WaitFor(Function() Not File.Exists(FolderSettings & "\PlayersToUpdate.txt") AndAlso Setting(scheduled, "UpdateReady") = "1"))
        Assert.Equal("0", Setting(unscheduled, "UpdateReady"))
    End Sub

    <Fact>
    Public Sub AutoSenseAddsAPlayerWhoseIniAppears()
        Dim root As String = server.mNetworkStructure.RootDivision.Name
        Directory.CreateDirectory(FolderEIZPlayer & "\Sensed")
        File.WriteAllText(FolderEIZPlayer & "\Sensed\" & root & ".Sensed.INI", "[Setting]" & vbCrLf & "Name=" & root & ".Sensed" & vbCrLf & "Type=0" & vbCrLf & "Address=127.0.0.1" & vbCrLf)
        program.OnWindow(Sub() program.Form.chkAutoSense.Checked = True)

        TenMinutesPass()

        Dim sensed As NetworkSubdivision = Nothing
        Assert.True(RunningProgram.WaitFor(Function()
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
        File.WriteAllText(FolderSchedules & "\Day.sch", "08:00,Main.set" & vbCrLf)
        File.WriteAllText(FolderSets & "\Main.set", "[Layer1]" & vbCrLf & "Layer=2" & vbCrLf & "Type=Video" & vbCrLf & "On=False" & vbCrLf & "Old.mpg" & vbCrLf)
        Directory.CreateDirectory(FolderPlaylists & "\Morning")
        File.WriteAllText(FolderPlaylists & "\Morning\Morning.set", "[Layer1]" & vbCrLf & "Layer=2" & vbCrLf & "On=True" & vbCrLf & "Sunrise.mpg" & vbCrLf)
        File.WriteAllText(FilePathPlaylists, "[Merged]" & vbCrLf & "Name=Merged" & vbCrLf & "Playlists=Morning" & vbCrLf & "CurrentPlaylist=Morning" & vbCrLf & "Shuffle=False" & vbCrLf & "Activate=True" & vbCrLf)

        TenMinutesPass()

        Dim merged As String = FolderEIZPlayer & "\Merged\Main.set"
        Assert.True(RunningProgram.WaitFor(Function() File.Exists(merged)))
        Assert.Equal({"[Layer1]", "Layer=2", "Type=Video", "On=False", "Sunrise.mpg", "Old.mpg"}, File.ReadAllLines(merged))
        Assert.True(RunningProgram.WaitFor(Function() Setting(player, "UpdateReady") = "1"))
        Assert.True(RunningProgram.WaitFor(Function() File.ReadAllText(FilePathPlaylists).StartsWith("[System]")))
        Assert.Contains("Name=Merged", File.ReadAllText(FilePathPlaylists))
        Assert.Contains("Name=Merged", File.ReadAllText(FolderWebData & "PlayerStatus.ini"))
    End Sub
End Class
