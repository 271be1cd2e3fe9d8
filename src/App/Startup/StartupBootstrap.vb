Namespace App.Startup
    Friend NotInheritable Class StartupBootstrap
        ''' <summary>
        ''' Called by MainForm.StartApplication before the main form is created. It does nothing.
        ''' </summary>
        Friend Shared Sub EmptyHook()
        End Sub
    End Class
End Namespace
