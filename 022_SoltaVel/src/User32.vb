''' <summary>
''' The user32 calls the controls make, done through WinForms so that they work wherever the
''' controls run.
''' </summary>
Public NotInheritable Class User32

    Private Sub New()
    End Sub

    ''' <summary>Moves the mouse pointer to the screen point (x, y); True when done.</summary>
    Public Shared Function SetCursorPos(ByVal x As Integer, ByVal y As Integer) As Boolean
        Cursor.Position = New Point(x, y)
        Return Cursor.Position = New Point(x, y)
    End Function

End Class
