Imports AccountSwitcher.Forms
Imports Microsoft.Win32

Public Class MainFormTests
    ''' <summary>
    ''' Registry key and value name used only by the region test; the Finally block removes the
    ''' value again.
    ''' </summary>
    Private Const GenshinKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\Genshin Impact"
    Private Const GlobalLogin As String = "MIHOYOSDK_ADL_PROD_OVERSEA_h1158948810"

    ''' <summary>
    ''' Calls the protected Control.OnKeyDown through reflection, so the form's key handling runs
    ''' without a real keystroke, and DoEvents lets any close that results take effect.
    ''' </summary>
    Private Shared Sub PressKey(ByVal form As MainForm, ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {New KeyEventArgs(key)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub FirstStartWritesDefaults()
        ResetIniFiles()
        Dim form As MainForm = StartForm()
        Assert.Matches("^AccountSwitcher v\d+\.\d+\.\d+$", form.Text)
        Assert.Equal(4, form.TabControl1.TabCount)
        ' A first start with no stored settings writes width 708, height 660 and tab 0 to
        ' setting.ini.
        Assert.Equal({"708", "660", "0"}, {ReadIni("setting.ini", "PosW"), ReadIni("setting.ini", "PosH"), ReadIni("setting.ini", "LastTab")})
        form.Close()
        ' These per-tab files are checked only after Close, which is when their defaults have been
        ' written.
        For Each name In {"setting-gs.ini", "setting-hs.ini", "setting-zz.ini"}
            Assert.Equal({"INT", "1", "0", "0"}, {ReadIni(name, "Local"), ReadIni(name, "ExecWithAcc"), ReadIni(name, "ExecWithTsk"), ReadIni(name, "ExecWithCls")})
        Next
    End Sub

    <Fact>
    Public Sub AccountListFollowsAccSortAndMarksAccLast()
        ' AccSort lists "b,a,x" while the data holds a, b and c, so the list should show b and a
        ' in that order, drop the unknown x and append c; AccLast "a" chooses the selection.
        ResetIniFiles("setting-gs.ini", "[Data]" & vbLf & "a=1" & vbLf & "b=2" & vbLf & "c=3" & vbLf & "[Time]" & vbLf & "a=2026-01-02 10:00" & vbLf & "[Setting]" & vbLf & "AccSort=b,a,x" & vbLf & "AccLast=a",
                      "setting-hs.ini", "[Data]" & vbLf & "z=1" & vbLf & "[Setting]" & vbLf & "AccLast=q",
                      "setting-zz.ini", "[Setting]" & vbLf & "AccSort=gone")
        Dim form As MainForm = StartForm()
        Assert.Equal({"b", "a", "c"}, form.ListBox1.Items.Cast(Of String)().ToArray())
        Assert.Equal("a", form.ListBox1.SelectedItem)
        ' AccLast "q" in setting-hs.ini names no account, so the second list starts with no
        ' selection.
        Assert.Equal(-1, form.ListBox2.SelectedIndex)
        form.Close()
        ' On close, AccSort is rewritten in the shown order, an AccLast with no match is stored
        ' empty, and an AccSort with no accounts behind it is removed.
        Assert.Equal("b,a,c", ReadIni("setting-gs.ini", "AccSort"))
        Assert.Contains("AccLast=", File.ReadAllLines(IniPath("setting-hs.ini")))
        Assert.Null(ReadIni("setting-zz.ini", "AccSort"))
    End Sub

    <Fact>
    Public Sub WindowLayoutFallsBackAndKeepsPosition()
        ResetIniFiles("setting.ini", "[Setting]" & vbLf & "PosW=150" & vbLf & "PosH=500" & vbLf & "PosX=-32000" & vbLf & "PosY=40")
        Dim form As MainForm = StartForm()
        ' PosW 150 is replaced by the 708 default while PosH 500 is kept, and the stored PosW is
        ' that fallback.
        Assert.Equal({708, 500, 40}, {form.Width, form.Height, form.Left})
        Dim top As Integer = form.Top
        form.Close()
        Assert.Equal({"708", top.ToString()}, {ReadIni("setting.ini", "PosW"), ReadIni("setting.ini", "PosX")})
    End Sub

    <Fact>
    Public Sub LastTabIsRestoredAndStored()
        ResetIniFiles("setting.ini", "[Setting]" & vbLf & "LastTab=2")
        Dim form As MainForm = StartForm()
        ' LastTab picks the starting tab, and the tab showing at close is stored back.
        Assert.Equal(2, form.TabControl1.SelectedIndex)
        form.TabControl1.SelectedIndex = 1
        form.Close()
        Assert.Equal("1", ReadIni("setting.ini", "LastTab"))
        ' A LastTab value that is not a number falls back to the first tab.
        ResetIniFiles("setting.ini", "[Setting]" & vbLf & "LastTab=x")
        form = StartForm()
        Assert.Equal(0, form.TabControl1.SelectedIndex)
        Assert.Matches(" v\d+\.\d+\.\d+$", form.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub RegionNeedsTheLoginValue()
        ' Local=cn shows as RadioButton2; choosing RadioButton1 writes "INT" at once, before the
        ' form closes.
        ResetIniFiles("setting-gs.ini", "[Setting]" & vbLf & "Local=cn")
        Registry.SetValue(GenshinKey, GlobalLogin, "x")
        Try
            Dim form As MainForm = StartForm()
            Assert.True(form.RadioButton2.Checked)
            form.RadioButton1.Checked = True
            Assert.Equal("INT", ReadIni("setting-gs.ini", "Local"))
            ' With the file deleted, the failed switch back to RadioButton2 should show one
            ' dialog, keep RadioButton1 and write nothing, so the file stays absent.
            File.Delete(IniPath("setting-gs.ini"))
            Assert.Equal(1, CloseDialogsDuring(Sub() form.RadioButton2.Checked = True))
            Assert.True(form.RadioButton1.Checked)
            Assert.False(File.Exists(IniPath("setting-gs.ini")))
            form.Close()
        Finally
            Registry.CurrentUser.OpenSubKey("SOFTWARE\lanraRa\Genshin Impact", True).DeleteValue(GlobalLogin)
        End Try
    End Sub

    <Fact>
    Public Sub OptionBoxesShowAndStoreTheirValues()
        ' "yes" counts as checked, and on tab 1 a box writes "1" to setting-hs.ini as soon as it
        ' changes.
        ResetIniFiles("setting-gs.ini", "[Setting]" & vbLf & "ExecWithTsk=yes")
        Dim form As MainForm = StartForm()
        Assert.True(form.CheckBox2.Checked)
        form.TabControl1.SelectedIndex = 1
        form.CheckBox6.Checked = True
        Assert.Equal("1", ReadIni("setting-hs.ini", "ExecWithCls"))
        form.Close()
    End Sub

    <Fact>
    Public Sub KeysAndButtonsRunCommands()
        ResetIniFiles()
        Dim form As MainForm = StartForm()
        ' Digit keys select tabs by number, so 3 selects index 2, while Ctrl+1 leaves the tab
        ' unchanged.
        PressKey(form, Keys.D3)
        Assert.Equal(2, form.TabControl1.SelectedIndex)
        PressKey(form, Keys.D1 Or Keys.Control)
        Assert.Equal(2, form.TabControl1.SelectedIndex)
        form.TabControl1.SelectedIndex = 1
        form.TextBox2.Focus()
        ' Button14 on tab 1 moves focus from the text box to ListBox2, and Escape closes and
        ' disposes the form.
        form.Button14.PerformClick()
        Assert.True(form.ListBox2.Focused)
        PressKey(form, Keys.Escape)
        Assert.True(form.IsDisposed)
    End Sub
End Class

Public Class PageTests
    ''' <summary>
    ''' Invokes a non-public event handler by name; reflection copies ByRef arguments back into
    ''' args, so the last element returns the handler's cancel flag.
    ''' </summary>
    Private Shared Function RaiseBrowserEvent(ByVal browser As BrowserControls.WebBrowserEvents, ByVal name As String, ByVal args As Object()) As Boolean
        GetType(BrowserControls.WebBrowserEvents).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(browser, args)
        Return CBool(args(args.Length - 1))
    End Function

    <Fact>
    Public Sub PagesGetWebExtAndLinksAreKeptOut()
        ResetIniFiles()
        Dim form As MainForm = StartForm()
        Dim browsers = {form.WebBrowserExt1, form.WebBrowserExt2, form.WebBrowserExt3}
        Assert.IsType(Of TalriTra.WebExt)(browsers(0).ObjectForScripting)
        ' All three pages share one WebExt object for scripting.
        Assert.All(browsers, Sub(b) Assert.Same(browsers(0).ObjectForScripting, b.ObjectForScripting))
        Assert.All({"index.htm", "sas.htm", "zzz.htm"}, Sub(page) Assert.True(File.Exists(Path.Combine(Application.StartupPath, "html", page))))
        ' A new-window request for a file URL on the fourth browser must be cancelled.
        Assert.True(RaiseBrowserEvent(form.WebBrowserExt4, "OnNewWindow3", {"file:///etc/hosts", False}))
        form.Close()
    End Sub

    <Fact>
    Public Sub NavigatingHandlersCancel()
        Dim browser As New BrowserControls.WebBrowserEvents()
        Dim seen As String = Nothing
        ' The handler records the URL and target frame and sets Cancel, which must come back
        ' through the cancel argument.
        AddHandler browser.Navigating, Sub(sender, e)
                                           seen = e.Url & " " & e.TargetFrame
                                           e.Cancel = True
                                       End Sub
        Assert.True(RaiseBrowserEvent(browser, "OnBeforeNavigate2", {"https://site.example/", "top", False}))
        Assert.Equal("https://site.example/ top", seen)
        browser.FeatureEnabled = False
        Assert.False(browser.FeatureEnabled)
    End Sub
End Class
