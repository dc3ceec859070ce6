''' <summary>
''' Exception whose message is the given text, a line break, then the name of the method that raised
''' it.
''' </summary>
Friend Class PrinterException
    Inherits ApplicationException

    Public Sub New(ByVal strMessage As String, ByVal strSource As String)
        MyBase.New(strMessage & vbCrLf & strSource)
    End Sub
End Class
