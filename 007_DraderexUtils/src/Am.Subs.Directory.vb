Partial Public Class WindowStuff

    ''' <summary>
    ''' Empties the bin on every drive when rootPath is empty. Any other value not shaped like "C:\"
    ''' becomes its first character plus ":\", so "D" or "D:" gives "D:\".
    ''' </summary>
    Public Sub EmptyRecycleBin(Optional ByVal rootPath As String = "", Optional ByVal noConfirmation As Boolean = True, Optional ByVal NoProgress As Boolean = True, Optional ByVal NoSound As Boolean = True)
        ' warning! Do not use on WinNT because it is buggy. safe to use on Win98, and probably Win2k
        If rootPath.Length > 0 AndAlso (rootPath.Length < 3 OrElse rootPath.Substring(1, 2) <> ":\") Then rootPath = rootPath.Substring(0, 1) & ":\"

        ' CInt(True) is -1 (all bits set), so each And keeps only its own bit. All True gives 7,
        ' all False gives 0.
        Dim flags As Integer = CInt(noConfirmation) And 1 Or CInt(NoProgress) And 2 Or CInt(NoSound) And 4
        SHEmptyRecycleBin(0, rootPath, flags)
    End Sub

    ''' <summary>
    ''' Returns -1 when sPath is Nothing or no file exists there, otherwise 0.
    ''' </summary>
    Public Function Recycle(ByRef sPath As String) As Integer
        'sends the file sPath to the recycle bin
        If sPath Is Nothing OrElse Not System.IO.File.Exists(sPath) Then Return -1 ' returns -1 if file does not exist

        Dim uOperation As New SHFILEOPSTRUCT
        ' The shell reads pFrom as a list ended by two nulls. Marshalling adds one and this adds
        ' the other.
        Dim pFrom As String = sPath & ControlChars.NullChar
        Dim pTo As String = ControlChars.NullChar
        uOperation.wFunc = FO_DELETE : uOperation.pFrom = pFrom : uOperation.pTo = pTo : uOperation.fFlags = FOF_NOCONFIRMATION Or FOF_ALLOWUNDO
        uOperation.lpszProgressTitle = "Sending " & sPath & " to the Recycle Bin"

        Try
            SHFileOperation(uOperation)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cUtils.Windows.Recycle", ex)
        End Try

        Return 0

    End Function
End Class
