' Stand-in for the Citrix Workspace 2507 client installer, which cannot be had here. It is built
' and embedded in the program as the CitrixWorkspaceFullInstaller resource. Run with the install
' switches, it registers itself under the Uninstall key as the real installer does; with
' /uninstall it removes that entry.

Module Setup
    Private Const UninstallKey As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\CitrixWorkspace"

    Function Main(args As String()) As Integer
        If args.Contains("/uninstall") Then
            Registry.LocalMachine.DeleteSubKeyTree(UninstallKey, False)
            Return 0
        End If
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(UninstallKey)
            key.SetValue("DisplayName", "Citrix Workspace 2507")
            key.SetValue("DisplayVersion", "25.7.0")
            key.SetValue("VersionMajor", 25, RegistryValueKind.DWord)
            key.SetValue("VersionMinor", 7, RegistryValueKind.DWord)
            key.SetValue("InstallDate", Date.Today.ToString("yyyyMMdd"))
            key.SetValue("UninstallString", """" + Reflection.Assembly.GetEntryAssembly().Location + """ /uninstall")
        End Using
        Return 0
    End Function
End Module
