''' <summary>
''' Tells whether this process is a 32-bit process running on 64-bit Windows (WOW64).
''' </summary>
Public Class SixtyFourBit

    ''' <summary>
    ''' True for a 32-bit process on a 64-bit operating system; False for a 64-bit process or a
    ''' 32-bit operating system.
    ''' </summary>
    Public Shared Function IsWow64() As Boolean
        Return Environment.Is64BitOperatingSystem AndAlso Not Environment.Is64BitProcess
    End Function

End Class
