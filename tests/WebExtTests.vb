Imports TalriTra

Public Class WebExtTests
    Implements IDisposable

    Private Shared Function Beside(ParamArray ByVal parts As String()) As String
        Return Path.Combine({Application.StartupPath}.Concat(parts).ToArray())
    End Function

    Private Shared Sub WriteFiles(ByVal folder As String, ParamArray ByVal names As String())
        Directory.CreateDirectory(folder)
        For Each name In names
            File.WriteAllText(Path.Combine(folder, name), "")
        Next
    End Sub

    ''' <summary>
    ''' Calling Dispose here removes any "wallpaper" and "lnk" folders left beside the program, so
    ''' each test starts from nothing and cleans up after itself.
    ''' </summary>
    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each folder In {"wallpaper", "lnk"}
            If Directory.Exists(Beside(folder)) Then Directory.Delete(Beside(folder), True)
        Next
    End Sub

    <Fact>
    Public Sub WallpaperPoolsAndRandomChoice()
        ' Image matching ignores case and skips notes.txt: index 0 counts the two root images, 1
        ' adds gs for 3, 2 adds the empty hs for 2, and 4 gives 0.
        WriteFiles(Beside("wallpaper"), "a.png", "B.JPG", "notes.txt")
        WriteFiles(Beside("wallpaper", "gs"), "c.jfif")
        WriteFiles(Beside("wallpaper", "hs"))
        Dim ext As New WebExt()
        Assert.Equal({2, 3, 2, 0}, {ext.hasWallpaper(0), ext.hasWallpaper(1), ext.hasWallpaper(2), ext.hasWallpaper(4)})
        ' Backslashes become slashes on both sides, so paths compare alike on any platform.
        Dim pool As String() = {"a.png", "B.JPG", "gs/c.jfif"}.Select(Function(f) Beside("wallpaper", f).Replace("\", "/")).ToArray()
        Dim chosen As String = ext.rndWallpaper(1)
        Assert.Contains(chosen, pool)
        ' The choice for index 1 is recorded in slot 0 of _selectedWallpapers.
        Assert.Equal(chosen, ext._selectedWallpapers(0).Replace("\", "/"))
        ' Index 0 draws only from the root images.
        Assert.Contains(ext.rndWallpaper(0), pool.Take(2))
        WriteFiles(Beside("wallpaper", "hs"), "d.gif")
        ' The new hs file is expected in the count once LoadWallpaperFiles has run again.
        ext.LoadWallpaperFiles()
        Assert.Equal(3, ext.hasWallpaper(2))
    End Sub

    <Fact>
    Public Sub QuickRunListShowsEachKindOfFile()
        WriteFiles(Beside("lnk"))
        File.WriteAllText(Beside("lnk", "site.url"), "[InternetShortcut]" & vbCrLf & "URL=https://site.example/")
        WriteFiles(Beside("lnk", "gs"))
        File.WriteAllBytes(Beside("lnk", "gs", "game.lnk"), ShortcutBytes("/games/", "play.exe"))
        WriteFiles(Beside("lnk", "hs"), "it's é.txt")
        Dim ext As New WebExt()
        ' Index 3 has no folder, so only the header comes back, with "(3)" in it and no links.
        Dim header As String = ext.getLnkHtml(3)
        Assert.Equal(0, ext.hasLnk(3))
        Assert.EndsWith("快速运行：</b>", header)
        Assert.Equal(header.Replace("(3)", "(0)") & "<a href=""javascript:window.external.runLnk('site\u002eurl',0)"" oncontextmenu=""window.external.openLnkDir(0,'site\u002eurl')"" title=""https://site.example/"">site</a>", ext.getLnkHtml(0))
        Assert.Contains("title=""/games/play.exe"">game</a>", ext.getLnkHtml(1))
        ' The title and link text use HTML numeric entities, such as &#39; for the apostrophe and
        ' &#233; for é.
        Assert.Contains("runLnk('it\u0027s\u0020\u00e9\u002etxt',2)"" oncontextmenu=""window.external.openLnkDir(2,'it\u0027s\u0020\u00e9\u002etxt')"" title=""it&#39;s &#233;.txt"">it&#39;s &#233;</a>", ext.getLnkHtml(2))
    End Sub

    <Fact>
    Public Sub RunLnkStartsAFileOrShowsTheMessage()
        Dim mark As String = Beside("lnk", "gs", "ran")
        WriteFiles(Beside("lnk", "gs"))
        ' The script creates the mark file when it runs, and chmod makes it executable.
        File.WriteAllText(Beside("lnk", "gs", "mark.sh"), "#!/bin/sh" & vbLf & "touch '" & mark & "'" & vbLf)
        Process.Start("chmod", "+x """ & Beside("lnk", "gs", "mark.sh") & """").WaitForExit()
        Dim ext As New WebExt()
        ext.runLnk("mark.sh", 1)
        Dim waited As Integer = 0
        ' runLnk does not wait for the started process, so the mark file is polled for up to about
        ' five seconds.
        Do Until File.Exists(mark) OrElse waited > 5000
            Threading.Thread.Sleep(100)
            waited += 100
        Loop
        Assert.True(File.Exists(mark))
        File.Delete(mark)
        ' A missing file should bring one dialog and start nothing.
        Assert.Equal(1, CloseDialogsDuring(Sub() ext.runLnk("missing.sh", 1)))
        Assert.False(File.Exists(mark))
    End Sub

    <Fact>
    Public Sub OpenWPDirWithoutAFolderOpensNothing()
        Dim ext As New WebExt()
        ' Without a folder for the index, openWPDir returns False and does not create the
        ' wallpaper folder.
        Assert.False(ext.openWPDir(Nothing))
        Assert.False(ext.openWPDir(4))
        Assert.False(Directory.Exists(Beside("wallpaper")))
    End Sub
End Class
