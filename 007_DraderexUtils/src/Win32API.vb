''' <summary>
''' Reports the Win32 error code recorded by the most recent platform-invoke call on this thread.
''' </summary>
Friend Class Win32API

    ''' <summary>
    ''' 获取Win32调用上次发生的错误
    ''' </summary>
    Shared Function GetLastError() As Integer
        Return Runtime.InteropServices.Marshal.GetLastWin32Error()
    End Function

End Class
