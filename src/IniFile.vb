Imports System.IO

''' <summary>
''' Reads and writes an INI file of [Section] lines and Key=Value lines. Section and key names
''' compare without regard to case; each write rewrites the whole file.
''' </summary>
Public Class IniFile
    ''' <summary>
    ''' Nothing is cached. Every call rereads the file, so edits made by other programs are seen.
    ''' </summary>
    Private path As String

    Public Sub New(ByVal INIPath As String)
        path = INIPath
    End Sub

    Private Function ReadLines() As List(Of String)
        If File.Exists(path) Then
            Return New List(Of String)(File.ReadAllLines(path))
        End If
        ' A missing file reads as empty, so reads return "" and the first write creates the file.
        Return New List(Of String)
    End Function

    Private Shared Function SectionName(ByVal line As String) As String
        Dim trimmed As String = line.Trim()
        If trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
            ' For example, "  [ Main ] " gives "Main".
            Return trimmed.Substring(1, trimmed.Length - 2).Trim()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The index of the section's header line and the index just past its last line, or -1.
    ''' </summary>
    Private Shared Function FindSection(ByVal lines As List(Of String), ByVal Section As String, ByRef sectionEnd As Integer) As Integer
        Dim start As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim name As String = SectionName(lines(i))
            If name IsNot Nothing Then
                ' The first header after the match ends the section. A later section with the same
                ' name is never reached.
                If start >= 0 Then
                    sectionEnd = i
                    Return start
                End If
                If String.Equals(name, Section, StringComparison.OrdinalIgnoreCase) Then start = i
            End If
        Next
        ' Also set when no section matches, so callers always get a defined value. Lines before
        ' the first header never belong to any section.
        sectionEnd = lines.Count
        Return start
    End Function

    Private Shared Function FindKey(ByVal lines As List(Of String), ByVal start As Integer, ByVal sectionEnd As Integer, ByVal Key As String) As Integer
        For i As Integer = start + 1 To sectionEnd - 1
            Dim pos As Integer = lines(i).IndexOf("="c)
            ' The test pos > 0 skips lines without "=" and lines starting with "=". The first
            ' matching key wins.
            If pos > 0 AndAlso String.Equals(lines(i).Substring(0, pos).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Sub IniWriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim lines As List(Of String) = ReadLines()
        Dim sectionEnd As Integer
        Dim start As Integer = FindSection(lines, Section, sectionEnd)
        Dim entry As String = Key & "=" & Value
        If start < 0 Then
            ' A new section is appended at the end of the file with no blank line before it.
            lines.Add("[" & Section & "]")
            lines.Add(entry)
        Else
            Dim index As Integer = FindKey(lines, start, sectionEnd, Key)
            If index >= 0 Then
                lines(index) = entry
            Else
                ' After the section's last non-blank line, so a blank line before the next section stays.
                Dim insertAt As Integer = sectionEnd
                ' For example, with [A], x=1, "", [B] the section end is 3, insertAt steps back to
                ' 2, and the entry lands right after x=1.
                While insertAt > start + 1 AndAlso lines(insertAt - 1).Trim() = ""
                    insertAt -= 1
                End While
                lines.Insert(insertAt, entry)
            End If
        End If
        File.WriteAllLines(path, lines)
    End Sub

    Public Function IniReadValue(ByVal Section As String, ByVal Key As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim sectionEnd As Integer
        Dim start As Integer = FindSection(lines, Section, sectionEnd)
        If start < 0 Then Return ""
        Dim index As Integer = FindKey(lines, start, sectionEnd, Key)
        If index < 0 Then Return ""
        ' Everything after the first "=" is the value, so "a = b=c" reads as "b=c".
        Return lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
    End Function

    Public Sub IniDeleteSection(ByVal Section As String)
        Dim lines As List(Of String) = ReadLines()
        Dim sectionEnd As Integer
        Dim start As Integer = FindSection(lines, Section, sectionEnd)
        If start < 0 Then Return
        ' Removes the header through the line before the next header, including blank lines. When
        ' the section is missing, the file is not written.
        lines.RemoveRange(start, sectionEnd - start)
        File.WriteAllLines(path, lines)
    End Sub
End Class
