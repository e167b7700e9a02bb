''' <summary>
''' Starts its own program instead of using the shared fixture, because it must edit the EAS
''' settings file before the start and close the window at the end. It then checks the loaded event
''' list and the 32-character challenge that the HTTP service returns. It also checks the
''' first-start tree, the selected object and the seven pages. Finally it adds a player and checks
''' that closing writes the structure, the settings and that player's INI file.
''' </summary>
Public Class ProgramStartTests
    <Fact>
    Public Sub StartsAnswersAndLeavesItsFilesWhenClosed()
        Dim settings As String = Path.Combine(RunningProgram.StartupFolder, "Application", "Settings")
        ' The EAS event list is read from its settings file, here one whose first line starts the list.
        Dim events As String = Path.Combine(settings, "MXEASSettings.INI")
        Dim shipped As String = File.ReadAllText(events)
        ' Leading comment lines are dropped, so the event list starts on the file's first line.
        ' The shipped text is written back once the start has returned.
        File.WriteAllLines(events, File.ReadAllLines(events).SkipWhile(Function(line) line.StartsWith(";")))
        Dim program As RunningProgram
        Try
            program = New RunningProgram()
        Finally
            File.WriteAllText(events, shipped)
        End Try
        Assert.Contains("TOR", program.Form.lstEASEvents.Items.Cast(Of String)())

        Dim reply As String = RunningProgram.Post("<GARVATRO:authenticate xmlns:GARVATRO=""http://www.dalrenor.com""/>")
        Dim challenge As String = System.Text.RegularExpressions.Regex.Match(reply, "<GARVATRO:status>([0-9a-f]*)</GARVATRO:status>").Groups(1).Value
        Assert.Equal(32, challenge.Length)
        program.OnWindow(Sub()
                             Assert.Equal("Main Server", program.Form.treeViewNetworkStructure.Nodes(0).Text)
                             Assert.Equal("Main Server", DirectCast(program.Form.propPlayer.SelectedObject, MachineInformation).Name)
                             Assert.Equal(7, program.Form.TabMainForm.TabPages.Count)
                             Dim lobby As New NetworkSubdivision With {.Name = "Lobby", .MachineID = "Main Server.Lobby", .Address = "127.0.0.1"}
                             lobby.Player = New NetworkPlayer With {.Address = "127.0.0.1"}
                             ' The player is added on the window's thread, so that closing saves
                             ' it along with the structure.
                             ServerProcess.GetServerProcess().mNetworkStructure.RootDivision.Subdivisions.Add(lobby)
                         End Sub)

        program.Close()
        Assert.True(File.Exists(Path.Combine(settings, "NetworkStructure.xml")))
        Assert.True(File.Exists(Path.Combine(settings, "Settings.xml")))
        Assert.Contains("<name>Lobby</name>", File.ReadAllText(Path.Combine(settings, "NetworkStructure.xml")))
        ' The INI file sits in a folder named after the player, under a file name made from its
        ' machine ID.
        Assert.Equal("127.0.0.1", New IniFile(Path.Combine(RunningProgram.StartupFolder, "Application", "EIZPlayer", "Lobby", "Main Server.Lobby.INI")).IniReadValue("Setting", "Address"))
    End Sub
End Class
