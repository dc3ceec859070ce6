' Works out the running executable's folder once, at construction, and exposes it read-only; any
' failure leaves Directory empty.
Option Explicit On
Option Strict On

Public Class DRADEREXApplicationDirectory

    Private mstrDirectory As String

    Public Sub New()
        Try

            mstrDirectory = System.Windows.Forms.Application.ExecutablePath
            Dim intStrpos = mstrDirectory.LastIndexOf(IO.Path.DirectorySeparatorChar)
            'Cut out exe name
            mstrDirectory = mstrDirectory.Substring(0, intStrpos)
            ' With no separator left, as when "C:\app.exe" is cut to "C:", a separator is appended
            ' to give "C:\".
            If mstrDirectory.LastIndexOf(IO.Path.DirectorySeparatorChar) < 0 Then mstrDirectory = mstrDirectory & IO.Path.DirectorySeparatorChar
        Catch ex As Exception
            mstrDirectory = String.Empty
        End Try
    End Sub

    Public ReadOnly Property Directory() As String
        Get
            Return mstrDirectory
        End Get
    End Property

End Class
