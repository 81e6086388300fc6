''' <summary>
''' Runs the whole install through WindowsHost and checks what it leaves behind: values in Mono's
''' registry store, Chrome's preferences file, the icon and the desktop shortcut. Install starts the
''' program, answers a given count of message boxes and waits for it to close. Tests that place a
''' chrome.exe answer one box, and tests that place none answer two.
''' </summary>
Public Class InstallJobTests
    Private Const UninstallKey As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\CitrixWorkspace"
    ''' <summary>
    ''' FixHostsTests uses this too; both join it under host.DriveC to place an empty chrome.exe.
    ''' </summary>
    Friend Const ChromeExe As String = "C:\Program Files\Google\Chrome\Application\chrome.exe"

    ''' <summary>Writes Chrome's preferences where the program reads them.</summary>
    Private Shared Function WritePreferences(host As WindowsHost, text As String) As String
        ' Mono keeps local application data under .local/share in HOME, which WindowsHost sets to
        ' host.Home.
        Dim preferences As String = Path.Combine(host.Home, ".local", "share\google\chrome\user data\default\preferences")
        Directory.CreateDirectory(Path.GetDirectoryName(preferences))
        File.WriteAllText(preferences, text)
        Return preferences
    End Function

    ''' <summary>Runs the install, answers its message boxes and waits until the program closes.</summary>
    Private Shared Sub Install(host As WindowsHost, messageBoxes As Integer)
        Dim run As Process = host.Start()
        For answered As Integer = 1 To messageBoxes
            ' Each box must appear within 120 seconds, and the failure message names the box by
            ' its number.
            Assert.True(WindowsHost.AnswerMessageBox(120), "message box " & answered)
        Next
        Assert.True(run.WaitForExit(30000), "the program did not close")
    End Sub

    <Fact>
    Public Sub InstallRunsToFinishedWithChrome()
        Using host As New WindowsHost()
            File.WriteAllText(Path.Combine(host.DriveC, ChromeExe), "")
            ' pdf is already listed, so the program is expected to put ica in front of it, giving
            ' ica:pdf.
            Dim preferences As String = WritePreferences(host, "{""download"":{""extensions_to_open"":""pdf"",""prompt_for_download"":false}}")
            Install(host, 1)

            Assert.Equal("Citrix Workspace 2507", host.LocalMachine(UninstallKey, "DisplayName"))
            Assert.Equal(Date.Today.ToString("yyyyMMdd"), host.LocalMachine(UninstallKey, "InstallDate"))
            Assert.Equal("manual", host.CurrentUser("Software\Citrix\Receiver", "AutoUpdateCheck"))
            Assert.Equal("LTSR", host.LocalMachine("SOFTWARE\Wow6432Node\Citrix\Receiver", "AutoUpdateStream"))
            ' The installer ran from the user's own Temp folder, and every deployed file is gone.
            Dim temp As String = Path.Combine(host.Home, ".local", "share\Temp\")
            Assert.Equal("""" + temp + "CitrixWorkspaceFullInstaller.exe"" /uninstall", host.LocalMachine(UninstallKey, "UninstallString"))
            Assert.False(File.Exists(temp + "CitrixWorkspaceFullInstaller.exe"))
            Assert.False(File.Exists(temp + "current_user_citrix_settings.reg"))
            Assert.False(File.Exists(temp + "local_machine_citrix_settings.reg"))
            Assert.Contains("""extensions_to_open"":""ica:pdf""", File.ReadAllText(preferences))
            Assert.True(File.Exists(Path.Combine(host.DriveC, "C:\temp\Shaam.ico")))
            ' The shortcut is plain Name=value text, as the WScript.Shell class beside the program
            ' saves it.
            Dim shortcut As String() = File.ReadAllLines(Path.Combine(host.Home, "Desktop\SHAAM.lnk"))
            Assert.Contains("TargetPath=" + ChromeExe, shortcut)
            Assert.Contains("Arguments=https://shaam.taxes.gov.il/myz/pages/homepage.aspx", shortcut)
            Assert.Contains("IconLocation=C:\temp\Shaam.ico", shortcut)
        End Using
    End Sub

    <Fact>
    Public Sub PerUserChromeGetsTheShortcutAndAnIcaListBesideOtherDownloadKeys()
        Using host As New WindowsHost()
            Dim preferences As String = WritePreferences(host, "{""download"":{""prompt_for_download"":false}}")
            Dim chrome As String = Path.Combine(host.Home, ".local", "share\Google\Chrome\Application")
            File.WriteAllText(chrome + "\chrome.exe", "")
            Install(host, 1)

            ' The whole file is compared: with no list present, extensions_to_open is added as ica
            ' ahead of the existing key.
            Assert.Equal("{""download"":{""extensions_to_open"":""ica"",""prompt_for_download"":false}}", File.ReadAllText(preferences))
            Assert.Contains("TargetPath=" + chrome + "\chrome.exe", File.ReadAllLines(Path.Combine(host.Home, "Desktop\SHAAM.lnk")))
        End Using
    End Sub

    <Fact>
    Public Sub AnInstalledClientThatCannotBeUninstalledStopsTheRun()
        Using host As New WindowsHost()
            ' Mono's registry store keeps each key as a lower-case folder path holding a
            ' values.xml file, which this builds by hand.
            Dim key As String = Path.Combine(host.Home, "registry", "LocalMachine", UninstallKey.ToLower().Replace("\", "/"))
            Directory.CreateDirectory(key)
            ' This lists a 25.7 client as installed, whose uninstall command points at a setup.exe
            ' that does not exist.
            File.WriteAllText(Path.Combine(key, "values.xml"), "<values><value name=""DisplayName"" type=""string"">Citrix Workspace 2507</value>" +
                "<value name=""VersionMajor"" type=""int"">25</value><value name=""VersionMinor"" type=""int"">7</value>" +
                "<value name=""InstallDate"" type=""string"">20250101</value><value name=""UninstallString"" type=""string"">""C:\Citrix\setup.exe"" /uninstall</value></values>")
            ' No box is answered here; the program is only expected to close by itself within 60
            ' seconds.
            Assert.True(host.Start().WaitForExit(60000), "the program did not close")

            ' An unchanged install date shows that the installer did not run again.
            Assert.Equal("20250101", host.LocalMachine(UninstallKey, "InstallDate"))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutChromeTheRunWarnsAndStillFinishesAndKeepsAListedIca()
        Using host As New WindowsHost()
            Dim text As String = "{""download"":{""extensions_to_open"":""ica:pdf""}}"
            Dim preferences As String = WritePreferences(host, text)
            ' Without a chrome.exe the run also shows a warning, so two boxes are answered.
            Install(host, 2)

            ' ica is already in the list, so the preferences must stay exactly as written.
            Assert.Equal(text, File.ReadAllText(preferences))
            Assert.Equal("LTSR", host.LocalMachine("SOFTWARE\Wow6432Node\Citrix\Receiver", "AutoUpdateStream"))
        End Using
    End Sub

    <Fact>
    Public Sub PreferencesWithoutADownloadBlockAreLeftAlone()
        Using host As New WindowsHost()
            Dim text As String = "{""browser"":{""has_seen_welcome_page"":true}}"
            Dim preferences As String = WritePreferences(host, text)
            Install(host, 2)

            Assert.Equal(text, File.ReadAllText(preferences))
        End Using
    End Sub
End Class
