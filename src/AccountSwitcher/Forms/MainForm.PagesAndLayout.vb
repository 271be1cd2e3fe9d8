' Keeps the first three browser tabs and the window layout in step with INI-backed settings.
' ToggleHideContext and OnDocumentCompleted set or clear the "hide" class on each page's "main"
' element, and the "HideContext" setting carries that state across page loads. The navigation
' handlers cancel every in-browser navigation and hand http or https targets to StartProcess. The
' window size and position are read from _settings by RestoreWindowLayout and written back by
' StoreWindowBounds on resize and show; LoadSettings creates _settings first. LoadSettingsStores
' fills three further stores, seeding any store with no file with defaults.
Option Compare Text

Namespace AccountSwitcher.Forms
    Partial Friend Class MainForm
        Inherits Form

        Private Sub ToggleHideContext()
            Dim hideClass As String
            Dim contextText As String
            Dim index As Integer
            Dim mainElement As HtmlElement
            Dim contextValue As Integer

            ' Only tabs 0 to 2 have browsers in _browsers, so a higher tab index leaves the method
            ' at once.
            index = GetTabSelectedIndex(GetTabControl(Me))
            If index >= 3 Then
                Exit Sub
            End If
            If GetBrowserReadyState(_browsers(index)) <> WebBrowserReadyState.Complete Then
                Exit Sub
            End If
            mainElement = FindElementById(GetBrowserDocument(_browsers(index)), "main")
            If mainElement Is Nothing Then
                Exit Sub
            End If

            ' Flips the class: if "main" currently reads "hide" the new class is empty, otherwise
            ' it becomes "hide".
            hideClass = If(CompareStrings(ReadElementAttribute(mainElement, "className"), "hide", True) = 0, "", "hide")
            contextText = ResolveText(_settings, "Setting", "HideContext")
            ' The setting is rewritten only when it already holds an integer, so a missing or
            ' non-numeric value stays as it is. For example, a page showing "hide" gives hideClass
            ' "" and stores 0.
            If CompareStrings(contextText, Nothing, True) <> 0 AndAlso Integer.TryParse(contextText, contextValue) Then
                contextValue = If(CompareStrings(hideClass, "hide", True) = 0, 1, 0)
                StoreTextValues(_settings, "Setting", "HideContext", ConvertIntToText(contextValue))
            End If

            ' index is reused as the loop counter, and the new class goes to all three browsers,
            ' not just the selected one. A browser that is not complete is skipped, and any
            ' exception, such as one with no "main" element, only beeps and moves on to the next
            ' browser.
            For index = 0 To 2
                Try
                    If GetBrowserReadyState(_browsers(index)) = WebBrowserReadyState.Complete Then
                        WriteElementAttribute(FindElementById(GetBrowserDocument(_browsers(index)), "main"), "className", hideClass)
                    End If
                Catch ex As Exception
                    PlayBeep()
                End Try
            Next
        End Sub

        Private Sub ApplyPageScript()
            Dim index As Integer

            ' Like ToggleHideContext, it acts only on the selected tab and only when its page has
            ' finished loading; a failure in the script call beeps instead of propagating.
            index = GetTabSelectedIndex(GetTabControl(Me))
            If index < 3 Then
                Try
                    If GetBrowserReadyState(_browsers(index)) <> WebBrowserReadyState.Complete Then
                        Exit Sub
                    End If
                    RunDocumentScript(GetBrowserDocument(_browsers(index)), "rndwp")
                Catch ex As Exception
                    PlayBeep()
                End Try
            End If
        End Sub

        Private Sub OnNewWindowHandler(ByVal sender As Object, ByVal e As BrowserControls.WebBrowserEvents.NavigationEventArgs)
            If IsWebAddress(GetNavigationUrl(e)) Then
                StartProcess(GetNavigationUrl(e))
            End If
            ' The event is cancelled in every case, so the embedded browser never opens a new
            ' window. Web addresses open through StartProcess instead, and any other target is
            ' simply dropped.
            SetCancelFlag(e, True)
        End Sub

        Private Sub OnNavigatingHandler(ByVal sender As Object, ByVal e As BrowserControls.WebBrowserEvents.NavigationEventArgs)
            If IsWebAddress(GetNavigationUrl(e)) Then
                StartProcess(GetNavigationUrl(e))
            End If
            ' Mirrors OnNewWindowHandler: no navigation happens inside the browser, and only http
            ' and https targets leave through StartProcess.
            SetCancelFlag(e, True)
        End Sub

        Private Shared Function IsWebAddress(ByVal value As Object) As Boolean
            ' Accepts either a Uri or anything whose ToString parses as an absolute Uri; null,
            ' relative text or unparseable text returns False.
            Dim target As Uri = TryCast(value, Uri)
            If target Is Nothing Then
                Dim text As String = If(value Is Nothing, Nothing, value.ToString())
                If text Is Nothing OrElse Not Uri.TryCreate(text, UriKind.Absolute, target) Then
                    Return False
                End If
            End If
            ' The scheme test is case-insensitive, so "HTTPS" passes while schemes such as file or
            ' mailto are rejected.
            Return target.IsAbsoluteUri AndAlso (String.Equals(target.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(target.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Sub OnDocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
            Dim contextText As String
            Dim contextValue As Integer

            contextText = ResolveText(_settings, "Setting", "HideContext")
            ' The method continues only when HideContext holds an integer, and only a positive
            ' value hides the page.
            If CompareStrings(contextText, Nothing, True) = 0 Then
                Exit Sub
            ElseIf Not Integer.TryParse(contextText, contextValue) Then
                Exit Sub
            End If

            ' This only adds the class and never removes it. Showing the section again is left to
            ' ToggleHideContext.
            If contextValue <= 0 Then
                Exit Sub
            End If
            ' Uses the browser that raised the event, so each tab applies the setting to its own
            ' page as it finishes loading.
            WriteElementAttribute(FindElementById(GetBrowserDocument(CType(sender, BrowserControls.WebBrowserEvents)), "main"), "className", "hide")
        End Sub

        Private Sub LoadSettings()
            ' A missing settings file is created on the spot from the form's current bounds, so
            ' later reads of "Setting" keys find values.
            If FileExists(_settingsPath) Then
                _settings = New IniParsing.IniFile(_settingsPath, Nothing, False)
            Else
                SaveWindowLayout()
            End If
        End Sub

        Private Sub SaveWindowLayout()
            ' Replaces any store already in _settings with a fresh one and saves it at once, with
            ' PosF and LastTab reset to 0.
            _settings = New IniParsing.IniFile()
            StoreTextValues(_settings, "Setting", "PosF", "0")
            StoreTextValues(_settings, "Setting", "PosW", ConvertIntToText(GetControlWidth(Me)))
            StoreTextValues(_settings, "Setting", "PosH", ConvertIntToText(GetControlHeight(Me)))
            StoreTextValues(_settings, "Setting", "PosX", ConvertIntToText(GetControlTop(Me)))
            StoreTextValues(_settings, "Setting", "PosY", ConvertIntToText(GetControlLeft(Me)))
            StoreTextValues(_settings, "Setting", "LastTab", "0")
            _settings.SaveToFile(_settingsPath, Nothing, True)
        End Sub

        Private Sub RestoreWindowLayout()
            Dim savedWidth As Integer?
            Dim savedHeight As Integer?
            Dim savedX As Integer?
            Dim savedY As Integer?
            Dim savedF As Integer?

            savedWidth = ParseInteger(ResolveText(_settings, "Setting", "PosW"))
            ' An unparseable width or one under 200 falls back to 708 and is written into the
            ' store, which is not saved here. For example, "150" becomes 708.
            If savedWidth Is Nothing OrElse savedWidth < 200 Then
                savedWidth = 708
                StoreTextValues(_settings, "Setting", "PosW", ConvertIntToText(CInt(savedWidth)))
            End If
            SetControlWidth(Me, CInt(savedWidth))

            savedHeight = ParseInteger(ResolveText(_settings, "Setting", "PosH"))
            If savedHeight Is Nothing OrElse savedHeight < 200 Then
                savedHeight = 660
                StoreTextValues(_settings, "Setting", "PosH", ConvertIntToText(CInt(savedHeight)))
            End If
            SetControlHeight(Me, CInt(savedHeight))

            savedX = ParseInteger(ResolveText(_settings, "Setting", "PosX"))
            ' A value of -32000 or lower is rejected: the form keeps its current position, and
            ' that position is recorded in the store instead.
            If savedX Is Nothing OrElse savedX <= -32000 Then
                savedX = GetControlTop(Me)
                StoreTextValues(_settings, "Setting", "PosX", ConvertIntToText(CInt(savedX)))
            Else
                SetControlTop(Me, CInt(savedX))
            End If

            savedY = ParseInteger(ResolveText(_settings, "Setting", "PosY"))
            If savedY Is Nothing OrElse savedY <= -32000 Then
                savedY = GetControlLeft(Me)
                StoreTextValues(_settings, "Setting", "PosY", ConvertIntToText(CInt(savedY)))
            Else
                SetControlLeft(Me, CInt(savedY))
            End If

            savedF = ParseInteger(ResolveText(_settings, "Setting", "PosF"))
            ' Maximizing comes last, after the normal bounds are applied, so those bounds remain
            ' the restore size when the window is un-maximized.
            If savedF.HasValue AndAlso savedF = 1 Then
                SetWindowState(Me, FormWindowState.Maximized)
            End If
        End Sub

        Private Sub StoreWindowBounds()
            ' Until the load has finished, the window is still being placed from the settings, so
            ' its bounds are not recorded.
            If _ignoreEvents Then
                Exit Sub
            End If

            ' While maximized, only the flag is stored, which leaves the last normal size and
            ' position in place for the next start.
            If GetWindowState(Me) = FormWindowState.Maximized Then
                StoreTextValues(_settings, "Setting", "PosF", "1")
            Else
                StoreTextValues(_settings, "Setting", "PosF", "0")
                StoreTextValues(_settings, "Setting", "PosW", ConvertIntToText(GetControlWidth(Me)))
                StoreTextValues(_settings, "Setting", "PosH", ConvertIntToText(GetControlHeight(Me)))
                StoreTextValues(_settings, "Setting", "PosX", ConvertIntToText(GetControlTop(Me)))
                StoreTextValues(_settings, "Setting", "PosY", ConvertIntToText(GetControlLeft(Me)))
            End If
        End Sub

        Private Sub OnFormResized(ByVal sender As Object, ByVal e As EventArgs)
            ' Every resize rewrites the bounds in the in-memory store; nothing is saved to a file
            ' here.
            StoreWindowBounds()
        End Sub

        Private Sub OnFormShown(ByVal sender As Object, ByVal e As EventArgs)
            StoreWindowBounds()
        End Sub

        Private Sub LoadSettingsStores()
            ' Each store is read from its file when one exists. Otherwise it starts empty and is
            ' handed to ApplyDefaultSettings.
            If FileExists(_genshinSettingsPath) Then
                _genshinSettings = New IniParsing.IniFile(_genshinSettingsPath, Nothing, False)
            Else
                _genshinSettings = New IniParsing.IniFile()
                ApplyDefaultSettings(_genshinSettings)
            End If

            If FileExists(_starRailSettingsPath) Then
                _starRailSettings = New IniParsing.IniFile(_starRailSettingsPath, Nothing, False)
            Else
                _starRailSettings = New IniParsing.IniFile()
                ApplyDefaultSettings(_starRailSettings)
            End If

            If FileExists(_zenlessSettingsPath) Then
                _zenlessSettings = New IniParsing.IniFile(_zenlessSettingsPath, Nothing, False)
            Else
                _zenlessSettings = New IniParsing.IniFile()
                ApplyDefaultSettings(_zenlessSettings)
            End If
        End Sub

        Private Sub ApplyDefaultSettings(ByVal settings As IniParsing.IniFile)
            ' Each line carries its section and key together, and these defaults live only in
            ' memory until the store is saved elsewhere.
            settings.ParseLine("[Setting] Local=INT")
            settings.ParseLine("[Setting] ExecWithAcc=1")
            settings.ParseLine("[Setting] ExecWithTsk=0")
            settings.ParseLine("[Setting] ExecWithCls=0")
        End Sub

    End Class
End Namespace
