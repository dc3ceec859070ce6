' Builds a full path for a given file name, using the running executable's folder on non-NT
' platforms or NT 4, and otherwise the expanded %USERPROFILE% folder. The constructor sets two
' platform flags once, and GetUserProfilePathName reads them to pick the branch.
Imports Microsoft.VisualBasic
Imports System 
Public Class AMSUserProfileDirectory
    Dim mblnWindows98 As Boolean = False
    Dim mblnWindowsNT As Boolean = False
    Private Declare Function ExpandEnvironmentStrings Lib "kernel32" Alias "ExpandEnvironmentStringsA" (ByVal lpSrc As String, ByVal lpDst As String, ByVal nSize As Integer) As Integer
    Dim mstrFileName As String = String.Empty
    Dim mstrPathName As String = String.Empty
    '
    Public Sub New()
        ' Anything that is not Win32NT counts as the 98 family, and NT with major version 4 sets
        ' the NT flag; later NT versions leave both false.
        With System.Environment.OSVersion
            If .Platform <> PlatformID.Win32NT Then
                mblnWindows98 = True
            Else
                If .Version.Major = 4 Then
                    mblnWindowsNT = True
                End If
            End If
        End With

    End Sub
    '
    Public Function GetUserProfilePathName(ByVal strFileName As String) As String

        Dim strPathName As String = String.Empty
        Dim strProfileBuffer As String
        Dim intIndx As Integer
        Dim lRetVal As Integer
        If mblnWindows98 Or mblnWindowsNT Then
            strPathName = System.Windows.Forms.Application.ExecutablePath
            ' Cuts at the last folder separator (a backslash on Windows) so only the executable's
            ' folder remains.
            intIndx = strPathName.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            strPathName = strPathName.Substring(0, intIndx)
            'replace "c:\AMS\UserNumber.Exe" with "c:\AMS" and add File Name to end of path name
            strPathName = strPathName & "\" & strFileName

        Else
            Try
                strProfileBuffer = Space(255)
                ' The return value counts the terminating null, so a ten-character profile path
                ' returns 11 and the substring below keeps 10 characters.
                lRetVal = ExpandEnvironmentStrings("%USERPROFILE%", strProfileBuffer, 255)

                If lRetVal = 0 Then
                    Throw New RVException("ExpandEnvironmentStrings() failed.   Can't get user profile.", -1, "AMSPreferencesDirectory.GetDirectory")
                End If
                strPathName = strProfileBuffer.Substring(0, lRetVal - 1) & "\" & strFileName
            Catch ex As Exception
            End Try
        End If
        ' Any failure inside the Try block is swallowed, so that branch then returns an empty
        ' string.
        Return strPathName
        '
    End Function
    '
End Class
