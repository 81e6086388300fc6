''' <summary>
''' One run of the README's start command (stubs/start.sh) on the display in DISPLAY, with a fresh
''' home, drive C: and registry of its own. Dispose ends every process of the run by its group id.
''' </summary>
Friend Class WindowsHost
    Implements IDisposable

    Private Shared ReadOnly Project As String = FindProject()
    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "rendanor-" + Guid.NewGuid().ToString("N"))
    Public ReadOnly DriveC As String = Path.Combine(Home, "drive_c")
    Private ReadOnly runs As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(DriveC)
    End Sub

    Private Shared Function FindProject() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "stubs", "start.sh"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    ''' <summary>
    ''' Starts the start command in its own process group; with a hosts file, under a mount
    ''' namespace whose /etc/hosts is that file, so that no name goes out to DNS.
    ''' </summary>
    Public Function Start(Optional arguments As String = "", Optional hostsFile As String = Nothing) As Process
        Dim command As String = "bash " + Path.Combine(Project, "stubs", "start.sh") + " " + arguments
        If hostsFile IsNot Nothing Then
            command = "unshare -m sh -c ""mount --bind " + hostsFile + " /etc/hosts && exec " + command + """"
        End If
        Dim info As New ProcessStartInfo("setsid", command) With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Home, "registry")
        Dim run As Process = Process.Start(info)
        runs.Add(run)
        Return run
    End Function

    Public Shared Function WindowShown(name As String) As Boolean
        Using search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name """ + name + """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return search.StandardOutput.ReadToEnd().Trim() <> ""
        End Using
    End Function

    Public Shared Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Threading.Thread.Sleep(250)
        Loop
        Return True
    End Function

    ''' <summary>Answers the program's next message box with Return; False when none comes.</summary>
    Public Shared Function AnswerMessageBox(seconds As Integer) As Boolean
        If Not WaitFor(Function() WindowShown("^Installer$"), seconds) Then Return False
        Threading.Thread.Sleep(500)
        Process.Start("xdotool", "key Return").WaitForExit()
        Return WaitFor(Function() Not WindowShown("^Installer$"), 10)
    End Function

    ''' <summary>A value as Mono's registry stores it, or Nothing.</summary>
    Private Function RegistryValue(hive As String, key As String, name As String) As String
        Dim values As String = Path.Combine(hive, key.ToLower().Replace("\", "/"), "values.xml")
        If Not File.Exists(values) Then Return Nothing
        Return XDocument.Load(values).Root.Elements("value").FirstOrDefault(Function(v) v.@name = name)?.Value
    End Function

    Public Function LocalMachine(key As String, name As String) As String
        Return RegistryValue(Path.Combine(Home, "registry", "LocalMachine"), key, name)
    End Function

    Public Function CurrentUser(key As String, name As String) As String
        Return RegistryValue(Path.Combine(Home, ".mono", "registry", "CurrentUser"), key, name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each run As Process In runs
            If Not run.HasExited Then Process.Start("kill", "-KILL -- -" + run.Id.ToString()).WaitForExit()
            run.Dispose()
        Next
        Directory.Delete(Home, True)
    End Sub
End Class
