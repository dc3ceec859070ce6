' Stand-in for Windows Script Host (outside code), the shell object behind the ProgId WScript.Shell:
' the special folders by name and desktop shortcuts. A shortcut's Save writes a Windows shell link
' (.lnk) file: the header, the target as a local path, then the description, working folder and icon.
Namespace IWshRuntimeLibrary

    <Runtime.InteropServices.ProgId("WScript.Shell")>
    Public Class WshShell

        ''' <summary>The folder of that name (Desktop, MyDocuments, Favorites, StartMenu, ...), made
        ''' when it is missing, as Windows always has it; "" for a name it does not know.</summary>
        Public ReadOnly Property SpecialFolders(ByVal name As String) As String
            Get
                Dim folder As Environment.SpecialFolder
                If Not [Enum].TryParse(name, True, folder) Then Return ""
                Dim found = Environment.GetFolderPath(folder)
                If found.Length > 0 Then Directory.CreateDirectory(found)
                Return found
            End Get
        End Property

        ''' <summary>A shortcut to be written to that .lnk file by its Save.</summary>
        Public Function CreateShortcut(ByVal pathLink As String) As WshShortcut
            Return New WshShortcut(pathLink)
        End Function

    End Class

    Public Class WshShortcut

        Private ReadOnly mFullName As String

        Public Property TargetPath As String = ""
        ''' <summary>1 normal, 3 maximized, 7 minimized (the window's show command).</summary>
        Public Property WindowStyle As Integer = 1
        ''' <summary>"" for none, else modifiers and a key, e.g. "CTRL+ALT+F".</summary>
        Public Property Hotkey As String = ""
        ''' <summary>"file" or "file,index".</summary>
        Public Property IconLocation As String = ""
        Public Property Description As String = ""
        Public Property WorkingDirectory As String = ""

        Friend Sub New(ByVal fullName As String)
            mFullName = fullName
        End Sub

        Public Sub Save()
            Const HasLinkInfo = &H2, HasName = &H4, HasWorkingDir = &H10, HasIconLocation = &H40, IsUnicode = &H80
            Dim icon = IconLocation
            Dim iconIndex = 0
            Dim comma = icon.LastIndexOf(","c)
            If comma > 0 AndAlso Integer.TryParse(icon.Substring(comma + 1), iconIndex) Then icon = icon.Substring(0, comma)
            Dim target As New FileInfo(TargetPath)
            Using w As New BinaryWriter(File.Create(mFullName))
                ' The header: its size, the shell link class id, the flags, the target's attributes,
                ' times and size, then the icon index, show command and hotkey.
                w.Write(&H4C)
                w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
                w.Write(HasLinkInfo Or HasName Or HasWorkingDir Or HasIconLocation Or IsUnicode)
                If target.Exists Then
                    w.Write(CInt(target.Attributes))
                    For Each time In {target.CreationTimeUtc, target.LastAccessTimeUtc, target.LastWriteTimeUtc}
                        w.Write(time.ToFileTimeUtc())
                    Next
                    w.Write(CUInt(target.Length And UInteger.MaxValue))
                Else
                    w.Write(New Byte(31) {})
                End If
                w.Write(iconIndex)
                w.Write(WindowStyle)
                w.Write(HotkeyValue())
                w.Write(New Byte(9) {})

                ' The link info: the target as a local path on a fixed volume.
                Dim basePath = Encoding.Default.GetBytes(TargetPath & vbNullChar)
                Const HeaderSize = &H1C, VolumeIdSize = &H11
                w.Write(HeaderSize + VolumeIdSize + basePath.Length + 1)
                w.Write(HeaderSize)
                w.Write(1)                                        ' a volume id and a local base path
                w.Write(HeaderSize)                               ' the volume id's offset
                w.Write(HeaderSize + VolumeIdSize)                ' the local base path's offset
                w.Write(0)                                        ' no network share
                w.Write(HeaderSize + VolumeIdSize + basePath.Length) ' the common path suffix's offset
                w.Write(VolumeIdSize)
                w.Write(3)                                        ' a fixed drive
                w.Write(0)                                        ' its serial number
                w.Write(&H10)                                     ' the volume label's offset: an empty label
                w.Write(CByte(0))
                w.Write(basePath)
                w.Write(CByte(0))                                 ' an empty common path suffix

                ' The strings, each its length in characters and then UTF-16, then the end block.
                For Each value In {Description, WorkingDirectory, icon}
                    w.Write(CUShort(value.Length))
                    w.Write(Encoding.Unicode.GetBytes(value))
                Next
                w.Write(0)
            End Using
        End Sub

        ''' <summary>The key's virtual key code, with SHIFT 1, CTRL 2 and ALT 4 in the high byte.</summary>
        Private Function HotkeyValue() As UShort
            Dim value = 0
            For Each part In Hotkey.ToUpperInvariant().Split(New Char() {"+"c}, StringSplitOptions.RemoveEmptyEntries)
                Select Case part
                    Case "SHIFT" : value = value Or &H100
                    Case "CTRL" : value = value Or &H200
                    Case "ALT" : value = value Or &H400
                    Case Else : value = value Or If(part.Length > 1 AndAlso part(0) = "F"c, &H6F + CInt(part.Substring(1)), AscW(part(0)))
                End Select
            Next
            Return CUShort(value)
        End Function

    End Class

End Namespace
