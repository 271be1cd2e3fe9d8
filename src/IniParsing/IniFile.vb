' Reads INI-style text from a string, file or stream into an in-memory map of sections to
' key/value maps, lets callers query, change and prune that map, and writes it back out as text.
' Every constructor that takes input passes its text to ParseText, which merges into the existing
' map rather than replacing it. Later ParseText or ParseLine calls therefore add to or overwrite
' what is already loaded. Entries with no section live under the reserved name "@", which the
' global accessors, the one-argument indexer and ToIniText all share.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace IniParsing
Friend Class IniFile

    Public Delegate Function EntryPredicate(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
    Public Delegate Function SectionPredicate(ByVal Section As String) As Boolean
    ''' <summary>
    ''' Both the outer map and each inner map ignore case, so "[Main]" and "[MAIN]" merge into one
    ''' section and "Key" and "key" are one entry; the "@" key holds entries that belong to no
    ''' section.
    ''' </summary>
    Private _sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Used as the decoding encoding when reading and as the default when saving if no encoding is
    ''' passed.
    ''' </summary>
    Private _encoding As Encoding

    Public Sub New()
        Me.Encoding = System.Text.Encoding.UTF8
    End Sub

    Public Sub New(ByVal text As String)
        Me.Encoding = System.Text.Encoding.UTF8
        Me.ParseText(text)
    End Sub

    ''' <summary>
    ''' A Nothing encoding falls back to UTF-8 both for reading and for the stored Encoding.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal textEncoding As Encoding, Optional ByVal createIfMissing As Boolean = False)
        Me.Encoding = System.Text.Encoding.UTF8
        If textEncoding IsNot Nothing Then
            Me.Encoding = textEncoding
        Else
            textEncoding = Me.Encoding
        End If
        Dim text As String = ""
        If File.Exists(path) Then
            text = File.ReadAllText(path, textEncoding)
        ElseIf createIfMissing Then
            ' Creates an empty file and closes its handle at once; the text stays empty, so
            ' nothing is parsed.
            File.Create(path).Close()
        End If
        Me.ParseText(text)
    End Sub

    Public Sub New(ByVal file As FileInfo, Optional ByVal textEncoding As Encoding = Nothing, Optional ByVal createIfMissing As Boolean = False)
        Me.Encoding = System.Text.Encoding.UTF8
        Dim text As String = ""
        If file.Exists Then
            If textEncoding IsNot Nothing Then
                Me.Encoding = textEncoding
            Else
                textEncoding = Me.Encoding
            End If
            ' Reads the whole file into memory before parsing; the Using block closes the file
            ' even if decoding throws.
            Using reader As New StreamReader(file.OpenRead(), textEncoding)
                text = reader.ReadToEnd()
            End Using
        ElseIf createIfMissing Then
            file.Create().Close()
        End If
        Me.ParseText(text)
    End Sub

    Public Sub New(ByVal stream As Stream, Optional ByVal textEncoding As Encoding = Nothing, Optional ByVal closeStream As Boolean = False)
        Me.Encoding = System.Text.Encoding.UTF8
        If textEncoding IsNot Nothing Then
            Me.Encoding = textEncoding
        Else
            textEncoding = Me.Encoding
        End If
        ' The reader is created before the position is reset, and setting Position requires a
        ' seekable stream; reading always starts from the beginning, whatever the stream's current
        ' position.
        Dim reader As New StreamReader(stream, textEncoding)
        stream.Position = 0
        Dim text As String = reader.ReadToEnd()
        ' With closeStream False, neither the reader nor the stream is disposed, so the caller
        ' keeps the open stream.
        If closeStream Then
            reader.Dispose()
            stream.Dispose()
        End If
        Me.ParseText(text)
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing key, and setting a value creates the "@" section on demand.
    ''' </summary>
    Default Public Property Value(ByVal key As String) As String
        Get
            Return Me.FindValue("@", key)
        End Get
        Set(ByVal newValue As String)
            Me.StoreValue("@", key, newValue)
        End Set
    End Property

    Default Public Property Value(ByVal section As String, ByVal key As String) As String
        Get
            Return Me.FindValue(section, key)
        End Get
        Set(ByVal newValue As String)
            Me.StoreValue(section, key, newValue)
        End Set
    End Property

    Public Property Encoding As Encoding
        Get
            Return _encoding
        End Get
        Set(ByVal newEncoding As Encoding)
            _encoding = newEncoding
        End Set
    End Property

    Friend ReadOnly Property Sections As Dictionary(Of String, Dictionary(Of String, String))
        Get
            Return _sections
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing instead of throwing when the section is absent; the returned map is the live
    ''' one, so edits to it change this object.
    ''' </summary>
    Friend ReadOnly Property Section(ByVal name As String) As Dictionary(Of String, String)
        Get
            If Not _sections.ContainsKey(name) Then
                Return Nothing
            End If
            Return _sections(name)
        End Get
    End Property

    ''' <summary>
    ''' Merges text into the current sections: comment lines and lines that match neither pattern
    ''' are skipped silently, a header opens or reopens a section, and later duplicate keys
    ''' overwrite earlier ones. The text must not be Nothing, because Split is called on it.
    ''' </summary>
    Public Sub ParseText(ByVal text As String)
        Dim currentSection As Dictionary(Of String, String)
        ' Blank lines vanish through RemoveEmptyEntries; vbCrLf is listed before vbCr and vbLf so
        ' a Windows line ending counts as one break.
        Dim lines As String() = text.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim options As RegexOptions = RegexOptions.IgnoreCase
        Dim commentPattern As String = "^\s*(;|#)"
        ' Spaces inside the brackets are trimmed, so "[ Main ]" yields the section name "Main".
        Dim sectionPattern As String = "^\s*\[\s*(.+?)\s*\]\s*$"
        ' The lazy key stops at the first "=", so "a = b = c" gives key "a" and value "b = c". The
        ' value group is greedy, so trailing spaces stay in it, and a line like "key=" with no
        ' value does not match and is dropped.
        Dim keyValuePattern As String = "^\s*(.+?)\s*=\s*(.+)\s*$"
        Dim sectionName As String = Nothing
        currentSection = Nothing
        For Each line As String In lines
            If Not Regex.IsMatch(line, commentPattern, options) Then
                Dim lineMatch As Match = Regex.Match(line, sectionPattern, options)
                If lineMatch.Success Then
                    sectionName = lineMatch.Groups(1).Value
                    ' A repeated header reuses the existing map, so its entries accumulate instead
                    ' of being reset.
                    If Not _sections.ContainsKey(sectionName) Then
                        currentSection = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        _sections(sectionName) = currentSection
                    Else
                        currentSection = _sections(sectionName)
                    End If
                Else
                    lineMatch = Regex.Match(line, keyValuePattern, options)
                    If lineMatch.Success Then
                        ' Only pairs before the first header reach here. They go to the "@" map,
                        ' which is reused when already held, as named sections are.
                        If currentSection Is Nothing Then
                            sectionName = "@"
                            If Not _sections.ContainsKey(sectionName) Then
                                _sections(sectionName) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                            End If
                            currentSection = _sections(sectionName)
                        End If
                        currentSection(lineMatch.Groups(1).Value) = lineMatch.Groups(2).Value
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each inner map is emptied before the outer one, so maps a caller obtained earlier through
    ''' Sections or Section are left empty too.
    ''' </summary>
    Public Sub ClearSections(Optional ByVal collect As Boolean = False)
        For Each sectionEntry As KeyValuePair(Of String, Dictionary(Of String, String)) In _sections
            sectionEntry.Value.Clear()
        Next
        _sections.Clear()
        If collect Then
            GC.Collect()
        End If
    End Sub

    Public Function FindGlobalValue(ByVal key As String) As String
        Return Me.FindValue("@", key)
    End Function

    ''' <summary>
    ''' Checks both levels so a missing section or key yields Nothing; a Nothing section or key
    ''' makes the dictionary throw.
    ''' </summary>
    Public Function FindValue(ByVal section As String, ByVal key As String) As String
        If Not _sections.ContainsKey(section) Then
            Return Nothing
        End If
        If Not _sections(section).ContainsKey(key) Then
            Return Nothing
        End If
        Return _sections(section)(key)
    End Function

    Public Sub PutGlobalValue(ByVal key As String, ByVal newValue As String)
        Me.StoreValue("@", key, newValue)
    End Sub

    ''' <summary>
    ''' Creates the section on first use, so storing into a new name never fails.
    ''' </summary>
    Public Sub StoreValue(ByVal section As String, ByVal key As String, ByVal newValue As String)
        Dim entries As Dictionary(Of String, String)
        If Not _sections.ContainsKey(section) Then
            entries = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            _sections(section) = entries
        Else
            entries = _sections(section)
        End If
        entries(key) = newValue
    End Sub

    Public Sub ParseLine(ByVal line As String)
        ' Accepts one line in the form "[section]key=value" or "key=value". For example, "[db]host
        ' = x" stores "x" under "host" in section "db".
        Dim lineMatch As Match = Regex.Match(line, "^\s*(?:\[(.+?)\]\s*)?(.+?)\s*=\s*(.+)\s*$", RegexOptions.IgnoreCase)
        If lineMatch.Success Then
            Dim sectionName As String = lineMatch.Groups(1).Value
            Dim key As String = lineMatch.Groups(2).Value
            Dim entryValue As String = lineMatch.Groups(3).Value
            ' An unmatched group gives an empty string, and under Option Compare Text, comparing
            ' with Nothing treats it as empty, so a line without a bracket prefix goes to "@".
            If sectionName <> Nothing Then
                Me.StoreValue(sectionName, key, entryValue)
            Else
                Me.StoreValue("@", key, entryValue)
            End If
        End If
    End Sub

    Public Sub RemoveSection(ByVal section As String)
        If _sections.ContainsKey(section) Then
            _sections.Remove(section)
        End If
    End Sub

    Public Sub RemoveGlobalKey(ByVal key As String)
        Me.RemoveKey("@", key)
    End Sub

    Public Sub RemoveKey(ByVal section As String, ByVal key As String)
        If _sections.ContainsKey(section) Then
            If _sections(section).ContainsKey(key) Then
                _sections(section).Remove(key)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Names and keys are copied into arrays first because removing from a Dictionary while
    ''' enumerating it throws.
    ''' </summary>
    Public Sub PruneEmptySections(Optional ByVal removeEmptyValues As Boolean = True)
        If _sections.Count < 1 Then
            Return
        End If
        Dim names(_sections.Count - 1) As String
        _sections.Keys.CopyTo(names, 0)
        For i As Integer = 0 To names.Length - 1
            Dim name As String = names(i)
            If removeEmptyValues Then
                Dim entries As Dictionary(Of String, String) = _sections(name)
                Dim keys(entries.Count - 1) As String
                entries.Keys.CopyTo(keys, 0)
                For Each key As String In keys
                    ' This test is true for both Nothing and empty values, so both are removed.
                    If entries(key) = Nothing Then
                        entries.Remove(key)
                    End If
                Next
            End If
            ' A section is dropped once it holds no entries, including one that was already empty
            ' on entry.
            If _sections(name).Count < 1 Then
                _sections.Remove(name)
            End If
        Next
    End Sub

    Public Sub RemoveEntries(ByVal entryFilter As EntryPredicate)
        Me.RemoveWhere(entryFilter, Nothing)
    End Sub

    Public Sub RemoveSections(ByVal sectionFilter As SectionPredicate)
        Me.RemoveWhere(Nothing, sectionFilter)
    End Sub

    Public Sub RemoveMatching(ByVal entryFilter As EntryPredicate, ByVal sectionFilter As SectionPredicate)
        Me.RemoveWhere(entryFilter, sectionFilter)
    End Sub

    ''' <summary>
    ''' The filters return True to mark a section or an entry for removal.
    ''' </summary>
    Public Sub RemoveWhere(Optional ByVal entryFilter As EntryPredicate = Nothing, Optional ByVal sectionFilter As SectionPredicate = Nothing)
        If _sections.Count < 1 Then
            Return
        End If
        Dim names(_sections.Count - 1) As String
        _sections.Keys.CopyTo(names, 0)
        For i As Integer = 0 To names.Length - 1
            Dim name As String = names(i)
            Dim entries As Dictionary(Of String, String) = _sections(name)
            Dim keys(entries.Count - 1) As String
            entries.Keys.CopyTo(keys, 0)
            ' A matching section is removed whole, and the entry filter is never consulted for it.
            If sectionFilter IsNot Nothing AndAlso sectionFilter(name) Then
                _sections.Remove(name)
            Else
                If entryFilter IsNot Nothing Then
                    For Each key As String In keys
                        If entryFilter(name, key, entries(key)) Then
                            entries.Remove(key)
                        End If
                    Next
                End If
                ' Runs even when entryFilter is Nothing, so any empty section that the section
                ' filter spares is still removed.
                If _sections(name).Count < 1 Then
                    _sections.Remove(name)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the "@" entries first with no header, then each other section in dictionary order.
    ''' Each block ends with a blank line, and values are written as stored, with no escaping.
    ''' </summary>
    Public Function ToIniText(Optional ByVal skipHeader As Boolean = True) As String
        Dim builder As New StringBuilder()
        Dim globalEntries As Dictionary(Of String, String)
        If Not skipHeader Then
            ' A fixed comment header, written only when skipHeader is False.
            builder.AppendLine("# ClsoINI https://ini-home.example/")
            builder.AppendLine()
        End If
        If _sections.ContainsKey("@") Then
            globalEntries = _sections("@")
            For Each entry As KeyValuePair(Of String, String) In globalEntries
                builder.AppendLine(entry.Key & "=" & entry.Value)
            Next
            builder.AppendLine()
        End If
        For Each sectionEntry As KeyValuePair(Of String, Dictionary(Of String, String)) In _sections
            ' Skips "@" here because its entries were already written above without a header.
            If sectionEntry.Key <> "@" Then
                builder.AppendLine("[" & sectionEntry.Key & "]")
                For Each entry As KeyValuePair(Of String, String) In sectionEntry.Value
                    builder.AppendLine(entry.Key & "=" & entry.Value)
                Next
                builder.AppendLine()
            End If
        Next
        Return builder.ToString()
    End Function

    Public Sub SaveToFile(ByVal path As String, Optional ByVal textEncoding As Encoding = Nothing, Optional ByVal skipHeader As Boolean = True)
        If textEncoding Is Nothing Then
            textEncoding = Me.Encoding
        End If
        ' Overwrites any existing file at path.
        File.WriteAllText(path, Me.ToIniText(skipHeader), textEncoding)
    End Sub

    Public Sub SaveToStream(ByVal stream As Stream, Optional ByVal textEncoding As Encoding = Nothing, Optional ByVal skipHeader As Boolean = True)
        If textEncoding Is Nothing Then
            textEncoding = Me.Encoding
        End If
        ' The writer is flushed but not disposed, so the stream stays open; the text is written at
        ' the stream's current position.
        Dim writer As New StreamWriter(stream, textEncoding)
        writer.Write(Me.ToIniText(skipHeader))
        writer.Flush()
    End Sub
End Class
End Namespace
