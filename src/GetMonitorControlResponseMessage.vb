' Writes and recognises the send_monitor_control_response element of a message. CreateFromXml
' checks the reader's current element and passes it to ReadXml, which skips the element's content
' rather than parsing it. WriteXml builds the element from the alert list held in
' MainForm.cllAlertPlayerStatus.
Imports System.Xml

Public Class GetMonitorControlResponseMessage
    Inherits Message

    Public AlertPlayerList As PlayerAlertStatus = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing in two cases: when ReadXml reports failure, and for a non-matching element.
    ''' A non-matching element is consumed with ReadOuterXml, so the caller's reader moves past it.
    ''' </summary>
    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso xmlReader.LocalName = "send_monitor_control_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
            Dim m As New GetMonitorControlResponseMessage
            If (m.ReadXml(xmlReader)) Then
                Return m
            Else
                Return Nothing
            End If
        End If
        xmlReader.ReadOuterXml()
        Return Nothing
    End Function

    Public Overrides Function WriteXml(ByVal xmlWriter As XmlWriter) As Boolean

        xmlWriter.WriteStartElement("GARVATRO", "send_monitor_control_response", "http://www.dalrenor.com")

        Dim dictAlerts As New Dictionary(Of String, String)
        ' Entries come from the shared MainForm dictionary, not from AlertPlayerList. Each key
        ' becomes a name element and each value a filename element; the pair Lobby and clip.wmv
        ' yields one player element with those two children.
        dictAlerts = MainForm.cllAlertPlayerStatus

        If dictAlerts IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, String) In dictAlerts
                xmlWriter.WriteStartElement("player")
                xmlWriter.WriteElementString("name", pair.Key)
                xmlWriter.WriteElementString("filename", pair.Value)
                xmlWriter.WriteEndElement()
            Next
        End If

        xmlWriter.WriteEndElement()

        Return True
    End Function

    ''' <summary>
    ''' Returns True whether or not the element matches; a matching element is consumed whole, so no
    ''' player data is read back.
    ''' </summary>
    Public Overrides Function ReadXml(ByVal xmlReader As XmlReader) As Boolean
        If (xmlReader.MoveToContent() = XmlNodeType.Element) Then
            If (xmlReader.LocalName = "send_monitor_control_response" AndAlso xmlReader.NamespaceURI = "http://www.dalrenor.com") Then
                xmlReader.ReadOuterXml()
            End If

        End If


        Return True
    End Function

End Class
