Namespace AccountSwitcher.Forms
    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form

        Private Sub ApplyIntLocale(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Handlers return at once while this flag is set, so a programmatic radio change made
            ' below does not run the other handler's check and store again.
            If _isClosing Then
                Exit Sub
            End If
            Dim midres As Integer
            ' The tab index picks that tab's controls from three-element arrays, so it must be 0,
            ' 1 or 2; a fourth tab would go past the end of every array here.
            midres = GetTabSelectedIndex(GetTabControl(Me))
            ' Static arrays are built once per form on the first call, so the controls are read
            ' then and not again. Index 0 holds the first, third and fifth radio buttons (one per
            ' tab) for the international server, and group 3 holds the matching CN buttons.
            Static _radioButtonGroup1 As RadioButton() = New RadioButton() {GetFirstRadioButton(Me), GetThirdRadioButton(Me), GetFifthRadioButton(Me)}
            Static _radioButtonGroup3 As RadioButton() = New RadioButton() {GetSecondRadioButton(Me), GetFourthRadioButton(Me), GetSixthRadioButton(Me)}
            ' The checked-state event fires both for the button being cleared and the one being
            ' set; only the newly checked INT button goes on.
            If IsRadioChecked(_radioButtonGroup1(midres)) Then
                ' The choice is stored only when the international login value can be read;
                ' otherwise the selection goes back to the CN button of the same tab.
                If ReadRegistryValue(_globalValues(midres), _lastStartFallback, Nothing) IsNot Nothing Then
                    ' The choice is written before ApplyIndexChange runs for this tab.
                    StoreTextValues(_accountSettings(midres), "Setting", "Local", "INT")
                    ApplyIndexChange(Me, midres)
                Else
                    ' The flag is raised only around the revert, so the CN handler skips it and
                    ' keeps the saved setting as it was.
                    _isClosing = True
                    SetRadioChecked(_radioButtonGroup3(midres), True)
                    _isClosing = False
                    ' The message asks the user to run and log into the game once, or to start
                    ' this tool as administrator.
                    ShowMessageBox("无法读取到游戏账户数据，请运行并登录一次游戏后再执行此程序！" & vbCrLf & "或者尝试以管理员权限运行此程序！", MsgBoxStyle.Exclamation, Nothing)
                End If
            End If
        End Sub

        Private Sub ApplyCnLocale(ByVal sender As Object, ByVal e As System.EventArgs)
            If _isClosing Then
                Exit Sub
            End If
            Dim midres As Integer
            midres = GetTabSelectedIndex(GetTabControl(Me))
            ' This mirrors the international handler with the roles swapped: CN needs the China
            ' SDK value, and a failed check goes back to the INT button.
            Static _radioButtonGroup2 As RadioButton() = New RadioButton() {GetSecondRadioButton(Me), GetFourthRadioButton(Me), GetSixthRadioButton(Me)}
            Static _radioButtonGroup4 As RadioButton() = New RadioButton() {GetFirstRadioButton(Me), GetThirdRadioButton(Me), GetFifthRadioButton(Me)}
            If IsRadioChecked(_radioButtonGroup2(midres)) Then
                If ReadRegistryValue(_localValues(midres), _chinaSdkId, Nothing) IsNot Nothing Then
                    StoreTextValues(_accountSettings(midres), "Setting", "Local", "CN")
                    ApplyIndexChange(Me, midres)
                Else
                    _isClosing = True
                    SetRadioChecked(_radioButtonGroup4(midres), True)
                    _isClosing = False
                    ShowMessageBox("无法读取到游戏账户数据，请运行并登录一次游戏后再执行此程序！" & vbCrLf & "或者尝试以管理员权限运行此程序！", MsgBoxStyle.Exclamation, Nothing)
                End If
            End If
        End Sub

        Private Sub ExecuteWithAccount(ByVal sender As Object, ByVal e As System.EventArgs)
            If _isClosing Then
                Exit Sub
            End If
            Dim midres As Integer
            midres = GetTabSelectedIndex(GetTabControl(Me))
            ' Index 0 holds the first, fourth and seventh checkboxes, one per tab, and the key
            ' name sets which option is applied.
            Static _checkBoxGroup2 As CheckBox() = New CheckBox() {GetFirstCheckBox(Me), GetFourthCheckBox(Me), GetSeventhCheckBox(Me)}
            Call ApplyCheckBoxLabel(Me, _checkBoxGroup2(midres), "ExecWithAcc", midres)
        End Sub

        Private Sub ExecuteWithTask(ByVal sender As Object, ByVal e As System.EventArgs)
            If _isClosing Then
                Exit Sub
            End If
            Dim midres As Integer
            midres = GetTabSelectedIndex(GetTabControl(Me))
            Static _checkBoxGroup3 As CheckBox() = New CheckBox() {GetSecondCheckBox(Me), GetFifthCheckBox(Me), GetEighthCheckBox(Me)}
            Call ApplyCheckBoxLabel(Me, _checkBoxGroup3(midres), "ExecWithTsk", midres)
        End Sub

        Private Sub ExecuteWithClass(ByVal sender As Object, ByVal e As System.EventArgs)
            If _isClosing Then
                Exit Sub
            End If
            Dim midres As Integer
            midres = GetTabSelectedIndex(GetTabControl(Me))
            Static _checkBoxGroup4 As CheckBox() = New CheckBox() {GetThirdCheckBox(Me), GetSixthCheckBox(Me), GetNinthCheckBox(Me)}
            Call ApplyCheckBoxLabel(Me, _checkBoxGroup4(midres), "ExecWithCls", midres)
        End Sub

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
            AddHandler CType(target, Form).ResizeEnd, CType(handler, EventHandler)
        End Sub

        Friend Shared Function GetStartupPath() As Object
            Return Application.StartupPath
        End Function

        Friend Shared Function CombinePaths(ByVal first As Object, ByVal second As Object) As Object
            Return System.IO.Path.Combine(CStr(first), CStr(second))
        End Function

        Friend Shared Sub InvokeInitialize(ByVal target As Object)
            CType(target, MainForm).InitializeComponent()
        End Sub

        Friend Shared Function ReturnTrue() As Boolean
            Return True
        End Function

        Friend Shared Function ReturnFalse() As Boolean
            Return False
        End Function

        Friend Shared Sub DisposeObject(ByVal target As Object)
            CType(target, IDisposable).Dispose()
        End Sub

        Friend Shared Sub DisposeForm(ByVal target As Object, ByVal disposing As Boolean)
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
            Return Type.GetTypeFromHandle(handle)
        End Function

        Friend Shared Sub SetTabControl1(ByVal target As Object, ByVal value As Object)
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
    End Class
End Namespace
