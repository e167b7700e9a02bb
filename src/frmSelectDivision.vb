Option Strict On
Option Explicit On 

Public Class frmSelectDivision

    '''<summary>
    ''' Component constructor
    '''</summary>
    Public Sub New()
    End Sub

    Private WithEvents objServerProcess As ServerProcess = ServerProcess.GetServerProcess()

    Private Sub UserForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitializeComponent()

        objServerProcess.LoadNetworkStructureInfo(tvPlayers, lvPlayers)
        tvPlayers.CheckBoxes = False
        tvPlayers.ExpandAll()

        'Filters out rooms with computers playing on it. Can't highlight room to be moved when it overlaps with his/her computer
        For Each strPlayer As String In objServerProcess.cllPlayers
            Dim nodPlayer As System.Windows.Forms.TreeNode
            ' Every name in cllPlayers must match a node's text; otherwise the lookup returns
            ' Nothing and setting ForeColor throws.
            nodPlayer = FindNodeByNodeName(strPlayer)
            nodPlayer.ForeColor = System.Drawing.SystemColors.ControlLight
        Next

        tvPlayers.Select()

        ' The caption must hold a four-character prefix and then " To ". The name is the text in
        ' between, trimmed: for "Move Lobby To X", LastIndexOf(" To ") is 10, so Substring(4, 6)
        ' gives " Lobby", which trims to "Lobby". The last " To " ends the name, so a name such as
        ' "Tower" keeps its "To". Without " To " the length is negative and Substring throws.
        Dim strNodeToBeMoved As String = Me.Text.Substring(4, Me.Text.LastIndexOf(" To ") - 4)
        Dim objNodeToBeMoved As System.Windows.Forms.TreeNode
        objNodeToBeMoved = FindNodeByNodeName(Trim(strNodeToBeMoved))
        objNodeToBeMoved.ForeColor = System.Drawing.SystemColors.HotTrack

    End Sub

    Public Function FindNodeByNodeName(ByVal NodeName As String) As System.Windows.Forms.TreeNode
        Return SelectNode(tvPlayers.Nodes, NodeName)
    End Function

    Private Function SelectNode(ByVal Nodes As TreeNodeCollection, ByVal NodeName As String) As System.Windows.Forms.TreeNode
        Dim Node As System.Windows.Forms.TreeNode = Nothing
        Dim i As Integer = 0
        ' Searches depth-first and returns the first node whose text equals NodeName, or Nothing.
        ' A name that appears in two divisions resolves to the first one reached.
        While Node Is Nothing AndAlso i <> Nodes.Count
            If Nodes(i).Text = NodeName Then
                Node = Nodes(i)
            Else
                If Nodes(i).Nodes.Count > 0 Then Node = SelectNode(Nodes(i).Nodes, NodeName)
                i += 1
            End If
        End While
        Return Node
    End Function

    ''' <summary>
    ''' Raised only when the tree's DrawMode is an owner-draw mode.
    ''' </summary>
    Private Sub tvPlayers_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles tvPlayers.DrawNode

        For Each strPlayer As String In objServerProcess.cllPlayers
            Dim nodPlayer As System.Windows.Forms.TreeNode
            nodPlayer = FindNodeByNodeName(strPlayer)
            nodPlayer.ForeColor = System.Drawing.SystemColors.GrayText
        Next

        Dim nodTemp As System.Windows.Forms.TreeNode
        Dim strPlayerProcessID As String
        Dim NetworkSubdivision As NetworkSubdivision

        For Each nodTemp In tvPlayers.Nodes
            ' FullPath joins node texts with "\", so "Root\East" becomes the ID "Root.East".
            strPlayerProcessID = nodTemp.FullPath
            strPlayerProcessID = strPlayerProcessID.Replace("\", ".")

            NetworkSubdivision = objServerProcess.GetSubdivisionByID(strPlayerProcessID)
            If Not (NetworkSubdivision.Player Is Nothing) Then
                Dim linebrush, backbrush As System.Drawing.Color

                If (e.State And TreeNodeStates.Selected) = TreeNodeStates.Selected Then
                    linebrush = System.Drawing.SystemColors.Highlight
                    backbrush = System.Drawing.SystemColors.HighlightText
                    ' The node is currently selected in the tree
                ElseIf (e.State And TreeNodeStates.Hot) = TreeNodeStates.Hot Then
                    linebrush = System.Drawing.SystemColors.HotTrack
                    backbrush = System.Drawing.SystemColors.HighlightText
                    ' The node is currently being hovered over
                Else
                    linebrush = e.Node.BackColor
                    backbrush = e.Node.ForeColor

                End If

                Dim rect As System.Drawing.Rectangle = e.Node.Bounds
                rect.X = 60
                Using sb As New System.Drawing.SolidBrush(linebrush)
                    e.Graphics.FillRectangle(sb, rect)
                End Using

                ' Draw the node text
                System.Windows.Forms.TextRenderer.DrawText(e.Graphics, e.Node.Text, tvPlayers.Font, rect, backbrush, linebrush)

                ' If the node is focused, draw the focus indication around the node text
                If (e.State And TreeNodeStates.Focused) = TreeNodeStates.Focused Then
                    System.Windows.Forms.ControlPaint.DrawFocusRectangle(e.Graphics, rect, backbrush, linebrush)
                End If

                e.DrawDefault = False
            Else
                e.DrawDefault = True
            End If

        Next

    End Sub

    Public Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Move clicked node to new destination

        Try
            Dim nodSubdivisionToBeMoved As System.Windows.Forms.TreeNode
            nodSubdivisionToBeMoved = tvPlayers.SelectedNode
            Dim strMovedNodeID As String = nodSubdivisionToBeMoved.FullPath
            strMovedNodeID = strMovedNodeID.Replace("\", ".")
            Dim NewParentNetworkSubdivision As NetworkSubdivision
            NewParentNetworkSubdivision = objServerProcess.GetSubdivisionByID(strMovedNodeID)

            ' The main form's selected node is taken as the player being moved. A top-level node
            ' has no Parent, so this throws and the catch reports it.
            Dim strOriginalParentID As String = objServerProcess.mMainForm.treeViewNetworkStructure.SelectedNode.Parent.FullPath
            strOriginalParentID = strOriginalParentID.Replace("\", ".")

            Dim OriginalParentNetworkSubdivision As NetworkSubdivision
            OriginalParentNetworkSubdivision = objServerProcess.GetSubdivisionByID(strOriginalParentID)

            ' Picking the division the player is already in skips every change and only closes the
            ' dialog.
            If strMovedNodeID = strOriginalParentID Then Exit Try
            'Do nothing

            Dim strMovedName As String
            strMovedName = Me.Text.Substring(4, Me.Text.LastIndexOf(" To ") - 4)
            Dim NewSubdivision As NetworkSubdivision
            NewSubdivision = objServerProcess.GetSubdivisionByID(strOriginalParentID & "." & Trim(strMovedName))

            ' The new ID is the chosen division's path plus the player name: "Root.West" and
            ' "Lobby" give "Root.West.Lobby".
            Dim strNewPlayerID As String = strMovedNodeID & "." & Trim(Me.Text.Substring(4, Me.Text.LastIndexOf(" To ") - 4))

            ' The player is removed from the network structure before it is re-added under its new
            ' ID.
            objServerProcess.subRemoveChildFromNetwork(objServerProcess.mNetworkStructure.RootDivision, NewSubdivision)

            ' The settings file is located by the old ID, e.g. "Root.East.Lobby", and gets the new
            ' location written into it.
            Dim strNewID As String = strOriginalParentID & "." & Trim(strMovedName)
            subEditPlayerINI(strNewID)

            objServerProcess.subAddNodeToTreeView(objServerProcess.mMainForm.treeViewNetworkStructure, strNewPlayerID, False) 'Adds new node to treeview structure
            subAddPlayerToNetwork(NewSubdivision, strNewPlayerID)

            objServerProcess.subSavePlayerStatusFile()
            Application.DoEvents()

        Catch ex As Exception
            ' Any failure is only shown, and the dialog still closes. Steps already done before
            ' the failure are not undone.
            MessageBox.Show(ex.Message)

        End Try

        Me.Close()
    End Sub

    Private Sub tvPlayers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPlayers.AfterSelect
        cmdOK.Enabled = True

        For Each strPlayer As String In objServerProcess.cllPlayers
            If e.Node.Text = strPlayer Then
                ' A node whose text names a logged-on player cannot be a destination.
                cmdOK.Enabled = False
                'Disables OK_Button if selected node already has a computer logged on
            End If
        Next

    End Sub

    Private Sub subEditPlayerINI(ByVal strID As String)
        'Writes the new destination for the room in the NewID field of the player INI file
        'Makes sure the changes are made to the INI file for the next time they log on

        Dim LocationSettingsFile As String = ModVariables.FolderEIZPlayer & "\" & ModFunctions.GetAfterTokenStr(strID, ".") & "\" & strID & ".INI"
        Dim NewSubdivision As System.Windows.Forms.TreeNode 'Used to edit player's INI file
        NewSubdivision = tvPlayers.SelectedNode
        Dim NewID As String = NewSubdivision.FullPath
        NewID = NewID.Replace("\", ".")

        ' When the settings file does not exist, nothing is written and no error is raised.
        If System.IO.File.Exists(LocationSettingsFile) Then
            Dim INIFileDetails As New IniFile(LocationSettingsFile)
            INIFileDetails.IniWriteValue("Setting", "NewID", NewID & "." & ModFunctions.GetAfterTokenStr(strID, "."))
            'Edits INI file with new room assignment
        End If

    End Sub

    Private Sub subAddPlayerToNetwork(ByVal objExistingSubdivision As NetworkSubdivision, ByVal strPlayerID As String)

        Dim NewSubdivision As NetworkSubdivision = objServerProcess.subCopyNetworkSubdivision(objExistingSubdivision)

        Dim newPlayerINI As MachineInformation
        Dim NewPlayerEASSettings As SubdivisionEASSettings
        Dim NewPlayerScheduleFile As SubdivisionScheduleFile

        'Create a player object from the information being sent up

        Dim strName As String = ModFunctions.GetAfterTokenStr(strPlayerID, ".")
        objServerProcess.subAddNodeToTreeView(objServerProcess.mMainForm.treeViewNetworkStructure, strPlayerID, False)
        Dim NewNode As System.Windows.Forms.TreeNode
        Application.DoEvents()
        NewNode = objServerProcess.mMainForm.GetNode(strName, objServerProcess.mMainForm.treeViewNetworkStructure.Nodes)

        Application.DoEvents()
        newPlayerINI = objServerProcess.subAddPlayerINI(NewNode, False)

        NewSubdivision.Player = New NetworkPlayer
        NewSubdivision.Player.Address = newPlayerINI.IPAddress
        NewSubdivision.Address = newPlayerINI.IPAddress
        NewSubdivision.MachineID = strPlayerID
        NewSubdivision.Name = strName
        NewSubdivision.Enabled = True
        NewSubdivision.UpdateReady = newPlayerINI.UpdateReady
        NewSubdivision.UpdateTime = newPlayerINI.UpdateTime
        NewSubdivision.UploadFrequency = "1"
        NewPlayerScheduleFile = New SubdivisionScheduleFile
        NewPlayerScheduleFile.FileName = newPlayerINI.Schedule
        NewSubdivision.Schedule = objExistingSubdivision.Schedule
        NewPlayerEASSettings = New SubdivisionEASSettings
        ' The EAS flag is stored as the string "1" or "0".
        If newPlayerINI.EASAvailable = True Then
            NewPlayerEASSettings.Available = "1"
        Else
            NewPlayerEASSettings.Available = "0"
        End If
        NewSubdivision.EASSettings = NewPlayerEASSettings
        ' The info sent to subChangePlayerINI is rebuilt from the new subdivision, replacing what
        ' was read earlier.
        newPlayerINI = objServerProcess.GetMachineInfo(NewSubdivision)
        objServerProcess.AddChildToNetwork(objServerProcess.mNetworkStructure.RootDivision, NewSubdivision)
        objServerProcess.subChangePlayerINI(newPlayerINI)
        Application.DoEvents()

    End Sub

End Class
