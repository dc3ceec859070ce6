''' <summary>
''' Holds a single integer in its FunKey property, with no checks on assigned values.
''' </summary>
Public Class clsDraderexTabTagInfo

    Private mFunKey As Integer

    Public Property FunKey() As Integer
        Get
            Return mFunKey
        End Get

        Set(ByVal Value As Integer)
            mFunKey = Value
        End Set

    End Property

End Class
