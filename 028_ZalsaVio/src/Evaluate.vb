Namespace Global.Draderex.Utils

    ''' <summary>
    ''' Checks on what the user types into the connection dialogs: an IP address (Login, the
    ''' connection file) and a connection file name (ConnectOptions' Save As).
    ''' </summary>
    Public Class Evaluate

        ''' <summary>The longest name a connection file may have, without its extension.</summary>
        Public Const MaxFileNameLength As Integer = 50

        ''' <summary>True for a dotted IPv4 address of four numbers from 0 to 255, e.g. 10.0.0.1.</summary>
        Public Function IsValidIP(ByVal ipAddress As String) As Boolean
            If ipAddress Is Nothing Then Return False
            Return New cUtils().IsValidIP(ipAddress.Trim)
        End Function

        ''' <summary>
        ''' True for a file name (the extension is added by the caller) of 1 to 50 characters
        ''' holding no character a Windows file name may not hold.
        ''' </summary>
        Public Function IsValidFileNameMinusExt(ByVal fileName As String) As Boolean
            If fileName Is Nothing OrElse fileName.Trim.Length = 0 OrElse fileName.Length > MaxFileNameLength Then Return False
            Return fileName.IndexOfAny("\/:*?""<>|".ToCharArray) < 0 AndAlso
                   fileName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars) < 0
        End Function

    End Class

End Namespace
