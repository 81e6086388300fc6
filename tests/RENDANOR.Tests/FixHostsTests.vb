''' <summary>
''' Tests the HOSTS fix in two ways. End to end, it starts a /fixHosts copy of the program under a
''' private /etc/hosts while an install run is open. Directly, it calls Hosts.HostReplaceLine on
''' given text. ReplaceShaam gives each direct test a fresh temporary current folder holding the
''' HOSTS file, then restores the old folder and deletes the temporary one.
''' </summary>
Public Class FixHostsTests
    Private Const HostsFile As String = "C:\Windows\System32\drivers\etc\hosts"
    ''' <summary>
    ''' This is the line every replacement is expected to produce: address, name and comment joined
    ''' by single spaces.
    ''' </summary>
    Private Const Shaam As String = "10.2.2.14 shaam.taxes.gov.il #Shaam Citrix Project"

    <Fact>
    Public Sub FixHostsCopyRewritesBothHostsAndImportsLocalMachineSettings()
        Using host As New WindowsHost()
            Dim hosts As String = Path.Combine(host.DriveC, HostsFile)
            File.WriteAllText(Path.Combine(host.DriveC, InstallJobTests.ChromeExe), "")
            File.WriteAllText(hosts, "127.0.0.1 localhost" + vbCrLf)
            Dim install As Process = host.Start()
            Assert.True(WindowsHost.WaitFor(Function() WindowsHost.WindowShown("^Installer$"), 120))
            ' Removing the Citrix key from Mono's registry store means the LTSR check below passes
            ' only if the /fixHosts copy imports the local machine settings again.
            Directory.Delete(Path.Combine(host.Home, "registry", "LocalMachine", "software", "wow6432node", "citrix"), True)

            Dim privateHosts As String = Path.Combine(host.Home, "etc-hosts")
            ' This file is bind-mounted as /etc/hosts for the copy, so both names resolve to
            ' loopback addresses instead of going out to DNS.
            File.WriteAllText(privateHosts, "127.0.0.1 localhost" + vbLf + "127.0.0.2 sslvpnidp.taxes.gov.il" + vbLf + "127.0.0.3 shaam.taxes.gov.il" + vbLf)
            Assert.True(host.Start("/fixHosts", privateHosts).WaitForExit(60000), "the /fixHosts copy did not close")

            Dim lines As String() = File.ReadAllLines(hosts)
            Assert.Contains("127.0.0.1 localhost", lines)
            Assert.Contains("10.2.2.43 sslvpnidp.taxes.gov.il #Shaam Citrix Project", lines)
            Assert.Contains(Shaam, lines)
            Assert.Equal("LTSR", host.LocalMachine("SOFTWARE\Wow6432Node\Citrix\Receiver", "AutoUpdateStream"))
            ' Answering the install run's message box lets that run close.
            Assert.True(WindowsHost.AnswerMessageBox(10))
            Assert.True(install.WaitForExit(30000), "the install run did not finish")
        End Using
    End Sub

    ''' <summary>Runs HostReplaceLine on a HOSTS file of the given text and returns the new text.</summary>
    Private Shared Function ReplaceShaam(text As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "hosts-" + Guid.NewGuid().ToString("N"))
        Dim current As String = Environment.CurrentDirectory
        Directory.CreateDirectory(folder)
        Try
            Environment.CurrentDirectory = folder
            File.WriteAllText(HostsFile, text)
            Hosts.HostReplaceLine(Net.IPAddress.Parse("10.2.2.14"), "shaam.taxes.gov.il", "#Shaam Citrix Project")
            Return File.ReadAllText(HostsFile)
        Finally
            Environment.CurrentDirectory = current
            Directory.Delete(folder, True)
        End Try
    End Function

    <Fact>
    Public Sub HostOnALaterLineIsReplacedInPlaceAndCommentsStay()
        Dim text As String = ReplaceShaam("# hosts" + vbCrLf + "127.0.0.1 localhost" + vbCrLf + "127.0.0.9 shaam.taxes.gov.il" + vbCrLf + "127.0.0.8 other" + vbCrLf)
        ' Splitting on both kinds of line break and dropping empty entries compares lines whatever
        ' break the method writes.
        Assert.Equal({"# hosts", "127.0.0.1 localhost", Shaam, "127.0.0.8 other"}, text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub HostOnTheFirstLineIsReplacedInPlace()
        Dim text As String = ReplaceShaam("127.0.0.9 shaam.taxes.gov.il" + vbCrLf + "127.0.0.1 localhost" + vbCrLf)
        Assert.Equal({Shaam, "127.0.0.1 localhost"}, text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub HostNotInTheFileIsAppended()
        Assert.Equal("127.0.0.1 localhost" + vbCrLf + Shaam + Environment.NewLine, ReplaceShaam("127.0.0.1 localhost" + vbCrLf))
    End Sub

    <Fact>
    Public Sub AppendToAFileWithoutAFinalLineBreakAddsOneFirst()
        ' With no break after localhost, a CR LF is added before the new line, so the result
        ' matches the previous test.
        Assert.Equal("127.0.0.1 localhost" + vbCrLf + Shaam + Environment.NewLine, ReplaceShaam("127.0.0.1 localhost"))
    End Sub
End Class
