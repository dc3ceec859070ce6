Option Strict Off
Option Explicit On 

Imports System.Text
Imports System.windows.Forms
Imports System.Globalization
Imports system.runtime.InteropServices
Imports Draderex.Utils

''' <summary>
''' Adding-machine entry box. Digits are typed normally, the keys + - * / apply to the running
''' total, and C clears everything. Results go out through OutputLineToTape and ClearTapeOutput.
''' </summary>
Friend Class TenKeyAdderTextBox
    Inherits TextBox

    ' Raised when a string needs to be output to the 10 key adder tape.
    Friend Event OutputLineToTape(ByVal strOutputLine As String)


#Region " Class-level Declarations "

    Dim mfrmTenKeyTape As TenKeyAdderForm

    Private mintDecimalDigits As Integer = 2
    Private mintDigitsToLeftOfDecimal As Integer = 5

    ''' <summary>
    ''' Single holds about seven significant digits, which is enough for the default 5 + 2 digit
    ''' entry. Larger totals are rounded.
    ''' </summary>
    Private msngCurrentValue As Single = 0
    Private msngRunningTotal As Single = 0

    Private mstrFormat As String

    ' Raised when the tape should be cleared.
    Friend Event ClearTapeOutput()

    ''' <summary>
    ''' Set after an operator so that the next digit starts a fresh entry and a repeated operator
    ''' reuses msngCurrentValue.
    ''' </summary>
    Private mblnLastKeyWasOperator As Boolean = False
    Private mfrmParentForm As TenKeyAdderForm

