' Reads and writes small XML descriptions of a subdivision's layout, monitor and EAS settings, and
' tracks one display player reached over HTTP on port 8082. Each CreateFromXml consumes an
' enclosing element, builds a file-based subclass for each "file" child and skips anything else;
' those subclasses read a "name" child and write themselves back inside "layout" or "monitor".
' Player copies the address, check-in time and the new schedule and layout file names from a
' NetworkSubdivision, so FromNetworkStructure must run before UpdateStatus or RetrieveFileInfo,
' which send SOAP messages to the URL it builds. UpdateStatus falls back to a ping to tell a
' silent program from an unreachable machine.
Imports System.Net.NetworkInformation

#Region "Subdivision Communication Parameters"

Public Class SubdivisionLayout
    ''' <summary>
    ''' Expects the reader on the enclosing element's start tag and leaves it past the matching end
    ''' tag. When several "file" children appear, the last one wins; with none, the result is
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateFromXml(ByVal xmlReader As System.Xml.XmlReader) As SubdivisionLayout
        Dim Ret As SubdivisionLayout = Nothing

        xmlReader.ReadStartElement()
        ' MoveToContent skips whitespace and comments, so the loop stops only at the closing tag
        ' of the enclosing element.
        While (xmlReader.MoveToContent <> Xml.XmlNodeType.EndElement)
            If xmlReader.MoveToContent = Xml.XmlNodeType.Element Then
                If xmlReader.LocalName = "file" Then
                    Dim LayoutFile As New SubdivisionLayoutFile()
                    If LayoutFile.ReadXml(xmlReader) Then
                        Ret = LayoutFile
                    End If
                Else
                    ' ReadOuterXml consumes an unrecognised element with all its children, so
                    ' unknown tags do not derail the loop.
                    xmlReader.ReadOuterXml()
                End If
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()

        Return Ret
    End Function

    ''' <summary>
    ''' The base type reads nothing and reports False; only the file subclass is ever built by
    ''' CreateFromXml.
    ''' </summary>
    Public Overridable Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        Return False
    End Function

    Public Overridable Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        Return False
    End Function
End Class

Public Class SubdivisionLayoutFile
    Inherits SubdivisionLayout
    ''' <summary>
    ''' Stays empty when the "file" element has no "name" child.
    ''' </summary>
    Public FileName As String = ""

    ''' <summary>
    ''' Expects the reader on the "file" start tag and returns True whether or not a name was found.
    ''' </summary>
    Public Overrides Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        xmlReader.ReadStartElement()
        While (xmlReader.MoveToContent <> Xml.XmlNodeType.EndElement)
            ' NodeType is enough here because the loop condition has just called MoveToContent.
            If xmlReader.NodeType = Xml.XmlNodeType.Element AndAlso xmlReader.LocalName = "name" Then
                ' ReadElementContentAsString also moves past the closing tag; a second "name"
                ' element would overwrite the first.
                FileName = xmlReader.ReadElementContentAsString()
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Produces layout/file/name, the shape CreateFromXml reads back when the reader sits on the
    ''' "layout" element.
    ''' </summary>
    Public Overrides Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        xmlWriter.WriteStartElement("layout")
        xmlWriter.WriteStartElement("file")
        xmlWriter.WriteElementString("name", FileName)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()
        Return True
    End Function
End Class

Public Class MonitorControl
    ''' <summary>
    ''' Same parsing pattern as SubdivisionLayout.CreateFromXml, with the last successfully read
    ''' "file" child winning.
    ''' </summary>
    Public Shared Function CreateFromXml(ByVal xmlReader As System.Xml.XmlReader) As MonitorControl
        Dim Ret As MonitorControl = Nothing

        xmlReader.ReadStartElement()
        While (xmlReader.MoveToContent <> Xml.XmlNodeType.EndElement)
            If xmlReader.MoveToContent = Xml.XmlNodeType.Element Then
                If xmlReader.LocalName = "file" Then
                    Dim MonitorFile As New MonitorControlFile()
                    If MonitorFile.ReadXml(xmlReader) Then
                        Ret = MonitorFile
                    End If
                Else
                    xmlReader.ReadOuterXml()
                End If
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()

        Return Ret
    End Function

    Public Overridable Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        Return False
    End Function

    Public Overridable Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        Return False
    End Function
End Class

Public Class MonitorControlFile
    Inherits MonitorControl
    Public FileName As String = ""

    Public Overrides Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        xmlReader.ReadStartElement()
        While (xmlReader.MoveToContent <> Xml.XmlNodeType.EndElement)
            If xmlReader.NodeType = Xml.XmlNodeType.Element AndAlso xmlReader.LocalName = "name" Then
                FileName = xmlReader.ReadElementContentAsString()
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Produces monitor/file/name, which CreateFromXml reads back when positioned on the "monitor"
    ''' element.
    ''' </summary>
    Public Overrides Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        xmlWriter.WriteStartElement("monitor")
        xmlWriter.WriteStartElement("file")
        xmlWriter.WriteElementString("name", FileName)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()
        Return True
    End Function
End Class

Public Class SubdivisionEAS
    Public Available As String = ""

    Public Overridable Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        Return False
    End Function

    Public Overridable Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        Return False
    End Function
End Class

Public Class SubdivisionEASSettings
    Inherits SubdivisionEAS

    ''' <summary>
    ''' Expects the reader on the "eas" start tag; the last "available" child wins, and Available
    ''' keeps its old value when none appears.
    ''' </summary>
    Public Overrides Function ReadXml(ByVal xmlReader As System.Xml.XmlReader) As Boolean
        xmlReader.ReadStartElement()
        While (xmlReader.MoveToContent <> Xml.XmlNodeType.EndElement)
            If xmlReader.NodeType = Xml.XmlNodeType.Element AndAlso xmlReader.LocalName = "available" Then
                Available = xmlReader.ReadElementContentAsString()
            Else
                xmlReader.ReadOuterXml()
            End If
        End While
        xmlReader.ReadEndElement()
        Return True
    End Function

    ''' <summary>
    ''' Writes eas/available, the shape ReadXml accepts.
    ''' </summary>
    Public Overrides Function WriteXml(ByVal xmlWriter As System.Xml.XmlWriter) As Boolean
        xmlWriter.WriteStartElement("eas")
        xmlWriter.WriteElementString("available", Available)
        xmlWriter.WriteEndElement()
        Return True
    End Function
