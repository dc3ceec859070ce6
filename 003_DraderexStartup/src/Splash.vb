''' <summary>
''' The window Module1 shows from its start until it hands over to ZalsaVio.exe; it is hidden while
''' an update is asked for and copied.
''' </summary>
Public Class Splash

End Class
