Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>
''' A message between the server, its players and dashboards, carried in the body of a SOAP
''' envelope. Each kind is one GARVATRO element whose children are its fields.
''' </summary>
Public Class Message
    Public Const MessageNamespace As String = "http://www.dalrenor.com"

    ''' <summary>
    ''' The element name of each known message, and the CreateFromXml function of its class.
    ''' </summary>
    Private Shared ReadOnly KnownMessages As New Dictionary(Of String, Func(Of XmlReader, Message)) From {
        {"error", AddressOf ErrorMessage.CreateFromXml},
        {"authenticate", AddressOf GetAuthenticateMessage.CreateFromXml},
        {"authenticate_response", AddressOf GetAuthenticateResponseMessage.CreateFromXml},
        {"get_server_status", AddressOf GetServerStatusMessage.CreateFromXml},
        {"get_server_status_response", AddressOf GetServerStatusResponseMessage.CreateFromXml},
        {"get_player_status", AddressOf GetPlayerStatusMessage.CreateFromXml},
        {"get_player_status_response", AddressOf GetPlayerStatusResponseMessage.CreateFromXml},
        {"push_player_log", AddressOf PushPlayerLogMessage.CreateFromXml},
        {"push_player_log_response", AddressOf PushPlayerLogResponseMessage.CreateFromXml},
        {"get_network_structure", AddressOf GetNetworkStructureMessage.CreateFromXml},
        {"get_network_structure_response", AddressOf GetNetworkStructureResponseMessage.CreateFromXml},
        {"set_network_structure", AddressOf SetNetworkStructureMessage.CreateFromXml},
        {"set_network_structure_response", AddressOf SetNetworkStructureResponseMessage.CreateFromXml},
        {"login", AddressOf GetLoginMessage.CreateFromXml},
        {"login_response", AddressOf GetLoginResponseMessage.CreateFromXml},
        {"get_file_info", AddressOf GetFileInfoMessage.CreateFromXml},
        {"get_file_info_response", AddressOf GetFileInfoResponseMessage.CreateFromXml},
        {"get_screen_capture", AddressOf GetScreenCaptureMessage.CreateFromXml},
        {"update_player_schedules", AddressOf GetUpdatePlayerMessage.CreateFromXml},
        {"update_player_schedules_response", AddressOf GetUpdatePlayerResponseMessage.CreateFromXml},
        {"send_player_alerts", AddressOf GetPlayerAlertMessage.CreateFromXml},
        {"send_player_alerts_response", AddressOf GetPlayerAlertResponseMessage.CreateFromXml},
        {"get_player_alert_status", AddressOf GetPlayerAlertStatusMessage.CreateFromXml},
        {"get_player_alert_status_response", AddressOf GetPlayerAlertStatusResponseMessage.CreateFromXml},
        {"send_monitor_control", AddressOf GetMonitorControlStatusMessage.CreateFromXml},
        {"send_monitor_control_response", AddressOf GetMonitorControlResponseMessage.CreateFromXml},
        {"get_server_time", AddressOf GetServerTimeMessage.CreateFromXml},
        {"get_server_time_response", AddressOf GetServerTimeResponseMessage.CreateFromXml}}

    Private ReadOnly mElementName As String

    Public Sub New()
    End Sub

    Protected Sub New(ByVal elementName As String)
        mElementName = elementName
    End Sub

    ''' <summary>
    ''' Reads whichever known message the reader is on. An unknown element is consumed whole and
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Dim create As Func(Of XmlReader, Message) = Nothing
        If xmlReader.MoveToContent() = XmlNodeType.Element AndAlso KnownMessages.TryGetValue(xmlReader.LocalName, create) Then
            Return create(xmlReader)
        End If
        xmlReader.ReadOuterXml()
        Return Nothing
    End Function

    ''' <summary>
    ''' The CreateFromXml of the message classes below: the message read when the reader is on its
    ''' element, else Nothing with the element consumed.
    ''' </summary>
    Protected Shared Function ReadMessage(ByVal xmlReader As XmlReader, ByVal message As Message) As Message
        If xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = message.mElementName AndAlso xmlReader.NamespaceURI = MessageNamespace Then
            If message.ReadXml(xmlReader) Then
                Return message
            End If
            Return Nothing
        End If
        xmlReader.ReadOuterXml()
        Return Nothing
    End Function

    Public Overridable Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
        If mElementName Is Nothing Then Return False
        xmlWriter.WriteStartElement("GARVATRO", mElementName, MessageNamespace)
        WriteFields(xmlWriter)
        xmlWriter.WriteEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Reads the fields of the message element the reader is on, in any order; children that are
    ''' not fields are skipped. False when the reader is not on this message's element.
    ''' </summary>
    Public Overridable Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
        If mElementName Is Nothing OrElse Not (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = mElementName AndAlso xmlReader.NamespaceURI = MessageNamespace) Then
            Return False
        End If
        If xmlReader.IsEmptyElement Then
            xmlReader.Read()
            Return True
        End If
        xmlReader.ReadStartElement()
        While xmlReader.MoveToContent() <> XmlNodeType.EndElement
            If Not (xmlReader.NodeType = XmlNodeType.Element AndAlso ReadField(xmlReader)) Then
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()
        Return True
    End Function

    Protected Overridable Sub WriteFields(ByVal xmlWriter As XmlWriter)
    End Sub

    ''' <summary>
    ''' Reads the field element the reader is on; False when it is not a field of this message.
    ''' </summary>
    Protected Overridable Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        Return False
    End Function

    Protected Shared Sub WriteField(ByVal xmlWriter As XmlWriter, ByVal name As String, ByVal value As String)
        xmlWriter.WriteStartElement("GARVATRO", name, MessageNamespace)
        xmlWriter.WriteString(value)
        xmlWriter.WriteEndElement()
    End Sub
End Class

''' <summary>
''' The SOAP envelope around one message; an envelope with no message has an empty body.
''' </summary>
Public Class SoapMessage
    Public Const EnvelopeNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Public MessageInfo As Message

    Public Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
        xmlWriter.WriteStartElement("SOAP", "Envelope", EnvelopeNamespace)
        xmlWriter.WriteAttributeString("xmlns", "GARVATRO", Nothing, Message.MessageNamespace)
        xmlWriter.WriteStartElement("SOAP", "Body", EnvelopeNamespace)
        If MessageInfo IsNot Nothing Then
            MessageInfo.WriteXml(xmlWriter)
        End If
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Reads the envelope the reader is on; MessageInfo is the body's first message, or Nothing
    ''' when the body is empty or holds an unknown element. Malformed XML throws XmlException.
    ''' </summary>
    Public Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
        MessageInfo = Nothing
        If Not (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "Envelope" AndAlso xmlReader.NamespaceURI = EnvelopeNamespace) Then
            Return False
        End If
        If xmlReader.IsEmptyElement Then Return True
        xmlReader.ReadStartElement()
        While xmlReader.MoveToContent() <> XmlNodeType.EndElement
            If xmlReader.LocalName = "Body" AndAlso xmlReader.NamespaceURI = EnvelopeNamespace AndAlso Not xmlReader.IsEmptyElement Then
                xmlReader.ReadStartElement()
                While xmlReader.MoveToContent() <> XmlNodeType.EndElement
                    If xmlReader.NodeType = XmlNodeType.Element AndAlso MessageInfo Is Nothing Then
                        MessageInfo = Message.CreateFromXml(xmlReader)
                    Else
                        xmlReader.ReadOuterXml()
                    End If
                End While
                xmlReader.ReadEndElement()
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Posts the message in an envelope to url and reads the reply's message; Nothing when no
    ''' reply comes or it holds no known message.
    ''' </summary>
    Public Shared Function SendAndReceive(ByVal message As Message, ByVal url As String) As Message
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "text/xml; charset=""utf-8"""
            request.Headers.Add("SOAPAction", """""")
            Dim envelope As New SoapMessage
            envelope.MessageInfo = message
            Using requestStream As Stream = request.GetRequestStream()
                Using xmlWriter As XmlWriter = XmlWriter.Create(requestStream)
                    envelope.WriteXml(xmlWriter)
                End Using
            End Using
            Using response As WebResponse = request.GetResponse()
                Dim settings As New XmlReaderSettings()
                settings.XmlResolver = Nothing
                Using xmlReader As XmlReader = XmlReader.Create(response.GetResponseStream(), settings)
                    Dim reply As New SoapMessage
                    reply.ReadXml(xmlReader)
                    Return reply.MessageInfo
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

