Imports System.Drawing
Imports System.Reflection
Imports System.Xml

''' <summary>
''' The network tree edited through its menu and the property grid, each step as the user takes it.
''' </summary>
Public Class TreeEditingTests
    Implements IClassFixture(Of RunningProgram)

    ''' <summary>
    ''' One RunningProgram is shared by every test of the class, so the tree and the files keep what
    ''' earlier tests added; each test therefore uses names of its own.
    ''' </summary>
    Private ReadOnly program As RunningProgram
    ''' <summary>
    ''' The root division's name, read once; IDs are built from it by joining names with dots, as in
    ''' root &amp; ".West.Lobby".
    ''' </summary>
    Private ReadOnly root As String

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
        root = ServerProcess.GetServerProcess().mNetworkStructure.RootDivision.Name
    End Sub

    Private ReadOnly Property Tree As TreeView
        Get
            Return program.Form.treeViewNetworkStructure
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when GetNode finds no node of that name, which the delete test uses to see
    ''' that a node is gone.
    ''' </summary>
    Private Function Node(ByVal name As String) As TreeNode
        Dim found As TreeNode = Nothing
        program.OnWindow(Sub() found = program.Form.GetNode(name, Tree.Nodes))
        Return found
    End Function

    ''' <summary>
    ''' Right-clicks the node named name, which opens the tree's menu.
    ''' </summary>
    Private Sub RightClick(ByVal name As String)
        Dim bounds As Rectangle
        program.OnWindow(Sub()
                             ' Expanding first makes every node visible, since a node under a
                             ' collapsed parent has no row and its Bounds are empty.
                             Tree.ExpandAll()
                             bounds = program.Form.GetNode(name, Tree.Nodes).Bounds
                         End Sub)
        ' The press lands 2 pixels into the row, halfway down: for Bounds at Y 32 with Height 16
        ' it is at Y 40. OnMouseDown is raised on the tree directly rather than by a real click.
        program.Raise(Tree, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, bounds.X + 2, bounds.Y + bounds.Height \ 2, 0))
    End Sub

    ''' <summary>
    ''' Opens the menu of the node named name and presses item (its handler takes onEvent), answering
    ''' the dialogs that follow. The press's position is the item's, not the tree's: here on no row of the tree.
    ''' </summary>
    Private Sub Choose(ByVal name As String, ByVal item As ToolStripItem, ByVal onEvent As String, ParamArray answers() As Object)
        RightClick(name)
        ' Items handled in OnMouseDown get mouse arguments; those handled in OnClick get
        ' EventArgs.Empty.
        Dim args As EventArgs = If(onEvent = "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 10000, 0), EventArgs.Empty)
        ' The protected handler is found by name and by the runtime type of args, so
        ' MouseEventArgs picks the OnMouseDown overload that takes it.
        Dim press As MethodInfo = GetType(ToolStripItem).GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing)
        ' Callers pass answers in the order the dialogs come up: a text for an input box, a
        ' DialogResult, or an Action(Of Form) that works the dialog itself.
        program.OnWindowAnswering(Sub() press.Invoke(item, {args}), answers)
    End Sub

    Private Sub AddDivision(ByVal parent As String, ByVal name As String)
        Choose(parent, program.Form.AddDivisionToolStripMenuItem, "OnMouseDown", name)
    End Sub

    Private Sub AddPlayer(ByVal parent As String, ByVal name As String)
        Choose(parent, program.Form.AddToolStripMenuItem, "OnMouseDown", name, "127.0.0.1")
    End Sub

    ''' <summary>
    ''' The subdivision saved in NetworkStructure.xml under the ID id, or Nothing.
    ''' </summary>
    Private Shared Function Saved(ByVal id As String) As XmlElement
        ' The file is loaded again on each call, so it shows what the program saved last.
        Dim document As New XmlDocument()
        document.Load(FilePathNetworkStructure)
        ' Matches a subdivision at any depth whose machine_id child equals id; with no match
        ' SelectSingleNode gives Nothing, and so does this.
        Return CType(document.SelectSingleNode("//subdivision[machine_id='" & id & "']"), XmlElement)
    End Function

    Private Shared Function Setting(ByVal player As String, ByVal id As String, ByVal item As String) As String
        ' Each node keeps an INI file named after its ID, in a folder under FolderEIZPlayer named
        ' after the node, so the division West has its file in the West folder under the name root
        ' & ".West.INI".
        Return GetValueFromINIFile(FolderEIZPlayer & "\" & player & "\" & id & ".INI", "Setting", item)
    End Function

    ''' <summary>
    ''' Types value into the row labelled label of the property grid, as the user does.
    ''' </summary>
    Private Sub EditInGrid(ByVal label As String, ByVal value As String)
        program.OnWindow(Sub()
                             ' RootGridItem is not public, so it is read from propPlayer by
                             ' reflection; Single fails the test when no row, or more than one,
                             ' has the label.
                             Dim rootItem As GridItem = CType(GetType(PropertyGrid).GetProperty("RootGridItem", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(program.Form.propPlayer), GridItem)
                             Dim row As GridItem = Rows(rootItem).Single(Function(item) item.Label = label)
                             ' SetValue is found by name among all instance methods and given the
                             ' text and Nothing; Single throws if the row's type has more than one
                             ' method of that name.
                             row.GetType().GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Single(Function(m) m.Name = "SetValue").Invoke(row, {value, Nothing})
                         End Sub)
    End Sub

    Private Shared Function Rows(ByVal item As GridItem) As IEnumerable(Of GridItem)
        ' Flattens depth first, each row coming before its own rows, so property rows under
        ' categories are searched too.
        Return item.GridItems.Cast(Of GridItem)().SelectMany(Function(child) {child}.Concat(Rows(child)))
    End Function

    Private Shared Function Status(ByVal player As String, ByVal item As String) As String
        Return GetValueFromINIFile(FolderWebData & "PlayerStatus.ini", player, item)
    End Function

    <Fact>
    Public Sub AddDivisionPutsItInTreeStructureAndFiles()
        AddDivision(root, "East")

        Assert.Equal(root, Node("East").Parent.Text)
        ' The tree shows the bare name, while the saved ID is the parent's ID, a dot and the name.
        Assert.Equal("East", Saved(root & ".East")("name").InnerText)
        Assert.Equal("Division", Setting("East", root & ".East", "Type"))
    End Sub

    <Fact>
    Public Sub AddPlayerPutsItInTreeStructureFilesAndStatus()
        AddDivision(root, "West")
        AddPlayer("West", "Lobby")

        Assert.Equal("West", Node("Lobby").Parent.Text)
        Assert.Equal("127.0.0.1", Saved(root & ".West.Lobby")("address").InnerText)
        Assert.Equal("127.0.0.1", Setting("Lobby", root & ".West.Lobby", "Address"))
        Assert.Equal("West", Status("Lobby", "Division"))
    End Sub

    <Fact>
    Public Sub CancellingTheNameAddsNothing()
        ' The name box is cancelled by setting its DialogResult, and afterwards no child with
        ' empty text may appear under the root.
        Choose(root, program.Form.AddToolStripMenuItem, "OnMouseDown", CType(Sub(box As Form) box.DialogResult = DialogResult.Cancel, Action(Of Form)))

        Assert.Equal(0, Node(root).Nodes.Cast(Of TreeNode)().Count(Function(n) n.Text = ""))
    End Sub

    <Fact>
    Public Sub TheMenuFitsTheClickedNode()
        AddDivision(root, "Wing")
        AddPlayer("Wing", "Desk")
        Dim form As MainForm = program.Form

        RightClick("Desk")
        ' For a player, Add is off; a new player starts enabled, so only Disable is offered.
        Assert.False(form.AddToolStripMenuItem.Enabled)
        Assert.True(form.DisableToolStripMenuItem.Enabled)
        Assert.False(form.EnableToolStripMenuItem.Enabled)
        RightClick("Wing")
        Assert.True(form.AddToolStripMenuItem.Enabled)
        ' Delete is off for a division that still holds a player.
        Assert.False(form.DeleteToolStripMenuItem.Enabled)
        RightClick(root)
        Assert.Equal("Refresh", form.DeleteToolStripMenuItem.Text)
        Assert.False(form.MoveUpToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub SelectingAPlayerShowsItsInformationAndPreviewGreyWhenDisabled()
        AddPlayer(root, "Foyer")
        ' The preview image is the file named after the player in FolderWebImages, here an 8 by 8
        ' red JPEG.
        Directory.CreateDirectory(FolderWebImages)
        Using red As New Bitmap(8, 8)
            Graphics.FromImage(red).Clear(Color.Red)
            Using image As FileStream = File.Create(FolderWebImages & "Foyer.jpg")
                red.Save(image, Imaging.ImageFormat.Jpeg)
            End Using
        End Using
        ' The selection is cleared first, so that setting it fires a change even when Foyer is
        ' already selected.
        Dim reselect As Action = Sub()
                                   Tree.SelectedNode = Nothing
                                   Tree.SelectedNode = program.Form.GetNode("Foyer", Tree.Nodes)
                               End Sub

        program.OnWindow(reselect)
        Assert.Equal(root & ".Foyer", CType(program.Form.propPlayer.SelectedObject, MachineInformation).ID)
        Dim shown As Color = CType(program.Form.picPreview.Image, Bitmap).GetPixel(4, 4)
        ' JPEG is lossy, so red is checked with room: red above 200, green below 60.
        Assert.True(shown.R > 200 AndAlso shown.G < 60, shown.ToString())

        Choose("Foyer", program.Form.DisableToolStripMenuItem, "OnClick", DialogResult.Yes)
        program.OnWindow(reselect)
        shown = CType(program.Form.picPreview.Image, Bitmap).GetPixel(4, 4)
        ' Once disabled, the preview is shown grey, with red and green within 8 of each other.
        Assert.True(Math.Abs(CInt(shown.R) - shown.G) < 8, shown.ToString())
    End Sub

    <Fact>
    Public Sub DisableAndEnableWriteTheSettingAndTheGrid()
        AddPlayer(root, "Door")

        Choose("Door", program.Form.DisableToolStripMenuItem, "OnClick", DialogResult.Yes)
        ' Enable is written as the text False or True, and the grid's object follows it.
        Assert.Equal("False", Setting("Door", root & ".Door", "Enable"))
        Assert.False(CType(program.Form.propPlayer.SelectedObject, MachineInformation).Enabled)

        Choose("Door", program.Form.EnableToolStripMenuItem, "OnClick")
        Assert.Equal("True", Setting("Door", root & ".Door", "Enable"))
        Assert.True(CType(program.Form.propPlayer.SelectedObject, MachineInformation).Enabled)
    End Sub

    <Fact>
    Public Sub DeleteRemovesAPlayerAndThenItsEmptyDivision()
        AddDivision(root, "Annex")
        AddPlayer("Annex", "Stale")

        Choose("Stale", program.Form.DeleteToolStripMenuItem, "OnMouseDown", DialogResult.Yes)
        Assert.Null(Node("Stale"))
        Assert.Null(Saved(root & ".Annex.Stale"))
        ' Deleting a player also removes its folder under FolderEIZPlayer.
        Assert.False(Directory.Exists(FolderEIZPlayer & "\Stale"))

        Choose("Annex", program.Form.DeleteToolStripMenuItem, "OnMouseDown", DialogResult.Yes)
        Assert.Null(Node("Annex"))
        Assert.Null(Saved(root & ".Annex"))
    End Sub

    <Fact>
    Public Sub RefreshOnTheRootAddsAPlayerThatReportedItself()
        Dim id As String = root & ".Kiosk"
        ' A player that reported itself has an INI named by its ID straight in FolderEIZPlayer,
        ' not in a folder of its own, with Name, Type and Address set; the root's Refresh item
        ' then adds it.
        Dim report As New IniFile(FolderEIZPlayer & "\" & id & ".INI")
        report.IniWriteValue("Setting", "Name", id)
        report.IniWriteValue("Setting", "Type", "Player")
        report.IniWriteValue("Setting", "Address", "127.0.0.1")

        Choose(root, program.Form.DeleteToolStripMenuItem, "OnMouseDown")

        Assert.Equal(root, Node("Kiosk").Parent.Text)
        Assert.NotNull(Saved(id))
        Assert.Equal("Kiosk", Status("Kiosk", "Name"))
    End Sub

    <Fact>
    Public Sub MoveUpAndDownReorderTreeAndStructure()
        AddDivision(root, "Row")
        AddPlayer("Row", "First")
        AddPlayer("Row", "Second")
        ' Gives the children's order in the tree and in the saved structure, joined as
        ' "Second,First|Second,First", keeping only the names asked for so that nodes from other
        ' tests do not count.
        Dim order As Func(Of String, String, String(), String) = Function(parent, id, names) String.Join(",", Node(parent).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).Where(Function(n) names.Contains(n))) & "|" &
                                           String.Join(",", Saved(id).SelectNodes("subdivisions/subdivision/name").Cast(Of XmlNode)().Select(Function(n) n.InnerText).Where(Function(n) names.Contains(n)))

        Choose("Second", program.Form.MoveUpToolStripMenuItem, "OnMouseDown")
        Assert.Equal("Second,First|Second,First", order("Row", root & ".Row", {"First", "Second"}))

        Choose("Second", program.Form.MoveDownToolStripMenuItem, "OnMouseDown")
        Assert.Equal("First,Second|First,Second", order("Row", root & ".Row", {"First", "Second"}))

        ' The last node under the root moves up too.
        AddPlayer(root, "Left")
        AddPlayer(root, "Right")
        Choose("Right", program.Form.MoveUpToolStripMenuItem, "OnMouseDown")
        Assert.Equal("Right,Left|Right,Left", order(root, root, {"Left", "Right"}))
    End Sub

    <Fact>
    Public Sub MoveToAnotherDivisionPutsThePlayerThereAndGivesItsSettingTheNewID()
        AddDivision(root, "North")
        AddDivision(root, "South")
        ' A name holding "To", as the dialog's caption "Move ... To Another Division" does.
        AddPlayer("North", "Tower")
        ' The setting file stays at its old path after the move and records the new ID under
        ' NewID.
        Dim oldSetting As String = FolderEIZPlayer & "\Tower\" & root & ".North.Tower.INI"

        Choose("Tower", program.Form.MoveToAnotherDivisionToolStripMenuItem, "OnClick", CType(Sub(dialog As Form)
                                                                                                     ' The dialog's own tree is used: South is selected
                                                                                                     ' and OK pressed.
                                                                                                     Dim choice As frmSelectDivision = CType(dialog, frmSelectDivision)
                                                                                                     choice.tvPlayers.SelectedNode = choice.FindNodeByNodeName("South")
                                                                                                     choice.cmdOK.PerformClick()
                                                                                                 End Sub, Action(Of Form)))

        Assert.Equal("South", Node("Tower").Parent.Text)
        Assert.NotNull(Saved(root & ".South.Tower"))
        Assert.Null(Saved(root & ".North.Tower"))
        Assert.Equal(root & ".South.Tower", GetValueFromINIFile(oldSetting, "Setting", "NewID"))
    End Sub

    <Fact>
    Public Sub AScheduleTypedInTheGridFlagsAnUpdateAndATypedIdIsSaved()
        AddPlayer(root, "Stage")
        program.OnWindow(Sub() Tree.SelectedNode = program.Form.GetNode("Stage", Tree.Nodes))
        ' NotEqual, since before any schedule is set the flag may be empty or hold any other
        ' value.
        Assert.NotEqual("1", Setting("Stage", root & ".Stage", "UpdateReady"))

        EditInGrid("Schedule", "Show.sch")
        Assert.Equal("1", Setting("Stage", root & ".Stage", "UpdateReady"))
        Assert.Equal("Show.sch", Saved(root & ".Stage")("schedule").InnerText)

        program.OnWindow(Sub() Tree.SelectedNode = program.Form.GetNode("Stage", Tree.Nodes))
        EditInGrid("ID", root & ".Podium")
        ' Typing a new ID saves the subdivision under the new ID and drops the old one.
        Assert.NotNull(Saved(root & ".Podium"))
        Assert.Null(Saved(root & ".Stage"))
    End Sub

    <Fact>
    Public Sub ApplyWritesAnEditedAddressToStructureSettingAndStatus()
        AddPlayer(root, "Gate")
        program.OnWindow(Sub() Tree.SelectedNode = program.Form.GetNode("Gate", Tree.Nodes))

        ' The address is set on the grid's object itself, not typed in; Apply then writes it to
        ' the structure, the setting file and the status file, where the key is IP.
        program.OnWindow(Sub() CType(program.Form.propPlayer.SelectedObject, MachineInformation).IPAddress = "127.0.0.2")
        program.Raise(program.Form.cmdApply, "OnClick")

        Assert.Equal("127.0.0.2", Saved(root & ".Gate")("address").InnerText)
        Assert.Equal("127.0.0.2", Setting("Gate", root & ".Gate", "Address"))
        Assert.Equal("127.0.0.2", Status("Gate", "IP"))
    End Sub
End Class
