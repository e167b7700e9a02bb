' Writes and parses a get_server_time_response element whose single time child holds the time as a
' string. CreateFromXml checks that the reader is on that element and delegates to ReadXml.
' WriteXml writes the Time field back in the same shape.
Imports System.Xml


Public Class GetServerTimeResponseMessage
    Inherits Message

    Public Time As String

    Public Overloads Shared Function CreateFromXml(ByVal xmlReader As XmlReader) As Message
        If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_server_time_response" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
            Dim m As New GetServerTimeResponseMessage
            If m.ReadXml(xmlReader) Then
                Return m
            Else
                Return Nothing
            End If
        Else
            ' A non-matching element is consumed whole, so the reader moves on and the caller
            ' receives Nothing.
            xmlReader.ReadOuterXml()
            Return Nothing
        End If
    End Function


    Public Overrides Function WriteXml(ByVal xmlWriter As Xml.XmlWriter) As Boolean
        xmlWriter.WriteStartElement("KWT", "get_server_time_response", "http://www.vendor.example")
        xmlWriter.WriteStartElement("KWT", "time", "http://www.vendor.example")

        xmlWriter.WriteString(Time)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()

        Return True

    End Function


    ''' <summary>
    ''' The time child is optional, and if it is absent, Time keeps its prior value. Any other child
    ''' left before the end tag makes ReadEndElement throw an XmlException. True is returned even
    ''' when nothing was read.
    ''' </summary>
    Public Overrides Function ReadXml(ByVal xmlReader As Xml.XmlReader) As Boolean
        If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "get_server_time_response" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
            xmlReader.ReadStartElement()
            If xmlReader.MoveToContent = XmlNodeType.Element AndAlso xmlReader.LocalName = "time" AndAlso xmlReader.NamespaceURI = "http://www.vendor.example" Then
                Time = xmlReader.ReadElementContentAsString
            End If
            xmlReader.ReadEndElement()
        End If
        Return True
    End Function


End Class
