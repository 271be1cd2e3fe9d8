Imports AccountSwitcher.Forms

Public Class MainFormTests
    <Fact>
    Public Sub AccountListFollowsAccSortAndMarksAccLast()
        ResetIniFiles("setting-gs.ini", "[Data]" & vbLf & "a=1" & vbLf & "b=2" & vbLf & "c=3" & vbLf & "[Time]" & vbLf & "a=2026-01-02 10:00" & vbLf & "[Setting]" & vbLf & "AccSort=b,a,x" & vbLf & "AccLast=a")
        Dim form As MainForm = StartForm()
        Assert.Equal({"b", "a", "c"}, form.ListBox1.Items.Cast(Of String)().ToArray())
        Assert.Equal("a", form.ListBox1.SelectedItem)
        form.Close()
        Assert.Equal("b,a,c", ReadIni("setting-gs.ini", "AccSort"))
    End Sub
End Class
