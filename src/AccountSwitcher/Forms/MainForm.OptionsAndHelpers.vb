Namespace AccountSwitcher.Forms
    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Handles a change of the international button on the selected tab. Before saving INT, it
        ''' checks that the international login value exists in the registry, and if it does not, it
        ''' puts CN back. The tab comes from the tab control, not from sender. OnFormLoad clears
        ''' _ignoreEvents only after LoadSettingsControls has set these radios. While the flag is
        ''' set, the stored values are shown without being checked or saved again.
        ''' </summary>
        Private Sub ApplyIntLocale(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Handlers return at once while this flag is set, so a programmatic radio change made
            ' below does not run the other handler's check and store again.
            If _ignoreEvents Then
                Exit Sub
            End If
            Dim tab As Integer
            ' The tab index picks that tab's controls from three-element arrays, so it must be 0,
            ' 1 or 2; a fourth tab would go past the end of every array here.
            tab = GetTabSelectedIndex(GetTabControl(Me))
            ' Static arrays are built once per form on the first call, so the controls are read
            ' then and not again. intRadios holds the first, third and fifth radio buttons (one per
            ' tab) for the international server, and cnRadios holds the matching CN buttons.
            Static intRadios As RadioButton() = New RadioButton() {GetFirstRadioButton(Me), GetThirdRadioButton(Me), GetFifthRadioButton(Me)}
            Static cnRadios As RadioButton() = New RadioButton() {GetSecondRadioButton(Me), GetFourthRadioButton(Me), GetSixthRadioButton(Me)}
            ' The checked-state event fires both for the button being cleared and the one being
            ' set; only the newly checked INT button goes on.
            If IsRadioChecked(intRadios(tab)) Then
                ' The choice is stored only when the international login value can be read;
                ' otherwise the selection goes back to the CN button of the same tab.
                If ReadRegistryValue(_globalRegistryKeys(tab), _globalSdkId, Nothing) IsNot Nothing Then
                    ' The choice is written before SaveGameSettings runs for this tab.
                    StoreTextValues(_accountSettings(tab), "Setting", "Local", "INT")
                    ' Only this tab's file is written here; _settings and the other stores are
                    ' written on close by SaveSettingsFiles.
                    SaveGameSettings(tab)
                Else
                    ' The flag is raised only around the revert, so the CN handler skips it and
                    ' keeps the saved setting as it was.
                    _ignoreEvents = True
                    SetRadioChecked(cnRadios(tab), True)
                    _ignoreEvents = False
                    ' The message asks the user to run and log into the game once, or to start
                    ' this tool as administrator.
                    ShowMessageBox("无法读取到游戏账户数据，请运行并登录一次游戏后再执行此程序！" & vbCrLf & "或者尝试以管理员权限运行此程序！", MsgBoxStyle.Exclamation, Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles a change of the CN button on the selected tab by checking the China login value
        ''' before saving CN. It is the counterpart of ApplyIntLocale, and the two must keep the
        ''' same per-tab order in their Static arrays.
        ''' </summary>
        Private Sub ApplyCnLocale(ByVal sender As Object, ByVal e As System.EventArgs)
            If _ignoreEvents Then
                Exit Sub
            End If
            Dim tab As Integer
            ' As in the INT handler, this index must be 0, 1 or 2, because it picks elements from
            ' the three-element Static arrays and the registry key arrays.
            tab = GetTabSelectedIndex(GetTabControl(Me))
            ' This mirrors the international handler with the roles swapped: CN needs the China
            ' SDK value, and a failed check goes back to the INT button.
            Static cnRadios As RadioButton() = New RadioButton() {GetSecondRadioButton(Me), GetFourthRadioButton(Me), GetSixthRadioButton(Me)}
            Static intRadios As RadioButton() = New RadioButton() {GetFirstRadioButton(Me), GetThirdRadioButton(Me), GetFifthRadioButton(Me)}
            ' The INT button being cleared at the same moment reaches its own handler, which
            ' returns because that button is no longer checked.
            If IsRadioChecked(cnRadios(tab)) Then
                ' Registry.GetValue returns Nothing when the key is missing, and the passed
                ' default, also Nothing here, when the value is missing. Either case leads to the
                ' revert.
                If ReadRegistryValue(_chinaRegistryKeys(tab), _chinaSdkId, Nothing) IsNot Nothing Then
                    ' LoadSettingsControls reads this "CN" back on the next start and checks the
                    ' matching CN button.
                    StoreTextValues(_accountSettings(tab), "Setting", "Local", "CN")
                    SaveGameSettings(tab)
                Else
                    _ignoreEvents = True
                    ' The stored Local value is not touched on this path, so it keeps whatever was
                    ' saved before the click.
                    SetRadioChecked(intRadios(tab), True)
                    _ignoreEvents = False
                    ShowMessageBox("无法读取到游戏账户数据，请运行并登录一次游戏后再执行此程序！" & vbCrLf & "或者尝试以管理员权限运行此程序！", MsgBoxStyle.Exclamation, Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Saves the ExecWithAcc box of the selected tab as "1" or "0" through SaveCheckBoxSetting,
        ''' which writes that tab's file at once. The Static array must list the same boxes, in the
        ''' same tab order, as accCheckBoxes in LoadSettingsControls, or load and save would use
        ''' different boxes.
        ''' </summary>
        Private Sub ExecuteWithAccount(ByVal sender As Object, ByVal e As System.EventArgs)
            If _ignoreEvents Then
                Exit Sub
            End If
            Dim tab As Integer
            tab = GetTabSelectedIndex(GetTabControl(Me))
            ' boxes holds the first, fourth and seventh checkboxes, one per tab, and the key name
            ' sets which option is applied.
            Static boxes As CheckBox() = New CheckBox() {GetFirstCheckBox(Me), GetFourthCheckBox(Me), GetSeventhCheckBox(Me)}
            ' The key name must match the one LoadSettingsControls reads, or the saved state would
            ' not come back on the next start.
            Call SaveCheckBoxSetting(boxes(tab), "ExecWithAcc", tab)
        End Sub

        ''' <summary>
        ''' Same flow as ExecuteWithAccount, for the ExecWithTsk key and the boxes that
        ''' LoadSettingsControls lists in taskCheckBoxes.
        ''' </summary>
        Private Sub ExecuteWithTask(ByVal sender As Object, ByVal e As System.EventArgs)
            If _ignoreEvents Then
                Exit Sub
            End If
            Dim tab As Integer
            tab = GetTabSelectedIndex(GetTabControl(Me))
            Static boxes As CheckBox() = New CheckBox() {GetSecondCheckBox(Me), GetFifthCheckBox(Me), GetEighthCheckBox(Me)}
            Call SaveCheckBoxSetting(boxes(tab), "ExecWithTsk", tab)
        End Sub

        ''' <summary>
        ''' Same flow again, for the ExecWithCls key and the boxes that LoadSettingsControls lists
        ''' in closeCheckBoxes.
        ''' </summary>
        Private Sub ExecuteWithClose(ByVal sender As Object, ByVal e As System.EventArgs)
            If _ignoreEvents Then
                Exit Sub
            End If
            Dim tab As Integer
            tab = GetTabSelectedIndex(GetTabControl(Me))
            Static boxes As CheckBox() = New CheckBox() {GetThirdCheckBox(Me), GetSixthCheckBox(Me), GetNinthCheckBox(Me)}
            Call SaveCheckBoxSetting(boxes(tab), "ExecWithCls", tab)
        End Sub

        ''' <summary>
        ''' Shared, so it can be called before any MainForm instance exists.
        ''' </summary>
        Friend Shared Sub StartApplication()
            Global.App.Startup.StartupBootstrap.EmptyHook()
        End Sub

        ''' <summary>
        ''' These helpers cast their untyped arguments, so a wrong target or handler type throws
        ''' InvalidCastException when the handler is added.
        ''' </summary>
        Friend Shared Sub AddLoadHandler(ByVal target As Object, ByVal handler As Object)
            AddHandler CType(target, Form).Load, CType(handler, EventHandler)
        End Sub

        Friend Shared Sub AddKeyDownHandler(ByVal target As Object, ByVal handler As Object)
            ' The target is cast to Control rather than Form, so any control can receive this
            ' KeyDown handler.
            AddHandler CType(target, Control).KeyDown, CType(handler, KeyEventHandler)
        End Sub

        Friend Shared Sub AddFormClosingHandler(ByVal target As Object, ByVal handler As Object)
            AddHandler CType(target, Form).FormClosing, CType(handler, FormClosingEventHandler)
        End Sub

        Friend Shared Sub AddActivatedHandler(ByVal target As Object, ByVal handler As Object)
            AddHandler CType(target, Form).Activated, CType(handler, EventHandler)
        End Sub

        Friend Shared Sub AddMoveHandler(ByVal target As Object, ByVal handler As Object)
            AddHandler CType(target, Control).Move, CType(handler, EventHandler)
        End Sub

        Friend Shared Sub AddResizeEndHandler(ByVal target As Object, ByVal handler As Object)
            ' ResizeEnd is a Form event raised once when the user finishes moving or resizing the
            ' window, not for each step.
            AddHandler CType(target, Form).ResizeEnd, CType(handler, EventHandler)
        End Sub

        Friend Shared Function GetStartupPath() As Object
            ' Returned as Object, so callers must convert it before string use; it is the folder
            ' holding the running executable.
            Return Application.StartupPath
        End Function

        Friend Shared Function CombinePaths(ByVal first As Object, ByVal second As Object) As Object
            ' Both parts go through CStr before Path.Combine. If the second part is rooted,
            ' Path.Combine returns it alone: ("C:\app", "a.ini") gives "C:\app\a.ini", but
            ' ("C:\app", "D:\a.ini") gives "D:\a.ini".
            Return System.IO.Path.Combine(CStr(first), CStr(second))
        End Function

        Friend Shared Sub InvokeInitialize(ByVal target As Object)
            ' InitializeComponent creates the designer controls. The arrays built in OnFormLoad
            ' read those control fields, so it must run before the form loads.
            CType(target, MainForm).InitializeComponent()
        End Sub

        Friend Shared Function ReturnTrue() As Boolean
            Return True
        End Function

        Friend Shared Function ReturnFalse() As Boolean
            Return False
        End Function

        Friend Shared Sub DisposeObject(ByVal target As Object)
            ' A target that does not implement IDisposable throws InvalidCastException; a target
            ' of Nothing casts to Nothing and then throws NullReferenceException on the call.
            CType(target, IDisposable).Dispose()
        End Sub

        Friend Shared Sub DisposeForm(ByVal target As Object, ByVal disposing As Boolean)
            ' Calls the form's own Dispose overload, so disposing True also releases the child
            ' controls held in components.
            CType(target, MainForm).Dispose(disposing)
        End Sub

        ''' <summary>
        ''' The token is turned into a type handle by MetadataResolver, and GetTypeFromHandle then
        ''' turns that handle into a Type.
        ''' </summary>
        Friend Shared Function GetTypeHandleFromToken(ByVal token As Integer) As RuntimeTypeHandle
            Return Global.App.Metadata.MetadataResolver.ResolveTypeHandle(token)
        End Function

        Friend Shared Function GetTypeFromHandle(ByVal handle As RuntimeTypeHandle) As Type
            ' Type.GetTypeFromHandle is the standard way to turn a RuntimeTypeHandle into a Type.
            Return Type.GetTypeFromHandle(handle)
        End Function

        Friend Shared Sub SetTabControl1(ByVal target As Object, ByVal value As Object)
            ' These setters replace the form's control fields. A value of the wrong control type
            ' throws InvalidCastException before the field changes.
            CType(target, MainForm).TabControl1 = CType(value, TabControl)
        End Sub

        Friend Shared Sub SetTabPage1(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).TabPage1 = CType(value, TabPage)
        End Sub

        Friend Shared Sub SetButton8(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).Button8 = CType(value, Button)
        End Sub

        Friend Shared Sub SetButton2(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).Button2 = CType(value, Button)
        End Sub

        Friend Shared Sub SetButton7(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).Button7 = CType(value, Button)
        End Sub

        Friend Shared Sub SetButton6(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).Button6 = CType(value, Button)
        End Sub

        Friend Shared Sub SetGroupBox1(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).GroupBox1 = CType(value, GroupBox)
        End Sub

        Friend Shared Sub SetRadioButton2(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).RadioButton2 = CType(value, RadioButton)
        End Sub

        Friend Shared Sub SetCheckBox2(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).CheckBox2 = CType(value, CheckBox)
        End Sub

        Friend Shared Sub SetRadioButton1(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).RadioButton1 = CType(value, RadioButton)
        End Sub

        Friend Shared Sub SetCheckBox1(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).CheckBox1 = CType(value, CheckBox)
        End Sub

        Friend Shared Sub SetCheckBox3(ByVal target As Object, ByVal value As Object)
            CType(target, MainForm).CheckBox3 = CType(value, CheckBox)
        End Sub

        Friend Shared Function GetTabControl(ByVal target As Object) As TabControl
            ' Every tab index read by the key and option handlers goes through this one control.
            Return CType(target, MainForm).TabControl1
        End Function

        Friend Shared Function GetFirstTextBox(ByVal target As Object) As TextBox
            Return CType(target, MainForm).TextBox1
        End Function

        Friend Shared Function GetSecondTextBox(ByVal target As Object) As TextBox
            Return CType(target, MainForm).TextBox2
        End Function

        Friend Shared Function GetThirdTextBox(ByVal target As Object) As TextBox
            Return CType(target, MainForm).TextBox3
        End Function

        Friend Shared Function GetFirstRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton1
        End Function

        Friend Shared Function GetSecondRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton2
        End Function

        Friend Shared Function GetThirdRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton3
        End Function

        Friend Shared Function GetFourthRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton4
        End Function

        Friend Shared Function GetFifthRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton5
        End Function

        Friend Shared Function GetSixthRadioButton(ByVal target As Object) As RadioButton
            Return CType(target, MainForm).RadioButton6
        End Function

        Friend Shared Function GetFirstCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox1
        End Function

        Friend Shared Function GetSecondCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox2
        End Function

        Friend Shared Function GetThirdCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox3
        End Function

        Friend Shared Function GetFourthCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox4
        End Function

        Friend Shared Function GetFifthCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox5
        End Function

        Friend Shared Function GetSixthCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox6
        End Function

        Friend Shared Function GetSeventhCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox7
        End Function

        Friend Shared Function GetEighthCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox8
        End Function

        Friend Shared Function GetNinthCheckBox(ByVal target As Object) As CheckBox
            Return CType(target, MainForm).CheckBox9
        End Function

        Friend Shared Function GetFirstListBox(ByVal target As Object) As ListBox
            Return CType(target, MainForm).ListBox1
        End Function

        Friend Shared Function GetSecondListBox(ByVal target As Object) As ListBox
            Return CType(target, MainForm).ListBox2
        End Function

        Friend Shared Function GetThirdListBox(ByVal target As Object) As ListBox
            Return CType(target, MainForm).ListBox3
        End Function

        Friend Shared Function GetTabSelectedIndex(ByVal target As Object) As Integer
            Return CType(target, TabControl).SelectedIndex
        End Function

        Friend Shared Sub SetTabSelectedIndex(ByVal target As Object, ByVal value As Integer)
            ' StepSelection passes only wrapped values, so its results always stay between 0 and
            ' TabCount - 1.
            CType(target, TabControl).SelectedIndex = value
        End Sub

        Friend Shared Function GetTabCount(ByVal target As Object) As Integer
            ' StepSelection uses this count for wrapping; with four tabs the last index is 3.
            Return CType(target, TabControl).TabCount
        End Function

        Friend Shared Function GetControlWidth(ByVal target As Object) As Integer
            Return CType(target, Control).Width
        End Function

        Friend Shared Sub SetControlWidth(ByVal target As Object, ByVal value As Integer)
            CType(target, Control).Width = value
        End Sub

        Friend Shared Function GetControlHeight(ByVal target As Object) As Integer
            Return CType(target, Control).Height
        End Function

        Friend Shared Sub SetControlHeight(ByVal target As Object, ByVal value As Integer)
            CType(target, Control).Height = value
        End Sub

        Friend Shared Function GetControlTop(ByVal target As Object) As Integer
            ' Top and Left are relative to the parent control, or to the screen for a top-level
            ' form.
            Return CType(target, Control).Top
        End Function

        Friend Shared Sub SetControlTop(ByVal target As Object, ByVal value As Integer)
            CType(target, Control).Top = value
        End Sub

        Friend Shared Function GetControlLeft(ByVal target As Object) As Integer
            Return CType(target, Control).Left
        End Function

        Friend Shared Sub SetControlLeft(ByVal target As Object, ByVal value As Integer)
            CType(target, Control).Left = value
        End Sub

        Friend Shared Function GetWindowState(ByVal target As Object) As FormWindowState
            Return CType(target, Form).WindowState
        End Function

        Friend Shared Sub SetWindowState(ByVal target As Object, ByVal value As FormWindowState)
            ' Changing WindowState from code resizes the form at once; F11 uses this to toggle
            ' between maximized and normal.
            CType(target, Form).WindowState = value
        End Sub

        Friend Shared Function IsRadioChecked(ByVal target As Object) As Boolean
            Return CType(target, RadioButton).Checked
        End Function

        Friend Shared Sub SetRadioChecked(ByVal target As Object, ByVal value As Boolean)
            ' Setting Checked raises CheckedChanged, which is why the locale handlers set
            ' _ignoreEvents around their calls to this.
            CType(target, RadioButton).Checked = value
        End Sub

        Friend Shared Function IsControlFocused(ByVal target As Object) As Boolean
            ' Focused is True only for the control that holds focus itself, not for its container.
            ' F5 uses it to skip the page reload while an account list has focus.
            Return CType(target, Control).Focused
        End Function

        Friend Shared Sub FocusControl(ByVal target As Object)
            ' Control.Focus returns whether focus was taken; that result is not used here.
            CType(target, Control).Focus()
        End Sub

        Friend Shared Sub CloseWindow(ByVal target As Object)
            ' Close raises FormClosing, where SaveOnFormClosing writes the sort order and all
            ' settings files.
            CType(target, Form).Close()
        End Sub

        Friend Shared Function GetKeyModifiers(ByVal target As Object) As Keys
            ' Modifiers combines the Ctrl, Shift and Alt flags; Keys.None means none is held,
            ' which HandleKeyDown requires.
            Return CType(target, KeyEventArgs).Modifiers
        End Function

        Friend Shared Function GetKeyCode(ByVal target As Object) As Keys
            Return CType(target, KeyEventArgs).KeyCode
        End Function

        Friend Shared Function GetPreviewModifiers(ByVal target As Object) As Keys
            Return CType(target, PreviewKeyDownEventArgs).Modifiers
        End Function

        Friend Shared Function GetPreviewKeyCode(ByVal target As Object) As Keys
            ' KeyCode holds the key without its modifier flags, so Ctrl+Tab still reports Keys.Tab
            ' here.
            Return CType(target, PreviewKeyDownEventArgs).KeyCode
        End Function

        Friend Shared Function GetPreviewCtrlPressed(ByVal target As Object) As Boolean
            Return CType(target, PreviewKeyDownEventArgs).Control
        End Function

        Friend Shared Function GetPreviewShiftPressed(ByVal target As Object) As Boolean
            Return CType(target, PreviewKeyDownEventArgs).Shift
        End Function

        Friend Shared Sub SetIsInputKey(ByVal target As Object, ByVal value As Boolean)
            ' With IsInputKey True, the key is treated as ordinary input and goes on to KeyDown
            ' instead of being taken for dialog navigation.
            CType(target, PreviewKeyDownEventArgs).IsInputKey = value
        End Sub

        Friend Shared Function GetBrowserDocument(ByVal target As Object) As HtmlDocument
            ' Document is Nothing until the browser has a page loaded.
            Return CType(target, WebBrowser).Document
        End Function

        Friend Shared Function GetBrowserReadyState(ByVal target As Object) As WebBrowserReadyState
            Return CType(target, WebBrowser).ReadyState
        End Function

        Friend Shared Sub SetScriptingObject(ByVal target As Object, ByVal value As Object)
            ' ObjectForScripting exposes the object to page script as window.external, and its
            ' class must be visible to COM or the assignment throws.
            CType(target, WebBrowser).ObjectForScripting = value
        End Sub

        Friend Shared Function GetActiveElement(ByVal target As Object) As HtmlElement
            Return CType(target, HtmlDocument).ActiveElement
        End Function

        Friend Shared Function GetElementTagName(ByVal target As Object) As String
            ' HandlePreviewKeyDown checks this against uppercase names with a case-sensitive
            ' Contains, so the match depends on the tag names coming back in uppercase.
            Return CType(target, HtmlElement).TagName
        End Function

        Friend Shared Function FindElementById(ByVal target As Object, ByVal id As String) As HtmlElement
            ' GetElementById returns Nothing when no element has that id.
            Return CType(target, HtmlDocument).GetElementById(id)
        End Function

        Friend Shared Function ReadElementAttribute(ByVal target As Object, ByVal name As String) As String
            ' HtmlElement.GetAttribute returns an empty string, not Nothing, for a missing
            ' attribute.
            Return CType(target, HtmlElement).GetAttribute(name)
        End Function

        Friend Shared Sub WriteElementAttribute(ByVal target As Object, ByVal name As String, ByVal value As String)
            CType(target, HtmlElement).SetAttribute(name, value)
        End Sub

        Friend Shared Sub RunDocumentScript(ByVal target As Object, ByVal name As String)
            ' Calls a page script function by name, with no arguments; its return value is
            ' dropped.
            CType(target, HtmlDocument).InvokeScript(name)
        End Sub

        Friend Shared Function GetNavigationUrl(ByVal target As Object) As String
            Return CType(target, BrowserControls.WebBrowserEvents.NavigationEventArgs).Url
        End Function

        Friend Shared Sub SetCancelFlag(ByVal target As Object, ByVal value As Boolean)
            CType(target, BrowserControls.WebBrowserEvents.NavigationEventArgs).Cancel = value
        End Sub

        Friend Shared Function ResolveText(ByVal target As Object, ByVal section As String, ByVal key As String) As String
            ' Callers test the result with = Nothing or <> Nothing, which in Visual Basic treat an
            ' empty string the same as a missing value, so a key stored as "" counts as absent.
            Return CType(target, IniParsing.IniFile).FindValue(section, key)
        End Function

        Friend Shared Sub StoreTextValues(ByVal target As Object, ByVal section As String, ByVal key As String, ByVal value As String)
            ' This changes the store in memory; the files are written only through SaveToFile, in
            ' SaveGameSettings or in SaveSettingsFiles on close.
            CType(target, IniParsing.IniFile).StoreValue(section, key, value)
        End Sub

        Friend Shared Function ConvertIntToText(ByVal value As Integer) As String
            Return value.ToString()
        End Function

        Friend Shared Function ParseInteger(ByVal text As String) As Integer?
            Dim value As Integer
            If Integer.TryParse(text, value) Then
                ' Example: "3" gives 3, while "abc", "" or Nothing make TryParse fail and fall
                ' through to the empty result.
                Return value
            End If
            ' Returning Nothing from an Integer? function gives a value with HasValue False, which
            ' OnFormLoad checks before using LastTab.
            Return Nothing
        End Function

        Friend Shared Function CompareStrings(ByVal first As String, ByVal second As String, ByVal ignoreCase As Boolean) As Integer
            ' Returns a negative number, zero or a positive number, using culture-sensitive
            ' comparison.
            Return String.Compare(first, second, ignoreCase)
        End Function

        Friend Shared Function FileExists(ByVal path As String) As Boolean
            ' File.Exists returns False, without throwing, for Nothing, an empty path or a path it
            ' cannot check. That lets F3 do nothing when no wallpaper is stored.
            Return System.IO.File.Exists(path)
        End Function

        Friend Shared Function ReadRegistryValue(ByVal key As String, ByVal valueName As String, ByVal defaultValue As Object) As Object
            ' The key must be a full path that starts with a root name such as HKEY_CURRENT_USER,
            ' or GetValue throws ArgumentException.
            Return Microsoft.Win32.Registry.GetValue(key, valueName, defaultValue)
        End Function

        Friend Shared Sub ShowMessageBox(ByVal prompt As String, ByVal style As MsgBoxStyle, ByVal title As Object)
            MsgBox(prompt, style, title)
        End Sub

        Friend Shared Sub PlayBeep()
            ' F8 plays this sound after reloading the wallpaper files, as a confirmation.
            Beep()
        End Sub

        Friend Shared Sub StartProcess(ByVal target As String)
            ' Process.Start with a single string opens a file, folder or address with the
            ' associated program.
            Process.Start(target)
        End Sub

        Friend Shared Sub SendKeystrokes(ByVal keys As String)
            ' SendKeys.Send queues the keys for the focused control. The preview handler focuses
            ' the account list first, so "{ENTER}", "{UP}" and "{DOWN}" reach it.
            SendKeys.Send(keys)
        End Sub

        ''' <summary>
        ''' Writes the store of game index to its file, as SaveSettingsFiles does on close.
        ''' </summary>
        Private Sub SaveGameSettings(ByVal index As Integer)
            ' The path order must match _accountSettings as OnFormLoad builds it, or a store would
            ' be written to another game's file.
            Dim paths As String() = {_genshinSettingsPath, _starRailSettingsPath, _zenlessSettingsPath}
            ' Uses the same SaveToFile arguments as SaveSettingsFiles, so saving early writes the
            ' file in the same form as saving on close.
            _accountSettings(index).SaveToFile(paths(index), Nothing, True)
        End Sub
    End Class
End Namespace
