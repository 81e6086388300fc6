' Drives a two-stage client install from a form whose rich text box serves as a colored progress
' log. A normal launch runs BackgroundWorker1, which checks the OS name and free disk space and
' writes the embedded installer to the user's Temp folder. It then removes any same-or-newer
' installed client, runs the silent install, confirms it in the registry, imports per-user
' settings, edits the browser preferences and creates a desktop shortcut. Next it relaunches this
' executable with the runas verb and waits; that elevated copy sees a second running instance and
' runs BackgroundWorker2, which can rewrite HOSTS entries and imports machine-wide registry
' settings. Both workers reach the UI only through AppendColoredLine, ShowMessageBox and Invoke,
' which marshal onto the UI thread.
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Threading
Imports System.Security.Principal
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Security
Imports System.Security.Permissions
Imports System.Text

''' <summary>
''' Form hosting both worker stages; every log line lands in rtbInstall, appended from worker
''' threads.
''' </summary>
Public Class Installer

    ''' <summary>
    ''' Command-line argument that BackgroundWorker1 adds when it starts the elevated copy, and that
    ''' BackgroundWorker2 looks for to decide whether to rewrite HOSTS entries.
    ''' </summary>
    Dim fixHostFlag As String = "/fixHosts"
    ''' <summary>
    ''' Gates the DNS check in BackgroundWorker1; while False, the elevated copy is started without
    ''' fixHostFlag, so BackgroundWorker2 skips the HOSTS step.
    ''' </summary>
    Dim hostFileFixEnabled As Boolean = False
    ''' <summary>
    ''' Class to represent target hosts to check and fix
    ''' </summary>
    Private Class TargetHostDNSEntry
        ''' <summary>
        ''' The Fully Qualified Domain Name (FQDN) of the host
        ''' </summary>
        Public Property FQDN As String
        ''' <summary>
        ''' The IP that the host resolves to
        ''' </summary>
        Public Property IP As String
        ''' <summary>
        ''' A comment to add to the HOSTS file in case the requirement is to correct the line
        ''' </summary>
        Public Property Comment As String
    End Class

    ''' <summary>
    ''' A list of FQDN and IP to match the HOSTS file
    ''' </summary>
    Private targetHosts As TargetHostDNSEntry() = New TargetHostDNSEntry() {
        New TargetHostDNSEntry() With {.FQDN = "sslvpnidp.taxes.gov.il", .IP = "10.2.2.43", .Comment = "#Shaam Citrix Project"},
        New TargetHostDNSEntry() With {.FQDN = "shaam.taxes.gov.il", .IP = "10.2.2.14", .Comment = "#Shaam Citrix Project"}
    }

    ''' <summary>
    ''' Chooses the stage: when IsElevated() is True and another same-named process is running (the
    ''' parent waiting on it), the machine-wide stage runs. Every other launch, including an
    ''' elevated launch with no other instance, runs the full install in BackgroundWorker1.
    ''' </summary>
    Private Sub Installer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim instances As Short
        ' Counts every running process with this executable's process name, the current one
        ' included, so a value above 1 means another copy is running.
        instances = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length

        If IsElevated() And instances > 1 Then
            BackgroundWorker2.WorkerReportsProgress = True
            BackgroundWorker2.RunWorkerAsync()
        Else
            BackgroundWorker1.WorkerReportsProgress = True
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Appends the application's assembly version to the form title before the form is first shown.
    ''' </summary>
    Private Sub Installer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Me.Text + " Ver " + My.Application.Info.Version.ToString
    End Sub

    Private Sub rtbInstall_TextChanged(sender As Object, e As EventArgs) Handles rtbInstall.TextChanged

    End Sub

    ''' <summary>
    ''' Runs the unelevated install stage on a worker thread. A failing prerequisite or install step
    ''' logs in red, copies a message to the clipboard, shows a blocking message box, closes the
    ''' form and returns, so each later step runs only after the earlier ones succeeded. The
    ''' settings and browser preference steps log failures but continue.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork


        ' DeployFile and GetResource derive the resource name from this file name. Renaming the
        ' path changes which resource is written and compared. Files are deployed to the user's own
        ' Temp folder, where no other user can swap them before they run.
        Dim citrixClientFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Temp\CitrixWorkspaceFullInstaller.exe"
        ' Per-user registry file; its resource name, current_user_citrix_settings, is derived from
        ' the file name the same way as the installer's.
        Dim userSettingsFile As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Temp\current_user_citrix_settings.reg"
        Dim prereqPassed As Boolean = False

        'check prereq
        AppendColoredLine("checking prerequisites", Color.Green)
        Dim OSName As String = My.Computer.Info.OSFullName
        ' Target release as a year-month number, compared with installed entries built from
        ' VersionMajor and VersionMinor, e.g. 25 and 7 give 2507.
        Dim CTXVersion As String = "2507"
        ' 32-bit uninstall registry view under HKLM, read both by CheckNewerVersion and by the
        ' post-install check below.
        Dim appPath As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall"
        ' Silent, no-reboot install arguments passed unchanged to the deployed installer; the
        ' embedded quotes keep the excluded component name as one argument.
        Dim commandoptions As String = "/silent /noreboot /forceinstall selfservicemode=false /ALLOWADDSTORE=N /autoupdatecheck=manual /autoupdatestream=ltsr enableceip=false addlocal=receiverinside,ica_client,desktopviewer,webhelper,browserengine /exclude ""EndpointAnalysis"" /includeSSON ENABLE_BCR=Yes"


        ' The OS is accepted only when its full name contains neither "7" nor "8"; "Microsoft
        ' Windows 10 Pro" passes, while a 7 or 8 anywhere in the name leaves prereqPassed False.
        If Not OSName.Contains("7") And Not OSName.Contains("8") Then
            prereqPassed = True
            AppendColoredLine(OSName + " - OK", Color.Green)
        End If

        If Not prereqPassed = True Then
            'Prerequisite check failed, exiting
            AppendColoredLine("Prerequisite check failed, exiting", Color.Red)
            ' Clipboard access needs the UI thread, so every clipboard call in this class goes
            ' through Invoke.
            Invoke(Sub() Clipboard.SetText("Failed to deploy CITRIX"))
            ShowMessageBox("Prerequisite check failed exiting" & vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Me.Close()
            Exit Sub
        End If

        ' GetSize returns whole GiB, so passing needs at least 3 after rounding: 2.6 GiB becomes 3
        ' and passes, 2.4 GiB becomes 2 and fails.
        Dim freeSpace As Integer = GetSize("c")
        If freeSpace > 2 Then
            AppendColoredLine("Free space: " & freeSpace & " GB in Drive C:", Color.Green)
        Else
            AppendColoredLine("Free space: " & freeSpace & " GB in Drive C:", Color.Red)
            AppendColoredLine("Prerequisite check failed, exiting", Color.Red)
            Invoke(Sub() Clipboard.SetText("Failed to deploy CITRIX: Free space in C drive is less than 2GB"))
            ShowMessageBox("Prerequisite failed exiting" + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Me.Close()
            Exit Sub
        End If

        ' DeployFile already logs, copies and shows its own error, so only closing is left here.
        If Not DeployFile(citrixClientFileName) Then
            Me.Close()
            Exit Sub
        End If
        'check if newer version is installed
        AppendColoredLine("Checking if newer version is installed", Color.Blue)
        ' With forceUninstall True, an installed client at or above 2507 is uninstalled first;
        ' True comes back only when such a client remains or its uninstall could not be started.
        If CheckNewerVersion(CTXVersion, appPath, True) Then
            AppendColoredLine("Newer version is still installed, exiting", Color.Red)
            Me.Close()
            Exit Sub
        End If

        'check file integrity
        Dim citrixFile As FileInfo = New FileInfo(citrixClientFileName)

        ' GetResource returns the embedded installer bytes, giving the expected length for the
        ' size check below.
        Dim citrixRes = GetResource(citrixClientFileName)

        ' Only sizes are compared, so a truncated or partial write of the deployed installer shows
        ' up as a mismatch.
        If citrixFile.Length <> citrixRes.Length Then
            AppendColoredLine("Failed to deploy CITRIX", Color.Red)
            Invoke(Sub() Clipboard.SetText("Failed to deploy CITRIX: File integrity check failed"))
            ShowMessageBox("Failed to deploy CITRIX" + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Me.Close()
            Exit Sub
        End If

        'install citrix
        Try

            AppendColoredLine("Waiting for citrix to finish", Color.Green)
            AppendColoredLine("if UAC popup press YES", Color.Blue)
            AppendColoredLine("Please wait...", Color.Green)

            ' The install blocks this worker until the installer exits; its exit code is only
            ' logged, and success is judged from the registry below.
            Using myprocess As Process = New Process
                myprocess.StartInfo.FileName = citrixClientFileName
                myprocess.StartInfo.Arguments = commandoptions
                myprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                myprocess.StartInfo.CreateNoWindow = True
                myprocess.Start()
                myprocess.WaitForExit()
                AppendColoredLine("Proccess Exit Code " & myprocess.ExitCode, Color.Blue)
            End Using

        Catch ex As Exception
            AppendColoredLine("Failed to Install Client", Color.Red)
            AppendColoredLine(ex.Message, Color.Red)
            Invoke(Sub() Clipboard.SetText(ex.Message))
            ShowMessageBox("Failed to install client" & vbCrLf & ex.Message & vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Me.Close()
            Exit Sub
        End Try

        ' Reached only after the installer process has exited; ClearFile logs but swallows any
        ' delete error.
        ClearFile(citrixClientFileName)

        Dim iscitrixInstalled As Boolean = False
        ' An uninstall entry counts only if its display name matches, its InstallDate equals
        ' today's date as yyyyMMdd and it has a DisplayVersion, so a client installed on an
        ' earlier day is not taken as proof.
        Using currentKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(appPath)
            ' Keeps the text before the first space, so "2507" becomes 2507.
            Dim CTXVersionToCheck As Int16 = Convert.ToInt16(CTXVersion.Split(" ")(0))
            For Each subKeyName As String In currentKey.GetSubKeyNames
                Using subKey As RegistryKey = currentKey.OpenSubKey(subKeyName)
                    Dim DisplayName = subKey.GetValue("DisplayName")
                    Dim InstallDate = subKey.GetValue("InstallDate")
                    Dim DisplayVersion = subKey.GetValue("DisplayVersion")
                    If DisplayName Like "Citrix Workspace*" And InstallDate = Date.Today.ToString("yyyyMMdd") AndAlso DisplayVersion IsNot Nothing Then
                        Dim VersionMajor As Int16 = subKey.GetValue("VersionMajor")
                        Dim VersionMinor As Int16 = subKey.GetValue("VersionMinor")
                        Dim VersionInstalled As Int16
                        ' Minor versions below 10 get a zero pad: major 25 with minor 7 gives
                        ' "2507", with minor 12 gives "2512".
                        If VersionMinor > 9 Then
                            VersionInstalled = Convert.ToInt16(VersionMajor.ToString + VersionMinor.ToString)
                        Else
                            VersionInstalled = Convert.ToInt16(VersionMajor.ToString + "0" + VersionMinor.ToString)
                        End If
                        If VersionInstalled = CTXVersionToCheck Then
                            iscitrixInstalled = True
                        End If
                    End If
                End Using
            Next
        End Using

        If Not iscitrixInstalled Then
            AppendColoredLine("Could not verify installation, please contact your admin to check installation logs", Color.Red)
            Invoke(Sub() Clipboard.SetText("Could not verify installation, please contact your admin to check installation logs"))
            ShowMessageBox("Could not verify installation, please contact your admin to check installation logs" + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Me.Close()
            Exit Sub
        End If

        AppendColoredLine("Citrix LTSR " & CTXVersion & "  Installed...", Color.Green)

        Try
            ' The per-user file is imported by this unelevated process, so any HKEY_CURRENT_USER
            ' keys in it land in the launching user's hive.
            DeployFile(userSettingsFile)

            If LoadRegFile(userSettingsFile) Then
                AppendColoredLine("Successfully deployed CURRENT_USER registry settings", Color.Green)
            Else
                AppendColoredLine("Could not deploy CURRENT_USER registry settings", Color.Red)
            End If

            ' Removed after the import whether or not reg.exe reported success.
            ClearFile(userSettingsFile)
        Catch ex As Exception
            AppendColoredLine("Could not deploy CURRENT_USER registry settings | ERROR: " + ex.Message, Color.Red)
        End Try

        AppendColoredLine("Reg files deployed", Color.Green)
        Try
            ' Preferences JSON of the Default browser profile under LocalApplicationData; other
            ' profiles are left untouched.
            Dim chromepref As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\google\chrome\user data\default\preferences"
            If File.Exists(chromepref) Then
                AppendColoredLine("Start chrome settings", Color.Green)
                Dim chromeText = File.ReadAllText(chromepref)
                If chromeText IsNot Nothing Then
                    Dim startIndex As Integer = chromeText.IndexOf("""download"":")
                    If startIndex > -1 Then
                        ' The edited region runs from the "download": key to the first closing
                        ' brace after it, e.g. "download":{"directory_upgrade":true, which covers
                        ' a flat download object.
                        Dim endIndex As Integer = chromeText.IndexOf("}", startIndex)
                        Dim chromeDownload = chromeText.Substring(startIndex, endIndex - startIndex)
                        Dim newChromeDownload As String = chromeDownload
                        ' An existing list without "ica" gets "ica:" put in front of its value,
                        ' for example "pdf" becomes "ica:pdf". With no list at all, the key is
                        ' inserted straight after the opening brace, with a comma when other keys
                        ' follow it.
                        If chromeDownload.Contains("extensions_to_open") Then
                            If Not chromeDownload.Contains("ica") Then
                                newChromeDownload = Replace(newChromeDownload, """extensions_to_open"":""", """extensions_to_open"":""ica:", 1)
                            Else
                                AppendColoredLine("ica already defined", Color.Green)
                            End If
                        Else
                            newChromeDownload = Replace(newChromeDownload, """download"":{", """download"":{""extensions_to_open"":""ica""" + If(chromeDownload.EndsWith("{"), "", ","))
                        End If
                        ' The original region is replaced everywhere it occurs and the whole file
                        ' is written back; when nothing was edited this rewrites the same text.
                        chromeText = Replace(chromeText, chromeDownload, newChromeDownload)
                        File.WriteAllText(chromepref, chromeText)
                    Else
                        AppendColoredLine("Could not find download settings for chrome, skipping...", Color.Red)
                    End If
                Else
                    AppendColoredLine("Chrome preferences file is empty, skipping...", Color.Red)
                End If
            Else
                AppendColoredLine("chrome settings file not Found", Color.Green)
            End If
        Catch ex As Exception
            AppendColoredLine("Failed to set chrome Preference", Color.Red)
            AppendColoredLine(ex.Message, Color.Red)
            Invoke(Sub() Clipboard.SetText("Failed to set chrome Preference" + vbCrLf + ex.Message))

        End Try

        'deploy ICO
        AppendColoredLine("Creating Desktop Shortcut", Color.Blue)
        ' The icon is deleted and rewritten at a fixed path on every run, because the shortcut
        ' below points to that file by path.
        Using memStream As New MemoryStream
            If File.Exists("C:\temp\Shaam.ico") Then
                File.Delete("C:\temp\Shaam.ico")
            End If
            My.Resources.TelveraIco.Save(memStream)
            Using fs As New BinaryWriter(New FileStream("C:\temp\Shaam.ico", FileMode.Create))
                fs.Write(memStream.ToArray)
            End Using
        End Using

        'deploy shortcut
        Dim chromeLocation As String
        Try
            ' Checks the two Program Files locations, then a per-user install, and uses the first
            ' folder that holds chrome.exe.
            If File.Exists("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe") Then
                chromeLocation = "C:\Program Files (x86)\Google\Chrome\Application"
            ElseIf File.Exists("C:\Program Files\Google\Chrome\Application\chrome.exe") Then
                chromeLocation = "C:\Program Files\Google\Chrome\Application"
            ElseIf File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Google\Chrome\Application\chrome.exe") Then
                chromeLocation = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Google\Chrome\Application"
            Else
                AppendColoredLine("Failed to set chrome Shortcut Chrome Not Exist", Color.Red)
                ShowMessageBox("Failed to set chrome Shortcut" + vbCrLf + "Chrome Not Exist" + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
                ' Exit Try skips the shortcut but still falls through to the elevated registry
                ' step, unlike the Catch below, which ends the worker.
                Exit Try
            End If
            Dim targetPath As String = chromeLocation + "\chrome.exe"
            ' WScript.Shell is created through COM late binding; its Desktop special folder
            ' decides where the .lnk file goes.
            Dim WshShell = CreateObject("WScript.Shell")
            Dim desktopFolder = WshShell.SpecialFolders("Desktop")
            Dim lnk = WshShell.CreateShortcut(desktopFolder & "\SHAAM" & ".lnk")
            lnk.Arguments = "https://shaam.taxes.gov.il/myz/pages/homepage.aspx"
            lnk.Description = "SHAAM"
            lnk.TargetPath = targetPath
            ' Window style 1 opens the target in a normal window.
            lnk.WindowStyle = 1
            lnk.WorkingDirectory = chromeLocation
            lnk.IconLocation = "C:\temp\Shaam.ico"
            lnk.Save()
        Catch ex As Exception
            AppendColoredLine("Failed to set chrome Shortcut", Color.Red)
            AppendColoredLine(ex.Message, Color.Red)
            Invoke(Sub() Clipboard.SetText("Failed to set chrome Shortcut" + vbCrLf + ex.Message))
            ShowMessageBox("Failed to set chrome Shortcut" + vbCrLf + ex.Message + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Exit Sub
        End Try

        'Apply Local_machine registry settings with elevation
        Try
            ' Relaunches this executable elevated: UseShellExecute with the runas verb raises the
            ' UAC prompt, and the child, seeing this waiting instance, runs BackgroundWorker2.
            Using localMachineSettings As Process = New Process

                If hostFileFixEnabled Then
                    AppendColoredLine("Checking DNS & applying LOCAL_MACHINE Citrix registry settings", Color.Blue)
                    ' CheckDNS without fixing only reports; a failure adds fixHostFlag so the
                    ' elevated copy rewrites HOSTS before importing registry settings.
                    If Not CheckDNS(targetHosts) Then
                        AppendColoredLine("Connection to one of the sites failed, Will try to fix...", Color.Red)
                        AppendColoredLine("Trying to fix - Press Yes on UAC window", Color.Green)
                        localMachineSettings.StartInfo.Arguments = fixHostFlag
                    End If
                End If

                localMachineSettings.StartInfo.FileName = Application.ExecutablePath
                localMachineSettings.StartInfo.UseShellExecute = True
                localMachineSettings.StartInfo.Verb = "runas"
                localMachineSettings.StartInfo.WorkingDirectory = Environment.CurrentDirectory
                localMachineSettings.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                localMachineSettings.StartInfo.CreateNoWindow = True


                localMachineSettings.Start()
                ' Waiting keeps this instance alive, which is what makes the child's instance
                ' count exceed 1; a declined UAC prompt throws and lands in the Catch.
                localMachineSettings.WaitForExit()
                AppendColoredLine("Proccess Exit Code " & localMachineSettings.ExitCode, Color.Blue)
            End Using
        Catch ex As Exception
            AppendColoredLine("Error occured when trying to apply local machine registry:", Color.Red)
            AppendColoredLine(ex.Message, Color.Red)
        End Try

        AppendColoredLine("Finished", Color.Green)
        ShowMessageBox("Installation finished successfully", MessageBoxButtons.OK, "Installer")
        ' The message box blocks until dismissed; the pause after it keeps the log visible for ten
        ' more seconds before closing.
        Thread.Sleep(10000)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Elevated stage: may rewrite HOSTS entries, then imports the machine-wide registry file, and
    ''' closes the form at the end in both the success and failure paths shown.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        ' Exact, case-sensitive match on a whole argument, so only "/fixHosts" passed as its own
        ' argument enables the fix.
        Dim fixHosts As Boolean = Enumerable.Contains(Environment.GetCommandLineArgs(), fixHostFlag)

        Dim localMachineSettingsFile As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Temp\local_machine_citrix_settings.reg"
        If fixHosts Then
            AppendColoredLine("Fixing hosts file", Color.Gray)
            ' In fix mode CheckDNS rewrites mismatched or unresolvable entries and returns False
            ' only on an error it does not handle.
            If Not CheckDNS(targetHosts, True) Then
                MsgBox("Some hosts could not be fixed, please contact an admin for help, error copied to clipboard")
                Invoke(Sub() Clipboard.SetText("Some hosts could not be fixed, please contact an admin for help"))
                AppendColoredLine("Some hosts could not be fixed, please contact an admin for help", Color.Gray)
            End If
        End If

        Try
            ' Imported here because writing HKEY_LOCAL_MACHINE keys needs the elevation this copy
            ' runs with.
            DeployFile(localMachineSettingsFile)

            If LoadRegFile(localMachineSettingsFile) Then
                AppendColoredLine("Successfully deployed LOCAL_MACHINE registry settings", Color.Green)
            Else
                AppendColoredLine("Could not deploy LOCAL_MACHINE registry settings", Color.Red)
            End If

            ClearFile(localMachineSettingsFile)
        Catch ex As Exception
            AppendColoredLine("Could not deploy LOCAL_MACHINE registry settings | ERROR: " + ex.Message, Color.Red)
        End Try

        Me.Close()

    End Sub

    ''' <summary>
    ''' Takes the text between the last backslash and the last dot as the resource name, e.g.
    ''' ...\Temp\local_machine_citrix_settings.reg gives local_machine_citrix_settings; the
    ''' installer file name is mapped to its typed resource property instead.
    ''' </summary>
    Private Function GetResource(ByVal FileName As String)
        Dim FileNameOffset As Integer = FileName.LastIndexOf("\") + 1
        Dim FileExtensionOffset As Integer = FileName.LastIndexOf(".")
        Dim ResourceName As String = FileName.Substring(FileNameOffset, FileExtensionOffset - FileNameOffset)
        If FileName.EndsWith("CitrixWorkspaceFullInstaller.exe") Then
            Return My.Resources.CitrixWorkspaceFullInstaller
        Else
            Return My.Resources.ResourceManager.GetObject(ResourceName)
        End If
    End Function
    ''' <summary>
    ''' Writes the embedded resource matching FileName's base name to that path, creating the folder
    ''' and replacing any existing file first. Returns True on success; on any exception it logs,
    ''' copies the error to the clipboard, shows a message box and returns False.
    ''' </summary>
    Private Function DeployFile(ByVal FileName As String)
        Dim ShortFileName As String = FileName.Substring(FileName.LastIndexOf("\") + 1)
        Try
            Dim FileNameOffset As Integer = FileName.LastIndexOf("\") + 1
            Dim FileExtensionOffset As Integer = FileName.LastIndexOf(".")
            Dim ResourceName As String = FileName.Substring(FileNameOffset, FileExtensionOffset - FileNameOffset)
            Dim FolderName As String = FileName.Substring(0, FileNameOffset)

            AppendColoredLine("Starting deployment of file " + FileName, Color.Gray)
            If Not Directory.Exists(FolderName) Then
                AppendColoredLine("Folder " + FolderName + " Does not exist, attempting to create", Color.Gray)
                Directory.CreateDirectory(FolderName)
                AppendColoredLine("Created folder " + FolderName, Color.Green)
            End If

            If File.Exists(FileName) Then
                AppendColoredLine("File exists in destination folder, re-deploying the file...", Color.Gray)
                File.Delete(FileName)
                AppendColoredLine("Old file deleted: " + FileName, Color.Gray)
            End If

            Using NewFile As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                Dim FileBytes = My.Resources.ResourceManager.GetObject(ResourceName)
                AppendColoredLine("Deploying file: " + FileName, Color.Gray)
                ' .reg resources are strings, so they are converted to bytes with the system
                ' default code page; other resources are written as raw byte arrays.
                If FileName.Substring(FileExtensionOffset) = ".reg" Then
                    'For some reason .reg files have encoding issues so we convert them using a string to byte object
                    NewFile.Write(System.Text.Encoding.Default.GetBytes(FileBytes), 0, FileBytes.Length)
                Else
                    NewFile.Write(FileBytes, 0, FileBytes.Length)
                End If
                NewFile.Close()
            End Using
        Catch ex As Exception
            Dim errorMessage As String = "Deployment of " + ShortFileName + " Failed"
            AppendColoredLine(errorMessage, Color.Red)
            AppendColoredLine(ex.Message, Color.Red)
            Invoke(Sub() Clipboard.SetText(errorMessage & vbCrLf & ex.Message))
            MsgBox(errorMessage & vbCrLf & ex.Message + vbCrLf + "Error was copied to Clipboard", vbCritical, "Installer")
            Return (False)
        End Try

        Return (True)
    End Function

    ''' <summary>
    ''' Queries WMI Win32_LogicalDisk for the given letter, e.g. "c" builds
    ''' win32_logicaldisk.deviceid="c:", and divides FreeSpace bytes by 1073741824, the bytes in one
    ''' GiB. The two-decimal result is then narrowed to Integer by implicit conversion, which rounds
    ''' to a whole number.
    ''' </summary>
    Private Function GetSize(ByVal drive As String) As Integer
        Dim WmiString As String = "win32_logicaldisk.deviceid=""" + drive + ":"""
        Dim driveObj As New Management.ManagementObject(WmiString)
        driveObj.Get()
        Return Math.Round(driveObj("FreeSpace") / 1073741824, 2)
    End Function

    ''' <summary>
    ''' Deletes one file and logs the outcome; exceptions are caught and logged, so a failed delete
    ''' never stops the caller.
    ''' </summary>
    Private Function ClearFile(ByRef filePath As Object)
        Dim fileNameWithBrackets As String = "[" + filePath + "]"
        Try
            AppendColoredLine("Deleting file " + fileNameWithBrackets, Color.Gray)
            File.Delete(filePath)
            AppendColoredLine(fileNameWithBrackets + " Deleted successfully", Color.Green)
        Catch ex As Exception
            AppendColoredLine("Could not delete " + fileNameWithBrackets, Color.Red)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when reg.exe cannot be started or reports an error in its exit code.
    ''' </summary>
    Private Function LoadRegFile(ByVal RegFile As String) As Boolean
        ' Runs reg.exe import and blocks until it exits; the target hive comes from the keys
        ' inside the file, and importing HKEY_LOCAL_MACHINE keys needs an elevated process.
        Try
            Using LoadReg As Process = New Process
                LoadReg.StartInfo.FileName = "reg.exe"
                LoadReg.StartInfo.Arguments = " import """ + RegFile + """"
                LoadReg.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                LoadReg.Start()
                LoadReg.WaitForExit()
                If LoadReg.ExitCode <> 0 Then Return (False)
            End Using

        Catch ex As Exception
            Return (False)
        End Try
        Return (True)
    End Function

    ''' <summary>
    ''' Parses FileVersion from the file's version resource; Version.Parse throws when that string
    ''' is missing or not in major.minor[.build[.revision]] form.
    ''' </summary>
    Private Function GetFileVersionInfo(ByVal filename As String) As Version
        Dim info = FileVersionInfo.GetVersionInfo(filename)
        Return Version.Parse(info.FileVersion)
    End Function

    ''' <summary>
    ''' Shows MsgBox on the UI thread through Invoke and blocks the calling worker until the user
    ''' dismisses it.
    ''' </summary>
    Private Function ShowMessageBox(ByVal content As String, ByVal buttons As MessageBoxButtons, ByVal title As String)
        Invoke(Function() MsgBox(content, buttons, title))
    End Function
    ''' <summary>
    ''' Selects the whole last line so that the color set next applies only to the most recently
    ''' appended entry.
    ''' </summary>
    Public Sub SelectLastLine()
        Dim lastLineNumber As Integer = rtbInstall.Lines.Length - 1
        Dim firstCharOfLineIndex As Integer = rtbInstall.GetFirstCharIndexFromLine(lastLineNumber)
        Dim lastLineLength As Integer = rtbInstall.Lines(lastLineNumber).Length
        If lastLineNumber <> -1 Then
            rtbInstall.Select(firstCharOfLineIndex, lastLineLength)
        End If
    End Sub

    Public Sub SetLineColor(ByVal textColor As Color)
        rtbInstall.SelectionColor = textColor
    End Sub

    Public Sub ClearSelection()
        rtbInstall.SelectionLength = 0
    End Sub

    Public Sub ScrollToLine()
        rtbInstall.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Called from a worker thread, it re-invokes itself on the UI thread through
    ''' AppendColoredLineCallback and returns. On the UI thread it appends, selects the new last
    ''' line, colors it, scrolls, then clears the selection so later text is not left selected.
    ''' </summary>
    Public Sub AppendColoredLine(ByVal text As String, ByVal textColor As Color)
        If rtbInstall.InvokeRequired Then
            Invoke(New AppendColoredLineCallback(AddressOf AppendColoredLine), New Object() {text, textColor})
            Return
        End If

        AppendLine(text)
        SelectLastLine()
        SetLineColor(textColor)
        ScrollToLine()
        ClearSelection()
    End Sub

    ''' <summary>
    ''' Puts the newline before the text, so each entry starts on its own line, the box never ends
    ''' with an empty line, and the first entry sits below an empty first line.
    ''' </summary>
    Public Sub AppendLine(ByVal line As String)
        Dim fullText As String = String.Format("{0}{1}", Environment.NewLine, line)
        rtbInstall.AppendText(fullText)
    End Sub

    ''' <summary>
    ''' Check for a list of target hosts whether IP in host file matches the IP resolved by DNS
    ''' </summary>
    ''' <param name="toCheck">List of target hosts to check FQDN and IPs</param>
    ''' <param name="fixInvalid">If True then will attempt to fix invalid DNSs by correcting HOSTS file with correct IP</param>
    ''' <returns>True or False</returns>
    Private Function CheckDNS(toCheck() As TargetHostDNSEntry, Optional fixInvalid As Boolean = False)
        ' Only the first address DNS returns is compared with target.IP. In check mode the first
        ' mismatch or lookup error returns False. In fix mode, mismatches and unknown hosts go to
        ' Hosts.HostReplaceLine and the loop continues, so True means every target matched or was
        ' handled.
        For Each target In toCheck
            Dim logMessage As String = "Trying to fix host [" + target.FQDN + "] to IP [" + target.IP + "]"
            Dim resolvedIP As String

            Try
                resolvedIP = Dns.GetHostEntry(target.FQDN).AddressList(0).ToString
                If resolvedIP = target.IP Then
                    AppendColoredLine(target.FQDN + " [" + resolvedIP + "]", Color.Green)
                Else
                    If fixInvalid Then
                        AppendColoredLine(logMessage, Color.Blue)
                        Hosts.HostReplaceLine(Net.IPAddress.Parse(target.IP), target.FQDN, target.Comment)
                    Else
                        AppendColoredLine(target.FQDN + " [No Resolve]", Color.Red)
                        Return False
                    End If
                End If

            Catch ex As Exception
                ' Unknown hosts are recognized by message text, so only an exception message
                ' containing that phrase leads to a fix; any other error returns False even in fix
                ' mode.
                If fixInvalid And ex.Message.Contains("No such host is known") Then
                    ' Fixing an entry that is in the HOSTS file, but will not be resolved by DNS
                    AppendColoredLine(logMessage, Color.Blue)
                    Hosts.HostReplaceLine(Net.IPAddress.Parse(target.IP), target.FQDN, target.Comment)
                Else
                    AppendColoredLine(target.FQDN + " [No Resolve] | ERROR MESSAGE: " + ex.Message, Color.Red)
                    Return False
                End If
            End Try
        Next
        Return True
    End Function


    ''' <summary>
    ''' Writes one value through Registry.SetValue, whose path must begin with a root key name such
    ''' as HKEY_LOCAL_MACHINE; logs the outcome and returns False on any exception.
    ''' </summary>
    Private Function SetRegistry(ByVal path As String, valueName As String, value As Object) As Boolean
        Dim messageToLog As String = path + "\" + valueName + " with value of " + value.ToString
        Try
            Microsoft.Win32.Registry.SetValue(path, valueName, value)
            AppendColoredLine("Successfully set " + messageToLog, Color.Green)
        Catch ex As Exception
            AppendColoredLine("Error happend when trying to set " + messageToLog + " | ERROR: " + ex.Message, Color.Red)
            Return (False)
        End Try
        Return (True)
    End Function

    ''' <summary>
    ''' Returns True when a client at or above ctxVersion is still installed, also when its
    ''' uninstall cannot be started. Equal versions count too, so an existing install of the same
    ''' version is removed first when forceUninstall is True.
    ''' </summary>
    Private Function CheckNewerVersion(ctxVersion As String, appPATH As String, forceUninstall As Boolean)

        ' Keeps the part before the first space and parses it, e.g. "2507" becomes 2507; it is
        ' stored as a string and compared numerically below.
        Dim CTXVersionToCheck As String = Int16.Parse(ctxVersion.Split(" ")(0))
        Using currentKey As RegistryKey = Registry.LocalMachine.OpenSubKey(appPATH)
            Dim maxVersionInstalled As String = ""
            Dim maxVersionInstalledInt As Int16 = 0
            ' The Exit For below stops the loop at the first entry whose DisplayName matches, so
            ' only that entry's version is judged.
            For Each subKeyName As String In currentKey.GetSubKeyNames
                Using subKey As RegistryKey = currentKey.OpenSubKey(subKeyName)
                    Dim DisplayName = subKey.GetValue("DisplayName")
                    Dim VersionMajor = subKey.GetValue("VersionMajor")
                    Dim VersionMinor = subKey.GetValue("VersionMinor")
                    If DisplayName IsNot Nothing AndAlso DisplayName Like "Citrix Workspace*" Then
                        ' Check the version
                        Dim splitName As String() = DisplayName.ToString.Split(" ")
                        Dim versionNumber As String = splitName(splitName.Length - 1)
                        Dim isVersionNumber As Boolean
                        ' isVersionNumber receives the parsed Integer converted to Boolean, so a
                        ' last word such as 2507 gives True, while a non-numeric word, which
                        ' parses to 0, gives False.
                        Int32.TryParse(versionNumber, isVersionNumber)
                        If isVersionNumber Then
                            ' Built the same way as the post-install check: major 25 with minor 7
                            ' gives 2507; major 24 with minor 12 gives 2412.
                            If maxVersionInstalledInt = 0 Then
                                If VersionMinor > 9 Then
                                    maxVersionInstalledInt = Convert.ToInt16(VersionMajor.ToString + VersionMinor.ToString)
                                Else
                                    maxVersionInstalledInt = Convert.ToInt16(VersionMajor.ToString + "0" + VersionMinor.ToString)
                                End If
                            End If

                            maxVersionInstalled = maxVersionInstalledInt.ToString

                            AppendColoredLine("Citrix version detected: " + maxVersionInstalled, Color.Black)
                            ' Equal versions count: an installed 2507 against a target of 2507 is
                            ' treated like a newer one, while 2402 falls through to the final
                            ' False.
                            If maxVersionInstalledInt >= CTXVersionToCheck Then
                                If forceUninstall Then
                                    ' We should uninstall it as requested
                                    Dim uninstallString As String = subKey.GetValue("UninstallString")
                                    AppendColoredLine("Uninstalling Citrix version " + maxVersionInstalled, Color.Black)
                                    AppendColoredLine("If UAC popup press YES", Color.Blue)
                                    ' Splits at the last quote: for "C:\dir\setup.exe" /uninstall
                                    ' the executable is the quoted path and the arguments become "
                                    ' /silent /uninstall".
                                    Dim uninstallLastQuote As Int16 = uninstallString.LastIndexOf("""")
                                    Dim uninstallPath As String = uninstallString.Substring(0, uninstallLastQuote) + """"
                                    Dim receiverIcon As String = FileIO.SpecialDirectories.Desktop + "\Receiver.ico"

                                    Try
                                        Using myprocess As Process = New Process
                                            myprocess.StartInfo.FileName = uninstallPath
                                            myprocess.StartInfo.Arguments = " /silent" + uninstallString.Substring(uninstallLastQuote + 1)
                                            myprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                                            myprocess.StartInfo.CreateNoWindow = True
                                            myprocess.Start()
                                            myprocess.WaitForExit()
                                        End Using

                                        AppendColoredLine("Uninstalled Citrix", Color.Green)
                                    Catch ex As Exception
                                        AppendColoredLine("Could not uninstall newer version, exiting...", Color.Red)
                                        Thread.Sleep(2000)
                                        Return True
                                    End Try
                                    ' Delete the Receiver icon that remains after uninstall
                                    If File.Exists(receiverIcon) Then
                                        File.Delete(receiverIcon)
                                    End If

                                    AppendColoredLine("Checking uninstall success", Color.Black)

                                    ' Rechecks without uninstalling, so True comes back only if a
                                    ' same-or-newer entry is still registered after the
                                    ' uninstaller exits.
                                    Return CheckNewerVersion(ctxVersion, appPATH, False)
                                Else
                                    ' By chance we found it installed and are not checking so let's just leave
                                    Return True
                                End If
                            End If
                        End If
                        Exit For
                    End If
                End Using
            Next
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Delegate type that AppendColoredLine uses to marshal itself onto the UI thread through
    ''' Invoke.
    ''' </summary>
    Public Delegate Sub AppendColoredLineCallback(ByVal text As String, ByVal textColor As Color)

End Class