Public Class ErrorMessage
    Inherits Message

    Public Text As String

    Public Sub New()
        MyBase.New("error")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New ErrorMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "text", Text)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "text" Then Return False
        Text = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

''' <summary>
''' A message whose only field is a status text; the replies below share it.
''' </summary>
Public MustInherit Class StatusMessage
    Inherits Message

    Public Status As String

    Protected Sub New(ByVal elementName As String)
        MyBase.New(elementName)
    End Sub

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "status", Status)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "status" Then Return False
        Status = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

''' <summary>
''' A request signed with a user's name and the hash of the password and the last challenge.
''' </summary>
Public MustInherit Class SignedMessage
    Inherits Message

    Public Username As String
    Public Hash As String

    Protected Sub New(ByVal elementName As String)
        MyBase.New(elementName)
    End Sub

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        If Username IsNot Nothing Then WriteField(xmlWriter, "username", Username)
        If Hash IsNot Nothing Then WriteField(xmlWriter, "hash", Hash)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        Select Case xmlReader.LocalName
            Case "username"
                Username = xmlReader.ReadElementContentAsString()
            Case "hash"
                Hash = xmlReader.ReadElementContentAsString()
            Case Else
                Return False
        End Select
        Return True
    End Function
End Class

Public Class GetAuthenticateMessage
    Inherits Message

    Public Sub New()
        MyBase.New("authenticate")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetAuthenticateMessage)
    End Function
