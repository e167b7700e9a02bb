' Saves the form's serial-port, email and SMTP settings to Settings.xml and loads them back,
' builds and tests monitor command strings on a serial port, shows the monitor library from
' Monitors.xml in an editable grid and in a ListView, and sends instant EAS message or stop files
' by FTP to the units in the network tree. Saving and loading use one element layout and the
' shared encrypt and decrypt fields, so a setting added to one must also be added to the other.
' The command notation the builder buttons append is the notation the Test button parses, and
' TextChanged copies the composed string to the Test page. Each instant EAS action first writes
' its local file, then walks the tree depth first and uploads that file to every unit that has an
' address and whose EAS flag reads as 1.
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Text
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Properties "
#End Region

#Region " Save and Load Setting "
    ''' <summary>
    ''' Writes every setting anew with indentation and overwrites the previous file. Element names
    ''' must stay unique across the whole document, because LoadSettingsXMLFile matches text only by
    ''' the most recently opened element name, not by its path. The Settings folder under the
    ''' startup path must already exist; if it does not, the writer throws and the error is only
    ''' logged.
    ''' </summary>
    Private Sub SaveSettingXMLFile()
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim startupPath As String = Application.StartupPath
            ' With Nothing as the encoding, the writer produces UTF-8 and leaves the encoding
            ' attribute out of the XML declaration.
            Dim writer As New XmlTextWriter(startupPath & "\Application\Settings\Settings.xml", Nothing)
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            writer.WriteStartElement("Settings")

            ' EAS wraps PortSettings. The two WriteEndElement calls after StopBits close
            ' PortSettings and then EAS, so the nesting depends on that exact count.
            writer.WriteStartElement("EAS")
            writer.WriteStartElement("PortSettings")
            writer.WriteStartElement("COMPort")
            writer.WriteString(cboCommPorts.Text.Trim)
            writer.WriteEndElement()

            writer.WriteStartElement("BaudRate")
            writer.WriteString(cboBaudRate.Text.Trim)
            writer.WriteEndElement()

            writer.WriteStartElement("Parity")
            writer.WriteString(cboParity.Text.Trim)
            writer.WriteEndElement()

            writer.WriteStartElement("DataBits")
            writer.WriteString(cboDataBits.Text.Trim)
            writer.WriteEndElement()

            writer.WriteStartElement("StopBits")
            writer.WriteString(cboStopBits.Text.Trim)
            writer.WriteEndElement()

            writer.WriteEndElement()
            writer.WriteEndElement()

            writer.WriteStartElement("Admin")
            writer.WriteStartElement("AutoSense")
            ' Boolean.ToString gives True or False, and Convert.ToBoolean reads that back on load.
            writer.WriteString(chkAutoSense.Checked.ToString)
            writer.WriteEndElement()
            writer.WriteEndElement()

            writer.WriteStartElement("Email")

            writer.WriteStartElement("From")
            writer.WriteString(txtFrom.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("To")
            writer.WriteString(txtTo.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("SMTP")
            writer.WriteString(txtServer.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("Subject")
            writer.WriteString(txtSubject.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("Message")
            writer.WriteString(txtBody.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("SMTPAuthentication")
            writer.WriteStartElement("Enabled")
            writer.WriteString(chkAuthentication.Checked.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Username")
            ' Username, Password, SSL and Port come from the shared ModVariables values, not from
            ' controls on this form.
            writer.WriteString(ModVariables.strUsername)
            writer.WriteEndElement()
            writer.WriteStartElement("Password")
            ' The password is kept encrypted with the key that encrypts the users' passwords.
            If ModVariables.strPassword <> "" Then
                ' encrypt takes its input from TextToEncrypt and leaves its output in encrypted,
                ' so these three statements must stay in this order. An empty password produces an
                ' empty Password element, which the loader treats as no value, so the current
                ' password is left unchanged.
                TextToEncrypt = ModVariables.strPassword
                encrypt()
                writer.WriteString(encrypted)
            End If
            writer.WriteEndElement()
            writer.WriteStartElement("SSL")
            writer.WriteString(ModVariables.blnSSL.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Port")
            writer.WriteString(ModVariables.intPort.ToString)
            writer.WriteEndElement()
            writer.WriteEndElement()

            writer.WriteEndElement()

            ' WriteEndDocument closes the Settings element, which is still open, before the writer
            ' is flushed and closed.
            writer.WriteEndDocument()
            writer.Flush()
            writer.Close()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The cursor is reset before the failure is logged with the method name, so the form
            ' does not stay busy.
            ModFunctions.SaveLog(ex.Message & " in saveSettingXMLFile")
        End Try
    End Sub

    ''' <summary>
    ''' Streams Settings.xml once, remembering the name of the last element opened and storing each
    ''' text value under that name. Controls and ModVariables are changed only after the whole file
    ''' has been read, so a file that fails to parse part way through applies nothing. A missing
    ''' file also ends in the logged exception and leaves the current values in place.
    ''' </summary>
    Private Sub LoadSettingsXMLFile()
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim startupPath As String = Application.StartupPath
            Dim settingsfile As New XmlTextReader(startupPath & "\Application\Settings\Settings.xml")
            ' With no resolver, the reader does not fetch external entities or DTD references
            ' named in the file.
            settingsfile.XmlResolver = Nothing
            Dim returnString As String = ""
            Dim strCOMPort As String = ""
            Dim strBaudRate As String = ""
            Dim strParity As String = ""
            Dim strDataBits As String = ""
            Dim strStopBits As String = ""

            Dim strFrom As String = ""
            Dim strTo As String = ""
            Dim strMessage As String = ""
            Dim strSubject As String = ""
            Dim strEnabled As String = ""
            Dim strUsername As String = ""
            Dim strPassword As String = ""
            Dim strSSL As String = ""
            Dim strPort As String = ""
            Dim strAutoSense As String = String.Empty
            Dim strSMTP As String = String.Empty

            ' Indentation arrives as Whitespace nodes, not Text nodes, so it falls through both
            ' Select blocks and never overwrites a value. In the layout SaveSettingXMLFile writes,
            ' every text node sits directly inside a leaf element. Example: reading
            ' <BaudRate>9600</BaudRate> sets returnString to BaudRate, and the Text node 9600 then
            ' goes into strBaudRate.
            Do While (settingsfile.Read())
                Select Case settingsfile.NodeType
                    Case XmlNodeType.Element
                        returnString = settingsfile.Name
                    Case XmlNodeType.Text
                        Select Case returnString
                            Case "COMPort"
                                strCOMPort = settingsfile.Value
                            Case "BaudRate"
                                strBaudRate = settingsfile.Value
                            Case "Parity"
                                strParity = settingsfile.Value
                            Case "DataBits"
                                strDataBits = settingsfile.Value
                            Case "StopBits"
                                strStopBits = settingsfile.Value
                            Case "AutoSense"
                                strAutoSense = settingsfile.Value

                            Case "From"
                                strFrom = settingsfile.Value
                            Case "To"
                                strTo = settingsfile.Value
                            Case "SMTP"
                                strSMTP = settingsfile.Value
                            Case "Subject"
                                strSubject = settingsfile.Value
                            Case "Message"
                                strMessage = settingsfile.Value
                            Case "Enabled"
                                strEnabled = settingsfile.Value
                            Case "Username"
                                strUsername = settingsfile.Value
                            Case "Password"
                                strPassword = settingsfile.Value
                            Case "SSL"
                                strSSL = settingsfile.Value
                            Case "Port"
                                strPort = settingsfile.Value
                        End Select
                End Select
            Loop
            ' Empty values are skipped, so the control keeps its current or designer value; a
            ' field saved empty therefore cannot clear a control on load.
            If strCOMPort <> "" Then
                cboCommPorts.Text = strCOMPort
            End If

            If strBaudRate <> "" Then
                cboBaudRate.Text = strBaudRate
            End If

            If strParity <> "" Then
                cboParity.Text = strParity
            End If

            If strDataBits <> "" Then
                cboDataBits.Text = strDataBits
            End If

            If strStopBits <> "" Then
                cboStopBits.Text = strStopBits
            End If
            If strAutoSense <> "" Then
                ' Convert.ToBoolean accepts True or False in any letter case and throws on any
                ' other text. That throw skips the remaining assignments and goes to the log.
                chkAutoSense.Checked = Convert.ToBoolean(strAutoSense)
            End If

            If strFrom <> "" Then
                txtFrom.Text = strFrom
            End If

            If strTo <> "" Then
                txtTo.Text = strTo
            End If
            If strSMTP <> "" Then
                txtServer.Text = strSMTP
            End If

            If strSubject <> "" Then
                txtSubject.Text = strSubject
            End If

            If strMessage <> "" Then
                txtBody.Text = strMessage
            End If
            If strEnabled <> "" Then
                chkAuthentication.Checked = Convert.ToBoolean(strEnabled)
            End If

            If strUsername <> "" Then
                ' Credentials and SMTP options go back into ModVariables, where SaveSettingXMLFile
                ' reads them.
                ModVariables.strUsername = strUsername
            End If
            If strPassword <> "" Then
                ' decrypt reads TextToDecrypt and sets decrypted. The two-argument If below falls
                ' back to the stored text only when decrypted is Nothing, not when it is an empty
                ' string.
                TextToDecrypt = strPassword
                decrypt()
                ' A password that does not decrypt was saved as it is, before it was encrypted.
                ModVariables.strPassword = If(decrypted, strPassword)
            End If
            If strSSL <> "" Then
                ModVariables.blnSSL = Convert.ToBoolean(strSSL)
            End If
            If strPort <> "" Then
                ' Non-numeric or out-of-range text makes Convert.ToInt32 throw, after the earlier
                ' values have already been applied.
                ModVariables.intPort = Convert.ToInt32(strPort)
            End If

            settingsfile.Close()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ModFunctions.SaveLog(ex.Message & " in LoadSettingsXMLFile")
        End Try
    End Sub
#End Region

#Region " LoadMonitorXMLFile into a ListView "

    ''' <summary>
    ''' Fills two views from the same Monitors.xml. A DataSet bound to DataGridView1 is used for
    ''' editing and is written back by cmdSaveData_Click. A ListView takes its columns from the
    ''' structure of the first monitor element and its rows from the values of each element, in the
    ''' same order. Errors while building the DataSet reach the caller, but errors in the ListView
    ''' part are swallowed, leaving whatever columns and rows were added before the failure.
    ''' </summary>
    Private Sub subLoadMonitorXMLFile()
        InitialMonitorPortSettings()

        Dim startupPath As String = Application.StartupPath
        Dim xmlFile As String
        xmlFile = startupPath & "\Application\Settings\Monitors.xml"
        Dim xReader As XmlReader = XmlReader.Create(xmlFile, New XmlReaderSettings())
        Dim ds As New DataSet()
        ds.ReadXml(xReader)
        xReader.Close()
        ' Only Tables(0) is shown. Any further tables the DataSet infers from nested elements are
        ' not bound, yet cmdSaveData_Click writes the whole DataSet back.
        DataGridView1.DataSource = ds.Tables(0)
        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        'Display the Xml using Dom in a ListView with column names
        Dim xml_node As XmlNode
        Dim xml_element As XmlElement
        Dim xml_text As String
        Dim xml_fields() As String
        Dim xml_doc As XmlDataDocument
        Dim cTitle As ColumnHeader
        Dim cTitleName As String
        Dim lvItem As ListViewItem
        Dim i As Integer
        Dim ch As ColumnHeader
        Try
            xml_doc = New XmlDataDocument()
            xml_doc.XmlResolver = Nothing
            xml_doc.Load(xmlFile)
            xml_element = xml_doc.DocumentElement
            ' Column titles come only from the first child element, so every monitor element needs
            ' the same attributes and child elements in the same order for its values to line up
            ' under the titles.
            xml_node = xml_element.FirstChild
            xml_text = GetAttributesAndNames(xml_node)
            xml_fields = xml_text.Split("|"c)
            For Each cTitleName In xml_fields
                cTitle = New ColumnHeader
                cTitle.Text = cTitleName
                cTitle.Width = 100
                lvDefineMonitors.Columns.Add(cTitle)
            Next

            For Each xml_node In xml_element.ChildNodes
                xml_text = GetAttributeAndNameValues(xml_node)
                ' A value that contains a pipe splits into an extra field and shifts every later
                ' column of that row by one.
                xml_fields = xml_text.Split("|"c)
                If xml_fields.Length > 0 Then
                    ' The first field becomes the item text and the rest become subitems, so field
                    ' i appears under column i.
                    lvItem = lvDefineMonitors.Items.Add(xml_fields(0))
                    For i = 1 To xml_fields.Length - 1
                        lvItem.SubItems.Add(xml_fields(i))
                    Next i
                End If
            Next

            ' Each column is auto-sized with the -2 width, then columns from index 4 on are
            ' collapsed to zero width. They stay in the list, so
            ' lvDefineMonitors_SelectedIndexChanged can still find a command by its column title.
            For Each ch In lvDefineMonitors.Columns
                ch.Width = -2
                If ch.Index >= 4 Then
                    ch.Width = 0
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ' Return a pipe-separated list of
    ' attributes and child element names.
    Private Function GetAttributesAndNames(ByVal xml_node As XmlNode) As String
        ' Example: <Monitor id="7"><Power>{CR}</Power><Input><Hdmi>A</Hdmi></Input></Monitor>
        ' gives Monitor id|Power|Hdmi here and 7|{CR}|A from GetAttributeAndNameValues. A nested
        ' leaf appears under its own name, without its parent's name.
        Dim result As String = ""

        ' Add the attribute names.
        Dim xml_attribute As XmlAttribute
        For Each xml_attribute In xml_node.Attributes
            ' An attribute title carries its element's name, so id on Monitor becomes Monitor id.
            ' The values function emits only the attribute value, which still gives one field per
            ' attribute in both functions.
            result &= "|" & xml_node.Name & " " & xml_attribute.Name
        Next xml_attribute

        ' Recursively add child element names.
        If _
            (xml_node.ChildNodes.Count = 1) AndAlso _
            (xml_node.FirstChild.NodeType = XmlNodeType.Text) _
        Then
            ' A leaf holding only text contributes its own name. A child element with no content
            ' adds nothing itself, but the caller's separator still leaves an empty field, and
            ' GetAttributeAndNameValues produces the same empty field, so the columns stay
            ' aligned.
            result &= "|" & xml_node.Name
        Else
            For Each inner_node As XmlNode In xml_node.ChildNodes
                If inner_node.NodeType = XmlNodeType.Element Then
                    result &= "|" & GetAttributesAndNames(inner_node)
                End If
            Next inner_node
        End If

        ' Return the result without the initial separator.
        If Len(result) > 0 Then result = result.Substring(1)
        Return result
    End Function

    ' Return a pipe-separated list of
    ' attribute and child element values.
    Private Function GetAttributeAndNameValues( _
        ByVal xml_node As XmlNode) As String
        Dim result As String = ""

        ' Add the attribute values.
        Dim xml_attribute As XmlAttribute
        For Each xml_attribute In xml_node.Attributes
            result &= "|" & xml_attribute.Value
        Next xml_attribute

        ' Recursively add child element values.
        If _
            (xml_node.ChildNodes.Count = 1) AndAlso _
            (xml_node.FirstChild.NodeType = XmlNodeType.Text) _
        Then
            ' InnerText of the single text child is the element's text, with any entities in the
            ' file already decoded.
            result &= "|" & xml_node.FirstChild.InnerText
        Else
            For Each inner_node As XmlNode In xml_node.ChildNodes
                If inner_node.NodeType = XmlNodeType.Element Then
                    result &= "|" & GetAttributeAndNameValues(inner_node)
                End If
            Next inner_node
        End If

        ' Return the result without the initial separator.
        If Len(result) > 0 Then result = result.Substring(1)
        Return result
    End Function

    ''' <summary>
    ''' Selects fixed positions in each port list, so the defaults depend on the order of each combo
    ''' box's items. A list with fewer items than the index throws ArgumentOutOfRangeException,
    ''' which subLoadMonitorXMLFile does not catch.
    ''' </summary>
    Private Sub InitialMonitorPortSettings()
        cmbCommPort.SelectedIndex = 0
        cmbBaudRate.SelectedIndex = 5
        cmbParity.SelectedIndex = 2
        cmbDataBits.SelectedIndex = 3
        cmbStopBits.SelectedIndex = 0
        cmdMonitorDisconnect.Enabled = False
    End Sub

    ' A monitor command is written as text with these parts in braces: {CR} and {LF} for a
    ' carriage return and a line feed, {0x1B} for a byte given in hex and {DELAY 500} for a pause
    ' in milliseconds; any other text is sent as it is. The monitor library uses the same notation.

    Private Sub cmdCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCommand.Click
        ' Each builder button appends at the end of txtCommandString, not at the caret.
        txtCommandString.Text &= txtCommand.Text
    End Sub

    Private Sub cmdHexValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHexValue.Click
        ' The hex text is not checked here. cmdTestMonitor_Click turns only one or two hex digits
        ' into a byte, so {0x1B} becomes byte 27, while {0x1B2} or {0xG} is sent as literal text.
        txtCommandString.Text &= "{0x" & Trim(txtHexValue.Text) & "}"
    End Sub

    Private Sub cmdDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelay.Click
        ' CInt rounds the up-down's decimal value to a whole number of milliseconds, with ties
        ' going to the even number, so 2.5 becomes 2.
        txtCommandString.Text &= "{DELAY " & CInt(updnDelay.Value) & "}"
    End Sub

    Private Sub cmdCarriageReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCarriageReturn.Click
        txtCommandString.Text &= "{CR}"
    End Sub

    Private Sub cmdLineFeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLineFeed.Click
        txtCommandString.Text &= "{LF}"
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' Clearing also empties the Test page's copy, because Clear raises TextChanged.
        txtCommandString.Clear()
    End Sub

    Private Sub txtCommandString_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCommandString.TextChanged
        ' The command being composed is the one the Test page sends.
        txtTestCommandString.Text = txtCommandString.Text
    End Sub

    ''' <summary>
    ''' Shows the selected monitor's command for the selected function: the value in the column of
    ''' the monitor list whose title is the function's name.
    ''' </summary>
    Private Sub lvDefineMonitors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvDefineMonitors.SelectedIndexChanged, cmbDefineFunction.SelectedIndexChanged
        ' Runs both when a new monitor is selected and when a new function is chosen. With no
        ' monitor selected, the composed command stays as it is.
        If lvDefineMonitors.SelectedItems.Count = 0 Then Exit Sub
        For Each ch As ColumnHeader In lvDefineMonitors.Columns
            ' The index check guards rows that have fewer subitems than there are columns. If no
            ' column title matches the function name, the command is left unchanged; if two titles
            ' match, the later column wins.
            If ch.Text = cmbDefineFunction.Text AndAlso ch.Index < lvDefineMonitors.SelectedItems(0).SubItems.Count Then
                txtCommandString.Text = lvDefineMonitors.SelectedItems(0).SubItems(ch.Index).Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the monitor library, as edited in the grid, back to Monitors.xml.
    ''' </summary>
    Private Sub cmdSaveData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveData.Click
        ' When the grid holds no DataTable, as before the monitor file has been loaded, nothing is
        ' written.
        Dim dt As DataTable = TryCast(DataGridView1.DataSource, DataTable)
        If dt Is Nothing Then Exit Sub
        ' EndEdit commits the cell still being edited into the DataTable; without it, the last
        ' value typed would be missing from the file.
        DataGridView1.EndEdit()
        ' WriteXml overwrites the file with every table in the DataSet. The ListView is not
        ' rebuilt here, so lvDefineMonitors keeps the values it was loaded with.
        dt.DataSet.WriteXml(FolderSettings & "\Monitors.xml")
    End Sub

    ''' <summary>
    ''' Sends the test command string to the monitor's serial port with the port settings of the
    ''' Test page.
    ''' </summary>
    Private Sub cmdTestMonitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestMonitor.Click
        Try
            ' Enum.Parse with ignoreCase accepts the parity name in any letter case, so none gives
            ' Parity.None. Non-numeric baud-rate or data-bits text throws before the port opens.
            ' Stop bits stay at the SerialPort default of one unless the combo reads 2.
            Using port As New SerialPort(cmbCommPort.Text, CInt(cmbBaudRate.Text), CType([Enum].Parse(GetType(Parity), cmbParity.Text, True), Parity), CInt(cmbDataBits.Text))
                If CInt(cmbStopBits.Text) = 2 Then port.StopBits = StopBits.Two
                port.Open()
                Dim strCommand As String = txtTestCommandString.Text
                Dim intStart As Integer = 0
                ' For each match, the literal text since the previous token is written first, then
                ' the token's action runs, and intStart moves past the token. Any text outside the
                ' four forms, including unknown braces, is sent as it is. Example: AB{CR}{DELAY
                ' 500}C writes AB, a carriage return and an empty string, waits 500 ms, and the
                ' final write sends C.
                For Each token As RegularExpressions.Match In RegularExpressions.Regex.Matches(strCommand, "\{(CR|LF|0x([0-9A-Fa-f]{1,2})|DELAY (\d+))\}")
                    port.Write(strCommand.Substring(intStart, token.Index - intStart))
                    intStart = token.Index + token.Length
                    If token.Groups(1).Value = "CR" Then
                        port.Write(vbCr)
                    ElseIf token.Groups(1).Value = "LF" Then
                        port.Write(vbLf)
                    ElseIf token.Groups(2).Success Then
                        ' Hex tokens use the byte overload, so {0xFF} reaches the line as the
                        ' single byte 255. Plain text goes through the port's encoding, which is
                        ' ASCII by default.
                        port.Write(New Byte() {Convert.ToByte(token.Groups(2).Value, 16)}, 0, 1)
                    Else
                        ' Sleep blocks the UI thread for the whole delay. A delay too large for an
                        ' Integer throws and is shown in the message box.
                        Threading.Thread.Sleep(CInt(token.Groups(3).Value))
                    End If
                Next
                port.Write(strCommand.Substring(intStart))
            End Using
        Catch ex As Exception
            ' Errors from the settings, from opening the port or from writing are shown to the
            ' user, not logged. The Using block closes the port in either case.
            MessageBox.Show(ex.Message, "Test", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region " EAS Settings "
    Private Sub txtEASDwell_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Keeps only the characters that Char.IsDigit accepts, which include non-Latin decimal
        ' digits, then restores the caret's index. Assigning Text raises TextChanged again, but
        ' that pass finds only digits and produces the same text, so the filtering settles.
        ' Example: 12a3 becomes 123.
        Dim arrStr() As Char = txtEASDwell.Text.ToCharArray()
        Dim newStr As New Text.StringBuilder(txtEASDwell.Text.Length)
        For Each c As Char In arrStr
            If Char.IsDigit(c) Then
                newStr.Append(c)
            End If
        Next
        Dim selPosition As Integer = txtEASDwell.SelectionStart
        txtEASDwell.Text = newStr.ToString()
        txtEASDwell.SelectionStart = selPosition
    End Sub

    Private Sub txtDwell_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDwell.TextChanged
        ' Filters txtDwell the same way txtEASDwell_TextChanged filters its box.
        Dim arrStr() As Char = txtDwell.Text.ToCharArray()
        Dim newStr As New Text.StringBuilder(txtDwell.Text.Length)
        For Each c As Char In arrStr
            If Char.IsDigit(c) Then
                newStr.Append(c)
            End If
        Next
        Dim selPosition As Integer = txtDwell.SelectionStart
        txtDwell.Text = newStr.ToString()
        txtDwell.SelectionStart = selPosition
    End Sub

    Private Sub chkEASAvailable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateNodeInfo(selectedNodeInfo)
    End Sub

    Private Sub btnEASStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEASStop.Click
        ' The confirmation appears once the walk returns, whatever the individual uploads
        ' reported. Results for each unit appear only in the progress messages and the log.
        InstantEASStop()
        MessageBox.Show("Stopped sending Instant EAS Event Command.")
    End Sub

    Private Sub InstantEASStop()
        ' On Error Resume Next also catches errors raised inside the recursive walk. Execution
        ' resumes after the GetNodeIPAndStop call that failed, so the rest of that top-level
        ' subtree is skipped and the next top-level node is tried. A failure while writing the
        ' stop file does not stop the uploads either.
        On Error Resume Next
        CreateEASStopFile()
        For Each tnode As TreeNode In treeViewNetworkStructure.Nodes
            GetNodeIPAndStop(tnode)
        Next
    End Sub

    Private Sub CreateEASStopFile()
        Dim StreamWriter As System.IO.StreamWriter
        Dim Line1 As String = "1"
        StreamWriter = System.IO.File.CreateText(MXEASStopFile)
        StreamWriter.WriteLine(Trim(Line1))
        StreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Visits the tree depth first, the node itself and then each child in order. This happens
    ''' whether or not the node has a Tag, so untagged grouping nodes still pass the walk on to
    ''' their children.
    ''' </summary>
    Private Sub GetNodeIPAndStop(ByVal tnode As TreeNode)
        Dim strUnitAddress As String = ""
        Dim strEAS As String = ""
        If Not (tnode.Tag Is Nothing) Then
            Dim node As NetworkSubdivision = TryCast(tnode.Tag, NetworkSubdivision)
            Dim machineInfo As MachineInformation = mainServerProcess.GetMachineInfo(node)
            strUnitAddress = machineInfo.unitAddress
            ' Math.Abs makes -1, which is what CInt gives for a Boolean True, read the same as 1.
            ' Any other integer, such as 0 or 2, fails the test below.
            strEAS = Math.Abs(CInt(machineInfo.unitEAS)).ToString
            ' A unit is contacted only when it has an address and its EAS flag reads 1; And
            ' evaluates both sides.
            If strUnitAddress <> "" And (strEAS.ToUpper = "TRUE" Or strEAS.ToUpper = "1") Then
                ShowProgressMessage("Start sending the EASStop.txt to " & strUnitAddress)
                SaveLog("Start sending the EASStop.txt to " & strUnitAddress, strEditorLog)
                Dim clientFTP As New FTPclient(strUnitAddress, "FTP_USERNAME", "FTP_PASSWORD")
                ' The Boolean from Upload only chooses which message is shown and logged. The walk
                ' goes on to the children in both cases.
                If clientFTP.Upload(MXEASStopFile, "MX EAS\Remote\EASStop.txt", 100000) Then
                    ShowProgressMessage("Finished sending the EASData.txt to " & strUnitAddress)
                    SaveLog("Finished sending the EASData.txt to " & strUnitAddress, strEditorLog)
                Else
                    ShowProgressMessage("Error sending EASData.txt to this IP: " & strUnitAddress)
                    SaveLog("Error sending EASData.txt to this IP: " & strUnitAddress, strEditorLog)
                End If
            End If
        End If
        If tnode.Nodes.Count > 0 Then
            For Each nnode As TreeNode In tnode.Nodes
                GetNodeIPAndStop(nnode)
            Next
        End If
    End Sub

    Private Sub btnTextSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextSend.Click
        InstantMessageSend()
        MessageBox.Show("Finished sending Instant EAS Event Command.")
    End Sub

    Private Sub InstantMessageSend()
        On Error Resume Next
        CreateMessageSendFile()
        For Each tnode As TreeNode In treeViewNetworkStructure.Nodes
            GetNodeIPAndMessageSend(tnode)
        Next
    End Sub

    Private Sub CreateMessageSendFile()
        Dim StreamWriter As System.IO.StreamWriter
        Dim Line1 As String
        Dim Line2 As String
        Dim Line3 As String
        Dim strCombine As String
        ' Only CRLF pairs become backticks, so a message of several lines fits on the single
        ' message line of the file, and a bare LF is not replaced. Example: Hello, CRLF, World
        ' becomes Hello`World.
        Dim strMessageLine As String = Replace(txtMessage.Text, vbCrLf, "`")
        Line3 = "9999"
        Line1 = "@INIT QUEUE;@begin,91;@bkcol,9;@end;@begin,92;@bkcol,9;@chcol,16;@pfont,2;@crawl position,40;@crawl size 40;@floff;"
        Line2 = "@end;@pc,92;@med;@enqueue,91,1,1;@queue on;"
        ' The file holds three lines in this order: the command line joined with three spaces, the
        ' message line, and 9999. Each line is trimmed, so leading and trailing spaces of the
        ' message are dropped.
        strCombine = Line1 & "   " & Line2

        ' CreateText replaces any earlier data file, so each send uploads only the current
        ' message.
        StreamWriter = System.IO.File.CreateText(MXEASDataFile)
        StreamWriter.WriteLine(Trim(strCombine))
        StreamWriter.WriteLine(Trim(strMessageLine))
        StreamWriter.WriteLine(Trim(Line3))
        StreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Uses the same walk and unit test as GetNodeIPAndStop, but uploads the data file as
    ''' EASData.txt and reports only through progress messages, with nothing written to the editor
    ''' log.
    ''' </summary>
    Private Sub GetNodeIPAndMessageSend(ByVal tnode As TreeNode)
        Dim strUnitAddress As String = ""
        Dim strEAS As String = ""
        If Not (tnode.Tag Is Nothing) Then
            Dim node As NetworkSubdivision = TryCast(tnode.Tag, NetworkSubdivision)
            Dim machineInfo As MachineInformation = mainServerProcess.GetMachineInfo(node)
            strUnitAddress = machineInfo.unitAddress
            strEAS = Math.Abs(CInt(machineInfo.unitEAS)).ToString
            If strUnitAddress <> "" And (strEAS.ToUpper = "TRUE" Or strEAS.ToUpper = "1") Then
                ShowProgressMessage("Start sending the EASData.txt to " & strUnitAddress)
                Dim clientFTP As New FTPclient(strUnitAddress, "FTP_USERNAME", "FTP_PASSWORD")
                If clientFTP.Upload(MXEASDataFile, "MX EAS\Remote\EASData.txt", 100000) Then
                    ShowProgressMessage("Finished sending the EASData.txt to " & strUnitAddress)
                Else
                    ShowProgressMessage("Error sending EASData.txt to this IP: " & strUnitAddress)
                End If
            End If
        End If
        If tnode.Nodes.Count > 0 Then
            For Each nnode As TreeNode In tnode.Nodes
                GetNodeIPAndMessageSend(nnode)
            Next
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopSendingMessage()
        MessageBox.Show("Stopped sending Instant EAS Event Command.")
    End Sub

    Private Sub StopSendingMessage()
        ' As in InstantEASStop, an error inside one top-level subtree skips the rest of that
        ' subtree, and the walk continues with the next top-level node.
        On Error Resume Next
        CreateMessageStopFile()
        For Each tnode As TreeNode In treeViewNetworkStructure.Nodes
            GetNodeIPAndMessageStop(tnode)
        Next
    End Sub

    ''' <summary>
    ''' Writes the same file path with the same content as CreateEASStopFile, so both stop buttons
    ''' upload identical files.
    ''' </summary>
    Private Sub CreateMessageStopFile()
        Dim StreamWriter As System.IO.StreamWriter
        Dim Line1 As String = "1"
        StreamWriter = System.IO.File.CreateText(MXEASStopFile)
        StreamWriter.WriteLine(Trim(Line1))
        StreamWriter.Close()
    End Sub

    Private Sub GetNodeIPAndMessageStop(ByVal tnode As TreeNode)
        Dim strUnitAddress As String = ""
        Dim strEAS As String = ""
        If Not (tnode.Tag Is Nothing) Then
            Dim node As NetworkSubdivision = TryCast(tnode.Tag, NetworkSubdivision)
            Dim machineInfo As MachineInformation = mainServerProcess.GetMachineInfo(node)
            strUnitAddress = machineInfo.unitAddress
            strEAS = Math.Abs(CInt(machineInfo.unitEAS)).ToString
            If strUnitAddress <> "" And (strEAS.ToUpper = "TRUE" Or strEAS.ToUpper = "1") Then
                ShowProgressMessage("Start sending the EASStop.txt to " & strUnitAddress)
                SaveLog("Start sending the EASStop.txt to " & strUnitAddress, strEditorLog)
                Dim clientFTP As New FTPclient(strUnitAddress, "FTP_USERNAME", "FTP_PASSWORD")
                If clientFTP.Upload(MXEASStopFile, "MX EAS\Remote\EASStop.txt", 100000) Then
                    ShowProgressMessage("Finished sending the EASStop.txt to " & strUnitAddress)
                    SaveLog("Finished sending the EASStop.txt to " & strUnitAddress, strEditorLog)
                Else
                    ShowProgressMessage("Error sending EASStop.txt to this IP: " & strUnitAddress)
                    SaveLog("Error sending EASStop.txt to this IP: " & strUnitAddress, strEditorLog)
                End If
            End If
        End If
        If tnode.Nodes.Count > 0 Then
            For Each nnode As TreeNode In tnode.Nodes
                GetNodeIPAndMessageStop(nnode)
            Next
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveSettingXMLFile()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Hide()
    End Sub

    Private Sub chkInfinite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInfinite.CheckedChanged
        ' Turning Infinite on clears the dwell time. Turning it off enables the field again but
        ' leaves it empty, so a value must be typed again.
        If chkInfinite.Checked Then
            lblDwellTime.Enabled = False
            txtDwell.Enabled = False
            txtDwell.Text = ""
            lblSeconds.Enabled = False
        Else
            lblDwellTime.Enabled = True
            txtDwell.Enabled = True
            lblSeconds.Enabled = True
        End If
    End Sub

    Private Sub cboUnitType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Close()
    End Sub

    Private Sub propPlayer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles propPlayer.Leave
        ' Tag holds Editing only while the property grid has focus; leaving the grid clears it and
        ' disables Apply.
        propPlayer.Tag = Nothing
        cmdApply.Enabled = False
    End Sub

    Private Sub propPlayer_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles propPlayer.Enter
        propPlayer.Tag = "Editing"
        cmdApply.Enabled = True
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Calls the grid's property-change handler directly, with Nothing as the event arguments,
        ' before the settings are written.
        propPlayer_PropertyValueChanged(sender, Nothing)
        propPlayer.Tag = Nothing
        SaveSettingXMLFile()
        ' The instant crawl text is kept in My.Settings, not in Settings.xml, and Save stores it
        ' for the next run.
        My.Settings.InstantCrawlText = rtbInstantCrawl.Text
        My.Settings.Save()
        cmdApply.Enabled = False
    End Sub
#End Region

End Class
