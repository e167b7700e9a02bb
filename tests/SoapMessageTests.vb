Imports System.Xml

Public Class SoapMessageTests
    Private Shared Function RoundTrip(ByVal message As Message) As Message
        Dim text As New StringWriter
        Using writer As XmlWriter = XmlWriter.Create(text)
            Dim envelope As New SoapMessage With {.MessageInfo = message}
            envelope.WriteXml(writer)
        End Using
        Dim read As New SoapMessage
        Assert.True(read.ReadXml(XmlReader.Create(New StringReader(text.ToString()))))
        Return read.MessageInfo
    End Function

    <Fact>
    Public Sub EachMessageKindComesBackAsItself()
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
        Dim expected As String = NetworkStructureTests.ToXml(NetworkStructureTests.Sample())
        Assert.Equal(expected, NetworkStructureTests.ToXml(DirectCast(RoundTrip(New GetNetworkStructureResponseMessage With {.NetworkStructure = NetworkStructureTests.Sample()}), GetNetworkStructureResponseMessage).NetworkStructure))
        Assert.Equal(expected, NetworkStructureTests.ToXml(DirectCast(RoundTrip(New SetNetworkStructureMessage With {.NetworkStructure = NetworkStructureTests.Sample()}), SetNetworkStructureMessage).NetworkStructure))
        Assert.IsType(Of SetNetworkStructureResponseMessage)(RoundTrip(New SetNetworkStructureResponseMessage))
        Dim login = DirectCast(RoundTrip(New GetLoginMessage With {.username = "cy", .password = "pw"}), GetLoginMessage)
        Assert.Equal({"cy", "pw"}, {login.username, login.password})
        Assert.Equal("Success", DirectCast(RoundTrip(New GetLoginResponseMessage With {.Status = "Success"}), GetLoginResponseMessage).Status)
        Assert.Equal("a.jpg", DirectCast(RoundTrip(New GetFileInfoMessage With {.FileName = "a.jpg"}), GetFileInfoMessage).FileName)
        Dim info As New GetFileInfoResponseMessage
        info.FileInfo.FileName = "b.jpg"
        Assert.Equal("b.jpg", DirectCast(RoundTrip(info), GetFileInfoResponseMessage).FileInfo.FileName)
        Dim capture = DirectCast(RoundTrip(New GetScreenCaptureMessage With {.FileName = "c.jpg", .Dwell = "9"}), GetScreenCaptureMessage)
        Assert.Equal({"c.jpg", "9"}, {capture.FileName, capture.Dwell})
        Assert.Equal("du", DirectCast(RoundTrip(New GetServerTimeMessage With {.Username = "du"}), GetServerTimeMessage).Username)
        Assert.IsType(Of GetServerTimeResponseMessage)(RoundTrip(New GetServerTimeResponseMessage))
    End Sub

    <Fact>
    Public Sub UnknownOrMissingMessageGivesNothing()
        Dim unknown As String = "<SOAP:Envelope xmlns:SOAP=""http://schemas.xmlsoap.org/soap/envelope/""><SOAP:Body><x:shutdown xmlns:x=""urn:other""><x:now/></x:shutdown></SOAP:Body></SOAP:Envelope>"
        Dim read As New SoapMessage
        Assert.True(read.ReadXml(XmlReader.Create(New StringReader(unknown))))
        Assert.Null(read.MessageInfo)
        Assert.Null(RoundTrip(Nothing))
        Assert.Throws(Of XmlException)(Function() read.ReadXml(XmlReader.Create(New StringReader("not xml at all"))))
    End Sub

    <Fact>
    Public Sub SendAndReceiveWithNoListenerGivesNothing()
        Assert.Null(SoapMessage.SendAndReceive(New GetAuthenticateMessage, "http://127.0.0.1:1/"))
    End Sub
End Class
