' Loads per-account settings from three INI objects into three parallel sets of form controls and
' list boxes, and writes the account order back. When a key is missing or invalid, it writes a
' default value back to the INI object. Slot index i, from 0 to 2, ties together a game path box,
' two region radios, three checkboxes, _accountLists(i) and _accountSettings(i), so each of these
' arrays needs at least three entries. Option Compare Text makes the `=` and `<>` string tests
' case-insensitive, so "cn", "YES" and "True" all match.
Option Compare Text

Namespace AccountSwitcher.Forms
Partial Friend Class MainForm
    Inherits Form

    Private _settings As IniParsing.IniFile
    Private _genshinSettings As IniParsing.IniFile
    Private _starRailSettings As IniParsing.IniFile
    Private _zenlessSettings As IniParsing.IniFile
    ''' <summary>
    ''' One INI object per slot, indexed 0 to 2 in step with the control arrays built in
    ''' LoadSettingsControls and with _accountLists.
    ''' </summary>
    Private _accountSettings As IniParsing.IniFile()

    Private Sub LoadSettingsControls()
        Dim gamePathBoxes As TextBox() = {GetFirstTextBox(Me), GetSecondTextBox(Me), GetThirdTextBox(Me)}
        ' Each array lists the controls for slots 0, 1 and 2 in order. For example, slot 1 uses
        ' the third radio for INT and the fourth for CN.
        Dim intRadios As RadioButton() = {GetFirstRadioButton(Me), GetThirdRadioButton(Me), GetFifthRadioButton(Me)}
        Dim cnRadios As RadioButton() = {GetSecondRadioButton(Me), GetFourthRadioButton(Me), GetSixthRadioButton(Me)}
        Dim accCheckBoxes As CheckBox() = {GetFirstCheckBox(Me), GetFourthCheckBox(Me), GetSeventhCheckBox(Me)}
        Dim taskCheckBoxes As CheckBox() = {GetSecondCheckBox(Me), GetFifthCheckBox(Me), GetEighthCheckBox(Me)}
        Dim closeCheckBoxes As CheckBox() = {GetThirdCheckBox(Me), GetSixthCheckBox(Me), GetNinthCheckBox(Me)}
        Dim localValue As String

        For i = 0 To 2
            'Obtain saved game path from each accounts
            If ResolveText(_accountSettings(i), "Setting", "GamePath") <> Nothing Then
                gamePathBoxes(i).Text = ResolveText(_accountSettings(i), "Setting", "GamePath")
            End If

            'Apply other value if empty
            If ResolveText(_accountSettings(i), "Setting", "Local") = Nothing Then
                StoreTextValues(_accountSettings(i), "Setting", "Local", "INT")
                intRadios(i).Checked = True
            Else
                localValue = ResolveText(_accountSettings(i), "Setting", "Local")
                ' Any value other than CN or INT, such as "JP", is replaced by INT and written
                ' back. Because of Option Compare Text, "cn" still selects the CN radio.
                Select Case localValue
                    Case "CN"
                        cnRadios(i).Checked = True
                    Case "INT"
                        intRadios(i).Checked = True
                    Case Else
                        StoreTextValues(_accountSettings(i), "Setting", "Local", "INT")
                        intRadios(i).Checked = True
                End Select
            End If

            'Additional property
            If ResolveText(_accountSettings(i), "Setting", "ExecWithAcc") = Nothing Then
                StoreTextValues(_accountSettings(i), "Setting", "ExecWithAcc", "0")
                accCheckBoxes(i).Checked = False
            Else
                ApplyCheckBoxSetting(accCheckBoxes(i), ResolveText(_accountSettings(i), "Setting", "ExecWithAcc"))
            End If

            If ResolveText(_accountSettings(i), "Setting", "ExecWithTsk") = Nothing Then
                StoreTextValues(_accountSettings(i), "Setting", "ExecWithTsk", "0")
                taskCheckBoxes(i).Checked = False
            Else
                ApplyCheckBoxSetting(taskCheckBoxes(i), ResolveText(_accountSettings(i), "Setting", "ExecWithTsk"))
            End If

            If ResolveText(_accountSettings(i), "Setting", "ExecWithCls") = Nothing Then
                StoreTextValues(_accountSettings(i), "Setting", "ExecWithCls", "0")
                closeCheckBoxes(i).Checked = False
            Else
                ApplyCheckBoxSetting(closeCheckBoxes(i), ResolveText(_accountSettings(i), "Setting", "ExecWithCls"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only "true", "1" or "yes" (in any case) check the box. Any other text, such as "0" or "on",
    ''' unchecks it. A Nothing value or a Nothing control leaves everything unchanged.
    ''' </summary>
    Private Sub ApplyCheckBoxSetting(checkBox As CheckBox, value As String)
        If value Is Nothing Then
            Exit Sub
        End If

        If checkBox Is Nothing Then
            Exit Sub
        End If

        If value = "true" Then
            checkBox.Checked = True
        ElseIf value = "1" Then
            checkBox.Checked = True
        ElseIf value = "yes" Then
            checkBox.Checked = True
        Else
            checkBox.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the box state as "1" or "0" under the given key and at once calls SaveGameSettings
    ''' for that slot. The index must be 0 to 2.
    ''' </summary>
    Private Sub SaveCheckBoxSetting(checkBox As CheckBox, ByVal key As String, index As Integer)
        If key Is Nothing Then
            Exit Sub
        End If

        If checkBox Is Nothing Then
            Exit Sub
        End If

        StoreTextValues(_accountSettings(index), "Setting", key, If(checkBox.Checked, "1", "0"))
        SaveGameSettings(index)
    End Sub

    Private Sub LoadAccountList()
        Dim lastAccount, sortOrder As String
        Dim sortList As List(Of String)

        'Declare new entry from ini file
        For i = 0 To 2
            ' The list is cleared first, so reloading does not repeat entries.
            _accountLists(i).Items.Clear()

            sortOrder = ResolveText(_accountSettings(i), "Setting", "AccSort")

            If sortOrder <> Nothing Then
                sortList = New List(Of String)(ResolveText(_accountSettings(i), "Setting", "AccSort").Split(","c))

                If sortList.Count > 0 Then
                    FillSortedAccounts(_accountSettings(i), _accountLists(i), sortList)
                Else
                    'No sort index
                    PopulateAccountItems(_accountSettings(i), _accountLists(i))
                End If
            Else
                'No sort index
                PopulateAccountItems(_accountSettings(i), _accountLists(i))
            End If

            lastAccount = ResolveText(_accountSettings(i), "Setting", "AccLast")

            'Select the last used account
            If lastAccount <> Nothing AndAlso _accountLists(i).Items.Contains(lastAccount) Then
                _accountLists(i).SelectedItem = lastAccount
                _lastAccountIndexes(i) = _accountLists(i).SelectedIndex
            Else
                StoreTextValues(_accountSettings(i), "Setting", "AccLast", "")
                _lastAccountIndexes(i) = -1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds each key of the Data section in dictionary order. If the section is missing, the list
    ''' stays empty, because the caller has already cleared it.
    ''' </summary>
    Private Sub PopulateAccountItems(iniFile As IniParsing.IniFile, accountList As ListBox)
        'Pre-set new value from ini file
        Dim accountData As Dictionary(Of String, String) = iniFile.Section("Data")

        If accountData Is Nothing Then
            Exit Sub
        End If

        For Each entry In accountData
            accountList.Items.Add(entry.Key)
        Next
    End Sub

    Private Sub FillSortedAccounts(iniFile As IniParsing.IniFile, accountList As ListBox, sortList As List(Of String))
        'Pre-set new value from ini file
        Dim accountData As Dictionary(Of String, String) = iniFile.Section("Data")

        If accountData Is Nothing Then
            Exit Sub
        End If

        'Catalog lefting values
        Dim remainingKeys = accountData.Keys.ToList
        'Remove values from hash index to list to avoid duplicate
        ' Names in AccSort that are not in Data are skipped, and a repeated name is added only
        ' once. Example: AccSort "b,a,x" with keys a, b, c gives b, a, c.
        For Each sortedName In sortList

            ' List.Contains is case-sensitive, so an AccSort entry "Alice" does not place the key
            ' "alice".
            If remainingKeys.Contains(sortedName) Then
                remainingKeys.Remove(sortedName)
                accountList.Items.Add(sortedName)
            End If

        Next

        'Add the remains entry from ini file to list
        ' Keys not named in AccSort follow in dictionary order.
        For Each remainingName In remainingKeys

            accountList.Items.Add(remainingName)

        Next
    End Sub

    ''' <summary>
    ''' A single WebExt instance is shared by all three browsers. It is set on each browser before
    ''' Navigate is called, so it is in place when that slot's page loads.
    ''' </summary>
    Private Sub InitializeWebExtensions()
        Dim index As Integer

        _webExt = New TalriTra.WebExt

        'Apply web helper into a region
        For index = 0 To 2
            SetScriptingObject(_browsers(index), _webExt)
            _browsers(index).Navigate(_pageUrls(index))
        Next
    End Sub

    ''' <summary>
    ''' Writes each list's current item order as comma-joined names, for example "b,a,c". This
    ''' changes only the in-memory _accountSettings objects; no file is written here.
    ''' </summary>
    Private Sub SaveAccountSortOrder()
        Dim accountName As String

        'Write the current account sort list
        For i = 0 To 2
            Dim sortList As New List(Of String)

            For Each accountName In _accountLists(i).Items
                sortList.Add(accountName)
            Next

            If sortList.Count > 0 Then
                StoreTextValues(_accountSettings(i), "Setting", "AccSort", String.Join(",", sortList))
            Else
                ' With no items the key is removed, so LoadAccountList falls back to the order of
                ' the Data section.
                _accountSettings(i).RemoveKey("Setting", "AccSort")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the four shared INI objects to their paths, one after another. The per-slot
    ''' _accountSettings objects are not saved by this method.
    ''' </summary>
    Private Sub SaveSettingsFiles()
        _settings.SaveToFile(_settingsPath, Nothing, True)

        _genshinSettings.SaveToFile(_genshinSettingsPath, Nothing, True)

        _starRailSettings.SaveToFile(_starRailSettingsPath, Nothing, True)

        _zenlessSettings.SaveToFile(_zenlessSettingsPath, Nothing, True)
    End Sub

End Class
End Namespace
