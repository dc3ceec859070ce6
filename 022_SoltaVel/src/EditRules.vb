Imports System.Text.RegularExpressions
Imports System.IO
Imports DevExpress.XtraEditors

''' <summary>
''' Dialog for editing rule text. The check runs on the UI thread over TextBox1.Text one character
''' at a time. It reports through two labels that share one position, and only one is shown at a
''' time.
''' </summary>
Public Class EditRules

#Region " Declarations "

    ''' <summary>
    ''' Scan position shared by SyntaxValidation and the Validate functions. It marks the start of
    ''' the word being built, and validators move it to the last position or the next word they
    ''' consumed.
    ''' </summary>
    Private mStartWord As Integer
    Private mConfigurationStatements() As String
    Private mEditStatements() As String
    Private mFormattingStatements() As String
    Private mSetStatements() As String
    Private mChangeStatements() As String
    Private mConditionalStatements() As String
    Private mControlStatements() As String
    ''' <summary>
    ''' Set by the Validate functions before some False returns; SyntaxValidation shows it for
    ''' formatting failures.
    ''' </summary>
    Private mError As String = ""
    ''' <summary>
    ''' Set by keystrokes and cleared only by a check that runs to the end. Save asks for a check
    ''' while it is set.
    ''' </summary>
    Private mDirty As Boolean

#End Region

#Region " Constructor "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Only IsStatement reads this list. JUSTIFY and UPSHIFT also appear in
        ' mFormattingStatements, which is where SyntaxValidation dispatches them.
        mConfigurationStatements = New String() {"ALPHABETIC", "ALPHANUMERIC", "CONSTANT", "IMP_DEC", "IMP_DEC_FILL", _
                                                "INTEGER", "INTEGER_FILL", "SIGN_DEC", "SIGN_DEC_FILL", "UNRESTRICTED", _
                                                "UPSHIFT", "JUSTIFY", "MUST_FILL", "REQUIRED", "DEC_TYPE-EUR", "DEC_TYPE_US"}

        ' Words are upper-cased before Array.IndexOf, which compares exactly, so every entry in
        ' these lists must be uppercase. Each edit keyword needs a Case in ValidateEditStatement,
        ' or it is rejected.
        mEditStatements = New String() {"MINLEN", "IN", "NIN", "MATCH", "CDIGIT", "GT", "LT", "GE", "LE", "EQ", "NE", _
                                        "+", "-", "*", "/", "=", "%", "$EMPTY", "$LENGTH", "$STATE", "$TODAY"}

        mFormattingStatements = New String() {"STRIP", "FILL", "JUSTIFY", "UPSHIFT"}

        mSetStatements = New String() {"SET"}

        mChangeStatements = New String() {"CHANGE"}

        mConditionalStatements = New String() {"IF", "THEN", "ELSE"}

        mControlStatements = New String() {"FAIL", "STOP"}

    End Sub

#End Region

