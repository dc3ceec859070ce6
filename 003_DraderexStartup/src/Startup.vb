''' <summary>
''' The update window Module1 shows while it copies the files waiting in Updates\: lblInfo names the
''' file being copied, pBar1 counts the files. Cancel (its DialogResult is Cancel) stops the update
''' before the next try, and the client is then not started.
''' </summary>
Public Class Startup

End Class
