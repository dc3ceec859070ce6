''' <summary>
''' Holds nested exception types; PanelNotFound always reports one fixed message, whatever text it
''' was constructed with.
''' </summary>
Public Class InterfaceExceptions
    Public Class PanelNotFound
        Inherits ApplicationException

        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Form's Panel not found!"
            End Get
        End Property

    End Class
End Class
