Namespace AccountSwitcher.Forms
Partial Friend Class MainForm
	Inherits Form

	Private _browsers As BrowserControls.WebBrowserEvents()
	Private _accountLists As ListBox()
	Private _webExt As TalriTra.WebExt

	Private Sub HandleKeyDown(ByVal e As Object, ByVal o As KeyEventArgs)

		' shortcuts only work without modifier keys
		If GetKeyModifiers(o) <> Keys.None Then
			Exit Sub
		End If

		Select Case GetKeyCode(o)

		Case Keys.F1 ' open the page of the current tab
			Dim s As Integer = GetTabSelectedIndex(GetTabControl(Me))
			' Only tabs 0 to 2 index the per-account arrays. Tab 3 uses the fourth browser and the
			' about address, and a higher index does nothing.
			If s < 3 Then
				_browsers(s).Navigate(_pageUrls(s))
			ElseIf s = 3 Then
				WebBrowserExt4.Navigate(_aboutUrl)
			End If

		Case Keys.F2
			Call ApplyPageScript()

		Case Keys.F3 ' open the selected wallpaper
			Dim s As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If s < 3 Then
				' The stored wallpaper path is forwarded only if that file exists.
				If FileExists(_webExt._selectedWallpapers(s)) Then
					ShellLinks.ShellLinkHelper.OpenFolderAndSelect(_webExt._selectedWallpapers(s))
				End If
			End If

		Case Keys.F8
			Call _webExt.LoadWallpaperFiles()
			Call PlayBeep()

		Case Keys.F5 ' reload
			If IsControlFocused(GetFirstListBox(Me)) Then
				Exit Sub
			End If
			If IsControlFocused(GetSecondListBox(Me)) Then
				Exit Sub
			End If
			If IsControlFocused(GetThirdListBox(Me)) Then
				Exit Sub
			End If
			Dim s As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If s < 3 Then
				_browsers(s).Navigate(_browsers(s).Url)
			End If

		Case Keys.F6
			Dim s As Integer = GetTabSelectedIndex(GetTabControl(Me))
			If s < 3 Then
				FocusControl(_accountLists(s))
			End If

		Case Keys.F4
			Call ToggleHideContext()

		Case Keys.F11
			Call StoreWindowBounds()
			' A window that is not maximized, including a minimized one, becomes maximized.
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

	Private Sub HandlePreviewKeyDown(ByVal e As Object, ByVal o As PreviewKeyDownEventArgs)

		' The index is read once, so after a tab step below, focus still goes to the entry of the
		' tab that was selected before the step.
		Dim s As Integer = GetTabSelectedIndex(GetTabControl(Me))

		If GetPreviewModifiers(o) = Keys.None Then
			Select Case GetPreviewKeyCode(o)

			Case Keys.F1
				SetIsInputKey(o, True)
				If s < 3 Then
					_browsers(s).Navigate(_pageUrls(s))
				ElseIf s = 3 Then
					WebBrowserExt4.Navigate(_aboutUrl)
				End If

			Case Keys.F2
				SetIsInputKey(o, True)
				Call ApplyPageScript()

			Case Keys.F3
				If s < 3 Then
					SetIsInputKey(o, True)
					If FileExists(_webExt._selectedWallpapers(s)) Then
						ShellLinks.ShellLinkHelper.OpenFolderAndSelect(_webExt._selectedWallpapers(s))
					End If
				End If

			Case Keys.F4
				SetIsInputKey(o, True)
				Call ToggleHideContext()

			Case Keys.F5
				If s < 3 Then
					SetIsInputKey(o, True)
					_browsers(s).Navigate(_browsers(s).Url)
				End If

			Case Keys.F6
				If s < 3 Then
					FocusControl(_accountLists(s))
				End If

			Case Keys.F8
				SetIsInputKey(o, True)
				Call _webExt.LoadWallpaperFiles()
				Call PlayBeep()

			Case Keys.F11
				SetIsInputKey(o, True)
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
				If s < 3 Then
					' form fields in the page keep the key themselves
					Dim tags As String() = {"INPUT", "TEXTAREA", "SELECT", "BUTTON"}
					Dim tagName As String = GetElementTagName(GetActiveElement(GetBrowserDocument(_browsers(s))))
					' Enter goes to the account entry only when the page's focused element is not
					' a form field.
					If Not tags.Contains(tagName) Then
						SetIsInputKey(o, True)
						FocusControl(_accountLists(s))
						SendKeystrokes("{ENTER}")
					End If
				End If

			Case Keys.Up, Keys.Down
				If s < 3 Then
					Dim tags As String() = {"INPUT", "TEXTAREA", "SELECT", "BUTTON"}
					Dim tagName As String = GetElementTagName(GetActiveElement(GetBrowserDocument(_browsers(s))))
					' Arrow keys are moved to the account entry only when the page's focused
					' element is not a form field.
					If Not tags.Contains(tagName) Then
						SetIsInputKey(o, True)
						FocusControl(_accountLists(s))
						SendKeystrokes(If(GetPreviewKeyCode(o) = Keys.Up, "{UP}", "{DOWN}"))
					End If
				End If

			End Select
		End If

		' Ctrl+Tab and Ctrl+Shift+Tab switch tabs
		If GetPreviewCtrlPressed(o) And GetPreviewShiftPressed(o) And GetPreviewKeyCode(o) = Keys.Tab Then
			SetIsInputKey(o, True)
			If s < 3 Then
				FocusControl(_accountLists(s))
			End If
			StepSelection(True)
		ElseIf GetPreviewCtrlPressed(o) And GetPreviewKeyCode(o) = Keys.Tab Then
			SetIsInputKey(o, True)
			If s < 3 Then
				FocusControl(_accountLists(s))
			End If
			StepSelection(False)
		End If

	End Sub

	' selects the previous (e = True) or next tab, wrapping around
	Private Sub StepSelection(Optional ByVal e As Boolean = False)

		If e Then
			' Stepping back from the first tab wraps to the last. With 4 tabs, index 0 becomes 3.
			SetTabSelectedIndex(GetTabControl(Me), If(GetTabSelectedIndex(GetTabControl(Me)) - 1 < 0, GetTabCount(GetTabControl(Me)) - 1, GetTabSelectedIndex(GetTabControl(Me)) - 1))
		Else
			' Stepping forward from the last tab wraps to the first. With 4 tabs, index 3 becomes
			' 0.
			SetTabSelectedIndex(GetTabControl(Me), If(GetTabSelectedIndex(GetTabControl(Me)) = GetTabCount(GetTabControl(Me)) - 1, 0, GetTabSelectedIndex(GetTabControl(Me)) + 1))
		End If

	End Sub

End Class
End Namespace
