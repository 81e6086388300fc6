Imports System.IO
Imports System.Security.Principal
Imports Microsoft.Win32

Friend Module Generic

    Private Const DOMAINS_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Domains"
    Private Const RANGES_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges"
    Private Const TRUSTED_SITE_CODE As Integer = 2
    Private Const ALL_PROTOCOL As String = "*"
    Private Const RANGE_ADDRESS As String = ":Range"

    Public Function IsElevated() As Boolean
        Dim user = WindowsIdentity.GetCurrent()
        Dim principal = New WindowsPrincipal(user)

        ' Under UAC this is true only when the process runs with an elevated token.
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Adds http/https trusted site into Old IE.
    ''' </summary>
    ''' <param name="address"></param>
    Public Sub AddSite(address As String)
        ' StringSplitOptions.None keeps empty parts, so "a..b" counts as three segments.
        Dim segments = address.Split(New String() {"."}, StringSplitOptions.None)
        ' Only an IP address of four parts takes the Ranges path. Other names take the Domains
        ' path, which supports two or three parts.
        If segments.Length = 4 AndAlso Net.IPAddress.TryParse(address, Nothing) Then
            AddIpAddress(segments)
        Else
            AddDomainName(segments)
        End If
    End Sub


    ''' <summary>
    ''' Adds IP-address into trusted site.
    ''' </summary>
    ''' <param name="segmentList">String array of ip-address.</param>
    Private Sub AddIpAddress(segmentList As String())
        Dim ipAddress = segmentList(0) & "." & segmentList(1) & "." & segmentList(2) & "." & segmentList(3)
        Dim key As RegistryKey = GetRangeKey(ipAddress)
        ' The "*" value covers every protocol, and 2 is the Trusted sites zone.
        key.SetValue(ALL_PROTOCOL, TRUSTED_SITE_CODE, RegistryValueKind.DWord)
        ' GetRangeKey compares this value on later runs to find the slot again.
        key.SetValue(RANGE_ADDRESS, ipAddress, RegistryValueKind.String)
        key.Close()
    End Sub

    ''' <summary>
    ''' Return RegistryKey for the given IP-address key.
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <returns></returns>
    Private Function GetRangeKey(ipAddress As String) As RegistryKey
        Dim currentUserKey = Registry.CurrentUser

        For index As Integer = 1 To Int32.MaxValue - 1
            Dim rangeKey = GetOrCreateSubKey(currentUserKey, RANGES_KEY, "Range" & index.ToString())
            Dim rangeAddress = rangeKey.GetValue(RANGE_ADDRESS)

            If rangeAddress Is Nothing Then
                Return rangeKey
            Else
                If Convert.ToString(rangeAddress) = ipAddress Then
                    Return rangeKey
                End If
                rangeKey.Close()
            End If
        Next

        Throw New System.Exception("No range slot can be used.")
    End Function

    ''' <summary>
    ''' Adds domain name into trusted site.
    ''' </summary>
    ''' <param name="segmentList">String array of domain name.</param>
    Private Sub AddDomainName(segmentList As String())
        If segmentList.Length = 2 Then
            AddTwoSegmentDomainName(segmentList)
        ElseIf segmentList.Length = 3 Then
            AddThreeSegmentDomainName(segmentList)
        Else
            Throw New System.Exception("Un-supported server address.")
        End If
    End Sub

    ''' <summary>
    ''' Adds 2-segment domain name (google.com for example) into trusted site.
    ''' </summary>
    ''' <param name="segmentList">String array of 2-segment domain name.</param>
    Private Sub AddTwoSegmentDomainName(segmentList As String())
        Dim currentUserKey = Registry.CurrentUser

        ' Ensure the 2-Segment sub key is exist
        Dim subDomainName = segmentList(0) + "." + segmentList(1)
        Dim subDomainRegistryKey = GetOrCreateSubKey(currentUserKey, DOMAINS_KEY, subDomainName)
        SetDomainNameValue(subDomainRegistryKey)
        subDomainRegistryKey.Close()
    End Sub

    ''' <summary>
    ''' Adds 3-segment domain name (www.google.com for example) into trusted site.
    ''' </summary>
    ''' <param name="segmentList">String array of 3-segment domain name.</param>
    Private Sub AddThreeSegmentDomainName(segmentList As String())
        Dim currentUserKey = Registry.CurrentUser

        ' Ensure to Three-Segment sub keys are exist
        Dim topSubDomainName = segmentList(1) + "." + segmentList(2)
        GetOrCreateSubKey(currentUserKey, DOMAINS_KEY, topSubDomainName).Close()

        Dim subDomainName = segmentList(0)

        Dim subDomainRegistryKey =
            GetOrCreateSubKey(currentUserKey,
                "Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Domains\" + topSubDomainName,
                subDomainName)

        SetDomainNameValue(subDomainRegistryKey)
        subDomainRegistryKey.Close()
    End Sub

    ''' <summary>
    ''' Sets the value of subdomain regsitry key.
    ''' </summary>
    ''' <param name="subDomainRegistryKey">Sub domain registry keys.</param>
    Private Sub SetDomainNameValue(subDomainRegistryKey As RegistryKey)
        Dim value = subDomainRegistryKey.GetValue(ALL_PROTOCOL)

        ' A value of 2 that is already present is left untouched, so repeated runs write nothing.
        If value Is Nothing OrElse Convert.ToInt32(value) <> TRUSTED_SITE_CODE Then
            subDomainRegistryKey.SetValue(ALL_PROTOCOL, TRUSTED_SITE_CODE, RegistryValueKind.DWord)
        End If
    End Sub