End Class

''' <summary>
''' Status is the challenge that the next signed request hashes.
''' </summary>
Public Class GetAuthenticateResponseMessage
    Inherits StatusMessage

    Public Sub New()
        MyBase.New("authenticate_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetAuthenticateResponseMessage)
    End Function
End Class

Public Class GetServerStatusMessage
    Inherits SignedMessage

    Public Sub New()
        MyBase.New("get_server_status")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetServerStatusMessage)
    End Function
End Class

Public Class GetServerStatusResponseMessage
    Inherits StatusMessage

    Public Sub New()
        MyBase.New("get_server_status_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetServerStatusResponseMessage)
    End Function
End Class

Public Class GetPlayerStatusMessage
    Inherits Message

    Public Address As String

    Public Sub New()
        MyBase.New("get_player_status")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetPlayerStatusMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        If Address IsNot Nothing Then WriteField(xmlWriter, "address", Address)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "address" Then Return False
        Address = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

Public Class GetPlayerStatusResponseMessage
    Inherits StatusMessage

    Public Sub New()
        MyBase.New("get_player_status_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetPlayerStatusResponseMessage)
    End Function
End Class

''' <summary>
''' LogMsg is "ID @@ text": the text goes to that player's log file.
''' </summary>
Public Class PushPlayerLogMessage
    Inherits Message

    Public LogMsg As String

    Public Sub New()
        MyBase.New("push_player_log")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New PushPlayerLogMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "log", LogMsg)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "log" Then Return False
        LogMsg = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

Public Class PushPlayerLogResponseMessage
    Inherits StatusMessage

    Public Sub New()
        MyBase.New("push_player_log_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New PushPlayerLogResponseMessage)
    End Function
End Class

Public Class GetNetworkStructureMessage
    Inherits SignedMessage

    Public Sub New()
        MyBase.New("get_network_structure")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetNetworkStructureMessage)
    End Function
End Class

