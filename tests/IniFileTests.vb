''' <summary>
''' Exercises IniFile on a file path that is unique to each test; xUnit calls Dispose after every
''' test, which removes the file if one was made. Reading an absent file, section or key gives an
''' empty string. Writing replaces a key's value in place, with section and key names matched
''' regardless of case. Deleting one section leaves the others readable.
''' </summary>
Public Class IniFileTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID keeps every test on its own file, so no test sees another's sections.
    ''' </summary>
    Private ReadOnly path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".INI")

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(path) Then File.Delete(path)
    End Sub

    <Fact>
    Public Sub AbsentFileSectionOrKeyReadsEmpty()
        Dim ini As New IniFile(path)
        ' The file does not exist yet at this first read.
        Assert.Equal("", ini.IniReadValue("Setting", "Name"))
        ini.IniWriteValue("Setting", "Name", "Lobby")
        Assert.Equal("", ini.IniReadValue("Other", "Name"))
        Assert.Equal("", ini.IniReadValue("Setting", "Address"))
    End Sub

    <Fact>
    Public Sub WriteReplacesValueAndNamesIgnoreCase()
        Dim ini As New IniFile(path)
        ini.IniWriteValue("Player1", "Activate", "True")
        ini.IniWriteValue("Player2", "Activate", "True")
        ini.IniWriteValue("PLAYER1", "ACTIVATE", "False")
        ini.IniWriteValue("player1", "CurrentPlaylist", "Morning")
        Assert.Equal("False", ini.IniReadValue("PLAYER1", "ACTIVATE"))
        Assert.Equal("Morning", ini.IniReadValue("Player1", "CURRENTPLAYLIST"))
        Assert.Equal("True", ini.IniReadValue("Player2", "Activate"))
        ' Only one [PLAYER1] header may exist in any casing; a writer that matched section names
        ' by case would have added a second one.
        Assert.Equal(1, File.ReadAllLines(path).Count(Function(l) l.StartsWith("[", StringComparison.Ordinal) AndAlso l.ToUpper() = "[PLAYER1]"))
    End Sub

    <Fact>
    Public Sub DeleteSectionLeavesTheOthers()
        Dim ini As New IniFile(path)
        ini.IniWriteValue("alice", "UserName", "alice")
        ini.IniWriteValue("bob", "UserName", "bob")
        ' The section is deleted by its upper-case name although it was written in lower case.
        ini.IniDeleteSection("ALICE")
        Assert.Equal("", ini.IniReadValue("alice", "UserName"))
        Assert.Equal("bob", ini.IniReadValue("bob", "UserName"))
    End Sub
End Class
