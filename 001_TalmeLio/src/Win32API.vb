''' <summary>
''' Exposes the Win32 error code saved after the last marshalled native call.
''' </summary>
Friend Class Win32API
    Public Const ERROR_INSUFFICIENT_BUFFER As Integer = 122

    Public Shared Function GetLastError() As Integer
        GetLastError = Runtime.InteropServices.Marshal.GetLastWin32Error
    End Function
End Class
