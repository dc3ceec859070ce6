Imports System.Windows.Forms
Imports Draderex.Utils


''' <summary>
''' Pop-up adder for the attached numeric field. It is hidden, not closed, so one instance keeps its
''' total and tape between uses.
''' </summary>
Friend Class TenKeyAdderForm
    Inherits AssistorTextBoxForm

#Region " Private Methods - General "

    'Clears the paper tape.
    Private Sub ClearTape()

        ' Clear the text in the text box.
        Me.mtbEntry.Text = String.Empty

    End Sub

#End Region

#Region " Event Handlers "

    '
    'Handles the form's OnLoad event.
    '
    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        Try

            'Set the parent form of the ten key adder.
            Me.Owner = Me.ParentForm()

            'Clear the paper tape.
            ClearTape()

            ' Adjust the decimal digits and digits left of decimal.
            Dim objNumeric As DRADEREXNumeric = Me.AssistorTextBox
            ' Use the same entry limits as the attached field, so ValidValue rejects anything the
            ' field could not hold. Each setter also rebuilds the format string.
            With Me.mtbInput
                .DecimalDigits = objNumeric.DecimalDigits
                .DigitsToLeftOfDecimal = objNumeric.DigitsToLeftOfDecimal
            End With

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderForm.OnLoad.", exp)
        End Try

    End Sub


    ' Handles the control's ClearTapeOutput event by clearing the paper tape.
    Private Sub mtbInput_ClearTapeOutput() Handles mtbInput.ClearTapeOutput

        ' Clear the text in the text box.
        Me.mtbEntry.Text = String.Empty

    End Sub

    ' 
    'Handles the control's OutputLineToTape event.
    '
    Private Sub mtbInput_OutputLineToTape(ByVal strOutputLine As String) Handles mtbInput.OutputLineToTape

        Me.mtbEntry.Text &= strOutputLine & ControlChars.CrLf

    End Sub


    'Handles the form's OnActivated event.
    Protected Overloads Overrides Sub OnActivated(ByVal e As System.EventArgs)

        MyBase.OnActivated(e)

        Dim objNumeric As DRADEREXNumeric

        Try

            objNumeric = Me.AssistorTextBox

            'Assign the current value and set focus to the input box.
            Me.mtbInput.Text = objNumeric.GetInitialAssistorText()
            ' Activated fires each time the pop-up regains focus, so the input is reloaded from
            ' GetInitialAssistorText every time. The field is written only when its text differs.
            If CType(objNumeric, TextBox).Text.Equals(Me.mtbInput.Text) = False Then
                CType(objNumeric, TextBox).Text = mtbInput.Text
            End If
            ' Focus the input so typed keys reach the adder rather than the OK button.
            Me.mtbInput.Focus()

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderForm.OnActivated.", exp)
        End Try

    End Sub

    ' Handles the enter key being pressed.
    Private Sub ProcessEnterKey()

        Dim objNumeric As DRADEREXNumeric

        Try

            ' Ensure that we have a legal value to move over.
            If Me.mtbInput.ValidValue = False Then

                ' Select the entire contents of this control.
                With Me.mtbInput
                    .SelectionStart = 0
                    .SelectionLength = .Text.Length
                End With

                ' The field stays unchanged and the pop-up stays open until the entry is valid.
                Beep()
                Return

            End If

            objNumeric = Me.AssistorTextBox

            ' Move the value over to the numeric box.
            CType(objNumeric, TextBox).Text = Me.mtbInput.Text
            objNumeric.SelectionLength = 0

            ' Hide keeps the running total and tape. OnLoad, which clears the tape, runs only on
            ' the first show.
            Me.Hide()

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderForm.ProcessEnterKey.", exp)
        End Try

    End Sub


    ''' <summary>
    ''' Enter reaches here through AcceptButton. OK sets no DialogResult, so nothing is copied or
    ''' hidden unless ProcessEnterKey accepts the entry.
    ''' </summary>
    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        ProcessEnterKey()
    End Sub

    ''' <summary>
    ''' Escape reaches here through CancelButton.
    ''' </summary>
    Private Sub mbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnCancel.Click

        Me.Hide()

    End Sub

    ''' <summary>
    ''' The Clear button does what the C key does: it clears the tape and zeroes the adder.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Me.mtbInput.ClearAll()

    End Sub

#End Region

    Private Sub TenKeyAdderForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
