' Stand-in for Windows' reg.exe. "reg import FILE" reads a .reg file and writes its values with
' Microsoft.Win32.Registry. stubs/start.sh puts it in drive C:'s folder, where the program looks
' for it.

Module Reg
    Private Const Header As String = "Windows Registry Editor Version 5.00"

    Function Main(args As String()) As Integer
        If args.Length <> 2 OrElse args(0).ToLower() <> "import" Then
            Console.Error.WriteLine("usage: reg import FILE")
            Return 1
        End If
        Dim lines As String()
        Try
            lines = File.ReadAllLines(args(1))
        Catch ex As Exception
            Console.Error.WriteLine("ERROR: " + ex.Message)
            Return 1
        End Try
        If lines.Length = 0 OrElse lines(0).Trim() <> Header Then
            Console.Error.WriteLine("ERROR: " + args(1) + " is not a registry file.")
            Return 1
        End If

        Dim key As RegistryKey = Nothing
        For Each line As String In lines.Skip(1)
            ' Only HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE sections, quoted strings and dword
            ' values are read here; any other line, such as a hex value or a deletion, is silently
            ' skipped, unlike reg.exe, which imports those too.
            Dim section As Match = Regex.Match(line, "^\[(HKEY_CURRENT_USER|HKEY_LOCAL_MACHINE)\\(.+)\]$")
            Dim text As Match = Regex.Match(line, "^""(.+)""=""(.*)""$")
            Dim dword As Match = Regex.Match(line, "^""(.+)""=dword:([0-9a-fA-F]{8})$")
            If section.Success Then
                key?.Dispose()
                Dim root As RegistryKey = If(section.Groups(1).Value = "HKEY_CURRENT_USER", Registry.CurrentUser, Registry.LocalMachine)
                key = root.CreateSubKey(section.Groups(2).Value)
            ElseIf text.Success Then
                key.SetValue(text.Groups(1).Value, text.Groups(2).Value.Replace("\""", """").Replace("\\", "\"))
            ElseIf dword.Success Then
                key.SetValue(dword.Groups(1).Value, Convert.ToInt32(dword.Groups(2).Value, 16), RegistryValueKind.DWord)
            End If
        Next
        key?.Dispose()
        Return 0
    End Function
End Module
