Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' StartApplication runs before MainForm is constructed, which is the same order the
            ' test harness uses.
            Global.AccountSwitcher.Forms.MainForm.StartApplication()
            Me.MainForm = New Global.AccountSwitcher.Forms.MainForm
        End Sub
    End Class
End Namespace
