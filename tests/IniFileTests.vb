Imports IniParsing

Public Class IniFileTests
    ''' <summary>
    ''' Sample mixes CRLF, LF and bare CR line ends, both ";" and "#" comment lines, a padded "[
    ''' Data  ]" header and a later "[data]" header that differs only in case, so one parse covers
    ''' each splitting and merging rule.
    ''' </summary>
    Private Const Sample As String = "top=1" & vbCrLf & "; a comment" & vbCrLf & "# other=2" & vbCrLf & "[  Data  ]" & vbCrLf & "Name = Value  " & vbCrLf & "[Time]" & vbLf & "a=x" & vbCr & "[data]" & vbLf & "more=3" & vbLf & "[Empty]"

    <Fact>
    Public Sub ParsesCommentsSectionsAndValues()
        Dim ini As New IniFile(Sample)
        ' Keys before any header land in the "@" section, and key lookup ignores case, so "TOP"
        ' finds "top".
        Assert.Equal("1", ini.FindValue("@", "TOP"))
        ' A "#" line counts as a comment, so its text never becomes a key.
        Assert.Null(ini.FindValue("@", "# other"))
        ' Spaces around the key are trimmed, but the value keeps its trailing spaces.
        Assert.Equal("Value  ", ini.FindValue("DATA", "name"))
        Assert.Equal("3", ini.FindValue("Data", "more"))
        ' "[data]" merges into the first spelling "Data", padding is trimmed, and "Empty" stays
        ' listed although it holds no keys.
        Assert.Equal({"@", "Data", "Time", "Empty"}, ini.Sections.Keys.ToArray())
        ' A header may be followed by a pair on the same line, and the test expects the next
        ' ParseLine call to start again in "@" rather than in "Time".
        ini.ParseLine("[Time] b = y")
        ini.ParseLine("c=z")
        Assert.Equal({"y", "z"}, {ini.FindValue("Time", "b"), ini.FindValue("@", "c")})
        ' ParseText adds to the parsed data instead of replacing it, so "top" survives.
        ini.ParseText("d=w")
        Assert.Equal({"1", "w"}, {ini.FindValue("@", "top"), ini.FindValue("@", "d")})
    End Sub

    <Fact>
    Public Sub RemovesAndPrunes()
        Dim ini As New IniFile(Sample)
        ' After this call "Empty" is gone as well as "Time", so RemoveWhere is expected to drop
        ' sections it leaves without keys.
        ini.RemoveWhere(Nothing, Function(section) section = "Time")
        Assert.Equal({"@", "Data"}, ini.Sections.Keys.ToArray())
        ' Removing the only pair in "@" removes that section too.
        ini.RemoveWhere(Function(section, key, value) value = "1")
        Assert.Equal({"Data"}, ini.Sections.Keys.ToArray())
        ini.StoreValue("Blank", "k", "")
        ini.StoreValue("Data", "none", Nothing)
        ' Pruning must drop "Blank", whose single value is empty, and storing Nothing must leave
        ' no "none" key in "Data".
        ini.PruneEmptySections()
        Assert.Equal({"Data"}, ini.Sections.Keys.ToArray())
        ' Keys keep their insertion order.
        Assert.Equal({"Name", "more"}, ini.Section("Data").Keys.ToArray())
    End Sub

    <Fact>
    Public Sub WritesTextThatReadsBackEqual()
        Dim ini As New IniFile(Sample)
        Dim text As String = ini.ToIniText()
        ' The "@" pairs are written first, with no header line.
        Assert.StartsWith("top=1", text)
        ' The text from ToIniText(False) must parse back to the same default output.
        Assert.Equal(text, New IniFile(ini.ToIniText(False)).ToIniText())
        Dim file As String = Path.GetTempFileName()
        ini.SaveToFile(file, Nothing, False)
        Assert.Equal(text, New IniFile(file, Nothing).ToIniText())
        IO.File.Delete(file)
        Using stream As New MemoryStream()
            ini.SaveToStream(stream)
            ' SaveToStream leaves the position at the end, yet the constructor below must still
            ' read all of the text.
            Assert.Equal(stream.Length, stream.Position)
            Assert.Equal(text, New IniFile(stream).ToIniText())
        End Using
    End Sub
End Class
