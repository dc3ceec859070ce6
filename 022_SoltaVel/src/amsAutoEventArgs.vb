''' <summary>
''' Carries the draderexTextBox that raised the event so that handlers can reach it.
''' </summary>
Public Class amsAutoEventArgs
    Inherits EventArgs

    Public Sub New(ByVal tbSender As draderexTextBox)
        mTextBox = tbSender
    End Sub

    Private mTextBox As draderexTextBox
    Public ReadOnly Property TextBox() As SoltaVel.draderexTextBox
        Get
            TextBox = mTextBox
        End Get
    End Property
End Class
