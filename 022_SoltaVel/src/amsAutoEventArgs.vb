''' <summary>
''' Carries the amsTextBox that raised the event so that handlers can reach it.
''' </summary>
Public Class amsAutoEventArgs
    Inherits EventArgs

    Public Sub New(ByVal tbSender As amsTextBox)
        mTextBox = tbSender
    End Sub

    Private mTextBox As amsTextBox
    Public ReadOnly Property TextBox() As SoltaVel.amsTextBox
        Get
            TextBox = mTextBox
        End Get
    End Property
End Class
