' Declares the shell32 entry points and the SHFILEOPSTRUCT layout that the recycle-bin routines of
' WindowStuff pass to them.
Imports System.Runtime.InteropServices

Partial Public Class WindowStuff

    Private Structure SHFILEOPSTRUCT ' used for recycle bin stuff
        Public hwnd As Integer
        Public wFunc As Integer
        Public pFrom As String
        Public pTo As String
        Public fFlags As Short
        Public fAnyOperationsAborted As Boolean
        Public hNameMappings As Integer
        Public lpszProgressTitle As String
    End Structure

    Private Const FO_DELETE As Short = &H3
    Private Const FOF_ALLOWUNDO As Short = &H40
    Private Const FOF_NOCONFIRMATION As Short = &H10

    <DllImport("shell32.dll", EntryPoint:="SHEmptyRecycleBin")> _
    Public Shared Function SHEmptyRecycleBin(ByVal hWnd As Integer, _
    ByVal pszRootPath As String, ByVal dwFlags As Integer) As Integer
    End Function

    ''' <summary>
    ''' Bound to the ANSI export, so the structure's strings are marshalled as ANSI. The structure
    ''' is passed ByRef as the pointer the call expects.
    ''' </summary>
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" _
        (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer

End Class
