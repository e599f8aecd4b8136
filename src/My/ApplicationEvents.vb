Namespace My

    ' The following events are available for MyApplication:
    '
    ' Startup: Raised when the application starts, before the startup form is created.
    ' Shutdown: Raised after all application forms are closed.
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Takes the signed-in user's session values from the command line, in the order username,
        ''' name, group, location, and the web service's address from the WEB_PATH setting.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim args As New List(Of String)(e.CommandLine)
            args.AddRange(New String() {"", "", "", ""})
            E_USERNAME = args(0)
            E_NAME = args(1)
            E_SGROUP = args(2)
            E_LOCATION = args(3)
            WEB_PATH = My.Settings.WEB_PATH
        End Sub
    End Class
End Namespace
