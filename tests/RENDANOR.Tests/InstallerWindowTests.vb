''' <summary>
''' Checks that starting the program shows a window titled with its version.
''' </summary>
Public Class InstallerWindowTests

    <Fact>
    Public Sub StartCommandShowsTheInstallerWindowWithItsVersion()
        Using host As New WindowsHost()
            host.Start()
            Dim version As String = GetType(Installer).Assembly.GetName().Version.ToString()
            ' The dots are escaped because xdotool matches the name as a regular expression.
            Assert.True(WindowsHost.WaitFor(Function() WindowsHost.WindowShown("^Fabrikam citrix installer Ver " + version.Replace(".", "\.") + "$"), 60))
        End Using
    End Sub
End Class
