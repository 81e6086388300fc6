' Stand-in for the Windows Script Host's "WScript.Shell" COM object. There is no COM here:
' CreateObject("WScript.Shell") finds this class by its ProgId beside the program. A shortcut is
' saved as plain text, one "Name=value" line for each of its properties.

<ProgId("WScript.Shell")>
Public Class WshShell

    Public Function SpecialFolders(name As String) As String
        Return Environment.GetFolderPath(CType([Enum].Parse(GetType(Environment.SpecialFolder), name, True), Environment.SpecialFolder))
    End Function

    Public Function CreateShortcut(path As String) As WshShortcut
        Return New WshShortcut(path)
    End Function
End Class

Public Class WshShortcut
    Private ReadOnly path As String

    Public Property Arguments As String
    Public Property Description As String
    Public Property TargetPath As String
    Public Property WindowStyle As Integer
    Public Property WorkingDirectory As String
    Public Property IconLocation As String

    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Sub Save()
        File.WriteAllLines(path, {
            "Arguments=" + Arguments,
            "Description=" + Description,
            "TargetPath=" + TargetPath,
            "WindowStyle=" + WindowStyle.ToString(),
            "WorkingDirectory=" + WorkingDirectory,
            "IconLocation=" + IconLocation})
    End Sub
End Class
