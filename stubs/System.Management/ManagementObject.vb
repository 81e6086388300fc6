' Stand-in for WMI's System.Management, whose ManagementObject Mono does not implement. It
' answers the win32_logicaldisk property that the installer reads, "FreeSpace", for drive C:,
' whose folder is the current folder that stubs/start.sh prepares.
Public Class ManagementObject
    Private ReadOnly path As String
    Private ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Sub [Get]()
        If Not path.ToLower().Contains("deviceid=""c:""") Then
            Throw New ArgumentException("Not found: " + path)
        End If
        Dim folder As String = Directory.GetCurrentDirectory()
        Dim drive As DriveInfo = DriveInfo.GetDrives().
            Where(Function(d) folder.StartsWith(d.RootDirectory.FullName)).
            OrderByDescending(Function(d) d.RootDirectory.FullName.Length).First()
        properties("FreeSpace") = CULng(drive.AvailableFreeSpace)
    End Sub

    Default Public ReadOnly Property Item(propertyName As String) As Object
        Get
            Return properties(propertyName)
        End Get
    End Property
End Class
