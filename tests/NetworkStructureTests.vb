Imports System.Xml

Public Class NetworkStructureTests
    ''' <summary>
    ''' Builds a three-level tree: a root server, one disabled division, and one player under that
    ''' division. Together with a group, these fill many optional parts of a subdivision, so a round
    ''' trip passes through many branches of the writer and the reader.
    ''' </summary>
    Friend Shared Function Sample() As NetworkStructure
        Dim ns As New NetworkStructure
        ns.Levels.AddRange({"System", "Division 1"})
        ns.Groups.Add(New GroupInformation With {.GroupName = "Morning", .Priority = 2, .ScheduleFile = "Morning.sch"})
        Dim root As New NetworkSubdivision With {.Name = "Main Server", .MachineID = "Main Server", .Address = "127.0.0.1", .ResponseOverdueTime = "30"}
        root.Server = New NetworkServer With {.Address = "127.0.0.1"}
        Dim east As New NetworkSubdivision With {.Name = "East", .MachineID = "Main Server.East", .Enabled = False}
        east.Schedule = New SubdivisionScheduleFile With {.FileName = "East.sch"}
        Dim lobby As New NetworkSubdivision With {.Name = "Lobby", .MachineID = "Main Server.East.Lobby", .Address = "127.0.0.1", .UpdateReady = 1, .UpdateTime = "03:00", .LastCheckInTime = "12/15/2026 21:00:00", .UploadFrequency = "60", .COMPort = NetworkSubdivision.COMPortType.COM3}
        lobby.Player = New NetworkPlayer With {.Address = "127.0.0.1", .Update = New PlayerUpdateDailyTime With {.CheckInTime = "04:30"}}
        lobby.Schedule = New SubdivisionScheduleFile With {.FileName = "Lobby.sch"}
        lobby.Layout = New SubdivisionLayoutFile With {.FileName = "Wide.lay"}
        lobby.Monitor = New MonitorControlFile With {.FileName = "Sharp.xml"}
        lobby.EASSettings = New SubdivisionEASSettings With {.Available = "1"}
        lobby.Playlists = New SubdivisionPlaylists With {.Playlists = "A,B", .CurrentPlaylist = "A", .Thumbnails = "t.png", .Shuffle = True, .Activate = True}
        lobby.GroupNames = New SubdivisionGroupNames
        lobby.GroupNames.GroupNameList.Add("Morning")
        east.Subdivisions.Add(lobby)
        root.Subdivisions.Add(east)
        ns.RootDivision = root
        Return ns
    End Function

    ''' <summary>
    ''' Uses the structure's own WriteXml into a string, so two structures can be compared by their
    ''' text alone.
    ''' </summary>
    Friend Shared Function ToXml(ByVal ns As NetworkStructure) As String
        Dim text As New StringWriter
        Using writer As XmlWriter = XmlWriter.Create(text)
            ns.WriteXml(writer)
        End Using
        Return text.ToString()
    End Function

    <Fact>
    Public Sub StructureWrittenAndReadBackIsTheSame()
        Dim xml As String = ToXml(Sample())
        Dim read As New NetworkStructure
        Assert.True(read.ReadXml(XmlReader.Create(New StringReader(xml))))

        ' Matching text shows that nothing was lost or reordered on reading. The typed casts below
        ' then check that each part comes back as its specific kind, such as the daily update time
        ' or the monitor file, and not just as text.
        Assert.Equal(xml, ToXml(read))
        Dim lobby As NetworkSubdivision = read.RootDivision.Subdivisions(0).Subdivisions(0)
        Assert.False(read.RootDivision.Subdivisions(0).Enabled)
        Assert.Equal("04:30", DirectCast(lobby.Player.Update, PlayerUpdateDailyTime).CheckInTime)
        Assert.Equal(NetworkSubdivision.COMPortType.COM3, lobby.COMPort)
        Assert.Equal("Sharp.xml", DirectCast(lobby.Monitor, MonitorControlFile).FileName)
        Assert.Equal("1", DirectCast(lobby.EASSettings, SubdivisionEASSettings).Available)
        Assert.Equal("Lobby.sch", DirectCast(lobby.Schedule, SubdivisionScheduleFile).FileName)
        Assert.Equal(2, read.Groups(0).Priority)
    End Sub

    <Fact>
    Public Sub APlayerWithNoAddressYetDoesNotRespond()
        ' A new Player has no address to reach, and UpdateStatus reports it as not responding.
        Assert.Equal(Player.Status.HardwareNotResponding, New Player().UpdateStatus())
    End Sub

    <Fact>
    Public Sub ReadingAnotherDocumentGivesFalse()
        ' A document of another shape makes ReadXml return False instead of throwing.
        Assert.False(New NetworkStructure().ReadXml(XmlReader.Create(New StringReader("<System><Name>X</Name></System>"))))
    End Sub

    <Fact>
    Public Sub MachineInformationPropertiesAndFieldsAreOneValue()
        ' Every value set through a named property must read back through its unit-prefixed
        ' counterpart.
        Dim info As New MachineInformation With {.Name = "Lobby", .ID = "A.Lobby", .Type = MachineInformation.MachineType.Division, .IPAddress = "127.0.0.1", .Schedule = "s.sch", .UpdateTime = "03:00", .UpdateReady = 2, .Enabled = True, .EASAvailable = True, .Monitor = "m.xml", .COMPort = NetworkSubdivision.COMPortType.COM2, .ResponseOverdueTime = "5", .LastCheckInTime = "t", .UploadFrequency = "60"}
        Assert.Equal({"Lobby", "A.Lobby", "127.0.0.1", "s.sch", "03:00", "m.xml", "5", "t", "60"},
                     {info.unitName, info.unitID, info.unitAddress, info.unitSchedule, info.unitUpdateTime, info.unitMonitor, info.unitResponseOverdueTime, info.unitLastCheckInTime, info.unitUploadFrequency})
        Assert.Equal(MachineInformation.MachineType.Division, info.unitType)
        Assert.Equal(2, info.unitUpdateReady)
        Assert.True(info.unitEnabled AndAlso info.unitEAS)
        Assert.Equal(NetworkSubdivision.COMPortType.COM2, info.unitCOMPort)
        ' Setting through unitType and reading Type checks that the link also works in that
        ' direction, with Player as the enum's zero value.
        info.unitType = MachineInformation.MachineType.Player
        Assert.Equal(0, CInt(info.Type))
    End Sub
End Class
