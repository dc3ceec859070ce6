' Date entry box that takes six digits or a one-letter shortcut, and reports problems by setting
' garreFenString and draderexHasError. The proposed text for each keystroke goes through
' ValidatePreviewText. That method handles spaces, trims the text in insert mode, expands
' shortcuts into six-digit month-day-year strings or *TODAY, and checks a complete entry with
' IsDate. Validate and ValidateText check the whole text again. BuildToolTip composes the shortcut
' help that OnEnter, ReadOnlyChanged and the ToolTip and AllowToday setters attach to the shared
' tooltip. OnKeyDown, ValidatePreviewText and CanAutoExit share two flags that let spaces typed in
' an empty field move focus on.
Imports Draderex.Utils
<System.Drawing.ToolboxBitmap(GetType(draderexDateBox), "DateBox.bmp")> _
Public Class draderexDateBox

    Public Sub New()
        MyBase.New()

        ''This call is required by the Windows Form Designer.
        InitializeComponent()

        '
        ' Add any initialization after the InitializeComponent() call
        '

        Dim udtException As Exception

        ' In the designer, the default all-round margin of 3 becomes 1; any other margin is kept.
        If Me.DesignMode Then
            ' Designer-specific initialization code
            If Margin.All = 3 Then Margin = New Padding(1)
        End If
        Try
            Me.Text = ""
            ' The backing fields are set directly, so BuildToolTip does not run here and the
            ' shortcut help text stays unset until AllowToday or ToolTip is assigned.
            mAllowToday = True
            mMoveCursorToStart = False
        Catch udtException
            GarreFenDlg.ShowError("An exception occurred in draderexDateBox.New.", udtException)
        End Try

    End Sub

#Region " Property Accessors "

    ''' <summary>
    ''' Every shortcut expansion in ValidatePreviewText sets this to True, and no code in this class
    ''' sets it back. Like the other properties here, it is hidden from the property grid and from
    ''' designer serialization.
    ''' </summary>
    Private mMoveCursorToStart As Boolean
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
        Public Property MoveCursorTostart() As Boolean
        Get
            Return Me.mMoveCursorToStart
        End Get
        Set(ByVal value As Boolean)
            mMoveCursorToStart = value
        End Set
    End Property

#End Region

#Region " Read/Write Property Accessors "
    ''' <summary>
    ''' Controls both the "*" shortcut in ValidatePreviewText and the *TODAY pass in Validate. The
    ''' setter rebuilds the help text so that the "* = *TODAY" line appears or disappears to match.
    ''' </summary>
    Private mAllowToday As Boolean
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
    Public Property AllowToday() As Boolean
        Get
            Return mAllowToday
        End Get
        Set(ByVal Value As Boolean)
            mAllowToday = Value
            BuildToolTip()
        End Set
    End Property

    ''' <summary>
    ''' The tooltip is supplied from outside through the ToolTip property; this class never creates
    ''' one.
    ''' </summary>
    Private mToolTip As ToolTip
    ''' <summary>
    ''' Built by BuildToolTip and reused by OnEnter, which prefixes a format line, and by
    ''' ReadOnlyChanged, which restores it alone.
    ''' </summary>
    Private mToolTipDateShortCuts As String
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
    Public Property ToolTip() As ToolTip
        Get
            Return mToolTip
        End Get
        Set(ByVal Value As ToolTip)
            mToolTip = Value
            ' Rebuilding here attaches the current help text to the newly assigned tooltip.
            BuildToolTip()
        End Set
    End Property

    ''' <summary>
    ''' Lists the shortcuts in the order ValidatePreviewText tests them, except that "*" is shown
    ''' second but tested last. The text is attached only when a tooltip exists, and any exception
    ''' from SetToolTip is ignored.
    ''' </summary>
    Private Sub BuildToolTip()
        Dim udtException As Exception

        mToolTipDateShortCuts = "Date Shortcuts:" & _
                                    vbCrLf & "T = Today's Date" & vbCrLf
        ' Matches the AllowToday check on the "*" shortcut, so the help never offers a shortcut
        ' that is turned off.
        If AllowToday Then mToolTipDateShortCuts &= "* = *TODAY" & vbCrLf
        mToolTipDateShortCuts &= "Y = Beginning of Year" & vbCrLf & _
                                     "R = End of Year" & vbCrLf & _
                                     "M = First Day of Month" & vbCrLf & _
                                     "H = Last Day of Month" & vbCrLf & _
                                     "P = Last Day of Prior Month" & vbCrLf & _
                                     "D = Yesterday"

        If Not mToolTip Is Nothing Then
            Try
                mToolTip.SetToolTip(Me, mToolTipDateShortCuts)
            Catch udtException
            End Try
        End If
    End Sub

