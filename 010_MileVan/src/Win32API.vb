' Returns the Win32 error code that the last platform invoke call left.
Imports System.Runtime.InteropServices

Friend Class Win32API
    Public Shared Function GetLastError() As Integer
        Return Marshal.GetLastWin32Error()
    End Function
End Class
