' Declares the designer-managed half of the main window: the tab pages, lists, buttons, option
' boxes and browser controls bound with WithEvents, plus per-game settings kept in parallel
' arrays. File and page paths are built from the startup folder when the form is created. Registry
' key paths are grouped by key family, and process names are grouped by game. The constructor runs
' InitializeComponent, and Dispose releases the component container before base disposal. Option
' Compare Text makes comparisons with = and Like case-insensitive for every string in this file,
' process names included.
Option Compare Text

Namespace AccountSwitcher.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these controls' events; each field
    ''' starts as Nothing and is re-hooked automatically whenever it is assigned a new control.
    ''' </summary>
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Button2 As Button
    Friend WithEvents WebBrowserExt1 As BrowserControls.WebBrowserEvents
    Friend WithEvents Button7 As Button
    Friend WithEvents Button6 As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents Button5 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents Button10 As Button
    Friend WithEvents WebBrowserExt2 As BrowserControls.WebBrowserEvents
    Friend WithEvents Button15 As Button
    Friend WithEvents Button14 As Button
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents Button13 As Button
    Friend WithEvents Button12 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents Button9 As Button
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents ListBox3 As ListBox
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents Button8 As Button
    Friend WithEvents Button16 As Button
    Friend WithEvents Button24 As Button
    Friend WithEvents WebBrowserExt4 As BrowserControls.WebBrowserEvents

    Private _aboutUrl As String = "https://about.example/about/?app=mas"
    ''' <summary>
    ''' GetStartupPath is evaluated while the instance fields initialize, so these page paths are
    ''' fixed for the form's lifetime; moving the executable's folder after launch would not update
    ''' them.
    ''' </summary>
    Private _pageUrls As String() = New String() {CombinePaths(GetStartupPath(), "html\index.htm"), CombinePaths(GetStartupPath(), "html\sas.htm"), CombinePaths(GetStartupPath(), "html\zzz.htm")}
    Private _ignoreEvents As Boolean = True
    ''' <summary>
    ''' One shared settings file plus one per game, all resolved beside the executable at
    ''' construction, like the page paths above.
    ''' </summary>
    Private _settingsPath As String = CombinePaths(GetStartupPath(), "setting.ini")
    Private _genshinSettingsPath As String = CombinePaths(GetStartupPath(), "setting-gs.ini")
    Private _starRailSettingsPath As String = CombinePaths(GetStartupPath(), "setting-hs.ini")
    Private _zenlessSettingsPath As String = CombinePaths(GetStartupPath(), "setting-zz.ini")
    ''' <summary>
    ''' Each game has two keys, one per family; the second key of each pair is collected into
    ''' _chinaRegistryKeys below, the first into _globalRegistryKeys. Some paths contain non-ASCII
    ''' characters, so the file must be saved in an encoding that keeps them intact.
    ''' </summary>
    Private _genshinRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\Genshin Impact"
    Private _genshinLanraraRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\原神"
    Private _starRailRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\Cognosphere\Star Rail"
    Private _starRailLanraraRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\崩坏：星穹铁道"
    Private _zenlessRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\ZenlessZoneZero"
    Private _zenlessLanraraRegistryKey As String = "HKEY_CURRENT_USER\SOFTWARE\lanraRa\绝区零"
    ''' <summary>
    ''' Two fixed identifier strings kept as fields so code can reference them by name instead of
    ''' repeating the literals.
    ''' </summary>
    Private _globalSdkId As String = "MIHOYOSDK_ADL_PROD_OVERSEA_h1158948810"
    Private _chinaSdkId As String = "MIHOYOSDK_ADL_PROD_CN_h3123967166"
    ''' <summary>
    ''' Instance field initializers run in declaration order, so this array must stay below the six
    ''' key fields it reads. If it is moved above them, it would capture Nothing. The same applies
    ''' to _chinaRegistryKeys and _processNames.
    ''' </summary>
    Private _globalRegistryKeys As String() = New String() {_genshinRegistryKey, _starRailRegistryKey, _zenlessRegistryKey}
    Private _chinaRegistryKeys As String() = New String() {_genshinLanraraRegistryKey, _starRailLanraraRegistryKey, _zenlessLanraraRegistryKey}
    ''' <summary>
    ''' Each per-game array holds two process names; where a game has one name, it fills both slots
    ''' so either slot yields a usable value.
    ''' </summary>
    Private _genshinProcessNames As String() = New String() {"GenshinImpact", "YuanShen"}
    Private _starRailProcessNames As String() = New String() {"StarRail", "StarRail"}
    Private _zenlessProcessNames As String() = New String() {"ZenlessZoneZero", "ZenlessZoneZero"}
    ''' <summary>
    ''' Every per-game array here holds three entries in the same order: Genshin, Star Rail,
    ''' Zenless. The pages in _pageUrls and the slots in _lastAccountIndexes follow that count.
    ''' Adding a game means extending all of them together.
    ''' </summary>
    Private _processNames As String()() = New String()() {_genshinProcessNames, _starRailProcessNames, _zenlessProcessNames}
    ''' <summary>
    ''' The list index of each game's last used account, -1 while there is none.
    ''' </summary>
    Private _lastAccountIndexes As Integer() = New Integer() {-1, -1, -1}

    ''' <summary>
    ''' Field initializers above run before this body, so every path and array is ready by the time
    ''' InitializeComponent builds the controls.
    ''' </summary>
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally guarantees the base form disposes even if the component container throws
        ' while disposing.
        Try
            ' When disposing is False, the call came from finalization and managed components are
            ' left alone; only the base call runs.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
