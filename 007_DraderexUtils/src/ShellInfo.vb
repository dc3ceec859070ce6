' Finds the paths of programs that open given document types by reading HKEY_CLASSES_ROOT. Most
' getters pass a ProgID to GetShellOpenCommandPathName, which reads the shell Open command, or
' Read as a fallback, and trims the trailing argument. Word and Excel first resolve their
' versioned ProgID through the CurVer key. GetPDFPathName tries two application entries, then the
' shell32 FindExecutable API on an existing file, and returns a path only if that file exists.
Imports Microsoft.Win32

Public Class ShellInfo

    ''' <summary>
    ''' Returns the default value of the ProgID's CurVer subkey. A missing key raises an exception,
    ''' which is wrapped again by the Catch below.
    ''' </summary>
    Private Shared Function GetCurrentVersionProgIDFromDocName(ByVal strDocName As String) As String
        Dim oKeyDoc As RegistryKey
        Dim strProgID As String
        Try
            'The shell registry entries don't always point to the version independent prog ID
            'But the CurVer key that Excel creates does
            oKeyDoc = Registry.ClassesRoot.OpenSubKey(strDocName & "\CurVer", False)
            If oKeyDoc Is Nothing Then
                Throw New Exception("Command.GetCurrentVersionProgIDFromDocName - missing registry key " & strDocName & "\CurVer")
            Else
                strProgID = CType(oKeyDoc.GetValue(String.Empty), String)
            End If
        Catch oEx As Exception
            Throw New Exception("Command.GetCurrentVersionProgIDFromDocName", oEx)
        Finally
            ' The key is closed in Finally, so the handle is released on success and on error.
            If Not oKeyDoc Is Nothing Then oKeyDoc.Close()
        End Try

        Return strProgID
    End Function

    ''' <summary>
    ''' A missing Open or Read key is logged and gives Nothing. A key that is present but unusable
    ''' raises a wrapped exception instead.
    ''' </summary>
    Private Shared Function GetShellOpenCommandPathName(ByVal strDocName As String) As String
        Dim oKeyDoc As RegistryKey
        Dim strCommand As String
        Try
            oKeyDoc = Registry.ClassesRoot.OpenSubKey(strDocName & "\shell\Open\command", False)
            If oKeyDoc Is Nothing Then
                GarreFenDlg.LogMessage("Command.GetShellOpenCommandPathName - missing registry key " & strDocName & "\shell\Open\command")
                oKeyDoc = Registry.ClassesRoot.OpenSubKey(strDocName & "\shell\Read\command", False)
                If oKeyDoc Is Nothing Then
                    GarreFenDlg.LogMessage("Command.GetShellOpenCommandPathName - missing registry key " & strDocName & "\shell\Read\command")
                    Return Nothing
                End If
            End If
            strCommand = CType(oKeyDoc.GetValue(String.Empty), String)
            ' A command ending in " /e" loses 3 characters. Any other command loses its last 5,
            ' the length of a trailing space and "%1" in quotes, so "C:\App\app.exe" "%1" becomes
            ' "C:\App\app.exe" with its quotes kept. A command shorter than 5 characters throws
            ' here.
            If strCommand.EndsWith(" /e") Then
                strCommand = strCommand.Substring(0, strCommand.Length - 3)
            Else
                strCommand = strCommand.Substring(0, strCommand.Length - 5)
            End If
        Catch oEx As Exception
            Throw New Exception("Command.GetShellOpenCommandPathName", oEx)
        Finally
            'Release the registry key
            If Not oKeyDoc Is Nothing Then oKeyDoc.Close()
        End Try

        Return strCommand
    End Function

    Public Shared Function GetBelreLinPathName() As String
        Return GetShellOpenCommandPathName("DRADEREX Report")
    End Function

    ''' <summary>
    ''' A missing CurVer key surfaces as an exception, while a missing command key yields Nothing.
    ''' </summary>
    Public Shared Function GetWordPathName() As String
        Return GetShellOpenCommandPathName(GetCurrentVersionProgIDFromDocName("Word.Document"))
    End Function

    Public Shared Function GetExcelPathName() As String
        Return GetShellOpenCommandPathName(GetCurrentVersionProgIDFromDocName("Excel.Sheet"))
    End Function

    Public Shared Function GetOutlookPathName() As String
        Return GetShellOpenCommandPathName("msgFile")
    End Function

    Public Shared Function GetWordpadPathName() As String
        Return GetShellOpenCommandPathName("Wordpad.Document.1")
    End Function

    Public Shared Function GetNotepadPathName() As String
        ' Returns a bare file name without any registry lookup.
        Return "Notepad.exe"
    End Function
    Public Shared Function GetCubeViewerName() As String
        Return GetShellOpenCommandPathName("Draderex Cube File")
    End Function


    ''' <summary>
    ''' Win32 call that writes the path of the program associated with lpFile into the lpResult
    ''' buffer as a null-terminated string.
    ''' </summary>
    Private Declare Auto Function FindExecutable Lib "shell32.dll" _
    (ByVal lpFile As String, ByVal lpDirectory As String, _
    ByVal lpResult As String) As Integer
    Public Shared Function GetPDFPathName(ByVal PdfDocName As String) As String
        Dim PdfReaderPathName As String = Nothing

        'Get the path to Acrobat.
        PdfReaderPathName = GetShellOpenCommandPathName("Applications\Acrobat.exe")
        If PdfReaderPathName Is Nothing Then
            'If you didn't have the application full Acrobat, try the Reader.
            PdfReaderPathName = GetShellOpenCommandPathName("Applications\AcroRd32.exe")
            If PdfReaderPathName Is Nothing Then
                'If neither is in the registry for us to easily look up, 
                'find the default application for .pdf files.
                If System.IO.File.Exists(PdfDocName) Then
                    ' The buffer must exist before the call because the API writes into it. The
                    ' text after the first Chr(0) is leftover padding, which is cut off.
                    PdfReaderPathName = Space(256)
                    Dim empty As String = ""
                    FindExecutable(PdfDocName, empty, PdfReaderPathName)
                    PdfReaderPathName = PdfReaderPathName.Substring(0, PdfReaderPathName.IndexOf(Chr(0)))
                End If
            End If
        End If
        ' Registry commands keep the executable path quoted, so a value wrapped in quotes is
        ' unquoted before the existence check.
        If PdfReaderPathName IsNot Nothing AndAlso PdfReaderPathName.StartsWith(Chr(34)) AndAlso PdfReaderPathName.EndsWith(Chr(34)) Then
            PdfReaderPathName = PdfReaderPathName.Replace(Chr(34), "")
        End If
        ' Any result that is not an existing file becomes Nothing, so callers get either a real
        ' path or Nothing.
        If Not PdfReaderPathName Is Nothing AndAlso Not System.IO.File.Exists(PdfReaderPathName) Then
            PdfReaderPathName = Nothing
        End If
        Return PdfReaderPathName
    End Function

    ''' <summary>
    ''' Compares in upper case, so a match is case-insensitive. A Nothing argument throws.
    ''' </summary>
    Public Shared Function IsAcrobatOrAcroRd(ByVal PDFReaderPath As String) As Boolean
        If PDFReaderPath.ToUpper.Contains("ACROBAT") OrElse PDFReaderPath.ToUpper.Contains("ACRORD") Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