''' <summary>
''' A message that carries a whole network structure in its own XML.
''' </summary>
Public MustInherit Class NetworkStructureMessage
    Inherits Message

    Public NetworkStructure As NetworkStructure

    Protected Sub New(ByVal elementName As String)
        MyBase.New(elementName)
    End Sub

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        If NetworkStructure IsNot Nothing Then NetworkStructure.WriteXml(xmlWriter)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "network_structure" Then Return False
        NetworkStructure = New NetworkStructure
        Return NetworkStructure.ReadXml(xmlReader)
    End Function
End Class

Public Class GetNetworkStructureResponseMessage
    Inherits NetworkStructureMessage

    Public Sub New()
        MyBase.New("get_network_structure_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetNetworkStructureResponseMessage)
    End Function
End Class

Public Class SetNetworkStructureMessage
    Inherits NetworkStructureMessage

    Public Sub New()
        MyBase.New("set_network_structure")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New SetNetworkStructureMessage)
    End Function
End Class

Public Class SetNetworkStructureResponseMessage
    Inherits Message

    Public Sub New()
        MyBase.New("set_network_structure_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New SetNetworkStructureResponseMessage)
    End Function
End Class

Public Class GetLoginMessage
    Inherits Message

    Public username As String
    Public password As String

    Public Sub New()
        MyBase.New("login")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetLoginMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "username", username)
        WriteField(xmlWriter, "password", password)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        Select Case xmlReader.LocalName
            Case "username"
                username = xmlReader.ReadElementContentAsString()
            Case "password"
                password = xmlReader.ReadElementContentAsString()
            Case Else
                Return False
        End Select
        Return True
    End Function
End Class

''' <summary>
''' Status is "Success" or "Failure".
''' </summary>
Public Class GetLoginResponseMessage
    Inherits StatusMessage

    Public Sub New()
        MyBase.New("login_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetLoginResponseMessage)
    End Function
End Class

''' <summary>
''' A file as a player reports it.
''' </summary>
Public Class RemoteFileInfo
    Public FileName As String
End Class

Public Class GetFileInfoMessage
    Inherits Message

    Public FileName As String

    Public Sub New()
        MyBase.New("get_file_info")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetFileInfoMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "filename", FileName)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "filename" Then Return False
        FileName = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

Public Class GetFileInfoResponseMessage
    Inherits Message

    Public FileInfo As New RemoteFileInfo

    Public Sub New()
        MyBase.New("get_file_info_response")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetFileInfoResponseMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "filename", FileInfo.FileName)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        If xmlReader.LocalName <> "filename" Then Return False
        FileInfo.FileName = xmlReader.ReadElementContentAsString()
        Return True
    End Function
End Class

''' <summary>
''' Asks a player to save its screen as FileName after Dwell seconds.
''' </summary>
Public Class GetScreenCaptureMessage
    Inherits Message

    Public FileName As String
    Public Dwell As String

    Public Sub New()
        MyBase.New("get_screen_capture")
    End Sub

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        Return ReadMessage(xmlReader, New GetScreenCaptureMessage)
    End Function

    Protected Overrides Sub WriteFields(ByVal xmlWriter As XmlWriter)
        WriteField(xmlWriter, "filename", FileName)
        WriteField(xmlWriter, "dwell", Dwell)
    End Sub

    Protected Overrides Function ReadField(ByVal xmlReader As XmlReader) As Boolean
        Select Case xmlReader.LocalName
            Case "filename"
                FileName = xmlReader.ReadElementContentAsString()
            Case "dwell"
                Dwell = xmlReader.ReadElementContentAsString()
            Case Else
                Return False
        End Select
        Return True
    End Function
End Class

''' <summary>
''' A line for the activity log, reported by the server's worker.
''' </summary>
Public Class ProgressMessage
    Public MsgString As String
End Class

''' <summary>
''' Reported when the network structure has changed: the tree is loaded again.
''' </summary>
Public Class NetworkStructureUpdatedProgressMessage
    Inherits ProgressMessage
End Class

''' <summary>
''' The state of one asynchronous HTTP request: the response read 1024 bytes at a time.
''' </summary>
Public Class RequestState
    Public requestData As New System.Text.StringBuilder
    Public BufferRead(1023) As Byte
    Public request As HttpWebRequest
    Public response As HttpWebResponse
    Public streamResponse As Stream
End Class
