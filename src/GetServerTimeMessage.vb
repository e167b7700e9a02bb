' Writes and parses a get_server_time request that carries a username, a hash and a time, all as
' strings in one namespace. CreateFromXml is the entry point for incoming XML. It checks that the
' reader sits on the request element, then hands the reader to ReadXml to fill the public fields.
' WriteXml emits the shape ReadXml expects, with children in the order username, hash, time.
Imports System.Xml


Public Class GetServerTimeMessage
    Inherits Message

    Public Time As String
    Public Username As String
    Public Hash As String

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_server_time" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
            Dim m As New GetServerTimeMessage
            If m.ReadXml(xmlReader) Then
                Return m
            Else
                Return Nothing
            End If
        Else
            ' A non-matching element is consumed whole by ReadOuterXml, so the reader moves past
            ' it and the caller gets Nothing.
            xmlReader.ReadOuterXml()
            Return Nothing
        End If
    End Function

    Public Overrides Function WriteXml(ByVal xmlWriter As Xml.XmlWriter) As Boolean
        xmlWriter.WriteStartElement("KWT", "get_server_time", "http://www.vendor.example")
        xmlWriter.WriteStartElement("KWT", "username", "http://www.vendor.example")

        xmlWriter.WriteString(Username)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("KWT", "hash", "http://www.vendor.example")

        xmlWriter.WriteString(Hash)
        xmlWriter.WriteEndElement()

        ' The time child is filled from the current local clock in long time format, not from the
        ' Time field.
        xmlWriter.WriteStartElement("KWT", "time", "http://www.vendor.example")

        xmlWriter.WriteString(Date.Now.ToLongTimeString)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()

        Return True

    End Function


    ''' <summary>
    ''' Each child is optional but is read only in the order username, hash, time. A missing child
    ''' leaves its field unchanged. A child that is out of place stays unread, so ReadEndElement
    ''' throws an XmlException. If the reader is not on the request element, nothing is consumed and
    ''' True is still returned.
    ''' </summary>
    Public Overrides Function ReadXml(ByVal xmlReader As Xml.XmlReader) As Boolean
        If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_server_time" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
            xmlReader.ReadStartElement()
            If xmlReader.MoveToContent = XmlNodeType.Element Then
                If xmlReader.LocalName = "username" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
                    Username = xmlReader.ReadElementContentAsString
                End If
                If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "hash" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
                    Hash = xmlReader.ReadElementContentAsString
                End If
                If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "time" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
                    Time = xmlReader.ReadElementContentAsString
                End If
            End If
            xmlReader.ReadEndElement()
        End If
        Return True
    End Function


End Class