End Class

#End Region

Friend Class Player
    Enum Status
        Running
        NotRunning
        SoftwareNotResponding
        HardwareNotResponding
    End Enum

    ' Have we spoken to the player to find out what is going on
    Private mAddress As String
    ''' <summary>
    ''' Base address of the player's SOAP endpoint; stays Nothing until FromNetworkStructure finds a
    ''' player.
    ''' </summary>
    Private mUrl As String
    ''' <summary>
    ''' Either the configured daily check-in time or a default of 03:00 on Date.MinValue.
    ''' </summary>
    Private mUpdateTime As Date
    Private mStatus As Status
    Private mCurrentSchedule As String
    Private mCurrentLayout As String
    Private mNewSchedule As String
    Private mNewLayout As String

    ''' <summary>
    ''' Distinct names of files reported as updated, shared between callers and guarded by a lock on
    ''' the list itself.
    ''' </summary>
    Private mUpdatedFiles As New LinkedList(Of String)

    ''' <summary>
    ''' When the subdivision or its player is Nothing, every field keeps its previous value.
    ''' </summary>
    Public Sub FromNetworkStructure(ByVal subdivision As NetworkSubdivision)
        If subdivision IsNot Nothing Then
            Dim networkPlayer As NetworkPlayer = subdivision.Player
            If networkPlayer IsNot Nothing Then
                mAddress = networkPlayer.Address

                Dim urlbuilder As New System.Text.StringBuilder
                urlbuilder.Append("http://")
                urlbuilder.Append(mAddress)
                urlbuilder.Append(":8082/")
                mUrl = urlbuilder.ToString

                ' Only a daily-time update supplies a check-in time; any other update kind gets
                ' the default.
                If networkPlayer.Update IsNot Nothing AndAlso TypeOf networkPlayer.Update Is PlayerUpdateDailyTime Then
                    mUpdateTime = DirectCast(networkPlayer.Update, PlayerUpdateDailyTime).CheckInTime
                Else
                    mUpdateTime = Date.MinValue
                    mUpdateTime = mUpdateTime.AddHours(3)
                End If

                ' Only a file-based schedule or layout yields a name; anything else, including
                ' Nothing, becomes an empty string.
                If subdivision.Schedule IsNot Nothing AndAlso TypeOf subdivision.Schedule Is SubdivisionScheduleFile Then
                    mNewSchedule = DirectCast(subdivision.Schedule, SubdivisionScheduleFile).FileName
                Else
                    mNewSchedule = ""
                End If

                If subdivision.Layout IsNot Nothing AndAlso TypeOf subdivision.Layout Is SubdivisionLayoutFile Then
                    mNewLayout = DirectCast(subdivision.Layout, SubdivisionLayoutFile).FileName
                Else
                    mNewLayout = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A reply reading exactly "Running" gives Running; any other status text or reply type gives
    ''' NotRunning; no reply at all triggers the ping check below. The result is also kept in
    ''' mStatus.
    ''' </summary>
    Public Function UpdateStatus() As Status
        Dim msg As New GetPlayerStatusMessage()
        msg.Address = Nothing
        Dim rply As Message = SoapMessage.SendAndReceive(msg, mUrl)
        If rply IsNot Nothing Then
            If TypeOf rply Is GetPlayerStatusResponseMessage Then
                Dim statusText As String = DirectCast(rply, GetPlayerStatusResponseMessage).Status
                If statusText = "Running" Then
                    mStatus = Status.Running
                ElseIf statusText = "NotRunning" Then
                    mStatus = Status.NotRunning
                Else
                    mStatus = Status.NotRunning
                End If
            Else
                mStatus = Status.NotRunning
            End If
        Else
            ' Player did not respond. Try PING.
            Using pingSender As New Ping()
                Dim pingReply As PingReply = Nothing
                Try
                    ' Waits at most 1000 ms for an echo reply.
                    pingReply = pingSender.Send(mAddress, 1000)
                Catch ex As PingException
                    ' The name does not resolve: no reply.
                Catch ex As ArgumentNullException
                    ' No address yet, as before the network structure is read: no reply.
                End Try
                ' Only a successful echo counts as alive; a timeout, unreachable host or caught
                ' exception all end as HardwareNotResponding.
                If pingReply IsNot Nothing AndAlso pingReply.Status = IPStatus.Success Then
                    ' Hardware alive but software not running.
                    mStatus = Status.SoftwareNotResponding
                Else
                    ' Networking problem or hardware not running.
                    mStatus = Status.HardwareNotResponding
                End If
            End Using
        End If

        Return mStatus
    End Function
    ''' <summary>
    ''' Retrieve from the player the contents file, URL to remote contents, current schedule, current layout
    ''' </summary>
    Public Sub RetrieveCurrentInformation()

    End Sub

    ''' <summary>
    ''' Starts with a RemoteFileInfo holding just the name, so a missing or unexpected reply still
    ''' returns the requested name; a proper reply replaces it entirely with the player's FileInfo.
    ''' </summary>
    Public Function RetrieveFileInfo(ByVal FileName As String) As RemoteFileInfo
        Dim ret As New RemoteFileInfo
        ret.FileName = FileName
        Dim msg As New GetFileInfoMessage()
        msg.FileName = FileName
        Dim rply As Message = SoapMessage.SendAndReceive(msg, mUrl)
        If rply IsNot Nothing Then
            If TypeOf rply Is GetFileInfoResponseMessage Then
                ret = DirectCast(rply, GetFileInfoResponseMessage).FileInfo
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Adds the name only when absent, so repeated reports of one file keep a single entry; Find
    ''' scans the list linearly.
    ''' </summary>
    Public Sub InformOfUpdatedFile(ByVal FileName As String)
        Dim Node As LinkedListNode(Of String)
        Threading.Monitor.Enter(mUpdatedFiles)
        Node = mUpdatedFiles.Find(FileName)
        If Node Is Nothing Then
            mUpdatedFiles.AddLast(FileName)
        End If
        Threading.Monitor.Exit(mUpdatedFiles)
    End Sub
End Class
