Imports System.Xml

Public Class FileListTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    <Fact>
    Public Sub UpdateListShowsAndWritesTheFilesOfEachFolder()
        ' 2048 zero bytes make a size that is easy to check: 2048 / 1024 gives the "2 KB" expected
        ' both in the list view and in Media.txt.
        File.WriteAllBytes(FolderMedia & "\clip.mpg", New Byte(2047) {})

        program.Raise(program.Form.ButtonUpdateList, "OnClick")

        Dim row As ListViewItem = program.Form.ListViewMedia.Items.Cast(Of ListViewItem)().Single(Function(item) item.SubItems(1).Text = "clip.mpg")
        Assert.Equal("2 KB", row.SubItems(2).Text)
        ' Media.txt entries put the name first and then the size, with " * " between the fields.
        Assert.Contains("clip.mpg * 2 KB * ", File.ReadAllLines(FolderLists & "\Media.txt").Single(Function(line) line.StartsWith("clip.mpg")))
        ' The settings folder is listed as well, into Settings.txt, and only the first field of
        ' its entry is checked.
        Assert.Contains(File.ReadAllLines(FolderLists & "\Settings.txt"), Function(line) line.StartsWith("MXEASSettings.INI * "))
    End Sub
End Class

Public Class ClosingTests

    <Fact>
    Public Sub ClosingSavesTheStructureAndWritesEveryMachinesIni()
        ' No Using block here, because closing the program is itself the step under test.
        Dim program As New RunningProgram()
        Dim player As NetworkSubdivision = program.AddPlayer("Closer", "127.0.0.1")
        Dim setting As String = FolderEIZPlayer & "\Closer\" & player.MachineID & ".INI"
        File.Delete(setting)
        ' Both files are deleted first, so finding them afterwards proves that closing wrote them.
        File.Delete(FilePathNetworkStructure)

        program.Close()

        Dim saved As New XmlDocument()
        saved.Load(FilePathNetworkStructure)
        Assert.NotNull(saved.SelectSingleNode("//subdivision[machine_id='" & player.MachineID & "']"))
        Assert.Equal("127.0.0.1", GetValueFromINIFile(setting, "Setting", "Address"))
        Assert.True(File.Exists(Path.Combine(RunningProgram.StartupFolder, "Application", "Settings", "Settings.xml")))
    End Sub
End Class
