Imports System.Xml

Public Class SoapMessageTests
    ''' <summary>
    ''' Writes message inside a SoapMessage envelope to a string, reads that string back with a
    ''' fresh SoapMessage and returns the message it found, so each test checks writing and reading
    ''' together. ReadXml must return True or the assertion fails here. With indent True the writer
    ''' puts whitespace between elements, which the reader then has to step over.
    ''' </summary>
    Private Shared Function RoundTrip(ByVal message As Message, Optional ByVal indent As Boolean = False) As Message
        Dim text As New StringWriter
        ' The writer is disposed at End Using, which flushes it; text is read only after that, so
        ' the string holds the whole envelope.
        Using writer As XmlWriter = XmlWriter.Create(text, New XmlWriterSettings With {.Indent = indent})
            Dim envelope As New SoapMessage With {.MessageInfo = message}
            envelope.WriteXml(writer)
        End Using
        Dim read As New SoapMessage
        Assert.True(read.ReadXml(XmlReader.Create(New StringReader(text.ToString()))))
        Return read.MessageInfo
    End Function

    <Fact>
    Public Sub EachMessageKindComesBackAsItself()
        ' Each line sends one message kind through RoundTrip and checks its fields; DirectCast
        ' throws if the reader built another kind, so the cast tests the kind as well as the
        ' field.
        Assert.Equal("boom", DirectCast(RoundTrip(New ErrorMessage With {.Text = "boom"}), ErrorMessage).Text)
        Assert.IsType(Of GetAuthenticateMessage)(RoundTrip(New GetAuthenticateMessage))
        Assert.Equal("c0ffee", DirectCast(RoundTrip(New GetAuthenticateResponseMessage With {.Status = "c0ffee"}), GetAuthenticateResponseMessage).Status)
        Dim status = DirectCast(RoundTrip(New GetServerStatusMessage With {.Username = "ann", .Hash = "h1"}), GetServerStatusMessage)
        Assert.Equal({"ann", "h1"}, {status.Username, status.Hash})
        Assert.Equal("up", DirectCast(RoundTrip(New GetServerStatusResponseMessage With {.Status = "up"}), GetServerStatusResponseMessage).Status)
        Assert.Equal("10.1", DirectCast(RoundTrip(New GetPlayerStatusMessage With {.Address = "10.1"}), GetPlayerStatusMessage).Address)
        Assert.Equal("ok", DirectCast(RoundTrip(New GetPlayerStatusResponseMessage With {.Status = "ok"}), GetPlayerStatusResponseMessage).Status)
        Assert.Equal("P1 @@ hi", DirectCast(RoundTrip(New PushPlayerLogMessage With {.LogMsg = "P1 @@ hi"}), PushPlayerLogMessage).LogMsg)
        Assert.Equal("got", DirectCast(RoundTrip(New PushPlayerLogResponseMessage With {.Status = "got"}), PushPlayerLogResponseMessage).Status)
        Assert.Equal("h2", DirectCast(RoundTrip(New GetNetworkStructureMessage With {.Username = "bo", .Hash = "h2"}), GetNetworkStructureMessage).Hash)
        ' Network structures are compared by the XML NetworkStructureTests.ToXml writes for them,
        ' the sample against what came back, for both the response and the set request.
        Dim expected As String = NetworkStructureTests.ToXml(NetworkStructureTests.Sample())
        Assert.Equal(expected, NetworkStructureTests.ToXml(DirectCast(RoundTrip(New GetNetworkStructureResponseMessage With {.NetworkStructure = NetworkStructureTests.Sample()}), GetNetworkStructureResponseMessage).NetworkStructure))
        Assert.Equal(expected, NetworkStructureTests.ToXml(DirectCast(RoundTrip(New SetNetworkStructureMessage With {.NetworkStructure = NetworkStructureTests.Sample()}), SetNetworkStructureMessage).NetworkStructure))
        Assert.IsType(Of SetNetworkStructureResponseMessage)(RoundTrip(New SetNetworkStructureResponseMessage))
        Dim login = DirectCast(RoundTrip(New GetLoginMessage With {.username = "cy", .password = "pw"}), GetLoginMessage)
        Assert.Equal({"cy", "pw"}, {login.username, login.password})
        Assert.Equal("Success", DirectCast(RoundTrip(New GetLoginResponseMessage With {.Status = "Success"}), GetLoginResponseMessage).Status)
        Assert.Equal("a.jpg", DirectCast(RoundTrip(New GetFileInfoMessage With {.FileName = "a.jpg"}), GetFileInfoMessage).FileName)
        ' FileInfo is filled in after construction, so this needs GetFileInfoResponseMessage to
        ' start with a FileInfo of its own; without one the next line throws.
        Dim info As New GetFileInfoResponseMessage
        info.FileInfo.FileName = "b.jpg"
        Assert.Equal("b.jpg", DirectCast(RoundTrip(info), GetFileInfoResponseMessage).FileInfo.FileName)
        Dim capture = DirectCast(RoundTrip(New GetScreenCaptureMessage With {.FileName = "c.jpg", .Dwell = "9"}), GetScreenCaptureMessage)
        Assert.Equal({"c.jpg", "9"}, {capture.FileName, capture.Dwell})
        Assert.Equal("du", DirectCast(RoundTrip(New GetServerTimeMessage With {.Username = "du"}), GetServerTimeMessage).Username)
        Assert.IsType(Of GetServerTimeResponseMessage)(RoundTrip(New GetServerTimeResponseMessage))
    End Sub

    <Fact>
    Public Sub RequestsWithPlayersComeBackWholeAlsoWhenIndented()
        ' The same requests run unindented and indented, so repeated player elements are also read
        ' with whitespace between them.
        For Each indent As Boolean In {False, True}
            Dim update As New GetUpdatePlayerMessage With {.Username = "ann", .Hash = "h3"}
            update.UpdatePlayer.UpdatePlayerList.AddRange({"Main Server.Hall", "Main Server.Desk"})
            update = DirectCast(RoundTrip(update, indent), GetUpdatePlayerMessage)
            Assert.Equal({"ann", "h3"}, {update.Username, update.Hash})
            ' Assert.Equal compares the lists item by item, so the players must also come back in
            ' the order they were added.
            Assert.Equal({"Main Server.Hall", "Main Server.Desk"}, update.UpdatePlayer.UpdatePlayerList)

            Dim alert As New GetPlayerAlertMessage With {.Username = "ann", .Status = "@START_INSTANT_CRAWL", .Dwell = "20", .Alert = "Leave now"}
            alert.AlertPlayer.PlayerAlertList.AddRange({"Hall", "Desk"})
            alert = DirectCast(RoundTrip(alert, indent), GetPlayerAlertMessage)
            Assert.Equal({"ann", "@START_INSTANT_CRAWL", "20", "Leave now"}, {alert.Username, alert.Status, alert.Dwell, alert.Alert})
            Assert.Equal({"Hall", "Desk"}, alert.AlertPlayer.PlayerAlertList)

            Dim monitor As New GetMonitorControlStatusMessage With {.Username = "ann", .Filename = "Hall.xml"}
            monitor.PlayerList.PlayerAlertList.Add("Main Server.Hall")
            monitor = DirectCast(RoundTrip(monitor, indent), GetMonitorControlStatusMessage)
            Assert.Equal({"ann", "Hall.xml"}, {monitor.Username, monitor.Filename})
            Assert.Equal({"Main Server.Hall"}, monitor.PlayerList.PlayerAlertList)

            ' Time is never set here, yet must come back non-empty: the message fills it in on its
            ' own.
            Dim time = DirectCast(RoundTrip(New GetServerTimeMessage With {.Username = "du", .Hash = "h4"}, indent), GetServerTimeMessage)
            Assert.Equal({"du", "h4"}, {time.Username, time.Hash})
            Assert.NotEmpty(time.Time)
        Next
    End Sub

    <Fact>
    Public Sub AnOtherElementAmongThePlayersIsSkipped()
        ' Two hand-written bodies, the first with unprefixed player elements and the second with
        ' prefixed ones, both with a note element between two players; the reader has to pass over
        ' the note and keep collecting, ending with Hall and Desk only.
        For Each request As String In {"<G:update_player_schedules xmlns:G=""http://www.dalrenor.com""><G:username>ann</G:username><G:hash>h</G:hash><player>Hall</player><note>new</note><player>Desk</player></G:update_player_schedules>",
                                       "<G:send_player_alerts xmlns:G=""http://www.dalrenor.com""><G:username>ann</G:username><G:player>Hall</G:player><G:note>new</G:note><G:player>Desk</G:player></G:send_player_alerts>"}
            Dim envelope As String = "<SOAP:Envelope xmlns:SOAP=""http://schemas.xmlsoap.org/soap/envelope/""><SOAP:Body>" & request & "</SOAP:Body></SOAP:Envelope>"
            Dim read As New SoapMessage
            ' Run apart, so that a reader that never ends fails the test instead of hanging it.
            Dim reading As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() read.ReadXml(XmlReader.Create(New StringReader(envelope))))
            ' Wait returns False if reading has not ended within ten seconds; the task is not
            ' stopped, but the test fails with the message.
            Assert.True(reading.Wait(10000), "the reader did not end")
            ' The body's root element decides the kind, so the players list is taken from
            ' whichever of the two kinds was read.
            Dim players As List(Of String) = If(TypeOf read.MessageInfo Is GetUpdatePlayerMessage, DirectCast(read.MessageInfo, GetUpdatePlayerMessage).UpdatePlayer.UpdatePlayerList, DirectCast(read.MessageInfo, GetPlayerAlertMessage).AlertPlayer.PlayerAlertList)
            Assert.Equal({"Hall", "Desk"}, players)
        Next
    End Sub

    <Fact>
    Public Sub UnknownOrMissingMessageGivesNothing()
        ' A body element from another namespace: ReadXml still returns True, but MessageInfo stays
        ' Nothing.
        Dim unknown As String = "<SOAP:Envelope xmlns:SOAP=""http://schemas.xmlsoap.org/soap/envelope/""><SOAP:Body><x:shutdown xmlns:x=""urn:other""><x:now/></x:shutdown></SOAP:Body></SOAP:Envelope>"
        Dim read As New SoapMessage
        Assert.True(read.ReadXml(XmlReader.Create(New StringReader(unknown))))
        Assert.Null(read.MessageInfo)
        ' Nothing written as the message also reads back as Nothing.
        Assert.Null(RoundTrip(Nothing))
        ' Malformed text is not reported by a False result; the XmlException from the reader comes
        ' out of ReadXml.
        Assert.Throws(Of XmlException)(Function() read.ReadXml(XmlReader.Create(New StringReader("not xml at all"))))
    End Sub

    <Fact>
    Public Sub SendAndReceiveWithNoListenerGivesNothing()
        ' Port 1 on the loopback address normally has no listener, so the connection is refused
        ' and SendAndReceive returns Nothing rather than throwing.
        Assert.Null(SoapMessage.SendAndReceive(New GetAuthenticateMessage, "http://127.0.0.1:1/"))
    End Sub
End Class