#End Region

    Public Property DecimalDigits() As Integer
        Get
            Return mintDecimalDigits
        End Get
        Set(ByVal Value As Integer)
            mintDecimalDigits = Value
            ' Rebuild the format string.
            BuildFormatString()
        End Set
    End Property

    Public Property DigitsToLeftOfDecimal() As Integer
        Get
            Return mintDigitsToLeftOfDecimal
        End Get
        Set(ByVal Value As Integer)
            mintDigitsToLeftOfDecimal = Value
            ' Rebuild the format string.
            BuildFormatString()
        End Set
    End Property

    Public ReadOnly Property RunningTotal() As Single
        Get
            Return msngRunningTotal
        End Get
    End Property

    Private Function IsOperatorKey(ByVal ch As Char) As Boolean

        'Decide if the char parameter is an arithmetic operator.

        If ch.Equals("+"c) Then
            Return True
        ElseIf ch.Equals("-"c) Then
            Return True
        ElseIf ch.Equals("*"c) Then
            Return True
        ElseIf ch.Equals("/"c) Then
            Return True
        End If

        Return False

    End Function

    Friend Sub ClearAll()

        'Clear the paper tape output, and zero out the 10 key adder's numbers.
        ClearTape()
        msngCurrentValue = 0
        msngRunningTotal = 0
        Me.Text = String.Empty

    End Sub

    'Clears the paper tape.
    Private Sub ClearTape()

        ' The clear event goes first, so the tape restarts with a single zero line such as "0.00
        ' C". The literal 0 widens to Single, so the Single overload formats it.
        Try

            ' Clear the tape output.
            RaiseEvent ClearTapeOutput()

            ' Also, clear the text box.
            Me.Text = String.Empty

            ' Send out something to the output line.
            RaiseEvent OutputLineToTape(FormatValue(0) & " C")

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderTextBox.ClearTape.", exp)
        End Try

    End Sub

    'Formats a string as currency.
    Private Function FormatValue(ByVal strValue As String) As String

        Dim nfiCulture As NumberFormatInfo
        ' en-US makes the decimal point always ".", which is the character ValidValue looks for.
        nfiCulture = New CultureInfo("en-US", False).NumberFormat

        Return String.Format(nfiCulture, mstrFormat)

    End Function

    'Formats a string as currency.
    Private Function FormatValue(ByVal sngValue As Single) As String

        Dim nfiCulture As NumberFormatInfo
        nfiCulture = New CultureInfo("en-US", False).NumberFormat

        Return sngValue.ToString(mstrFormat, nfiCulture)

    End Function

    Private Sub BuildFormatString()

        Dim i As Integer
        Dim strFormat As New StringBuilder

        Try

            With strFormat

                ' Ensure a proper number of digits to the left of the decimal.
                i = mintDigitsToLeftOfDecimal
                If i > 0 Then

                    ' With 5 digits left and 2 decimals the format is "####0.00". The final 0
                    ' keeps a leading zero, so 0.5 prints as "0.50". With zero digits left, no
                    ' integer part or point is added and only the decimal zeros remain.
                    Do While i > 1
                        .Append("#"c)
                        i = i - 1
                    Loop

                    ' Append the last 0.
                    .Append("0"c)

                    ' Append the decimal point.
                    .Append("."c)

                End If

                ' Add each of the digits to the right of the decimal.
                i = mintDecimalDigits
                Do While i > 0
                    .Append("0"c)
                    i = i - 1
                Loop

                'Return the string.
                mstrFormat = strFormat.ToString

            End With

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderTextBox.BuildFormatString.", exp)
        End Try

    End Sub

    'Called when the user enters a key not associated with a numeric key or the clear key.
    Private Sub OnOperatorKeyPress(ByVal ch As Char)

        Try

            ' Display the appropriate element in the tape.
            If (ch.Equals("+"c)) Then
                ' Each operator combines the running total with the current value. From a zero
                ' total, 5 then * still gives 0, while 5 + 3 * gives 15.
                msngRunningTotal += msngCurrentValue
            ElseIf ch.Equals("-"c) Then
                msngRunningTotal -= msngCurrentValue
            ElseIf ch.Equals("*"c) Then
                msngRunningTotal *= msngCurrentValue
            ElseIf ch.Equals("/"c) Then
                ' A zero current value gives Infinity or NaN rather than an exception.
                msngRunningTotal /= msngCurrentValue
            End If

            ' A tape line looks like "10.00 +".
            RaiseEvent OutputLineToTape(FormatValue(msngCurrentValue) & " " & ch)

            ' Display the new running total.
            Me.Text = FormatValue(msngRunningTotal)

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderTextBox.OnOperatorKeyPress.", exp)
        End Try

    End Sub

    ' Handles the control's OnCreateControl event.
    Protected Overloads Overrides Sub OnCreateControl()

        MyBase.OnCreateControl()
        ' Builds the format from the current digit counts once the control is created, even if
        ' neither property setter has run.
        BuildFormatString()

    End Sub

    '
    'Handles the textbox's OnKeyPress event.
    '
    Protected Overloads Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim chKey As Char

        ' Whether to format the numbers.
        Dim blnFormatMode As Boolean = False

        ' Whether to save the current number.
        Dim blnSaveMode As Boolean = False

        ' Whether the last thing entered was an operator.
        Dim blnLastEntryWasOperator As Boolean = False

        ' MyBase raises KeyPress first. The typed character is not yet in Text here, so Text still
        ' holds the entry from before this key.
        MyBase.OnKeyPress(e)

        Try

            ' Get the current key entry.
            chKey = e.KeyChar

            ' Decide if the char parameter is an arithmetic operator.
            If IsOperatorKey(chKey) Then
                ' Handled keeps the operator character out of the text.
                blnLastEntryWasOperator = True

                ' Handled = True will not let the  key get entered.
                e.Handled = True

            Else
                'Decide if the char is C or c for clear.
                Select Case Char.ToUpper(chKey)
                Case "C"c
                    ' C is not an operator, so the branch below also resets the operator flag.
                    ClearAll()
                    ' Handled = True will not let the C key get entered in the textbox.
                    e.Handled = True
                End Select
            End If

            ' Evaluate what mode we are in.
            If blnLastEntryWasOperator Then

                ' A repeated operator reuses the last value, so 5 + + leaves a total of 10.
                If mblnLastKeyWasOperator Then
                    ' Sequential operators reuse the current value.
                Else
                    ' Place the current value into the float value if it is valid, otherwise complain and return immediately.
                    If Me.ValidValue Then
                        msngCurrentValue = Convert.ToSingle(Me.Text, CultureInfo.InvariantCulture)
                    Else
                        ' Let the user know his entry was invalid.
                        Beep()

                        ' Select all of the text in the box so that the user may overwrite the invalid value.
                        Me.SelectAll()

                        ' Put focus to the box.
                        Me.Focus()

                        ' Exits before the operator is applied, so the total and tape are
                        ' unchanged.
                        Exit Sub
                    End If
                End If

                ' Now perform the appropriate operator action for the current number and the next.
                OnOperatorKeyPress(chKey)

                ' Indicate was an operator key.
                mblnLastKeyWasOperator = True

            Else
                ' If the last key was an operator but now we have switched back to numeric mode, blank the display.
                If mblnLastKeyWasOperator Then
                    mblnLastKeyWasOperator = False
                    ' The display is blanked before the key is inserted, so the digit starts a new
                    ' entry instead of being appended to the shown total.
                    Me.Text = String.Empty
                End If
            End If

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in TenKeyAdderTextBox.OnKeyPress.", exp)
        End Try

    End Sub

    Friend Function ValidValue() As Boolean

        ' Ensure that the string is not empty.
        If Me.Text = String.Empty Then
            Return False
        End If

        ' Ensure that the string is a valid decimal value.
        Try
            Convert.ToDecimal(Me.Text, CultureInfo.InvariantCulture)
            ' Any parseable text clears the operator flag, even if the bounds checks below then
            ' fail. ProcessEnterKey also calls this.
            mblnLastKeyWasOperator = False
        Catch ex As Exception ' If conversion error occurred then display error message 
            Return False
        End Try

        ' Ensure that the number is inside our bounds.
        Dim intPos As Integer

        ' intPos counts every character before the point, including a leading minus.
        intPos = Me.Text.IndexOf("."c)

        If intPos >= 0 Then

            ' Ensure that the number of digits immediately to the left of the decimal place is within bounds.
            If intPos > mintDigitsToLeftOfDecimal Then
                ' With 5 left digits, "12345.6" passes and "123456.7" fails.
                Return False
            End If

            ' Ensure that the number of digits here does not exceed that of the choice for this key.
            If intPos < Me.Text.Length - (mintDecimalDigits + 1) Then
                ' At most DecimalDigits characters may follow the point. With 2, "1.23" passes (4
                ' - 3 = 1, not less than 1) and "1.234" fails (5 - 3 = 2, greater than 1).
                Return False
            End If

        Else

            ' Ensure that the number of digits are within the bounds.
            If Me.Text.Length > mintDigitsToLeftOfDecimal Then
                ' Without a point, the whole text, including any sign, must fit in
                ' DigitsToLeftOfDecimal characters.
                Return False
            End If

        End If

        Return True

    End Function

End Class
