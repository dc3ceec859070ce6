Imports System
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms
Imports System.Drawing.Color
Imports System.Drawing.Font
Imports System.Collections.Generic
Imports System.Text
Imports System.ComponentModel
Imports System.Exception
Imports System.IO
Imports DevExpress.XtraEditors
Imports Main
Imports Draderex.Utils

''' <summary>
''' Lookup text box. With draderexMultipleSelection on, Text holds codes separated by single spaces.
''' draderexTextBuffer holds the same codes, each padded to draderexCodeSelectionLength with no
''' separator, so code n starts at offset n * length in the buffer.
''' </summary>
Public Class draderexLookupTextBox
    Inherits AssistorTextBox

#Region " Declarations "
    Private mstrTDFName As String = String.Empty
    Private mstrChoices As String = String.Empty
    Private mblnShowColumnHeaders As Boolean = True
    Private mblnShowEdit As Boolean = True
    Private mblnMultipleSelection As Boolean = False
    Private mintCodeSelectionLength As Integer = 2
    Private mintMaxCodeSelections As Integer = 2
    Private mstrCaption As String = ""
    Private mSQLStatement As String = String.Empty
    Private mColumnDelimiter As Char
    Private mRowDelimiter As Char
#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Events "

    '/ Event that controls whether or not the form that shows items has Column Headers visible.
    Friend Event draderexShowColumnHeadersChanged(ByVal e As EventArgs)
    '/ Event that controls whether or not show the Edit Text box on the form that shows items is visible.
    Friend Event draderexShowEditChanged(ByVal e As EventArgs)
    '/ Event that controls whether or not multiple items can be selected from the form that shows items.
    Friend Event draderexMultipleSelectionChanged(ByVal e As EventArgs)
    '/ Event that controls the number of characters(bytes) for each selected item.
    Friend Event draderexCodeSelectionLengthChanged(ByVal e As EventArgs)
    '/ Event that controls the maximun number of items that can be selected.
    Friend Event draderexMaxCodeSelectionsChanged(ByVal e As EventArgs)

#End Region

#Region " Properties "

    Public Shadows Property draderexDataSource() As String
        Get
            Return MyBase.draderexDataSource
        End Get
        Set(ByVal Value As String)
            MyBase.draderexDataSource = Value
            ' A value starting with "SELECT " in any case is taken as a query and clears the file
            ' name. Anything else is a file name and clears the query, so only one source is kept.
            If Value.ToUpper.StartsWith("SELECT ") Then
                mSQLStatement = Value
                TabDelimitedFileName = ""
            Else
                TabDelimitedFileName = Value
                mSQLStatement = ""
            End If
        End Set

    End Property

    <Browsable(True), Category("DRADEREX"), Description("The tab-delimited file to present in the lookup form.")> _
    Public Property TabDelimitedFileName() As String
        Get
            Return mstrTDFName
        End Get
        Set(ByVal Value As String)
            mstrTDFName = Value
        End Set
    End Property

    <Browsable(True), Description("The Choices to preset in the lookup form. Column delimiters are ""-"" and row delimiters are "";"". If there are any choices in this property, it replaces the draderexDataSource poperty.")> _
    Public Property draderexChoices() As String
        Get
            Return mstrChoices
        End Get
        Set(ByVal Value As String)
            mstrChoices = Value
        End Set
    End Property

    <Browsable(False), Description("The SQL Statement to use to populate the lookup form.")> _
    Public Property draderexSQLStatement() As String
        Get
            Return mSQLStatement
        End Get
        Set(ByVal Value As String)
            mSQLStatement = Value
        End Set
    End Property

    <Browsable(True), Description("The caption to show in the title area of the form.")> _
    Public Property draderexCaption() As String
        Get
            Return mstrCaption
        End Get
        Set(ByVal Value As String)
            mstrCaption = Value
        End Set
    End Property

    <Description("Gets/Sets whether or not the ListView column headers are visible in the lookup form."), DefaultValue(True), Browsable(True), Category("DRADEREX Lookup Form")> _
    Public Property draderexShowColumnHeaders() As Boolean
        Get
            Return mblnShowColumnHeaders
        End Get
        Set(ByVal Value As Boolean)
            If mblnShowColumnHeaders <> Value Then
                mblnShowColumnHeaders = Value
                RaiseEvent draderexShowColumnHeadersChanged(New EventArgs)
            End If
        End Set
    End Property

    <Browsable(True), Category("DRADEREX Lookup Form"), DefaultValue(True), Description("Gets/Sets whether or not the Edit text box is visible in the lookup form.")> _
    Public Property draderexShowEdit() As Boolean
        Get
            Return mblnShowEdit
        End Get
        Set(ByVal Value As Boolean)
            If mblnShowEdit <> Value Then
                mblnShowEdit = Value
                RaiseEvent draderexShowEditChanged(New EventArgs)
            End If
        End Set
    End Property

    <Browsable(True), Description("Indicates whether multiple items can be selected from the list in the lookup form.")> _
    Public Property draderexMultipleSelection() As Boolean
        Get
            Return mblnMultipleSelection
        End Get
        Set(ByVal Value As Boolean)
            If mblnMultipleSelection <> Value Then
                mblnMultipleSelection = Value
                RaiseEvent draderexMultipleSelectionChanged(New EventArgs)

                ' These warnings only inform, because the new value is already stored.
                If Me.DesignMode Then
                    If Value Then
                        If mintCodeSelectionLength = 0 And mintMaxCodeSelections = 0 Then
                            XtraMessageBox.Show("You must also set both the draderexCodeSelectionLength and draderexMaxCodeSelections properties to positive values.")
                        ElseIf mintCodeSelectionLength = 0 Then
                            XtraMessageBox.Show("You must also set the draderexCodeSelectionLength property to a positive value.")
                        ElseIf mintMaxCodeSelections = 0 Then
                            XtraMessageBox.Show("You must also set the draderexMaxCodeSelections property to a positive value.")
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    <Browsable(True), Description("Indicates the code length for each selected item in the text buffer."), DefaultValue(2)> _
    Public Property draderexCodeSelectionLength() As Integer
        Get
            Return mintCodeSelectionLength
        End Get
        Set(ByVal Value As Integer)
            '/ Can't have this property set to zero or less.  It doesn't make sense.
            If Me.DesignMode Then
                ' The range check runs only in the designer. At run time any value is stored.
                If Value <= 0 Then Throw New Exception("draderexCodeSelectionLength: value must be greater than zero.")
            End If
            '/ Only raise the event if there is a change: It would be sloppy if the form had to be "repainted"
            '/ each time this event was raised.
            If mintCodeSelectionLength <> Value Then
                mintCodeSelectionLength = Value
                RaiseEvent draderexCodeSelectionLengthChanged(New EventArgs)
            End If
        End Set
    End Property

    <Browsable(True), Description("Indicates the maximum number of items that can be selected when the draderexMultipleSelection property is True.  The maximum number of codes are ALWAYS read from or written to the text buffer."), DefaultValue(2)> _
    Public Property draderexMaxCodeSelections() As Integer
        Get
            Return mintMaxCodeSelections
        End Get
        Set(ByVal Value As Integer)
            '/ Can't have this property set to zero or less.  It doesn't make sense.
            If Me.DesignMode Then
                ' As with draderexCodeSelectionLength, the range check runs only in the designer.
                If Value <= 0 Then Throw New Exception("draderexMaxCodeSelections: value must be greater than zero.")
            End If
            '/ Only raise the event if there is a change: It would be sloppy if the form had to be "repainted"
            '/ each time this event was raised.
            If mintMaxCodeSelections <> Value Then
                mintMaxCodeSelections = Value
                RaiseEvent draderexMaxCodeSelectionsChanged(New EventArgs)
            End If
        End Set
    End Property

    <Description("The column delimiter to use."), Browsable(True)> _
    Public Property draderexColumnDelimiter() As Char
        Get
            Return mColumnDelimiter
        End Get
        Set(ByVal Value As Char)
            mColumnDelimiter = Value
        End Set
    End Property

    <Browsable(True), Description("The row delimiter to use.")> _
    Public Property draderexRowDelimiter() As Char
        Get
            Return mRowDelimiter
        End Get
        Set(ByVal Value As Char)
            mRowDelimiter = Value
        End Set
    End Property

#End Region

#Region " Private Procedures "


    Protected Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm
        Return New draderexLookupForm
    End Function

    ''' <summary>
    ''' Single-selection boxes get the base behaviour unchanged. In multiple selection, a comma or a
    ''' key that would make the code at the caret longer than draderexCodeSelectionLength is
    ''' swallowed with a beep.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim blnDisallowedKey As Boolean
            Dim intSpaceCount As Integer

            If draderexMultipleSelection = False Then
                MyBase.OnKeyPress(e)
                Exit Sub
            End If

            '/ Turn off textbuffer updating...For Multiple Selection textboxes only.
            MapTextBuffer = False

            ' Escape is not marked handled, so it reaches the base handler without the length
            ' checks.
            If Asc(e.KeyChar) = System.Windows.Forms.Keys.Escape Then
                blnDisallowedKey = True
            End If

            If Not blnDisallowedKey Then
                If e.KeyChar = "," Then
                    e.Handled = True
                    blnDisallowedKey = True
                End If
            End If

            If Not blnDisallowedKey Then
                ' Spaces, Backspace, an empty box and a key replacing a selection never lengthen a
                ' code, so they skip the length checks and go straight to the base handler.
                If e.KeyChar = Chr(Keys.Space) OrElse Text.Length = 0 OrElse Asc(e.KeyChar) = Keys.Back OrElse SelectionLength > 0 Then
                    blnDisallowedKey = True
                End If
            End If

            If Not blnDisallowedKey Then
                If mTextBoxOptions.blnInsertMode = False Then
                    ' In overwrite mode, typing over a non-space character replaces rather than
                    ' lengthens a code.
                    If Text.Length > SelectionStart AndAlso Text.Substring(SelectionStart, 1) <> " " Then
                        blnDisallowedKey = True
                    End If
                End If
            End If

            If Not blnDisallowedKey Then
                '/ Only allow draderexCodeSelectionLength sized entries in the text.

                For idx As Integer = SelectionStart - 1 To 0 Step -1
                    If Text.Substring(idx, 1) <> " " Then
                        intSpaceCount += 1
                    Else
                        Exit For
                    End If
                Next

                ' Checked on the left count alone first, so a full code before the caret rejects
                ' the key without scanning right.
                If intSpaceCount + 1 > draderexCodeSelectionLength Then
                    e.Handled = True
                    blnDisallowedKey = True
                End If

                If Not blnDisallowedKey Then
                    For idx2 As Integer = SelectionStart To Text.Length - 1
                        If Text.Substring(idx2, 1) <> " " Then
                            intSpaceCount += 1
                        Else
                            Exit For
                        End If
                    Next

                    If intSpaceCount + 1 > draderexCodeSelectionLength Then
                        e.Handled = True
                        blnDisallowedKey = True
                    End If
                End If
            End If

            If Not e.Handled Then
                ' The base limit is widened to leave room for one separator per code while the key
                ' is handled, then set back to the buffer width. Example: 2 codes of length 2
                ' allow 6 characters during the key and 4 afterwards.
                draderexMaxLength = draderexMaxCodeSelections * (draderexCodeSelectionLength + 1)
                MyBase.OnKeyPress(e)
                draderexMaxLength = draderexMaxCodeSelections * draderexCodeSelectionLength
            Else
                Beep()
            End If

        Catch exc As Exception
            GarreFenDlg.ShowError("An exception occurred in draderexLookupTextBox.OnKeyPress.", exc)
        End Try
    End Sub


    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)

        If Not mblnMultipleSelection Then Exit Sub

        Dim strDraderexTextBuffer As String
        Dim strText As String

        Try
            strText = Text.Trim

            ' An all-space Text clears the buffer and leaves Text untouched.
            If strText.Equals(String.Empty) Then
                draderexTextBuffer = String.Empty
            Else
                '/ With the formatting, make sure the textbox stays properly formatted
                strDraderexTextBuffer = FormatForText(Text)
                ' Assigning Text raises OnTextChanged again. Comparing first stops the repeat once
                ' the text is already formatted.
                If Text <> strDraderexTextBuffer Then
                    Text = strDraderexTextBuffer
                    SelectionStart = Text.Length
                End If

                '/ This lookup textbox may have a primary key field that is being
                '/ concatenated to the buffer with squeezing.  Because of this, a space
                '/ may "not" be the actual delimiter used.

                strDraderexTextBuffer = FormatForDraderexTextBuffer(Text)
                '/ Added the extra qualifiers to make sure the text buffer gets updated.
                If draderexTextBuffer <> strDraderexTextBuffer Then
                    ' The buffer differs from Text whenever a code is shorter than
                    ' draderexCodeSelectionLength. With length 3, Text "A BC" gives buffer "A  BC".
                    MapTextBuffer = False
                    draderexTextBuffer = strDraderexTextBuffer
                End If

                '/ because the draderexTextBuffer is changed directly.
                draderexFieldChanged = True

            End If

        Catch exc As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupTextBox.OnTextChanged.", exc)
        End Try
    End Sub

    ''' <summary>
    ''' Count and length are checked only for required multiple-selection fields. Checking stops at
    ''' the first bad code and puts its 1-based number in garreFenString. If an exception is
    ''' caught, it is shown and the field still passes.
    ''' </summary>
    Protected Overrides Function Validate() As Boolean
        If Not MyBase.Validate Then Return False

        Dim idx As Integer
        Dim intCodesEntered As Integer = 0
        Dim strText As String
        Dim strArray As String()

        Try

            If mblnMultipleSelection Then
                If draderexFieldType = draderexFieldTypes.ftRequired Then
                    strText = Text.Trim
                    If strText.Equals(String.Empty) = False Then
                        ' Runs of spaces give empty entries here. These are skipped and not
                        ' counted.
                        strArray = strText.Split(" "c)

                        For Each l_str As String In strArray
                            If l_str.Equals(String.Empty) = False Then

                                intCodesEntered += 1
                                If intCodesEntered > draderexMaxCodeSelections Then
                                    garreFenString = "Code entry #" & intCodesEntered & " exceeds the maximum allowable number of codes which is currently " & draderexMaxCodeSelections
                                    draderexHasError = True
                                    Return False

                                Else
                                    idx = l_str.Length
                                    If idx > draderexCodeSelectionLength Then
                                        garreFenString = "Code entry #" & intCodesEntered & " exceeds the maximum allowable length for a code which is currently " & draderexCodeSelectionLength
                                        draderexHasError = True
                                        Return False
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Catch exc As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexLookupTextBox.Validate.", exc)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Input comes from FormatForText, so runs of spaces are already collapsed and no code is
    ''' longer than draderexCodeSelectionLength. PadRight does not truncate, so a longer code would
    ''' shift every later slot. TrimEnd drops only the padding of the last code.
    ''' </summary>
    Private Function FormatForDraderexTextBuffer(ByVal Str As String) As String
        Dim strDraderexTextBuffer As String
        Dim sbDraderexTextBuffer As New StringBuilder
        Dim strArray As String()
        Dim idx As Integer

        Try
            strArray = Str.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            For idx = 0 To strArray.Length - 1
                sbDraderexTextBuffer.Append(strArray(idx).PadRight(draderexCodeSelectionLength, Chr(Keys.Space)))
            Next

            strDraderexTextBuffer = sbDraderexTextBuffer.ToString.TrimEnd

        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in FormatForDraderexTextBuffer.", exc)
        End Try

        Return strDraderexTextBuffer
    End Function

    ''' <summary>
    ''' Rewrites Str so runs of spaces become one space and any run longer than
    ''' draderexCodeSelectionLength is cut into chunks of that length. A chunk that fills the length
    ''' gets a trailing space, so finishing a code moves on to the next one. Example, length 2:
    ''' "ABCD E" gives "AB CD E", and "ABCD" gives "AB CD ". Needs a positive
    ''' draderexCodeSelectionLength, since with zero idx never advances.
    ''' </summary>
    Private Function FormatForText(ByVal Str As String) As String
        Dim idx As Integer
        Dim endPos As Integer
        Dim strText As String
        Dim blnDone As Boolean

        Try

            idx = 0
            Do
                endPos = Str.IndexOf(Chr(Keys.Space), idx)
                If endPos > idx + draderexCodeSelectionLength Then
                    strText &= Str.Substring(idx, draderexCodeSelectionLength) & Chr(Keys.Space)
                    idx = FindNextNonSpaceChar(Str, idx + draderexCodeSelectionLength)
                Else
                    If endPos > -1 Then
                        strText &= Str.Substring(idx, endPos - idx) & Chr(Keys.Space)
                        idx = FindNextNonSpaceChar(Str, endPos)
                    Else
                        If Str.Length - idx >= draderexCodeSelectionLength Then
                            strText &= Str.Substring(idx, draderexCodeSelectionLength) & Chr(Keys.Space)
                            idx = FindNextNonSpaceChar(Str, idx + draderexCodeSelectionLength)
                        Else
                            '/ Add the remaining chars and break from the loop...done.
                            strText &= Str.Substring(idx)
                            blnDone = True
                        End If
                    End If
                End If

            Loop Until blnDone

            Return strText

        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in FormatForText.", exc)
        End Try

    End Function

    ''' <summary>
    ''' Returns the string length when no non-space character remains. FormatForText then takes that
    ''' as the end of the string.
    ''' </summary>
    Private Function FindNextNonSpaceChar(ByVal strToSearch As String, ByVal startPos As Integer) As Integer
        Dim idx As Integer

        For idx = startPos To strToSearch.Length - 1
            If strToSearch.Substring(idx, 1) <> Chr(Keys.Space) Then Return idx
        Next
        Return strToSearch.Length
    End Function

#End Region

End Class

''' <summary>
''' Menu strip whose key preprocessing leaves Ctrl+Tab and Ctrl+Shift+Tab unhandled.
''' </summary>
Public Class draderexMenuStrip
    Inherits MenuStrip

#Region " Private Procedures "

    '/ Used to eliminate a sound when tab is clicked
    Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
        Dim intKeyId As Integer

        Try
            ' &H100 is WM_KEYDOWN. Other messages go straight to the base.
            If msg.Msg = &H100 Then
                intKeyId = msg.WParam.ToInt32

                If intKeyId = Keys.Tab Then
                    '/ shift-tab...
                    If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            Return False
                        Else
                            Return False
                        End If
                    End If
                End If
            Else
                Return MyBase.PreProcessMessage(msg)
            End If

            Return MyBase.PreProcessMessage(msg)

        Catch exc As Exception
            ' After the error is shown, the function returns False.
            GarreFenDlg.ShowError("An exception occurred in draderexMenuStrip.PreProcessMessage.", exc)
        End Try
    End Function
#End Region

End Class
