''' <summary>
''' Groups environment exceptions; the nested one's Message always returns fixed text saying the
''' settings XML failed to load.
''' </summary>
Public Class EnvironmentExceptions

    Public Class LoadXMLFileFailed : Inherits System.ApplicationException

        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Unable to Load the XML File containing the Environment Settings!"
            End Get
        End Property

    End Class

End Class
