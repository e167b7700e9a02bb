' Lets the operator edit the network tree of divisions, servers and players, and the players'
' playlists, from the main form. Property-grid edits are copied onto the matching
' NetworkSubdivision node. Depending on the edited property, the network structure file is then
' saved, the tree is rebuilt and the machine's INI file is rewritten. The tree's right-click menu
' is set up per node type, and its Enable and Disable items write the player INI directly.
' subNewPlayerCheck registers players found as INI files under the player folder, while
' subCheckForMerge merges chosen playlist set files into each activated player's scheduled sets
' and then flags that player for update.
Imports System.IO
Imports System.Timers
Imports System.Collections.ObjectModel
Imports System.Net.Mail
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.SqlClient
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed to LoadNetworkStructureInfo together with the tree whenever the tree is rebuilt after
    ''' an edit.
    ''' </summary>
    Public WithEvents ListViewGroups As System.Windows.Forms.ListView

    ''' <summary>
    ''' Handles a property-grid edit of the selected machine. The edited MachineInformation is
    ''' copied onto its tree subdivision. Then, depending on the changed property label, either the
    ''' structure file is saved and the tree reloaded, or the structure and settings files are
    ''' saved. Finally the machine's INI file and the player status file are rewritten. Any
    ''' exception stops the remaining steps and is only logged.
    ''' </summary>
    Private Sub propPlayer_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles propPlayer.PropertyValueChanged
        ' Lets pending window messages run before the edit is processed.
        Application.DoEvents()
        ' Apply passes no event arguments: the change is then the grid's selected item.
        If e Is Nothing Then e = New PropertyValueChangedEventArgs(propPlayer.SelectedGridItem, Nothing)
        Try
            Dim selNode As NetworkSubdivision
            ' Marks the grid as being edited; nothing in this method clears the mark.
            propPlayer.Tag = "Editing"
            Dim playerInfo As New MachineInformation
            ' The grid's selected object replaces the new instance, so playerInfo is the very
            ' object the grid is editing.
            playerInfo = propPlayer.SelectedObject
            ' The node is looked up by the edited Name, so after a rename it is searched for under
            ' its new name.
            selNode = mainServerProcess.GetNodeInfoFromName(mainServerProcess.mMainForm.treeViewNetworkStructure, playerInfo.Name)

            ' Edits are copied to the tree node only when the node found by name has the same ID,
            ' or, when the ID itself is edited, is the selected node whose machine the grid shows.
            If selNode.MachineID = playerInfo.ID OrElse (e.ChangedItem.Label = "ID" AndAlso selNode Is treeViewNetworkStructure.SelectedNode.Tag) Then
                selNode.UpdateReady = playerInfo.UpdateReady
                selNode.UpdateTime = playerInfo.UpdateTime
                Dim SubSchedFile As New SubdivisionScheduleFile
                SubSchedFile.FileName = playerInfo.Schedule
                selNode.Schedule = SubSchedFile
                selNode.Name = playerInfo.Name
                selNode.MachineID = playerInfo.ID
                selNode.Address = playerInfo.IPAddress
                selNode.Enabled = playerInfo.Enabled

                ' Division nodes carry no server or player object. For a server, a root server is
                ' created only when none exists, and any root player is removed; an existing
                ' server is left as it is. Every other type gets its EAS flag stored as the text
                ' "1" or "0".
                If playerInfo.unitType = MachineInformation.MachineType.Division Then
                    selNode.Server = Nothing
                    selNode.Player = Nothing
                ElseIf playerInfo.unitType = MachineInformation.MachineType.Server Then
                    If mainServerProcess.mNetworkStructure.RootDivision.Server Is Nothing Then
                        mainServerProcess.mNetworkStructure.RootDivision.Player = Nothing
                        mainServerProcess.mNetworkStructure.RootDivision.Server = New NetworkServer
                        mainServerProcess.mNetworkStructure.RootDivision.Server.Address = ""


                    End If
                Else
                    Dim EASSet As New SubdivisionEASSettings
                    If playerInfo.EASAvailable Then
                        EASSet.Available = "1"
                    Else
                        EASSet.Available = "0"
                    End If
                    selNode.EASSettings = EASSet
                End If


            End If
            mainServerProcess.intUpdate = 0
            propPlayer.Refresh()
            ' Labels in this list are handled by the block below. ResponseOverdueTime is in this
            ' list but not in the inner save list, so editing it saves no file here.
            If e.ChangedItem.Label = "Name" Or e.ChangedItem.Label = "ID" Or e.ChangedItem.Label = "Type" Or e.ChangedItem.Label = "EASAvailable" Or e.ChangedItem.Label = "UpdateTime" Or e.ChangedItem.Label = "IPAddress" Or e.ChangedItem.Label = "Schedule" Or e.ChangedItem.Label = "ResponseOverdueTime" Then
                If e.ChangedItem.Label = "Name" Or e.ChangedItem.Label = "ID" Then
                    If playerInfo.unitType = MachineInformation.MachineType.Server Then
                        MessageBox.Show("You must close and restart Traffic Manager Server for these changes to take effect", "InfoZone Player", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                End If
                ' Saving and then reloading rebuilds the whole tree from the file, which discards
                ' the old TreeNode objects. The node is therefore reselected by its possibly new
                ' name, so the tree and the grid stay in step.
                If e.ChangedItem.Label = "Schedule" Or e.ChangedItem.Label = "Name" Or e.ChangedItem.Label = "UpdateTime" Or e.ChangedItem.Label = "EASAvailable" Or e.ChangedItem.Label = "ID" Or e.ChangedItem.Label = "Type" Then
                    mainServerProcess.SaveNetworkStructureFile(FilePathNetworkStructure)
                    mainServerProcess.LoadNetworkStructureInfo(treeViewNetworkStructure, ListViewGroups)
                    treeViewNetworkStructure.SelectedNode = GetNode(playerInfo.Name, treeViewNetworkStructure.Nodes)
                    treeViewNetworkStructure.Focus()
                End If
                ' A schedule that differs from the one stored on the node flags the machine with
                ' UpdateReady = 1.
                If e.ChangedItem.Label = "Schedule" Then
                    Dim SubSchedule As New SubdivisionSchedule
                    SubSchedule = selNode.Schedule
                    Dim SubSchedFile As New SubdivisionScheduleFile
                    SubSchedFile = SubSchedule
                    If SubSchedFile.FileName <> playerInfo.Schedule Then
                        playerInfo.UpdateReady = 1
                    End If
                End If
                ' Reassigning the object makes the grid redraw with the values changed above.
                propPlayer.SelectedObject = playerInfo

            Else
                ' Check-in time and Enabled edits write no file here. Every remaining label saves
                ' the network structure and the settings XML.
                If e.ChangedItem.Label = "LastCheckInTime" Or e.ChangedItem.Label = "Enabled" Then
                Else
                    mainServerProcess.SaveNetworkStructureFile(FilePathNetworkStructure)
                    Application.DoEvents()
                    SaveSettingXMLFile()
                    Application.DoEvents()
                End If

            End If


            ' Keeps the overdue spinner in step with the root division's value. Non-numeric text
            ' throws in Convert.ToDecimal, which skips the INI and status writes below.
            If mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime.Length > 0 Then
                updnEmail.Value = Convert.ToDecimal(mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime)
            End If

            ' Servers get a server INI generated from their ID. Every other type has its player
            ' INI rewritten from the whole edited object.
            If playerInfo.unitType = MachineInformation.MachineType.Server Then
                mainServerProcess.subCreateServerINI(playerInfo.ID)
            Else
                mainServerProcess.subChangePlayerINI(playerInfo)
            End If


            ' Apply stays disabled until the grid is changed again.
            cmdApply.Enabled = False

            ' Written after every edit, including check-in time and Enabled changes.
            mainServerProcess.subSavePlayerStatusFile()
            Application.DoEvents()

        Catch ex As Exception
            SaveLog("An error has occurred in the propPlayer_PropertyValueChanged event" & ex.Message)

        End Try


    End Sub
    ''' <summary>
    ''' Searches the tree depth first and returns the first node whose Text equals strNodeText
    ''' exactly, or Nothing. Text containing a dot is never searched, so a dotted ID such as
    ''' "Main.Lobby" returns Nothing at once. A matching node's children are not searched. A
    ''' non-matching node with children is searched before its later siblings. For a tree Root &gt;
    ''' Lobby &gt; Player1, GetNode("Player1") recurses from Root into Lobby and returns Player1.
    ''' </summary>
    Public Function GetNode(strNodeText As String, cllTreeNodes As TreeNodeCollection) As TreeNode
        Dim foundNode As TreeNode = Nothing
        If Not strNodeText.Contains(".") Then
            For Each tn As TreeNode In cllTreeNodes
                If tn.Text = strNodeText Then
                    foundNode = tn
                ElseIf tn.GetNodeCount(False) > 0 Then
                    foundNode = GetNode(strNodeText, tn.Nodes)
                End If
                ' Stops at the first hit, so a later node with the same text cannot replace it.
                If foundNode IsNot Nothing Then Exit For
            Next
        End If

        Return foundNode
    End Function


    Private Sub cmdMinimize_Click(sender As Object, e As System.EventArgs) Handles cmdMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Builds the tree's context menu on a right click. Each item is first made visible and enabled
    ''' and given its default image and text, because the menu keeps whatever state the previous
    ''' click left. The node's machine type then narrows what is offered.
    ''' </summary>
    Private Sub treeViewNetworkStructure_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles treeViewNetworkStructure.MouseDown


        If e.Button = MouseButtons.Right Then
            ' Select the clicked node
            Dim selNode As TreeNode = treeViewNetworkStructure.GetNodeAt(e.X, e.Y)
            ' A click on empty space shows no menu.
            If selNode Is Nothing Then
                Exit Sub
            End If
            ' A right click does not change the TreeView selection by itself, so the node under
            ' the cursor is selected here for the menu items to act on.
            treeViewNetworkStructure.SelectedNode = selNode

            AddToolStripMenuItem.Visible = True
            AddToolStripMenuItem.Enabled = True
            AddDivisionToolStripMenuItem.Visible = True
            AddDivisionToolStripMenuItem.Enabled = True
            DeleteToolStripMenuItem.Visible = True
            DeleteToolStripMenuItem.Enabled = True
            EnableToolStripMenuItem.Enabled = True
            EnableToolStripMenuItem.Visible = True
            DisableToolStripMenuItem.Enabled = True
            DisableToolStripMenuItem.Visible = True
            MoveUpToolStripMenuItem.Visible = True
            MoveDownToolStripMenuItem.Visible = True
            MoveUpToolStripMenuItem.Enabled = True
            MoveDownToolStripMenuItem.Enabled = True
            ToolStripSeparator2.Visible = True
            MoveToAnotherDivisionToolStripMenuItem.Visible = True
            MoveToAnotherDivisionToolStripMenuItem.Enabled = True

            DeleteToolStripMenuItem.Image = My.Resources.delete
            MoveUpToolStripMenuItem.Image = My.Resources.arrow_medium_up
            MoveDownToolStripMenuItem.Image = My.Resources.arrow_medium_down
            MoveToAnotherDivisionToolStripMenuItem.Image = My.Resources.arrow_medium_left
            DeleteToolStripMenuItem.Text = "Delete"


            ' Only nodes tagged with a NetworkSubdivision get a menu; other tags show nothing.
            If TypeOf selNode.Tag Is NetworkSubdivision Then
                Dim selectedNodeInfo As NetworkSubdivision = TryCast(selNode.Tag, NetworkSubdivision)
                ' Stores the node in the form-level field of the same name for the menu handlers.
                Me.selectedNodeInfo = selectedNodeInfo
                Dim playerInfo As MachineInformation = mainServerProcess.GetMachineInfo(selectedNodeInfo)
                AddToolStripMenuItem.Text = "Add player to " & treeViewNetworkStructure.SelectedNode.Text
                AddDivisionToolStripMenuItem.Text = "Add division to " & treeViewNetworkStructure.SelectedNode.Text



                ' A player can be enabled or disabled (whichever it currently is not), deleted and
                ' moved, but nothing can be added under it.
                If playerInfo.Type = MachineInformation.MachineType.Player Then
                    If playerInfo.Enabled Then
                        DisableToolStripMenuItem.Enabled = True
                        EnableToolStripMenuItem.Enabled = False
                    Else
                        EnableToolStripMenuItem.Enabled = True
                        DisableToolStripMenuItem.Enabled = False
                    End If
                    AddToolStripMenuItem.Enabled = False
                    AddDivisionToolStripMenuItem.Enabled = False
                    DeleteToolStripMenuItem.Enabled = True
                    AddToolStripMenuItem.Text = "Add"
                    ctxNetwork.Show(treeViewNetworkStructure, New Point(e.X, e.Y))
                ElseIf playerInfo.Type = MachineInformation.MachineType.Server Or playerInfo.Type = MachineInformation.MachineType.Division Then
                    EnableToolStripMenuItem.Enabled = False
                    DisableToolStripMenuItem.Enabled = False
                    MoveToAnotherDivisionToolStripMenuItem.Enabled = False
                    AddToolStripMenuItem.Enabled = True
                    AddDivisionToolStripMenuItem.Enabled = True
                    DeleteToolStripMenuItem.Enabled = False
                    If playerInfo.Type = MachineInformation.MachineType.Server Then
                        ' The root server is recognised by the root division's name. Its Delete
                        ' item becomes Refresh, and moving it is turned off.
                        If selectedNodeInfo.Name = mainServerProcess.mNetworkStructure.RootDivision.Name Then
                            DeleteToolStripMenuItem.Enabled = True
                            DeleteToolStripMenuItem.Text = "Refresh"
                            DeleteToolStripMenuItem.Image = My.Resources.refresh_backwards
                            MoveUpToolStripMenuItem.Enabled = False
                            MoveDownToolStripMenuItem.Enabled = False
                            ToolStripSeparator2.Enabled = False


                        End If
                    End If
                    ' Only a division with no subdivisions may be deleted.
                    If playerInfo.Type = MachineInformation.MachineType.Division And selectedNodeInfo.Subdivisions.Count = 0 Then
                        DeleteToolStripMenuItem.Enabled = True
                    End If
                    ctxNetwork.Show(treeViewNetworkStructure, New Point(e.X, e.Y))
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Disables the selected player after a Yes answer. The player is found by the subdivision's
    ''' MachineID, and its INI is rewritten with Enabled off.
    ''' </summary>
    Private Sub DisableToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles DisableToolStripMenuItem.Click
        ' Hiding the menu and pumping messages closes it before the modal dialog appears.
        ctxNetwork.Visible = False
        Application.DoEvents()
        Dim Response As Integer = MessageBox.Show("Are you sure you wish to disable this player?", "Confirmation Required", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' vbNo has the same value as DialogResult.No, so the comparison works on the Integer
        ' result.
        If Response = vbNo Then Exit Sub
        Dim subdivisionInfo As NetworkSubdivision = TryCast(treeViewNetworkStructure.SelectedNode.Tag, NetworkSubdivision)
        Dim playerInfo As MachineInformation = mainServerProcess.GetMachineInfoByID(subdivisionInfo.MachineID)

        ' Only players are changed; other types write nothing.
        If playerInfo.Type = MachineInformation.MachineType.Player Then
            playerInfo.Enabled = False
            mainServerProcess.subChangePlayerINI(playerInfo)
            ' Reselecting the object refreshes the grid with the new Enabled value.
            propPlayer.SelectedObject = playerInfo
        End If


    End Sub

    ''' <summary>
    ''' Enabling asks for no confirmation. It looks the machine up from the subdivision itself
    ''' rather than by ID, and only players are changed.
    ''' </summary>
    Private Sub EnableToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EnableToolStripMenuItem.Click
        Dim selectedNodeInfo As NetworkSubdivision = TryCast(treeViewNetworkStructure.SelectedNode.Tag, NetworkSubdivision)
        Dim playerInfo As MachineInformation = mainServerProcess.GetMachineInfo(selectedNodeInfo)

        If playerInfo.Type = MachineInformation.MachineType.Player Then
            playerInfo.Enabled = True
            mainServerProcess.subChangePlayerINI(playerInfo)
            propPlayer.SelectedObject = playerInfo
        End If
    End Sub


    ''' <summary>
    ''' Registers new players automatically. Each INI file under the player folder whose path
    ''' contains the root division's name is read. A player that is not yet in the structure and has
    ''' no NewID entry is added to the tree and as a child of the root subdivision, and the player
    ''' status file is saved. With AutoSense checked, subfolders are scanned as well as the top
    ''' folder. A failure in any file ends the whole scan and is logged.
    ''' </summary>
    Public Sub subNewPlayerCheck()
        Dim subdivisionInfo As NetworkSubdivision
        Try
            Dim strPlayer As String
            Dim strMachineID As String
            Dim boolPlaylistsEdited As Boolean
            Dim playerFiles As ReadOnlyCollection(Of String)
            Dim rootSubdivision As NetworkSubdivision
            Dim strRoot As String = mainServerProcess.mNetworkStructure.RootDivision.Name

            ' New players are attached to the subdivision of the first top-level tree node.
            rootSubdivision = TryCast(treeViewNetworkStructure.Nodes.Item(0).Tag, NetworkSubdivision)
            If chkAutoSense.Checked = False Then
                playerFiles = My.Computer.FileSystem.GetFiles(FolderEIZPlayer, FileIO.SearchOption.SearchTopLevelOnly, "*.INI") 'gets all player names by collecting names of files
            Else
                playerFiles = My.Computer.FileSystem.GetFiles(FolderEIZPlayer, FileIO.SearchOption.SearchAllSubDirectories, "*.INI") 'gets all player names by collecting names of files
            End If
            For Each strPlayerFile In playerFiles

                ' Comparing upper-cased forms makes the match case-insensitive, so root "Main"
                ' matches a path containing "MAIN" or "main".
                If strPlayerFile.ToUpper.Contains(UCase(strRoot)) Then
                    Dim infoPlayer As New FileInfo(strPlayerFile)
                    ' An empty INI file is regenerated: the machine ID is cut from the file name
                    ' by the two token helpers, and subCreatePlayerINI writes a fresh file, which
                    ' is then read below.
                    If infoPlayer.Length = 0 Then
                        strMachineID = GetAfterTokenStr(strPlayerFile, "\")
                        strMachineID = GetBeforeTokenStr(strMachineID, ".")
                        mainServerProcess.subCreatePlayerINI(strMachineID)

                    End If
                    Dim strType As String = GetValueFromINIFile(strPlayerFile, "Setting", "Type")
                    ' Type is accepted either as the number 0 or as the word Player; all other
                    ' types are skipped.
                    If strType = "0" Or strType = "Player" Then
                        strMachineID = GetValueFromINIFile(strPlayerFile, "Setting", "Name")
                        Dim boolNewID As Boolean = False
                        ' Any non-empty NewID value keeps the file from being added automatically.
                        If GetValueFromINIFile(strPlayerFile, "Setting", "NewID").Length > 0 Then
                            boolNewID = True
                        End If
                        subdivisionInfo = mainServerProcess.GetNodeInfoFromTreeView(treeViewNetworkStructure, strMachineID)
                        ' The node text is the part of the machine ID after the dot, which is also
                        ' what GetNode searches for.
                        strPlayer = GetAfterTokenStr(strMachineID, ".")
                        ' A subdivision that already holds a player object counts as registered,
                        ' so a player is not added twice.
                        If subdivisionInfo.Player Is Nothing And boolNewID = False Then
                            mainServerProcess.subAddNodeToTreeView(treeViewNetworkStructure, strMachineID, False)
                            Dim treenode As TreeNode = GetNode(strPlayer, treeViewNetworkStructure.Nodes)
                            ' Adding is repeated until a node with the player's text can be found,
                            ' because the new node is looked up by its text rather than returned.
                            Do While treenode Is Nothing
                                mainServerProcess.subAddNodeToTreeView(treeViewNetworkStructure, strMachineID, False)
                                treenode = GetNode(strPlayer, treeViewNetworkStructure.Nodes)
                            Loop
                            ' The new node's tag is set to the player name string before the INI
                            ' helper runs.
                            treenode.Tag = strPlayer

                            Dim playerInfo As MachineInformation
                            ' The INI is read back into a MachineInformation. Its address, times,
                            ' update flags, schedule and EAS flag are then copied onto the
                            ' subdivision.
                            playerInfo = mainServerProcess.subAddPlayerINI(treenode, False) 'add player to computer list
                            playerInfo = mainServerProcess.subGetPlayerInfo(playerInfo)
                            subdivisionInfo.Player = New NetworkPlayer
                            subdivisionInfo.Player.Address = playerInfo.IPAddress
                            subdivisionInfo.Address = playerInfo.IPAddress
                            subdivisionInfo.LastCheckInTime = playerInfo.LastCheckInTime
                            subdivisionInfo.MachineID = strMachineID
                            subdivisionInfo.Name = strPlayer
                            subdivisionInfo.Enabled = playerInfo.Enabled
                            subdivisionInfo.UpdateReady = playerInfo.UpdateReady
                            subdivisionInfo.UpdateTime = playerInfo.UpdateTime
                            subdivisionInfo.UploadFrequency = playerInfo.UploadFrequency
                            Dim scheduleFile As New SubdivisionScheduleFile
                            scheduleFile.FileName = playerInfo.Schedule
                            subdivisionInfo.Schedule = scheduleFile
                            Dim easSettings As New SubdivisionEASSettings
                            If playerInfo.EASAvailable Then
                                easSettings.Available = "1"
                            Else
                                easSettings.Available = "0"
                            End If
                            subdivisionInfo.EASSettings = easSettings
                            mainServerProcess.AddChildToNetwork(rootSubdivision, subdivisionInfo)
                            SaveLog(strPlayer & " was added to the network via AutoSense")
                            ' A three-part ID such as "A.B.C" needs a third level. When the
                            ' structure has fewer levels, "Division 2" is added and the structure
                            ' file is saved.
                            Dim IDArray() As String = Split(subdivisionInfo.MachineID, ".")
                            If IDArray.Length = 3 Then
                                If mainServerProcess.mNetworkStructure.Levels.Count < 3 Then
                                    mainServerProcess.mNetworkStructure.Levels.Add("Division 2")
                                    mainServerProcess.SaveNetworkStructureFile(FilePathNetworkStructure)
                                End If
                            End If

                            ' The status file is saved once for each added player, inside the
                            ' loop.
                            mainServerProcess.subSavePlayerStatusFile()
                            SaveLog(strPlayer & " was added to the PlayerStatus file")
                        End If


                    End If
                End If

            Next
            If boolPlaylistsEdited = True Then
                propPlayer.Refresh()
                Application.DoEvents()
                mainServerProcess.SaveNetworkStructureFile(FilePathNetworkStructure)
            End If
        Catch ex As Exception
            SaveLog("Player found, but an error occurred in subNewPlayerCheck: " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Merges playlists for each known player whose section in the playlists INI has ACTIVATE equal
    ''' to the exact text "True". The merge uses that player's CURRENTPLAYLIST list, and the flag is
    ''' then cleared so the next pass does not repeat the merge.
    ''' </summary>
    Private Sub subCheckForMerge()
        Try
            Dim strPlaylistsFile As String
            Dim PlaylistsINIFile As IniFile
            Dim infoPlaylistsFile As New FileInfo(FilePathPlaylists)
            ' A copy of the playlists file is kept in the settings folder, overwriting the
            ' previous copy, but only when the file exists and is not empty.
            If infoPlaylistsFile.Exists AndAlso infoPlaylistsFile.Length > 0 Then
                infoPlaylistsFile.CopyTo(FolderSettings & "\Playlists.ini", True)
            End If
            strPlaylistsFile = FolderSettings & "\Playlists.ini"
            strPlaylistsFile = FilePathPlaylists


            ' With no players there is nothing to merge, so the INI file is not opened.
            If mainServerProcess.cllPlayers.Count = 0 Then
                Exit Sub
            End If
            PlaylistsINIFile = New IniFile(strPlaylistsFile)
            Dim strPlayerStatus As String
            For Each strPlayer In mainServerProcess.cllPlayers
                strPlayerStatus = PlaylistsINIFile.IniReadValue(strPlayer, "ACTIVATE")

                If strPlayerStatus = "True" Then
                    Dim strSelected As String = PlaylistsINIFile.IniReadValue(strPlayer, "CURRENTPLAYLIST")
                    subMergeSets(strPlayer, strSelected)

                    ' subMergeSets logs and returns on its own errors without throwing, so the
                    ' flag is reset even when the merge stopped early.
                    PlaylistsINIFile.IniWriteValue(strPlayer, "Activate", "False")
                End If
            Next

        Catch ex As Exception
            SaveLog(ex.Message & " in subCheckForMerge")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the subdivision tree recursively and passes each leaf subdivision (one with no
    ''' children) to subGetPlaylistsInfo.
    ''' </summary>
    Private Sub subUpdatePlaylistInfo(ByVal subdivision As NetworkSubdivision)
        For Each childSubdivision In subdivision.Subdivisions
            If childSubdivision.Subdivisions.Count = 0 Then
                childSubdivision = mainServerProcess.subGetPlaylistsInfo(childSubdivision)
            Else
                subUpdatePlaylistInfo(childSubdivision)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Builds each set file named in the player's schedule from the chosen playlists. For every
    ''' scheduled set, the content after "On=True" in each chosen playlist's set file is gathered.
    ''' The scheduled set's file from the sets folder is then copied line by line into a temporary
    ''' file, with the gathered content inserted after the "On=" line of the matching layer section.
    ''' The result overwrites that set in the player's folder. Any error is logged and leaves the
    ''' player unflagged.
    ''' </summary>
    Private Sub subMergeSets(ByVal strPlayerName As String, ByVal strPlaylist As String)
        Dim ReadFlag As Boolean = False
        Dim treePlayer As TreeNode = GetNode(strPlayerName, treeViewNetworkStructure.Nodes)
        Dim playerSubdivision As NetworkSubdivision
        Dim strMachineID As String
        playerSubdivision = mainServerProcess.GetNodeInfoFromName(treeViewNetworkStructure, strPlayerName)
        ' The machine's schedule, found by machine ID, is what subGetSetNames reads the
        ' comma-separated set names from.
        strMachineID = mainServerProcess.GetMachineSchedule(playerSubdivision.MachineID)
        ' Reloads the playlist info so the Shuffle setting read below is current.
        playerSubdivision = mainServerProcess.subGetPlaylistsInfo(playerSubdivision)
        Dim strAllSetNames As String = subGetSetNames(strMachineID) 'gets set names in schedule for machine
        Dim strAllSetArray As String() = Split(strAllSetNames, ",")
        Dim strChosenSetArray As String() = Split(strPlaylist, ",")
        ' Both names refer to one array, so the loop below replaces each playlist name with its
        ' set file path; for example, "Morning" becomes FolderPlaylists\Morning\Morning.set.
        Dim strPathChosenSetArray() As String = strChosenSetArray
        For chos As Integer = LBound(strChosenSetArray) To UBound(strChosenSetArray)
            strPathChosenSetArray(chos) = FolderPlaylists & "\" & strChosenSetArray(chos) & "\" & strChosenSetArray(chos) & ".set"
        Next
        ' Declared outside the set loop, so lines gathered for one scheduled set stay in the list
        ' for the next one.
        Dim strAllContent As New System.Collections.Generic.List(Of String)
        Try
            For alls As Integer = LBound(strAllSetArray) To UBound(strAllSetArray)
                ' The content, the layer number and the temporary file start fresh for each
                ' scheduled set.
                Dim strContent As String = String.Empty
                Dim strLayerNum As String = String.Empty
                Dim strClientTempFile = Path.GetTempFileName()
                For chos As Integer = LBound(strChosenSetArray) To UBound(strChosenSetArray)
                    Dim strSetCheck As String = strPathChosenSetArray(chos)
                    Dim fileTime As DateTime = File.GetLastWriteTime(strSetCheck)
                    Dim fileDate As DateTime = DateTime.Today
                    ' A set file last written before today is used as it is. One written today is
                    ' swapped for its backup (Morning.bak.set for Morning.set) when that backup
                    ' exists.
                    If fileTime.Date < fileDate Then 'if file not edited today
                        strSetCheck = strSetCheck
                    Else
                        strSetCheck = strSetCheck.Replace(".set", ".bak.set")
                        If Not File.Exists(strSetCheck) Then
                            strSetCheck = strSetCheck.Replace(".bak.set", ".set")
                        End If
                    End If
                    If File.Exists(strSetCheck) Then
                        Using objSetFirstHalf As New StreamReader(strSetCheck)
                            Dim filecontent As String = objSetFirstHalf.ReadToEnd

                            Dim strCheckForLayer As String = "Layer="
                            ' InStr is one-based, so removing one less than its result drops
                            ' everything before "Layer="; with "Layer=" at position 10, nine
                            ' characters are removed.
                            filecontent = filecontent.Remove(0, InStr(filecontent, "Layer=") - 1) 'starts reading from "Layer="
                            If filecontent.Substring(0, 6) = strCheckForLayer Then
                                ' The layer number is every digit after "Layer=", so "Layer=7"
                                ' gives "7" and "Layer=12" gives "12".
                                strLayerNum = System.Text.RegularExpressions.Regex.Match(filecontent, "^Layer=(\d+)").Groups(1).Value
                            Else
                                strLayerNum = filecontent.Substring(InStr(filecontent, "Layer="), 1)
                            End If
                            ' Removing InStr + 8 characters drops the text up to and including
                            ' "On=True" plus the two line-break characters after it. With
                            ' "On=True" at position 20, 28 characters are removed, so the kept
                            ' text starts on the next line.
                            filecontent = filecontent.Remove(0, InStr(filecontent, "On=True") + 8) 'starts reading lines after this start
                            ' Each chosen file's body is appended in turn. The layer number kept
                            ' is the one from the last file read.
                            strContent += filecontent
                        End Using

                        ReadFlag = False ' each chosen file is read from its own "On=" line
                        Using objSetSecondHalf As New StreamReader(strSetCheck)
                            Dim line As [String] = objSetSecondHalf.ReadLine
                            ' ReadFlag turns on at the first "On=" line and stays on for the rest
                            ' of this file. Its "[" and "Layer=" lines are skipped, but every other
                            ' line is kept.
                            While (line IsNot Nothing)
                                If (line.StartsWith("[") Or line.StartsWith("Layer=")) Then 'if line starts with [ or Layer= dont add
                                ElseIf (line.StartsWith("On=")) Then
                                    ReadFlag = True ' start reading lines when got to this line
                                ElseIf ReadFlag Then
                                    strAllContent.Add(line)
                                End If
                                line = objSetSecondHalf.ReadLine
                            End While

                        End Using
                    End If

                Next
                ReadFlag = False ' stop reading lines, next 
                ' With Shuffle on, the appended text is replaced by the collected lines in random
                ' order.
                If playerSubdivision.Playlists.Shuffle Then
                    strContent = subShuffleLines(strAllContent)
                End If
                ' The scheduled set's template is read from the sets folder by its name.
                Dim strCurrentSetPath As String = FolderSets & "\" & strAllSetArray(alls)
                Using objAllSet As New StreamReader(strCurrentSetPath),
                objClientFile As New StreamWriter(strClientTempFile)
                    Dim line As String = objAllSet.ReadLine
                    While (line IsNot Nothing)
                        ' The section to fill starts at the line for the layer taken from the
                        ' chosen files; its Type line is copied unchanged.
                        If (line.StartsWith("Layer=" & strLayerNum)) Then
                            ReadFlag = True
                            objClientFile.WriteLine(line)
                        ElseIf (ReadFlag And line.StartsWith("Type=")) Then
                            objClientFile.WriteLine(line)
                        ElseIf (ReadFlag And line.StartsWith("On=")) Then
                            ' Every "On=True" left in the gathered content is replaced by the
                            ' template's own On line (for example "On=False") before the content
                            ' is written after that line. The flag then clears, so the rest of the
                            ' template is copied verbatim.
                            strContent = Replace(strContent, "On=True", line)
                            Dim boolOptions As Boolean = line.Substring(InStr(line, "="))
                            objClientFile.WriteLine(line)
                            objClientFile.Write(strContent)
                            ReadFlag = False
                            line = Nothing
                        Else
                            objClientFile.WriteLine(line)
                        End If
                        line = objAllSet.ReadLine
                    End While

                End Using
                ' The finished set overwrites the file of the same name in the player's folder,
                ' and the temporary file is then removed.
                File.Copy(strClientTempFile, FolderEIZPlayer & "\" & strPlayerName & "\" & strAllSetArray(alls), True)
                File.Delete(strClientTempFile)


            Next
        Catch ex As Exception
            SaveLog(ex.Message & " in subMergeSets")
            Exit Sub
        End Try


        ' Runs after the Try, so the playlist is recorded and the player flagged for update only
        ' when the merge ended without an error.
        subSetCurrentPlaylist(playerSubdivision, strPlaylist)
        ' Both the subdivision and the machine record are flagged with UpdateReady = 1, and the
        ' player INI is rewritten with that flag.
        playerSubdivision.UpdateReady = 1
        Dim mInfo As MachineInformation = mainServerProcess.GetMachineInfoByID(playerSubdivision.MachineID)
        mInfo.UpdateReady = 1
        mainServerProcess.subChangePlayerINI(mInfo)


    End Sub
    ''' <summary>
    ''' Returns the lines in random order, each followed by a line break. Each step picks a random
    ''' index among the remaining lines, appends that line and removes it. With three lines, the
    ''' first pick is 0, 1 or 2 and the next is among the two left. On an error, the text built so
    ''' far is returned.
    ''' </summary>
    Private Function subShuffleLines(ByVal lstAllLines As System.Collections.Generic.List(Of String)) As String
        Dim strNewShuffle = ""
        Try
            Dim strrand As Integer
            Dim strShufflelines As New System.Collections.Generic.List(Of String)
            ' The assignment shares the caller's list rather than copying it, so the caller's list
            ' is empty when this returns.
            strShufflelines = lstAllLines

            Dim strRandomizer As New Random()
            While (strShufflelines.Count > 0)
                strrand = strRandomizer.[Next](0, strShufflelines.Count)
                strNewShuffle = strNewShuffle & strShufflelines(strrand) & vbNewLine
                strShufflelines.RemoveAt(strrand)
            End While
        Catch ex As Exception
            SaveLog(ex.Message & " in subShuffleLines")
        End Try
        Return strNewShuffle
    End Function

    ''' <summary>
    ''' Records the chosen playlist list under Setting/CurrentPlaylist in the player's INI file.
    ''' That file sits in the player folder's subfolder named after the subdivision and is named
    ''' after the machine ID plus .INI. An empty machine ID writes nothing. The subfolder is created
    ''' if missing, but nothing is written when the INI file itself does not exist.
    ''' </summary>
    Private Sub subSetCurrentPlaylist(ByVal subdivision As NetworkSubdivision, ByVal strPlaylist As String)
        Dim strINIFile As String = ""
        Dim strMachineID As String = subdivision.MachineID
        If strMachineID = "" Then Exit Sub
        If Directory.Exists(FolderEIZPlayer & "\" & subdivision.Name) = False Then
            CreateFolder(FolderEIZPlayer & "\" & subdivision.Name)
        End If
        strINIFile = FolderEIZPlayer & "\" & subdivision.Name & "\" & strMachineID & ".INI"
        If File.Exists(strINIFile) = False Then Exit Sub
        Try
            Dim INIFile As New IniFile(strINIFile)
            INIFile.IniWriteValue("Setting", "CurrentPlaylist", strPlaylist)
        Catch ex As Exception
            SaveLog(ex.Message & " in subSetCurrentPlaylist")
        End Try
    End Sub

End Class
