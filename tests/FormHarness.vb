Imports AccountSwitcher.Forms
Imports IniParsing

''' <summary>
''' Starts MainForm as My.Application does, beside .ini files that the test writes.
''' </summary>
Friend Module FormHarness
    Friend Function IniPath(ByVal name As String) As String
        Return Path.Combine(Application.StartupPath, name)
    End Function

    Friend Sub ResetIniFiles(ParamArray ByVal files As String())
        For Each name In {"setting.ini", "setting-gs.ini", "setting-hs.ini", "setting-zz.ini"}
            File.Delete(IniPath(name))
        Next
        For i As Integer = 0 To files.Length - 1 Step 2
            File.WriteAllText(IniPath(files(i)), files(i + 1))
        Next
    End Sub

    Friend Function StartForm() As MainForm
        MainForm.StartApplication()
        Dim form As New MainForm()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Friend Function ReadIni(ByVal name As String, ByVal key As String) As String
        Return New IniFile(IniPath(name), Nothing, False).FindValue("Setting", key)
    End Function

    ''' <summary>
    ''' Runs action while a timer closes every other window that opens (a MsgBox is modal), and
    ''' gives the number closed.
    ''' </summary>
    Friend Function CloseDialogsDuring(ByVal action As Action) As Integer
        Dim closed As Integer = 0
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each dialog In Application.OpenForms.OfType(Of Form)().Where(Function(f) TypeOf f IsNot MainForm).ToArray()
                                            closed += 1
                                            dialog.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return closed
    End Function

    ''' <summary>
    ''' The bytes of a .lnk file: header, an empty ID list, and LinkInfo with LocalBasePath and
    ''' CommonPathSuffix.
    ''' </summary>
    Friend Function ShortcutBytes(ByVal basePath As String, ByVal suffix As String) As Byte()
        Dim stream As New MemoryStream()
        Dim writer As New BinaryWriter(stream)
        Dim pathBytes As Byte() = Text.Encoding.Default.GetBytes(basePath & vbNullChar)
        Dim suffixBytes As Byte() = Text.Encoding.Default.GetBytes(suffix & vbNullChar)
        writer.Write(&H4C)
        writer.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
        writer.Write(3)
        writer.Write(New Byte(51) {})
        writer.Write(CShort(2))
        writer.Write(CShort(0))
        For Each field In {&H1C + pathBytes.Length + suffixBytes.Length, &H1C, 1, 0, &H1C, 0, &H1C + pathBytes.Length}
            writer.Write(field)
        Next
        writer.Write(pathBytes)
        writer.Write(suffixBytes)
        Return stream.ToArray()
    End Function
End Module
