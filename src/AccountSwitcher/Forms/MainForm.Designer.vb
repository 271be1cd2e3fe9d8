Option Compare Text

Namespace AccountSwitcher.Forms
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents WebBrowserExt3 As BrowserControls.WebBrowserEvents
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox

    'NOTE: 以下过程是 Windows 窗体设计器所必需的
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SetTabControl1(Me, New System.Windows.Forms.TabControl())
        SetTabPage1(Me, New System.Windows.Forms.TabPage())
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.ListBox3 = New System.Windows.Forms.ListBox()
        Me.WebBrowserExt1 = New BrowserControls.WebBrowserEvents()
        Me.WebBrowserExt2 = New BrowserControls.WebBrowserEvents()
        Me.WebBrowserExt3 = New BrowserControls.WebBrowserEvents()
        Me.WebBrowserExt4 = New BrowserControls.WebBrowserEvents()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        SetGroupBox1(Me, New System.Windows.Forms.GroupBox())
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        SetRadioButton1(Me, New System.Windows.Forms.RadioButton())
        SetRadioButton2(Me, New System.Windows.Forms.RadioButton())
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        SetCheckBox1(Me, New System.Windows.Forms.CheckBox())
        SetCheckBox2(Me, New System.Windows.Forms.CheckBox())
        SetCheckBox3(Me, New System.Windows.Forms.CheckBox())
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        SetButton2(Me, New System.Windows.Forms.Button())
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        SetButton6(Me, New System.Windows.Forms.Button())
        SetButton7(Me, New System.Windows.Forms.Button())
        SetButton8(Me, New System.Windows.Forms.Button())
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Size = New System.Drawing.Size(692, 621)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Text = "Genshin Impact"
        Me.ArrangeGameTab(Me.TabPage1, Me.ListBox1, Me.WebBrowserExt1, Me.Label1, Me.TextBox1, Me.GroupBox1, Me.RadioButton1, Me.RadioButton2, New CheckBox() {Me.CheckBox1, Me.CheckBox2, Me.CheckBox3}, New Button() {Me.Button1, Me.Button2, Me.Button3, Me.Button4, Me.Button5, Me.Button6, Me.Button7, Me.Button8})
        '
        'TabPage2
        '
        Me.TabPage2.Text = "Star Rail"
        Me.ArrangeGameTab(Me.TabPage2, Me.ListBox2, Me.WebBrowserExt2, Me.Label4, Me.TextBox2, Me.GroupBox4, Me.RadioButton3, Me.RadioButton4, New CheckBox() {Me.CheckBox4, Me.CheckBox5, Me.CheckBox6}, New Button() {Me.Button9, Me.Button10, Me.Button11, Me.Button12, Me.Button13, Me.Button14, Me.Button15, Me.Button16})
        '
        'TabPage3
        '
        Me.TabPage3.Text = "ZenlessZoneZero"
        Me.ArrangeGameTab(Me.TabPage3, Me.ListBox3, Me.WebBrowserExt3, Me.Label6, Me.TextBox3, Me.GroupBox6, Me.RadioButton5, Me.RadioButton6, New CheckBox() {Me.CheckBox7, Me.CheckBox8, Me.CheckBox9}, New Button() {Me.Button17, Me.Button18, Me.Button19, Me.Button20, Me.Button21, Me.Button22, Me.Button23, Me.Button24})
        AddHandler Me.ListBox1.DrawItem, AddressOf Me.DrawGenshinItem
        AddHandler Me.ListBox2.DrawItem, AddressOf Me.DrawStarRailItem
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.WebBrowserExt4)
        Me.TabPage4.Text = "About"
        '
        'WebBrowserExt4
        '
        Me.WebBrowserExt4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowserExt4.Name = "WebBrowserExt4"
        AddHandler Me.WebBrowserExt4.NewWindow, AddressOf Me.OnNewWindowHandler
        AddHandler Me.WebBrowserExt4.PreviewKeyDown, AddressOf Me.HandlePreviewKeyDown
        '
        'MainForm
        '
        Me.Size = New System.Drawing.Size(708, 660)
        Me.Controls.Add(Me.TabControl1)
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.Text = "AccountSwitcher"
        AddHandler Me.TabControl1.SelectedIndexChanged, AddressOf Me.SaveLastTab
        AddHandler Me.TabControl1.SelectedIndexChanged, AddressOf Me.FocusAccountList
        AddLoadHandler(Me, New EventHandler(AddressOf Me.OnFormLoad))
        AddFormClosingHandler(Me, New FormClosingEventHandler(AddressOf Me.SaveOnFormClosing))
        AddKeyDownHandler(Me, New KeyEventHandler(AddressOf Me.HandleKeyDown))
        AddActivatedHandler(Me, New EventHandler(AddressOf Me.FocusAccountList))
        AddMoveHandler(Me, New EventHandler(AddressOf Me.OnFormResized))
        AddResizeEndHandler(Me, New EventHandler(AddressOf Me.OnFormResized))
        AddHandler Me.Shown, AddressOf Me.OnFormShown
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Lays out one game tab: the account list on the left, the page beside it, the game path
    ''' below them, then the region and option boxes and the row of command buttons.
    ''' </summary>
    Private Sub ArrangeGameTab(ByVal page As TabPage, ByVal list As ListBox, ByVal browser As BrowserControls.WebBrowserEvents, ByVal label As Label, ByVal pathBox As TextBox, ByVal group As GroupBox, ByVal intRadio As RadioButton, ByVal cnRadio As RadioButton, ByVal boxes As CheckBox(), ByVal buttons As Button())
        Dim boxTexts As String() = {"ExecWithAcc", "ExecWithTsk", "ExecWithCls"}
        Dim boxHandlers As EventHandler() = {AddressOf Me.ExecuteWithAccount, AddressOf Me.ExecuteWithTask, AddressOf Me.ExecuteWithClose}
        Dim buttonKeys As Keys() = {Keys.F1, Keys.F2, Keys.F3, Keys.F4, Keys.F5, Keys.F6, Keys.F8, Keys.F11}

        page.Size = New System.Drawing.Size(684, 595)
        list.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        list.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        list.Location = New System.Drawing.Point(6, 6)
        list.Size = New System.Drawing.Size(200, 446)
        browser.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        browser.Location = New System.Drawing.Point(212, 6)
        browser.Size = New System.Drawing.Size(466, 446)
        AddHandler browser.NewWindow, AddressOf Me.OnNewWindowHandler
        AddHandler browser.PreviewKeyDown, AddressOf Me.HandlePreviewKeyDown
        AddHandler browser.DocumentCompleted, AddressOf Me.OnDocumentCompleted
        label.AutoSize = True
        label.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        label.Location = New System.Drawing.Point(6, 463)
        label.Text = "GamePath"
        pathBox.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pathBox.Location = New System.Drawing.Point(80, 460)
        pathBox.Size = New System.Drawing.Size(598, 20)
        group.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        group.Location = New System.Drawing.Point(6, 486)
        group.Size = New System.Drawing.Size(672, 46)
        intRadio.Text = "INT"
        cnRadio.Text = "CN"
        intRadio.Location = New System.Drawing.Point(10, 16)
        cnRadio.Location = New System.Drawing.Point(80, 16)
        intRadio.Size = New System.Drawing.Size(64, 24)
        cnRadio.Size = New System.Drawing.Size(64, 24)
        AddHandler intRadio.CheckedChanged, AddressOf Me.ApplyIntLocale
        AddHandler cnRadio.CheckedChanged, AddressOf Me.ApplyCnLocale
        group.Controls.Add(intRadio)
        group.Controls.Add(cnRadio)
        For i As Integer = 0 To 2
            boxes(i).Text = boxTexts(i)
            boxes(i).Location = New System.Drawing.Point(160 + 120 * i, 16)
            boxes(i).Size = New System.Drawing.Size(112, 24)
            AddHandler boxes(i).CheckedChanged, boxHandlers(i)
            group.Controls.Add(boxes(i))
        Next
        For i As Integer = 0 To 7
            buttons(i).Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            buttons(i).Location = New System.Drawing.Point(6 + 84 * i, 540)
            buttons(i).Size = New System.Drawing.Size(78, 26)
            buttons(i).Tag = buttonKeys(i)
            buttons(i).Text = buttonKeys(i).ToString()
            AddHandler buttons(i).Click, AddressOf Me.RunButtonCommand
            page.Controls.Add(buttons(i))
        Next
        page.Controls.Add(list)
        page.Controls.Add(browser)
        page.Controls.Add(label)
        page.Controls.Add(pathBox)
        page.Controls.Add(group)
    End Sub

    ''' <summary>
    ''' A command button runs the keyboard command whose key it holds.
    ''' </summary>
    Private Sub RunButtonCommand(ByVal sender As Object, ByVal e As EventArgs)
        Me.HandleKeyDown(sender, New KeyEventArgs(CType(CType(sender, Button).Tag, Keys)))
    End Sub

End Class
End Namespace
