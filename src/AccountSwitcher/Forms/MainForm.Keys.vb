' Maps unmodified function keys, Escape and the digit keys 1 to 4 to form actions: opening or
' reloading the current tab's page, running the page script, revealing the selected wallpaper
' file, reloading wallpapers, toggling hide context, maximizing, closing and picking a tab.
' HandleKeyDown and HandlePreviewKeyDown repeat the same mapping, while the preview handler also
' takes Enter, the arrow keys and Ctrl+Tab. Both index _browsers, _accountLists, _pageUrls and
' _webExt._selectedWallpapers by the selected tab index, so tabs 0 to 2 need an entry in each.
' StepSelection moves between tabs with wraparound.
Namespace AccountSwitcher.Forms
Partial Friend Class MainForm
	Inherits Form

	''' <summary>
	''' Indexed by tab number 0 to 2, parallel to _accountLists and _pageUrls.
	''' </summary>
	Private _browsers As BrowserControls.WebBrowserEvents()
	Private _accountLists As ListBox()
	Private _webExt As TalriTra.WebExt

	Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

		' shortcuts only work without modifier keys
		If GetKeyModifiers(e) <> Keys.None Then
			Exit Sub
		End If

		Select Case GetKeyCode(e)

		Case Keys.F1 ' open the page of the current tab
			Dim tab As Integer = GetTabSelectedIndex(GetTabControl(Me))
			' Tabs 0 to 2 each have their own browser and start URL, tab 3 uses WebBrowserExt4
			' with the about page, and any higher index does nothing.
			If tab < 3 Then
				_browsers(tab).Navigate(_pageUrls(tab))
			ElseIf tab = 3 Then
				WebBrowserExt4.Navigate(_aboutUrl)
			End If

		Case Keys.F2
			Call ApplyPageScript()

		Case Keys.F3 ' open the selected wallpaper
			Dim tab As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If tab < 3 Then
				' The stored wallpaper path is revealed only when the file still exists.
				If FileExists(_webExt._selectedWallpapers(tab)) Then
					ShellLinks.ShellLinkHelper.OpenFolderAndSelect(_webExt._selectedWallpapers(tab))
				End If
			End If

		Case Keys.F8
			Call _webExt.LoadWallpaperFiles()
			Call PlayBeep()

		Case Keys.F5 ' reload
			' F5 is ignored while any of the three account lists has focus; otherwise the current
			' browser reloads its own URL.
			If IsControlFocused(GetFirstListBox(Me)) Then
				Exit Sub
			End If
			If IsControlFocused(GetSecondListBox(Me)) Then
				Exit Sub
			End If
			If IsControlFocused(GetThirdListBox(Me)) Then
				Exit Sub
			End If
			Dim tab As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If tab < 3 Then
				_browsers(tab).Navigate(_browsers(tab).Url)
			End If

		Case Keys.F6
			Dim tab As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If tab < 3 Then
				FocusControl(_accountLists(tab))
			End If

		Case Keys.F4
			Call ToggleHideContext()

		Case Keys.F11
			' Bounds are stored before the window flips between Maximized and Normal.
			Call StoreWindowBounds()
			SetWindowState(Me, If(GetWindowState(Me) = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized))

		Case Keys.Escape
			Call CloseWindow(Me)

		Case Keys.D1
			SetTabSelectedIndex(GetTabControl(Me), 0)
		Case Keys.D2
			SetTabSelectedIndex(GetTabControl(Me), 1)
		Case Keys.D3
			SetTabSelectedIndex(GetTabControl(Me), 2)
		Case Keys.D4
			SetTabSelectedIndex(GetTabControl(Me), 3)

		End Select

	End Sub

	Private Sub HandlePreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)

		Dim tab As Integer = GetTabSelectedIndex(GetTabControl(Me))

		' Modifier-free keys mirror HandleKeyDown, and most cases call SetIsInputKey before
		' acting.
		If GetPreviewModifiers(e) = Keys.None Then
			Select Case GetPreviewKeyCode(e)

			Case Keys.F1
				SetIsInputKey(e, True)
				If tab < 3 Then
					_browsers(tab).Navigate(_pageUrls(tab))
				ElseIf tab = 3 Then
					WebBrowserExt4.Navigate(_aboutUrl)
				End If

			Case Keys.F2
				SetIsInputKey(e, True)
				Call ApplyPageScript()

			Case Keys.F3
				If tab < 3 Then
					SetIsInputKey(e, True)
					If FileExists(_webExt._selectedWallpapers(tab)) Then
						ShellLinks.ShellLinkHelper.OpenFolderAndSelect(_webExt._selectedWallpapers(tab))
					End If
				End If

			Case Keys.F4
				SetIsInputKey(e, True)
				Call ToggleHideContext()

			Case Keys.F5
				If tab < 3 Then
					SetIsInputKey(e, True)
					_browsers(tab).Navigate(_browsers(tab).Url)
				End If

			Case Keys.F6
				If tab < 3 Then
					FocusControl(_accountLists(tab))
				End If

			Case Keys.F8
				SetIsInputKey(e, True)
				Call _webExt.LoadWallpaperFiles()
				Call PlayBeep()

			Case Keys.F11
				SetIsInputKey(e, True)
				Call StoreWindowBounds()
				SetWindowState(Me, If(GetWindowState(Me) = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized))

			Case Keys.Escape
				Call CloseWindow(Me)

			Case Keys.D1
				SetTabSelectedIndex(GetTabControl(Me), 0)
			Case Keys.D2
				SetTabSelectedIndex(GetTabControl(Me), 1)
			Case Keys.D3
				SetTabSelectedIndex(GetTabControl(Me), 2)
			Case Keys.D4
				SetTabSelectedIndex(GetTabControl(Me), 3)

			Case Keys.Enter
				If tab < 3 Then
					' form fields in the page keep the key themselves
					Dim tags As String() = {"INPUT", "TEXTAREA", "SELECT", "BUTTON"}
					' Reads the tag of the focused element in the page; when it is not a form
					' field, focus moves to the tab's account list and Enter is sent again so the
					' list receives it.
					Dim tagName As String = GetElementTagName(GetActiveElement(GetBrowserDocument(_browsers(tab))))
					If Not tags.Contains(tagName) Then
						SetIsInputKey(e, True)
						FocusControl(_accountLists(tab))
						SendKeystrokes("{ENTER}")
					End If
				End If

			Case Keys.Up, Keys.Down
				If tab < 3 Then
					Dim tags As String() = {"INPUT", "TEXTAREA", "SELECT", "BUTTON"}
					Dim tagName As String = GetElementTagName(GetActiveElement(GetBrowserDocument(_browsers(tab))))
					If Not tags.Contains(tagName) Then
						SetIsInputKey(e, True)
						FocusControl(_accountLists(tab))
						' The same arrow key is sent again after the list takes focus.
						SendKeystrokes(If(GetPreviewKeyCode(e) = Keys.Up, "{UP}", "{DOWN}"))
					End If
				End If

			End Select
		End If

		' Ctrl+Tab and Ctrl+Shift+Tab switch tabs
		If GetPreviewCtrlPressed(e) And GetPreviewShiftPressed(e) And GetPreviewKeyCode(e) = Keys.Tab Then
			SetIsInputKey(e, True)
			If tab < 3 Then
				FocusControl(_accountLists(tab))
			End If
			StepSelection(True)
		ElseIf GetPreviewCtrlPressed(e) And GetPreviewKeyCode(e) = Keys.Tab Then
			SetIsInputKey(e, True)
			If tab < 3 Then
				FocusControl(_accountLists(tab))
			End If
			StepSelection(False)
		End If

	End Sub

	' selects the previous (backward = True) or next tab, wrapping around
	Private Sub StepSelection(Optional ByVal backward As Boolean = False)

		If backward Then
			' Example with 4 tabs: from index 0, 0 - 1 is below 0, so index 3 is selected.
			SetTabSelectedIndex(GetTabControl(Me), If(GetTabSelectedIndex(GetTabControl(Me)) - 1 < 0, GetTabCount(GetTabControl(Me)) - 1, GetTabSelectedIndex(GetTabControl(Me)) - 1))
		Else
			' Example with 4 tabs: from index 3 the selection wraps to 0, otherwise it moves up by
			' one.
			SetTabSelectedIndex(GetTabControl(Me), If(GetTabSelectedIndex(GetTabControl(Me)) = GetTabCount(GetTabControl(Me)) - 1, 0, GetTabSelectedIndex(GetTabControl(Me)) + 1))
		End If

	End Sub

End Class
End Namespace
