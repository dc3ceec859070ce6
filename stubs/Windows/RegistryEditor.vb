' Stand-in for regedit.exe (see Program.vb): "regedit [/s] file.reg" merges a registration file
' (REGEDIT4 or "Windows Registry Editor Version 5.00") into the registry: [key] creates a key,
' [-key] deletes it, "name"="text", @="text" (the default value), "name"=dword:hex,
' "name"=hex:bytes (lines may go on after a trailing \) and "name"=- (delete the value).
Module RegistryEditor

    Function Run(ByVal args As String()) As Integer
        Dim fileArg As String = args.FirstOrDefault(Function(a) Not (a.StartsWith("/") AndAlso a.Length = 2))
        If fileArg Is Nothing Then
            Console.Error.WriteLine("regedit: a .reg file is expected.")
            Return 1
        End If
        Dim regFile As String = WindowsPath.ToLocal(fileArg)
        If Not File.Exists(regFile) Then
            Console.Error.WriteLine("Cannot import " & fileArg & ": Error opening the file.")
            Return 1
        End If
        Dim lines As New List(Of String)
        For Each raw As String In File.ReadAllLines(regFile)
            Dim line As String = raw.Trim()
            If lines.Count > 0 AndAlso lines(lines.Count - 1).EndsWith("\") Then
                lines(lines.Count - 1) = lines(lines.Count - 1).TrimEnd("\"c) & line
            Else
                lines.Add(line)
            End If
        Next
        If lines.Count = 0 OrElse Not (lines(0) = "REGEDIT4" OrElse lines(0).StartsWith("Windows Registry Editor")) Then
            Console.Error.WriteLine("Cannot import " & fileArg & ": The specified file is not a registry script.")
            Return 1
        End If
        Dim key As RegistryKey = Nothing
        For Each line As String In lines.Skip(1)
            If line.Length = 0 OrElse line.StartsWith(";") Then Continue For
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                If key IsNot Nothing Then key.Close()
                key = Nothing
                Dim name As String = line.Substring(1, line.Length - 2)
                If name.StartsWith("-") Then
                    Dim hive As RegistryKey = OpenHive(name.Substring(1), name)
                    If hive IsNot Nothing AndAlso name.Length > 0 Then hive.DeleteSubKeyTree(name, False)
                Else
                    Dim hive As RegistryKey = OpenHive(name, name)
                    If hive IsNot Nothing Then key = If(name.Length = 0, hive, hive.CreateSubKey(name))
                End If
            ElseIf key IsNot Nothing Then
                SetValue(key, line)
            End If
        Next
        If key IsNot Nothing Then key.Close()
        Return 0
    End Function

    ' Splits "HKEY_...\sub\key" into the hive (returned) and the path below it (in name).
    Private Function OpenHive(ByVal fullName As String, ByRef name As String) As RegistryKey
        Dim slash As Integer = fullName.IndexOf("\"c)
        Dim hiveName As String = If(slash < 0, fullName, fullName.Substring(0, slash)).ToUpperInvariant()
        name = If(slash < 0, "", fullName.Substring(slash + 1))
        Select Case hiveName
            Case "HKEY_LOCAL_MACHINE", "HKLM" : Return Registry.LocalMachine
            Case "HKEY_CURRENT_USER", "HKCU" : Return Registry.CurrentUser
            Case "HKEY_CLASSES_ROOT", "HKCR" : Return Registry.ClassesRoot
            Case "HKEY_USERS", "HKU" : Return Registry.Users
            Case "HKEY_CURRENT_CONFIG" : Return Registry.CurrentConfig
        End Select
        Console.Error.WriteLine("regedit: unknown root key " & hiveName)
        Return Nothing
    End Function

    Private Sub SetValue(ByVal key As RegistryKey, ByVal line As String)
        Dim name As String
        Dim rest As String
        If line.StartsWith("@=") Then
            name = ""
            rest = line.Substring(2)
        ElseIf line.StartsWith("""") Then
            Dim close As Integer = EndOfString(line, 1)
            If close < 0 OrElse close + 1 >= line.Length OrElse line(close + 1) <> "="c Then Return
            name = Unescape(line.Substring(1, close - 1))
            rest = line.Substring(close + 2)
        Else
            Return
        End If
        If rest = "-" Then
            key.DeleteValue(name, False)
        ElseIf rest.StartsWith("""") Then
            Dim close As Integer = EndOfString(rest, 1)
            If close > 0 Then key.SetValue(name, Unescape(rest.Substring(1, close - 1)), RegistryValueKind.String)
        ElseIf rest.StartsWith("dword:", StringComparison.OrdinalIgnoreCase) Then
            key.SetValue(name, CInt(Convert.ToUInt32(rest.Substring(6), 16) And &HFFFFFFFFL), RegistryValueKind.DWord)
        ElseIf rest.StartsWith("hex:", StringComparison.OrdinalIgnoreCase) Then
            Dim bytes As Byte() = rest.Substring(4).Split(","c).Where(Function(b) b.Trim().Length > 0).Select(Function(b) Convert.ToByte(b.Trim(), 16)).ToArray()
            key.SetValue(name, bytes, RegistryValueKind.Binary)
        End If
    End Sub

    ' The index of the quote closing a .reg string that starts at start (\" and \\ are escapes).
    Private Function EndOfString(ByVal s As String, ByVal start As Integer) As Integer
        Dim i As Integer = start
        While i < s.Length
            If s(i) = "\"c Then
                i += 2
            ElseIf s(i) = """"c Then
                Return i
            Else
                i += 1
            End If
        End While
        Return -1
    End Function

    Private Function Unescape(ByVal s As String) As String
        Return s.Replace("\\", ChrW(0)).Replace("\""", """").Replace(ChrW(0), "\")
    End Function

End Module
