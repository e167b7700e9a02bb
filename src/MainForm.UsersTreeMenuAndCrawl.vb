' Manages three areas of the main form: the user list kept in Userlogin.ini, edits to the network
' tree, and the instant crawl sent to players. Tree edits first update the model held by
' mainServerProcess, then mirror the change in treeViewNetworkStructure, and then save the player
' status file. Most settings controls save nothing themselves; they only enable cmdApply. The
' crawl handlers write three files (rich text, INI settings and a one-line command) and then walk
' every tree node recursively, uploading those files by FTP to each node that is a player.
' lblInstantCrawlResponse doubles as the success flag for a push, and cllAlertPlayerStatus records
' a per-player result for alerts.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the set names listed in a schedule file as one comma-joined string, or "" when the
    ''' file does not exist.
    ''' </summary>
    Private Function subGetSetNames(ByVal strSchedule As String) As String

        Dim strBuffer As String
        Dim strSetName As String
        Dim strFullName As String
        strSetName = ""
        ' The schedule name is joined to FolderSchedules with a backslash, so strSchedule is
        ' expected to be a bare file name.
        strFullName = FolderSchedules & "\" & strSchedule
        If File.Exists(strFullName) Then
            Using objReader As New StreamReader(strFullName)
                Try
                    strBuffer = objReader.ReadLine
                    Do Until (strBuffer Is Nothing)
                        ' Each line adds what GetAfterTokenStr returns for that line and ",", and
                        ' a read error ends the loop silently while keeping the names gathered so
                        ' far.
                        strSetName += GetAfterTokenStr(strBuffer, ",") & ","
                        'Get next line in schedule file
                        strBuffer = objReader.ReadLine
                    Loop
                Catch
                End Try
                ' Drops only the final separator: lines giving "News" and "Sports" build
                ' "News,Sports," and return "News,Sports".
                If strSetName.EndsWith(",") Then strSetName = strSetName.Remove(strSetName.Length - 1, 1)
            End Using
        End If
        Return strSetName
    End Function
    Private Sub cmdAddUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddUser.Click
        ' ShowDialog blocks until the add-user form closes, and this handler refreshes nothing
        ' afterwards.
        Dim frmAUser As New frmAddUser
        'Set the position of control to center of visible screen
        frmAUser.StartPosition = FormStartPosition.CenterScreen
        frmAUser.ShowDialog()
    End Sub

    ''' <summary>
    ''' Fills lstUsers from every "USERNAME=" line of Userlogin.ini and enables the delete and
    ''' properties buttons once at least one user is found. Items are appended to whatever the list
    ''' already holds, and any error is logged and ends the load.
    ''' </summary>
    Public Sub subAddUsers()
        Dim strKeyName As String
        Dim strKeyValue As String
        Dim intLoop As Integer
        Try
            Dim strLoginFileName As String
            Dim strProfileFileName As String
            Dim objProfileReader As StreamReader
            Dim strBuffer As String
            Dim strUserName As String
            strUserName = ""
            intLoop = 0
            strLoginFileName = FolderWebData & "Userlogin.ini"
            If File.Exists(strLoginFileName) Then
                'Use a StreamReader to read the Userlogin.ini file
                strProfileFileName = strLoginFileName
                objProfileReader = File.OpenText(strProfileFileName)
                strBuffer = objProfileReader.ReadLine
                Do Until (strBuffer Is Nothing)
                    'Validate that this is a working line in the INI file
                    If InStr(strBuffer, "=") > 0 Then
                        ' The key is the text before the first "=" and the value is everything
                        ' after it: "UserName=alice" has "=" at position 9, giving key "UserName"
                        ' and value "alice". Spaces are not trimmed, so "UserName = alice" gives
                        ' the key "UserName " and does not match.
                        strKeyName = Mid(strBuffer, 1, InStr(strBuffer, "=") - 1)
                        strKeyValue = Mid(strBuffer, InStr(strBuffer, "=") + 1)
                        ' UCase makes the key match case-insensitive, so "username" and "USERNAME"
                        ' are both accepted.
                        Select Case UCase(strKeyName)
                            Case "USERNAME"
                                If strKeyValue IsNot Nothing Then
                                    lstUsers.Items.Add(strKeyValue)
                                    ' Each added user moves the selection back to the first item,
                                    ' so after loading the first user is selected.
                                    lstUsers.SelectedIndex = 0
                                    If cmdDeleteUsers.Enabled = False Then cmdDeleteUsers.Enabled = True
                                    If cmdDeleteUser.Enabled = False Then cmdDeleteUser.Enabled = True
                                    If cmdUserProperties.Enabled = False Then cmdUserProperties.Enabled = True

                                End If

                        End Select
                    End If
                    'Get next line in Userlogin.ini file
                    strBuffer = objProfileReader.ReadLine
                Loop
                objProfileReader.Close()
            End If
        Catch ex As Exception
            SaveLog("An error occurred in subAddUsers: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the properties dialog for the selected user and does nothing when no user is selected.
    ''' </summary>
    Private Sub cmdUserProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUserProperties.Click
        'If no user is selected
        If lstUsers.SelectedIndex = -1 Then Exit Sub
        ' The selected list index is kept in the form-level intIndex before the dialog opens;
        ' MoveToAnotherDivisionToolStripMenuItem_Click writes the same field with a tree index.
        intIndex = lstUsers.SelectedIndex
        Dim frmProp As New frmUserProperties
        'Pass the name of the selected user to the form
        frmProp.Text = lstUsers.SelectedItem.ToString & " Properties"
        'Set the position of control to center of visible screen
        frmProp.StartPosition = FormStartPosition.CenterScreen
        frmProp.ShowDialog()
    End Sub

    Private Sub lstUsers_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstUsers.DoubleClick
        ' Reuses the properties handler, including its guard for an empty selection.
        cmdUserProperties_Click(sender, e)
    End Sub

    Private Sub lstUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.Click
        'If listbox is selected
        If lstUsers.SelectedIndex >= 0 Then
            cmdUserProperties.Enabled = True
            cmdDeleteUser.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected user both from Userlogin.ini and from the list, and disables all user
    ''' buttons once the list is empty.
    ''' </summary>
    Private Sub cmdDeleteUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteUser.Click
        Try
            Dim strUser As String
            Dim strFileName As String
            Dim objIniFile As IniFile
            ' With no selection, SelectedItem is Nothing and this line raises, so the Catch logs
            ' the error and nothing is deleted.
            strUser = lstUsers.SelectedItem.ToString
            strFileName = FolderWebData & "Userlogin.ini"
            objIniFile = New IniFile(strFileName)
            ' The user name is used as the INI section name, so the section removed is the one
            ' named after the user.
            objIniFile.IniDeleteSection(strUser)
            lstUsers.Items.Remove(strUser)
            lstUsers.SelectedIndex = -1
            If lstUsers.Items.Count = 0 Then
                cmdDeleteUser.Enabled = False
                cmdDeleteUsers.Enabled = False
                cmdUserProperties.Enabled = False
            End If
        Catch ex As Exception
            SaveLog(ex.Message & " in deleting user")
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, backs up Userlogin.ini, replaces it with an empty file and clears the
    ''' list.
    ''' </summary>
    Private Sub cmdDeleteUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteUsers.Click
        Dim intResult As Integer
        Dim strFileName As String
        Dim strFileNameWithoutExtension As String
        Dim strNewFileName As String

        intResult = MessageBox.Show("This will delete all user accounts. Are you sure you want to proceed?", "Delete All Users", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If intResult = Windows.Forms.DialogResult.Yes Then
            strFileName = FolderWebData & "Userlogin.ini"
            strFileNameWithoutExtension = Path.GetFileNameWithoutExtension(strFileName)
            ' The backup sits beside the original: "Userlogin.ini" becomes "Userlogin.bak.ini" in
            ' FolderWebData, and the True argument to File.Copy overwrites any earlier backup.
            strNewFileName = FolderWebData & strFileNameWithoutExtension & ".bak.ini"
            File.Copy(strFileName, strNewFileName, True)
            File.Delete(strFileName)
            ' File.Create returns an open stream, and disposing it at once releases the handle so
            ' the empty file can be written to later.
            File.Create(strFileName).Dispose()
            lstUsers.Items.Clear()
            cmdDeleteUser.Enabled = False
            cmdDeleteUsers.Enabled = False
            cmdUserProperties.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Saves the spinner value only when focus leaves the control: the value is stored as text on
    ''' the root division and the server INI is rewritten for that root.
    ''' </summary>
    Private Sub updnEmail_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnEmail.Leave
        mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime = updnEmail.Value.ToString
        mainServerProcess.subCreateServerINI(mainServerProcess.mNetworkStructure.RootDivision.Name)
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Every change only marks settings as pending; the save happens on Leave.
    ''' </summary>
    Private Sub updnEmail_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles updnEmail.ValueChanged
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Adds a player under the selected node. The player's MachineID is the selected node's
    ''' MachineID, a dot and the player name. The steps are: take the name and address, add a tree
    ''' node, create the player INI, fill a NetworkSubdivision, attach it to the root division,
    ''' rewrite the player INI and save the status file.
    ''' </summary>
    Private Sub AddToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AddToolStripMenuItem.MouseDown
        Try
            Dim strBuffer As String
            Dim objSelectedNode As TreeNode
            Dim objNewNode As TreeNode
            Dim strPlayerName As String
            Dim strIPAddress As String
            Dim subMachineInfo As MachineInformation
            Dim subSubdivisionInfo As NetworkSubdivision
            Dim subSubdivisionScheduleFile As SubdivisionScheduleFile
            Dim subSubdivisionEASSettings As SubdivisionEASSettings

            objSelectedNode = treeViewNetworkStructure.SelectedNode
            If objSelectedNode Is Nothing Then Exit Sub
            treeViewNetworkStructure.SelectedNode = objSelectedNode
            If selectedNodeInfo.Name Is mainServerProcess.mNetworkStructure.RootDivision.Name Then
            End If
            strPlayerName = InputBox("Enter player name")
            ' InputBox returns "" when cancelled or left empty, and either case stops before
            ' anything is created.
            If strPlayerName.Length = 0 Then Exit Sub
            strIPAddress = InputBox("Enter IP address")
            If strIPAddress.Length = 0 Then Exit Sub
            ' For example, a selected MachineID of "Server" and the name "Lobby" give
            ' "Server.Lobby".
            strBuffer = selectedNodeInfo.MachineID & "." & strPlayerName
            ' The subdivision object is fetched for the new ID before the tree node is added, and
            ' its fields are filled further down.
            subSubdivisionInfo = mainServerProcess.GetNodeInfoFromTreeView(treeViewNetworkStructure, strBuffer)
            mainServerProcess.subAddNodeToTreeView(treeViewNetworkStructure, strBuffer, False)
            ' DoEvents lets the tree view process the new node before GetNode searches for it by
            ' name.
            Application.DoEvents()
            objNewNode = GetNode(strPlayerName, treeViewNetworkStructure.Nodes)
            ' The new node's Tag holds the player name as a string.
            objNewNode.Tag = strPlayerName
            'Nodes must be expanded in order to view them
            objSelectedNode.ExpandAll()
            Application.DoEvents()
            ' The MachineInformation returned here supplies the update settings, the schedule file
            ' name and the EAS flag copied below.
            subMachineInfo = mainServerProcess.subAddPlayerINI(objNewNode, False)
            'Update NetworkSubdivision object
            subSubdivisionInfo.Player = New NetworkPlayer
            subSubdivisionInfo.Player.Address = strIPAddress
            subSubdivisionInfo.Address = strIPAddress
            subSubdivisionInfo.MachineID = strBuffer
            subSubdivisionInfo.Name = strPlayerName
            subSubdivisionInfo.Enabled = True
            subSubdivisionInfo.UpdateReady = subMachineInfo.UpdateReady
            subSubdivisionInfo.UpdateTime = subMachineInfo.UpdateTime
            ' The upload frequency is stored as the string "1", as are the EAS flags below.
            subSubdivisionInfo.UploadFrequency = "1"
            'Set schedule
            subSubdivisionScheduleFile = New SubdivisionScheduleFile
            subSubdivisionScheduleFile.FileName = subMachineInfo.Schedule
            subSubdivisionInfo.Schedule = subSubdivisionScheduleFile
            'Set EAS
            subSubdivisionEASSettings = New SubdivisionEASSettings
            ' The Boolean EASAvailable is turned into the strings "1" and "0" expected by
            ' SubdivisionEASSettings.Available.
            If subMachineInfo.EASAvailable = True Then
                subSubdivisionEASSettings.Available = "1"
            Else
                subSubdivisionEASSettings.Available = "0"
            End If
            subSubdivisionInfo.EASSettings = subSubdivisionEASSettings
            ' Machine info is rebuilt from the filled subdivision so that subChangePlayerINI
            ' writes the final values.
            subMachineInfo = mainServerProcess.GetMachineInfo(subSubdivisionInfo)
            ' The player is always attached to the root division, whichever node was selected.
            mainServerProcess.AddChildToNetwork(mainServerProcess.mNetworkStructure.RootDivision, subSubdivisionInfo)
            mainServerProcess.subChangePlayerINI(subMachineInfo)
            Application.DoEvents()
            mainServerProcess.subSavePlayerStatusFile()
        Catch ex As Exception
            SaveLog("An error occurred in AddToolStripMenuItem: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a division under the selected node, following the same steps as adding a player but
    ''' with no address, player or EAS settings.
    ''' </summary>
    Private Sub AddDivisionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AddDivisionToolStripMenuItem.MouseDown
        Try
            Dim strBuffer As String
            Dim objSelectedNode As TreeNode
            Dim strDivisionName As String
            Dim subMachineInfo As MachineInformation
            Dim subSubdivisionInfo As NetworkSubdivision
            Dim subSubdivisionScheduleFile As SubdivisionScheduleFile
            Dim NewNode As TreeNode

            objSelectedNode = treeViewNetworkStructure.SelectedNode
            If objSelectedNode Is Nothing Then Exit Sub
            treeViewNetworkStructure.SelectedNode = objSelectedNode
            If selectedNodeInfo.Name Is mainServerProcess.mNetworkStructure.RootDivision.Name Then
            End If
            strDivisionName = InputBox("Enter division name")
            If strDivisionName.Length = 0 Then Exit Sub
            strBuffer = selectedNodeInfo.MachineID & "." & strDivisionName
            subSubdivisionInfo = mainServerProcess.GetNodeInfoFromTreeView(treeViewNetworkStructure, strBuffer)
            mainServerProcess.subAddNodeToTreeView(treeViewNetworkStructure, strBuffer, False)
            Application.DoEvents()
            NewNode = GetNode(strDivisionName, treeViewNetworkStructure.Nodes)
            NewNode.Tag = strDivisionName
            ' subAddPlayerINI is also used for divisions; only its Schedule value is used here
            ' before the info is rebuilt.
            subMachineInfo = mainServerProcess.subAddPlayerINI(NewNode, False)
            'Update NetworkSubdivision object
            subSubdivisionInfo.MachineID = strBuffer
            subSubdivisionInfo.Name = strDivisionName
            subSubdivisionInfo.Enabled = True
            'Set schedule
            subSubdivisionScheduleFile = New SubdivisionScheduleFile
            subSubdivisionScheduleFile.FileName = subMachineInfo.Schedule
            subSubdivisionInfo.Schedule = subSubdivisionScheduleFile
            subMachineInfo = mainServerProcess.GetMachineInfo(subSubdivisionInfo)
            ' Divisions are attached to the root through subAddSubdivisionToNetwork, not
            ' AddChildToNetwork.
            mainServerProcess.subAddSubdivisionToNetwork(mainServerProcess.mNetworkStructure.RootDivision, subSubdivisionInfo)
            mainServerProcess.subChangePlayerINI(subMachineInfo)
            ' After the INI is changed, subCreatePlayerINI is called with the full dotted ID of
            ' the new division.
            mainServerProcess.subCreatePlayerINI(strBuffer)
            mainServerProcess.subSavePlayerStatusFile()
            Application.DoEvents()
        Catch ex As Exception
            SaveLog("An error occurred in AddToolStripMenuItem: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Serves as either Delete or Refresh depending on the menu item's current Text. Delete asks
    ''' for confirmation, refuses the root server, removes the node's subdivision from the root
    ''' division, deletes the player's folder on disk and saves the status file.
    ''' </summary>
    Public Sub DeleteToolStripMenuItem_Click( _
                                              ByVal sender As System.Object, _
                                              ByVal e As System.Windows.Forms.MouseEventArgs) _
                                            Handles DeleteToolStripMenuItem.MouseDown
        ' The context menu is hidden and painted away before a message box or a long refresh runs.
        ctxNetwork.Visible = False
        Application.DoEvents()
        If DeleteToolStripMenuItem.Text = "Refresh" Then
            ' Refresh saves the current status file first, then calls subNewPlayerCheck.
            mainServerProcess.subSavePlayerStatusFile()
            subNewPlayerCheck()
            Return
        End If

        Dim intResult As Integer
        intResult = MessageBox.Show("Are you sure you wish to delete this player?", "Confirmation Required", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If intResult = Windows.Forms.DialogResult.No Then Exit Sub
        Try
            Dim strDeleteFile As String
            Dim subSubdivisionInfo As NetworkSubdivision
            Dim subMachineInfo As MachineInformation
            Dim objNode As TreeNode
            Dim objParentNode As NetworkSubdivision
            objNode = treeViewNetworkStructure.SelectedNode
            If objNode Is Nothing Then Exit Sub
            ' This is a reference comparison, so the guard holds only when the node's Tag is the
            ' root division object itself.
            If treeViewNetworkStructure.SelectedNode.Tag Is mainServerProcess.mNetworkStructure.RootDivision Then
                MessageBox.Show("Cannot delete the network server", "Invalid Option", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim strText As String
            strText = treeViewNetworkStructure.SelectedNode.Text

            ' TryCast yields Nothing when the Tag is not a NetworkSubdivision, for example when it
            ' holds a name string.
            subSubdivisionInfo = TryCast(treeViewNetworkStructure.SelectedNode.Tag, NetworkSubdivision)
            subMachineInfo = mainServerProcess.GetMachineInfo(subSubdivisionInfo)
            'Delete node from network structure
            objParentNode = mainServerProcess.mNetworkStructure.RootDivision
            ' Removal always starts from the root division, matching how the add handlers attach
            ' nodes.
            mainServerProcess.subRemoveChildFromNetwork(objParentNode, subSubdivisionInfo)
            'Delete INI file from folder structure
            strDeleteFile = FolderEIZPlayer & "\" & subMachineInfo.Name & "\" & subMachineInfo.ID & ".INI"
            If File.Exists(strDeleteFile) Then File.Delete(strDeleteFile)
            ' The True argument deletes the machine's folder together with everything left in it.
            If Directory.Exists(FolderEIZPlayer & "\" & subMachineInfo.Name) Then Directory.Delete(FolderEIZPlayer & "\" & subMachineInfo.Name, True)
            mainServerProcess.subSavePlayerStatusFile()
            Application.DoEvents()
        Catch ex As Exception
            SaveLog("An error occurred in DeleteToolStripMenuItem: " & ex.Message)
        End Try
    End Sub
    Private Sub chkAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAuthentication.CheckedChanged
        ' The credentials button is usable only while authentication is checked.
        If chkAuthentication.Checked Then
            cmdAuthentication.Enabled = True
        Else
            cmdAuthentication.Enabled = False
        End If
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Edits the SMTP port, user name, password and SSL flag in frmMailServer, pre-filled from the
    ''' form-level values, and marks authentication as on.
    ''' </summary>
    Private Sub cmdAuthentication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuthentication.Click
        blnAuthentication = True
        Dim dlgMailSettings As New frmMailServer
        dlgMailSettings.txtPort.Text = intPort.ToString
        dlgMailSettings.txtUsername.Text = strUsername
        dlgMailSettings.txtPassword.Text = strPassword
        dlgMailSettings.chkSSL.Checked = blnSSL
        ' Any result other than Cancel is taken as acceptance.
        If dlgMailSettings.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            Dim intNewPort As Integer
            ' The port changes only when the text parses: "587" sets 587, while "abc" keeps the
            ' old port.
            If Integer.TryParse(dlgMailSettings.txtPort.Text, intNewPort) Then intPort = intNewPort
            strUsername = dlgMailSettings.txtUsername.Text
            strPassword = dlgMailSettings.txtPassword.Text
            blnSSL = dlgMailSettings.chkSSL.Checked
        End If
        ' Apply is enabled even when the dialog was cancelled.
        cmdApply.Enabled = True
    End Sub
    ''' <summary>
    ''' Loads SMTP user name, password, port and SSL flag from EmailInfo.txt into the form-level
    ''' fields. Keys are matched case-insensitively, and an empty value leaves the current field
    ''' unchanged.
    ''' </summary>
    Private Sub subReadEmailInfoFile()
        Dim strBuffer As String
        Dim strKeyName As String
        Dim strKeyValue As String
        Dim objReader As StreamReader
        Dim strFileName As String
        Dim strDirectory As String
        Dim blnNewInfo As Boolean
        strFileName = FolderSettings & "\EmailInfo.txt"

        ' On Error Resume Next makes every failing statement continue with the next one, so a bad
        ' port like "x" makes CInt fail and intPort keeps its earlier value.
        On Error Resume Next
        strDirectory = FolderSettings
        File.Exists(strDirectory)
        If File.Exists(strFileName) Then
            'Use a StreamReader to read the EmailInfo.txt file
            objReader = File.OpenText(strFileName)
            strBuffer = objReader.ReadLine
            blnNewInfo = False
            Do Until (strBuffer Is Nothing)
                'Validate that this is a working line in the file
                If InStr(strBuffer, "=") > 0 Then
                    strKeyName = Mid(strBuffer, 1, InStr(strBuffer, "=") - 1)
                    strKeyValue = Mid(strBuffer, InStr(strBuffer, "=") + 1)
                    ' The keys are split the same way as in subAddUsers: the text before the first
                    ' "=" is the key and the rest is the value.
                    Select Case UCase(strKeyName)
                        Case "SMTP DATA1"
                            If strKeyValue <> "" Then
                                blnNewInfo = True
                                strUsername = strKeyValue
                            End If
                        Case "SMTP DATA2"
                            If strKeyValue <> "" Then
                                blnNewInfo = True
                                strPassword = strKeyValue
                            End If
                        Case "SMTP DATA3"
                            If strKeyValue <> "" Then
                                blnNewInfo = True
                                intPort = CInt(strKeyValue)
                            End If
                        Case "SMTP DATA4"
                            If strKeyValue <> "" Then
                                blnNewInfo = True
                                ' CBool accepts "True" and "False" as well as numbers, where 0
                                ' gives False.
                                blnSSL = CBool(strKeyValue)
                            End If

                    End Select
                End If
                'Get next line in EmailInfo.txt file
                strBuffer = objReader.ReadLine
            Loop
            objReader.Close()
        End If
    End Sub

    Private Sub txtTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTo.TextChanged
        ' When the text holds a comma or semicolon, the tooltip shows the full recipient list;
        ' otherwise it shows the usage hint.
        If txtTo.Text.Contains(",") = True Or txtTo.Text.Contains(";") = True Then
            ToolTip1.SetToolTip(txtTo, txtTo.Text)
        Else
            ToolTip1.SetToolTip(txtTo, "Type recipients' addresses, separates by semicolons or commas")
        End If
        cmdApply.Enabled = True
    End Sub

    Private Sub chkPlayerFolders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlayerFolders.CheckedChanged
        Dim intResult As Integer
        ' Only unchecking asks for confirmation. Answering No re-checks the box, which raises this
        ' event again with Checked True and so asks nothing more.
        If Me.chkPlayerFolders.Checked = False Then
            intResult = MessageBox.Show("This could disconnect existing network players from the network." & Chr(13) & "Are you sure you want to change this setting?", "Confirmation Required", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If intResult = Windows.Forms.DialogResult.No Then
                Me.chkPlayerFolders.Checked = True
            End If
        End If

    End Sub

    Private Sub picPreview_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview.DoubleClick
        ' The picture box's Tag is expected to hold a file path, and Process.Start opens that file
        ' with its associated program.
        Dim filepath As String = sender.Tag.ToString
        Process.Start(filepath)
    End Sub

    Private Sub chkAutoSense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSense.Click
        ' This handler and the ones after it only mark settings as pending; none of them saves a
        ' value.
        cmdApply.Enabled = True

    End Sub
    Private Sub cboCommPorts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCommPorts.SelectedIndexChanged
        cmdApply.Enabled = True

    End Sub
    Private Sub cboBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBaudRate.SelectedIndexChanged
        cmdApply.Enabled = True

    End Sub
    Private Sub cboParity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboParity.SelectedIndexChanged
        cmdApply.Enabled = True

    End Sub
    Private Sub cboDataBits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDataBits.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub
    Private Sub cboStopBits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboStopBits.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub
    Private Sub txtFrom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged
        cmdApply.Enabled = True
    End Sub
    Private Sub txtServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged
        cmdApply.Enabled = True
    End Sub
    Private Sub txtSubject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSubject.TextChanged
        cmdApply.Enabled = True
    End Sub
    Private Sub txtBody_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBody.TextChanged
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Moves a node one place up among its siblings by inserting a clone before it and then
    ''' removing the original. The node that ends up in the tree is the clone, not objNode.
    ''' </summary>
    Public Sub MoveNodeUp(ByVal objNode As TreeNode)
        Try
            If objNode.PrevNode Is Nothing Then Exit Sub
            ' Node at index 2: the clone goes in at 1, the original shifts to 3 and is removed,
            ' leaving the clone at 1.
            objNode.Parent.Nodes.Insert(objNode.Index - 1, objNode.Clone)
            objNode.Remove()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of MoveNodeUp; the extra step in the index is needed because the original is still in
    ''' place when the clone is inserted.
    ''' </summary>
    Public Sub MoveNodeDown(ByVal objNode As TreeNode)
        Try
            If objNode.NextNode Is Nothing Then Exit Sub
            ' Node at index 1 with its next sibling at 2: the clone goes in at 3, after the
            ' sibling, and removing the original at 1 leaves the clone at 2.
            objNode.Parent.Nodes.Insert(objNode.Index + 2, objNode.Clone)
            objNode.Remove()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the selected node up both in the model and in the tree, reselects it and saves the
    ''' status file.
    ''' </summary>
    Private Sub MoveUpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveUpToolStripMenuItem.MouseDown
        Dim objNode As TreeNode
        objNode = treeViewNetworkStructure.SelectedNode
        Dim strBuffer As String
        ' The tree path becomes a dotted ID: "Server\North\Lobby" gives "Server.North.Lobby", the
        ' same form used for MachineID when adding nodes.
        strBuffer = objNode.FullPath.Replace("\", ".")
        ' The selection is cleared first because the selected node is about to be removed and
        ' replaced by its clone.
        treeViewNetworkStructure.SelectedNode = Nothing
        Dim subSubdivisionInfo As NetworkSubdivision
        subSubdivisionInfo = mainServerProcess.GetSubdivisionByID(strBuffer)
        ' The model is reordered before the tree so that both show the same order when the status
        ' file is saved.
        mainServerProcess.MoveNodeIndex(mainServerProcess.mNetworkStructure.RootDivision, subSubdivisionInfo, "Up")
        MoveNodeUp(objNode)
        Dim objNewNode As TreeNode
        ' The clone is found again by name, since objNode is no longer in the tree.
        objNewNode = GetNode(subSubdivisionInfo.Name, treeViewNetworkStructure.Nodes)
        treeViewNetworkStructure.SelectedNode = objNewNode
        mainServerProcess.subSavePlayerStatusFile()
    End Sub
    ''' <summary>
    ''' Same steps as moving up, with "Down" and MoveNodeDown.
    ''' </summary>
    Private Sub MoveDownToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveDownToolStripMenuItem.MouseDown
        Dim objNode As TreeNode
        objNode = treeViewNetworkStructure.SelectedNode
        Dim strBuffer As String
        strBuffer = objNode.FullPath.Replace("\", ".")
        treeViewNetworkStructure.SelectedNode = Nothing

        Dim subSubdivisionInfo As NetworkSubdivision
        subSubdivisionInfo = mainServerProcess.GetSubdivisionByID(strBuffer)
        mainServerProcess.MoveNodeIndex(mainServerProcess.mNetworkStructure.RootDivision, subSubdivisionInfo, "Down")
        MoveNodeDown(objNode)
        Dim objNewNode As TreeNode
        objNewNode = GetNode(subSubdivisionInfo.Name, treeViewNetworkStructure.Nodes)
        treeViewNetworkStructure.SelectedNode = objNewNode
        mainServerProcess.subSavePlayerStatusFile()
    End Sub
    Private Sub MoveToAnotherDivisionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveToAnotherDivisionToolStripMenuItem.Click
        Dim frmMvDivision As New frmSelectDivision
        ' Records the selected node's index in intIndex before the modal division picker opens.
        intIndex = treeViewNetworkStructure.SelectedNode.Index
        frmMvDivision.Text = "Move " & treeViewNetworkStructure.SelectedNode.Text & " To Another Division"
        'Set the position of control to center of visible screen
        frmMvDivision.StartPosition = FormStartPosition.CenterScreen
        frmMvDivision.ShowDialog()
    End Sub
    ''' <summary>
    ''' Sets how many lines of text a PropertyGrid's description pane shows, using reflection on the
    ''' grid's internal controls. Returns True once all controls have been checked, or False if any
    ''' reflection step raises.
    ''' </summary>
    Private Function blnResizeDescriptionPane(ByRef objGrid As PropertyGrid, _
                                              ByVal intNumLines As Integer) As Boolean

        Try
            ' https://stackoverflow.com/questions/280154/how-to-best-programmatically-change-the-height-of-the-description-in-the-propert
            ' get reference to grids internal controls property
            Dim controlsProperty As Reflection.PropertyInfo
            ' The Controls property is reached by reflection and walked to find the grid's inner
            ' child controls.
            controlsProperty = objGrid.GetType().GetProperty("Controls")

            ' get the control collection via the controlsProperty
            Dim gridControls As Control.ControlCollection
            gridControls = controlsProperty.GetValue(objGrid, Nothing)

            ' loop through these to find the control(s) we want to change
            For Each ctl As Control In gridControls
                ' Controls are matched by the runtime type name "DocComment", so only that pane is
                ' changed.
                Dim t As Type = ctl.GetType()
                Dim typeName As String = t.Name

                'look for the commentPane control
                If typeName = "DocComment" Then

                    'get reference to the "Lines" property and set it to give us the desired number of lines
                    Dim linesProperty As Reflection.PropertyInfo = t.GetProperty("Lines")
                    ' Setting Lines alone would not fix the height; the private "userSized" field
                    ' on the base type is set too so the chosen size is kept.
                    linesProperty.SetValue(ctl, intNumLines, Nothing)

                    'get reference to the internal field used to control the description area
                    Dim fi As Reflection.FieldInfo = t.BaseType().GetField("userSized", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

                    'set the userSized field of DocComment to true to fix the size of the description area to our number of lines
                    fi.SetValue(ctl, True)
                End If
            Next 'ctl
            Return True
        Catch ex As Exception
            ' A missing property or field leaves a Nothing reference, whose use raises and lands
            ' here.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the chosen font name and size to the selected crawl text, keeping the styles of the
    ''' three style buttons. Runs for both the name and size combo boxes.
    ''' </summary>
    Private Sub cmbFontName_SelectedIndexChanged(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) _
                    Handles cmbFontSize.SelectedIndexChanged, cmbFontName.SelectedIndexChanged

        Dim style As FontStyle
        ' The style starts at Regular and buttons are OR-ed in: Bold and Underline checked give
        ' Bold Or Underline.
        If btnBold.Checked Then style = FontStyle.Bold
        If btnItalic.Checked Then style = style Or FontStyle.Italic
        If btnUnderline.Checked Then style = style Or FontStyle.Underline

        ' Skipped while the form is loading, when the combo boxes are being filled.
        If Not blnFormLoading Then
            ' Update the font on the RichTextBox control.
            Me.rtbInstantCrawl.SelectionFont = New Font(Me.cmbFontName.Text, _
             CInt(Me.cmbFontSize.Text), style)
            ' The buttons are reset from the font that was actually applied.
            With rtbInstantCrawl.SelectionFont
                Me.btnBold.Checked = .Bold
                Me.btnItalic.Checked = .Italic
                Me.btnUnderline.Checked = .Underline
            End With
        End If
    End Sub

    Private Sub RichTextBox1_SelectionChanged(ByVal sender As System.Object, _
   ByVal e As System.EventArgs) _
   Handles rtbInstantCrawl.SelectionChanged

        'Update the style buttons from the font of the selection.
        If Not rtbInstantCrawl.SelectionFont Is Nothing Then
            With rtbInstantCrawl.SelectionFont
                Me.btnBold.Checked = .Bold
                Me.btnItalic.Checked = .Italic
                Me.btnUnderline.Checked = .Underline
            End With
        End If

    End Sub

    ''' <summary>
    ''' Turns bold on or off for the selection. When the button is unchecked, the selection first
    ''' gets the box's base font in bold, which also gives a mixed selection one font; the final
    ''' font is then rebuilt from the combo boxes and all three buttons.
    ''' </summary>
    Private Sub btnBold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBold.Click
        Dim fntTest As Font = New Font(rtbInstantCrawl.Font, FontStyle.Bold)
        If Not Me.btnBold.Checked Then Me.rtbInstantCrawl.SelectionFont = fntTest
        With Me.rtbInstantCrawl
            Dim style As FontStyle
            If Not .SelectionFont Is Nothing Then
                'Bold
                If btnBold.Checked Then style = FontStyle.Bold
                'Italic
                If btnItalic.Checked Then style = style Or FontStyle.Italic
                'Underline
                If btnUnderline.Checked Then style = style Or FontStyle.Underline
                ' The applied font always uses the combo boxes' name and size, not the selection's
                ' old font.
                .SelectionFont = New Font(cmbFontName.Text, CInt(cmbFontSize.Text), style)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same steps as btnBold_Click, using italic for the temporary font.
    ''' </summary>
    Private Sub btnItalic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItalic.Click
        Dim fntTest As Font = New Font(rtbInstantCrawl.Font, FontStyle.Italic)
        If Not Me.btnItalic.Checked Then Me.rtbInstantCrawl.SelectionFont = fntTest
        With Me.rtbInstantCrawl
            Dim style As FontStyle
            If Not .SelectionFont Is Nothing Then
                'Bold
                If btnBold.Checked Then style = FontStyle.Bold
                'Italic
                If btnItalic.Checked Then style = style Or FontStyle.Italic
                'Underline
                If btnUnderline.Checked Then style = style Or FontStyle.Underline
                .SelectionFont = New Font(cmbFontName.Text, CInt(cmbFontSize.Text), style)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same steps as btnBold_Click, using underline for the temporary font.
    ''' </summary>
    Private Sub btnUnderline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnderline.Click
        Dim fntTest As Font = New Font(rtbInstantCrawl.Font, FontStyle.Underline)
        If Not Me.btnUnderline.Checked Then Me.rtbInstantCrawl.SelectionFont = fntTest
        With Me.rtbInstantCrawl
            Dim style As FontStyle
            If Not .SelectionFont Is Nothing Then
                'Bold
                If btnBold.Checked Then style = FontStyle.Bold
                'Italic
                If btnItalic.Checked Then style = style Or FontStyle.Italic
                'Underline
                If btnUnderline.Checked Then style = style Or FontStyle.Underline
                .SelectionFont = New Font(cmbFontName.Text, CInt(cmbFontSize.Text), style)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sends the crawl to every player: it saves the text to My.Settings, writes the RTF, settings
    ''' and start-command files, and pushes them down each root of the tree.
    ''' </summary>
    Private Sub cmdSendInstantCrawl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendInstantCrawl.Click
        ' An empty crawl box sends nothing.
        If rtbInstantCrawl.TextLength <= 0 Then
            Exit Sub
        End If
        My.Settings.InstantCrawlText = Me.rtbInstantCrawl.Text
        My.Settings.Save()
        lblInstantCrawlResponse.Text = "Sending..."
        lblInstantCrawlResponse.ForeColor = SystemColors.WindowText
        ' DoEvents lets the label show "Sending..." before the slow uploads start.
        Application.DoEvents()
        'Save the crawl text and update INI with current setting
        rtbInstantCrawl.SaveFile(MXInstantCrawlRTF)
        subSaveMXInstantCrawlInfo()
        ' The command file is written last, after the text and settings files it refers to.
        subSaveMXInstantCrawlTxt("@START_INSTANT_CRAWL") 'Activate Instant Crawl Bar
        Dim objNode As TreeNode
        'For each root node...
        For Each objNode In treeViewNetworkStructure.Nodes
            ' Each root node is walked recursively, so players at any depth are reached.
            subPushFileToPlayers(objNode)
        Next
        ' A failed player changes the label, so the success text appears only if the label still
        ' reads "Sending...".
        If lblInstantCrawlResponse.Text = "Sending..." Then
            lblInstantCrawlResponse.Text = "All crawls successfully sent. See Activity Logs for details."
        End If
    End Sub

    ''' <summary>
    ''' The counterpart of cmdSendInstantCrawl_Click: the stop command goes to every player.
    ''' </summary>
    Private Sub cmdStopInstantCrawl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopInstantCrawl.Click
        ' Unlike sending, stopping goes ahead even when the crawl box is empty, and the settings
        ' are not saved.
        lblInstantCrawlResponse.Text = "Stopping..."
        lblInstantCrawlResponse.ForeColor = SystemColors.WindowText
        Application.DoEvents()
        ' The RTF is rewritten from the box so all three files on the players stay consistent.
        rtbInstantCrawl.SaveFile(MXInstantCrawlRTF)
        subSaveMXInstantCrawlInfo()
        subSaveMXInstantCrawlTxt("@STOP_INSTANT_CRAWL") 'Deactivate Instant Crawl Bar
        For Each objNode As TreeNode In treeViewNetworkStructure.Nodes
            subPushFileToPlayers(objNode)
        Next
        If lblInstantCrawlResponse.Text = "Stopping..." Then
            lblInstantCrawlResponse.Text = "All crawls successfully stopped. See Activity Logs for details."
        End If
    End Sub

    Private Sub chkInvert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInvert.CheckedChanged
        ' Toggling invert rewrites the settings file at once but does not send it to players.
        subSaveMXInstantCrawlInfo()
    End Sub

    Private Sub txtInstantCrawlDwell_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstantCrawlDwell.Leave
        ' Non-numeric input shows an error and skips the save, leaving the text in the box.
        If Not IsNumeric(txtInstantCrawlDwell.Text) Then
            MessageBox.Show("Please enter a number", "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        subSaveMXInstantCrawlInfo()
    End Sub

    Private Sub rtbInstantCrawl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbInstantCrawl.TextChanged
        ' Editing the crawl text only marks settings as pending; the text is saved when the crawl
        ' is sent.
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the crawl's settings file: its dwell in seconds and whether it is inverted.
    ''' </summary>
    Private Sub subSaveMXInstantCrawlInfo()
        ' Both values go under the "InstantCrawl" section; the dwell text is trimmed, and Invert
        ' is written as "True" or "False".
        Dim settingsFile As New IniFile(MXInstantCrawlInst)
        settingsFile.IniWriteValue("InstantCrawl", "Dwell", Trim(txtInstantCrawlDwell.Text))
        settingsFile.IniWriteValue("InstantCrawl", "Invert", chkInvert.Checked.ToString)
    End Sub

    ''' <summary>
    ''' Writes the command that the players carry out on the crawl, e.g. @START_INSTANT_CRAWL.
    ''' </summary>
    Private Sub subSaveMXInstantCrawlTxt(ByVal strCommand As String)
        ' The file is overwritten each time with just the command and a line break.
        File.WriteAllText(MXInstantCrawlTxt, strCommand & vbCrLf)
    End Sub

    ''' <summary>
    ''' Sends the crawl files to every player at or under objNode. A player that cannot be reached
    ''' is reported in the activity log and in lblInstantCrawlResponse.
    ''' </summary>
    Public Sub subPushFileToPlayers(ByVal objNode As TreeNode)
        ' Nodes that are not players give "" and are skipped, but their children are still
        ' visited.
        Dim strAddress As String = strGetPlayerAddress(objNode)
        ' AndAlso means the upload runs only for a real address, and a failure keeps the red label
        ' through later successes.
        If strAddress <> "" AndAlso Not blnPushCrawlFiles(strAddress) Then
            lblInstantCrawlResponse.Text = "Error sending the crawl to " & strAddress & ". See Activity Logs for details."
            lblInstantCrawlResponse.ForeColor = Color.Red
        End If
        For Each objChild As TreeNode In objNode.Nodes
            subPushFileToPlayers(objChild)
        Next
    End Sub

    ''' <summary>
    ''' Sends an alert from the dashboard as the crawl: the alert text and the status command go to
    ''' the listed players at or under objNode, and each listed player gets "Success" or "Failure"
    ''' in cllAlertPlayerStatus.
    ''' </summary>
    Public Sub subPushFileToPlayers(ByVal objNode As TreeNode, ByVal cllPlayers As List(Of String), ByVal strStatus As String, ByVal strAlert As String)
        ' Writes the alert as the crawl files, pushes them only to the named players, and then
        ' gives every listed player a status.
        Try
            ' Backslashes are escaped before braces, so the brace escapes are not doubled: "a{b}"
            ' becomes "{\rtf1\ansi a\{b\}\par}".
            File.WriteAllText(MXInstantCrawlRTF, "{\rtf1\ansi " & Replace(Replace(Replace(strAlert, "\", "\\"), "{", "\{"), "}", "\}") & "\par}")
            subSaveMXInstantCrawlInfo()
            subSaveMXInstantCrawlTxt(strStatus)
            subPushAlertToPlayers(objNode, cllPlayers)
        Finally
            ' Every listed player gets a status, even when the push fails: HandleMessage waits for it.
            For Each strPlayer As String In cllPlayers
                ' The loop only fills players that have no status yet, so a result set by the push
                ' is kept.
                If Not cllAlertPlayerStatus.ContainsKey(strPlayer) Then cllAlertPlayerStatus(strPlayer) = "Failure"
            Next
        End Try
    End Sub

    Private Sub subPushAlertToPlayers(ByVal objNode As TreeNode, ByVal cllPlayers As List(Of String))
        ' Players are matched by node text against cllPlayers, and the status is stored under that
        ' same text.
        Dim strAddress As String = strGetPlayerAddress(objNode)
        If strAddress <> "" AndAlso cllPlayers.Contains(objNode.Text) Then
            ' blnPushCrawlFiles runs once as the condition, and IIf then picks the status string.
            cllAlertPlayerStatus(objNode.Text) = IIf(blnPushCrawlFiles(strAddress), "Success", "Failure")
        End If
        For Each objChild As TreeNode In objNode.Nodes
            subPushAlertToPlayers(objChild, cllPlayers)
        Next
    End Sub

    ''' <summary>
    ''' The address of the player that objNode shows, or "" when it is not a player.
    ''' </summary>
    Private Function strGetPlayerAddress(ByVal objNode As TreeNode) As String
        ' The node's Tag must be a NetworkSubdivision; any other Tag gives "".
        Dim nodeInfo As NetworkSubdivision = TryCast(objNode.Tag, NetworkSubdivision)
        If nodeInfo Is Nothing Then Return ""
        Dim playerInfo As MachineInformation = mainServerProcess.GetMachineInfo(nodeInfo)
        ' Divisions and other machine types give "", so only players are sent files.
        If playerInfo.unitType <> MachineInformation.MachineType.Player Then Return ""
        Return playerInfo.unitAddress
    End Function

    ''' <summary>
    ''' Uploads the crawl's text, settings and command files into the player's Instant Crawl folder.
    ''' </summary>
    Private Function blnPushCrawlFiles(ByVal strAddress As String) As Boolean
        ' Each step is shown on screen and written to strEditorLog.
        ShowProgressMessage("Start sending the instant crawl to " & strAddress)
        SaveLog("Start sending the instant crawl to " & strAddress, strEditorLog)
        Dim clientFTP As New FTPclient(strAddress, FTPUserID, FTPPassword)
        ' The files go in a fixed order: rich text, settings, then command.
        For Each strFile As String In New String() {MXInstantCrawlRTF, MXInstantCrawlInst, MXInstantCrawlTxt}
            ' Each file goes to the "Instant Crawl" folder on the player under its local file
            ' name.
            If Not clientFTP.Upload(strFile, "Instant Crawl\" & Path.GetFileName(strFile), 100000) Then
                ShowProgressMessage("Error sending the instant crawl to this IP: " & strAddress)
                SaveLog("Error sending the instant crawl to this IP: " & strAddress, strEditorLog)
                ' The first failed upload ends the push, so the files after it, including the
                ' command file, are not sent.
                Return False
            End If
        Next
        ShowProgressMessage("Finished sending the instant crawl to " & strAddress)
        SaveLog("Finished sending the instant crawl to " & strAddress, strEditorLog)
        Return True
    End Function

End Class
