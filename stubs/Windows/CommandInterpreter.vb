' Stand-in for cmd.exe (see Program.vb): "cmd /c <script> [args]" runs a .cmd or .bat script line by
' line, "cmd /c <command>" runs one command. It knows the commands the client's scripts use: @, echo,
' rem and ::, assoc and ftype (the file associations under HKEY_CLASSES_ROOT, as Windows keeps them).
' %0 to %9, %~dp0 (the script's folder), %name% (environment) and %% are expanded. Any other
' command is reported as not recognized and sets ERRORLEVEL 1, and the script goes on, as cmd does.
Module CommandInterpreter

    Private mEcho As Boolean = True
    Private mErrorLevel As Integer

    Function Run(ByVal args As String()) As Integer
        Dim i As Integer = 0
        While i < args.Length AndAlso args(i).StartsWith("/") AndAlso args(i).Length = 2 AndAlso Not "/c/C/k/K".Contains(args(i))
            i += 1
        End While
        If i >= args.Length OrElse Not "/c/C/k/K".Contains(args(i)) Then
            Console.Error.WriteLine("cmd: only /c <command> is supported here.")
            Return 1
        End If
        Dim words As String() = args.Skip(i + 1).ToArray()
        If words.Length = 0 Then Return 0
        Dim first As String = WindowsPath.ToLocal(words(0))
        If (first.EndsWith(".cmd", StringComparison.OrdinalIgnoreCase) OrElse first.EndsWith(".bat", StringComparison.OrdinalIgnoreCase)) Then
            If Not File.Exists(first) Then
                Console.Error.WriteLine("The system cannot find the path specified.")
                Return 1
            End If
            Return RunScript(first, words)
        End If
        RunLine(String.Join(" ", words), Nothing, words)
        Return mErrorLevel
    End Function

    Private Function RunScript(ByVal script As String, ByVal args As String()) As Integer
        For Each line As String In File.ReadAllLines(script)
            RunLine(line, script, args)
        Next
        Return mErrorLevel
    End Function

    Private Sub RunLine(ByVal line As String, ByVal script As String, ByVal args As String())
        line = Expand(line.TrimEnd(ChrW(13)), script, args).Trim()
        Dim quiet As Boolean = line.StartsWith("@")
        If quiet Then line = line.Substring(1).TrimStart()
        If line.Length = 0 OrElse line.StartsWith("::") Then Return
        If mEcho AndAlso Not quiet AndAlso script IsNot Nothing Then Console.WriteLine(">" & line)
        Dim space As Integer = line.IndexOf(" "c)
        Dim verb As String = If(space < 0, line, line.Substring(0, space)).ToLowerInvariant()
        Dim rest As String = If(space < 0, "", line.Substring(space + 1).Trim())
        mErrorLevel = 0
        Select Case verb
            Case "rem"
            Case "echo"
                If rest.Equals("off", StringComparison.OrdinalIgnoreCase) Then
                    mEcho = False
                ElseIf rest.Equals("on", StringComparison.OrdinalIgnoreCase) Then
                    mEcho = True
                Else
                    Console.WriteLine(rest)
                End If
            Case "echo."
                Console.WriteLine()
            Case "assoc"
                Assoc(rest)
            Case "ftype"
                FType(rest)
            Case Else
                Console.Error.WriteLine("'" & verb & "' is not recognized as an internal or external command, operable program or batch file.")
                mErrorLevel = 1
        End Select
    End Sub

    Private Function Expand(ByVal line As String, ByVal script As String, ByVal args As String()) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        While i < line.Length
            Dim c As Char = line(i)
            If c <> "%"c OrElse i + 1 >= line.Length Then
                sb.Append(c)
                i += 1
                Continue While
            End If
            Dim n As Char = line(i + 1)
            If n = "%"c Then
                sb.Append("%"c)
                i += 2
            ElseIf Char.IsDigit(n) Then
                Dim k As Integer = AscW(n) - AscW("0"c)
                If k = 0 AndAlso script IsNot Nothing Then
                    sb.Append(script)
                ElseIf k < args.Length Then
                    sb.Append(args(k))
                End If
                i += 2
            ElseIf line.Substring(i).StartsWith("%~dp0") AndAlso script IsNot Nothing Then
                sb.Append(Path.GetDirectoryName(script).TrimEnd("/"c) & "/")
                i += 5
            Else
                Dim close As Integer = line.IndexOf("%"c, i + 1)
                If close < 0 Then
                    sb.Append(line.Substring(i))
                    Exit While
                End If
                Dim value As String = Environment.GetEnvironmentVariable(line.Substring(i + 1, close - i - 1))
                If value IsNot Nothing Then sb.Append(value)
                i = close + 1
            End If
        End While
        Return sb.ToString()
    End Function

    ' assoc .ext=FileType sets it, "assoc .ext=" removes it, "assoc .ext" shows it.
    Private Sub Assoc(ByVal rest As String)
        Dim eq As Integer = rest.IndexOf("="c)
        Dim ext As String = If(eq < 0, rest, rest.Substring(0, eq)).Trim()
        If Not ext.StartsWith(".") Then
            Console.Error.WriteLine("The syntax of the command is incorrect.")
            mErrorLevel = 1
            Return
        End If
        If eq < 0 Then
            Show(ext, Registry.ClassesRoot.OpenSubKey(ext), "File association not found for extension ")
            Return
        End If
        Dim fileType As String = rest.Substring(eq + 1).Trim()
        If fileType.Length = 0 Then
            Registry.ClassesRoot.DeleteSubKeyTree(ext, False)
            Return
        End If
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ext)
            key.SetValue("", fileType)
        End Using
        Console.WriteLine(ext & "=" & fileType)
    End Sub

    ' ftype FileType=open command sets it, "ftype FileType=" removes it, "ftype FileType" shows it.
    Private Sub FType(ByVal rest As String)
        Dim eq As Integer = rest.IndexOf("="c)
        Dim fileType As String = If(eq < 0, rest, rest.Substring(0, eq)).Trim()
        Dim commandKey As String = fileType & "\shell\open\command"
        If eq < 0 Then
            Show(fileType, Registry.ClassesRoot.OpenSubKey(commandKey), "File type '" & fileType & "' not found or no open command associated with it.")
            Return
        End If
        Dim command As String = rest.Substring(eq + 1).Trim()
        If command.Length = 0 Then
            Registry.ClassesRoot.DeleteSubKeyTree(commandKey, False)
            Return
        End If
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(commandKey)
            key.SetValue("", command)
        End Using
        Console.WriteLine(fileType & "=" & command)
    End Sub

    Private Sub Show(ByVal name As String, ByVal key As RegistryKey, ByVal notFound As String)
        If key Is Nothing OrElse key.GetValue("") Is Nothing Then
            Console.Error.WriteLine(If(notFound.EndsWith(" "), notFound & name, notFound))
            mErrorLevel = 1
        Else
            Console.WriteLine(name & "=" & key.GetValue("").ToString())
            key.Close()
        End If
    End Sub

End Module
