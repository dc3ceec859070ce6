Public Class FileClosingMaint

    'Holds the Tag property of the button that was clicked.
    'Gives the caller of this form a way to figure out what option was taken.
    Private mButtonClickedText As String
    ''' <summary>
    ''' Stays Nothing until a button is clicked.
    ''' </summary>
    Public ReadOnly Property ButtonClickedText As String
        Get
            Return mButtonClickedText
        End Get
    End Property

    Private Sub FileClosingMaint_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Hides the title-bar close box so the user has to leave through one of the buttons.
        Me.ControlBox = False
    End Sub

    Private Sub ButtonClicked(sender As Object, e As EventArgs) Handles cmdMove.Click,
                                                                        cmdLeave.Click,
                                                                        cmdDontClose.Click,
                                                                        cmdExport.Click,
                                                                        cmdSaveAs.Click,
                                                                        cmdDelete.Click
        ' Enter and Escape both click cmdLeave, so they also give "Leave".
        mButtonClickedText = Convert.ToString(CType(sender, Button).Tag)
        Me.Close()

    End Sub
End Class
