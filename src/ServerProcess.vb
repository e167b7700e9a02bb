Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Xml
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Text


''' <summary>
''' Keeps one shared server process that owns the network structure of divisions, servers and
''' players, reads and writes it as an XML file, and mirrors it into the main form's tree view and
''' list view. It also writes per-unit INI files and the player status and playlist summary files.
''' Run is executed on a BackgroundWorker thread and starts an HTTP listener on port 8081. Each
''' accepted request becomes a task in mFutureTasks, and the worker loop moves tasks from future to
''' pending to active and hands them to the thread pool. HandleMessage maps each received message
''' type to a response and sends progress reports back to the form through the worker. The instance
''' comes only from GetServerProcess; handlers that use mMainForm or mBackgroundWorker need Run to
''' have been called first with the form as the worker's argument.
''' </summary>
Friend Class ServerProcess


#Region "Single Instance"
    ''' <summary>
    ''' The single instance handed out by GetServerProcess, created on the first call and kept for
    ''' the life of the process.
    ''' </summary>
    Shared _thisInstance As ServerProcess

    ''' <summary>
    ''' The form whose tree view, list views, text boxes and check boxes this class reads and
    ''' updates. Run assigns it from the worker's argument, so it is still Nothing while the
    ''' constructor runs.
    ''' </summary>
    Public mMainForm As MainForm

    ''' <summary>
    ''' Protected, so outside code obtains the object only through GetServerProcess. Because errors
    ''' resume at the next statement, a step that throws here is skipped and construction carries on
    ''' with the object only partly set up.
    ''' </summary>
    Protected Sub New()
        On Error Resume Next

        ' Folder and file paths must be set before SaveLog writes anything and before
        ' FilePathNetworkStructure is read below.
        Call InitializeFoldersAndPaths()
        Call SaveLog("Create new ServerProcess object...")

        ' The prefix matches every host name on port 8081, the same port PlayerRequestActions uses
        ' to reach other units. The listener is only started in Run.
        mHttpListener.Prefixes.Add("http://*:8081/")

        ' Watches the application's startup folder. The handlers keep mUpdatedFiles as the list of
        ' full paths that were changed or created and not deleted since.
        mFileSystemWatcher = New FileSystemWatcher(Application.StartupPath)

        AddHandler mFileSystemWatcher.Changed, AddressOf OnFileChanged
        AddHandler mFileSystemWatcher.Created, AddressOf OnFileCreated
        AddHandler mFileSystemWatcher.Deleted, AddressOf OnFileDeleted
        AddHandler mFileSystemWatcher.Error, AddressOf OnFileError

        ' When the file is missing or ReadXml reports failure, a one-server default structure is
        ' built and written out at once, so the next start finds a file to load.
        If Not LoadNetworkStructureFile(FilePathNetworkStructure) Then
            LoadNetworkStructureDefault()
            SaveNetworkStructureFile(FilePathNetworkStructure)
        End If

        subReadPlayerINI(mMainForm.treeViewNetworkStructure.SelectedNode, False)

    End Sub
    ''' <summary>
    ''' Every caller receives the same object, and so shares one structure, one set of task lists
    ''' and one player list.
    ''' </summary>
    Public Shared Function GetServerProcess() As ServerProcess
        If _thisInstance Is Nothing Then
            _thisInstance = New ServerProcess()
        End If
        Return _thisInstance
    End Function
#End Region

#Region "Actions"
    ' Local Machine Info
    ' This is the machine whose service this is running on.
    Public mNetworkStructure As New NetworkStructure
    ''' <summary>
    ''' Identity of the machine this process runs on. GetLocalMachineInfo fills it from the
    ''' machine-info settings file, and AjustLocalMachineInfo then corrects it from the network
    ''' structure.
    ''' </summary>
    Public mLocalMachine As New MachineInformation

    Private FlagCheckTime As Integer
    Private CheckDateStr As String
    ''' <summary>
    ''' When this is 1, both INI writers store UpdateReady=1 for every unit they write instead of
    ''' that unit's own value.
    ''' </summary>
    Public intUpdate As Integer
    ''' <summary>
    ''' Counter of leaf subdivisions. subGetTotalPlayersFromNetworkStructure adds to it and does not
    ''' reset it, so callers set it to 0 before counting. subSavePlayerStatusFile then uses it to
    ''' size strPlayers.
    ''' </summary>
    Public intPlayer As Integer = 0
    Public strPlayers() As String
    ''' <summary>
    ''' Names of leaf subdivisions that have a Player object, kept without duplicates by the
    ''' Contains checks before each Add. The parameters named cllPlayers in subMergeMonitorControls
    ''' and RequestScreenCapture hide this field inside those methods.
    ''' </summary>
    Public cllPlayers As New List(Of String)
    ''' <summary>
    ''' IDs for which "has an update ready" has been shown and "has successfully updated" has not
    ''' yet been shown. subUpdateLog uses it so each message appears once per update cycle.
    ''' </summary>
    Public cllUpdates As New List(Of String)
    ''' <summary>
    ''' Replaced as a whole by each GetUpdatePlayerMessage.
    ''' </summary>
    Public mUpdatePlayers As New UpdatePlayer
    ''' <summary>
    ''' Replaced by each GetPlayerAlertMessage. A later GetPlayerAlertStatusMessage reads its player
    ''' list, status and alert, then clears the list.
    ''' </summary>
    Public mAlertPlayers As New PlayerAlert
    ''' <summary>
    ''' Holds text despite the prefix. It is the dwell value of the last alert message, kept so the
    ''' status request that follows can pass it on to RequestScreenCapture.
    ''' </summary>
    Public intDwell As String = String.Empty

    ''' <summary>
    ''' Reads ID, Type and Address from the Local_Machine section of the machine-info file. Type
    ''' "Server" or "Player" maps directly and "No Machine" maps to Division; any other text leaves
    ''' unitType as it was. Errors resume at the next line, so a missing file leaves default values.
    ''' </summary>
    Private Sub GetLocalMachineInfo()
        On Error Resume Next

        Dim section As String
        Dim key As String
        Dim Value As String
        section = "Local_Machine"
        key = "ID"
        mLocalMachine.unitID = GetValueFromSettingFile(FilePathMachineInfo, section, key)
        Call SaveLog("mLocalMachine.unitID = " & mLocalMachine.unitID)

        key = "Type"
        Value = GetValueFromSettingFile(FilePathMachineInfo, section, key)
        Select Case Value
            Case "Server"
                mLocalMachine.unitType = MachineInformation.MachineType.Server
            Case "Player"
                mLocalMachine.unitType = MachineInformation.MachineType.Player
            Case "No Machine"
                mLocalMachine.unitType = MachineInformation.MachineType.Division
        End Select

        Call SaveLog("mLocalMachine.unitType = " & mLocalMachine.unitType)

        key = "Address"
        mLocalMachine.unitAddress = GetValueFromSettingFile(FilePathMachineInfo, section, key)
        Call SaveLog("mLocalMachine.unitAddress = " & mLocalMachine.unitAddress)
    End Sub
    ''' <summary>
    ''' Overrides the locally read identity with the entry whose MachineID or Name matches it in the
    ''' current structure. When nothing matches, GetMachineInfo returns a blank MachineInformation,
    ''' so the checks below see its default values. Type is copied only for non-Player entries,
    ''' address only when non-empty, and update time only for Player entries that have one. This is
    ''' called after every structure replacement.
    ''' </summary>
    Public Sub AjustLocalMachineInfo()
        Dim localMi As MachineInformation = Nothing

        ' Attempt to find the local information in the Network Structure.
        localMi = GetMachineInfoByID(mLocalMachine.unitID)

        ' Replace local items with what is in the Network Structure (if it exists).
        If localMi.unitType <> MachineInformation.MachineType.Player Then
            mLocalMachine.unitType = localMi.unitType
            Call SaveLog("Update mLocalMachine.unitType = " & mLocalMachine.unitType)
        End If
        If localMi.unitAddress <> "" Then
            mLocalMachine.unitAddress = localMi.unitAddress
            Call SaveLog("Update mLocalMachine.unitAddress = " & mLocalMachine.unitAddress)
        End If
        If localMi.unitType = MachineInformation.MachineType.Player Then
            If localMi.unitUpdateTime <> "" Then
                mLocalMachine.unitUpdateTime = localMi.unitUpdateTime
                Call SaveLog("Update mLocalMachine.unitUpdateTime = " & mLocalMachine.unitUpdateTime)
            End If
        End If
    End Sub

    ' Network Structure
    Public Sub SetNetworkStructure(ByVal newNS As NetworkStructure)
        ' Replaces only the reference. Nothing is saved, and neither mPlayers nor the tree is
        ' rebuilt.
        mNetworkStructure = newNS
    End Sub
    Public Function GetNetworkStructure() As NetworkStructure
        Return mNetworkStructure
    End Function
    ' Saving and Loading the Network Structure file.
    Public Function LoadNetworkStructureFile(ByVal FileName As String) As Boolean
        ' Reads the XML file into the existing mNetworkStructure object and, on success, appends a
        ' Player to mPlayers for every subdivision. Only FileNotFoundException is turned into
        ' False; any other IO or XML error reaches the caller.
        Dim ReturnValue As Boolean
        Try
            Dim objStream As FileStream
            Dim objXmlReader As XmlReader
            Dim settings As New XmlReaderSettings()

            ReturnValue = False

            objStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            ' With no resolver, DTDs and external entities named in the file are not fetched while
            ' reading.
            settings.XmlResolver = Nothing
            objXmlReader = XmlReader.Create(objStream, settings)
            If objXmlReader IsNot Nothing Then
                If mNetworkStructure.ReadXml(objXmlReader) Then
                    ' Entries are appended to mPlayers without checking for ones already present.
                    AddPlayersFromNetworkStructure(mNetworkStructure.RootDivision)
                    ReturnValue = True
                End If
            End If
            objStream.Close()
            Call SaveLog("Already LoadNetworkStructureFile")
            Return ReturnValue

        Catch ex As FileNotFoundException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a minimal structure: a "System" level and a root division named "Main Server", whose
    ''' MachineID is that same text, with a server address found from this host's DNS entry. It
    ''' returns True even when the lookup throws, because the exception is only logged.
    ''' </summary>
    Private Function LoadNetworkStructureDefault() As Boolean
        Call SaveLog("No NetworkStructureFile, LoadNetworkStructureDefault")
        Try
            If mNetworkStructure.Levels.Count = 0 Then
                mNetworkStructure.Levels.Add("System")
            End If
            If mNetworkStructure.RootDivision Is Nothing Then
                mNetworkStructure.RootDivision = New NetworkSubdivision()
                mNetworkStructure.RootDivision.Name = "Main Server"
                mNetworkStructure.RootDivision.MachineID = mNetworkStructure.RootDivision.Name
                ' A reverse lookup of the loopback address returns this host's entry, and the
                ' entry's address list supplies the candidates below.
                Dim IpEntry As IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.IPAddress.Loopback)
                If IpEntry.AddressList.Length > 0 Then
                    mNetworkStructure.RootDivision.Server = New NetworkServer
                    ' Starts with the first address, so the root server has an address even if the
                    ' loop below changes nothing.
                    mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(0).ToString
                    For i As Integer = 0 To IpEntry.AddressList.Length - 1
                        If IpEntry.AddressList(i).AddressFamily.ToString = "InterNetwork" Then
                            If IpEntry.AddressList(i).ToString.StartsWith("192") Then
                                mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(i).ToString
                                Call SaveLog("Adding InterNetwork IP Address")
                                Exit For
                            End If
                        Else
                            'If it is not internetwork then add the last address of addresslist
                            mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(IpEntry.AddressList.Length - 1).ToString
                            Call SaveLog("Adding last found IP Address")
                        End If
                    Next
                End If
            End If
        Catch e As Exception
            Call SaveLog("An error occurred in LoadNetworkStructureDefault " & e.Message)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Visits the structure depth first, parent before children and children in list order. It adds
    ''' one Player per subdivision, including the root and divisions that have no player.
    ''' </summary>
    Private Sub AddPlayersFromNetworkStructure(ByRef subdivision As NetworkSubdivision)
        If subdivision IsNot Nothing Then
            Dim p As New Player
            p.FromNetworkStructure(subdivision)
            mPlayers.Add(p)

            For Each sub1 In subdivision.Subdivisions
                Call AddPlayersFromNetworkStructure(sub1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Creates or truncates the file and writes the whole structure as indented XML. The result is
    ''' WriteXml's result, and the file stays on disk even when that is False. Exceptions from
    ''' opening or writing reach the caller.
    ''' </summary>
    Public Function SaveNetworkStructureFile(ByVal FileName As String) As Boolean
        Dim objStream As FileStream
        Dim objXmlWriter As XmlWriter

        objStream = New FileStream(FileName, FileMode.Create, FileAccess.Write)
        If objStream IsNot Nothing Then
            Dim xmlSettings As New System.Xml.XmlWriterSettings()
            xmlSettings.Indent = True
            xmlSettings.IndentChars = ("  ")
            objXmlWriter = System.Xml.XmlWriter.Create(objStream, xmlSettings)
            If objXmlWriter IsNot Nothing Then
                Dim success As Boolean

                ' Each step must come in this order: WriteEndDocument closes any open elements,
                ' and the writer must be closed, which flushes its buffer, before the stream is
                ' closed.
                objXmlWriter.WriteStartDocument()
                success = mNetworkStructure.WriteXml(objXmlWriter)
                objXmlWriter.WriteEndDocument()

                objXmlWriter.Close()
                objStream.Close()

                Return success
            Else
                objStream.Close()
                ' Removes the empty file when no XmlWriter could be created for it.
                File.Delete(FileName)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes a SoapMessage wrapping a PushPlayerLogMessage whose LogMsg is a fixed text. Unlike
    ''' SaveNetworkStructureFile, this does not call WriteStartDocument, so the output holds only
    ''' what SoapMessage.WriteXml writes.
    ''' </summary>
    Public Function SaveMsgXMLFile(ByVal FileName As String) As Boolean
        Dim objStream As FileStream
        Dim objXmlWriter As XmlWriter

        objStream = New FileStream(FileName, FileMode.Create, FileAccess.Write)
        If objStream IsNot Nothing Then
            Dim xmlSettings As New System.Xml.XmlWriterSettings()
            xmlSettings.Indent = True
            xmlSettings.IndentChars = ("  ")
            objXmlWriter = System.Xml.XmlWriter.Create(objStream, xmlSettings)
            If objXmlWriter IsNot Nothing Then
                Dim pushLogMessage As New PushPlayerLogMessage
                pushLogMessage.LogMsg = "I am one player!"
                Dim sm As New SoapMessage
                sm.MessageInfo = pushLogMessage
                Dim success As Boolean
                success = sm.WriteXml(objXmlWriter)
                objXmlWriter.Close()
                objStream.Close()

                Return success
            Else
                objStream.Close()
                File.Delete(FileName)
            End If
        End If
        Return False
    End Function

    Public Sub SaveTreeviewToNetworkStructure(ByRef treeView As TreeView, ByRef sListView As ListView)
    End Sub

    ' Network Information
    Public Sub LoadNetworkStructureInfo(ByRef treeView As TreeView, ByRef sListView As ListView)
        ' Rebuilds the tree from the structure first, then the group list.
        Call LoadNetworkStructureToTreeView(treeView)
        Call LoadGroupsInfoToListview(sListView)
    End Sub

    ' Network Structure Treeview
    Private Sub LoadNetworkStructureToTreeView(ByRef sTreeView As TreeView)
        ' Clears and rebuilds the tree from the root division, expands every node, selects the
        ' root, and lets FillTreeView set the icons. Errors resume at the next statement, so a
        ' failure part-way leaves a partly built tree rather than an exception.
        On Error Resume Next

        Dim obj As Object
        sTreeView.Nodes.Clear()
        sTreeView.ShowNodeToolTips = True
        If Not mNetworkStructure Is Nothing Then
            If mNetworkStructure.RootDivision IsNot Nothing Then
                Dim rootNode As New TreeNode
                LoadNetworkStructureTreeNode(rootNode, mNetworkStructure.RootDivision)

                sTreeView.Nodes.Add(rootNode)

                sTreeView.ExpandAll()

                ' IIf evaluates both branches. When the root's text is empty, obj holds the
                ' division's name as a String, TryCast yields Nothing, and no node ends up
                ' selected.
                obj = IIf(rootNode.Text <> "", rootNode, mNetworkStructure.RootDivision.Name)
                sTreeView.SelectedNode = TryCast(obj, TreeNode)
                ' Icons are always applied to the main form's tree, whichever tree was passed in.
                Call FillTreeView(mNetworkStructure.RootDivision, mMainForm.treeViewNetworkStructure)
            End If
        End If
        Call SaveLog("LoadNetworkStructureToTreeView")
    End Sub

    ''' <summary>
    ''' Shows the root server's address. A root division without a Server object makes this throw,
    ''' since this method has no handler.
    ''' </summary>
    Public Sub subLoadNetworkIPToTextbox(ByRef objTextbox As TextBox)
        objTextbox.Clear()
        If Not mNetworkStructure Is Nothing Then
            If mNetworkStructure.RootDivision IsNot Nothing Then
                objTextbox.Text = mNetworkStructure.RootDivision.Server.Address.ToString
            End If
        End If
        Call SaveLog("subLoadNetworkIPToTextbox")
    End Sub

    ''' <summary>
    ''' Each node keeps its subdivision object in Tag, so later lookups by node reach the live
    ''' structure objects rather than copies. The node text is the subdivision's Name and the
    ''' tooltip is its MachineID, which SetPathRecursive matches on.
    ''' </summary>
    Private Sub LoadNetworkStructureTreeNode(ByRef targetNode As TreeNode, ByRef subdivision As NetworkSubdivision)
        On Error Resume Next

        targetNode.Text = subdivision.Name
        targetNode.ToolTipText = subdivision.MachineID
        targetNode.Tag = subdivision

        ' Processes pending window messages once per node built, so long rebuilds keep the form
        ' repainting.
        Application.DoEvents()

        If UCase(Trim(subdivision.MachineID)) = UCase(Trim(mLocalMachine.unitID)) Then

        End If

        ' Children are built and attached in the structure's list order, so tree order matches
        ' Subdivisions order.
        For Each sub1 In subdivision.Subdivisions
            Dim newNode As New TreeNode
            Call LoadNetworkStructureTreeNode(newNode, sub1)
            targetNode.Nodes.Add(newNode)
        Next

    End Sub

    ''' <summary>
    ''' Gives the main tree a two-image list and recurses through the structure. A subdivision with
    ''' a Player gets image 1, while a subdivision without one is descended into if it has children.
    ''' Nodes are found by their text, so with duplicate names the first in tree order receives the
    ''' icon. A new ImageList is created at every level of the recursion.
    ''' </summary>
    Public Sub FillTreeView(ByVal subDivision As NetworkSubdivision, ByVal sTreeview As TreeView)

        Try
            Dim img As ImageList = New ImageList
            img.Images.Add(My.Resources.Resources.Generic_Device)
            img.Images.Add(My.Resources.Resources.EmptyDrive)
            ' Before Run has supplied the form there is nothing to update, so this returns at
            ' once.
            If mMainForm Is Nothing Then Exit Sub

            mMainForm.treeViewNetworkStructure.ImageList = img

            For Each sub1 In subDivision.Subdivisions
                If sub1.Player IsNot Nothing Then
                    Dim node As Windows.Forms.TreeNode
                    node = FindNodeByNodeName(sub1.Name)
                    ' Nodes not set here keep the tree's default image, the first in the list.
                    node.ImageIndex = 1
                    node.SelectedImageIndex = 1
                ElseIf sub1.Subdivisions.Count > 0 Then
                    FillTreeView(sub1, sTreeview)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ' Groups Information
    Private Sub LoadGroupsInfoToListview(ByRef sListView As ListView)
        ' Clear removes both columns and items, so the three columns are added again on every
        ' call. The fourth slot of item stays Nothing and adds no visible column. Errors resume at
        ' the next statement.
        On Error Resume Next

        Dim group As GroupInformation
        Dim item(0 To 3) As String
        Dim nRow As ListViewItem

        sListView.Clear()
        If mNetworkStructure Is Nothing Then Exit Sub
        If mNetworkStructure.Groups Is Nothing Then Exit Sub
        sListView.View = View.Details
        sListView.LabelEdit = False
        sListView.AllowColumnReorder = True
        sListView.CheckBoxes = True
        sListView.FullRowSelect = True
        sListView.GridLines = True
        sListView.Columns.Add("Group Name", 100, HorizontalAlignment.Left)
        sListView.Columns.Add("Priority", 50, HorizontalAlignment.Left)
        sListView.Columns.Add("Schedule", 100, HorizontalAlignment.Left)
        ' One row per group, showing name, priority (converted to text) and schedule file, in the
        ' order the groups are stored.
        For Each group In mNetworkStructure.Groups
            item(0) = group.GroupName
            item(1) = group.Priority
            item(2) = group.ScheduleFile
            nRow = New ListViewItem(item)
            sListView.Items.Add(nRow)
        Next
        Call SaveLog("LoadGroupsInfoToListview")
    End Sub


    ''' <summary>
    ''' Walks a dotted ID one segment per tree level, comparing case-insensitively with node text,
    ''' and returns the Tag of the node that matches the last segment. For "Main Server.North.P1" it
    ''' finds "Main Server" among the roots, then "North" among its children, then "P1". If a
    ''' segment has no match, the walk stays at the same level for the next segment. When nothing
    ''' matches, the result is a new empty NetworkSubdivision; when the matched node's Tag is not a
    ''' NetworkSubdivision, the result is Nothing.
    ''' </summary>
    Public Function GetNodeInfoFromTreeView(ByVal aTreeView As TreeView, ByVal sNodeID As String) As NetworkSubdivision
        Dim m_oSubdivision As New NetworkSubdivision
        Dim arrID() As String
        Dim i, n As Integer
        Dim oNodes As TreeNodeCollection

        arrID = Split(sNodeID, ".")
        oNodes = aTreeView.Nodes

        For n = LBound(arrID) To UBound(arrID)
            If oNodes.Count > 0 Then
                For i = 0 To oNodes.Count - 1
                    If UCase(oNodes(i).Text) = UCase(arrID(n)) Then
                        If n < UBound(arrID) Then
                            oNodes = oNodes(i).Nodes
                            Exit For
                        Else
                            m_oSubdivision = TryCast(oNodes(i).Tag, NetworkSubdivision)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        GetNodeInfoFromTreeView = m_oSubdivision
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on node text over the whole main tree, unlike the
    ''' case-insensitive ID lookups. Returns Nothing when no node has that text.
    ''' </summary>
    Public Function FindNodeByNodeName(ByVal NodeName As String) As System.Windows.Forms.TreeNode
        Return SelectNode(mMainForm.treeViewNetworkStructure.Nodes, NodeName)
    End Function

    ''' <summary>
    ''' Searches pre-order: each node is tested before its children, and the first match wins. Once
    ''' a child subtree returns a node, FoundNode is set and the loop ends without advancing i.
    ''' </summary>
    Private Function SelectNode(ByVal Nodes As Windows.Forms.TreeNodeCollection, ByVal NodeName As String) As System.Windows.Forms.TreeNode

        'will store the first TreeNode object whose Text property
        'equals NodeName.  Initialized to Nothing.
        Dim FoundNode As System.Windows.Forms.TreeNode = Nothing
        Dim i As Integer = 0  'to keep track of what index we're on

        'keep going until we find the string or run out of nodes
        Do While FoundNode Is Nothing AndAlso i <> Nodes.Count

            'did we find it?  If so, save it in FoundNode...
            If Nodes.Item(i).Text = NodeName Then

                FoundNode = Nodes.Item(i)

                'If not, search all nodes beneath this one.
            Else
                If Nodes.Item(i).Nodes.Count > 0 Then

                    FoundNode = SelectNode(Nodes.Item(i).Nodes, NodeName)

                End If
                i += 1
            End If
        Loop

        'Whether we found anything or not, return it.
        SelectNode = FoundNode

    End Function

    ''' <summary>
    ''' Adds a node for the last segment of a dotted ID under the node named by the second-to-last
    ''' segment. For "Main Server.North.P1" the parent is the node whose text is "North" and the new
    ''' node is "P1". An ID with no dot throws, since it has no second-to-last segment.
    ''' </summary>
    Public Sub subAddNodeToTreeView(ByVal aTreeView As TreeView, ByVal sNodeID As String, Optional ByVal blnSubdivision As Boolean = False)
        Dim arrID() As String
        Dim ParentNode As System.Windows.Forms.TreeNode

        'split the Parent Node
        arrID = Split(sNodeID, ".")
        ParentNode = New TreeNode
        Dim RootNode As TreeNode
        RootNode = New TreeNode
        RootNode = aTreeView.Nodes(0)
        ' The parent is found by text alone, so any node named "North" anywhere in the tree
        ' qualifies, the first in tree order.
        ParentNode = FindNodeByNodeName(arrID(arrID.Length - 2))

        If Not ParentNode Is Nothing Then
            ' The new node is created from text only and is then found again by text. If another
            ' node with the same text comes earlier in tree order, that one is returned instead,
            ' and its existing Tag skips the setup below.
            ParentNode.Nodes.Add(arrID(arrID.Length - 1))
            Dim ChildNode As TreeNode
            ChildNode = New TreeNode
            ChildNode = FindNodeByNodeName(arrID(arrID.Length - 1))

            If ChildNode.Tag Is Nothing Then
                Dim m_oSubdivision As New NetworkSubdivision
                ChildNode.Name = arrID(arrID.Length - 1)
                ChildNode.ToolTipText = arrID(arrID.Length - 1)
                ChildNode.Tag = m_oSubdivision
                m_oSubdivision.Name = ChildNode.Name
                m_oSubdivision.Enabled = True
                ' FullPath joins node texts with the tree's "\" separator, so "Main
                ' Server\North\P1" becomes the dotted ID "Main Server.North.P1" used throughout
                ' the structure.
                m_oSubdivision.MachineID = ChildNode.FullPath.Replace("\", ".")
                Dim oNetworksubdivision As NetworkSubdivision

                ' The structure is changed only when blnSubdivision is True, which this method
                ' itself passes when it creates missing parents. A plain tree add leaves the
                ' structure untouched.
                oNetworksubdivision = GetSubdivisionByID(ParentNode.Text)
                'Adds new Subdivision to NetworkStructure
                If ChildNode.Parent.Text = oNetworksubdivision.Name And blnSubdivision Then
                    Call subAddSubdivisionToNetwork(oNetworksubdivision, m_oSubdivision)
                End If

            End If
        Else

            Dim strParentID As String
            ' When the parent node is missing, the parent's own path is added first, recursively,
            ' as a subdivision. This branch adds only that parent path, not a node for the last
            ' segment.
            strParentID = GetBeforeTokenStr(sNodeID, ".")
            Call subAddNodeToTreeView(mMainForm.treeViewNetworkStructure, strParentID, True)

        End If

    End Sub

    ''' <summary>
    ''' A two-segment ID means a child directly under the given division, so it is appended there. A
    ''' deeper ID is placed under the direct child whose MachineID equals the ID without its last
    ''' segment; children that don't match but have children of their own are searched through
    ''' AddChildToNetwork. Every successful add saves the file and rebuilds the tree.
    ''' </summary>
    Public Sub subAddSubdivisionToNetwork(ByVal objNetworkSubdivision As NetworkSubdivision, ByVal mSubdivision As NetworkSubdivision)
        Dim strParentID As String
        strParentID = GetBeforeTokenStr(mSubdivision.MachineID, ".")
        Dim arrID() As String
        arrID = Split(mSubdivision.MachineID, ".")

        If arrID.Length = 2 Then
            objNetworkSubdivision.Subdivisions.Add(mSubdivision)
            ' Makes sure "Division 1" exists for the first level below the root. With Levels
            ' ["System"] it is added at index 1, and with ["System","Division 1"] nothing changes.
            ' With ["System","Other"] it is appended at index 2.
            If mNetworkStructure.Levels.Count < 2 OrElse mNetworkStructure.Levels.Item(1).ToString <> "Division 1" Then
                mNetworkStructure.Levels.Add("Division 1")
            End If
            Call SaveNetworkStructureFile(FilePathNetworkStructure)
            Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
        ElseIf arrID.Length > 2 Then
            Dim mnetwork As NetworkSubdivision
            For Each mnetwork In objNetworkSubdivision.Subdivisions
                If mnetwork.MachineID = strParentID Then
                    mnetwork.Subdivisions.Add(mSubdivision)
                    ' All "Division n" levels are dropped and rebuilt from the current tree, so
                    ' Levels always matches the depths that actually exist.
                    mNetworkStructure.Levels.RemoveAll(AddressOf StartsWithDivision)
                    Call subSetNetworkLevels(mNetworkStructure.RootDivision)
                    Call SaveNetworkStructureFile(FilePathNetworkStructure)
                    Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                    Exit Sub
                Else
                    If mnetwork.Subdivisions.Count > 0 Then
                        Call AddChildToNetwork(mnetwork, mSubdivision)
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Adds a child only when no subdivision anywhere in the structure already has its MachineID.
    ''' The target is chosen by checking whether the child's MachineID contains a candidate's Name
    ''' as a substring. A division "North" therefore also matches an ID such as "Main
    ''' Server.Northeast.P1". The first matching candidate in list order receives the child. Each
    ''' add records the child's name in cllPlayers when it has a Player, then saves and rebuilds the
    ''' tree.
    ''' </summary>
    Public Sub subAddChildToNetwork(ByVal objNetworkSubdivision As NetworkSubdivision, ByVal mChildSubdivision As NetworkSubdivision)

        Dim strChildID As String
        strChildID = mChildSubdivision.MachineID
        Dim m_oSubdivision As New NetworkSubdivision

        Dim arrID() As String
        arrID = Split(strChildID, ".")
        Dim parentsubdivisionlist As List(Of NetworkSubdivision)
        parentsubdivisionlist = New List(Of NetworkSubdivision)

        Call GetNodeListByID(strChildID, parentsubdivisionlist)
        ' A child whose MachineID already exists is ignored entirely.
        If parentsubdivisionlist.Count = 0 Then
            If objNetworkSubdivision.Subdivisions.Count > 0 Then
                ' Candidates without children and candidates with children are handled the same
                ' way when their name is contained in the ID. They differ only in what happens
                ' when it is not.
                For Each msubdivision In objNetworkSubdivision.Subdivisions
                    If msubdivision.Subdivisions.Count = 0 Then
                        If mChildSubdivision.MachineID.Contains(msubdivision.Name) Then
                            msubdivision.Subdivisions.Add(mChildSubdivision)

                            If Not cllPlayers.Contains(mChildSubdivision.Name) And mChildSubdivision.Player IsNot Nothing Then
                                cllPlayers.Add(mChildSubdivision.Name)
                            End If
                            Call SaveNetworkStructureFile(FilePathNetworkStructure)
                            Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                            Exit Sub
                        End If
                    Else
                        If mChildSubdivision.MachineID.Contains(msubdivision.Name) Then
                            msubdivision.Subdivisions.Add(mChildSubdivision)

                            If Not cllPlayers.Contains(mChildSubdivision.Name) And mChildSubdivision.Player IsNot Nothing Then
                                cllPlayers.Add(mChildSubdivision.Name)
                            End If

                            Call SaveNetworkStructureFile(FilePathNetworkStructure)
                            Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                            Exit Sub
                        Else
                            Dim mnetwork As NetworkSubdivision
                            ' When this child's name isn't contained in the ID, every sibling of
                            ' the given division is tried in turn. The first one whose name is
                            ' contained gets the child, and the others are searched deeper through
                            ' AddChildToNetwork.
                            For Each mnetwork In objNetworkSubdivision.Subdivisions
                                If mChildSubdivision.MachineID.Contains(mnetwork.Name) Then
                                    ' A sibling with exactly the child's name ends the call
                                    ' without adding anything.
                                    If mnetwork.Name = mChildSubdivision.Name Then
                                        Exit Sub
                                    End If
                                    mnetwork.Subdivisions.Add(mChildSubdivision)
                                    If Not cllPlayers.Contains(mChildSubdivision.Name) And mChildSubdivision.Player IsNot Nothing Then
                                        cllPlayers.Add(mChildSubdivision.Name)
                                    End If
                                    Call SaveNetworkStructureFile(FilePathNetworkStructure)
                                    Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                                    Exit Sub
                                Else
                                    Call AddChildToNetwork(mnetwork, mChildSubdivision)
                                End If
                            Next
                        End If
                    End If
                Next
            Else
                ' A division with no children takes the new child directly, without any name
                ' check.
                objNetworkSubdivision.Subdivisions.Add(mChildSubdivision)
                If Not cllPlayers.Contains(mChildSubdivision.Name) And mChildSubdivision.Player IsNot Nothing Then
                    cllPlayers.Add(mChildSubdivision.Name)
                End If
                Call SaveNetworkStructureFile(FilePathNetworkStructure)
                Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' A two-segment ID is appended directly to the given division and enabled. A deeper ID goes
    ''' under the direct child whose MachineID equals the ID without its last segment, and other
    ''' children that have children are searched recursively. Each add rebuilds Levels, saves the
    ''' file and reloads the tree. The Exit Sub after a match leaves only the current level of the
    ''' recursion.
    ''' </summary>
    Public Sub AddChildToNetwork(ByVal objRootDivision As NetworkSubdivision, ByVal mChildSubdivision As NetworkSubdivision)

        Dim strParentID As String
        Dim strChildID As String
        strParentID = GetBeforeTokenStr(mChildSubdivision.MachineID, ".")
        strChildID = mChildSubdivision.MachineID
        Dim m_oSubdivision As New NetworkSubdivision
        Dim arrID() As String
        arrID = Split(strChildID, ".")

        If arrID.Length = 2 Then
            ' Window messages are processed between the structure change, the save and the tree
            ' reload, so the form keeps repainting during the slower steps.
            Application.DoEvents()
            mChildSubdivision.Enabled = True
            objRootDivision.Subdivisions.Add(mChildSubdivision)
            mNetworkStructure.Levels.RemoveAll(AddressOf StartsWithDivision)
            Call subSetNetworkLevels(mNetworkStructure.RootDivision)
            Application.DoEvents()
            Call SaveNetworkStructureFile(FilePathNetworkStructure)
            Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
            Application.DoEvents()
        ElseIf arrID.Length > 2 Then
            Dim msubdivision As NetworkSubdivision
            For Each msubdivision In objRootDivision.Subdivisions
                If msubdivision.MachineID = strParentID Then
                    msubdivision.Subdivisions.Add(mChildSubdivision)
                    mNetworkStructure.Levels.RemoveAll(AddressOf StartsWithDivision)
                    Call subSetNetworkLevels(mNetworkStructure.RootDivision)
                    Call SaveNetworkStructureFile(FilePathNetworkStructure)
                    Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                    Exit Sub
                Else
                    If msubdivision.Subdivisions.Count > 0 Then
                        Call AddChildToNetwork(msubdivision, mChildSubdivision)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new player subdivision from the source's address, ID, name and update fields. It
    ''' copies no children, schedule, monitor, groups or playlists. UploadFrequency is always "1",
    ''' and the Player's address starts as the source's own address.
    ''' </summary>
    Public Function subCopyNetworkSubdivision(ByVal objSource As NetworkSubdivision) As NetworkSubdivision
        Dim objNewSubdivision As New NetworkSubdivision

        Try

            objNewSubdivision.Player = New NetworkPlayer

            objNewSubdivision.Player.Address = objSource.Address
            objNewSubdivision.Address = objSource.Address
            objNewSubdivision.MachineID = objSource.MachineID
            objNewSubdivision.Name = objSource.Name
            objNewSubdivision.Enabled = True
            objNewSubdivision.UpdateReady = objSource.UpdateReady
            objNewSubdivision.UpdateTime = objSource.UpdateTime
            objNewSubdivision.UploadFrequency = "1"
            ' This later assignment wins, so the copy's Enabled always ends up equal to the
            ' source's flag.
            objNewSubdivision.Enabled = objSource.Enabled
        Catch ex As Exception
            Call SaveLog("An error occurred in subCopyNetworkSubdivision: " & ex.Message)
        End Try
        Return objNewSubdivision

    End Function

    ''' <summary>
    ''' Moves a child one place among its siblings: "Up" moves it one place earlier and "Down" one
    ''' place later. Any other direction leaves the offset at 0, so the child is removed and put
    ''' back in the same place and the file is still saved. For [A,B,C], moving B up takes index 1,
    ''' removes B to give [A,C], and inserts at 0 to give [B,A,C].
    ''' </summary>
    Public Sub MoveNodeIndex(ByVal objParentDivision As NetworkSubdivision, ByVal mChildSubdivision As NetworkSubdivision, ByVal strDirection As String)
        Dim arrID() As String
        Dim index As Integer
        If strDirection = "Up" Then
            index = -1
        ElseIf strDirection = "Down" Then
            index = 1
        End If
        Dim strParentID As String
        strParentID = GetBeforeTokenStr(mChildSubdivision.MachineID, ".")
        Dim strChildID As String
        strChildID = mChildSubdivision.MachineID

        arrID = Split(strChildID, ".")
        ' Two segments mean the child sits directly under objParentDivision. Deeper IDs find the
        ' parent by MachineID or recurse into subtrees.
        If arrID.Length = 2 Then
            For Each sub1 In objParentDivision.Subdivisions
                If sub1.Name = mChildSubdivision.Name Then
                    Dim iIndex As Integer
                    iIndex = objParentDivision.Subdivisions.IndexOf(mChildSubdivision)
                    ' Moving the first child up or the last child down changes nothing and saves
                    ' nothing.
                    If Not (iIndex = 0 And index = -1) And Not (iIndex = objParentDivision.Subdivisions.Count - 1 And index = 1) Then

                        ' The list being enumerated is changed here, so the Exit Sub right after
                        ' must stay. Another pass of For Each over a changed list throws.
                        objParentDivision.Subdivisions.Remove(mChildSubdivision)
                        objParentDivision.Subdivisions.Insert(iIndex + index, mChildSubdivision)
                        Call SaveNetworkStructureFile(FilePathNetworkStructure)
                        Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                        ' The rebuild selects the root, and this clears that selection again.
                        mMainForm.treeViewNetworkStructure.SelectedNode = Nothing
                        Exit Sub
                    End If
                End If
            Next
        ElseIf arrID.Length > 2 Then
            Dim msubdivision As NetworkSubdivision
            For Each msubdivision In objParentDivision.Subdivisions
                If msubdivision.MachineID = strParentID Then
                    Dim iIndex As Integer

                    iIndex = msubdivision.Subdivisions.IndexOf(mChildSubdivision)

                    ' At the ends the move is skipped and the loop goes on to later siblings.
                    If iIndex = 0 And index = -1 Then Continue For
                    If iIndex = msubdivision.Subdivisions.Count - 1 And index = 1 Then Continue For
                    msubdivision.Subdivisions.Remove(mChildSubdivision)
                    msubdivision.Subdivisions.Insert(iIndex + index, mChildSubdivision)
                    Call SaveNetworkStructureFile(FilePathNetworkStructure)
                    Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                    Exit Sub
                Else
                    If msubdivision.Subdivisions.Count > 0 Then
                        Call MoveNodeIndex(msubdivision, mChildSubdivision, strDirection)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Copies by reflection every field and property of target whose name also exists on source.
    ''' Values are assigned as they are, so reference-type members end up shared between the two
    ''' objects. Members of other kinds, such as methods and events, are ignored.
    ''' </summary>
    Public Shared Sub CopyObjectData(ByVal source As Object, ByVal target As Object, ByVal excludedProperties As String, ByVal memberAccess As BindingFlags)
        Dim props As String() = Nothing
        If Not String.IsNullOrEmpty(excludedProperties) Then
            props = excludedProperties.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        End If

        Dim members As MemberInfo() = target.GetType().GetMembers(memberAccess)
        For Each memberItem As MemberInfo In members
            Dim memberName As String = memberItem.Name

            ' The check is a substring test on the raw excluded text, not on the split names. A
            ' member is skipped whenever its name occurs anywhere in that text, so "Name,Address"
            ' also skips a member called "Add".
            If Not String.IsNullOrEmpty(excludedProperties) AndAlso excludedProperties.Contains(memberName) Then
                Continue For
            End If

            If memberItem.MemberType = MemberTypes.Field Then
                ' Source fields are found with GetField's default binding, which covers public
                ' fields only, whatever memberAccess says. A source without the field leaves the
                ' target's value unchanged.
                Dim sourceField As FieldInfo = source.[GetType]().GetField(memberName)
                If sourceField IsNot Nothing Then
                    Dim sourceValue As Object = sourceField.GetValue(source)
                    CType(memberItem, FieldInfo).SetValue(target, sourceValue)
                End If
            ElseIf memberItem.MemberType = MemberTypes.[Property] Then
                Dim targetProp As PropertyInfo = TryCast(memberItem, PropertyInfo)
                Dim sourceProp As PropertyInfo = source.[GetType]().GetProperty(memberName, memberAccess)
                If sourceProp IsNot Nothing Then
                    ' Properties are copied only when the target has a setter and the source has a
                    ' getter.
                    If targetProp.CanWrite AndAlso sourceProp.CanRead Then
                        Dim sourceValue As Object = sourceProp.GetValue(source, Nothing)
                        targetProp.SetValue(target, sourceValue, Nothing)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes a child from the structure, saves the file and reloads the tree. A two-segment ID is
    ''' removed directly from the given division, and its tree node is dropped by name first. Deeper
    ''' IDs find the parent by Name equal to the second-to-last segment, not by MachineID as the add
    ''' methods do, and recurse into subtrees that don't match.
    ''' </summary>
    Public Sub subRemoveChildFromNetwork(ByVal objRootDivision As NetworkSubdivision, ByVal mChildSubdivision As NetworkSubdivision)

        Dim strChildID As String
        strChildID = mChildSubdivision.MachineID

        Dim arrID() As String
        arrID = Split(strChildID, ".")

        If arrID.Length = 2 Then

            objRootDivision.Subdivisions.Remove(mChildSubdivision)
            Dim node As TreeNode = mMainForm.GetNode(mChildSubdivision.Name, mMainForm.treeViewNetworkStructure.Nodes)
            mMainForm.treeViewNetworkStructure.Nodes.Remove(node)
            ' After a removal, Levels is rebuilt so a depth that no longer exists loses its
            ' "Division n" entry.
            mNetworkStructure.Levels.RemoveAll(AddressOf StartsWithDivision)
            Call subSetNetworkLevels(mNetworkStructure.RootDivision)
            Call SaveNetworkStructureFile(FilePathNetworkStructure)
            Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)

        ElseIf arrID.Length > 2 Then
            Dim msubdivision As NetworkSubdivision
            For Each msubdivision In objRootDivision.Subdivisions
                If msubdivision.Name = arrID(arrID.Length - 2) Then
                    msubdivision.Subdivisions.Remove(mChildSubdivision)
                    mNetworkStructure.Levels.RemoveAll(AddressOf StartsWithDivision)
                    Call subSetNetworkLevels(mNetworkStructure.RootDivision)
                    Call SaveNetworkStructureFile(FilePathNetworkStructure)
                    Call LoadNetworkStructureToTreeView(mMainForm.treeViewNetworkStructure)
                    Exit Sub
                Else
                    If msubdivision.Subdivisions.Count > 0 Then
                        Call subRemoveChildFromNetwork(msubdivision, mChildSubdivision)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each root node is searched in turn and each result overwrites the previous one, so with
    ''' several roots only the last root's search counts. When the name is not found, the result is
    ''' an empty new NetworkSubdivision, not Nothing.
    ''' </summary>
    Public Function GetNodeInfoFromName(ByVal aTreeView As TreeView, ByVal aLocalName As String) As NetworkSubdivision
        Dim m_oSubdivision As New NetworkSubdivision
        Dim node As TreeNode
        For Each node In aTreeView.Nodes
            m_oSubdivision = SearchNodeRecursive(node, aLocalName)
        Next

        GetNodeInfoFromName = m_oSubdivision
    End Function

    ''' <summary>
    ''' Matches node text against the name and returns that node's Tag. Once a child search returns
    ''' a subdivision whose Name equals the name, the remaining children are skipped. This works
    ''' because every tree node's text is its subdivision's Name.
    ''' </summary>
    Private Function SearchNodeRecursive(ByVal tNode As TreeNode, ByVal aLocalName As String) As NetworkSubdivision
        Dim m_oSubdivision As New NetworkSubdivision
        Dim anode As TreeNode
        If tNode.Text = aLocalName Then
            m_oSubdivision = TryCast(tNode.Tag, NetworkSubdivision)
            SearchNodeRecursive = m_oSubdivision
            Exit Function
        End If
        For Each anode In tNode.Nodes
            If Not m_oSubdivision.Name = aLocalName Then
                m_oSubdivision = SearchNodeRecursive(anode, aLocalName)
            End If
        Next
        SearchNodeRecursive = m_oSubdivision
    End Function

    ''' <summary>
    ''' Colours red every node whose tooltip, the subdivision's MachineID, equals the given text.
    ''' Colours of other nodes are left as they are, then the tree is fully expanded.
    ''' </summary>
    Public Sub SetNodeFullPath(ByRef aTreeView As TreeView, ByVal aLocalName As String)
        Dim node As TreeNode
        For Each node In aTreeView.Nodes
            SetPathRecursive(node, aLocalName)
        Next
        aTreeView.ShowNodeToolTips = True
        aTreeView.ExpandAll()
    End Sub

    Private Sub SetPathRecursive(ByVal tNode As TreeNode, ByVal aLocalName As String)
        Dim anode As TreeNode
        If tNode.ToolTipText = aLocalName Then tNode.ForeColor = Color.Red
        For Each anode In tNode.Nodes
            SetPathRecursive(anode, aLocalName)
        Next
    End Sub

    ''' <summary>
    ''' Builds the dotted ID from the root down, e.g. "Main Server" then "Main Server.North" then
    ''' "Main Server.North.P1".
    ''' </summary>
    Private Function GetNodePathName(ByRef pathNode As TreeNode) As String
        If Not pathNode.Parent Is Nothing Then
            Return GetNodePathName(pathNode.Parent) & "." & pathNode.Text
        Else
            Return pathNode.Text
        End If
    End Function

    ''' <summary>
    ''' Walks the structure in pre-order and makes sure Levels has "Division n" for each depth n,
    ''' where n is the number of ID segments minus one. Parents are visited before children, so
    ''' after the callers strip every "Division" entry from ["System"], "Division 1" is added before
    ''' any depth-2 node asks for "Division 2". Levels must not be empty, because Item(0) throws and
    ''' nothing here catches it.
    ''' </summary>
    Private Sub subSetNetworkLevels(ByVal objSubdivision As NetworkSubdivision)
        ' A first entry other than "System" causes "System" to be appended at the end, not
        ' inserted at the front.
        If mNetworkStructure.Levels.Item(0).ToString <> "System" Then
            mNetworkStructure.Levels.Add("System")
        End If
        For Each sub1 In objSubdivision.Subdivisions
            Dim strNetworkID As String = sub1.MachineID
            Dim arrID() As String
            arrID = Split(strNetworkID, ".")
            Try
                ' Subtraction binds tighter than &, so for "Main Server.North.P1" this compares
                ' index 2 with "Division " & 2, which is "Division 2".
                If (mNetworkStructure.Levels.Item(arrID.Length - 1).ToString = Convert.ToString("Division " & arrID.Length - 1)) Then
                    Exit Try
                Else
                    ' When the index exists but holds other text, the level is appended at the end
                    ' and may sit at a different index.
                    mNetworkStructure.Levels.Add(Convert.ToString("Division " & arrID.Length - 1))
                End If
            Catch ex As Exception
                ' An index past the end throws, and the level is added only when it would land
                ' exactly at its own index. With Levels ["System","Division 1"] and a 3-segment
                ' ID, Count 2 equals 2, so "Division 2" is added at index 2.
                If mNetworkStructure.Levels.Count = arrID.Length - 1 Then
                    mNetworkStructure.Levels.Add(Convert.ToString("Division " & arrID.Length - 1))
                End If
            End Try
            If sub1.Subdivisions.Count > 0 Then
                Call subSetNetworkLevels(sub1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' "Division" alone, 8 characters long, is kept, while "Division 1" and any longer text
    ''' starting with "Division" is removed. The test is case-sensitive.
    ''' </summary>
    Private Shared Function StartsWithDivision(ByVal s As String) As Boolean
        If s.Length > 8 Then
            If s.StartsWith("Division") Then
                Return True
            End If
        End If
        Return False
    End Function

    ' Player
    Private mBackgroundWorker As BackgroundWorker

    ''' <summary>
    ''' The prefix is added in the constructor, the listener is started in Run, and Run aborts it on
    ''' cancellation.
    ''' </summary>
    Private mHttpListener As New HttpListener

    ' Activities
    Private mFutureTasks As New LinkedList(Of Task)
    ''' <summary>
    ''' mFutureTasks is kept sorted by Earliest and is the only task list locked, because
    ''' HttpListenerCallback adds to it from pool threads. mPendingTasks is sorted by
    ''' Task.CompareTo, and both pending and active are touched only by ManageTasks on the worker
    ''' thread. Tasks stay in mActiveTasks while they run on the pool, until they report IsComplete.
    ''' </summary>
    Private mPendingTasks As New LinkedList(Of Task)
    Private mActiveTasks As New LinkedList(Of Task)

    ''' <summary>
    ''' Ceiling for Immediately tasks and for overdue tasks that must complete.
    ''' </summary>
    Private Const AbsoluteMaximumActiveTasks As Integer = 4
    ''' <summary>
    ''' Ceiling for Sooner tasks, leaving the remaining slots for Immediately work. Tasks of any
    ''' other priority start only when nothing is active.
    ''' </summary>
    Private Const PreferredMaximumActiveTasks As Integer = 2

    Private mFileSystemWatcher As FileSystemWatcher = Nothing
    ''' <summary>
    ''' Guarded by locking on the list itself, because watcher events arrive on pool threads.
    ''' </summary>
    Private mUpdatedFiles As New LinkedList(Of String)

    ' Player information
    Private mPlayers As New List(Of Player)

#End Region

#Region "Server"
    ''' <summary>
    ''' Runs on the BackgroundWorker thread until cancellation is requested. Each pass runs
    ''' ManageTasks and ManagePlayers, then waits up to 100 ms for the current accept. Only when it
    ''' completes does the loop begin the next one, so this loop keeps a single accept outstanding
    ''' and idles at about ten passes a second. Errors resume at the next statement, so a failing
    ''' step is skipped rather than ending the loop.
    ''' </summary>
    Public Sub Run(ByVal BackgroundWorker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        On Error Resume Next

        Call SaveLog("ServerProcess starts to run")
        ' Local identity is read here rather than in the constructor, so it is refreshed each time
        ' the worker starts.
        Call GetLocalMachineInfo()

        'Setting up the variables and objects
        mMainForm = TryCast(e.Argument, MainForm)
        ' HandleMessage and PlayerRequestActions report to the form through this worker. The form
        ' itself comes from RunWorkerAsync's argument and is Nothing when that argument isn't a
        ' MainForm.
        mBackgroundWorker = BackgroundWorker

        mHttpListener.Start()
        ' The listener is passed as the async state so the callback can check IsListening before
        ' completing the accept.
        Dim result As IAsyncResult = mHttpListener.BeginGetContext(AddressOf HttpListenerCallback, mHttpListener)

        Do While Not BackgroundWorker.CancellationPending
            ManageTasks()
            ManagePlayers()

            ' The wait handle is signalled once a request has been accepted. Only then is a new
            ' BeginGetContext issued.
            If result.AsyncWaitHandle.WaitOne(100, True) Then
                result = mHttpListener.BeginGetContext(AddressOf HttpListenerCallback, mHttpListener)
            End If
        Loop

        ' Onto closing everything out
        If mHttpListener.IsListening Then
            ' Abort closes the listener at once, dropping any outstanding requests instead of
            ' waiting for them.
            mHttpListener.Abort()
        End If
        ' Tells RunWorkerCompleted that the run ended by cancellation.
        If BackgroundWorker.CancellationPending Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Thread-pool entry point that runs one task. State that isn't a Task is ignored.
    ''' </summary>
    Private Shared Sub DoTaskCallback(ByVal state As Object)
        Dim queuedTask As Task = TryCast(state, Task)
        If queuedTask IsNot Nothing Then
            queuedTask.DoTask()
        End If
    End Sub

#End Region

#Region "HTTP Listener"

    ''' <summary>
    ''' Runs on a pool thread when a request arrives. After Abort, IsListening is False and the
    ''' accept is not completed. Each accepted context is wrapped in an HttpRequestTask with
    ''' Immediately priority and queued as a future task. ManageTasks promotes it on its next pass
    ''' and starts it while fewer than four tasks are active.
    ''' </summary>
    Private Sub HttpListenerCallback(ByVal result As IAsyncResult)
        On Error Resume Next

        Dim listener As HttpListener = CType(result.AsyncState, HttpListener)
        If listener.IsListening Then
            Dim context As HttpListenerContext = listener.EndGetContext(result)
            Call AddFutureTask(New HttpRequestTask(Me, Date.Now, Date.MaxValue, PriorityType.Immediately, 0, True, New HttpRequestTaskParameter(context)))

        End If
    End Sub

#End Region

#Region "Task Management"


    ''' <summary>
    ''' Inserts the task before the first one with a later Earliest, which keeps the list sorted and
    ''' keeps tasks with the same Earliest in arrival order. With [10:00, 10:05, 10:05], a new 10:05
    ''' task goes at the end. Errors resume at the next statement, so Monitor.Exit is still reached
    ''' if the walk throws.
    ''' </summary>
    Private Sub AddFutureTask(ByVal newTask As Task)
        On Error Resume Next

        ' Requests arrive on pool threads while the worker's ManageTasks takes from this list.
        Monitor.Enter(mFutureTasks)
        Dim futureNode As LinkedListNode(Of Task) = mFutureTasks.First
        Do While futureNode IsNot Nothing AndAlso futureNode.Value.Earliest < newTask.Earliest
            futureNode = futureNode.Next
        Loop
        If futureNode IsNot Nothing Then
            mFutureTasks.AddBefore(futureNode, newTask)
        Else
            mFutureTasks.AddLast(newTask)
        End If
        Monitor.Exit(mFutureTasks)
    End Sub

    ''' <summary>
    ''' Moves a due task from the future list into the pending list. The caller holds the
    ''' mFutureTasks lock. The task goes after every pending task that compares less than or equal
    ''' to it, so equal tasks keep the order in which they became due. It returns the future node
    ''' that followed, so the caller's scan can continue.
    ''' </summary>
    Private Function UpgradeTaskToPending(ByVal futureNode As LinkedListNode(Of Task)) As LinkedListNode(Of Task)
        On Error Resume Next

        ' Next has to be read before Remove, because a removed node no longer has a Next and the
        ' caller's loop would stop early.
        Dim nextNode As LinkedListNode(Of Task) = futureNode.Next

        mFutureTasks.Remove(futureNode)

        Dim pendingNode As LinkedListNode(Of Task) = mPendingTasks.First
        Do While pendingNode IsNot Nothing AndAlso pendingNode.Value.CompareTo(futureNode.Value) <= 0
            pendingNode = pendingNode.Next
        Loop
        If pendingNode IsNot Nothing Then
            ' The task value is added, which creates a new node. The detached future node is not
            ' reused here.
            mPendingTasks.AddBefore(pendingNode, futureNode.Value)
        Else
            mPendingTasks.AddLast(futureNode.Value)
        End If

        Return nextNode
    End Function

    ''' <summary>
    ''' Drops an expired pending task that need not complete, and returns the following node so the
    ''' scan can go on.
    ''' </summary>
    Private Function RemovePendingTask(ByVal pendingNode As LinkedListNode(Of Task)) As LinkedListNode(Of Task)
        On Error Resume Next

        Dim nextNode As LinkedListNode(Of Task) = pendingNode.Next

        mPendingTasks.Remove(pendingNode)

        Return nextNode
    End Function

    ''' <summary>
    ''' Moves the node object itself into the active list. A LinkedListNode can belong to only one
    ''' list, so it is removed from pending first. ManageTasks keeps its own reference to the node
    ''' so the task can still be queued after the move.
    ''' </summary>
    Private Function UpgradeTaskToActive(ByVal pendingNode As LinkedListNode(Of Task)) As LinkedListNode(Of Task)
        On Error Resume Next

        Dim nextNode As LinkedListNode(Of Task) = pendingNode.Next
        mPendingTasks.Remove(pendingNode)

        mActiveTasks.AddLast(pendingNode)

        Return nextNode
    End Function

    ''' <summary>
    ''' Drops a completed task and returns the following node for the caller's scan.
    ''' </summary>
    Private Function RemoveActiveTask(ByVal activeNode As LinkedListNode(Of Task)) As LinkedListNode(Of Task)
        On Error Resume Next

        Dim nextNode As LinkedListNode(Of Task) = activeNode.Next
        mActiveTasks.Remove(activeNode)

        Return nextNode
    End Function

    ''' <summary>
    ''' Records each changed path once. Find is a linear search, so a path already listed is not
    ''' added again.
    ''' </summary>
    Private Sub OnFileChanged(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        On Error Resume Next

        Monitor.Enter(mUpdatedFiles)

        Dim node As LinkedListNode(Of String) = mUpdatedFiles.Find(e.FullPath)
        If node Is Nothing Then
            mUpdatedFiles.AddLast(e.FullPath)
        End If

        Monitor.Exit(mUpdatedFiles)
    End Sub
    ''' <summary>
    ''' Treated the same as a change: the path is recorded once.
    ''' </summary>
    Private Sub OnFileCreated(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        On Error Resume Next

        Monitor.Enter(mUpdatedFiles)

        Dim node As LinkedListNode(Of String) = mUpdatedFiles.Find(e.FullPath)
        If node Is Nothing Then
            mUpdatedFiles.AddLast(e.FullPath)
        End If

        Monitor.Exit(mUpdatedFiles)
    End Sub
    ''' <summary>
    ''' A deleted file leaves the list, so only files that still exist remain recorded.
    ''' </summary>
    Private Sub OnFileDeleted(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        On Error Resume Next

        Monitor.Enter(mUpdatedFiles)

        Dim node As LinkedListNode(Of String) = mUpdatedFiles.Find(e.FullPath)
        If node IsNot Nothing Then
            mUpdatedFiles.Remove(node)
        End If

        Monitor.Exit(mUpdatedFiles)
    End Sub
    Private Sub OnFileError(ByVal sender As Object, ByVal e As ErrorEventArgs)

    End Sub


    ''' <summary>
    ''' Makes three passes each time it is called. The first drops completed active tasks. The
    ''' second, under the future-list lock, promotes every task whose Earliest has arrived. The
    ''' third walks pending tasks in order and starts them according to priority and free capacity,
    ''' or drops expired optional ones. The active count is read again for every node, so a task
    ''' started earlier in the same pass counts against the ones after it. With three active and
    ''' pending [Immediately, Sooner, other], the Immediately task starts (3 &lt; 4), then Sooner
    ''' waits (4 ≥ 2) and the other waits (4 ≠ 0).
    ''' </summary>
    Private Sub ManageTasks()
        On Error Resume Next

        Dim node As LinkedListNode(Of Task) = Nothing

        ' If you need to remove any completed tasks - do it
        node = mActiveTasks.First
        Do While node IsNot Nothing
            If node.Value.IsComplete Then
                ' Remove the node and get the next item.
                node = RemoveActiveTask(node)
            Else
                node = node.Next
            End If
        Loop

        ' If the future tasks need to be upgraded - do it
        Monitor.Enter(mFutureTasks)
        ' The future list is sorted by Earliest, so due tasks sit at the front, but the loop still
        ' walks to the end.
        node = mFutureTasks.First
        Do While node IsNot Nothing
            If node.Value.Earliest <= DateTime.Now Then
                node = UpgradeTaskToPending(node)
            Else
                node = node.Next
            End If
        Loop
        Monitor.Exit(mFutureTasks)

        ' If any pending tasks are ongoing
        node = mPendingTasks.First
        Do While node IsNot Nothing
            Dim taskNode As LinkedListNode(Of Task) = Nothing

            ' First check if it needs to be run.
            If node.Value.Latest >= DateTime.Now Then
                ' There is still time left.
                If node.Value.PriorityType = PriorityType.Immediately Then
                    ' Immediately tasks may use every slot up to the hard ceiling of four.
                    If mActiveTasks.Count < AbsoluteMaximumActiveTasks Then
                        ' The task can be run -- indicate that it should be queued.
                        taskNode = node
                        ' Move the task to active.
                        node = UpgradeTaskToActive(node)
                    Else
                        node = node.Next
                    End If
                ElseIf node.Value.PriorityType = PriorityType.Sooner Then
                    ' Sooner tasks start only while fewer than two are active, which keeps slots
                    ' free for Immediately work.
                    If mActiveTasks.Count < PreferredMaximumActiveTasks Then
                        ' The task can be run -- indicate that it should be queued.
                        taskNode = node
                        ' Move the task to active.
                        node = UpgradeTaskToActive(node)
                    Else
                        node = node.Next
                    End If
                Else
                    ' Tasks of any other priority start only when nothing at all is active, so
                    ' they run one at a time.
                    If mActiveTasks.Count = 0 Then
                        taskNode = node
                        node = UpgradeTaskToActive(node)
                    Else
                        node = node.Next
                    End If
                End If
            Else
                ' Past Latest, a task that must complete still runs under the hard ceiling, and
                ' any other task is discarded without running.
                If node.Value.MustComplete Then
                    If mActiveTasks.Count < AbsoluteMaximumActiveTasks Then
                        ' The task can be run -- indicate that it should be queued.
                        taskNode = node
                        ' Move the task to active.
                        node = UpgradeTaskToActive(node)
                    Else
                        ' Just keep advancing.
                        node = node.Next
                    End If
                Else
                    ' The task is no longer of value so it is removed.
                    node = RemovePendingTask(node)
                End If
            End If

            ' If a node is indicated to start - run it.
            If taskNode IsNot Nothing Then
                ' The node is already in the active list by now, so the task counts toward the
                ' limits even before a pool thread picks it up.
                ThreadPool.QueueUserWorkItem(AddressOf DoTaskCallback, taskNode.Value)
            End If
        Loop
    End Sub
    Private Sub ManagePlayers()
        ' Go through each player and perform the updates.
        Dim playerItem As Player
        For Each playerItem In mPlayers
        Next
    End Sub
    ''' <summary>
    ''' Expects "&lt;id&gt; @@ &lt;text&gt;". The text before the first separator chooses
    ''' Log_&lt;id&gt;.txt in the logs folder, and only the part between the first and second
    ''' separator is written. "P1 @@ started" appends "started" to Log_P1.txt. Messages with no
    ''' separator, or whose id resolves outside the logs folder such as "..\other", go to the main
    ''' log whole instead.
    ''' </summary>
    Private Sub SavePlayerLog(ByVal logMsg As String)
        Dim splitArray() As String
        Dim strFileName As String
        If InStr(logMsg, " @@ ") > 0 Then
            splitArray = Split(logMsg, " @@ ")
            strFileName = FolderLogs & "\" & "Log_" & splitArray(0) & ".txt"
            ' The file name is built from text sent by a remote unit, so it is checked to resolve
            ' inside the logs folder before anything is written.
            If IsPathInFolder(FolderLogs & "\", strFileName) Then
                Call SaveMessageToFile(strFileName, splitArray(1))
            Else
                Call SaveLog("SavePlayerLog: " & logMsg)
            End If
        Else
            Call SaveLog("SavePlayerLog: " & logMsg)
        End If


    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form and the file path must start with the folder path plus
    ''' a separator. Adding the separator stops "C:\Logs" from accepting "C:\LogsOld\a.txt". The
    ''' comparison ignores case. Any path that can't be resolved, such as one with invalid
    ''' characters, counts as outside.
    ''' </summary>
    Private Shared Function IsPathInFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        Try
            ' A "\" in either path is a separator wherever the program runs.
            Dim baseFull As String = Path.GetFullPath(folderPath.Replace("\"c, Path.DirectorySeparatorChar))
            If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFull &= Path.DirectorySeparatorChar
            End If
            ' GetFullPath folds "." and ".." segments, so "C:\Logs\..\x.txt" becomes "C:\x.txt"
            ' before the prefix test.
            Return Path.GetFullPath(filePath.Replace("\"c, Path.DirectorySeparatorChar)).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Clients HTTP Requests"

    ''' <summary>
    ''' Chooses a response by the runtime type of the message. For Nothing or an unhandled type, the
    ''' result is Nothing. Errors resume at the next statement, so a response can be returned even
    ''' when an earlier step in its branch failed. Most branches also pass the message to the form
    ''' through ReportProgress.
    ''' </summary>
    Public Function HandleMessage(ByVal sMessage As Message) As Message
        On Error Resume Next

        HandleMessage = Nothing

        If sMessage IsNot Nothing Then
            If TypeOf sMessage Is GetServerStatusMessage Then
                Call SaveLog("Get GetServerStatusMessage request")
                Dim getserverstatusresponse As New GetServerStatusResponseMessage
                ' The status text is built from the root division's MachineID.
                getserverstatusresponse.Status = mNetworkStructure.RootDivision.MachineID & " is running"
                HandleMessage = getserverstatusresponse
                Call SaveLog("Send back GetServerStatusResponseMessage")

            ElseIf TypeOf sMessage Is GetAuthenticateMessage Then
                Call SaveLog("Get GetAuthenticateMessage request")
                ' Ten non-zero random bytes are written out as decimal numbers and joined. For
                ' example bytes 7, 200 and 31 give "720031". That text is stored in strRandom and
                ' its strMD5_Encrypt form is sent back as the status.
                Dim getAuthenticateResponse As New GetAuthenticateResponseMessage

                Dim strPwd As String
                Dim randomGen As New Random
                Dim rngCsp As RandomNumberGenerator
                Dim data As Byte() = New Byte(9) {}

                rngCsp = RandomNumberGenerator.Create()
                strRandom = String.Empty

                rngCsp.GetNonZeroBytes(data)

                For x As Integer = 0 To 9
                    strRandom = strRandom & data(x).ToString
                Next
                strPwd = strMD5_Encrypt(strRandom)

                getAuthenticateResponse.Status = strPwd
                HandleMessage = getAuthenticateResponse
                Call SaveLog("Send back GetAuthenticateResponseMessage")

            ElseIf TypeOf sMessage Is GetPlayerStatusMessage Then
                Call SaveLog("Get GetPlayerStatusMessage request")
                Dim getplayerstatusresponse As New GetPlayerStatusResponseMessage
                ' The reply starts with the local unit ID followed by " @@ ", the same separator
                ' SavePlayerLog splits on.
                getplayerstatusresponse.Status = mLocalMachine.unitID & " @@ Player is running"
                HandleMessage = getplayerstatusresponse
                Call SaveLog("Send back GetPlayerStatusResponseMessage")

            ElseIf TypeOf sMessage Is PushPlayerLogMessage Then
                ' Log Message
                Call SaveLog("Get PushPlayerLogMessage")
                Dim pushLogMessage As PushPlayerLogMessage = TryCast(sMessage, PushPlayerLogMessage)

                ' The log is written to file before the form is notified, and the sender gets the
                ' fixed acknowledgement either way.
                Call SavePlayerLog(pushLogMessage.LogMsg)
                mBackgroundWorker.ReportProgress(0, pushLogMessage)

                Dim pushplayerlogres As New PushPlayerLogResponseMessage
                pushplayerlogres.Status = "Received log message"
                HandleMessage = pushplayerlogres
                Call SaveLog("Send back PushPlayerLogResponseMessage")

            ElseIf TypeOf sMessage Is GetNetworkStructureMessage Then
                Call SaveLog("Receive GetNetworkStructureMessage request from remote unit")

                Dim networkStructureRequest As GetNetworkStructureMessage = TryCast(sMessage, GetNetworkStructureMessage)
                mBackgroundWorker.ReportProgress(0, networkStructureRequest)

                Dim getNetworkStructureResponse As New GetNetworkStructureResponseMessage
                ' The response carries a reference to the live structure object, not a snapshot.
                getNetworkStructureResponse.NetworkStructure = mNetworkStructure

                HandleMessage = getNetworkStructureResponse
                Call SaveLog("Send back GetNetworkStructureResponseMessage")

            ElseIf TypeOf sMessage Is SetNetworkStructureMessage Then
                Call SaveLog("Get SetNetworkStructureMessage from remote unit")
                Dim strFilePathNetworkStructureBackup As String
                strFilePathNetworkStructureBackup = FolderSettings & "\" & "NetworkStructure.bak.xml"
                ' Overwrites the single backup with the current file before the structure is
                ' replaced, so only the most recent previous version is kept.
                File.Copy(FilePathNetworkStructure, strFilePathNetworkStructureBackup, True)

                'update this unit's own network structure
                Dim netMessage As SetNetworkStructureMessage = TryCast(sMessage, SetNetworkStructureMessage)
                ' And save it to the file
                Me.mNetworkStructure = netMessage.NetworkStructure
                ' The new structure is saved before the local identity is corrected from it and
                ' before the form is told to redraw.
                Call SaveNetworkStructureFile(FilePathNetworkStructure)
                Call AjustLocalMachineInfo()
                ' And then update our display
                mBackgroundWorker.ReportProgress(0, netMessage)

                Dim setNetworkStructureResponse As New SetNetworkStructureResponseMessage
                HandleMessage = setNetworkStructureResponse
                Call SaveLog("Send back SetNetworkStructureResponseMessage")

            ElseIf TypeOf sMessage Is GetUpdatePlayerMessage Then
                Call SaveLog("Get UpdatePlayer list from Scheduler")
                mUpdatePlayers = New UpdatePlayer
                Dim getUpdatePlayer As GetUpdatePlayerMessage = TryCast(sMessage, GetUpdatePlayerMessage)

                ' The new object created just above is replaced at once by the one carried in the
                ' message.
                mUpdatePlayers = getUpdatePlayer.UpdatePlayer

                mBackgroundWorker.ReportProgress(0, getUpdatePlayer)

                Dim getUpdatePlayerresponse As New GetUpdatePlayerResponseMessage
                HandleMessage = getUpdatePlayerresponse
                Call SaveLog("Send back getUpdatePlayersResponse")

            ElseIf TypeOf sMessage Is GetPlayerAlertMessage Then
                Call SaveLog("Get EAS alert message from Dashboard")
                mAlertPlayers = New PlayerAlert
                Dim getAlertPlayer As GetPlayerAlertMessage = TryCast(sMessage, GetPlayerAlertMessage)

                mAlertPlayers = getAlertPlayer.AlertPlayer

                mBackgroundWorker.ReportProgress(0, getAlertPlayer)

                Dim getAlertPlayerresponse As New GetPlayerAlertResponseMessage
                ' Kept for the status request that follows, which passes it on to the screen
                ' captures.
                intDwell = getAlertPlayer.Dwell

                HandleMessage = getAlertPlayerresponse
                Call SaveLog("Send back getAlertPlayersResponse")

            ElseIf TypeOf sMessage Is GetPlayerAlertStatusMessage Then
                Call SaveLog("Get EAS Player status from Dashboard")
                Dim getAlertStatus As New PlayerAlertStatus
                Dim getAlertPlayerStatus As GetPlayerAlertStatusMessage = TryCast(sMessage, GetPlayerAlertStatusMessage)

                getAlertStatus = getAlertPlayerStatus.AlertPlayerList

                mBackgroundWorker.ReportProgress(0, getAlertPlayerStatus)

                ' The shared status dictionary is emptied before the alert is pushed, so only
                ' answers to this push can satisfy the wait below.
                MainForm.cllAlertPlayerStatus.Clear()
                ' The form pushes the alert to the listed players under the first root node. Their
                ' results arrive in MainForm.cllAlertPlayerStatus, keyed by player. There is no
                ' time limit, so a player that never reports keeps this request waiting.
                mMainForm.subPushFileToPlayers(mMainForm.treeViewNetworkStructure.Nodes(0), mAlertPlayers.PlayerAlertList, mAlertPlayers.status, mAlertPlayers.alert)

                Dim getAlertPlayerStatusresponse As New GetPlayerAlertStatusResponseMessage
                ' Waits, without spinning, until every listed player has a status; a player listed
                ' twice has one.
                Do Until mAlertPlayers.PlayerAlertList.TrueForAll(AddressOf MainForm.cllAlertPlayerStatus.ContainsKey)
                    If mAlertPlayers.PlayerAlertList.TrueForAll(AddressOf MainForm.cllAlertPlayerStatus.ContainsKey) Then
                        HandleMessage = getAlertPlayerStatusresponse
                        Exit Do
                    End If
                    Thread.Sleep(100)
                Loop

                HandleMessage = getAlertPlayerStatusresponse
                Call SaveLog("Send back getPlayerAlertStatusResponse")

                ' Only players whose status is exactly "Success" are asked for a screen capture,
                ' using the dwell kept from the alert message.
                Dim cllpass As New List(Of String)
                For Each strPlayer In mAlertPlayers.PlayerAlertList
                    If MainForm.cllAlertPlayerStatus(strPlayer) = "Success" Then
                        cllpass.Add(strPlayer)
                    End If
                Next
                If cllpass.Count > 0 Then
                    Call RequestScreenCapture(cllpass, mAlertPlayers.status, intDwell)
                End If
                ' Because the list is cleared after use, a later status request without a new
                ' alert waits on an empty list. TrueForAll is True for an empty list, so that
                ' request returns at once.
                mAlertPlayers.PlayerAlertList.Clear()

            ElseIf TypeOf sMessage Is GetMonitorControlStatusMessage Then
                Call SaveLog("GetMonitorControlStatusMessage request")
                Dim getmonitorcontrolstatus As GetMonitorControlStatusMessage = TryCast(sMessage, GetMonitorControlStatusMessage)

                mBackgroundWorker.ReportProgress(0, getmonitorcontrolstatus)

                Dim getMonitorControlstatusResponse As New GetMonitorControlResponseMessage

                ' The response is built without waiting on the merge. subMergeMonitorControls logs
                ' its own errors.
                Call subMergeMonitorControls(getmonitorcontrolstatus.PlayerList.PlayerAlertList, getmonitorcontrolstatus.Filename)
                HandleMessage = getMonitorControlstatusResponse

            ElseIf TypeOf sMessage Is GetLoginMessage Then
                Call SaveLog("Get GetLoginMessage request")
                Dim getlogin As GetLoginMessage = TryCast(sMessage, GetLoginMessage)

                mBackgroundWorker.ReportProgress(0, getlogin)

                Dim loginResponse As New GetLoginResponseMessage
                ' strValidation gives "Success" or "Failure", and that text is sent back as the
                ' login status.
                loginResponse.Status = strValidation(getlogin.username, getlogin.password)
                HandleMessage = loginResponse
                Call SaveLog("Send back GetLoginResponseMessage")
            End If
        End If
    End Function

    ''' <summary>
    ''' For each player ID, reads serial port settings from the player's monitor library file in the
    ''' Monitors folder. It builds a MonitorControl document holding those settings plus the
    ''' schedule element of the named web data file, with command names filled in, and saves it as
    ''' MonitorControl.xml in the player's folder. It then writes UpdateReady 3 into the player's
    ''' INI. One Try surrounds the whole loop, so an error for one player is logged and stops the
    ''' players after it.
    ''' </summary>
    Private Sub subMergeMonitorControls(ByVal cllPlayers As List(Of String), ByVal strFilename As String)
        Try
            Dim xmlcommand As XmlNode
            Dim xmlBaudRate As XmlElement
            Dim xmlComPort As XmlElement
            Dim xmlDataBits As XmlElement
            Dim minfo As MachineInformation
            Dim xmlParity As XmlElement
            Dim xmlStopBits As XmlElement
            Dim xmlMonitor As XmlElement
            Dim xmlPort As XmlElement
            Dim xmlDecl As XmlDeclaration
            Dim xmlMonitorControlDoc As XmlDocument
            Dim monitorReader As XmlTextReader
            Dim xmlReaderPlus As XmlTextReader
            Dim strComPort As String
            Dim strBaudRate As String
            Dim strPlayer As String
            Dim strParent As String
            Dim strParity As String
            Dim strDataBits As String
            Dim strStopBits As String
            Dim strFileNamePlus As String
            Dim xmlWebDoc As XmlDocument
            Dim xmlWebNode As XmlNode
            ' The file named in the message must be one of the web data folder's own.
            If Not IsPathInFolder(FolderWebData, FolderWebData & strFilename) Then Throw New UnauthorizedAccessException(strFilename & " is not in the web data folder")
            For Each strPlayer In cllPlayers
                ' GetMachineInfo also writes resolved schedule and monitor values back into the
                ' player's subdivision.
                minfo = GetMachineInfoByID(strPlayer)
                strParent = minfo.Monitor
                strComPort = ""
                strBaudRate = String.Empty
                strParity = String.Empty
                strDataBits = String.Empty
                strStopBits = String.Empty
                strFileNamePlus = FolderApplication & "\Monitors\" & minfo.Monitor
                xmlReaderPlus = New XmlTextReader(strFileNamePlus)
                xmlReaderPlus.XmlResolver = Nothing
                ' Tracks the name of the most recent element start and takes the text that follows
                ' it. For example "<BaudRate>9600</BaudRate>" sets strBaudRate to "9600".
                ' strComPort serves only as that current-name holder; the COM port itself comes
                ' from the machine info below. A key that occurs more than once keeps its last
                ' value.
                While xmlReaderPlus.Read()
                    Select Case xmlReaderPlus.NodeType
                        Case XmlNodeType.Element
                            strComPort = xmlReaderPlus.Name
                        Case XmlNodeType.Text
                            Select Case strComPort
                                Case "BaudRate"
                                    strBaudRate = xmlReaderPlus.Value
                                Case "Parity"
                                    strParity = xmlReaderPlus.Value
                                Case "DataBits"
                                    strDataBits = xmlReaderPlus.Value
                                Case "StopBits"
                                    strStopBits = xmlReaderPlus.Value
                            End Select
                    End Select
                End While
                xmlReaderPlus.Close()
                xmlMonitorControlDoc = New XmlDocument
                xmlMonitor = xmlMonitorControlDoc.CreateElement("MonitorControl")
                xmlPort = xmlMonitorControlDoc.CreateElement("PortSettings")
                xmlComPort = xmlMonitorControlDoc.CreateElement("COMPort")
                xmlBaudRate = xmlMonitorControlDoc.CreateElement("BaudRate")
                xmlParity = xmlMonitorControlDoc.CreateElement("Parity")
                xmlDataBits = xmlMonitorControlDoc.CreateElement("DataBits")
                xmlStopBits = xmlMonitorControlDoc.CreateElement("StopBits")
                xmlComPort.InnerText = minfo.unitCOMPort.ToString()
                xmlBaudRate.InnerText = strBaudRate
                xmlParity.InnerText = strParity
                xmlDataBits.InnerText = strDataBits
                xmlStopBits.InnerText = strStopBits
                xmlPort.AppendChild(xmlComPort)
                xmlPort.AppendChild(xmlBaudRate)
                xmlPort.AppendChild(xmlParity)
                xmlPort.AppendChild(xmlDataBits)
                xmlPort.AppendChild(xmlStopBits)
                xmlMonitor.AppendChild(xmlPort)
                xmlMonitorControlDoc.AppendChild(xmlMonitor)

                xmlWebDoc = New XmlDocument
                xmlWebDoc.XmlResolver = Nothing
                ' The web file is loaded again for every player, because
                ' subPopulateMonitorCommands edits the node in place using that player's library.
                xmlWebDoc.Load(FolderWebData & strFilename)
                ' Item returns the document's child element named "Schedules", which is its root
                ' element when the root has that name, and Nothing otherwise.
                xmlWebNode = xmlWebDoc.Item("Schedules")

                monitorReader = New XmlTextReader(strFileNamePlus)

                xmlWebNode = subPopulateMonitorCommands(xmlWebNode, strFileNamePlus)
                monitorReader.Close()
                ' The node belongs to the web document and has to be imported before it can be
                ' added to this one. The deep import copies it with all its children.
                xmlcommand = xmlMonitorControlDoc.ImportNode(xmlWebNode, True)
                ' Places the schedule block right after PortSettings, so it is MonitorControl's
                ' second child.
                xmlMonitor.InsertAfter(xmlcommand, xmlMonitor.FirstChild)
                ' The declaration states version 1.0 and standalone="yes", and leaves out the
                ' encoding attribute because that argument is empty.
                xmlDecl = xmlMonitorControlDoc.CreateXmlDeclaration("1.0", String.Empty, "yes")
                xmlMonitorControlDoc.InsertBefore(xmlDecl, xmlMonitor)
                xmlMonitorControlDoc.Save(FolderEIZPlayer & "\" & minfo.Name & "\" & "MonitorControl.xml")
                ' The value 3 reaches the player through the INI rewrite on the next step.
                minfo.UpdateReady = 3
                Call subChangePlayerINI(minfo)
            Next
            Exit Sub
        Catch ex As Exception
            Call SaveLog("An error occurred in subMergeMonitorControls: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills each "Command" element with a value looked up in the monitor library, keyed by the
    ''' text of the "Name" element before it. The library is read with one forward-only reader for
    ''' the whole call, so lookups continue from where the previous one stopped. Names must appear
    ''' in the library in the same order as in the schedule. For library
    ''' &lt;Power&gt;P1&lt;/Power&gt;&lt;Input&gt;I2&lt;/Input&gt; and schedule names Input then
    ''' Power, Input finds "I2" after reading past Power, and Power then finds nothing and gives "".
    ''' </summary>
    Private Function subPopulateMonitorCommands(ByVal xmlSchedulesNode As XmlNode, ByVal strMonitorLibrary As String) As XmlNode
        Dim libraryReader As XmlReader
        Dim bolName As Boolean
        Dim childNodes As XmlNodeList
        Dim childNode As XmlNode
        Dim strType As String
        Dim strMonitorName As String
        childNodes = xmlSchedulesNode.ChildNodes
        strType = String.Empty
        strMonitorName = String.Empty
        Dim libraryTextReader As New XmlTextReader(strMonitorLibrary)
        ' No resolver, so DTDs and external entities in the library are not fetched.
        libraryTextReader.XmlResolver = Nothing
        libraryReader = libraryTextReader
        For Each childNode In childNodes
            ' A child with more than one child is processed by a recursive call that opens its own
            ' reader on the library. This call's reader is closed before that happens.
            If childNode.ChildNodes.Count > 1 Then
                libraryReader.Close()
                subPopulateMonitorCommands(childNode, strMonitorLibrary)
            End If
            ' The child is still tested as a Name or Command element at this level even after
            ' being recursed into.
            strType = childNode.Name
            Select Case strType
                Case "Name"
                    bolName = True
                    strMonitorName = strGetXMLValue(childNode.InnerText, libraryReader)
                Case "Command"
                    If bolName Then
                        ' Applies the looked-up value only after a Name has been seen. The value
                        ' is then cleared, so a second Command with no new Name before it is set
                        ' to "".
                        childNode.InnerText = strMonitorName
                        strMonitorName = String.Empty
                    End If

            End Select
        Next
        libraryReader.Close()
        Return xmlSchedulesNode
    End Function

    ''' <summary>
    ''' Reads forward until it meets a text node whose most recent element start has the requested
    ''' name, and returns that text. The shared reader is left just after the match. It returns ""
    ''' when the end of the input is reached first.
    ''' </summary>
    Private Function strGetXMLValue(ByVal strElementName As String, ByVal objXmlTextReader As XmlReader) As String
        Dim strValue As String
        Dim strName As String
        strValue = String.Empty
        strName = String.Empty
        While objXmlTextReader.Read()
            Select Case objXmlTextReader.NodeType
                Case XmlNodeType.Element
                    strName = objXmlTextReader.Name
                Case XmlNodeType.Text
                    Select Case strName
                        Case strElementName
                            strValue = objXmlTextReader.Value
                            Exit While
                    End Select
            End Select
        End While
        Return strValue
    End Function

    ''' <summary>
    ''' For each player name, finds its tree node and machine info. It sends a
    ''' GetScreenCaptureMessage to the player's address on port 8080, the player port, as opposed to
    ''' 8081 used between servers. Separately it queues a transfer between the web images folder and
    ''' the player's "Data" folder for "&lt;player&gt;.jpg". Both are handed to the thread pool and
    ''' not awaited, so nothing here orders the capture before the transfer.
    ''' </summary>
    Private Sub RequestScreenCapture(ByVal cllPlayers As List(Of String), ByVal strCommand As String, ByVal strDwell As String)
        Dim strPlayer As String
        Dim strServerIP As String = ""
        Dim strFileName As String
        Dim nodePlayer As TreeNode

        Dim minfo As MachineInformation
        Dim screenCaptureMessage As GetScreenCaptureMessage
        Dim newAsynchronousFtpUpLoader As AsynchronousFtpUpLoader
        Dim newAsynchronousHttpWebRequest As AsynchronousHttpWebRequest

        Dim m_oSubdivision As NetworkSubdivision

        For Each strPlayer In cllPlayers
            nodePlayer = mMainForm.GetNode(strPlayer, mMainForm.treeViewNetworkStructure.Nodes)
            ' The node's Tag holds the live subdivision, so GetMachineInfo reads and updates the
            ' structure's own object.
            m_oSubdivision = TryCast(nodePlayer.Tag, NetworkSubdivision)
            minfo = GetMachineInfo(m_oSubdivision)
            strServerIP = minfo.unitAddress
            screenCaptureMessage = New GetScreenCaptureMessage
            ' The capture file is named after the machine info's Name, while the transfer below
            ' names the file after the player string passed in. The two agree when players are
            ' identified by name.
            screenCaptureMessage.FileName = minfo.Name & ".jpg"
            screenCaptureMessage.Dwell = strDwell
            Dim requestUrl As StringBuilder = New StringBuilder
            requestUrl.Append("http://")
            requestUrl.Append(strServerIP)
            requestUrl.Append(":8080/")

            newAsynchronousHttpWebRequest = New AsynchronousHttpWebRequest(requestUrl.ToString(), "PLAYER_USERNAME", "PLAYER_PASSWORD", screenCaptureMessage)
            ThreadPool.QueueUserWorkItem(AddressOf newAsynchronousHttpWebRequest.Main, newAsynchronousHttpWebRequest)

            strFileName = strPlayer & ".jpg"
            newAsynchronousFtpUpLoader = New AsynchronousFtpUpLoader(strServerIP, "PLAYER_USERNAME", "PLAYER_PASSWORD", FolderWebImages & strFileName, "Data\" & strFileName, strPlayer)
            ThreadPool.QueueUserWorkItem(AddressOf newAsynchronousFtpUpLoader.DownloadFile, newAsynchronousFtpUpLoader)

        Next

    End Sub
    ''' <summary>
    ''' Reads the encrypted password stored under the user's name as section and key "UserPwd" in
    ''' Userlogin.ini in the web data folder. The stored text goes in through TextToDecrypt, decrypt
    ''' produces decrypted, and the result must equal the supplied password exactly.
    ''' </summary>
    Public Function strValidation(ByVal strUserName As String, ByVal strPassword As String) As String
        Dim strReturn As String = "Failure"
        Dim strUserPath As String = FolderWebData & "Userlogin.ini"
        Dim login As New IniFile(strUserPath)

        TextToDecrypt = login.IniReadValue(strUserName, "UserPwd")
        decrypt()

        ' A user with no password that decrypts, such as one not in the file, fails.
        If decrypted IsNot Nothing AndAlso decrypted = strPassword Then
            strReturn = "Success"
        End If
        Return strReturn
    End Function

#End Region

#Region "Server HTTP Requests"

    ''' <summary>
    ''' Sends a message to another unit on port 8081 and acts on the type of the reply. A structure
    ''' reply replaces the local structure, saves it, corrects the local identity, rewrites every
    ''' unit's INI and notifies the form. Other known replies are only logged, or logged and
    ''' reported. The result is True for a handled reply and False for Nothing, an unknown type or
    ''' any runtime error.
    ''' </summary>
    Public Function PlayerRequestActions(ByVal RequestMessage As Message, ByVal requestIP As String) As Boolean
        On Error GoTo L0

        Dim returnMessage As Message = Nothing
        Dim serverEndpoint As String

        ' Build the server default port for the EIZServerService
        serverEndpoint = "http://" & requestIP & ":8081"
        returnMessage = SoapMessage.SendAndReceive(RequestMessage, serverEndpoint)

        If TypeOf returnMessage Is GetNetworkStructureResponseMessage Then
            Dim response As GetNetworkStructureResponseMessage = TryCast(returnMessage, GetNetworkStructureResponseMessage)

            ' The received structure fully replaces the local one. It is saved before
            ' AjustLocalMachineInfo and UpdateEIZPlayerInfo read it.
            mNetworkStructure = response.NetworkStructure
            Call SaveNetworkStructureFile(FilePathNetworkStructure)
            ' Get and save the local server info
            Call AjustLocalMachineInfo()
            ' INI files are regenerated only after the local identity has been updated from the
            ' new structure.
            Call UpdateEIZPlayerInfo()

            mBackgroundWorker.ReportProgress(0, response)
            Call SaveLog("Get and save new NetworkStructure")

        ElseIf TypeOf returnMessage Is GetServerStatusResponseMessage Then
            Dim getserverstatusresponse As GetServerStatusResponseMessage = TryCast(returnMessage, GetServerStatusResponseMessage)
            Call SaveLog("GetServerStatusResponseMessage: " & getserverstatusresponse.Status)

        ElseIf TypeOf returnMessage Is GetPlayerStatusResponseMessage Then
            Dim getplayerstatusresponse As GetPlayerStatusResponseMessage = TryCast(returnMessage, GetPlayerStatusResponseMessage)
            Call SaveLog("GetPlayerStatusResponseMessage: " & getplayerstatusresponse.Status)

        ElseIf TypeOf returnMessage Is PushPlayerLogResponseMessage Then
            Dim pushplayerlogresponse As PushPlayerLogResponseMessage = TryCast(returnMessage, PushPlayerLogResponseMessage)
            Call SaveLog("PushPlayerLogResponseMessage: " & pushplayerlogresponse.Status)
            mBackgroundWorker.ReportProgress(0, pushplayerlogresponse)

        ElseIf TypeOf returnMessage Is SetNetworkStructureResponseMessage Then
            Call SaveLog("Get SetNetworkStructureResponseMessage from remote unit")

        Else
            Call SaveLog("PlayerRequestActions - Unkown message type")
            Return False
        End If

        Return True
' Any runtime error jumps here and returns False, even when the structure was already replaced and
' saved.
L0:

        Return False
    End Function

    ''' <summary>
    ''' First group with exactly this name, with surrounding spaces trimmed from its schedule. The
    ''' result is "" when no group has that name.
    ''' </summary>
    Private Function GetGroupSchedule(ByVal sName As String) As String
        On Error Resume Next

        GetGroupSchedule = ""

        Dim group As GroupInformation
        For Each group In mNetworkStructure.Groups
            If group.GroupName = sName Then
                GetGroupSchedule = Trim(group.ScheduleFile)
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns 0 when no group has that name, because the function result is never assigned in that
    ''' case.
    ''' </summary>
    Private Function GetGroupPriority(ByVal sName As String) As Integer
        On Error Resume Next
        Dim group As GroupInformation
        For Each group In mNetworkStructure.Groups
            If group.GroupName = sName Then
                GetGroupPriority = group.Priority
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Builds a MachineInformation from a subdivision and also writes resolved values back into it.
    ''' Its Schedule becomes a SubdivisionScheduleFile holding the chosen name and its Monitor a
    ''' MonitorControlFile. For servers the address is set and Player is cleared, and for players
    ''' the INI contents are read in. Nothing as input gives a blank MachineInformation. Errors
    ''' resume at the next statement, so a failing step leaves that field at its default.
    ''' </summary>
    Public Function GetMachineInfo(ByVal subdivision As NetworkSubdivision) As MachineInformation
        On Error Resume Next

        GetMachineInfo = New MachineInformation
        Dim sGroupName As String
        Dim sSchedule As String
        Dim sDivision As String
        Dim i As Integer

        If subdivision IsNot Nothing Then
            GetMachineInfo.unitName = Trim(subdivision.Name)
            GetMachineInfo.unitID = Trim(subdivision.MachineID)

            ' Machine Groups (Multiple schedules)
            sSchedule = ""
            ' Picks the schedule of the group with the lowest priority number, and on a tie the
            ' first listed. For groups A(3), B(1) and C(2): A sets 3, B replaces it with 1, and C
            ' (2) does not. A group whose priority is 0, including a group that isn't found,
            ' leaves i at 0, so the next group is taken as if it were first.
            If subdivision.GroupNames IsNot Nothing Then
                For Each sGroupName In subdivision.GroupNames.GroupNameList
                    Dim groupPriority As Integer = GetGroupPriority(sGroupName)
                    If (i = 0) Then
                        i = groupPriority
                        sSchedule = GetGroupSchedule(sGroupName)
                    End If
                    If groupPriority < i Then
                        i = groupPriority
                        sSchedule = GetGroupSchedule(sGroupName)
                    End If
                Next
                sSchedule = Trim(sSchedule)
            End If

            ' The subdivision's own schedule file is used only when no group supplied one.
            If sSchedule = "" Then
                If subdivision.Schedule IsNot Nothing Then
                    If TypeOf subdivision.Schedule Is SubdivisionScheduleFile Then
                        Dim sch As SubdivisionScheduleFile = TryCast(subdivision.Schedule, SubdivisionScheduleFile)
                        sSchedule = Trim(sch.FileName)
                    End If
                End If
            End If

            ' If a single machine doesn't have a schedule, check if the machine's division does.
            If sSchedule = "" Then
                ' NOTE: This DOES NOT consider intermediate divisions!
                If InStr(subdivision.MachineID, ".") > 0 Then
                    ' The division's schedule is found through GetMachineSchedule, which runs the
                    ' full GetMachineInfo on that division, side effects included.
                    sDivision = GetBeforeTokenStr(subdivision.MachineID, ".")
                    sSchedule = GetMachineSchedule(sDivision)
                End If
            End If

            GetMachineInfo.unitSchedule = Trim(sSchedule)

            ' The resolved name is written back as the subdivision's Schedule, replacing whatever
            ' schedule object it held before.
            Dim cSF As SubdivisionScheduleFile = New SubdivisionScheduleFile
            cSF.FileName = Trim(sSchedule)
            subdivision.Schedule = cSF
            cSF = Nothing

            If subdivision.Server IsNot Nothing Then
                GetMachineInfo.unitType = MachineInformation.MachineType.Server
                GetMachineInfo.unitAddress = Trim(subdivision.Address)
                If GetMachineInfo.unitAddress.Length = 0 Then
                    Call GetServerIP(GetMachineInfo.unitID)
                End If
                ' GetServerIP takes the address from this host's DNS entry and also writes it into
                ' the root server's address. The value read from the subdivision above is
                ' replaced.
                GetMachineInfo.unitAddress = GetServerIP(GetMachineInfo.unitID)
                subdivision.Address = GetMachineInfo.unitAddress

                GetMachineInfo.unitResponseOverdueTime = subdivision.ResponseOverdueTime

                GetMachineInfo.unitEnabled = True
                ' Clearing Player means a subdivision that had both a Server and a Player is
                ' treated only as a server from now on.
                subdivision.Player = Nothing
            ElseIf subdivision.Player IsNot Nothing Then
                GetMachineInfo.unitType = MachineInformation.MachineType.Player
                GetMachineInfo.unitAddress = Trim(subdivision.Address)
                ' The address reported comes from the Player object. The Player's address is then
                ' reset to the subdivision's own, so the two agree after this call.
                GetMachineInfo.unitAddress = Trim(subdivision.Player.Address)
                subdivision.Player.Address = subdivision.Address

                If subdivision.Player.Update IsNot Nothing Then
                    If TypeOf subdivision.Player.Update Is PlayerUpdateDailyTime Then
                        Dim dailyTime As PlayerUpdateDailyTime = TryCast(subdivision.Player.Update, PlayerUpdateDailyTime)
                        GetMachineInfo.unitUpdateTime = dailyTime.CheckInTime
                        ' Update messages are logged only when a daily check-in time is set.
                        If GetMachineInfo.UpdateTime <> "" Then
                            Call subDailyUpdateLog(subdivision.UpdateReady, subdivision.LastCheckInTime, subdivision.UpdateTime, subdivision.UploadFrequency, GetMachineInfo.ID)
                        End If
                    End If
                End If

                GetMachineInfo.unitLastCheckInTime = subdivision.LastCheckInTime
                GetMachineInfo.unitUploadFrequency = subdivision.UploadFrequency
                GetMachineInfo.unitUpdateReady = subdivision.UpdateReady
                GetMachineInfo.unitCOMPort = subdivision.COMPort
                GetMachineInfo.unitEnabled = subdivision.Enabled
                ' subGetEnabledStatus reads the player's INI into the subdivision, so the INI's
                ' Enable value overrides the structure's flag set on the line before.
                GetMachineInfo.unitEnabled = subGetEnabledStatus(subdivision)

                Dim playerInfo As MachineInformation
                ' Check-in time and upload frequency are taken from the INI through
                ' subGetPlayerInfo, replacing the subdivision's values.
                playerInfo = subGetPlayerInfo(GetMachineInfo)
                GetMachineInfo.unitLastCheckInTime = playerInfo.LastCheckInTime
                GetMachineInfo.unitUploadFrequency = playerInfo.UploadFrequency
                Call subUpdateLog(GetMachineInfo.UpdateReady, subdivision.LastCheckInTime, subdivision.UploadFrequency, GetMachineInfo.ID)

            Else
                GetMachineInfo.unitType = MachineInformation.MachineType.Division
                GetMachineInfo.unitEnabled = subdivision.Enabled
            End If

            ' Machine Settings

            If GetMachineInfo.unitType <> MachineInformation.MachineType.Server Then
                ' Machine EAS Settings
                If subdivision.EASSettings IsNot Nothing Then
                    ' Only the exact text "1" makes EAS True; anything else, including an empty
                    ' value, makes it False. A subdivision with no EAS settings leaves the
                    ' default.
                    Dim sEASAvailable As String
                    sEASAvailable = ""
                    If subdivision.EASSettings IsNot Nothing Then
                        If TypeOf subdivision.EASSettings Is SubdivisionEASSettings Then
                            Dim easSettings As SubdivisionEASSettings = subdivision.EASSettings
                            sEASAvailable = Trim(easSettings.Available)
                        End If
                    End If
                    If sEASAvailable = "1" Then
                        GetMachineInfo.unitEAS = True
                    Else
                        GetMachineInfo.unitEAS = False
                    End If
                End If
            End If

            ' Machine Monitor Control Settings

            Dim sMonitorControlFile As String = String.Empty
            If subdivision.Monitor IsNot Nothing Then
                If TypeOf subdivision.Monitor Is MonitorControlFile Then
                    Dim sMonitorFile As MonitorControlFile = TryCast(subdivision.Monitor, MonitorControlFile)
                    sMonitorControlFile = Trim(sMonitorFile.FileName)
                End If
            End If
            GetMachineInfo.unitMonitor = sMonitorControlFile

            ' Like the schedule, the resolved monitor file name is written back as a new
            ' MonitorControlFile, so Monitor is never Nothing after this call.
            Dim cMCF As MonitorControlFile = New MonitorControlFile
            cMCF.FileName = sMonitorControlFile
            subdivision.Monitor = cMCF
            cMCF = Nothing
        End If

    End Function

    ''' <summary>
    ''' Uses the form's log list as the record of what has already been announced. With UpdateReady
    ''' 1 it announces "will update momentarily" when the update time falls strictly between the
    ''' last check-in and that check-in plus the frequency in minutes. With UpdateReady 0 it
    ''' announces success once, after such an announcement. Any other value does nothing.
    ''' </summary>
    Private Sub subDailyUpdateLog(ByVal intUpdateReady As Integer, ByVal strLastCheckInTime As String, ByVal strUpdateTime As String, ByVal intFrequency As Integer, ByVal strID As String)
        On Error Resume Next

        Dim strDateTime As String = ""
        Dim basedateCurrent As DateTime
        Dim basedateStart As DateTime
        Dim strTime As String = ""
        Dim timespan1 As TimeSpan
        Dim bolUpdate As Boolean
        Dim listCtr As Integer
        Dim listCtr2 As Integer
        Dim strText As String

        If intUpdateReady = 1 Then
            basedateStart = DateTime.Parse(strLastCheckInTime)
            basedateCurrent = DateTime.Parse(strUpdateTime)

            timespan1 = basedateCurrent.Subtract(basedateStart)
            bolUpdate = True

            ' For check-in 10:00, update time 10:10 and frequency 15, the span is 10 minutes,
            ' which lies between 0 and 15, so the message is due.
            If timespan1.TotalMinutes > 0 And timespan1.TotalMinutes < intFrequency Then
                If mMainForm.ListViewLog.Items.Count > 0 Then
                    For listCtr = 0 To mMainForm.ListViewLog.Items.Count - 1
                        strTime = mMainForm.ListViewLog.Items(listCtr).SubItems(0).Text
                        strDateTime = mMainForm.ListViewLog.Items(listCtr).SubItems(1).Text
                        ' A matching entry exists when its time column's first eight characters,
                        ' such as "10:15:32", appear in the check-in text and its text is this
                        ' unit's "will update momentarily". Finding one ends the call without a
                        ' duplicate message.
                        If strLastCheckInTime.Contains(strTime.Substring(0, 8)) And strDateTime.StartsWith(strID & " will update momentarily") Then
                            bolUpdate = False
                            Exit Sub
                        End If
                    Next
                Else
                    bolUpdate = True
                End If
                If bolUpdate = True Then
                    Call mMainForm.ShowLogMessage(strID & " will update momentarily")
                    Call SaveLog(strID & " will update momentarily", strDailyUpdateLog)
                End If
            End If
        ElseIf intUpdateReady = 0 Then
            Dim bolFound As Boolean
            bolFound = False
            For listCtr = 0 To mMainForm.ListViewLog.Items.Count - 1
                strTime = mMainForm.ListViewLog.Items(listCtr).SubItems(0).Text
                strDateTime = mMainForm.ListViewLog.Items(listCtr).SubItems(1).Text
                ' Success is announced only when a "will update momentarily" entry exists for this
                ' ID and no "has successfully updated" entry exists for it anywhere in the list.
                If strDateTime.Contains(strID) And strDateTime.StartsWith(strID & " will update momentarily") Then

                    For listCtr2 = 0 To mMainForm.ListViewLog.Items.Count - 1
                        strText = mMainForm.ListViewLog.Items(listCtr2).SubItems(1).Text
                        If strText.Contains(strID & " has successfully updated") Then
                            Exit Sub
                        End If
                    Next
                    bolFound = True
                End If
            Next
            If bolFound = True Then
                Call mMainForm.ShowLogMessage(strID & " has successfully updated")
                Call SaveLog(strID & " has successfully updated", strDailyUpdateLog)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Tracks update announcements through cllUpdates rather than the log list. UpdateReady 1
    ''' announces once and records the ID, UpdateReady 0 announces success and forgets the ID, and
    ''' UpdateReady 2 repeats "currently being updated" for each time the ID is recorded.
    ''' </summary>
    Public Sub subUpdateLog(ByVal intUpdateReady As Integer, ByVal strLastCheckInTime As String, ByVal intFrequency As Integer, ByVal strID As String)
        On Error Resume Next
        Dim strDateTime As String = ""
        Dim strTime As String = ""
        Dim bolUpdate As Boolean
        Dim strPlayer As String
        Dim bolFound As Boolean
        If intUpdateReady = 1 Then
            bolUpdate = True

            ' The duplicate check runs only when the form's player list has items. With an empty
            ' list the message is shown and the ID is added again even if it is already recorded.
            If mMainForm.ListViewPlayer.Items.Count > 0 Then
                For Each strPlayer In cllUpdates
                    If strPlayer = strID Then
                        bolUpdate = False
                        Exit Sub
                    End If
                Next
            Else
                bolUpdate = True
            End If
            If bolUpdate = True Then
                Call mMainForm.ShowPlayerLogMessage(strID & " has an update ready")
                Call SaveLog(strID & " has an update ready", strPlayerLog)
                cllUpdates.Add(strID)
            End If
        ElseIf intUpdateReady = 0 Then
            bolFound = False
            For Each strPlayer In cllUpdates
                If strPlayer = strID Then
                    bolFound = True
                    Exit For
                End If
            Next
            If bolFound = True Then
                Call mMainForm.ShowPlayerLogMessage(strID & " has successfully updated")
                Call SaveLog(strID & " has successfully updated", strPlayerLog)
                ' Remove takes out only the first occurrence of the ID.
                cllUpdates.Remove(strID)
            End If

        ElseIf intUpdateReady = 2 Then
            For Each strPlayer In cllUpdates
                If strPlayer = strID Then
                    Call mMainForm.ShowPlayerLogMessage(strID & " is currently being updated")
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Sets EASSettings.Available on the live subdivision to the given text. It returns True only
    ''' when the subdivision has settings of type SubdivisionEASSettings, and False otherwise.
    ''' Nothing is saved to file here.
    ''' </summary>
    Public Function SetMachineInfo(ByVal subdivision As NetworkSubdivision, ByVal EASAvailable As String) As Boolean
        On Error Resume Next
        Dim m_oMachineInfo As New MachineInformation

        ' Get the machine information
        If subdivision IsNot Nothing Then
            m_oMachineInfo.unitName = Trim(subdivision.Name)
            m_oMachineInfo.unitID = Trim(subdivision.MachineID)

            ' Machine EAS Settings
            If subdivision.EASSettings IsNot Nothing Then
                If subdivision.EASSettings IsNot Nothing Then
                    If TypeOf subdivision.EASSettings Is SubdivisionEASSettings Then
                        Dim easSettings As SubdivisionEASSettings = subdivision.EASSettings
                        easSettings.Available = EASAvailable
                        SetMachineInfo = True
                    End If
                End If
            End If
        End If
    End Function

#End Region

#Region "Get Networkstructure info"

    ''' <summary>
    ''' Matches on MachineID or Name, trimmed and ignoring case. Returns Nothing when no subdivision
    ''' matches.
    ''' </summary>
    Public Function GetSubdivisionByID(ByVal CheckID As String) As NetworkSubdivision
        Dim subdivision As NetworkSubdivision = Nothing
        GetNodeInfoByID(CheckID, subdivision)
        Return subdivision
    End Function

    ''' <summary>
    ''' The lookup carries GetMachineInfo's side effects on the matched subdivision. When nothing
    ''' matches, the result is a blank MachineInformation.
    ''' </summary>
    Public Function GetMachineInfoByID(ByVal CheckID As String) As MachineInformation
        Dim subdivision As NetworkSubdivision = Nothing
        GetNodeInfoByID(CheckID, subdivision)
        Return GetMachineInfo(subdivision)
    End Function

    ''' <summary>
    ''' rNodeInfo is left as the caller set it when nothing matches, which is Nothing in the callers
    ''' in this class.
    ''' </summary>
    Public Sub GetNodeInfoByID(ByVal checkID As String, ByRef rNodeInfo As NetworkSubdivision)
        Dim subdivision As NetworkSubdivision
        If mNetworkStructure IsNot Nothing Then
            If mNetworkStructure.RootDivision IsNot Nothing Then
                subdivision = mNetworkStructure.RootDivision
                SearchIDRecursive(subdivision, checkID, rNodeInfo)
            End If
        End If

    End Sub
    ''' <summary>
    ''' A matching subdivision is taken without looking at its own children, but the search goes on
    ''' through later siblings. The last match in traversal order wins: with children A (MachineID
    ''' "X") and B (Name "x"), searching "X" returns B.
    ''' </summary>
    Private Sub SearchIDRecursive(ByVal aNode As NetworkSubdivision, ByVal checkID As String, ByRef rNodeInfo As NetworkSubdivision)
        If UCase(Trim(aNode.MachineID)) = UCase(Trim(checkID)) Or UCase(Trim(aNode.Name)) = UCase(Trim(checkID)) Then
            rNodeInfo = aNode
            Exit Sub
        End If
        For Each node In aNode.Subdivisions
            If Not node Is Nothing Then
                SearchIDRecursive(node, checkID, rNodeInfo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects every subdivision whose MachineID matches, trimmed and ignoring case. Unlike
    ''' GetNodeInfoByID it ignores Name and also looks inside subdivisions that matched.
    ''' </summary>
    Public Sub GetNodeListByID(ByVal checkID As String, ByRef rNodeList As List(Of NetworkSubdivision))
        Dim subdivision As NetworkSubdivision
        If mNetworkStructure IsNot Nothing Then
            If mNetworkStructure.RootDivision IsNot Nothing Then
                subdivision = mNetworkStructure.RootDivision
                AddNodeListRecursive(subdivision, checkID, rNodeList)

            End If
        End If
    End Sub

    Private Sub AddNodeListRecursive(ByVal aNode As NetworkSubdivision, ByVal checkID As String, ByRef rNodeList As List(Of NetworkSubdivision))
        If UCase(Trim(aNode.MachineID)) = UCase(Trim(checkID)) Then
            rNodeList.Add(aNode)
        End If
        For Each node In aNode.Subdivisions
            AddNodeListRecursive(node, checkID, rNodeList)
        Next
    End Sub

    'Schedule info
    Public Function GetMachineSchedule(ByVal CheckID As String) As String
        ' Resolves the schedule through the full GetMachineInfo, so group, own-file and division
        ' fallbacks all apply.
        Return GetMachineInfoByID(CheckID).unitSchedule
    End Function
    ''' <summary>
    ''' Gives one entry per subdivision with exactly this MachineID. The list is empty when none
    ''' exists.
    ''' </summary>
    Public Function GetMachineScheduleList(ByVal CheckID As String) As List(Of String)
        On Error Resume Next
        GetMachineScheduleList = New List(Of String)
        Dim m_oNodelist As List(Of NetworkSubdivision)
        m_oNodelist = New List(Of NetworkSubdivision)
        Dim Node As NetworkSubdivision
        Call SaveLog("Call GetNodeListByID")
        Call GetNodeListByID(CheckID, m_oNodelist)
        If m_oNodelist IsNot Nothing Then

            For Each Node In m_oNodelist
                Dim m_oMachineInfo As MachineInformation
                m_oMachineInfo = GetMachineInfo(Node)
                GetMachineScheduleList.Add(m_oMachineInfo.unitSchedule)
                Call SaveLog(CheckID & " schedule: " & m_oMachineInfo.unitSchedule)

            Next
        End If
    End Function

    'Server info
    Public Function GetServerIP(ByVal CheckID As String) As String
        Try
            Dim strHostName As String = System.Net.Dns.GetHostName()
            Dim IpEntry As IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
            If IpEntry.AddressList.Length > 0 Then
                mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(0).ToString
                For i As Integer = 0 To IpEntry.AddressList.Length - 1
                    If IpEntry.AddressList(i).AddressFamily.ToString = "InterNetwork" Then
                        mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(i).ToString
                        Exit For
                    Else
                        'If it is not internetwork then add the last address of addresslist
                        mNetworkStructure.RootDivision.Server.Address = IpEntry.AddressList(IpEntry.AddressList.Length - 1).ToString
                    End If
                Next
                Return mNetworkStructure.RootDivision.Server.Address
            End If
        Catch ex As Exception
            Call SaveLog("Error occurred in GetServerIP " & ex.Message)
            Return Nothing
        End Try

        ' This parent-based lookup is reached only when the host entry has no addresses. It then
        ' takes the parent's address and, when that is empty and the parent ID still has a dot,
        ' asks about the parent in turn.
        Dim subdivisionParentName, strServerIP As String
        Dim parentInfo As MachineInformation
        subdivisionParentName = GetBeforeTokenStr(CheckID, ".")
        parentInfo = GetMachineInfoByID(subdivisionParentName)
        strServerIP = parentInfo.unitAddress
        Call SaveLog("serverIP of " & CheckID & ": " & strServerIP)
        If strServerIP = "" And InStr(subdivisionParentName, ".") > 0 Then
            strServerIP = GetServerIP(subdivisionParentName)
        End If
        Return strServerIP

    End Function

    'Get the node info
    Public Function subGetEnabledStatus(ByVal subdivision As NetworkSubdivision) As Boolean
        ' The INI file is read straight into the passed subdivision, so its address, schedule,
        ' monitor and other fields change along with Enabled.
        subdivision = subGetPlayerInfoFromID(subdivision)
        Return subdivision.Enabled
    End Function

    ''' <summary>
    ''' Asks another unit for its structure through PlayerRequestActions. A reply that is handled
    ''' replaces the local one.
    ''' </summary>
    Private Function AskForNewNetworkStructure(ByVal requestIP As String) As Boolean
        Dim newstructure As Message = New GetNetworkStructureMessage
        If PlayerRequestActions(newstructure, requestIP) Then
            Return True
        End If
        Return False
    End Function

    'Create the EIZplayer INI files
    Public Sub UpdateEIZPlayerInfo()
        ' Create all .INI files in the current folder
        If mNetworkStructure IsNot Nothing Then
            ' Writes an INI file for every subdivision in the structure that is not a server.
            If mNetworkStructure.RootDivision IsNot Nothing Then
                CreateFileRecursive(mNetworkStructure.RootDivision)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Visits parents before children. Divisions without players also get an INI file, because only
    ''' a Server object excludes a subdivision.
    ''' </summary>
    Private Sub CreateFileRecursive(ByVal aNode As NetworkSubdivision)
        If aNode.Server Is Nothing Then
            Call createPlayerINI(aNode.MachineID)
        End If
        For Each sub1 In aNode.Subdivisions
            If sub1 IsNot Nothing Then
                CreateFileRecursive(sub1)
            End If
        Next
    End Sub

    Public Sub createPlayerINI(ByVal CheckID As String)
        Call subCreatePlayerINI(CheckID)
    End Sub

    'Player INI 
    Public Sub subCreatePlayerINI(ByVal CheckID As String)

        ' An empty ID writes nothing.
        If CheckID = "" Then Exit Sub
        Dim objCheckMInfo As MachineInformation
        ' The lookup runs GetMachineInfo, so the unit's schedule and monitor are resolved, and its
        ' existing INI is read in before being rewritten.
        objCheckMInfo = GetMachineInfoByID(CheckID)

        If objCheckMInfo.UpdateReady = 2 Then
            subGetPlayerInfo(objCheckMInfo)
        End If


        Dim strPlayerINI As String
        ' This is for the server exe
        If objCheckMInfo.Type = MachineInformation.MachineType.Server Then
            ' A server's INI sits directly in FolderEIZPlayer. Every other unit gets a subfolder
            ' named after it, created when missing, with the file named after its full ID.
            strPlayerINI = FolderEIZPlayer & "\" & CheckID & ".INI"
            objCheckMInfo.Enabled = True
        Else
            If Not Directory.Exists(FolderEIZPlayer & "\" & objCheckMInfo.Name) Then
                CreateFolder(FolderEIZPlayer & "\" & objCheckMInfo.Name)
            End If
            strPlayerINI = FolderEIZPlayer & "\" & objCheckMInfo.Name & "\" & CheckID & ".INI"
        End If

        ' A brand-new file always starts enabled. An existing file keeps the enabled flag read
        ' back from it.
        If Not (File.Exists(strPlayerINI)) Then
            objCheckMInfo.unitEnabled = True
        End If

        Try
            Dim PlayerINI As New IniFile(strPlayerINI)
            PlayerINI.IniWriteValue("Setting", "Enable", objCheckMInfo.unitEnabled.ToString)
            PlayerINI.IniWriteValue("Setting", "Name", CheckID)
            PlayerINI.IniWriteValue("Setting", "Type", objCheckMInfo.unitType.ToString)
            PlayerINI.IniWriteValue("Setting", "Address", objCheckMInfo.IPAddress)
            PlayerINI.IniWriteValue("Setting", "Schedule", objCheckMInfo.unitSchedule)

            If objCheckMInfo.unitUpdateTime IsNot Nothing Then
                PlayerINI.IniWriteValue("Setting", "UpdateTime", objCheckMInfo.unitUpdateTime)
            Else
                PlayerINI.IniWriteValue("Setting", "UpdateTime", "")
            End If

            ' When the root has no stored address, the value is taken from this host's DNS entry
            ' through GetServerIP.
            If mNetworkStructure.RootDivision.Address = "" Then
                PlayerINI.IniWriteValue("Setting", "ServerIP", GetServerIP(CheckID))
            Else
                PlayerINI.IniWriteValue("Setting", "ServerIP", mNetworkStructure.RootDivision.Address)
            End If

            If intUpdate = 1 Then
                PlayerINI.IniWriteValue("Setting", "UpdateReady", intUpdate.ToString)
            Else
                PlayerINI.IniWriteValue("Setting", "UpdateReady", objCheckMInfo.unitUpdateReady.ToString)
            End If

            PlayerINI.IniWriteValue("Setting", "LastCheckInTime", objCheckMInfo.unitLastCheckInTime)
            PlayerINI.IniWriteValue("Setting", "UploadFrequency", objCheckMInfo.unitUploadFrequency)
            ' Servers get ResponseOverdueTime, and all other units get the current playlist from
            ' the playlists file.
            If objCheckMInfo.unitType = MachineInformation.MachineType.Server Then
                PlayerINI.IniWriteValue("Setting", "ResponseOverdueTime", objCheckMInfo.unitResponseOverdueTime)
            Else
                Dim strPlaylist As String
                strPlaylist = subGetCurrentPlaylist(objCheckMInfo.Name)
                PlayerINI.IniWriteValue("Setting", "CurrentPlaylist", strPlaylist)
            End If


        Catch ex As Exception
            'Left empty, so user can fill in the missing ie. ip, schedule...
            Call SaveLog(ex.Message & " in subCreatePlayerINI")
        End Try

    End Sub

    'Server INI
    Public Sub subCreateServerINI(ByVal CheckID As String)
        ' Writes a server INI in FolderEIZPlayer that is always enabled. Its Schedule is the
        ' comma-joined list of schedules of every subdivision with this ID. Errors are logged and
        ' leave any partly written file as it is.
        Try
            Dim strPlayerINI As String = FolderEIZPlayer & "\" & CheckID & ".INI"
            If CheckID = "" Then Exit Sub
            Call SaveLog(CheckID & ": createServerINI")
            Dim sMinfo As MachineInformation = GetMachineInfoByID(CheckID)
            Dim PlayerINI As New IniFile(strPlayerINI)
            PlayerINI.IniWriteValue("Setting", "Enable", "True")
            PlayerINI.IniWriteValue("Setting", "Name", CheckID)
            PlayerINI.IniWriteValue("Setting", "Type", MachineInformation.MachineType.Server.ToString)
            PlayerINI.IniWriteValue("Setting", "Address", sMinfo.IPAddress)
            PlayerINI.IniWriteValue("Setting", "Schedule", GetScheduleListStr(CheckID))
            PlayerINI.IniWriteValue("Setting", "ServerIP", mNetworkStructure.RootDivision.Address)
            PlayerINI.IniWriteValue("Setting", "ResponseOverdueTime", sMinfo.ResponseOverdueTime)
        Catch ex As Exception
            'Left empty, so user can fill in the missing ie. ip, schedule...
            Call SaveLog(ex.Message & " in subCreateServerINI")
        End Try
    End Sub

    ''' <summary>
    ''' Like subCreatePlayerINI, but writes from a MachineInformation the caller already holds, and
    ''' also writes Monitor and COMPort. A new file is not forced to enabled here; only servers are.
    ''' </summary>
    Public Sub subChangePlayerINI(ByVal objCheckMInfo As MachineInformation)
        Dim strPlayerINI As String = ""
        Dim CheckID As String
        CheckID = objCheckMInfo.ID
        If CheckID = "" Then Exit Sub

        ' This is for the server exe
        If objCheckMInfo.Type = MachineInformation.MachineType.Server Then
            strPlayerINI = FolderEIZPlayer & "\" & CheckID & ".INI"
            objCheckMInfo.unitEnabled = True
        Else
            If Not Directory.Exists(FolderEIZPlayer & "\" & objCheckMInfo.Name) Then
                CreateFolder(FolderEIZPlayer & "\" & objCheckMInfo.Name)
            End If
            strPlayerINI = FolderEIZPlayer & "\" & objCheckMInfo.Name & "\" & CheckID & ".INI"
        End If

        ' An address of "0" is stored as "DHCP", and the caller's object is changed too.
        If objCheckMInfo.IPAddress = "0" Then
            objCheckMInfo.IPAddress = "DHCP"
        End If

        Try
            Dim PlayerINI As New IniFile(strPlayerINI)
            PlayerINI.IniWriteValue("Setting", "Enable", objCheckMInfo.unitEnabled.ToString)
            PlayerINI.IniWriteValue("Setting", "Name", CheckID)
            PlayerINI.IniWriteValue("Setting", "Type", objCheckMInfo.unitType)
            PlayerINI.IniWriteValue("Setting", "Address", objCheckMInfo.IPAddress)
            PlayerINI.IniWriteValue("Setting", "Schedule", objCheckMInfo.unitSchedule)

            If objCheckMInfo.unitUpdateTime IsNot Nothing Then
                PlayerINI.IniWriteValue("Setting", "UpdateTime", objCheckMInfo.unitUpdateTime)
            Else
                PlayerINI.IniWriteValue("Setting", "UpdateTime", "")
            End If

            If mNetworkStructure.RootDivision.Address = "" Then
                PlayerINI.IniWriteValue("Setting", "ServerIP", GetServerIP(CheckID))
            Else
                PlayerINI.IniWriteValue("Setting", "ServerIP", mNetworkStructure.RootDivision.Address)
            End If

            If intUpdate = 1 Then
                PlayerINI.IniWriteValue("Setting", "UpdateReady", intUpdate.ToString)
            Else
                PlayerINI.IniWriteValue("Setting", "UpdateReady", objCheckMInfo.unitUpdateReady.ToString)
            End If

            PlayerINI.IniWriteValue("Setting", "LastCheckInTime", objCheckMInfo.unitLastCheckInTime)
            PlayerINI.IniWriteValue("Setting", "UploadFrequency", objCheckMInfo.unitUploadFrequency)
            If objCheckMInfo.unitType = MachineInformation.MachineType.Server Then
                PlayerINI.IniWriteValue("Setting", "ResponseOverdueTime", objCheckMInfo.unitResponseOverdueTime)
            Else
                Dim strPlaylist As String
                strPlaylist = subGetCurrentPlaylist(objCheckMInfo.Name)
                PlayerINI.IniWriteValue("Setting", "CurrentPlaylist", strPlaylist)
            End If

            PlayerINI.IniWriteValue("Setting", "Monitor", objCheckMInfo.unitMonitor)
            PlayerINI.IniWriteValue("Setting", "COMPort", objCheckMInfo.unitCOMPort.ToString())

        Catch ex As Exception
            'Left empty, so user can fill in the missing ie. ip, schedule...
            Call SaveLog(ex.Message & " in subChangePlayerINI")
        End Try

    End Sub
    ''' <summary>
    ''' Re-reads one leaf unit's INI file and, when blnEmail is set and the unit is enabled and
    ''' overdue, sends an alert email. Overdue means the current time is past last check-in plus
    ''' upload frequency plus the overdue minutes. Nodes without a Tag, and divisions with children,
    ''' are ignored. No record of sent alerts is kept, so each call while a unit stays overdue sends
    ''' again.
    ''' </summary>
    Public Sub subReadPlayerINI(ByVal tnode As TreeNode, ByVal blnEmail As Boolean)

        Dim strVariable As String = String.Empty
        Dim strValue As String = String.Empty
        Dim id As String = String.Empty
        Dim iFilename As String = String.Empty
        Dim blnFileUpdated As Boolean = False
        Dim objMachineInfo, objCheckMInfo As MachineInformation
        Dim objNetwork As NetworkStructure
        Dim m_intSubdivisionCount As Integer
        Dim intDiff As Integer

        objNetwork = GetNetworkStructure()

        If tnode.Tag Is Nothing Then Exit Sub

        Dim m_oSubdivision As NetworkSubdivision
        m_oSubdivision = TryCast(tnode.Tag, NetworkSubdivision)

        If m_oSubdivision.Subdivisions.Count > 0 Then Exit Sub

        If objNetwork.RootDivision.Name <> m_oSubdivision.Name Then
        End If

        m_intSubdivisionCount = 0

        If objNetwork.RootDivision.ResponseOverdueTime <> "" Then
            ' The root's text is converted to a whole number of minutes, and 20 is used when it is
            ' empty.
            intDiff = objNetwork.RootDivision.ResponseOverdueTime
        Else
            intDiff = 20
        End If

        ' GetMachineInfo already reads the INI once and resolves schedule and monitor, and the
        ' loop below reads it again.
        objCheckMInfo = GetMachineInfo(m_oSubdivision)
        id = objCheckMInfo.ID

        objMachineInfo = objCheckMInfo
        'get the latest status of the devices
        If objMachineInfo.unitType = MachineInformation.MachineType.Player Then
            objMachineInfo = subGetPlayerInfo(objMachineInfo)
            If objMachineInfo.Type = MachineInformation.MachineType.Player Or objMachineInfo.Type = MachineInformation.MachineType.Division Then
                ' Players and divisions keep their INI in a subfolder named after the unit, while
                ' servers keep it directly in FolderEIZPlayer.
                iFilename = FolderEIZPlayer & "\" & objMachineInfo.Name & "\" & id & ".INI"
            Else
                iFilename = FolderEIZPlayer & "\" & id & ".INI"
            End If
            If File.Exists(iFilename) Then
                Dim sdr As New StreamReader(iFilename)
                Try
                    Dim line As String = sdr.ReadLine()
                    'Loop until EOF
                    While Not line Is Nothing
                        If InStr(line, "=") > 0 Then
                            strVariable = Mid(line, 1, InStr(line, "=") - 1)
                            strValue = Mid(line, InStr(line, "=") + 1)
                            Select Case strVariable
                                Case "Address"
                                    If objMachineInfo.unitAddress = strValue Then
                                    Else
                                        objMachineInfo.unitAddress = strValue
                                        blnFileUpdated = True
                                    End If
                                Case "Schedule"
                                    Dim schedule As SubdivisionScheduleFile = New SubdivisionScheduleFile
                                    schedule.FileName = strValue
                                    objMachineInfo.unitSchedule = strValue
                                    schedule = Nothing
                                Case "Monitor"
                                    Dim monitorFile As MonitorControlFile = New MonitorControlFile
                                    monitorFile.FileName = strValue
                                    objMachineInfo.unitMonitor = strValue
                                    monitorFile = Nothing
                                Case "LastCheckInTime"
                                    If objMachineInfo.unitLastCheckInTime = strValue Then
                                    Else
                                        objMachineInfo.unitLastCheckInTime = strValue
                                    End If
                                Case "UploadFrequency"
                                    ' Upload frequency from the file is used only when none is set
                                    ' yet.
                                    If objMachineInfo.unitUploadFrequency = "" Then
                                        objMachineInfo.unitUploadFrequency = strValue
                                    End If
                                Case "UpdateReady"
                                    objMachineInfo.unitUpdateReady = strValue
                                Case "UpdateTime"
                                    objMachineInfo.unitUpdateTime = strValue
                                Case "Enable"
                                    objMachineInfo.unitEnabled = strValue
                                ' Enum.Parse ignores case here. A name that isn't a COMPortType
                                ' throws, the catch logs it, and the rest of the file is not read.
                                Case "COMPort"
                                    'Whatever you read on the machinename.INI
                                    'change to on the network structure
                                    objMachineInfo.COMPort = [Enum].Parse(GetType(NetworkSubdivision.COMPortType), strValue, True)
                            End Select
                        End If
                        line = sdr.ReadLine()
                    End While
                Catch ex As Exception
                    Call SaveLog("An error occurred in subReadPlayerINI: " & ex.Message)
                Finally
                    If Not sdr Is Nothing Then
                        sdr.Dispose()
                    End If
                End Try
            End If

            'if the last checkintime is not empty and no longer up to date, alert the email recipients
            If objMachineInfo.LastCheckInTime <> "" Then
                ' All of check-in time, upload frequency, blnEmail and the enabled flag are
                ' required before the overdue test is made.
                If objMachineInfo.UploadFrequency <> "" Then
                    If blnEmail = True Then
                        If objMachineInfo.Enabled = True Then
                            Dim currentDate As DateTime = Now
                            Dim lastCheckIn As DateTime
                            lastCheckIn = objMachineInfo.unitLastCheckInTime
                            ' With check-in 10:00, frequency 15 and overdue 20, the limit is
                            ' 10:35, and any call after that sends mail.
                            lastCheckIn = lastCheckIn.AddMinutes(CDbl(objMachineInfo.unitUploadFrequency) + intDiff)

                            ' end of time and check Alert
                            If currentDate > lastCheckIn Then
                                'Send Alert to users here
                                Try
                                    ' Without a sender, recipients or SMTP server on the form, the
                                    ' check ends quietly and no mail is sent.
                                    If mMainForm.txtFrom.Text.Length = 0 Then
                                        Exit Try
                                    End If
                                    If mMainForm.txtTo.Text.Length = 0 Then
                                        Exit Try
                                    End If
                                    If mMainForm.txtServer.Text.Length = 0 Then
                                        Exit Try
                                    End If

                                    Dim mailMsg As New MailMessage()
                                    mailMsg.From = New MailAddress(mMainForm.txtFrom.Text)
                                    Dim strTo As String

                                    If mMainForm.txtTo.Text = "" Then
                                    Else
                                        'split the string on ";" and add to multiple addresses
                                        strTo = mMainForm.txtTo.Text

                                        If strTo = "" Then
                                        Else
                                            Dim MAddresses() As String
                                            ' Each ";"-separated part becomes a recipient. An
                                            ' empty part, as after a trailing ";", is rejected by
                                            ' To.Add, and the exception is logged with no mail
                                            ' sent.
                                            MAddresses = Split(strTo, ";")
                                            Dim i As Integer
                                            For i = 0 To MAddresses.Length - 1
                                                mailMsg.To.Add(MAddresses(i).ToString)
                                            Next
                                        End If
                                    End If
                                    If mMainForm.txtSubject.Text = "" Then
                                        mailMsg.Subject = "Player Response Overdue"
                                    Else
                                        mailMsg.Subject = mMainForm.txtSubject.Text
                                    End If
                                    If mMainForm.txtMessage.Text = "" Then
                                        ' The default body states the overdue minutes, not the
                                        ' total time since check-in.
                                        mailMsg.Body = "Player " & id & " has not checked in for over " & intDiff.ToString & " minutes beyond the expected time."
                                    Else
                                        mailMsg.Body = mMainForm.txtMessage.Text
                                    End If

                                    ' Init SmtpClient and send
                                    Dim mailClient As New SmtpClient(mMainForm.txtServer.Text)
                                    ' Without authentication the client keeps its defaults,
                                    ' including port 25. With it, SSL, user name, password and
                                    ' port come from blnSSL, strUsername, strPassword and intPort.
                                    If mMainForm.chkAuthentication.Checked = True Then
                                        mailClient.UseDefaultCredentials = False
                                        mailClient.EnableSsl = blnSSL
                                        mailClient.Credentials = New Net.NetworkCredential(strUsername, strPassword)
                                        mailClient.Port = intPort
                                    End If

                                    mailClient.Send(mailMsg)

                                Catch ex As Exception
                                    Call SaveLog("An error occurred sending email via smtp: " & ex.Message)
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'If file is updated then update
        If blnFileUpdated Then
            ' The structure file is saved when the INI address differed from the unit's address.
            SaveNetworkStructureFile(FilePathNetworkStructure)
            Application.DoEvents()
        End If
    End Sub

    'Adds player ini from treenode checks for dat if it is the rootdivision
    Public Function subAddPlayerINI(ByVal tnode As TreeNode, ByVal blnEmail As Boolean) As MachineInformation

        ' Builds a fresh player MachineInformation for a tree node and merges that unit's INI
        ' values into it. The ID is the node's full path in dotted form, and the name is the Tag's
        ' ToString text. The result is Nothing for a node without a Tag or on any error.
        Try
            Dim blnFileUpdated As Boolean = False
            Dim objCheckMInfo As MachineInformation
            Dim objNetwork As NetworkStructure
            Dim intDiff As Integer

            objNetwork = GetNetworkStructure()


            If tnode.Tag Is Nothing Then Return Nothing

            Dim m_oSubdivision As NetworkSubdivision
            m_oSubdivision = TryCast(tnode.Tag, NetworkSubdivision)
            If Not m_oSubdivision Is Nothing Then
                ' Any node other than the root is replaced by the root division here, so the
                ' overdue minutes below always come from the root unless the root itself was
                ' passed.
                If objNetwork.RootDivision.Name <> m_oSubdivision.Name Then
                    m_oSubdivision = objNetwork.RootDivision

                End If
            Else
                m_oSubdivision = objNetwork.RootDivision
            End If

            If m_oSubdivision.ResponseOverdueTime <> "" Then
                intDiff = m_oSubdivision.ResponseOverdueTime
            Else
                intDiff = 20
            End If

            objCheckMInfo = New MachineInformation
            objCheckMInfo.Name = tnode.Tag.ToString
            objCheckMInfo.unitType = MachineInformation.MachineType.Player
            ' "Main Server\North\P1" becomes "Main Server.North.P1".
            Dim id As String = tnode.FullPath.Replace("\", ".")
            objCheckMInfo.ID = id
            Call SaveLog(id & ": subAddPlayerINI")
            'If it is a player get as normal
            If objCheckMInfo.unitType = MachineInformation.MachineType.Player Then
                objCheckMInfo = subGetPlayerInfo(objCheckMInfo)
            End If

            Return objCheckMInfo

        Catch ex As Exception
            Call SaveLog("An error occurred in subAddPlayerINI" & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads a unit's INI file into the passed MachineInformation and returns it. It is returned
    ''' unchanged when the file doesn't exist, and Nothing is returned when reading fails part-way.
    ''' Unknown keys are ignored, and a missing key leaves the field as it was.
    ''' </summary>
    Public Function subGetPlayerInfo(ByVal CheckMInfo As MachineInformation) As MachineInformation
        Dim strVariable As String
        Dim strValue As String
        Dim id As String = CheckMInfo.ID
        Dim iFilename As String
        ' Players and divisions keep their INI in a subfolder named after the unit, while servers
        ' keep it directly in FolderEIZPlayer.
        If CheckMInfo.Type = MachineInformation.MachineType.Player Or CheckMInfo.Type = MachineInformation.MachineType.Division Then
            iFilename = FolderEIZPlayer & "\" & CheckMInfo.Name & "\" & id & ".INI"
        Else
            iFilename = FolderEIZPlayer & "\" & id & ".INI"
        End If
        If File.Exists(iFilename) Then
            Dim sdr As New StreamReader(iFilename)
            Try
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Address"
                                If strValue = CheckMInfo.unitAddress Then
                                Else
                                    CheckMInfo.unitAddress = strValue
                                End If
                            Case "Schedule"
                                If strValue = CheckMInfo.unitSchedule Then
                                Else
                                    CheckMInfo.unitSchedule = strValue
                                End If
                            Case "Monitor"
                                If strValue = CheckMInfo.unitMonitor Then
                                Else
                                    CheckMInfo.unitMonitor = strValue
                                End If
                            Case "LastCheckInTime"
                                CheckMInfo.unitLastCheckInTime = strValue
                            Case "UploadFrequency"
                                CheckMInfo.unitUploadFrequency = strValue
                            Case "UpdateReady"
                                CheckMInfo.unitUpdateReady = strValue
                            Case "UpdateTime"
                                If strValue = CheckMInfo.unitUpdateTime Then
                                Else
                                    CheckMInfo.unitUpdateTime = strValue
                                End If
                            Case "Enable"
                                CheckMInfo.unitEnabled = strValue
                            ' Enum.Parse ignores case here. A name that isn't a COMPortType
                            ' throws, and the catch returns Nothing.
                            Case "COMPort"
                                'Whatever you read on the machinename.INI
                                'change to on the network structure
                                CheckMInfo.COMPort = [Enum].Parse(GetType(NetworkSubdivision.COMPortType), strValue, True)
                        End Select
                    End If
                    line = sdr.ReadLine()
                End While
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetPlayerINI" & ex.Message)
                Return Nothing
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        End If
        Return CheckMInfo
    End Function

    ''' <summary>
    ''' Reads the same INI keys as the one-argument overload, but assigns through Schedule, Monitor,
    ''' UploadFrequency, UpdateReady, UpdateTime and Enabled rather than the unit-prefixed members.
    ''' It saves the structure file when the file's address differed from the one held.
    ''' </summary>
    Public Function subGetPlayerInfo(ByVal CheckMInfo As MachineInformation, ByVal blnCheckInTimeOnly As Boolean) As MachineInformation
        Dim strVariable As String
        Dim strValue As String
        Dim blnFileUpdated As Boolean = False
        Dim id As String = CheckMInfo.ID
        Dim iFilename As String
        If CheckMInfo.Type = MachineInformation.MachineType.Player Or CheckMInfo.Type = MachineInformation.MachineType.Division Then
            iFilename = FolderEIZPlayer & "\" & CheckMInfo.Name & "\" & id & ".INI"
        Else
            iFilename = FolderEIZPlayer & "\" & id & ".INI"
        End If
        If File.Exists(iFilename) Then
            Dim sdr As New StreamReader(iFilename)
            Try
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Address"
                                If strValue = CheckMInfo.unitAddress Then
                                Else
                                    CheckMInfo.unitAddress = strValue
                                    blnFileUpdated = True
                                End If
                            Case "Schedule"
                                Dim schedule As SubdivisionScheduleFile = New SubdivisionScheduleFile
                                schedule.FileName = strValue
                                CheckMInfo.Schedule = schedule.FileName
                                schedule = Nothing
                            Case "Monitor"
                                Dim monitorFile As MonitorControlFile = New MonitorControlFile
                                monitorFile.FileName = strValue
                                CheckMInfo.Monitor = monitorFile.FileName
                                monitorFile = Nothing
                            Case "LastCheckInTime"

                                CheckMInfo.unitLastCheckInTime = strValue
                            Case "UploadFrequency"
                                CheckMInfo.UploadFrequency = strValue
                            Case "UpdateReady"
                                CheckMInfo.UpdateReady = strValue
                            Case "UpdateTime"
                                CheckMInfo.UpdateTime = strValue
                            Case "Enable"
                                CheckMInfo.Enabled = strValue
                            Case "COMPort"
                                'Whatever you read on the machinename.INI
                                'change to on the network structure
                                CheckMInfo.COMPort = [Enum].Parse(GetType(NetworkSubdivision.COMPortType), strValue, True)
                        End Select
                    End If
                    line = sdr.ReadLine()
                End While
                ' The reader is closed before the save, and Dispose in Finally is then harmless.
                sdr.Close()
                If blnFileUpdated = True Then
                    SaveNetworkStructureFile(FilePathNetworkStructure)
                    Application.DoEvents()
                End If
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetPlayerINI" & ex.Message)
                Return Nothing
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        End If
        Return CheckMInfo

    End Function

    ''' <summary>
    ''' Reads the unit's INI straight into the subdivision, replacing its Schedule and Monitor
    ''' objects with new ones that hold the file's names. The folder comes from Name and the file
    ''' name from MachineID. Name "P1" with ID "Main Server.North.P1" gives
    ''' "&lt;FolderEIZPlayer&gt;\P1\Main Server.North.P1.INI".
    ''' </summary>
    Public Function subGetPlayerInfoFromID(ByVal subdivision As NetworkSubdivision) As NetworkSubdivision
        Dim iFilename As String = FolderEIZPlayer & "\" & subdivision.Name & "\" & subdivision.MachineID & ".INI"
        Dim screenimage As String = FolderEIZPlayer & "\" & subdivision.Name & "\" & subdivision.Name & ".jpg"
        Dim dateTimeFile As DateTime = File.GetLastWriteTime(screenimage)
        Dim strLastModifiedTime As String = FormatDateTime(dateTimeFile, DateFormat.LongTime).ToString & " " & FormatDateTime(dateTimeFile, DateFormat.ShortDate).ToString

        Dim strVariable As String
        Dim strValue As String
        If File.Exists(iFilename) Then
            Dim sdr As New StreamReader(iFilename)
            Try
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        ' Splits at the first "=", so later "=" signs stay in the value.
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Address"
                                subdivision.Address = strValue
                            Case "Schedule"
                                Dim schedule As SubdivisionScheduleFile = New SubdivisionScheduleFile
                                schedule.FileName = strValue

                                subdivision.Schedule = schedule
                                schedule = Nothing
                            Case "Monitor"
                                Dim monitorFile As MonitorControlFile = New MonitorControlFile
                                monitorFile.FileName = strValue
                                subdivision.Monitor = monitorFile
                                monitorFile = Nothing
                            Case "LastCheckInTime"
                                subdivision.LastCheckInTime = strValue
                            Case "UploadFrequency"
                                subdivision.UploadFrequency = strValue
                            Case "UpdateReady"
                                subdivision.UpdateReady = strValue
                            Case "UpdateTime"
                                subdivision.UpdateTime = strValue
                            Case "Enable"
                                subdivision.Enabled = strValue
                            Case "COMPort"
                                'Whatever you read on the machinename.INI
                                'change to on the network structure
                                subdivision.COMPort = [Enum].Parse(GetType(NetworkSubdivision.COMPortType), strValue, True)
                        End Select
                    End If
                    line = sdr.ReadLine()
                End While
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetPlayerInfoFromID" & ex.Message)
                ' On error the subdivision is still returned, with every value read before the
                ' failure already applied.
                Return subdivision
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        End If
        Return subdivision
    End Function

    ''' <summary>
    ''' Fills only missing server fields from the server's INI in FolderEIZPlayer. Name, server
    ''' address, schedule and overdue time are taken only when empty or absent. When the file
    ''' doesn't exist it is created with subCreateServerINI and read again. A read error returns
    ''' Nothing.
    ''' </summary>
    Public Function subGetServerInfo(ByVal CheckSInfo As NetworkSubdivision) As NetworkSubdivision
        Dim id As String = CheckSInfo.MachineID

        ' A server without a MachineID gets an INI named after its Name first, and that Name is
        ' then used as the file's ID.
        If id.Length = 0 Then
            'get serverINI
            Call subCreateServerINI(CheckSInfo.Name)
        End If
        If id.Length = 0 Then
            id = CheckSInfo.Name
        End If
        Dim iFilename As String = FolderEIZPlayer & "\" & id & ".INI"
        If File.Exists(iFilename) Then
            Dim sdr As New StreamReader(iFilename)
            Try
                Dim strVariable As String
                Dim strValue As String
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Name"
                                If CheckSInfo.Name = "" Then
                                    CheckSInfo.Name = strValue
                                    CheckSInfo.MachineID = strValue
                                End If
                            Case "Address"
                                ' A subdivision without a Server object throws here, and the catch
                                ' returns Nothing.
                                If CheckSInfo.Server.Address = "" Then
                                    'Get whatever the player has written in
                                    CheckSInfo.Server.Address = strValue
                                End If
                                ' The division's own address is always set to the server's
                                ' address, whether or not the file changed it.
                                CheckSInfo.Address = CheckSInfo.Server.Address
                            Case "Schedule"
                                If CheckSInfo.Schedule Is Nothing Then
                                    Dim schedule As SubdivisionScheduleFile = New SubdivisionScheduleFile
                                    schedule.FileName = strValue
                                    CheckSInfo.Schedule = schedule
                                End If
                            Case "ResponseOverdueTime"
                                If CheckSInfo.ResponseOverdueTime = "" Then
                                    CheckSInfo.ResponseOverdueTime = strValue
                                End If

                        End Select
                    End If
                    line = sdr.ReadLine()
                End While
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetServerInfo" & ex.Message)
                Return Nothing
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        Else
            ' The file is created for this ID and the method calls itself again, so the values
            ' just written are read back into the subdivision.
            Call subCreateServerINI(id)
            'also put in the default settings
            Call subGetServerInfo(CheckSInfo)
        End If
        Return CheckSInfo
    End Function

#End Region

#Region "PlayerStatus File"

    ''' <summary>
    ''' Deletes and rewrites the player status INI: a [System] section with the leaf count, then one
    ''' section per leaf unit. It then copies the file into the web data folder as PlayerStatus.ini
    ''' when it is not empty. Only ApplicationException is caught here; IO errors reach the caller.
    ''' </summary>
    Public Sub subSavePlayerStatusFile()

        If File.Exists(FilePathPlayerStatus) Then
            Kill(FilePathPlayerStatus)
        End If

        Try
            Dim fs As New FileStream(FilePathPlayerStatus, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)

            Dim objSR As StreamWriter
            Dim intCount As Integer
            Dim strTotalPlayer As String
            Using fs
                objSR = New StreamWriter(fs)
                Using objSR
                    ' The counter must start at 0, because subGetTotalPlayersFromNetworkStructure
                    ' only adds to it.
                    intPlayer = 0
                    intCount = 0
                    objSR.WriteLine("[System]")
                    strTotalPlayer = subGetTotalPlayersFromNetworkStructure(mNetworkStructure.RootDivision)
                    objSR.WriteLine("Total=" & strTotalPlayer)
                    ' Sized to the leaf count. With no leaves, 0 To -1 gives an empty array.
                    ReDim strPlayers(0 To intPlayer - 1)
                    objSR.WriteLine("")
                    subWritePlayerStatus(objSR, mNetworkStructure.RootDivision, intCount)
                    Application.DoEvents()
                End Using
                ' This runs after the writer's Using has ended, so its buffered text is already
                ' flushed and the length check sees the real size.
                Dim fil As New System.IO.FileInfo(FilePathPlayerStatus)
                Try
                    If fil.Exists And fil.Length > 0 Then
                        fil.CopyTo(FolderWebData & "PlayerStatus.ini", True)
                    End If
                Catch ex As ApplicationException
                    Call SaveLog(ex.Message & " copying file in subSavePlayerStatusFile")
                End Try
            End Using
        Catch ex As ApplicationException
            Call SaveLog(ex.Message & " in subSavePlayerStatusFile")
        End Try
    End Sub

    ''' <summary>
    ''' For each leaf unit, refreshes it from its INI and gives it a status: GOOD, ERROR when
    ''' overdue, UPDATE IN PROGRESS, or Disabled. It colours its tree node, writes its section, and
    ''' refreshes its web image, shown in grayscale when the unit is disabled. Subdivisions with
    ''' children are handled by recursion. The check-in time written is the last write time of the
    ''' unit's screenshot, not the INI's LastCheckInTime.
    ''' </summary>
    Private Sub subWritePlayerStatus(ByRef objSR As IO.StreamWriter, ByRef subdivision As NetworkSubdivision, ByVal intCount As Integer)
        Dim CheckMInfo As MachineInformation
        Dim sub1 As NetworkSubdivision
        Dim strFileName As String
        Dim dateTimeFile As DateTime
        Dim strLastModifiedTime As String
        Dim strServer As String
        Dim nodePlayer As TreeNode
        Dim stopTime As DateTime
        Dim startTime As DateTime
        Dim span As TimeSpan
        Try
            If subdivision Is Nothing Then
                Exit Sub
            End If

            For Each sub1 In subdivision.Subdivisions
                If sub1.Subdivisions.Count = 0 Then
                    sub1 = subGetPlayerInfoFromID(sub1)
                    CheckMInfo = GetMachineInfo(sub1)
                    strFileName = "GOOD"
                    ' GetNode looks the node up by the unit's Name. The colour changes below apply
                    ' to that node.
                    nodePlayer = mMainForm.GetNode(CheckMInfo.Name, mMainForm.treeViewNetworkStructure.Nodes)

                    dateTimeFile = File.GetLastWriteTime(FolderEIZPlayer & "\" & sub1.Name & "\" & sub1.Name & ".jpg")
                    strLastModifiedTime = FormatDateTime(dateTimeFile, DateFormat.LongTime).ToString & " " & FormatDateTime(dateTimeFile, DateFormat.ShortDate).ToString
                    If CheckMInfo.Enabled = True Then
                        nodePlayer.ForeColor = Color.Black
                        If CheckMInfo.UploadFrequency <> "" Then
                            ' The root server's missing settings are filled from the server INI,
                            ' which supplies the overdue minutes compared below.
                            mNetworkStructure.RootDivision = subGetServerInfo(mNetworkStructure.RootDivision)
                            If mNetworkStructure.RootDivision.ResponseOverdueTime <> "" Then
                                ' The screenshot time plus the upload frequency is when the next
                                ' upload was expected. With screenshot 10:00 and frequency 15, it
                                ' was expected at 10:15; at 10:40 the span is 25 minutes, above an
                                ' overdue value of 20, so the status is ERROR.
                                stopTime = DateTime.Parse(strLastModifiedTime)
                                startTime = stopTime.AddMinutes(CDbl(CheckMInfo.unitUploadFrequency))
                                span = System.DateTime.Now.Subtract(startTime)
                                If span.TotalMinutes > mNetworkStructure.RootDivision.ResponseOverdueTime Then
                                    strFileName = "ERROR"
                                    nodePlayer.ForeColor = Color.Red
                                End If
                            End If
                        End If
                        ' Checked after the overdue test, so an update in progress replaces an
                        ' ERROR status.
                        If CheckMInfo.UpdateReady = 2 Then
                            strFileName = "UPDATE IN PROGRESS"
                            nodePlayer.ForeColor = Color.LightBlue
                        End If
                    Else
                        nodePlayer.ForeColor = Color.LightGray
                        strFileName = "Disabled"
                    End If
                    ' Every section uses the same keys in the same order: name, IP, schedule,
                    ' division, product, check-in time, status and image name.
                    objSR.WriteLine("[" & CheckMInfo.Name & "]")
                    objSR.WriteLine("Name=" & CheckMInfo.Name)
                    objSR.WriteLine("IP=" & CheckMInfo.IPAddress)
                    objSR.WriteLine("Schedule=" & GetAfterTokenStr(CheckMInfo.unitSchedule, "\"))
                    objSR.WriteLine("Division=" & subdivision.Name)
                    objSR.WriteLine("Product=MXA")
                    objSR.WriteLine("Check-in Time=" & strLastModifiedTime)
                    objSR.WriteLine("Status=" & strFileName)
                    objSR.WriteLine("ScreenImage=" & CheckMInfo.Name & ".jpg")
                    objSR.WriteLine("")

                    strServer = CheckMInfo.Name & ".jpg"
                    Dim strPlayerPath As String
                    Dim strWebPath As String
                    ' The form's check box chooses where the source screenshot is read from: the
                    ' unit's own folder or FolderEIZPlayer directly. The check-in time above
                    ' always comes from the unit's own folder.
                    If mMainForm.chkPlayerFolders.Checked Then
                        strPlayerPath = New System.IO.FileInfo(FolderEIZPlayer & "\" & CheckMInfo.Name & "\" & strServer).FullName
                    Else
                        strPlayerPath = New System.IO.FileInfo(FolderEIZPlayer & "\" & strServer).FullName
                    End If

                    strWebPath = New System.IO.FileInfo(FolderWebImages & strServer).FullName
                    If File.Exists(strPlayerPath) Then
                        Dim fil As New System.IO.FileInfo(strPlayerPath)
                        Dim fileLength As Long = fil.Length
                        If fileLength > 0 Then
                            ' File.GetLastWriteTime returns an early default time for a missing
                            ' file, so a missing web copy always counts as older. Disabled units
                            ' are redrawn every time, so their gray image stays current.
                            If File.GetLastWriteTime(strPlayerPath) > File.GetLastWriteTime(strWebPath) Or CheckMInfo.Enabled = False Then

                                Dim exportedImage As Bitmap = mMainForm.subGetImageFromFile(strPlayerPath)

                                ' Pauses 100 ms after loading the image and again after saving it.
                                System.Threading.Thread.Sleep(100)
                                If Not exportedImage Is Nothing Then
                                    Dim webserverImage As New Bitmap(exportedImage)

                                    If Not webserverImage Is Nothing Then
                                        ' Check if the host's status is good...or not
                                        If CheckMInfo.Enabled = False Then
                                            ' Disabled units are shown with a grayscale copy of
                                            ' their last screenshot.
                                            webserverImage = subGetGrayScaleImage(webserverImage)
                                        End If
                                        webserverImage.Save(strWebPath, System.Drawing.Imaging.ImageFormat.Jpeg)
                                        System.Threading.Thread.Sleep(100)
                                        ' Dispose of this resource immediately
                                        webserverImage.Dispose()
                                    End If
                                    exportedImage.Dispose()
                                End If

                            End If

                        End If

                    End If

                Else
                    ' The counter is passed on unchanged into the recursion.
                    subWritePlayerStatus(objSR, sub1, intCount)
                End If
            Next

        Catch ex As ApplicationException
            Call SaveLog(ex.Message & " in subWritePlayerStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the playlists file fresh when Playlists.ini is missing from the web data folder.
    ''' Otherwise it reads the last value of each key into a, in the order Name, Playlists,
    ''' CurrentPlaylist, Thumbnails, Shuffle and Activate. Any exception is discarded without
    ''' logging.
    ''' </summary>
    Private Sub subSavePlaylistsFile()
        'Ability to allow previewing of the movies
        Dim strVariable As String
        Dim strValue As String
        Dim a(5) As String
        Dim strFilenamePlaylist As String = FolderWebData & "Playlists.ini"
        ' The file is deleted before either branch, so the reading branch opens a file that was
        ' just removed.
        If File.Exists(FilePathPlaylists) Then
            Kill(FilePathPlaylists)
        End If
        intPlayer = 0
        Try
            If Not File.Exists(strFilenamePlaylist) Then
                Using fs As New FileStream(FilePathPlaylists, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using objSR As New StreamWriter(fs)

                        objSR.WriteLine("[System]")

                        objSR.WriteLine("Total=" & subGetTotalPlayersFromNetworkStructure(mNetworkStructure.RootDivision))

                        ' Sharing is on when playlistsummary.aspx exists in the parent of the
                        ' folder GetBeforeTokenStr derives from the web data path.
                        Dim strPathParent As String = System.IO.Directory.GetParent(GetBeforeTokenStr(FolderWebData, "\")).FullName
                        Dim blnPlaylistSharing As Boolean
                        If System.IO.File.Exists(strPathParent & "\" & "playlistsummary.aspx") Then
                            objSR.WriteLine("Playlist Sharing=True")
                            blnPlaylistSharing = True
                        Else
                            objSR.WriteLine("Playlist Sharing=False")
                        End If
                        objSR.WriteLine("")
                        subWritePlaylists(objSR, mNetworkStructure.RootDivision, 0, blnPlaylistSharing)


                    End Using
                End Using
            Else
                Using fs As New FileStream(FilePathPlaylists, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using objSR As New StreamReader(fs)
                        Dim line As String = objSR.ReadLine()
                        'Loop until EOF
                        While Not line Is Nothing
                            If InStr(line, "=") > 0 Then
                                strVariable = Mid(line, 1, InStr(line, "=") - 1)
                                strValue = Mid(line, InStr(line, "=") + 1)
                                Select Case strVariable
                                    Case "Name"
                                        a(0) = strValue
                                    Case "Playlists"
                                        a(1) = strValue
                                    Case "CurrentPlaylist"
                                        a(2) = strValue
                                    Case "Thumbnails"
                                        a(3) = strValue
                                    Case "Shuffle"
                                        a(4) = strValue
                                    Case "Activate"
                                        a(5) = strValue
                                End Select

                            End If
                            line = objSR.ReadLine()
                        End While
                    End Using
                End Using
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes one section per leaf unit with its playlist settings, and recurses into divisions.
    ''' With sharing on, a leaf whose playlists contain a comma passes that list to the leaves after
    ''' it in the same division; a single-name list is cleared before the next leaf. For leaves A
    ''' ("A,Promo") then B: A keeps "A,Promo", B is given "A,Promo", and B's empty current playlist
    ''' becomes "A". Without sharing, every leaf's playlist is its own name.
    ''' </summary>
    Private Sub subWritePlaylists(ByRef objSR As IO.StreamWriter, ByRef subdivision As NetworkSubdivision, ByVal intCount As Integer, ByVal blnSharing As Boolean)
        'Ability to allow previewing of the movies

        Try
            Dim strPlaylistList As String = String.Empty
            Dim blnPlaylistSharing As Boolean
            Dim newPlaylists As SubdivisionPlaylists
            If Not subdivision Is Nothing Then
                For Each sub1 In subdivision.Subdivisions
                    If sub1.Subdivisions.Count = 0 Then

                        intCount += 1
                        ' A list without a comma is not carried over, so each such leaf starts
                        ' again from its own settings.
                        If Not strPlaylistList.Contains(",") Then
                            strPlaylistList = String.Empty
                        End If

                        Dim strPathParent As String = System.IO.Directory.GetParent(GetBeforeTokenStr(FolderWebData, "\")).FullName
                        If System.IO.File.Exists(strPathParent & "\" & "playlistsummary.aspx") Then
                            blnPlaylistSharing = True
                        End If

                        ' A leaf with no playlist settings gets a new set named after itself, and
                        ' that set is stored in the structure.
                        If sub1.Playlists Is Nothing Then
                            newPlaylists = New SubdivisionPlaylists
                            newPlaylists.Playlists = sub1.Name
                            sub1.Playlists = newPlaylists
                        End If

                        If blnSharing Then
                            If strPlaylistList = String.Empty Then
                                If Not sub1.Playlists Is Nothing Then
                                    If sub1.Playlists.Playlists.Length = 0 Then
                                        strPlaylistList = sub1.Name
                                    Else
                                        strPlaylistList = sub1.Playlists.Playlists
                                    End If
                                Else
                                    strPlaylistList = sub1.Name
                                End If
                            Else
                                sub1.Playlists.Playlists = strPlaylistList
                            End If
                            If sub1.Playlists.CurrentPlaylist.Length = 0 Then
                                If strPlaylistList.Contains(",") Then
                                    ' The current playlist becomes the first name in the list:
                                    ' InStr gives the 1-based comma position, so for "A,Promo" the
                                    ' substring is "A".
                                    sub1.Playlists.CurrentPlaylist = strPlaylistList.Substring(0, InStr(strPlaylistList, ",") - 1)
                                Else
                                    sub1.Playlists.CurrentPlaylist = strPlaylistList
                                End If

                            End If
                        Else
                            sub1.Playlists.Playlists = sub1.Name
                        End If

                        ' The INI is read into the leaf before writing. Playlist fields come from
                        ' the structure, not the INI.
                        sub1 = subGetPlayerInfoFromID(sub1)

                        objSR.WriteLine("[" & sub1.Name & "]")
                        objSR.WriteLine("Name=" & sub1.Name)
                        If Not sub1.Playlists Is Nothing Then
                            objSR.WriteLine("Playlists=" & sub1.Playlists.Playlists)
                            objSR.WriteLine("CurrentPlaylist=" & sub1.Playlists.CurrentPlaylist)
                            objSR.WriteLine("Thumbnails=" & sub1.Playlists.Thumbnails)
                            objSR.WriteLine("Shuffle=" & sub1.Playlists.Shuffle.ToString)
                            objSR.WriteLine("Activate=" & sub1.Playlists.Activate.ToString)

                        Else
                            objSR.WriteLine("Playlists=" & strPlaylistList)
                            objSR.WriteLine("CurrentPlaylist=" & "")
                            objSR.WriteLine("Thumbnails=" & "~/code/no.png")
                            objSR.WriteLine("Shuffle=" & blnPlaylistSharing.ToString)
                            objSR.WriteLine("Activate=" & "False")
                        End If

                        objSR.WriteLine("")
                    Else
                        ' Sharing passes down to the division's leaves, but the carried-over list
                        ' starts empty inside each division.
                        subWritePlaylists(objSR, sub1, intCount, blnSharing)
                    End If

                Next
            End If

        Catch ex As Exception
            Call SaveLog("An error occurred in subWritePlaylists: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the subdivision's playlist settings from the playlists file, starting at the section
    ''' whose Name equals its name and stopping at that section's Activate key. The keys must follow
    ''' the order subWritePlaylists writes. When the file is missing it is created and the
    ''' subdivision is returned unchanged. A read error returns Nothing.
    ''' </summary>
    Public Function subGetPlaylistsInfo(ByVal subdivision As NetworkSubdivision) As NetworkSubdivision
        Dim strVariable As String
        Dim strValue As String

        Dim blnPlaylistFound As Boolean = False

        If Not File.Exists(FilePathPlaylists) Then
            Call subCreatePlaylistsINI()
        Else
            Dim sdr As New StreamReader(FilePathPlaylists)
            Try
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Name"
                                ' The match is exact and case-sensitive. Later keys are applied
                                ' only after a match.
                                If subdivision.Name = strValue Then
                                    blnPlaylistFound = True
                                End If
                            Case "Playlists"
                                If blnPlaylistFound Then
                                    Dim playlist As SubdivisionPlaylists
                                    playlist = New SubdivisionPlaylists
                                    playlist.Playlists = strValue
                                    subdivision.Playlists = playlist
                                End If
                            Case "CurrentPlaylist"
                                If blnPlaylistFound Then
                                    subdivision.Playlists.CurrentPlaylist = strValue
                                End If
                            Case "Thumbnails"
                                If blnPlaylistFound Then
                                    subdivision.Playlists.Thumbnails = strValue
                                End If
                            Case "Shuffle"
                                If blnPlaylistFound Then
                                    subdivision.Playlists.Shuffle = strValue
                                End If
                            Case "Activate"
                                If blnPlaylistFound Then
                                    subdivision.Playlists.Activate = strValue
                                    ' Activate is the last key of a section, so reading stops here
                                    ' and sections further on are never read.
                                    blnPlaylistFound = False
                                    Exit While
                                End If
                        End Select
                    End If
                    line = sdr.ReadLine()
                End While
                sdr.Close()
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetPlaylistsInfo" & ex.Message)
                Return Nothing
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        End If
        Return subdivision

    End Function
    ''' <summary>
    ''' Always recreates the playlists file from the structure, using the same header and section
    ''' layout as subSavePlaylistsFile. Errors are logged.
    ''' </summary>
    Public Sub subCreatePlaylistsINI()
        Try
            Dim fs As FileStream
            Dim objSR As StreamWriter
            Dim capacity As Integer
            intPlayer = 0

            fs = New FileStream(FilePathPlaylists, FileMode.Create, FileAccess.ReadWrite, _
            FileShare.ReadWrite)
            Using fs
                objSR = New StreamWriter(fs)
                Using objSR
                    objSR.WriteLine("[System]")
                    objSR.WriteLine("Total=" & subGetTotalPlayersFromNetworkStructure(mNetworkStructure.RootDivision))


                    Dim strPathParent As String = System.IO.Directory.GetParent(GetBeforeTokenStr(FolderWebData, "\")).FullName
                    Dim blnPlaylistSharing As Boolean
                    If System.IO.File.Exists(strPathParent & "\" & "playlistsummary.aspx") Then
                        objSR.WriteLine("Playlist Sharing=True")
                        blnPlaylistSharing = True
                    Else
                        objSR.WriteLine("Playlist Sharing=False")
                    End If
                    objSR.WriteLine("")

                    ' capacity is never assigned, so the section counter starts at 0.
                    subWritePlaylists(objSR, mNetworkStructure.RootDivision, capacity, blnPlaylistSharing)
                    objSR.Close()
                End Using
                fs.Close()
            End Using


        Catch ex As Exception
            Call SaveLog(ex.Message & " in subCreatePlaylistsINI")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the CurrentPlaylist from the first section whose Name equals the player name
    ''' exactly. The result is "" when the file or the section is missing, and Nothing on a read
    ''' error.
    ''' </summary>
    Public Function subGetCurrentPlaylist(ByVal strPlayerName As String) As String
        Dim strVariable As String
        Dim strValue As String

        Dim blnFound As Boolean = False

        Dim strReturn As String = String.Empty

        If Not File.Exists(FilePathPlaylists) Then
            Return strReturn
        Else
            Dim sdr As New StreamReader(FilePathPlaylists)
            Try
                Dim line As String = sdr.ReadLine()
                'Loop until EOF
                While Not line Is Nothing
                    If InStr(line, "=") > 0 Then
                        strVariable = Mid(line, 1, InStr(line, "=") - 1)
                        strValue = Mid(line, InStr(line, "=") + 1)
                        Select Case strVariable
                            Case "Name"
                                If strPlayerName = strValue Then
                                    blnFound = True
                                End If

                            Case "Playlists"
                            Case "CurrentPlaylist"
                                If blnFound Then
                                    strReturn = strValue
                                    Exit While
                                End If

                            Case "Thumbnails"
                            Case "Shuffle"
                            Case "Activate"
                        End Select

                    End If
                    line = sdr.ReadLine()
                End While
                sdr.Close()
            Catch ex As Exception
                Call SaveLog("An error occurred in subGetCurrentPlaylist" & ex.Message)
                Return Nothing
            Finally
                If Not sdr Is Nothing Then
                    sdr.Dispose()
                End If
            End Try
        End If
        Return strReturn

    End Function

#End Region

#Region "Utility"

    ''' <summary>
    ''' Counts leaf subdivisions into intPlayer and returns that running total as text. Leaves with
    ''' or without a Player object both count, while cllPlayers records only names of leaves that
    ''' have one. The recursive calls add to the same counter and their results are not needed. For
    ''' a root holding North (P1, P2) and P3, the result is "3" when the counter starts at 0.
    ''' </summary>
    Private Function subGetTotalPlayersFromNetworkStructure(ByRef subdivision As NetworkSubdivision) As String
        Dim sub1 As NetworkSubdivision
        If Not subdivision Is Nothing Then
            For Each sub1 In subdivision.Subdivisions
                If sub1.Subdivisions.Count = 0 Then
                    intPlayer += 1
                    If Not cllPlayers.Contains(sub1.Name) And Not sub1.Player Is Nothing Then
                        cllPlayers.Add(sub1.Name)
                    End If
                Else
                    subGetTotalPlayersFromNetworkStructure(sub1)
                End If
            Next
        End If

        Return intPlayer.ToString

    End Function

    ''' <summary>
    ''' Joins the schedules of every subdivision with this ID into a comma-separated string, e.g.
    ''' ["a","b"] becomes "a,b," and then "a,b". The whole joined text then goes through
    ''' GetAfterTokenStr with "\".
    ''' </summary>
    Private Function GetScheduleListStr(ByVal CheckID As String) As String
        Dim schedule_list As List(Of String)
        schedule_list = Nothing
        GetScheduleListStr = ""
        ' Error resumption starts only here, after the result has been set to "".
        On Error Resume Next
        Call SaveLog("===GetScheduleListStr" & ": " & CheckID)
        schedule_list = GetMachineScheduleList(CheckID)
        If schedule_list.Count > 0 Then
            Dim strSchedule As String
            For Each strSchedule In schedule_list
                GetScheduleListStr = GetScheduleListStr & strSchedule & ","
            Next
            ' Drops the comma left after the last schedule.
            If Right(GetScheduleListStr, 1) = "," Then
                GetScheduleListStr = Left(GetScheduleListStr, Len(GetScheduleListStr) - 1)
            End If
        End If
        Call SaveLog("===ScheduleListStr" & ": " & GetScheduleListStr)
        GetScheduleListStr = GetAfterTokenStr(GetScheduleListStr, "\")
    End Function

#End Region

End Class