End Module

Module RegistryKeyExtension

    ''' <summary>
    ''' Returns the 'sub key' of the given registry key. If the key is not exist, create and return it.
    ''' </summary>
    ''' <param name="registryKey"></param>
    ''' <param name="parentString"></param>
    ''' <param name="subString"></param>
    ''' <returns></returns>
    Public Function GetOrCreateSubKey(registryKey As RegistryKey, parentString As String, subString As String) As RegistryKey
        ' The key is opened writable so callers can set values on it.
        Dim key = registryKey.OpenSubKey(parentString + "\" + subString, True)
        If key Is Nothing Then
            key = CreateSubKey(registryKey, parentString, subString)
        End If
        Return key
    End Function

    ''' <summary>
    ''' Creates and returns the 'sub key' of the given registry key.
    ''' Throws if the parent registry key does not exist.
    ''' </summary>
    ''' <param name="registryKey"></param>
    ''' <param name="parentString"></param>
    ''' <param name="subString"></param>
    ''' <returns></returns>
    Public Function CreateSubKey(registryKey As RegistryKey, parentString As String, subString As String) As RegistryKey
        Dim parentKey = registryKey.OpenSubKey(parentString, True)
        ' The Domains and Ranges keys must already exist under the current user hive, or this
        ' throws.
        If parentKey Is Nothing Then
            Throw New Exception("BUG : parent key " + parentString + " is not exist.")
        End If
        Dim key = parentKey.CreateSubKey(subString)
        parentKey.Close()
        Return key
    End Function
End Module

Module Hosts
    'Hold local path to hosts File. The actual Windows hosts location
    Dim hostLocation As String = "C:\Windows\System32\drivers\etc\hosts"

    'Returns the location- usefull for debugging
    Public Function HostFileLocation() As String
        ' This returns a literal separate from hostLocation, so changing one does not change the
        ' other.
        Return "C:\Windows\System32\drivers\etc\hosts"
    End Function

    'Returns the lines of the Hosts file, excluding comments
    Public Function ReadAllLines() As String()
        Dim hosts As String() = New String() {}

        Dim currentHostPath As String = hostLocation
        If Not String.IsNullOrWhiteSpace(currentHostPath) Then
            ' Only lines whose first character is "#" are skipped. Blank lines and indented
            ' comments are kept.
            hosts = File.ReadAllLines(currentHostPath).Where(Function(line) Not line.StartsWith("#")).ToArray()
        End If

        Return hosts
    End Function

    'Adds a line to the end of hosts file
    Public Sub HostAppendLine(ByVal ip As Net.IPAddress, ByVal url As String, Optional ByVal comment As String = "")
        Dim currentHostPath As String = hostLocation
        If Not String.IsNullOrWhiteSpace(currentHostPath) Then
            ' File.AppendAllLines ends each written line with a newline. When the file does not
            ' already end with CRLF, one is prefixed so the entry does not join the last line. An
            ' empty file therefore gets a leading blank line.
            If (File.ReadAllText(currentHostPath).EndsWith(vbCrLf)) Then
                'Print ip followed by url with comment
                File.AppendAllLines(currentHostPath, New String() {String.Format("{0} {1} {2}", ip.ToString, url, comment)})
            Else
                'If no EOL found, print a new one. Then print ip followed by url with comment
                File.AppendAllLines(currentHostPath, New String() {String.Format(vbCrLf & "{0} {1} {2}", ip.ToString, url, comment)})
            End If
        End If
    End Sub

    'Replaces a line in hosts file- or if it doesnt find appends
    Sub HostReplaceLine(ByVal newIp As Net.IPAddress, ByVal url As String, Optional ByVal comment As String = Nothing)
        Dim currentHostPath As String = hostLocation
        'Urls are auto converted to lower case. Linq statement is case sensitive.
        url = url.ToLower()
        If Not String.IsNullOrWhiteSpace(currentHostPath) Then

            'Put the whole Hosts file in an array, comments included, as it is saved back whole
            Dim hostContent As String() = File.ReadAllLines(currentHostPath)

            'Use a LINQ statement to find the first line, comments excluded, with the url- If not found -1
            Dim ix As Integer = hostContent.Where(Function(line) Not line.StartsWith("#") AndAlso line.ToLower().Contains(url)).Select(Function(line) Array.IndexOf(hostContent, line)).DefaultIfEmpty(-1).First()

            'If less than 0 (not found in LINQ above) then append, otherwise set line
            If ix < 0 Then
                HostAppendLine(newIp, url, comment)
            Else
                'Set the proper Array value to include comment (if any) ip, url and updated comment
                hostContent(ix) = String.Format("{0} {1} {2}", newIp.ToString, url, comment)

                'Now save Array back to HOSTS file
                File.WriteAllLines(currentHostPath, hostContent)
            End If

        End If
    End Sub

    'Clears all lines in HOSTS
    Public Sub HostClear()
        Dim currentHostPath As String = hostLocation
        If Not String.IsNullOrWhiteSpace(currentHostPath) Then
            ' This empties the file but does not delete it.
            File.WriteAllText(currentHostPath, String.Empty)
        End If
    End Sub

    'Additional function- Checks if Hosts file exists
    Public Function HostFileExists() As Boolean
        Return File.Exists(hostLocation)
    End Function

    'Additional function- Creates a new Hosts if does not exist
    Public Sub HostFileCreate()
        If HostFileExists() = False Then
            ' File.Create returns an open stream, and it is disposed at once so later reads and
            ' writes can open the file.
            File.Create(hostLocation).Dispose()
        End If
    End Sub
End Module
