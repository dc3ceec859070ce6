' Numeric text box that checks typed text against a set number of integer and fractional digits,
' sign rules and zero, negative and positive permissions, then reformats the text when focus
' leaves. The private Validate(String, ...) overload does all the parsing and checking. It throws
' an Exception whose message describes the first problem it finds. The overridable Validate(),
' OnLeave and GetInitialAssistorText all call it and turn that exception into an error flag, an
' unchanged text or an empty string. Parsing and formatting use a fixed en-US culture, so '.' is
' always the decimal point and ',' the group separator, whatever the user's settings. In design
' mode the two digit-count setters also compare the inherited draderexMaxLength with the digit
' counts through ValidateLength.
Option Strict On
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports Draderex.Utils


Public Class DRADEREXNumeric
    Inherits AssistorTextBox

    ''' <summary>
    ''' Number of digits allowed after the decimal point; it also sets how many zeros OnLeave writes
    ''' after the point. It starts at 0, so any text with a digit after the point fails validation:
    ''' "1.5" has 3-1-1 = 1 fractional digit, which exceeds 0.
    ''' </summary>
    Private mintDecimalDigits As Integer
    ''' <summary>
    ''' Number of integer positions allowed; OnLeave also uses it to set the width of its format
    ''' pattern.
    ''' </summary>
    Private mintDigitsToLeftOfDecimal As Integer
    ''' <summary>
    ''' The three Allow flags are checked independently, so clearing all three rejects every
    ''' non-blank entry that passes the digit checks.
    ''' </summary>
    Private mblnAllowGreaterThanZero As Boolean = True
    Private mblnAllowLessThanZero As Boolean = True
    Private mblnAllowZero As Boolean = True
    Private mMinusSignLocation As MinusSignLocation = MinusSignLocation.Right
    ''' <summary>
    ''' Set by the first assignment to DecimalDigits or DigitsToLeftOfDecimal. That first value is
    ''' stored without the design-time range check or the ValidateLength prompt, and only later
    ''' assignments go through them.
    ''' </summary>
    Private mblnDecimalDigitsDesignTimeInitialized As Boolean = False
    Private mblnDigitsToLeftOfDecimalDesignTimeInitialized As Boolean = False

    ''' <summary>
    ''' Matches optional leading whitespace, one run of non-whitespace characters and the whitespace
    ''' after it, so callers keep only the first whitespace-delimited token: "12.5 kg" matches "12.5
    ''' ", which becomes "12.5" once trimmed.
    ''' </summary>
    Private Shared mRegEx As New Regex("^[\s\t]*([^\s\t])+[\s\t]*", RegexOptions.Compiled Or RegexOptions.Singleline)
    ''' <summary>
    ''' Lazily skips digits, '.', '+' and '-' and captures in group 1 the first character outside
    ''' that set, which the parse-error path quotes in its message; for "12a4" group 1 is "a".
    ''' </summary>
    Private Shared mRegExInvalidNumericChar As New Regex("^[\d\.\+\-]*?([^\d\.\+\-])", RegexOptions.Compiled Or RegexOptions.Singleline)
    ''' <summary>
    ''' Fixed en-US culture shared by all instances for both Convert.ToDecimal and Decimal.ToString.
    ''' </summary>
    Private Shared mciFormat As New CultureInfo("en-US")

    ''' <summary>
    ''' Chooses the side on which OnLeave writes the minus sign of a negative value; Right gives
    ''' "12.50-" and Left gives "-12.50".
    ''' </summary>
    Public Enum MinusSignLocation
        Right = 1
        Left = 2
    End Enum

    ''' <summary>
    ''' Hidden from the property grid; the getter and setter pass straight through to the base
    ''' TextAlign.
    ''' </summary>
    <System.ComponentModel.DefaultValue(HorizontalAlignment.Left)> _
       <System.ComponentModel.Browsable(False)> _
   Public Shadows Property TextAlign() As System.Windows.Forms.HorizontalAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
            MyBase.TextAlign = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(MinusSignLocation.Right)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property MinusSignLocationValue() As MinusSignLocation
        Get
            Return mMinusSignLocation
        End Get
        Set(ByVal Value As MinusSignLocation)
            mMinusSignLocation = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property AllowZero() As Boolean
        Get
            Return mblnAllowZero
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowZero = Value
        End Set
    End Property


    <System.ComponentModel.DefaultValue(True)> _
   <System.ComponentModel.Browsable(True)> _
   Public Property AllowGreaterThanZero() As Boolean
        Get
            Return mblnAllowGreaterThanZero
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowGreaterThanZero = Value
        End Set
    End Property


    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Browsable(True)> _
   Public Property AllowLessThanZero() As Boolean
        Get
            Return mblnAllowLessThanZero
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowLessThanZero = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("The number of decimal digits to the right of the decimal point.")> _
    Public Property DecimalDigits() As Integer
        Get
            Return mintDecimalDigits
        End Get
        Set(ByVal Value As Integer)

            If Not mblnDecimalDigitsDesignTimeInitialized Then
                mblnDecimalDigitsDesignTimeInitialized = True
                mintDecimalDigits = Value
            Else
                ' Outside design mode any value, negative ones included, is stored without a range
                ' check.
                If Me.DesignMode Then
                    If Value < 0 Then
                        Call XtraMessageBox.Show( _
                            "The number of decimal digits must be greater than or equal to zero.", _
                            "Invalid property value.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Return
                    End If
                End If

                mintDecimalDigits = Value
                ' ValidateLength runs after the new value is stored, so it compares the length
                ' against both current counts.
                If Me.DesignMode Then
                    ValidateLength()
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description("The number of digits to the left of the decimal point.  You must specify an extra digit for an optional sign (+/-).")> _
    Public Property DigitsToLeftOfDecimal() As Integer
        Get
            Return mintDigitsToLeftOfDecimal
        End Get
        Set(ByVal Value As Integer)

            If Not mblnDigitsToLeftOfDecimalDesignTimeInitialized Then
                mblnDigitsToLeftOfDecimalDesignTimeInitialized = True
                mintDigitsToLeftOfDecimal = Value
            Else
                If Me.DesignMode Then
                    If Value < 0 Then
                        Call XtraMessageBox.Show( _
                            "The number of digits to the left of the decimal must be greater than or equal to zero.", _
                            "Invalid property value.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Return
                    End If
                End If

                mintDigitsToLeftOfDecimal = Value
                If Me.DesignMode Then
                    ValidateLength()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Expected draderexMaxLength is integer digits + decimal digits + 2 (point and sign): 5 and 2
    ''' give 9. With no decimals it is integer digits + 1 (sign): 5 gives 6. With neither it is 0.
    ''' </summary>
    Private Sub ValidateLength()
        Dim intMessageBoxResults As Integer
        Dim blnMessageBox As Boolean = False

        Try
            If mintDecimalDigits > 0 Then
                If draderexMaxLength <> (mintDecimalDigits + mintDigitsToLeftOfDecimal + 2) Then
                    blnMessageBox = True
                End If
            Else
                If mintDigitsToLeftOfDecimal > 0 Then
                    If draderexMaxLength <> (mintDigitsToLeftOfDecimal + 1) Then
                        blnMessageBox = True
                    End If
                Else
                    If draderexMaxLength <> 0 Then
                        blnMessageBox = True
                    End If
                End If
            End If

            If blnMessageBox Then
                intMessageBoxResults = CInt( _
                    XtraMessageBox.Show( _
                        "The draderexLength property is set incorrectly.  Would you like to set the draderexLength property to the correct length?", _
                        "draderexLength Property", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
                ' XtraMessageBox.Show returns a DialogResult, and converted to Integer its Yes
                ' value equals vbYes, so only a Yes answer changes the lengths. The check reads
                ' draderexMaxLength, while the correction sets draderexLength and then copies it
                ' into draderexMaxLength, so after a Yes both hold the expected value.
                If intMessageBoxResults = vbYes Then
                    If mintDecimalDigits > 0 Then
                        draderexLength = mintDecimalDigits + mintDigitsToLeftOfDecimal + 2
                    Else
                        If mintDigitsToLeftOfDecimal > 0 Then
                            draderexLength = mintDigitsToLeftOfDecimal + 1
                        Else
                            draderexLength = 0
                        End If
                    End If

                    draderexMaxLength = draderexLength
                End If
            End If
        Catch ex As Exception
            ' Errors are shown rather than rethrown, so a failure here does not undo the value the
            ' setter has already stored.
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in DRADEREXNumeric.ValidateLength.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the base class a new TenKeyAdderForm each time it asks for its assistor form.
    ''' </summary>
    Protected Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm

        Return New TenKeyAdderForm()
    End Function


    ''' <summary>
    ''' Parses strDecimal and returns its Decimal value, or throws an Exception whose Message is
    ''' meant for display. An intDecimalPosition of -1 means the position of '.' in the cleaned text
    ''' is used. Passing False for blnRegExCheckRequired skips cutting the text down to its first
    ''' token. Blank text throws only for a required field; otherwise the function returns the
    ''' default 0 without running the Allow checks.
    ''' </summary>
    Private Overloads Function Validate(ByVal strDecimal As String, Optional ByVal intDecimalPosition As Integer = -1, Optional ByVal blnRegExCheckRequired As Boolean = True) As Decimal
        Dim decValue As Decimal
        Dim intLength As Integer
        Dim intMinusSignPosition As Integer
        Dim intSearchStringLength As Integer
        Dim intFirst As Integer
        Dim intLast As Integer
        Dim m As Match

        strDecimal = strDecimal.Trim

        If strDecimal.Equals(String.Empty) Then
            If draderexFieldType = Main.draderexFieldTypes.ftRequired Then
                Throw New Exception("Blank is not allowed.")
            Else

            End If
        Else
            ' A leading '$', a trailing '%' and every ',' are removed before parsing. "$1,234.50"
            ' becomes "1234.50", and "15%" is read as 15, not 0.15.
            If strDecimal(0).Equals("$"c) Then
                strDecimal = strDecimal.Substring(1)
            End If

            If strDecimal(strDecimal.Length - 1).Equals("%"c) Then
                strDecimal = strDecimal.Substring(0, strDecimal.Length - 1)
            End If

            strDecimal = strDecimal.Replace(",", String.Empty)

            ' Text after the first whitespace gap is dropped here, so "12 34" is parsed as 12, and
            ' only the kept token counts in the digit checks below.
            If blnRegExCheckRequired Then
                m = mRegEx.Match(strDecimal)
                If m.Success Then
                    strDecimal = m.Value.Trim
                End If
            End If

            Try
                ' With en-US, Convert.ToDecimal accepts a sign at either end, so "12.50-" parses
                ' as -12.50. The catch runs only when the parse fails.
                decValue = Convert.ToDecimal(strDecimal, mciFormat)
            Catch ex As Exception
                ' These checks run in order, and the first one that fails supplies the message: a
                ' foreign character, then a misplaced or repeated '+', then the same for '-', then
                ' a second '.'. If none applies, the parser's own message is passed on.
                m = mRegExInvalidNumericChar.Match(strDecimal)
                If m.Success Then
                    Throw New Exception("Contains non-numeric character (" & m.Groups(1).Value & ").")
                End If

                intLength = strDecimal.Length
                intFirst = strDecimal.IndexOf("+"c)
                intLast = strDecimal.LastIndexOf("+"c)
                ' A sign is accepted only as the first or last character, as in "+5" or "5+".
                ' "5+5" gets the placement message and "+5+" the multiple-signs message.
                If intFirst = 0 Then
                    If intLast > 0 Then
                        Throw New Exception("Contains multiple numeric signs (+).")
                    End If
                ElseIf intFirst = intLength - 1 Then
                Else
                    If intFirst <> -1 Then
                        Throw New Exception("Plus sign (+) character must only appear at the beginning or end of a numeric.")
                    End If
                End If
                intFirst = strDecimal.IndexOf("-"c)
                intLast = strDecimal.LastIndexOf("-"c)
                If intFirst = 0 Then
                    If intLast > 0 Then
                        Throw New Exception("Contains multiple numeric signs (-).")
                    End If
                ElseIf intFirst = intLength - 1 Then
                Else
                    If intFirst <> -1 Then
                        Throw New Exception("Minus sign (-) character must only appear at the beginning or end of a numeric.")
                    End If
                End If
                intFirst = strDecimal.IndexOf("."c)
                intLast = strDecimal.LastIndexOf("."c)
                If intFirst >= 0 Then
                    If intLast > intFirst Then
                        Throw New Exception("More than one decimal point (.) is not allowed.")
                    End If
                End If

                Throw New Exception(ex.Message)
            End Try

            If intDecimalPosition = -1 Then
                intDecimalPosition = strDecimal.IndexOf("."c)
            End If
            intLength = strDecimal.Length
            intMinusSignPosition = strDecimal.IndexOf("-"c)

            ' With a point present, the integer count is the point's position, less 1 when a minus
            ' sign leads. The fractional count is the number of characters after the point, less 1
            ' when a minus sign trails. With limits of 3 and 2, "-123.45" has its point at 4, so
            ' 3+1-4 = 0 passes and 7-1-4 = 2 fractional digits pass; "1234.5" reports 4 integer
            ' digits.
            If intDecimalPosition >= 0 Then
                'Has Decimal Point in Work Area

                If intMinusSignPosition = 0 Then
                    'Has Minus Sign at Beginning

                    If (mintDigitsToLeftOfDecimal + 1 - intDecimalPosition) < 0 Then
                        Throw New Exception(CStr(intDecimalPosition - 1) & " integer digits exceed limit (" & String.Format("{00}", mintDigitsToLeftOfDecimal) & ").")
                    End If
                    If (intLength - 1 - intDecimalPosition) > mintDecimalDigits Then
                        Throw New Exception(CStr(intLength - 1 - intDecimalPosition) & " fractional digits exceed limit (" & String.Format("{00}", mintDecimalDigits) & ").")
                    End If
                ElseIf intMinusSignPosition = (intLength - 1) Then
                    'Has Minus Sign at End

                    If (mintDigitsToLeftOfDecimal - intDecimalPosition) < 0 Then
                        Throw New Exception(CStr(intDecimalPosition) & " integer digits exceed limit (" & String.Format("{00}", mintDigitsToLeftOfDecimal) & ").")
                    End If
                    If (intLength - 2 - intDecimalPosition) > mintDecimalDigits Then
                        Throw New Exception(CStr(intLength - 2 - intDecimalPosition) & " fractional digits exceed limit (" & String.Format("{00}", mintDecimalDigits) & ").")
                    End If
                Else
                    'Has Plus Sign or No Sign

                    If (mintDigitsToLeftOfDecimal - intDecimalPosition) < 0 Then
                        ' Here the point's position is taken as the integer count, so a leading
                        ' '+' counts as one position: "+123.45" with a limit of 3 reports 4
                        ' integer digits.
                        Throw New Exception(CStr(intDecimalPosition) & " integer digits exceed limit (" & String.Format("{00}", mintDigitsToLeftOfDecimal) & ").")
                    End If
                    If (intLength - 1 - intDecimalPosition) > mintDecimalDigits Then
                        Throw New Exception(CStr(intLength - 1 - intDecimalPosition) & " fractional digits exceed limit (" & String.Format("{00}", mintDecimalDigits) & ").")
                    End If
                End If
            Else
                'Does Not Have Decimal Point in Work Area

                If intMinusSignPosition >= 0 Or strDecimal.IndexOf("+"c) >= 0 Then
                    ' Without a point, the whole length counts as integer digits, less one
                    ' position when a sign is present. "-12345" with a limit of 5 gives 5+1-6 = 0
                    ' and passes.
                    intSearchStringLength = 1 'Has + or -
                Else
                    intSearchStringLength = 0 'Does not have + or -
                End If

                If (mintDigitsToLeftOfDecimal + intSearchStringLength - intLength) < 0 Then
                    Throw New Exception(CStr(intLength - intSearchStringLength) & " integer digits exceed limit (" & String.Format("{00}", mintDigitsToLeftOfDecimal) & ").")
                End If
            End If

            ' The Allow checks run on the parsed value after the digit limits, so text that breaks
            ' both reports only the digit message.
            If Not mblnAllowZero Then
                If decValue = 0 Then
                    Throw New Exception("Zero is not allowed.")
                End If
            End If

            If Not mblnAllowLessThanZero Then
                If decValue < 0 Then
                    Throw New Exception("A negative number is not allowed.")
                End If
            End If

            If Not mblnAllowGreaterThanZero Then
                If decValue > 0 Then
                    Throw New Exception("A positive number is not allowed.")
                End If
            End If

            ' Assigning to the function name sets the return value, which is reached only after
            ' every check has passed.
            Validate = decValue
        End If
    End Function

    ''' <summary>
    ''' Never throws; the outcome is recorded in garreFenString and draderexHasError.
    ''' </summary>
    Protected Overrides Function Validate() As Boolean
        ' Validates the current Text using the default decimal position and token cutting.
        Try
            Validate(Me.Text)

            garreFenString = String.Empty
            draderexHasError = False

            Return True
        Catch ex As Exception
            garreFenString = ex.Message
            draderexHasError = True

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when Validate passes. On failure no Return runs, so the function yields the
    ''' Boolean default False, and the message is left in garreFenString.
    ''' </summary>
    Public Function ValidateText() As Boolean
        If Not Validate() Then
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        ' The base OnLeave runs before the value is checked or reformatted.
        MyBase.OnLeave(e)
        Dim decValue As Decimal
        Dim blnIsNegative As Boolean
        Dim i As Integer
        Dim strFormat As String
        Dim strValue As String

        Try
            ' A required field is always validated, so blank text records "Blank is not allowed.".
            ' A blank optional field is left as it is, and its error state is not touched.
            If draderexFieldType = Main.draderexFieldTypes.ftRequired Then
                decValue = Validate(Me.Text)
            Else
                If Me.Text.Trim.Length > 0 Then
                    decValue = Validate(Me.Text)
                Else
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' On failure the text is not reformatted and stays as typed.
            garreFenString = ex.Message
            draderexHasError = True
            Exit Sub
        End Try

        Try
            ' The sign is removed before formatting so that it can be written on whichever side
            ' MinusSignLocationValue names.
            If decValue < 0 Then
                decValue = -decValue
                blnIsNegative = True
            Else
                blnIsNegative = False
            End If

            strFormat = String.Empty
            ' Builds '#' placeholders ending in one '0': 5 integer digits and 2 decimals give
            ' "####0.00". The '0' forces a digit before the point, so 0.5 becomes "0.50". Custom
            ' Decimal formats never drop integer digits, so the number of '#' does not cut off
            ' large values.
            For i = 0 To mintDigitsToLeftOfDecimal - 1
                If i = mintDigitsToLeftOfDecimal - 1 Then
                    strFormat &= "0"
                Else
                    strFormat &= "#"
                End If
            Next

            If mintDecimalDigits > 0 Then
                strFormat &= "."

                For i = 0 To mintDecimalDigits - 1
                    strFormat &= "0"
                Next
            End If

            ' The en-US culture keeps '.' as the written point.
            strValue = decValue.ToString(strFormat, mciFormat)

            If blnIsNegative Then
                If mMinusSignLocation = MinusSignLocation.Left Then
                    Me.Text = "-" & strValue
                Else
                    Me.Text = strValue & "-"
                End If
            Else
                Me.Text = strValue
            End If

            ' Right-justifies the result to mLength by padding spaces on the left: "12.50-" with
            ' an mLength of 9 becomes "   12.50-".
            Me.Text = Me.Text.Trim.PadLeft(mLength)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in DRADEREXNumeric.OnLeave.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When Text contains '.', appends '0's until there are mintDecimalDigits characters after the
    ''' point, measured on the trimmed length. "12.5" with 3 decimals needs 3-(4-2-1) = 2 zeros and
    ''' becomes "12.500". Text without a point, or with enough fractional characters, is left alone.
    ''' </summary>
    Private Sub PadRightWithZeros()
        Dim intLeft As Integer
        Dim intDecimalPosition As Integer
        Dim intDecimalPadLength As Integer

        Try
            intDecimalPosition = Me.Text.IndexOf("."c)

            If intDecimalPosition = -1 Then
                Exit Sub
            End If

            intLeft = Me.Text.Trim.Length
            intDecimalPadLength = mintDecimalDigits - (intLeft - intDecimalPosition - 1)
            If intDecimalPadLength > 0 Then
                Me.Text = Me.Text.PadRight(Me.Text.Length + intDecimalPadLength, "0"c)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in DRADEREXNumeric.PadRightWithZeros.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first token of Text, trimmed, when that token validates, and an empty string
    ''' otherwise. Token cutting is switched off in the Validate call because mRegEx has already cut
    ''' the token, and the parsed value itself is not used.
    ''' </summary>
    Public Function GetInitialAssistorText() As String
        Try
            Dim mc As MatchCollection
            Dim strDecimal As String
            Dim decValue As Decimal

            mc = mRegEx.Matches(Me.Text)
            If mc.Count > 0 Then
                strDecimal = mc(0).Value
                Try
                    decValue = Validate(strDecimal, , False)
                    Return mc(0).Value.Trim
                Catch ex As Exception
                    Return String.Empty
                End Try
            End If

            Return String.Empty
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in DRADEREXNumeric.GetInitialAssistorText.", ex)
        End Try

        Return String.Empty
    End Function
End Class
