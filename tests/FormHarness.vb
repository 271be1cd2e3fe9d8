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
End Module
