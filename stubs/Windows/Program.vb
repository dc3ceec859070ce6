' Stand-in for the Windows programs cmd.exe and regedit.exe (Windows' own tools, outside code): the
' scripts Windows\System32\Cmd.EXE and Windows\regedit in bin/ start this program with the tool's
' name first. Registry work goes to the registry Mono keeps for .NET programs.
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("WindowsTools: cmd or regedit expected.")
            Return 1
        End If
        Dim rest As String() = args.Skip(1).ToArray()
        Select Case args(0).ToLowerInvariant()
            Case "cmd"
                Return CommandInterpreter.Run(rest)
            Case "regedit"
                Return RegistryEditor.Run(rest)
        End Select
        Console.Error.WriteLine("WindowsTools: unknown tool " & args(0))
        Return 1
    End Function

End Module

''' <summary>
''' Turns a Windows path into one of this machine: a drive letter ("C:") stands for the folder in
''' the SystemDrive variable when that holds a folder of this machine, else for "/"; backslashes
''' become slashes, and each part is matched without regard to case, as Windows does.
''' </summary>
Module WindowsPath

    Function ToLocal(ByVal windowsPath As String) As String
        Dim p As String = windowsPath.Trim().Trim(""""c).Replace("\"c, "/"c)
        If p.Length >= 2 AndAlso p(1) = ":"c AndAlso Char.IsLetter(p(0)) Then
            Dim drive As String = Environment.GetEnvironmentVariable("SystemDrive")
            If String.IsNullOrEmpty(drive) OrElse Not drive.StartsWith("/") Then drive = "/"
            p = drive.TrimEnd("/"c) & "/" & p.Substring(2).TrimStart("/"c)
        End If
        If Not p.StartsWith("/") Then p = Path.Combine(Directory.GetCurrentDirectory(), p)
        Dim found As String = "/"
        For Each part As String In p.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim exact As String = Path.Combine(found, part)
            If Directory.Exists(exact) OrElse File.Exists(exact) OrElse Not Directory.Exists(found) Then
                found = exact
            Else
                Dim match As String = Directory.EnumerateFileSystemEntries(found).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                found = If(match, exact)
            End If
        Next
        Return found
    End Function

End Module
