' Loads settings and account lists when the form opens, saves them on close, and owner-draws each
' account list item with its stored time. OnFormLoad fills the per-tab arrays _accountSettings,
' _browsers and _accountLists, which the draw handlers and FocusAccountList index by tab position
' 0 to 2. It then restores the tab that SaveLastTab wrote to the "Setting" section. Each draw
' handler makes the item at that tab's _lastAccountIndexes entry bold and recolored, and appends
' the time read from the tab's "Time" section. Option Compare Text makes string comparisons in
' this file ignore case.
Option Compare Text

Imports BrowserControls
Imports IniParsing

Namespace AccountSwitcher.Forms
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces _pageUrls with three fixed pages only when WebOnline parses as an integer above
    ''' zero. A missing, non-numeric, zero or negative value leaves the existing list as it was.
    ''' </summary>
    Private Sub ApplyWebOnlineSetting()
        Dim webOnline As String
        Dim num As Integer

        webOnline = ResolveText(_settings, "Setting", "WebOnline")
        ' Comparing a String to Nothing with = treats Nothing as an empty string, so an empty
        ' value also exits here.
        If (webOnline = Nothing) Then Exit Sub
        If ((Not Integer.TryParse(webOnline, num))) Then Exit Sub
        If (num <= 0) Then Exit Sub

        _pageUrls = New String() {"https://web.switcher.example/apps/mas/index.htm",
                    "https://web.switcher.example/apps/mas/sas.htm",
                    "https://web.switcher.example/apps/mas/zzz.htm"
                    }
    End Sub

    Private Sub OnFormLoad(sender As Object, e As EventArgs)
        Dim lastTab As Integer?

        LoadSettings()
        LoadSettingsStores()

        ' These three arrays are indexed by tab position (0 to 2), in step with
        ' _lastAccountIndexes, so their order must match the tab order.
        _accountSettings = New IniFile() {_genshinSettings, _starRailSettings, _zenlessSettings}
        _browsers = New WebBrowserEvents() {Me.WebBrowserExt1, Me.WebBrowserExt2, Me.WebBrowserExt3}
        _accountLists = New ListBox() {Me.ListBox1, Me.ListBox2, Me.ListBox3}

        ApplyWebOnlineSetting()
        LoadAccountList()
        InitializeWebExtensions()
        RestoreWindowLayout()
        LoadSettingsControls()

        lastTab = ParseInteger(ResolveText(_settings, "Setting", "LastTab"))

        ' Only 0 to 3 is applied. For example, a stored "5" or unparsable text leaves whatever tab
        ' the designer selected.
        If (lastTab.HasValue) Then
            If (lastTab.Value < 4) Then
                If (lastTab.Value >= 0) Then
                    Me.TabControl1.SelectedIndex = lastTab.Value
                End If
            End If
        End If

        ' Cleared only after every load step above and the tab restore have run.
        _ignoreEvents = False
        Me.Text = Me.Text & " v" & My.Application.Info.Version.ToString(3)

        WebBrowserExt4.Navigate(_aboutUrl)
    End Sub

    ''' <summary>
    ''' Persists the account order first, then the settings files.
    ''' </summary>
    Private Sub SaveOnFormClosing(sender As Object, e As FormClosingEventArgs)
        SaveAccountSortOrder()
        SaveSettingsFiles()
    End Sub

    Private Sub FocusAccountList(sender As Object, e As EventArgs)
        Dim page As Integer

        page = TabControl1.SelectedIndex
        ' Tabs at index 3 and above have no entry in _accountLists, so focusing is skipped for
        ' them.
        If page < 3 Then
            _accountLists(page).Focus()
        End If
    End Sub

    Private Sub SaveLastTab(sender As Object, e As EventArgs)
        StoreTextValues(_settings, "Setting", "LastTab", TabControl1.SelectedIndex.ToString)
    End Sub

    ''' <summary>
    ''' Gives the form a default IME mode of OnHalf instead of the base default.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultImeMode As System.Windows.Forms.ImeMode
        Get
            Return System.Windows.Forms.ImeMode.OnHalf
        End Get
    End Property

    ''' <summary>
    ''' Draws from the list of the currently selected tab rather than from sender. The item text,
    ''' highlight index and time section all follow TabControl1.SelectedIndex.
    ''' </summary>
    Private Sub DrawSelectedTabItem(sender As Object, e As DrawItemEventArgs)
        Dim DrawText As String
        Dim DrawTime As Date
        Dim textColor As Color
        Dim DrawFont As System.Drawing.Font
        Dim i As Integer

        e.DrawBackground()
        i = TabControl1.SelectedIndex
        DrawFont = e.Font
        textColor = e.ForeColor

        ' Index is -1 when there is no item to draw. The background is already painted before this
        ' exit.
        If Not (e.Index > -1) Then Exit Sub

        ' The item whose index equals this tab's entry in _lastAccountIndexes is drawn bold in
        ' the highlight color.
        If (e.Index = _lastAccountIndexes(i)) Then
            ' Font objects cannot be changed, so a bold copy is made here; it is disposed after
            ' drawing.
            DrawFont = New System.Drawing.Font(DrawFont, FontStyle.Bold)
            textColor = Color.FromArgb(255, 10, 168)
        End If

        If (_accountLists(i).Items.Count < 0) Then Exit Sub

        DrawText = _accountLists(i).Items(e.Index).ToString()

        DrawTime = Nothing
        ' If the time is missing or unparsable, TryParse leaves DrawTime at Date.MinValue. Under
        ' en-US the item then shows, for example, "acct1 = 1/1/0001 12:00 AM".
        DateTime.TryParse(ResolveText(_accountSettings(i), "Time", DrawText), DrawTime)

        Using brush As New SolidBrush(textColor)
            e.Graphics.DrawString(DrawText & " = " & DrawTime.ToString("g"), DrawFont, brush, e.Bounds)
        End Using
        ' Only the bold copy made above is disposed; e.Font belongs to the list and must stay
        ' alive.
        If DrawFont IsNot e.Font Then DrawFont.Dispose()
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Same drawing as DrawSelectedTabItem, but always uses tab 0's list, settings file and
    ''' highlight index.
    ''' </summary>
    Private Sub DrawGenshinItem(sender As Object, e As DrawItemEventArgs)
        Dim DrawText As String
        Dim DrawTime As Date
        Dim textColor As Color
        Dim DrawFont As System.Drawing.Font

        e.DrawBackground()
        DrawFont = e.Font
        textColor = e.ForeColor

        If Not (e.Index > -1) Then Exit Sub

        If (e.Index = _lastAccountIndexes(0)) Then
            DrawFont = New System.Drawing.Font(DrawFont, FontStyle.Bold)
            textColor = Color.FromArgb(255, 10, 168)
        End If

        DrawText = _accountLists(0).Items(e.Index).ToString()

        DrawTime = Nothing
        DateTime.TryParse(ResolveText(_accountSettings(0), "Time", DrawText), DrawTime)

        Using brush As New SolidBrush(textColor)
            e.Graphics.DrawString(DrawText & " = " & DrawTime.ToString("g"), DrawFont, brush, e.Bounds)
        End Using
        If DrawFont IsNot e.Font Then DrawFont.Dispose()
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Same drawing as DrawGenshinItem, fixed to tab 1's list, settings file and highlight index.
    ''' </summary>
    Private Sub DrawStarRailItem(sender As Object, e As DrawItemEventArgs)
        Dim DrawText As String
        Dim DrawTime As Date
        Dim textColor As Color
        Dim DrawFont As System.Drawing.Font

        e.DrawBackground()
        DrawFont = e.Font
        textColor = e.ForeColor

        If Not (e.Index > -1) Then Exit Sub

        If (e.Index = _lastAccountIndexes(1)) Then
            DrawFont = New System.Drawing.Font(DrawFont, FontStyle.Bold)
            textColor = Color.FromArgb(255, 10, 168)
        End If

        DrawText = _accountLists(1).Items(e.Index).ToString()

        DrawTime = Nothing
        DateTime.TryParse(ResolveText(_accountSettings(1), "Time", DrawText), DrawTime)

        Using brush As New SolidBrush(textColor)
            e.Graphics.DrawString(DrawText & " = " & DrawTime.ToString("g"), DrawFont, brush, e.Bounds)
        End Using
        If DrawFont IsNot e.Font Then DrawFont.Dispose()
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Same drawing fixed to tab 2. Its Handles clause binds it to ListBox3.DrawItem.
    ''' </summary>
    Private Sub DrawZenlessItem(sender As Object, e As DrawItemEventArgs) Handles ListBox3.DrawItem
        Dim DrawText As String
        Dim DrawTime As Date
        Dim textColor As Color
        Dim DrawFont As System.Drawing.Font

        e.DrawBackground()
        DrawFont = e.Font
        textColor = e.ForeColor

        If Not (e.Index > -1) Then Exit Sub

        If (e.Index = _lastAccountIndexes(2)) Then
            DrawFont = New System.Drawing.Font(DrawFont, FontStyle.Bold)
            textColor = Color.FromArgb(255, 10, 168)
        End If

        DrawText = _accountLists(2).Items(e.Index).ToString()

        DrawTime = Nothing
        DateTime.TryParse(ResolveText(_accountSettings(2), "Time", DrawText), DrawTime)

        Using brush As New SolidBrush(textColor)
            e.Graphics.DrawString(DrawText & " = " & DrawTime.ToString("g"), DrawFont, brush, e.Bounds)
        End Using
        If DrawFont IsNot e.Font Then DrawFont.Dispose()
        e.DrawFocusRectangle()
    End Sub
End Class
End Namespace
