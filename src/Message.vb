' Serializes a family of Message subclasses to and from XML elements in one namespace, each
' identified by its root element's local name. Every message class pairs a Shared CreateFromXml
' factory, which checks the root element and hands the reader to ReadXml, with WriteXml and
' ReadXml overrides. Repeated player elements are gathered by UpdatePlayer and PlayerAlert, which
' read sibling elements up to the enclosing closing tag and leave that tag for the caller. The
' alert response and status messages write their body from the shared
' MainForm.cllAlertPlayerStatus dictionary and, when read, skip their whole element. Each ReadXml
' that keeps data reads child elements in the fixed order its WriteXml emits them.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Xml


''' <summary>
''' Request carrying a user name, a hash and a list of player names, under the root element
''' update_player_schedules.
''' </summary>
Public Class GetUpdatePlayerMessage
	Inherits Message

	''' <summary>
	''' Set from the username child on read; stays Nothing when that child is absent.
	''' </summary>
	Public Username As String
	Public Hash As String
       ''' <summary>
       ''' Created up front so WriteXml can enumerate an empty list when nothing was read or added;
       ''' ReadXml replaces it with a fresh instance when player elements are present.
       ''' </summary>
       Public UpdatePlayer As New UpdatePlayer

       ''' <summary>
       ''' MoveToContent first skips whitespace, comments and processing instructions. A matching
       ''' root is read by ReadXml; any other element is skipped whole with ReadOuterXml and Nothing
       ''' is returned, so either way the reader ends up past the current element.
       ''' </summary>
       Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "update_player_schedules" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               Dim message As New GetUpdatePlayerMessage()
               If message.ReadXml(xmlReader) Then
                   Return message
               End If

               Return Nothing
           Else
               xmlReader.ReadOuterXml()
               Return Nothing
           End If
       End Function

       Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           ' Every element is written with the GARVATRO prefix, bound to the namespace URI the
           ' readers compare against.
           xmlWriter.WriteStartElement("GARVATRO", "update_player_schedules", "http://www.dalrenor.com")
           xmlWriter.WriteStartElement("GARVATRO", "username", "http://www.dalrenor.com")
           xmlWriter.WriteString(Username)
           xmlWriter.WriteEndElement()
           xmlWriter.WriteStartElement("GARVATRO", "hash", "http://www.dalrenor.com")
           xmlWriter.WriteString(Hash)
           xmlWriter.WriteEndElement()
           ' Player elements are written without the GARVATRO prefix; ReadXml and
           ' UpdatePlayer.ReadXml match them by local name only, so they still read back.
           For Each strPlayer As String In UpdatePlayer.UpdatePlayerList
               xmlWriter.WriteElementString("player", strPlayer)
           Next

           xmlWriter.WriteEndElement()
           Return True
       End Function

       ''' <summary>
       ''' Reads children positionally: username, then hash, then a run of player elements, then the
       ''' closing tag. A child out of this order is left unread, so ReadEndElement meets an element
       ''' instead of the closing tag and throws XmlException. Returns True whenever it does not
       ''' throw, including when the root does not match, in which case no element is consumed.
       ''' </summary>
       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "update_player_schedules" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               xmlReader.ReadStartElement()
               ' Children are only read when the first content node after the start tag is an
               ' element; an immediate closing tag goes straight to ReadEndElement.
               If xmlReader.MoveToContent() = XmlNodeType.Element Then
                   If (xmlReader.LocalName = "username" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                       Me.Username = xmlReader.ReadElementContentAsString()
                   End If

                   ' MoveToContent is needed here because ReadElementContentAsString left the
                   ' reader on whatever follows username, possibly whitespace.
                   If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "hash" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                       Me.Hash = xmlReader.ReadElementContentAsString()
                   End If

                   ' No MoveToContent follows hash, so one whitespace node is stepped over here;
                   ' otherwise the LocalName test below would see the empty name of that
                   ' whitespace and miss the players.
                   If (xmlReader.LocalName = "" AndAlso xmlReader.NodeType = XmlNodeType.Whitespace) Then
                       xmlReader.Read()
                   End If

                   ' Example: with two player elements holding p1 and p2, UpdatePlayer.ReadXml
                   ' adds "p1" then "p2" and stops on the closing update_player_schedules tag,
                   ' which ReadEndElement then consumes.
                   If (xmlReader.LocalName = "player") Then
                       ' A fresh instance drops names already in the list, so the result holds
                       ' only the elements just read.
                       UpdatePlayer = New UpdatePlayer
                       UpdatePlayer.ReadXml(xmlReader)
                   End If

               End If

               ' The reader must be on the closing root tag here; any unread child makes this
               ' throw.
               xmlReader.ReadEndElement()
           End If
           Return True
       End Function

   End Class

   ''' <summary>
   ''' Response to update_player_schedules with no body: WriteXml emits an empty root element and
   ''' ReadXml skips it.
   ''' </summary>
   Public Class GetUpdatePlayerResponseMessage
       Inherits Message

       Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "update_player_schedules_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               Dim message As New GetUpdatePlayerResponseMessage()
               If message.ReadXml(xmlReader) Then
                   Return message
               End If

               Return Nothing

           Else
               xmlReader.ReadOuterXml()
               Return Nothing
           End If
       End Function

       Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("GARVATRO", "update_player_schedules_response", "http://www.dalrenor.com")
           xmlWriter.WriteEndElement()
           Return True
       End Function

       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "update_player_schedules_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               ' ReadOuterXml consumes the root together with its content, so any children sent
               ' with the response are discarded.
               xmlReader.ReadOuterXml()
           End If
           Return True
       End Function

   End Class


#Region "May not be usefull"


   ''' <summary>
   ''' Collects the text of consecutive player elements into UpdatePlayerList.
   ''' </summary>
   Public Class UpdatePlayer
       Public UpdatePlayerList As New List(Of String)

       ''' <summary>
       ''' Precondition: the reader is on the first player element. It loops, with MoveToContent
       ''' skipping whitespace, until the enclosing element's closing tag, and returns True with
       ''' that tag still unread so the caller's ReadEndElement can consume it. Otherwise the
       ''' current node is skipped with ReadOuterXml and False is returned.
       ''' </summary>
       Public Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "player") Then
               Do While xmlReader.MoveToContent() <> XmlNodeType.EndElement
                   If (xmlReader.NodeType = XmlNodeType.Element) Then
                       If (xmlReader.LocalName = "player") Then
                           If (xmlReader.NodeType = XmlNodeType.Whitespace) Then
                               xmlReader.Read()
                           End If
                           Dim Value As String = xmlReader.ReadElementContentAsString()

                           UpdatePlayerList.Add(Value)

                       Else
                           ' Any other element is skipped with its subtree.
                           xmlReader.ReadOuterXml()
                       End If

                   ElseIf (xmlReader.NodeType = XmlNodeType.Text) Then
                       ' A loose text node is stepped over; the node after it is read as a player
                       ' if it has that name and skipped otherwise.
                       xmlReader.Read()
                       If (xmlReader.LocalName = "player") Then
                           Dim Value As String = xmlReader.ReadElementContentAsString()


                           UpdatePlayerList.Add(Value)

                       Else
                           xmlReader.ReadOuterXml()
                       End If

                   ElseIf (xmlReader.NodeType = XmlNodeType.Whitespace) Then
                       xmlReader.Read()

                   ElseIf (xmlReader.LocalName = "") Then
                       ' A content node with an empty local name is handled like text: step past
                       ' it, then read or skip what follows.
                       xmlReader.Read()

                       If (xmlReader.LocalName = "player") Then
                           UpdatePlayerList.Add(xmlReader.ReadElementContentAsString())
                       Else
                           xmlReader.ReadOuterXml()
                       End If

                   Else
                       xmlReader.ReadOuterXml()
                   End If
               Loop
               Return True
           End If

           xmlReader.ReadOuterXml()
           Return False
       End Function

       ''' <summary>
       ''' Writes an empty update_player_schedules element with no prefix and none of
       ''' UpdatePlayerList; GetUpdatePlayerMessage.WriteXml writes the list itself.
       ''' </summary>
       Public Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("update_player_schedules")

           xmlWriter.WriteEndElement()
           Return True
       End Function


   End Class


#End Region

#Region "------------------------------------------------------ Player Alert"

   ''' <summary>
   ''' Request that sends an alert to a set of players: user name, status, dwell, alert text and
   ''' player names, under the root send_player_alerts.
   ''' </summary>
   Public Class GetPlayerAlertMessage
       Inherits Message

       Public Username As String
       Public Status As String
       ''' <summary>
       ''' Replaced on read; after ReadXml its status and alert fields hold this message's Status
       ''' and Alert.
       ''' </summary>
       Public AlertPlayer As New PlayerAlert
       Public Alert As String
       Public Dwell As String

	Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
		If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_player_alerts" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
			Dim message As New GetPlayerAlertMessage()
			If message.ReadXml(xmlReader) Then
				Return message
			End If

			Return Nothing
		Else
			xmlReader.ReadOuterXml()
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Writes username, status, dwell, alert and then each player, all under the GARVATRO prefix,
	''' in the order ReadXml expects.
	''' </summary>
	Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
		xmlWriter.WriteStartElement("GARVATRO", "send_player_alerts", "http://www.dalrenor.com")
		xmlWriter.WriteStartElement("GARVATRO", "username", "http://www.dalrenor.com")
		xmlWriter.WriteString(Username)
           xmlWriter.WriteEndElement()
           xmlWriter.WriteStartElement("GARVATRO", "status", "http://www.dalrenor.com")
           xmlWriter.WriteString(Status)
           xmlWriter.WriteEndElement()
           xmlWriter.WriteStartElement("GARVATRO", "dwell", "http://www.dalrenor.com")
           xmlWriter.WriteString(Dwell)
           xmlWriter.WriteEndElement()
           xmlWriter.WriteStartElement("GARVATRO", "alert", "http://www.dalrenor.com")
           xmlWriter.WriteString(Alert)
           xmlWriter.WriteEndElement()
           For Each strPlayer As String In AlertPlayer.PlayerAlertList
               xmlWriter.WriteElementString("GARVATRO", "player", "http://www.dalrenor.com", strPlayer)
           Next
           xmlWriter.WriteEndElement()
           Return True
       End Function

       ''' <summary>
       ''' Reads children positionally in the order username, status, dwell, alert, player run; the
       ''' first three are matched by local name and namespace, alert and player by local name only.
       ''' As in GetUpdatePlayerMessage.ReadXml, an out-of-order child is left unread and
       ''' ReadEndElement then throws XmlException; a missing child leaves its field unchanged.
       ''' </summary>
       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_player_alerts" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               xmlReader.ReadStartElement()
               If xmlReader.MoveToContent() = XmlNodeType.Element Then
                   If (xmlReader.LocalName = "username" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                       Me.Username = xmlReader.ReadElementContentAsString()
                   End If
                   If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "status" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                       Me.Status = xmlReader.ReadElementContentAsString()
                   End If
                   If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "dwell" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                       Me.Dwell = xmlReader.ReadElementContentAsString()
                   End If

                   ' Steps over one whitespace node left after dwell, because the alert check
                   ' below tests LocalName without calling MoveToContent first.
                   If (xmlReader.LocalName = "" AndAlso xmlReader.NodeType = XmlNodeType.Whitespace) Then
                       xmlReader.Read()
                   End If


                   If (xmlReader.LocalName = "alert") Then
                       Me.Alert = xmlReader.ReadElementContentAsString()
                   End If

                   ' MoveToContent here keeps whitespace after alert from hiding the first player
                   ' element.
                   If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "player") Then
                       AlertPlayer = New PlayerAlert
                       AlertPlayer.ReadXml(xmlReader)
                       ' Copied after the player run so the PlayerAlert carries the status and
                       ' alert read above.
                       AlertPlayer.status = Status
                       AlertPlayer.alert = Alert
                   End If

               End If

               xmlReader.ReadEndElement()
           End If
           Return True
       End Function

   End Class

''' <summary>
''' Response to send_player_alerts whose body is built from MainForm.cllAlertPlayerStatus at write
''' time rather than from fields of this object.
''' </summary>
Public Class GetPlayerAlertResponseMessage
	Inherits Message


       Public AlertPlayerList As PlayerAlertStatus = Nothing

	Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
		If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_player_alerts_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
			Dim message As New GetPlayerAlertResponseMessage()
			If message.ReadXml(xmlReader) Then
				Return message
			End If

			Return Nothing

		Else
			xmlReader.ReadOuterXml()
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Each pair of the shared name-to-status dictionary becomes a player element with name and
	''' status children, in the dictionary's enumeration order; this is the element shape
	''' PlayerAlertStatus reads and writes.
	''' </summary>
	Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
		xmlWriter.WriteStartElement("GARVATRO", "send_player_alerts_response", "http://www.dalrenor.com")

           Dim dictStatuses As Dictionary(Of String, String)
           dictStatuses = MainForm.cllAlertPlayerStatus

           ' When the dictionary is Nothing only the empty root element is written.
           If dictStatuses IsNot Nothing Then
               For Each kvp As KeyValuePair(Of String, String) In dictStatuses
                   ' Example: entries A mapped to On and B mapped to Off give two player elements,
                   ' name A with status On, then name B with status Off.
                   xmlWriter.WriteStartElement("player")
                   xmlWriter.WriteElementString("name", kvp.Key)
                   xmlWriter.WriteElementString("status", kvp.Value)
                   xmlWriter.WriteEndElement()
               Next
           End If

		xmlWriter.WriteEndElement()
		Return True
	End Function

	''' <summary>
	''' Skips the whole response element, so a read message carries no data; a non-matching element
	''' is left unread.
	''' </summary>
	Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
		If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_player_alerts_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
			xmlReader.ReadOuterXml()
		End If
		Return True
	End Function

End Class

   ''' <summary>
   ''' Request under the root get_player_alert_status whose body, like
   ''' GetPlayerAlertResponseMessage's, comes from MainForm.cllAlertPlayerStatus.
   ''' </summary>
   Public Class GetPlayerAlertStatusMessage
       Inherits Message


       Public AlertPlayerList As PlayerAlertStatus = Nothing

       Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_player_alert_status" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               Dim message As New GetPlayerAlertStatusMessage()
               If message.ReadXml(xmlReader) Then
                   Return message
               End If

               Return Nothing

           Else
               xmlReader.ReadOuterXml()
               Return Nothing
           End If
       End Function

       Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("GARVATRO", "get_player_alert_status", "http://www.dalrenor.com")

           Dim dictStatuses As Dictionary(Of String, String)
           dictStatuses = MainForm.cllAlertPlayerStatus

           If dictStatuses IsNot Nothing Then
               For Each kvp As KeyValuePair(Of String, String) In dictStatuses
                   xmlWriter.WriteStartElement("player")
                   xmlWriter.WriteElementString("name", kvp.Key)
                   xmlWriter.WriteElementString("status", kvp.Value)
                   xmlWriter.WriteEndElement()
               Next
           End If

           xmlWriter.WriteEndElement()
           Return True
       End Function

       ''' <summary>
       ''' Reading consumes the element and keeps none of its player entries.
       ''' </summary>
       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_player_alert_status" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               xmlReader.ReadOuterXml()
           End If
           Return True
       End Function

   End Class

   ''' <summary>
   ''' Response under the root get_player_alert_status_response.
   ''' </summary>
   Public Class GetPlayerAlertStatusResponseMessage
       Inherits Message


       Public AlertPlayerList As PlayerAlertStatus = Nothing

       Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_player_alert_status_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               Dim message As New GetPlayerAlertStatusResponseMessage()
               If message.ReadXml(xmlReader) Then
                   Return message
               End If

               Return Nothing

           Else
               xmlReader.ReadOuterXml()
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' Serializes the same shared dictionary as GetPlayerAlertStatusMessage, so the two bodies
       ''' differ only in root name.
       ''' </summary>
       Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("GARVATRO", "get_player_alert_status_response", "http://www.dalrenor.com")

           Dim dictStatuses As Dictionary(Of String, String)
           dictStatuses = MainForm.cllAlertPlayerStatus

           If dictStatuses IsNot Nothing Then
               For Each kvp As KeyValuePair(Of String, String) In dictStatuses
                   xmlWriter.WriteStartElement("player")
                   xmlWriter.WriteElementString("name", kvp.Key)
                   xmlWriter.WriteElementString("status", kvp.Value)
                   xmlWriter.WriteEndElement()
               Next
           End If

           xmlWriter.WriteEndElement()
           Return True
       End Function

       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_player_alert_status_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               xmlReader.ReadOuterXml()
           End If
           Return True
       End Function

   End Class

   ''' <summary>
   ''' Holds player names for alert and monitor-control messages; status and alert are set by those
   ''' callers after ReadXml and are never read from XML here.
   ''' </summary>
   Public Class PlayerAlert
       Public PlayerAlertList As New List(Of String)
       Public status As String
       Public alert As String
       ''' <summary>
       ''' Same loop as UpdatePlayer.ReadXml: starts on the first player element, adds each player's
       ''' text, returns True on the enclosing closing tag without consuming it, and on a wrong
       ''' starting node skips it and returns False.
       ''' </summary>
       Public Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "player") Then
               Do While xmlReader.MoveToContent() <> XmlNodeType.EndElement
                   If (xmlReader.NodeType = XmlNodeType.Element) Then
                       If (xmlReader.LocalName = "player") Then
                           If (xmlReader.NodeType = XmlNodeType.Whitespace) Then
                               xmlReader.Read()
                           End If
                           Dim Value As String = xmlReader.ReadElementContentAsString()

                           PlayerAlertList.Add(Value)

                       ElseIf (xmlReader.LocalName = "alert") Then
                           ' An alert element among the players is read through so the loop
                           ' advances past it.
                           Dim Value As String = xmlReader.ReadElementContentAsString()

                       Else
                           ' Any other element is skipped with its subtree.
                           xmlReader.ReadOuterXml()
                       End If

                   ElseIf (xmlReader.NodeType = XmlNodeType.Text) Then
                       xmlReader.Read()
                       If (xmlReader.LocalName = "player") Then
                           Dim Value As String = xmlReader.ReadElementContentAsString()


                           PlayerAlertList.Add(Value)

                       Else
                           xmlReader.ReadOuterXml()
                       End If

                   ElseIf (xmlReader.NodeType = XmlNodeType.Whitespace) Then
                       xmlReader.Read()

                   ElseIf (xmlReader.LocalName = "") Then
                       xmlReader.Read()

                       If (xmlReader.LocalName = "player") Then
                           PlayerAlertList.Add(xmlReader.ReadElementContentAsString())
                       Else
                           xmlReader.ReadOuterXml()
                       End If

                   Else
                       xmlReader.ReadOuterXml()
                   End If
               Loop
               Return True
           End If

           xmlReader.ReadOuterXml()
           Return False
       End Function


       ''' <summary>
       ''' Writes an empty send_player_alerts element with no prefix and none of PlayerAlertList.
       ''' </summary>
       Public Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("send_player_alerts")

           xmlWriter.WriteEndElement()
           Return True
       End Function


   End Class


   ''' <summary>
   ''' One name and status pair, in the player element shape the status messages' WriteXml emits for
   ''' each dictionary entry.
   ''' </summary>
   Public Class PlayerAlertStatus
       ''' <summary>
       ''' Empty-string defaults are kept when the matching child is absent.
       ''' </summary>
       Public Name As String = ""
       Public Status As String = ""
       ''' <summary>
       ''' Precondition: the reader is on the player element itself, since ReadStartElement consumes
       ''' the current element without checking its name. Children may come in any order; a repeated
       ''' name or status overwrites the earlier one, so name A, status On, name B yields Name B and
       ''' Status On. Ends by consuming the closing player tag.
       ''' </summary>
       Public Function ReadXml(ByVal xmlReader As XmlReader) As Boolean

           xmlReader.ReadStartElement()

           Do While xmlReader.MoveToContent() <> XmlNodeType.EndElement
               If (xmlReader.NodeType = XmlNodeType.Element) Then
                   If (xmlReader.LocalName = "name") Then
                       Me.Name = xmlReader.ReadElementContentAsString()
                   ElseIf (xmlReader.LocalName = "status") Then
                       Me.Status = xmlReader.ReadElementContentAsString()
                   Else
                       xmlReader.ReadOuterXml()
                   End If
               Else
                   ' Non-element content such as text is skipped as well.
                   xmlReader.ReadOuterXml()
               End If
           Loop

           xmlReader.ReadEndElement()
           Return True
       End Function


       Public Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean
           xmlWriter.WriteStartElement("player")
           xmlWriter.WriteElementString("name", Name)
           xmlWriter.WriteElementString("status", Status)
           xmlWriter.WriteEndElement()
           Return True
       End Function
   End Class

#End Region

   ''' <summary>
   ''' Request under the root send_monitor_control: a user name, a file name and player names, which
   ''' ReadXml collects into a PlayerAlert.
   ''' </summary>
   Public Class GetMonitorControlStatusMessage
       Inherits Message

       Public Username As String
       Public Filename As String

       ''' <summary>
       ''' Reuses PlayerAlert as the player-name container; ReadXml replaces it and sets a fixed
       ''' status text.
       ''' </summary>
       Public PlayerList As New PlayerAlert

       Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_monitor_control" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               Dim message As New GetMonitorControlStatusMessage()
               If message.ReadXml(xmlReader) Then
                   Return message
               End If

               Return Nothing
           Else
               xmlReader.ReadOuterXml()
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' Username and filename carry the GARVATRO prefix while player elements are written without
       ''' it; ReadXml matches all of them by local name only.
       ''' </summary>
       Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean

           xmlWriter.WriteStartElement("GARVATRO", "send_monitor_control", "http://www.dalrenor.com")
           xmlWriter.WriteStartElement("GARVATRO", "username", "http://www.dalrenor.com")
           xmlWriter.WriteString(Username)
           xmlWriter.WriteEndElement()
           xmlWriter.WriteStartElement("GARVATRO", "filename", "http://www.dalrenor.com")
           xmlWriter.WriteString(Filename)
           xmlWriter.WriteEndElement()
           For Each strPlayer As String In PlayerList.PlayerAlertList
               xmlWriter.WriteElementString("player", strPlayer)
           Next

           xmlWriter.WriteEndElement()
           Return True
       End Function

       ''' <summary>
       ''' Reads username, filename and a player run in that order; unlike the other message ReadXml
       ''' methods, children are matched by local name with no namespace check.
       ''' </summary>
       Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean

           If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_monitor_control" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
               xmlReader.ReadStartElement()
               If xmlReader.MoveToContent() = XmlNodeType.Element Then
                   If (xmlReader.LocalName = "username") Then
                       Me.Username = xmlReader.ReadElementContentAsString()
                   End If
                   If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "filename") Then
                       Me.Filename = xmlReader.ReadElementContentAsString()
                   End If
                   ' Steps over one whitespace node after filename so the player check below sees
                   ' the next element.
                   If (xmlReader.LocalName = "" AndAlso xmlReader.NodeType = XmlNodeType.Whitespace) Then
                       xmlReader.Read()
                   End If
                   If (xmlReader.LocalName = "player") Then
                       PlayerList = New PlayerAlert
                       PlayerList.ReadXml(xmlReader)
                       ' Fixed status text for names read from this message; PlayerAlert.ReadXml
                       ' itself never sets status.
                       PlayerList.status = "New monitor control schedule"
                   End If


               End If

               ' Ends with ReadOuterXml rather than ReadEndElement: it consumes whatever node is
               ' current, and on a leftover child element that is the child's whole subtree, where
               ' ReadEndElement would throw.
               xmlReader.ReadOuterXml()
           End If
           Return True
       End Function

   End Class
