Imports ShellLinks

Public Class ShellLinkHelperTests
    <Fact>
    Public Sub GetShortcutTargetReadsALinkAndReportsOtherFiles()
        Dim link As String = Path.Combine(Application.StartupPath, "test.lnk")
        ' The shortcut is built from a base path and a relative part, and GetShortcutTarget must
        ' join them.
        File.WriteAllBytes(link, ShortcutBytes("/opt/game/", "bin/start.exe"))
        Assert.Equal("/opt/game/bin/start.exe", ShellLinkHelper.GetShortcutTarget(link))
        File.WriteAllText(link, "no shortcut")
        ' Preset to "unset" so the assertion proves that a file that is not a shortcut yields
        ' Nothing, after one dialog.
        Dim target As String = "unset"
        Assert.Equal(1, CloseDialogsDuring(Sub() target = ShellLinkHelper.GetShortcutTarget(link)))
        Assert.Null(target)
        File.Delete(link)
    End Sub
End Class