#Region " Form Events "

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' cmdCancel is the form's CancelButton, so Esc also ends up here. With ControlBox off,
        ' Cancel and Save are the ways to close.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        If mDirty = True Then
            ' No saves without checking. Yes runs the check, and this handler sets OK and closes
            ' only when the check returns True.
            If XtraMessageBox.Show("Changes were made but a Syntax Check was not done. Do you want to Check the Syntax?", "Check Syntax?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If SyntaxValidation() = True Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub cmdCheckSyntax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckSyntax.Click

        ' Clears any previous message and hides the OK label before checking.
        ShowError("")
        If SyntaxValidation() = True Then
            ShowOK()
        End If

    End Sub

    Private Sub EditRules_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The designer leaves lblOK visible over lblError; this hides it and blanks the error
        ' label.
        ShowError("")

    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        'When a key is pressed, mark the edit box as dirty
        If Control.ModifierKeys <> Keys.Control And Control.ModifierKeys <> Keys.Alt Then
            ' Keys pressed with only Ctrl or only Alt held are ignored. Any other combination,
            ' including Ctrl+Shift, marks the text as unchecked. KeyPress is raised only for keys
            ' that produce a character.
            mDirty = True
            ShowError("Not Checked")
        End If

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

        'Paste, cut and Delete change the text without a KeyPress, so mark the edit box as dirty here
        If TextBox1.Focused Then
            mDirty = True
            ShowError("Not Checked")
        End If

    End Sub

#End Region

#Region " Private Methods "

    Private Function SyntaxValidation() As Boolean

        Try
            'Purpose:   Validates the syntax of the edit rules.

            Dim EndOfLine As Boolean
            Dim AddedCarriageReturn As Boolean
            Dim EndIdx As Integer
            Dim MatchIdx As Integer
            Dim NewStartWord As Integer
            Dim NewEndIdx As Integer
            Dim MessageEnd As Integer
            Dim Quote_End As Integer
            Dim MessageString As Boolean

            'Initialize
            ShowError("Checking...")

            'Get the first word
            With TextBox1
                ' mStartWord persists between runs, so it is reset before each check.
                mStartWord = 0
                Dim FirstWord As Integer = FindFirstWord()

                If FirstWord > -1 Then
                    mStartWord = FirstWord
                Else
                    mError = "Nothing to check!"
                    ShowError(mError)
                    Return False
                End If

                'There should always be a carriage return at the end.
                If Me.TextBox1.Text.EndsWith(vbCrLf) = False Then
                    ' The scan ends a word only at a space or a CR, and FindLastChar subtracts 3
                    ' for the CrLf, so the text must end in CrLf before the loop. This changes the
                    ' user's text. Setting Text does not raise KeyPress, and TextChanged sets
                    ' mDirty only while the box has focus.
                    TextBox1.Text = TextBox1.Text + vbCrLf
                    AddedCarriageReturn = True
                End If

                'Loop through all words
                For EndIdx = FirstWord To .Text.Length - 1

                    ' EndIdx moves either by the +1 of Next or by a jump. Each branch that sets
                    ' EndIdx = mStartWord makes the scan resume one past mStartWord. So mStartWord
                    ' marks the start of the word being built, and the character there is never
                    ' itself tested as a delimiter. The For bound was fixed when the loop began,
                    ' after the CrLf was appended, so jumping EndIdx to the text length ends the
                    ' loop. Only a space or a CR ends a word in this branch.
                    If .Text.Substring(EndIdx, 1) = " " Or .Text.Substring(EndIdx, 1) = vbCr Then
                        'The end of a word.  Check the word.

                        'Edit Statements
                        MatchIdx = Array.IndexOf(mEditStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                        If MatchIdx > -1 Then
                            'Match!  Check the edit statement
                            If ValidateEditStatement(mStartWord, EndIdx, mEditStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                EndIdx = mStartWord
                            Else
                                mError = "Edit Statement is not valid."
                                ShowError(mError)
                                ' Explicit False returns from the validators happen before they
                                ' move mStartWord, so this highlights the keyword itself.
                                ' HideSelection is off, so the highlight shows while the button
                                ' has focus.
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Formatting Statements
                        ElseIf Array.IndexOf(mFormattingStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper()) > -1 Then
                            'Match!  Check the formatting statement
                            MatchIdx = Array.IndexOf(mFormattingStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                            If ValidateFormattingStatement(mStartWord, EndIdx, mFormattingStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                If mStartWord < EndIdx Then
                                    NewStartWord = FindNextWord(EndIdx)
                                    If NewStartWord > -1 Then
                                        mStartWord = NewStartWord
                                        EndIdx = mStartWord
                                    Else
                                        mStartWord = EndIdx
                                    End If
                                Else
                                    EndIdx = mStartWord
                                End If
                            Else
                                ' Unlike the other branches, the message comes from the validator,
                                ' which sets mError before returning False.
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Set Statements
                        ElseIf Array.IndexOf(mSetStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper()) > -1 Then
                            'Match!  Check the set statement
                            MatchIdx = Array.IndexOf(mSetStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                            If ValidateSetStatement(mStartWord, EndIdx, mSetStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                EndIdx = mStartWord
                            Else
                                mError = "Set Statement is not valid."
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Change Statements
                        ElseIf Array.IndexOf(mChangeStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper()) > -1 Then
                            'Match!  Check the change statement
                            MatchIdx = Array.IndexOf(mChangeStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                            If ValidateChangeStatement(mStartWord, EndIdx, mChangeStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                EndIdx = mStartWord
                            Else
                                mError = "Change Statement is not valid."
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Conditional Statements
                        ElseIf Array.IndexOf(mConditionalStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper()) > -1 Then
                            'Match!  Check the conditional statement
                            MatchIdx = Array.IndexOf(mConditionalStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                            If ValidateConditionalStatement(mStartWord, EndIdx, mConditionalStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                EndIdx = mStartWord
                            Else
                                mError = "Conditional Statement is not valid."
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Control Statements
                        ElseIf Array.IndexOf(mControlStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper()) > -1 Then
                            'Match!  Check the edit statement
                            MatchIdx = Array.IndexOf(mControlStatements, .Text.Substring(mStartWord, EndIdx - mStartWord).ToUpper())
                            If ValidateControlStatement(mStartWord, EndIdx, mControlStatements(MatchIdx)) = True Then
                                'It was valid so set EndIdx to the start of the word after the statement
                                EndIdx = mStartWord
                            Else
                                mError = "Control Statement is not valid."
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            End If

                            'Words inside of quotes
                        ElseIf MessageString = True And EndIdx < .Text.Length - 1 Then
                            'the end of the message is the next quote.
                            MessageEnd = .Text.IndexOf(ControlChars.Quote, EndIdx + 1)
                            ' While MessageString is set, a delimiter moves the word start to the
                            ' next quote after it, so the text up to that quote counts as message
                            ' text. If no quote is found, nothing moves and MessageString stays
                            ' set.
                            If MessageEnd > -1 Then
                                mStartWord = MessageEnd
                                EndIdx = mStartWord
                                MessageString = False
                            End If

                            'The end of a word.  Check the word.
                        ElseIf .Text.Substring(EndIdx, 1) = vbCr Then
                            'Determine if the message should be at the end of a name
                            If mStartWord = FindLastChar() Then
                                'This is the end of the last statement;
                                .SelectionStart = .Text.Length
                                ' The word at this line end starts on the last character before
                                ' the final CrLf, as with a closing quote where a validator
                                ' stopped. This is treated as the clean end of the text.
                                .SelectionLength = 0
                                Exit For
                            ElseIf mStartWord < EndIdx Then
                                'Do not check if the last statement passed is actually the name;
                                mError = "A Name is not expected here. "
                                ' Reached when an unmatched word that does not start at the last
                                ' character ends at a CR.
                                ShowError(mError)
                                .Select(mStartWord, EndIdx - mStartWord)
                                Return False
                            Else
                                ' Nothing lies between the word start and this CR. The scan stops
                                ' here, and any later lines are not checked.
                                .SelectionStart = .Text.Length
                                .SelectionLength = 0
                                Exit For
                            End If

                        ' An unmatched word followed by a space is left in place because
                        ' mStartWord does not move. At the next delimiter the slice spans both
                        ' words and matches no keyword, so a keyword later on that line is not
                        ' recognised. Reaching the line end this way gives the name error below.
                        ElseIf .Text.Substring(EndIdx, 1) = " " Then
                            'Could be a word, could be a message.  Do nothing for now.

                        ElseIf .Text.Substring(mStartWord, 1) = ControlChars.Quote Then
                            'Move along to the end of the message.
                            Dim NextQuote As Integer
                            If EndIdx < .Text.Length - 1 Then
                                NextQuote = .Text.IndexOf(ControlChars.Quote, mStartWord + 1)
                            End If
                            If NextQuote > EndIdx Then
                                'Spaces ahead of the message are not considered a name
                                NewEndIdx = FindNextWord(NextQuote + 1)
                                If NewEndIdx > -1 Then
                                    mStartWord = NewEndIdx
                                    EndIdx = mStartWord
                                End If
                            Else
                                mStartWord = EndIdx
                            End If
                        Else
                            'Not valid
                            mError = "A Name is not expected here. "
                            ShowError(mError)
                            .Select(mStartWord, EndIdx - mStartWord)
                            Return False
                        End If

                    ' A quote at a position that is not a delimiter toggles MessageString and
                    ' jumps to the matching closing quote, so spaces inside a quoted message do
                    ' not end words.
                    ElseIf .Text.Substring(EndIdx, 1) = ControlChars.Quote Then

                        If MessageString = True Then
                            MessageString = False
                        Else
                            MessageString = True
                        End If

                        ' The guard keeps EndIdx + 1 within the text for IndexOf.
                        If EndIdx < .Text.Length - 1 Then
                            Quote_End = .Text.IndexOf(ControlChars.Quote, EndIdx + 1)
                        End If
                        ' mStartWord and EndIdx move to the closing quote. When IndexOf finds
                        ' none, the word restarts at this quote.
                        If Quote_End > EndIdx Then
                            mStartWord = Quote_End
                            EndIdx = mStartWord
                        Else
                            mStartWord = EndIdx
                        End If


                    ' Only LF reaches here, since CR is taken by the first branch. The word start
                    ' jumps to the first word of the next line, skipping leading spaces. A result
                    ' of 0 or -1 leaves the position unchanged.
                    ElseIf .Text.Substring(EndIdx, 1) = vbCr Or .Text.Substring(EndIdx, 1) = vbLf Then
                        EndOfLine = True
                        Dim nextWordStart As Integer = FindNextWord(EndIdx)
                        If nextWordStart > 0 Then
                            mStartWord = nextWordStart
                            EndIdx = mStartWord
                        End If
                    ElseIf EndIdx = .Text.Length - 1 Then
                        mError = "A Name is not expected here. "
                        ShowError(mError)
                        .Select(mStartWord, .Text.Length - mStartWord)
                        Return False
                    End If

                Next

                ' Validators select each keyword as they check it; this drops the last selection
                ' after a pass.
                .SelectionLength = 0

            End With

            ' This is the only place mDirty is cleared.
            mDirty = False

            Return True

        Catch ex As Exception
            ' On an exception, the details go to a message box and the function returns False, its
            ' default value.
            ShowError("An error occurred in SyntaxValidation.", ex)

        Finally


        End Try

    End Function

    ''' <summary>
    ''' Checks the arguments after an edit keyword. startIdx to endIdx is the keyword, and endIdx is
    ''' its delimiter. Each case only moves mStartWord past the arguments it recognises, and past a
    ''' quoted message, so the main loop resumes there. Missing arguments are tolerated. False is
    ''' returned only for a keyword with no Case, or after an exception.
    ''' </summary>
    Private Function ValidateEditStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Dim LastWordIdx As Integer
        Dim QuoteStartIdx As Integer
        Dim QuoteEndIdx As Integer

        Try

            With TextBox1
                .Select(startIdx, endIdx - startIdx)

                'Data in the foreground edit box has already been tested so ensure that it contains the required parameters

                Select Case statement.ToUpper()

                    Case "IN", "NIN"
                        'Must have at least 1 parameter.  The parameters are 1 or more words enclosed in quotes.
                        mStartWord = endIdx

                        ' False when the keyword's delimiter is the final CR, in which case
                        ' mStartWord stays at endIdx.
                        If endIdx + 1 < .Text.Length - 1 Then
                            LastWordIdx = FindNextWord(endIdx)
                            mStartWord = LastWordIdx
                            If LastWordIdx > -1 Then
                                ' FindNextWord from the argument's first character skips that
                                ' word. Example: for IN CODE "A B" followed by CrLf, the argument
                                ' starts at 3, the quote at 8 and its closing quote at 12. With
                                ' nothing after it, mStartWord ends at 12, which the main loop
                                ' accepts as the last character.
                                QuoteStartIdx = FindNextWord(LastWordIdx)
                                mStartWord = QuoteStartIdx
                                If QuoteStartIdx = -1 Then
                                    mStartWord = FindLastChar()
                                ElseIf .Text.Substring(QuoteStartIdx, 1) = ControlChars.Quote Then
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, QuoteStartIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        LastWordIdx = FindNextWord(QuoteEndIdx + 1)
                                        If LastWordIdx > -1 Then
                                            mStartWord = LastWordIdx
                                        Else
                                            mStartWord = QuoteEndIdx
                                        End If
                                    Else
                                        mStartWord = QuoteStartIdx
                                    End If
                                End If
                            End If
                        End If

                    ' CDIGIT has the same form: its modulus (10 or 11), then an optional message.
                    Case "MINLEN", "CDIGIT"
                        'Minlen must be followed by a message (first datastring should be "~").  
                        'Only need to check for start quote because
                        'syntax checking has already established the match of a start quote.
                        mStartWord = endIdx
                        If endIdx + 1 < .Text.Length - 1 Then
                            LastWordIdx = FindNextWord(endIdx)
                            If LastWordIdx > -1 Then
                                mStartWord = LastWordIdx
                                ' One argument word, then an optional quoted message. Without a
                                ' quote, mStartWord stops on the word after the argument.
                                QuoteStartIdx = FindNextWord(LastWordIdx)
                                If QuoteStartIdx = -1 Then
                                    mStartWord = FindLastChar()
                                ElseIf .Text.Substring(QuoteStartIdx, 1) = ControlChars.Quote Then
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, QuoteStartIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        LastWordIdx = FindNextWord(QuoteEndIdx + 1)
                                        If LastWordIdx > -1 Then
                                            mStartWord = LastWordIdx
                                        Else
                                            mStartWord = QuoteEndIdx
                                        End If
                                    Else
                                        mStartWord = QuoteStartIdx
                                    End If
                                Else
                                    'No message was found
                                    mStartWord = QuoteStartIdx
                                End If
                            End If
                        End If

                    ' Same shape as MINLEN; when no argument follows, mStartWord goes back to
                    ' endIdx.
                    Case "MATCH"
                        'Must have at have at least 1 parameter AND it can have a message.
                        mStartWord = endIdx
                        If endIdx + 1 < .Text.Length - 1 Then
                            LastWordIdx = FindNextWord(endIdx)
                            If LastWordIdx > -1 Then
                                QuoteStartIdx = FindNextWord(LastWordIdx)
                                If QuoteStartIdx = -1 Then
                                    mStartWord = FindLastChar()
                                ElseIf .Text.Substring(QuoteStartIdx, 1) = ControlChars.Quote Then
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, QuoteStartIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        LastWordIdx = FindNextWord(QuoteEndIdx + 1)
                                        If LastWordIdx > -1 Then
                                            mStartWord = LastWordIdx
                                        Else
                                            mStartWord = QuoteEndIdx
                                        End If
                                    Else
                                        mStartWord = QuoteStartIdx
                                    End If
                                Else
                                    mStartWord = QuoteStartIdx
                                End If
                            Else
                                mStartWord = endIdx
                            End If
                        End If

                    ' The operand after the operator is skipped. A quoted operand is skipped to
                    ' its closing quote and then the word after it. An unquoted operand is skipped
                    ' to the word after it. The main loop handles whatever follows.
                    Case "GT", "LT", "GE", "LE", "EQ", "NE", "+", "-", "*", "=", "/", "%"
                        'Must have 2 parameters
                        ' but could be "MATCH" instead of a name so if a message, just move
                        ' past the quote and since when moving to the next word, the name/message and
                        ' the name will be handled

                        If endIdx + 1 < .Text.Length - 1 Then
                            'Move episode to point past the connector
                            mStartWord = endIdx
                            LastWordIdx = FindNextWord(endIdx)
                            'Set the startWord just before the second parameter name/message
                            If LastWordIdx > -1 Then
                                'Check the word - if the word was a message, get to the end of the message
                                If .Text.Substring(LastWordIdx, 1) = ControlChars.Quote Then
                                    'A message was found
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, LastWordIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        QuoteStartIdx = FindNextWord(QuoteEndIdx + 1)
                                        If QuoteStartIdx > -1 Then
                                            mStartWord = QuoteStartIdx
                                        Else
                                            mStartWord = QuoteEndIdx
                                        End If
                                    Else
                                        mStartWord = LastWordIdx
                                    End If
                                Else
                                    'Not a message
                                    QuoteStartIdx = FindNextWord(LastWordIdx)
                                    If QuoteStartIdx > -1 Then
                                        mStartWord = QuoteStartIdx
                                    End If
                                End If
                            End If
                        Else
                            'No names following statement.  This is invalid.
                            ' but don't worry about it here.  FYI only.
                            mStartWord = endIdx
                        End If

                    ' Only the first argument is located. mStartWord moves to it, and the main
                    ' loop scans it as an ordinary word.
                    Case "$EMPTY", "$LENGTH", "$STATE", "$TODAY"
                        'Must be one parameter
                        ' but could be "MATCH" instead of a name so if a message, just move
                        ' past the quote and since when moving to the next word, the name/message and
                        ' the name will be handled
                        LastWordIdx = FindNextWord(endIdx)
                        If LastWordIdx > -1 Then
                            'move mStartIdx to the first parameter.
                            mStartWord = LastWordIdx
                        Else
                            'This is invalid.  Do not worry about it here.  FYI message only.
                            mStartWord = endIdx
                        End If

                    ' Reached only if a keyword is added to mEditStatements without a Case here.
                    Case Else
                        'This shouldn't happen;
                        lblError.Text = "Unknown Edit Statement."
                        Return False

                End Select

            End With

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateEditStatement.", ex)

        Finally


        End Try

    End Function

    ''' <summary>
    ''' Checks the option word after STRIP, FILL or JUSTIFY, and that UPSHIFT stands alone. When the
    ''' keyword reaches FindLastChar, no option is required and mStartWord is set to that character.
    ''' On failure, mError holds the message for the caller.
    ''' </summary>
    Private Function ValidateFormattingStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Dim FirstCharIdx As Integer
        Dim FirstWordIdx As Integer
        Dim QuoteEndIdx As Integer
        Dim QuoteNewStartIdx As Integer
        Try

            'Find the beginning and end of the edit statement
            FirstCharIdx = FindLastChar()

            With TextBox1
                .Select(startIdx, endIdx - startIdx)

                Select Case statement.ToUpper
                    Case "STRIP"
                        'Must be followed by LEADING, TRAILING or ALL
                        If endIdx >= FirstCharIdx Then
                            'The next word is at the end of the Text statement
                            mStartWord = FirstCharIdx
                        ' StartsWith tests the start of the remaining text, case-insensitively in
                        ' the current culture, so any word beginning with an option, such as
                        ' ALLOW, passes.
                        ElseIf .Text.Substring(FindNextWord(endIdx)).StartsWith("TRAILING", StringComparison.CurrentCultureIgnoreCase) Or _
                            .Text.Substring(FindNextWord(endIdx)).StartsWith("LEADING", StringComparison.CurrentCultureIgnoreCase) Or _
                            .Text.Substring(FindNextWord(endIdx)).StartsWith("ALL", StringComparison.CurrentCultureIgnoreCase) Then

                            'A valid keyword was found.  Set start index.
                            'Updated:  Must account for optional quotes around <do_char>
                            FirstWordIdx = FindNextWord(endIdx + 1)
                            If FirstWordIdx > -1 Then
                                If .Text.Substring(FirstWordIdx, 1) = ControlChars.Quote Then
                                    'Message is being used.  Find the end
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, FirstWordIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        'Next word is higher on the stack
                                        QuoteNewStartIdx = FindNextWord(QuoteEndIdx + 1)
                                        If QuoteNewStartIdx > -1 Then
                                            mStartWord = QuoteNewStartIdx
                                        Else
                                            'This is the end of the Text statement
                                            mStartWord = QuoteEndIdx
                                        End If
                                    End If
                                Else
                                    mStartWord = FirstWordIdx
                                End If
                            End If
                        Else
                            mError = "STRIP Must be followed by TRAILING, LEADING or ALL."
                            Return False
                        End If

                    Case "FILL"
                        'Must be followed by TRAILING or LEADING
                        If endIdx >= FirstCharIdx Then
                            ' The next word is at the end of the Text statement
                            mStartWord = FirstCharIdx
                        ElseIf .Text.Substring(FindNextWord(endIdx)).StartsWith("TRAILING", StringComparison.CurrentCultureIgnoreCase) Or _
                            .Text.Substring(FindNextWord(endIdx)).StartsWith("LEADING", StringComparison.CurrentCultureIgnoreCase) Then

                            'A valid keyword was found.  Set start index;
                            'Updated:  Must account for optional quotes around <do_char>
                            FirstWordIdx = FindNextWord(endIdx + 1)
                            If FirstWordIdx > endIdx Then
                                If .Text.Substring(FirstWordIdx, 1) = ControlChars.Quote Then
                                    'Message is being used.  Find the end
                                    QuoteEndIdx = .Text.IndexOf(ControlChars.Quote, FirstWordIdx + 1)
                                    If QuoteEndIdx > -1 Then
                                        'Next word is higher on the stack
                                        QuoteNewStartIdx = FindNextWord(QuoteEndIdx + 1)
                                        If QuoteNewStartIdx > QuoteEndIdx Then
                                            mStartWord = QuoteNewStartIdx
                                        Else
                                            'This must be the end of the Text statement
                                            mStartWord = QuoteEndIdx
                                        End If
                                    End If
                                Else
                                    mStartWord = FirstWordIdx
                                End If
                            End If
                        Else
                            mError = "FILL Must be followed by TRAILING, LEADING."
                            Return False
                        End If

                    Case "JUSTIFY"
                        'Must be followed by LEFT, RIGHT or CENTER
                        If endIdx >= FirstCharIdx Then
                            'The next word is at the end of the Text statement
                            mStartWord = FirstCharIdx
                        ElseIf .Text.Substring(FindNextWord(endIdx)).StartsWith("LEFT", StringComparison.CurrentCultureIgnoreCase) Or _
                            .Text.Substring(FindNextWord(endIdx)).StartsWith("RIGHT", StringComparison.CurrentCultureIgnoreCase) Or _
                            .Text.Substring(FindNextWord(endIdx)).StartsWith("CENTER", StringComparison.CurrentCultureIgnoreCase) Then

                            'A valid keyword was found.  Set start index.
                            FirstWordIdx = FindNextWord(endIdx + 1)
                            If FirstWordIdx > -1 Then
                                mStartWord = FirstWordIdx
                            Else
                                ' No word follows the option, so the scan resumes at the end of
                                ' the option word.
                                mStartWord = FindEndOfWord(endIdx + 1)
                            End If

                        Else
                            mError = "JUSTIFY Must be followed by LEFT, RIGHT or CENTER."
                            Return False
                        End If

                    ' A quoted message after UPSHIFT fails; any other following word becomes the
                    ' next scan start.
                    Case "UPSHIFT"
                        'Must be alone.
                        FirstWordIdx = FindNextWord(endIdx)

                        If FirstWordIdx > -1 Then
                            If .Text.Substring(FirstWordIdx, 1) = ControlChars.Quote Then
                                'A message trails the formatting statement.  Not valid.
                                mError = "UPSHIFT cannot be followed by a message."
                                Return False
                            Else
                                mStartWord = FirstWordIdx
                            End If
                        Else
                            'Assume the end of the line was reached.
                            mStartWord = endIdx
                        End If

                End Select

            End With

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateFormatting.", ex)

        Finally


        End Try

    End Function

    Private Function ValidateSetStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Try

            Dim BeforeSetValueIdx As Integer
            Dim SetValStartIdx As Integer
            Dim SetToIdx As Integer

            ' The match finds TO as a separate word anywhere in the remaining text,
            ' case-insensitively, including on a later line. SetToIdx is relative to endIdx.
            Dim SetToMatch As Match = Regex.Match(TextBox1.Text.Substring(endIdx), "(?<=\s)TO(?=\s)", RegexOptions.IgnoreCase)
            SetToIdx = If(SetToMatch.Success, SetToMatch.Index, -1)
            If SetToIdx > -1 Then
                'found the word to.  now skip past it and find the next word (set value)
                BeforeSetValueIdx = FindNextWord(endIdx + SetToIdx + 1)

                If BeforeSetValueIdx > -1 Then
                    ' mStartWord moves to the word after the value, or to the last character
                    ' when nothing follows the value.
                    SetValStartIdx = FindNextWord(BeforeSetValueIdx)
                    If SetValStartIdx > -1 Then
                        mStartWord = SetValStartIdx
                    Else
                        mStartWord = FindLastChar()
                    End If
                Else

                    lblError.Text = "SET statement is missing parameter."
                    Return False

                End If

            Else
                lblError.Text = "SET Statement syntax is SET TO Value or SET field TO value."
                Return False
            End If

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateSetStatement.", ex)

        Finally


        End Try

    End Function

    Private Function ValidateChangeStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Try
            'Look for the next statement.
            Dim NextStatementIdx As Integer = FindNextStatementWord(endIdx)

            ' With no keyword after CHANGE, the result is True unless endIdx is 0, and mStartWord
            ' is left unchanged.
            If NextStatementIdx > endIdx Then
                'A statement was found.  Update the new start point
                mStartWord = NextStatementIdx
            Else
                ' No more statements were found.  Is this the first word?
                Return endIdx <> 0
            End If

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateChangeStatement.", ex)

        Finally


        End Try

    End Function

    ''' <summary>
    ''' IF, THEN and ELSE are not paired or counted. Each only moves mStartWord and returns True
    ''' unless an exception occurs.
    ''' </summary>
    Private Function ValidateConditionalStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Dim NextWordIdx As Integer
        Dim EndWordIdx As Integer

        Try

            With TextBox1
                .Select(startIdx, endIdx - startIdx)

                Select Case statement.ToUpper
                    Case "IF"
                        'Next word must be edit statement

                        NextWordIdx = FindNextWord(endIdx)
                        If NextWordIdx > endIdx Then
                            EndWordIdx = FindEndOfWord(NextWordIdx)
                            If EndWordIdx > -1 Then
                                ' A keyword after IF is left for the main loop to dispatch; any
                                ' other word is skipped to the word after it.
                                If IsStatement(.Text.Substring(NextWordIdx, EndWordIdx - NextWordIdx)) = True Then
                                    mStartWord = NextWordIdx
                                Else
                                    mStartWord = FindNextWord(NextWordIdx)
                                End If
                            Else
                                mStartWord = NextWordIdx

                            End If

                        End If

                    Case "THEN"
                        'Must be followed by a rule or end of the edit
                        NextWordIdx = FindNextWord(endIdx)
                        If NextWordIdx > endIdx Then
                            mStartWord = NextWordIdx
                            EndWordIdx = FindEndOfWord(NextWordIdx)
                            If EndWordIdx > NextWordIdx Then
                                If IsStatement(.Text.Substring(NextWordIdx, EndWordIdx - NextWordIdx)) = True Then
                                    mStartWord = NextWordIdx
                                Else
                                    If FindNextWord(NextWordIdx) > -1 Then
                                        mStartWord = FindNextWord(NextWordIdx)
                                    End If
                                End If
                            Else
                                ' Setting mStartWord to the text length makes the main loop's
                                ' EndIdx pass its bound, which ends the scan.
                                mStartWord = .Text.Length
                            End If
                        End If

                    Case "ELSE"
                        'Must be followed by a rule or end of the edit
                        NextWordIdx = FindNextWord(endIdx)
                        If NextWordIdx > endIdx Then
                            EndWordIdx = FindEndOfWord(NextWordIdx)
                            If EndWordIdx > -1 Then
                                If IsStatement(.Text.Substring(NextWordIdx, EndWordIdx - NextWordIdx)) = True Then
                                    mStartWord = NextWordIdx
                                Else
                                    If FindNextWord(NextWordIdx) > -1 Then
                                        mStartWord = FindNextWord(NextWordIdx)
                                    Else
                                        mStartWord = NextWordIdx
                                    End If
                                End If
                            End If
                        End If
                    Case Else

                End Select

            End With

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateConditionalStatement.", ex)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' FAIL skips an optional quoted message, and STOP moves to the next word. Neither returns
    ''' False except after an exception.
    ''' </summary>
    Private Function ValidateControlStatement(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal statement As String) As Boolean

        Dim NextWordIdx As Integer
        Dim endQuoteIdx As Integer

        Try

            With TextBox1

                Select Case statement.ToUpper
                    Case "FAIL"
                        'The next word must be a quoted message or a comment.
                        NextWordIdx = FindNextWord(endIdx)
                        If NextWordIdx > endIdx Then
                            If .Text.Substring(NextWordIdx, 1) = ControlChars.Quote Then
                                'A Message follows the fail
                                endQuoteIdx = .Text.IndexOf(ControlChars.Quote, NextWordIdx + 1)
                                If endQuoteIdx > -1 Then
                                    'Find the next word past the message
                                    NextWordIdx = FindNextWord(endQuoteIdx + 1)
                                    If NextWordIdx > endQuoteIdx Then
                                        'Still a message.  Set the start point to start
                                        'searching for edit rules
                                        mStartWord = NextWordIdx
                                    Else
                                        'No more message to search.
                                        mStartWord = endQuoteIdx
                                    End If


                                End If
                            Else
                                'No message is in use.  Just keep going.
                                mStartWord = NextWordIdx
                            End If
                        Else
                            mStartWord = FindLastChar()
                        End If

                    Case "STOP"
                        'Must be at start of rule
                        If endIdx + 1 < TextBox1.Text.Length Then
                            ' Starts one past the delimiter. When STOP ends a line, endIdx + 1 is
                            ' the LF, and the result is the first word of the next line.
                            NextWordIdx = FindNextWord(endIdx + 1)
                            If NextWordIdx > -1 Then
                                mStartWord = NextWordIdx
                            Else
                                mStartWord = FindLastChar()
                            End If
                        Else
                            mStartWord = endIdx
                        End If

                    Case Else

                End Select

            End With

            Return True

        Catch ex As Exception
            ShowError("An error occurred in ValidateControlStatement.", ex)

        Finally

        End Try


    End Function

    Private Function ValidateConfiguration(words() As String) As Boolean

        Try

        Catch ex As Exception
            ShowError("An error occurred in ValidateConfiguration.", ex)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the index of the first character whose Asc value is 33 to 127, so spaces, control
    ''' characters and characters above 127 never start the first word. It returns -1 only for an
    ''' empty box. If no character qualifies, the loop falls through and the function returns 0.
    ''' </summary>
    Private Function FindFirstWord() As Integer

        Try

            Dim c() As Char
            Dim idx As Integer

            With TextBox1
                c = .Text.ToCharArray()
                If c.Length = 0 Then
                    Return -1
                End If

                For idx = 0 To c.Length - 1
                    If Asc(c(idx)) > 32 And Asc(c(idx)) < 128 Then
                        Return idx
                    End If
                Next
            End With
        Catch ex As Exception
            ShowError("An error occurred in FindFirstWord.", ex)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the start of the next word, or -1. From a space it returns the first following
    ''' character that is not a space, CR or LF. From any other character it treats StartIdx as
    ''' inside a word and returns the start of the word after it, so calling it on a word's first
    ''' character skips that word. Example: in IN CODE "A B", from 2 it returns 3, and from 3 it
    ''' returns 8. On an exception it shows a message box and returns 0, as the other helpers do.
    ''' </summary>
    Private Function FindNextWord(ByVal StartIdx As Integer) As Integer

        Try

            Dim WordStartIdx As Integer
            Dim CarriageReturnIdx As Integer
            Dim NextWordIdx As Integer
            Dim LastCharIdx As Integer

            With TextBox1

                ' A StartIdx past the length makes Substring throw.
                If StartIdx = .Text.Length Then
                    Return -1
                End If
                If .Text.Substring(StartIdx, 1) <> " " Then
                    ' We are in the middle of a word
                    WordStartIdx = .Text.IndexOf(" ", StartIdx)
                    CarriageReturnIdx = .Text.IndexOf(ControlChars.Lf, StartIdx)
                    If CarriageReturnIdx > -1 Then
                        ' This is also true when no space follows (WordStartIdx is -1); the inner
                        ' test separates the two cases.
                        If WordStartIdx < CarriageReturnIdx Then
                            ' There are spaces in the word
                            ' change the start index to be after the space
                            If WordStartIdx > -1 Then
                                NextWordIdx = FindNextWord(WordStartIdx)
                                If NextWordIdx > -1 Then
                                    Return NextWordIdx
                                End If
                            Else
                                'is this the last word?
                                'Make sure that the next charcter is still within the text.
                                If CarriageReturnIdx + 1 < .Text.Length - 1 Then
                                    Return CarriageReturnIdx + 1
                                End If

                            End If
                        Else
                            'Are we at the end of the word file?
                            If CarriageReturnIdx + 1 <= .Text.Length Then
                                'check to see if there are spaces
                                If .Text.Substring(CarriageReturnIdx + 1, 1) = " " Then
                                    'There are spaces after the carriage return.  
                                    NextWordIdx = FindNextWord(CarriageReturnIdx + 1)
                                    If NextWordIdx > -1 Then
                                        Return NextWordIdx
                                    End If
                                Else
                                    Return CarriageReturnIdx + 1
                                End If

                            Else
                                ' At the end of the word file so there are no more words
                                Return StartIdx

                            End If

                        End If
                    Else
                        If WordStartIdx > -1 Then
                            NextWordIdx = FindNextWord(WordStartIdx)
                            If NextWordIdx > -1 Then
                                Return NextWordIdx
                            End If
                        Else
                            'no carriage returns and no spaces.  Set start word to end of line
                        End If
                    End If

                Else
                    'Finding the first non-space character
                    For LastCharIdx = StartIdx To .Text.Length - 1
                        ' Only space, CR and LF are skipped; a tab counts as part of a word.
                        If .Text.Substring(LastCharIdx, 1) <> " " And .Text.Substring(LastCharIdx, 1) <> vbCr And .Text.Substring(LastCharIdx, 1) <> vbLf Then
                            Return LastCharIdx
                        End If
                    Next
                End If
            End With

            Return -1

        Catch ex As Exception
            ShowError("An error occurred in FindNextWord.", ex)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the index of the first space or CR at or after startIdx, whichever comes first, so
    ''' Substring(start, result - start) gives the word. An LF alone does not end a word. Example:
    ''' in CODE IN followed by CrLf, from 0 it returns 4 and from 5 it returns 7. When neither
    ''' follows, Length - 1 is returned.
    ''' </summary>
    Private Function FindEndOfWord(ByVal startIdx As Integer) As Integer

        Try

            'Returns the end index of a given word.
            'Last character if end of last word is found, last char on line if end of all the words is found.

            Dim CarriageReturnIdx As Integer
            Dim SpaceIdx As Integer

            With TextBox1
                SpaceIdx = .Text.IndexOf(" ", startIdx)
                CarriageReturnIdx = .Text.IndexOf(ControlChars.Cr, startIdx)
                If SpaceIdx > -1 Then
                    If SpaceIdx < CarriageReturnIdx Or CarriageReturnIdx = -1 Then
                        Return SpaceIdx
                    Else
                        Return CarriageReturnIdx
                    End If
                Else
                    If CarriageReturnIdx > -1 Then
                        Return CarriageReturnIdx
                    Else
                        Return .Text.Length - 1
                    End If
                End If

            End With

        Catch ex As Exception
            ShowError("An error occurred in FindEndOfWord.", ex)

        End Try

    End Function

    ''' <summary>
    ''' Returns the index of the last character before the trailing line break. Example: STOP
    ''' followed by CrLf has length 6, so this returns 3, the P. SyntaxValidation appends the CrLf
    ''' before using it.
    ''' </summary>
    Private Function FindLastChar() As Integer

        Try

            With TextBox1
                If .Text.EndsWith(vbLf) Then
                    'There will always be a carriage return at the end of the file.
                    Return .Text.Length - 3
                ElseIf .Text.EndsWith(vbCr) Then
                    'When the last statement is an edit statement.
                    Return .Text.Length - 2
                Else
                    'Text is invalid.  However, this is handled elsewhere.
                    Return .Text.Length - 1
                End If

            End With

        Catch ex As Exception
            ShowError("An error occurred in FindLastChar.", ex)

        End Try

    End Function

    ''' <summary>
    ''' Walks word by word from Idx and returns the start of the first word found in any keyword
    ''' list. Words inside quoted messages are not skipped, so a keyword standing alone inside a
    ''' message counts. When none is found, the loop ends on -1 and the function returns 0.
    ''' </summary>
    Private Function FindNextStatementWord(ByVal Idx As Integer) As Integer

        Try

            ' The next statement is looked for starting from the given idx.

            With TextBox1
                Dim SearchIdx As Integer = Idx
                Dim firstWordIdx As Integer

                Do
                    firstWordIdx = FindNextWord(SearchIdx)
                    If firstWordIdx > SearchIdx Then
                        If IsStatement(.Text.Substring(firstWordIdx, FindEndOfWord(firstWordIdx) - firstWordIdx).ToUpper()) = True Then
                            'The next word is a statement.
                            Return firstWordIdx
                        Else
                            SearchIdx = firstWordIdx

                        End If

                    End If
                Loop While firstWordIdx <> -1

            End With

        Catch ex As Exception
            ShowError("An error occurred in FindNextStatementWord.", ex)

        Finally

        End Try


    End Function

    ''' <summary>
    ''' Covers all seven lists, including the configuration keywords that SyntaxValidation never
    ''' dispatches. The word is upper-cased in the current culture and compared exactly with the
    ''' uppercase entries.
    ''' </summary>
    Private Function IsStatement(ByVal WordToCheck As String) As Boolean

        Try

            'Determine if the word is a statement
            If Array.IndexOf(mConfigurationStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mEditStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mFormattingStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mSetStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mChangeStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mConditionalStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            If Array.IndexOf(mControlStatements, WordToCheck.ToUpper) > -1 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            ShowError("An error occurred in IsStatement.", ex)

        Finally

        End Try


    End Function

    Private Sub ShowError(ByVal ErrorMessage As String)

        Try

            lblOK.Visible = False
            lblError.Visible = True
            lblError.Text = ErrorMessage
            ' Refresh repaints at once, so "Checking..." shows before the synchronous scan blocks
            ' the UI thread.
            lblError.Refresh()

        Catch ex As Exception
            ' The catch calls the two-argument overload, not this one, so it cannot recurse.
            ShowError("An error occurred in ShowError.", ex)

        Finally

        End Try

    End Sub

    Private Sub ShowError(ByVal Message As String, ByVal Exception As Exception)

        Try
            ' Shows the exception's message and stack trace; if that fails, a plain box is shown.
            XtraMessageBox.Show(Message + vbCrLf + Exception.Message + vbCrLf + Exception.StackTrace, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            XtraMessageBox.Show("An error occurred in ShowError." + ex.Message)
        Finally

        End Try

    End Sub

    Private Sub ShowOK(Optional ByVal Message As String = Nothing)

        Try

            ' Hides the error label, clears its text and shows lblOK with its designer text.
            lblError.Visible = False
            lblOK.Visible = True
            lblError.Text = ""
            lblOK.Refresh()

        Catch ex As Exception
            ShowError("An error occurred in ShowOK.", ex)

        Finally

        End Try

    End Sub

#End Region


End Class
