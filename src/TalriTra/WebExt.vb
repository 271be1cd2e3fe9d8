' Serves a page hosted in the application, which calls these public members through
' window.external, with random wallpaper choices and a clickable list of quick-launch files. The
' constructor scans four wallpaper folders once into allPictures: index 0 is a shared pool, and
' indexes 1 to 3 each add a tab's own folder to that pool. The shortcut list is rebuilt from disk
' on every call, and its generated markup calls back runLnk, openLnkDir and getLnkHtml with the
' same index. Option Compare Text makes every = string test here case-insensitive, so ".LNK"
' matches ".lnk".
Option Compare Text

Imports System.Text.RegularExpressions

Namespace TalriTra
<System.Runtime.InteropServices.ComVisible(True)>
Public Class WebExt
    ''' <summary>
    ''' Position matters: entry 0 is the shared folder and entries 1 to 3 line up with allPictures
    ''' and with the index that the page passes in.
    ''' </summary>
    Private wpDir() As String = {
        IO.Path.Combine(Application.StartupPath, "wallpaper"),
        IO.Path.Combine(Application.StartupPath, "wallpaper\gs"),
        IO.Path.Combine(Application.StartupPath, "wallpaper\hs"),
        IO.Path.Combine(Application.StartupPath, "wallpaper\zz")
    }
    Private allPictures As New List(Of List(Of String))
    ''' <summary>
    ''' Upper bound 2 gives three slots, one for each tab index 1 to 3, and each slot holds the
    ''' Windows path last picked for that tab.
    ''' </summary>
    Friend _selectedWallpapers(2) As String
    Private allLnk() As String = {
        IO.Path.Combine(Application.StartupPath, "lnk"),
        IO.Path.Combine(Application.StartupPath, "lnk\gs"),
        IO.Path.Combine(Application.StartupPath, "lnk\hs"),
        IO.Path.Combine(Application.StartupPath, "lnk\zz")
    }
    Public Function appname() As String
        Return "Dalbero TalriTra"
    End Function
    Public Function version() As String
        Return My.Application.Info.Version.ToString(3)
    End Function
    Public Sub New()
        Me.LoadWallpaperFiles()
    End Sub
    ''' <summary>
    ''' Always rebuilds exactly four lists, using an empty list for a missing folder, so
    ''' allPictures(0) to allPictures(3) stay aligned with wpDir.
    ''' </summary>
    Friend Sub LoadWallpaperFiles()
        ' The pattern is anchored at the end, so "a.JPG" matches but "a.jpg.txt" does not.
        Const PIC_PATTERN As String = "\.(png|gif|bmp|jpe?g|jfif|jpe)$"
        For Each lst In allPictures
            lst.Clear()
        Next
        allPictures.Clear()

        For i = 0 To 3
            If IO.Directory.Exists(Me.wpDir(i)) Then
                allPictures.Add(IO.Directory.GetFiles(wpDir(i), "*.*", IO.SearchOption.TopDirectoryOnly).Where(Function(s) Regex.IsMatch(s, PIC_PATTERN, RegexOptions.IgnoreCase)).ToList)
            Else
                allPictures.Add(New List(Of String))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives the size of the candidate pool: 5 shared and 2 tab pictures give 7 for that tab, and
    ''' an index above 3 gives 0.
    ''' </summary>
    Public Function hasWallpaper(index As Integer) As Integer
        If index <= 0 Then
            Return allPictures(0).Count
        ElseIf index <= 3 Then
            Return allPictures(0).Count + allPictures(index).Count
        End If
        Return 0
    End Function
    Public Function rndWallpaper(index As Integer) As String
        Dim n As String
        ' The result falls in 0 to count-1. With 5 shared and 2 tab pictures, i=6 takes the tab
        ' list's item 6-5=1.
        Dim i As Integer = WebExt.rnd(hasWallpaper(index))
        If index > 0 Then
            If i >= allPictures(0).Count Then
                n = allPictures(index)(i - allPictures(0).Count)
            Else
                n = allPictures(0)(i)
            End If
        Else
            n = allPictures(0)(i)
        End If
        ' Index 1..3 maps to slots 0..2 of the three-slot array. The shared-only pool (index 0)
        ' belongs to no tab, so it fills no slot.
        If index > 0 Then _selectedWallpapers(index - 1) = n
        ' The slot keeps the backslash path, and only the returned copy uses forward slashes.
        Return n.Replace("\", "/")
    End Function
    ''' <summary>
    ''' Each overload keeps one Static Random that is reused across calls instead of being reseeded.
    ''' The max value is exclusive.
    ''' </summary>
    Private Shared Function rnd(ByVal min As Integer, ByVal max As Integer) As Integer
        Static rndGen As New Random
        Return rndGen.Next(min, max)
    End Function
    Private Shared Function rnd(ByVal max As Integer) As Integer
        Static rndGen As New Random
        Return rndGen.Next(0, max)
    End Function


    ''' <summary>
    ''' Returns a flag rather than a count: 1 if the folder exists and holds any file of any type.
    ''' </summary>
    Public Function hasLnk(index As Integer) As Integer
        If Not IO.Directory.Exists(allLnk(index)) Then
            Return 0
        End If
        Dim files() = IO.Directory.GetFiles(allLnk(index), "*.*", IO.SearchOption.TopDirectoryOnly)
        If files.Length > 0 Then
            Return 1
        End If
        Return 0
    End Function
    Private Declare Unicode Function StrCmpLogicalW Lib "Shlwapi.dll" (ByVal p0 As String, ByVal p1 As String) As Integer
    Public Function getLnkHtml(index As Integer) As String
        ' Clicking the header reloads the element lnks from this same method, and right-clicking
        ' it opens the folder.
        Dim html As String = "<br/><b onclick=""lnks.innerHTML=window.external.getLnkHtml(" & index & ")"" oncontextmenu=""window.external.openLnkDir(" & index & ")"" title=""点击刷新列表，右击定位文件！"" style=""cursor:pointer"">快速运行：</b>"

        '列出当前所有文件，然后遍历文件加载到html上
        If Me.hasLnk(index) < 1 Then
            Return html
        End If

        Dim files() = IO.Directory.GetFiles(allLnk(index), "*.*", IO.SearchOption.TopDirectoryOnly)
        ' Gives natural order, so "2.lnk" comes before "10.lnk".
        Array.Sort(files, Function(x, y) StrCmpLogicalW(x, y))
        Dim src As String = Nothing
        ' One parser is reused for every .url file in the loop.
        Dim ini As New IniParsing.IniFile()
        For Each f In files
            ' A file can disappear between listing the folder and reaching it here.
            If IO.File.Exists(f) Then
                ' The resolved target only becomes the tooltip. A .url file is read as INI text
                ' for the URL key of its InternetShortcut section.
                If IO.Path.GetExtension(f) = ".lnk" Then
                    src = ShellLinks.ShellLinkHelper.GetShortcutTarget(f)
                ElseIf IO.Path.GetExtension(f) = ".url" Then
                    ini.ParseText(IO.File.ReadAllText(f, System.Text.Encoding.Default))
                    src = ini.FindValue("InternetShortcut", "URL")
                Else
                    src = IO.Path.GetFileName(f)
                End If
                ' {0} is the file name that goes back to runLnk, so it is JS-escaped for the
                ' quoted string and then HTML-encoded for the attribute. Each link is followed by
                ' " | ".
                html &= String.Format("<a href=""javascript:window.external.runLnk('{0}',{3})"" oncontextmenu=""window.external.openLnkDir({3},'{0}')"" title=""{2}"">{1}</a> | ",
                                      System.Net.WebUtility.HtmlEncode(JsEncode(IO.Path.GetFileName(f))),
                                      System.Net.WebUtility.HtmlEncode(IO.Path.GetFileNameWithoutExtension(f)),
                                      System.Net.WebUtility.HtmlEncode(src),
                                      index)
            End If
        Next

        ' Drops the final three-character " | " separator.
        Return html.Remove(html.Length - 3)
    End Function
    Private Shared Function JsEncode(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In s
            If AscW(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function
    Public Sub runLnk(ByVal name As String, ByVal index As Integer)
        Dim fname As String = IO.Path.Combine(allLnk(index), name)

        If IO.File.Exists(fname) Then
            ' Opens the file through its shell association.
            Process.Start(fname)
        Else
            MsgBox("文件 " & name & "不存在！", MsgBoxStyle.Exclamation)
        End If
    End Sub
    Public Function openLnkDir(index As Integer, Optional fname As String = Nothing) As Boolean
        Dim folder As String

        If Not IO.Directory.Exists(allLnk(index)) Then
            IO.Directory.CreateDirectory(allLnk(index))
        End If
        ' For a String, = Nothing is also true for "", so an empty name uses the placeholder too.
        If fname = Nothing Then
            folder = IO.Path.Combine(allLnk(index), "xxx")
        Else
            folder = IO.Path.Combine(allLnk(index), fname)
        End If
        ShellLinks.ShellLinkHelper.OpenFolderAndSelect(folder)
        Return False
    End Function
    Public Function openWPDir(index As Integer?) As Boolean
        If Me.wpDir Is Nothing OrElse Me.wpDir.Length <= 0 Then
            Return False
        End If
        ' A null index, or one at 4 or above, returns False without opening anything.
        If index Is Nothing OrElse index >= Me.wpDir.Length Then
            Return False
        End If
        Dim folder As String = Me.wpDir(index.Value)
        If Not IO.Directory.Exists(folder) Then
            IO.Directory.CreateDirectory(folder)
        End If
        Dim folder2 As String = IO.Path.Combine(folder, "xxx")
        ShellLinks.ShellLinkHelper.OpenFolderAndSelect(folder2)
        Return False
    End Function
End Class
End Namespace