#End Region

#Region " General Functions and Subs "
#Region " Public Functions and Subs "
    ''' <summary>
    ''' The Boolean returned by Validate is not used. Any normal return clears the error state and
    ''' gives True, and False comes only from an exception that leaves Validate.
    ''' </summary>
    Public Function ValidateText() As Boolean
        Try
            Validate()
            Me.garreFenString = String.Empty
            Me.draderexHasError = False
            Return True
        Catch udtException As Exception
            Me.garreFenString = udtException.Message
            Me.draderexHasError = True
            Return False
        End Try
    End Function
#End Region

#Region " Protected Functions and Subs "
    ''' <summary>
    ''' TODAY_LENGTH equals the length of a complete MMDDYY entry and is used to decide when an
    ''' entry is complete.
    ''' </summary>
    Private Const TODAY_STRING As String = "*TODAY"
    Private Const TODAY_LENGTH As Integer = 6

    ''' <summary>
    ''' Accepts text starting with *TODAY when AllowToday is set, accepts blank text, and otherwise
    ''' requires six numeric characters that IsDate accepts once slashes are added. If an exception
    ''' is caught, the error is shown and the function ends without a Return, so it yields False.
    ''' </summary>
    Protected Overrides Function Validate() As Boolean
        Dim intTextLength As Integer
        Dim strDateString As String
        Dim strDate As String
        Dim udtException As Exception

        Try
            If mAllowToday Then
                strDate = Me.Text.Trim
                ' An index of 0 only requires the trimmed text to begin with *TODAY, so "*TODAYX"
                ' is accepted as well.
                If strDate.IndexOf(TODAY_STRING) = 0 Then Return True
            End If

            intTextLength = Me.Text.Trim.Length
            ' A blank field passes here.
            If intTextLength = 0 Then Return True

            If intTextLength = 0 And Me.draderexFieldType = draderexFieldTypes.ftRequired Then
                Me.garreFenString = "The required date field is empty."
                Me.draderexHasError = True
                Return False
            End If

            If Not (intTextLength = 6 AndAlso _
                IsNumeric(Me.Text)) Then
                garreFenString = "Date should be 6 digits long entered without slashes or dashes."
                draderexHasError = True
                Return False
            End If
            strDateString = Me.Text
            ' IsDate parses by the current culture, so for Australian English the first two pairs
            ' are swapped to read day first. For example, "123124" becomes "31/12/24" there and
            ' "12/31/24" under any other culture name.
            Select Case System.Globalization.CultureInfo.CurrentCulture.DisplayName
                Case "English (Australia)"
                    strDate = strDateString.Substring(2, 2) & "/" & strDateString.Substring(0, 2) & "/"
                Case Else
                    strDate = strDateString.Substring(0, 2) & "/" & strDateString.Substring(2, 2) & "/"
            End Select

            If intTextLength = 6 Then
                ' For a six-character entry the last two digits are the year, completing a string
                ' such as "12/31/24".
                strDate &= strDateString.Substring(4, 2)
            Else
                If intTextLength = 8 Then
                    strDate &= strDateString.Substring(4, 4)
                End If
            End If
            strDateString = Nothing

            ' A date that does not exist, such as "02/30/24", fails here.
            If Not IsDate(strDate) Then
                Me.garreFenString = "Not a valid date."
                Me.draderexHasError = True
                Return False
            End If
            Return True
        Catch udtException
            GarreFenDlg.ShowError("An error occurred in draderexDateBox:Validate", udtException)
        End Try
    End Function

    Protected Overloads Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm
        ' Returns a new Calendar as this box's assistor form on every call.
        Return New Calendar
    End Function

    ''' <summary>
    ''' Set by a leading space typed into an empty field, or by CanAutoExit on blank text.
    ''' CanAutoExit clears it when it allows the exit.
    ''' </summary>
    Private mAutoTabOnNextSpace As Boolean
    Private mFieldWasEmpty As Boolean
    ''' <summary>
    ''' KeyDown comes before the typed character reaches the text, so mFieldWasEmpty describes the
    ''' field as it was before this keystroke.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        If Me.Text.Length = 0 Then
            mFieldWasEmpty = True
        Else
            mFieldWasEmpty = False
        End If

    End Sub

    ''' <summary>
    ''' Receives the proposed text and caret index by reference and may replace the text. True
    ''' accepts the text. It assumes intSelectionStart indexes a character of the preview text;
    ''' otherwise Chars throws, the catch shows the error and the function yields False.
    ''' </summary>
    Protected Overloads Overrides Function ValidatePreviewText( _
            ByRef strPreviewText As String, _
            ByRef intSelectionStart As Integer) As Boolean

        Dim strText As String
        Dim intTextLength As Integer
        Dim chrStartSelection As Char
        Dim tsOneDay As TimeSpan
        Dim udtException As Exception
        Dim datPrior As Date

        Try

            ' The text is upper-cased once, so lower-case shortcut letters such as "t" match too.
            strText = strPreviewText.ToUpper
            intTextLength = strText.Length
            chrStartSelection = strText.Chars(intSelectionStart)

            If chrStartSelection = " "c Then
                ' A space at the start clears the field. If the field was already empty before
                ' this key, auto-tab is armed so that CanAutoExit lets focus leave.
                If intSelectionStart = 0 Then
                    Me.Text = ""
                    strPreviewText = ""
                    If mFieldWasEmpty Then
                        mAutoTabOnNextSpace = True
                    End If
                    Return True
                Else
                    ' A space anywhere else cuts the text at the caret and beeps. For example,
                    ' "1231 " with the caret at 4 becomes "1231".
                    strText = strText.Remove(intSelectionStart, strText.Length - intSelectionStart).Trim
                    Me.Text = strText
                    strPreviewText = strText
                    Me.SelectionStart = intSelectionStart
                    Beep()
                    Return True
                End If
            End If

            ' In insert mode everything after the character just typed is dropped. For example,
            ' typing "9" at index 2 of "123456" gives the preview "1293456", which is cut to
            ' "129". Only strText and Me.Text are shortened; strPreviewText is not, so the checks
            ' below that read strPreviewText still see the full text.
            If draderexTextBox.mTextBoxOptions.blnInsertMode Then
                If intSelectionStart = 0 Then
                    If strText.Length > intSelectionStart Then
                        strText = strText.Remove(intSelectionStart + 1, strText.Length - intSelectionStart - 1).Trim
                        Me.Text = strText
                        Me.SelectionStart = intSelectionStart + 1
                    End If
                Else
                    If strText.Length > intSelectionStart Then
                        strText = strText.Remove(intSelectionStart + 1, strText.Length - intSelectionStart - 1).Trim
                        Me.Text = strText
                        Me.SelectionStart = intSelectionStart + 1
                    End If
                End If
            End If
            ' A shortcut letter anywhere in the text wins, tested in the order T, Y, R, M, H,
            ' P, D, *. Every expansion is MMDDYY whatever draderexDataType says.
            If strText.Length > 0 Then

                If strText.ToUpper.IndexOf("T") > -1 Then
                    ' The T shortcut formats whatever cUtils.GetDateTime returns, as month, day
                    ' and two-digit year.
                    strPreviewText = Format(cUtils.GetDateTime, "MMddyy")
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("Y") > -1 Then
                    ' If the current year is 2024, the result is "010124".
                    strPreviewText = "0101" & cUtils.GetDateTime.Year.ToString.Substring(2, 2)
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("R") > -1 Then
                    strPreviewText = "1231" & cUtils.GetDateTime.Year.ToString.Substring(2, 2)
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("M") > -1 Then
                    ' Format with "0#" pads the month to two digits, so March 2024 gives "030124".
                    strPreviewText = Format(cUtils.GetDateTime.Month, "0#") & "01" & cUtils.GetDateTime.Year.ToString.Substring(2, 2)
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("H") > -1 Then
                    ' DaysInMonth is at least 28, so it always adds two digits without padding.
                    ' February 2024 gives "022924".
                    strPreviewText = Format(cUtils.GetDateTime.Month, "0#") & DateTime.DaysInMonth(cUtils.GetDateTime.Year, cUtils.GetDateTime.Month) & cUtils.GetDateTime.Year.ToString.Substring(2, 2)
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("P") > -1 Then
                    datPrior = DateAdd(DateInterval.Month, -1, cUtils.GetDateTime)
                    ' DateAdd clamps the day and rolls back the year when needed. From 31 March
                    ' 2024 the result is February 2024, giving "022924"; from January 2025 it is
                    ' December 2024, giving "123124".
                    strPreviewText = Format(datPrior.Month, "0#") & DateTime.DaysInMonth(datPrior.Year, datPrior.Month) & datPrior.Year.ToString.Substring(2, 2)
                    mMoveCursorToStart = True
                    Return True
                ElseIf strText.ToUpper.IndexOf("D") > -1 Then
                    tsOneDay = New TimeSpan(1, 0, 0, 0)
                    ' Subtracting a whole day crosses month and year boundaries, so 1 January 2025
                    ' gives "123124".
                    strPreviewText = Format(cUtils.GetDateTime.Subtract(tsOneDay), "MMddyy")
                    mMoveCursorToStart = True
                    Return True
                ElseIf AllowToday AndAlso strText.ToUpper.IndexOf("*") > -1 Then
                    ' The preview becomes *TODAY, the form that Validate accepts when AllowToday
                    ' is set.
                    strPreviewText = TODAY_STRING
                    mMoveCursorToStart = True
                    Return True
                End If
            End If
            ' With no shortcut matched, the character at the caret must be a digit. Only the
            ' error string is set here, not draderexHasError.
            If Not IsNumeric(strPreviewText.Substring(intSelectionStart, 1)) Then
                Me.garreFenString = "Only Dates are allowed."
                Return False
            End If
            ' TODAY_LENGTH is compared with the length of strText, which may already be truncated.
            ' In the condition below, And binds tighter than Or, so it reads as insert mode Or
            ' (caret at the original length And overwrite mode).
            If strText.Length = TODAY_LENGTH Then
                If draderexTextBox.mTextBoxOptions.blnInsertMode Or intSelectionStart = intTextLength And Not draderexTextBox.mTextBoxOptions.blnInsertMode Then

                    If IsNumeric(strPreviewText) Then
                        ' The six characters are joined with dashes, so "123124" becomes
                        ' "12-31-24", and IsDate checks the result under the current culture.
                        Dim strDateString As String = strPreviewText.Substring(0, 2) & "-" & strPreviewText.Substring(2, 2) & "-" & strPreviewText.Substring(4, 2)
                        If IsDate(strDateString) Then
                            Me.garreFenString = ""
                            Return True

                        End If
                        ' Setting the message to Nothing marks a failed complete entry for the
                        ' check below.
                        Me.garreFenString = Nothing
                    Else
                        Me.garreFenString = Nothing
                    End If
                    Me.garreFenString = Nothing
                End If
                ' If the condition above was false, garreFenString keeps whatever an earlier call
                ' left, so this branch runs only when it is already Nothing.
                If Me.garreFenString Is Nothing Then
                    ' dtChar and dtMDY give the same message. For any other data type the text is
                    ' not set, but the function still returns False.
                    Select Case Me.draderexDataType
                        Case draderexDataTypes.dtChar
                            Me.garreFenString = "Valid date format is MMDDYY"
                            Me.draderexHasError = True
                        Case draderexDataTypes.dtDMY
                            Me.garreFenString = "Valid date format is DDMMYY"
                            Me.draderexHasError = True
                        Case draderexDataTypes.dtMDY
                            Me.garreFenString = "Valid date format is MMDDYY"
                            Me.draderexHasError = True
                        Case draderexDataTypes.dtYMD
                            Me.garreFenString = "Valid date format is YYMMDD"
                            Me.draderexHasError = True
                    End Select

                    Return False
                End If
            End If
            ' An entry still shorter than six characters is accepted and the message is cleared.
            Me.garreFenString = ""
            Return True
        Catch udtException
            ' The catch reports the preview text and caret position; the function then ends
            ' without a Return, so it yields False.
            If Not strPreviewText Is Nothing Then
                GarreFenDlg.ShowError("An error occurred in draderexDateBox:ValidatePreviewText. strPreviewText: " & strPreviewText & ", inSelectionStart: " & intSelectionStart, udtException)
            Else
                GarreFenDlg.ShowError("An error occurred in draderexDateBox:ValidatePreviewText. strPreviewText: NOTHING, inSelectionStart: " & intSelectionStart, udtException)
            End If

        End Try
    End Function

    ''' <summary>
    ''' The base class decides first. Otherwise focus may leave once the pending selection reaches
    ''' draderexMaxLength, for example 6 of 6. A blank field alternates: a call with the flag unset
    ''' arms it and returns False, and the next call clears it and returns True.
    ''' </summary>
    Protected Overrides Function CanAutoExit() As Boolean
        Dim udtException As Exception
        Try
            If Not MyBase.CanAutoExit() Then
                If mintPendingStartSelection = Me.draderexMaxLength Then
                    Return True
                End If
                If Me.Text.Length = 0 Then
                    If mAutoTabOnNextSpace Then
                        mAutoTabOnNextSpace = False
                        Return True
                    Else
                        mAutoTabOnNextSpace = True
                        Return False
                    End If
                End If
                Return False
            Else
                Return True
            End If
        Catch udtException
            GarreFenDlg.ShowError("An error occurred in draderexDateBox:CanAutoExit", udtException)
        End Try
    End Function
    ''' <summary>
    ''' Within this class the mask is only assigned, in OnEnter.
    ''' </summary>
    Private mDateMask As String
    ''' <summary>
    ''' The mask and the format line follow the data type and a maximum length of 6 or 8. Any other
    ''' type or length leaves both as they were. Hide is called right after SetToolTip, so entering
    ''' the box does not pop up the tip.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        Dim udtException As Exception
        Try
            Select Case Me.draderexDataType
                Case draderexDataTypes.dtDMY
                    If Me.draderexMaxLength = 6 Then
                        mDateMask = "ddMMyy"
                        mToolTip.SetToolTip(Me, "Date Format is DDMMYY." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    ElseIf Me.draderexMaxLength = 8 Then
                        mDateMask = "ddMMyyyy"
                        mToolTip.SetToolTip(Me, "Date Format is DDMMYYYY." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    End If
                Case draderexDataTypes.dtMDY
                    If Me.draderexMaxLength = 6 Then
                        mDateMask = "MMddyy"
                        mToolTip.SetToolTip(Me, "Date Format is MMDDYY." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    ElseIf Me.draderexMaxLength = 8 Then
                        mDateMask = "MMddyyyy"
                        mToolTip.SetToolTip(Me, "Date Format is MMDDYYYY." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    End If
                Case draderexDataTypes.dtYMD
                    If Me.draderexMaxLength = 6 Then
                        mDateMask = "yyMMdd"
                        mToolTip.SetToolTip(Me, "Date Format is YYMMDD." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    ElseIf Me.draderexMaxLength = 8 Then
                        mDateMask = "yyyyMMdd"
                        mToolTip.SetToolTip(Me, "Date Format is YYYYMMDD." & vbCrLf & Me.mToolTipDateShortCuts)
                        mToolTip.Hide(Me)
                    End If
            End Select
        Catch udtException
            GarreFenDlg.ShowError("An error occurred in draderexDateBox:OnEnter", udtException)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every "-" and "/" and keeps all other characters, so "12/31/2024" becomes
    ''' "12312024". A Nothing argument, and also an empty string because the loop never runs,
    ''' returns Nothing rather than an empty string.
    ''' </summary>
    Public Function StripDateSeparator(ByVal strDate As String) As String

        Dim udtException As Exception
        Try
            Dim intLcv As Integer
            Dim strStripped As String = Nothing

            If strDate Is Nothing Then Return Nothing
            For intLcv = 0 To strDate.Length - 1
                If strDate.Substring(intLcv, 1) <> "-" And _
                     strDate.Substring(intLcv, 1) <> "/" Then
                    strStripped &= strDate.Substring(intLcv, 1)
                End If
            Next
            Return strStripped
        Catch udtException
            GarreFenDlg.ShowError("An error occurred in draderexDateBox:StripDateSeparator", udtException)
        End Try
        ' Reached only after the catch has shown an error.
        Return String.Empty
    End Function
#End Region
#End Region
    ''' <summary>
    ''' Hides the tooltip when focus leaves the box, if a tooltip has been assigned.
    ''' </summary>
    Private Sub draderexDateBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Leave
        If Me.mToolTip IsNot Nothing Then
            Me.mToolTip.Hide(Me)
        End If
    End Sub
    ''' <summary>
    ''' Going read-only removes the tooltip text. Becoming editable again restores only the shortcut
    ''' help, without the format line that OnEnter adds.
    ''' </summary>
    Private Sub draderexDateBox_ReadOnlyChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.ReadOnlyChanged
        If Me.mToolTip Is Nothing Then Return
        If Me.ReadOnly Then
            Me.mToolTip.SetToolTip(Me, Nothing)
        Else
            Me.mToolTip.SetToolTip(Me, mToolTipDateShortCuts)
        End If
    End Sub
End Class
