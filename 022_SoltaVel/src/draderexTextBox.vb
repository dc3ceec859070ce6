Imports System.ComponentModel
Imports Draderex.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' The toolbox icon comes from a resource named TextBox.bmp found relative to this type; the class
''' implements iDraderexBufferControl so form code can read and set buffer, length, field type and
''' validation state through the interface, and ICloneable for a shallow copy.
''' </summary>
<ToolboxBitmap(GetType(draderexTextBox), "TextBox.bmp")> _
Public Class draderexTextBox
    Implements iDraderexBufferControl
    Implements ICloneable

    ''' <summary>
    ''' Layout of the shared mTextBoxOptions: blnAutoTab lets a full field raise AutoTab,
    ''' blnSelectOn makes OnEnter select the text up to its trailing spaces, and blnInsertMode makes
    ''' GetInputType return Insert. All three start as False, so a box starts in overtype mode with
    ''' no auto-tab and no selection on entry.
    ''' </summary>
    Public Structure draderexTextBoxOptions
        Dim blnAutoTab As Boolean
        Dim blnSelectOn As Boolean
        Dim blnInsertMode As Boolean
    End Structure

    ''' <summary>
    ''' Text as it was before the last edit made in OnKeyPress or DoPaste's caller, or when the box
    ''' was entered (OnEnter); the Ctrl+Z path in OnKeyPress writes it back into Text.
    ''' </summary>
    Private mOldText As String

#Region "Events added to parent TextBox Class"

    ''' <summary>
    ''' Raised by CheckAutoEnterAutoTab when an auto-enter field becomes complete, by OnTextChanged
    ''' for the two subclass type names it checks, and on demand through AutoEnterRaiseEvent.
    ''' </summary>
    Public Event AutoEnter(ByVal e As amsAutoEventArgs)
    ''' <summary>
    ''' Raised by CheckAutoEnterAutoTab when a full field has the shared auto-tab option on but not
    ''' auto-enter, and directly by AutoTabRaiseEvent and AutoCompleteAutoTab.
    ''' </summary>
    Public Event AutoTab(ByVal e As amsAutoEventArgs)
    Public Event ClearFieldsFromThisField(ByVal draderexTxtBox As draderexTextBox)

#End Region

    ''' <summary>
    ''' Chosen by GetInputType from the shared insert-mode flag; it decides whether GetPreviewText
    ''' pushes text to the right or replaces the character at the caret, and whether CreateCaret
    ''' draws a thin bar or a character-wide block.
    ''' </summary>
    Public Enum InputType
        Insert = 1
        Overtype = 2
    End Enum

    ' Keep track of the pending deadkey, if any
    '------------------------------------------
    Private mDeadKeyCode As DeadKeyType

    ''' <summary>
    ''' Set by ProcessCmdKey when one of the recognised Ctrl or Ctrl+Shift combinations is pressed,
    ''' and read by the next OnKeyPress, which passes the typed character through DeadKey.MapChar.
    ''' </summary>
    Public Enum DeadKeyType
        None                ' no pending deadkey
        CtlAccentGrave      ' Ctrl+`

        CtlApostrophe       ' Ctrl+'

        CtlShftCaret        ' Ctrl+Shft+6

        CtlShftTilde        ' Ctrl+Shft+` (accent grave)

        CtlShftColon        ' Ctrl+Shft+:

        CtlShftAtSign       ' Ctrl+Shft+2

        CtlShftAmpersand    ' Ctrl+Shft+7

        CtlComma            ' Ctrl+,

        CtlSlash            ' Ctrl+/

        ''' <summary>
        ''' Any key pressed while Alt, Ctrl and Shift are all held sets this state; ProcessCmdKey
        ''' does not look at which key it was.
        ''' </summary>
        AltCtlShft          ' Alt+Ctrl+Shft+?
    End Enum

#Region "draderexTextboxOptions property fields"

    ''' <summary>
    ''' Shared: one set of options applies to every draderexTextBox in the process. Changing
    ''' insert mode, auto-tab or select-on-enter affects all of them.
    ''' </summary>
    Public Shared mTextBoxOptions As draderexTextBoxOptions

#End Region

    ''' <summary>
    ''' Maps one letter to an accented or special character for a given dead-key state. OnKeyPress
    ''' creates a new instance for every keystroke, so mMappedChar always starts at the default Char
    ''' value (code 0).
    ''' </summary>
    Private Class DeadKey

        Private mMappedChar As Char
        Public ReadOnly Property MappedChar() As Char
            Get
                Return mMappedChar
            End Get
        End Property

        ''' <summary>
        ''' Each mapping adds a fixed offset to the letter's Asc code and converts back with Chr,
        ''' both of which use the system ANSI code page, so results depend on that page. Where upper
        ''' and lower case share one Case line they share one offset. A letter without a mapping
        ''' leaves mMappedChar unchanged, so the default Char comes back; OnKeyPress then drops it
        ''' as non-printable unless draderexAllowNonPrintableChars is set.
        ''' </summary>
        Public Function MapChar(ByVal charToMap As Char, ByVal mapTo As DeadKeyType) As Char

            Select Case mapTo
                Case DeadKeyType.CtlAccentGrave
                    Select Case charToMap
                        ' A, E, I, O, U ==> À, È, Ì, Ò, Ù
                        Case "A"c, "a"c
                            ' Worked numbers: 'a' has Asc 97 and 97 + 127 = 224, while 'A' has Asc
                            ' 65 and 65 + 127 = 192; the same offset serves both because the plain
                            ' letters are also 32 apart.
                            mMappedChar = Chr(Asc(charToMap) + 127) ' À, à
                        Case "E"c, "e"c
                            mMappedChar = Chr(Asc(charToMap) + 131) ' È, è
                        Case "I"c, "i"c
                            mMappedChar = Chr(Asc(charToMap) + 131) ' Ì, ì
                        Case "O"c, "o"c
                            mMappedChar = Chr(Asc(charToMap) + 131) ' Ò, ò
                        Case "U"c, "u"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' Ù, ù

                        Case Else
                            ' don't do anything unless A, E, I, O, or U 
                            ' (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                Case DeadKeyType.CtlApostrophe
                    Select Case charToMap
                        ' A, E, I, O, U, D ==> Á, É, Í, Ó, Ú, Ð
                        Case "A"c, "a"c
                            mMappedChar = Chr(Asc(charToMap) + 128) ' Á, á
                        Case "E"c, "e"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' É, é
                        Case "I"c, "i"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' Í, í
                        Case "O"c, "o"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' Ó, ó
                        Case "U"c, "u"c
                            mMappedChar = Chr(Asc(charToMap) + 133) ' Ú, ú
                        Case "D"c, "d"c
                            mMappedChar = Chr(Asc(charToMap) + 140) ' Ð, ð

                        Case Else
                            ' don't do anything unless A, E, I, O, U or D 
                            ' (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                Case DeadKeyType.CtlShftCaret
                    Select Case charToMap
                        ' A, E, I, O, U ==> Â, Ê, Î, Ô, Û
                        Case "A"c, "a"c
                            mMappedChar = Chr(Asc(charToMap) + 129) ' Â, â
                        Case "E"c, "e"c
                            mMappedChar = Chr(Asc(charToMap) + 133) ' Ê, ê
                        Case "I"c, "i"c
                            mMappedChar = Chr(Asc(charToMap) + 133) ' Î, î
                        Case "O"c, "o"c
                            mMappedChar = Chr(Asc(charToMap) + 133) ' Ô, ô
                        Case "U"c, "u"c
                            mMappedChar = Chr(Asc(charToMap) + 134) ' Û, û

                        Case Else
                            ' don't do anything unless A, E, I, O or U 
                            ' (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                Case DeadKeyType.CtlShftTilde
                    Select Case charToMap
                        Case "a"c, "A"c
                            mMappedChar = Chr(Asc(charToMap) + 130) ' a,A -> ã, Ã
                        Case "n"c, "N"c
                            mMappedChar = Chr(Asc(charToMap) + 131) ' n,N -> ñ, Ñ
                        Case "o"c, "O"c
                            mMappedChar = Chr(Asc(charToMap) + 134) ' o,O -> õ, Õ
                        Case Else
                            ' don't do anything unless A, N, or O (upper or lower case only)
                    End Select
                Case DeadKeyType.CtlShftColon
                    Select Case charToMap
                        ' A, E, I, O, U ==> Ä, Ë, Ï, Ö, Ü
                        Case "A"c, "a"c
                            mMappedChar = Chr(Asc(charToMap) + 131) ' Ä, ä
                        Case "E"c, "e"c
                            mMappedChar = Chr(Asc(charToMap) + 134) ' Ë, ë
                        Case "I"c, "i"c
                            mMappedChar = Chr(Asc(charToMap) + 134) ' Ï, ï
                        Case "O"c, "o"c
                            mMappedChar = Chr(Asc(charToMap) + 135) ' Ö, ö
                        Case "U"c, "u"c
                            mMappedChar = Chr(Asc(charToMap) + 135) ' Ü, ü

                        Case Else
                            ' don't do anything unless A, E, I, O or U 
                            ' (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                Case DeadKeyType.CtlShftAtSign
                    Select Case charToMap
                        Case "a"c, "A"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' a, A -> å, Å
                        Case Else
                            ' don't do anything unless A (upper or lower case only)
                    End Select
                Case DeadKeyType.CtlShftAmpersand
                    Select Case charToMap
                        Case "a"c, "A"c
                            mMappedChar = Chr(Asc(charToMap) + 133) ' æ (a ae ligature), Æ (AE ligature)
                        ' The two cases of o use different offsets: 'o' (111) + 45 gives 156 and
                        ' 'O' (79) + 61 gives 140, so here the results are 16 apart rather than
                        ' the 32 between the plain letters, and one offset could not produce both.
                        Case "o"c
                            mMappedChar = Chr(Asc(charToMap) + 45)  ' œ (oe ligature)
                        Case "O"c
                            mMappedChar = Chr(Asc(charToMap) + 61)  ' Œ (OE ligature)
                        ' Only lowercase s is mapped; uppercase S falls to Case Else and yields
                        ' the default Char.
                        Case "s"c
                            mMappedChar = Chr(Asc(charToMap) + 108) ' ß = Eszett (sharp s)
                        Case Else
                            ' don't do anything unless A, O or s
                    End Select
                Case DeadKeyType.CtlComma
                    Select Case charToMap
                        ' c ==> ç
                        Case "c"c, "C"c
                            mMappedChar = Chr(Asc(charToMap) + 132) ' ç, Ç

                        Case Else
                            ' don't do anything unless c (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                Case DeadKeyType.CtlSlash
                    Select Case charToMap
                        ' o, O ==> ø, Ø
                        Case "o"c, "O"c
                            mMappedChar = Chr(Asc(charToMap) + 137) ' ø or Ø (with slash through it)

                        Case Else
                            ' don't do anything unless O (upper or lower case only)
                            '--------------------------------------------------
                    End Select
                ' Worked numbers: '?' (63) + 128 gives 191 and '!' (33) + 128 gives 161.
                Case DeadKeyType.AltCtlShft
                    Select Case charToMap
                        Case "?"c
                            mMappedChar = Chr(Asc(charToMap) + 128) '  ¿ (inverted ?)
                        Case "!"c
                            mMappedChar = Chr(Asc(charToMap) + 128) '  ¡ (inverted !)
                        Case Else
                            ' don't do anything
                    End Select
            End Select

            Return mMappedChar

        End Function
    End Class

    ''' <summary>
    ''' Caret position expected after the last accepted keystroke, set in OnKeyPress to the
    ''' selection start plus one. CanAutoExit compares it with Text.Length to tell whether the
    ''' keystroke that filled the field was typed at its end.
    ''' </summary>
    Protected mintPendingStartSelection As Integer = 0
#Region "Font Variables"
    ''' <summary>
    ''' Font to put back when draderexLargerFont is switched off at design time; at runtime
    ''' OnFontChanged overwrites it with every new font.
    ''' </summary>
    Private mOriginalFont As Font
    ''' <summary>
    ''' True only while code itself sets Text (buffer setter) or the width (draderexLength setter).
    ''' OnResize then skips recomputing draderexLength from the width, and CheckAutoEnterAutoTab
    ''' skips copying Text into the buffer.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean = False
#End Region

#Region "Caret Variables"

    ''' <summary>
    ''' Set in OnGotFocus and cleared in OnLostFocus; UpdateCaret and CheckAutoEnterAutoTab do
    ''' nothing while it is False.
    ''' </summary>
    Private mblnHasFocus As Boolean = False
    ''' <summary>
    ''' Caret object created by CreateCaret and disposed by DestroyCaret or OnLostFocus;
    ''' CaretAtTopOrBottomOfText reads its position and expects it to exist.
    ''' </summary>
    Private mCaret As Caret

#End Region

#Region " Cut/Copy/Paste/Undo "

    ' Track the selection and the cut/copy/paste/undo keystrokes
    ' so that OnKeyPress can complete the operation.
    Private mSavedSelectionStart As Integer
    ''' <summary>
    ''' Selection saved after each handled keystroke, after a paste or undo, and just before
    ''' OnTextChanged raises AutoEnter, so RestoreSelectionStartAndLength can put it back after
    ''' outside code moved it.
    ''' </summary>
    Private mSavedSelectionLength As Integer
    ''' <summary>
    ''' Set in OnKeyDown for Ctrl+C, V, X or Z. It is cleared by the next OnKeyPress, which finishes
    ''' a pending paste or undo and then skips normal typing, or by OnKeyUp for C.
    ''' </summary>
    Private mCutCopyPasteUndo As Boolean
    ''' <summary>
    ''' mblnPaste and mblnUndo say which operation the next OnKeyPress must complete; OnKeyPress
    ''' resets each one only inside the branch that handles it.
    ''' </summary>
    Private mblnPaste As Boolean = False
    Private mblnUndo As Boolean

#End Region

    ''' <summary>Gets a value indicating whether or not a ctrl-C, X, V or Z keystroke
    ''' happened prior to a Cut, Copy, Paste, or Undo operation.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CutCopyPasteUndo() As Boolean
        Get
            Return mCutCopyPasteUndo
        End Get
    End Property


    ''' <summary>
    ''' Sets the field defaults: in the buffer, enhancement "HI", length 10, empty data source,
    ''' rules, name, keyable screens and error text, and a context menu of this control's own type.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'when not in run mode, exposed properties have no effect, so use a
        'DesignMode conditional for properties like Margin.All which exhibit
        'the wrong default design mode behavior.
        If DesignMode AndAlso Margin.All = 3 Then Margin = New Padding(1)

        ' Double buffering and painting only in WM_PAINT cut flicker while text and the custom
        ' caret are redrawn.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        mInBuffer = True

        draderexDataSource = ""
        draderexEditRules = ""
        draderexEnhancement = "HI"
        garreFenString = ""
        draderexLength = 10
        ' The MaxLength override further down ignores assignments, so this line changes nothing;
        ' the limit that typing and paste obey comes from EffectiveMaxLength.
        MaxLength = 10
        draderexName = ""
        draderexKeyableScreens = ""
        ' Each box gets its own CtxMenu; the menu finds its box through SourceControl when it
        ' opens.
        ContextMenu = New CtxMenu

    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property BorderRemovedAtRuntime As Boolean

    Protected mblnMapTextBuffer As Boolean = True

    ''' <summary>
    ''' When True (the default) Text and draderexTextBuffer are kept equal in both directions. When
    ''' False the buffer is independent, except that setting it to an empty string also clears Text,
    ''' and EffectiveMaxLength uses draderexLength instead of draderexMaxLength.
    ''' </summary>
    <Description("Map draderexTextBuffer to Text."), Browsable(False), DefaultValue(True)> _
    Public Property MapTextBuffer() As Boolean
        Get
            Return mblnMapTextBuffer
        End Get
        Set(ByVal Value As Boolean)
            mblnMapTextBuffer = Value
        End Set
    End Property

    <Browsable(True), DefaultValue(False), Description("Allow AutoComplete for this field?")> _
    Public Property AutoComplete() As Boolean
        Get
            Return mAutoComplete
        End Get
        Set(ByVal Value As Boolean)
            mAutoComplete = Value
        End Set
    End Property

#Region "Datatype Rules"

    ''' <summary>
    ''' True after OnKeyPress rejected a keystroke because ValidatePreviewText returned False; each
    ''' later keystroke that gets past the read-only and clipboard checks sets it back to False.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property InputError() As Boolean
        Get
            Return mInputError
        End Get
    End Property

#End Region

#Region "Browsable properties"

    ''' <summary>
    ''' Shadowed so the designer serializes the font's content; reads and writes go straight to the
    ''' base Font.
    ''' </summary>
    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Shadows Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
        End Set
    End Property

    <Browsable(True)> _
    Public Shadows Property BorderStyle() As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            Try
                ' Setting the same style does nothing. For a real change the text is saved first
                ' and written back afterwards, so it is the same after the new style is applied.
                If Not MyBase.BorderStyle.Equals(Value) Then
                    Dim sSaveText As String = Text
                    MyBase.BorderStyle = Value
                    Text = sSaveText
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in draderexTextBox:BorderStyle", ex)
            End Try
        End Set
    End Property

    <Browsable(False), DefaultValue(False)> _
    Public Shadows Property AcceptsReturn() As Boolean
        Get
            Return MyBase.AcceptsReturn
        End Get
        Set(ByVal Value As Boolean)
            MyBase.AcceptsReturn = Value
        End Set
    End Property
    <Browsable(False), DefaultValue(False)> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            MyBase.AutoSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Protected Shadows hides Text from callers that hold an draderexTextBox reference; they
    ''' use draderexTextBuffer. A caller that holds a TextBox reference still reaches the base
    ''' Text.
    ''' </summary>
    <Browsable(False), DefaultValue("")> _
    Protected Shadows Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Shadows Property Size() As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal Value As System.Drawing.Size)
            MyBase.Size = Value
        End Set
    End Property


    ''' <summary>
    ''' Tells whether Up or Down should leave this box for form navigation (True) or stay inside it
    ''' (False). Single-line boxes, multiline boxes with no lines, and any key other than Up or Down
    ''' give True. In a multiline box Up gives True only when the caret is on the top visual line
    ''' and Down only when it is on the bottom one. After an exception the error is shown and the
    ''' Boolean default False is returned.
    ''' </summary>
    Public ReadOnly Property CanProcessUpOrDownKey(ByVal key As Keys) As Boolean
        Get
            Try
                ' A single line textbox always lets the form process up/down keys.
                If Not Multiline Then
                    Return True ' allow up/down processing
                End If

                Dim blnUpKeyPressed As Boolean = key.Equals(Keys.Up)
                Dim blnDownKeyPressed As Boolean = key.Equals(Keys.Down)
                If blnUpKeyPressed Or blnDownKeyPressed Then
                    If (Lines Is Nothing) OrElse (Lines.Length = 0) Then
                        Return True ' allow up/down processing
                    End If

                    Dim intLastLine As Integer = Lines.Length - 1
                    Dim intLineLengths(intLastLine) As Integer
                    Dim intLineStart(intLastLine) As Integer
                    Dim intLine As Integer
                    Dim intAtLinesIndex As Integer

                    For intLine = 0 To intLastLine
                        ' Save the length of this line. Every line but the
                        ' last one ends with a CrLf, so add 2 chars for it.
                        '---------------------------------------------------
                        intLineLengths(intLine) = Lines(intLine).Length

                        If intLine < intLastLine Then
                            intLineLengths(intLine) += 2
                        End If

                        If intLine = 0 Then
                            ' Up-arrow on the first line: let the form process it
                            ' when the caret is already on the top line of the text.
                            '-----------------------------------------------------------------------
                            intLineStart(0) = 0

                            ' SelectionStart within the first logical line is only a first test;
                            ' that line can wrap over several visual lines, so the caret's Y must
                            ' also match the Y of position 0.
                            If blnUpKeyPressed And SelectionStart <= intLineLengths(0) Then
                                If CaretAtTopOrBottomOfText(True) Then
                                    Return True ' allow at field level
                                End If

                            End If
                        Else
                            If intLine = intLastLine Then
                                If Lines(intLine).IndexOf(ControlChars.CrLf) >= 0 Then
                                    intLineLengths(intLine) += 2
                                End If
                            End If

                            ' Start position of this line.
                            '---------------------------------------------------------------
                            intLineStart(intLine) = intLineStart(intLine - 1) + intLineLengths(intLine - 1)
                        End If

                        ' Remember the line that holds the current selection start.
                        '-------------------------------------------------------------------
                        If SelectionStart >= intLineStart(intLine) Then intAtLinesIndex = intLine
                    Next

                    ' Down-arrow on the last line: let the form process it.
                    '--------------------------------------------------------------------
                    If blnDownKeyPressed AndAlso intAtLinesIndex = intLastLine Then
                        ' The last logical line can wrap too, so Down only leaves the box when the
                        ' caret already shares its Y with the end of the text.
                        If CaretAtTopOrBottomOfText(False) Then
                            Return True
                        End If
                    End If
                Else
                    Return True 'some other processing
                End If
                Return False  'draderexControl.OnKeyDown should process!
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in draderexTextBox:CanProcessUpOrDownKey", ex)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Compares the caret's screen Y with the Y at position 0 (top) or at the end of the text
    ''' (bottom). The selection is moved temporarily and then restored. The caret must already
    ''' exist, which is the case after the control gets focus.
    ''' </summary>
    Private Function CaretAtTopOrBottomOfText(ByVal blnCheckTopOfText As Boolean) As Boolean

        ' mCaret must exist here, which is the case after OnGotFocus has created it.
        Dim mPointSaved As Point = mCaret.GetPosition
        Dim mPointCompare As Point
        Dim intSaveSelStart As Integer = SelectionStart
        Dim intSaveSelLength As Integer = SelectionLength

        ' Moving SelectionStart moves the caret, so reading the caret position straight after
        ' gives the Y of the top or the end; start and length are restored before the comparison,
        ' so the user's selection is unchanged.
        If blnCheckTopOfText Then
            SelectionStart = 0
        Else
            SelectionStart = Text.Length
        End If
        mPointCompare = mCaret.GetPosition
        SelectionStart = intSaveSelStart
        SelectionLength = intSaveSelLength

        ' Only Y is compared, so any caret position along the same visual line counts as being on
        ' it.
        If mPointSaved.Y = mPointCompare.Y Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region "Data Validation Variables"

    Private mAutoComplete As Boolean
    Private mInputError As Boolean
    Private mDataType As Main.draderexDataTypes
    Private mDateSeparator As Main.draderexDateSeparator
    Private mFieldType As Main.draderexFieldTypes
    Private mEditRules As Object

    ''' <summary>
    ''' When True, CheckAutoEnterAutoTab raises AutoEnter instead of AutoTab for a complete field,
    ''' even if the shared auto-tab option is off.
    ''' </summary>
    Protected mAutoEnterField As Boolean

    Public Property draderexDataType() As Main.draderexDataTypes
        Get
            Return mDataType
        End Get
        Set(ByVal Value As Main.draderexDataTypes)
            mDataType = Value
        End Set
    End Property

    Public Property draderexDateSeparator() As Main.draderexDateSeparator
        Get
            Return mDateSeparator
        End Get
        Set(ByVal Value As Main.draderexDateSeparator)
            mDateSeparator = Value
        End Set
    End Property

    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    ''' <summary>
    ''' Edited in the designer through EditRulesEditor; stored as an Object and not read anywhere in
    ''' this class.
    ''' </summary>
    <Description("This property contains the Processing Specs from the HP FormSpec file."), _
    Editor(GetType(EditRulesEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property draderexEditRules() As Object
        Get
            Return mEditRules
        End Get
        Set(ByVal Value As Object)
            mEditRules = Value
        End Set
    End Property

    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property


#End Region

#Region "Display Attribute Variables"

    Private mEnhancement As String
    Private mFieldPosition As Integer

    ''' <summary>
    ''' A design-time set also stores the value as draderexOriginalEnhancement, so the designed
    ''' value is kept apart from any change made at runtime.
    ''' </summary>
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
            If DesignMode Then draderexOriginalEnhancement = Value
        End Set
    End Property

    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

#End Region

#Region "draderexFormDesigner Variables"

    ' draderexControl for the textbox data model:
    Protected mTextBuffer As String   ' holds the data as would be seen in an HP TextBox, regardless of mapTextBuffer

    ''' <summary>
    ''' With mapping on, Text is set to the same value and the OnTextChanged that follows finds the
    ''' two equal and does not copy back. With mapping off, a non-empty value changes only the
    ''' buffer and an empty one also clears Text; Nothing changes only the buffer.
    ''' mblnProgrammaticChange is True only while Text is being assigned here.
    ''' </summary>
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value
            mblnProgrammaticChange = True

            If mblnMapTextBuffer = True Then
                ' the control 'Text' property must be the same as the draderexTextBuffer property.
                Text = Value
            ElseIf Not IsNothing(Value) AndAlso Value.Equals(String.Empty) Then
                Text = Value
            End If

            mblnProgrammaticChange = False
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property
    Private mColumn As Integer


    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Private mName As String


    ''' <summary>
    ''' A value of -9999 makes OnTextChanged return at once, so it neither raises the base
    ''' TextChanged event nor sets draderexFieldChanged or syncs the buffer.
    ''' </summary>
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property
    Private mNumber As Integer


    ''' <summary>
    ''' Design-time bounds, written while in design mode by OnLocationChanged, OnResize,
    ''' SetWidthByLength and OnCreateControl.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property
    Private mOriginalDimensions As Rectangle

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property
    Private mRow As Integer

    ''' <summary>
    ''' At design time, once the control exists, setting the length resizes it through
    ''' SetWidthByLength; at runtime only the value is stored. The programmatic flag stops the
    ''' OnResize caused by the new width from computing a length back from it.
    ''' </summary>
    Public Overridable Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
            ' Ignore set 'length' at runtime
            If DesignMode And Created Then
                ' set the width in UI pixels
                mblnProgrammaticChange = True
                SetWidthByLength()
                mblnProgrammaticChange = False
            End If
        End Set
    End Property
    Protected mLength As Integer


    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property
    Private mInBuffer As Boolean = True


    ''' <summary>
    ''' OnTextChanged sets this to True on every text change, including changes made from code;
    ''' nothing in this class sets it back to False.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property
    Protected mFieldChanged As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    Private mHasError As Boolean

    <Browsable(True), Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property
    Private mKeyableScreens As String

    ''' <summary>
    ''' Separate from the base ReadOnly: OnKeyPress and the scrollbar rules follow [ReadOnly], while
    ''' the context menu greys its items from this property. A design-time set also records
    ''' draderexOriginalReadOnlyState.
    ''' </summary>
    Public Overridable Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mReadOnly = Value
            If DesignMode Then draderexOriginalReadOnlyState = Value
        End Set
    End Property
    Private mReadOnly As Boolean

    <Browsable(False)> _
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property
    Private mOriginalEnhancement As String

    <Browsable(False)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
    Private mOriginalReadOnlyState As Boolean

    ''' <summary>
    ''' When True, OnKeyPress skips IsValidDraderexChar and accepts any character; DoPaste still
    ''' filters through IsValidDraderexChar either way.
    ''' </summary>
    <Browsable(True), DefaultValue(False)> _
    Public Property draderexAllowNonPrintableChars() As Boolean
        Get
            Return mAllowNonPrintableChars
        End Get
        Set(ByVal value As Boolean)
            mAllowNonPrintableChars = value
        End Set
    End Property
    Private mAllowNonPrintableChars As Boolean

    ''' <summary>
    ''' Only acts in design mode. The first call remembers the current font, then True swaps in the
    ''' same face and style 3 points larger and False restores the remembered font; for example a
    ''' 9-point font becomes 12-point. At runtime only the flag is stored.
    ''' </summary>
    <Description("Set to True will cause the font size for this control to be 3 sizes larger than normal. Only available in Non-Legacy mode!"), _
     Browsable(True), DefaultValue(False)> _
    Public Property draderexLargerFont() As Boolean
        Get
            Return mLargerFont
        End Get
        Set(ByVal value As Boolean)
            Try
                mLargerFont = value
                If DesignMode Then
                    If mOriginalFont Is Nothing Then mOriginalFont = Font
                    If mLargerFont Then
                        Font = New Font(Font.Name, Font.Size + 3, Font.Style, GraphicsUnit.Point)
                    Else
                        Font = mOriginalFont
                    End If
                    Refresh()
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in draderexTextBox:draderexLargerFont", ex)
            End Try
        End Set
    End Property


    Private mLargerFont As Boolean

#End Region

#Region "            DRADEREX Conversion Stuff"

    ''' <summary>
    ''' Reads the shared option, so switching insert mode changes every box at its next keystroke or
    ''' caret rebuild.
    ''' </summary>
    Private Shared Function GetInputType() As InputType
        If mTextBoxOptions.blnInsertMode Then
            Return InputType.Insert
        Else
            Return InputType.Overtype
        End If
    End Function

    ''' <summary>Recreates the caret and makes it visible.</summary>
    ''' <remarks></remarks>
    Public Sub UpdateCaret()
        ' Without focus there is no caret to rebuild, so OnResize's runtime call does nothing for
        ' an unfocused box.
        Try
            If Not mblnHasFocus Then Exit Sub

            ' Destroy and reacreate the caret.
            DestroyCaret()
            CreateCaret()

            ' Re-show the caret.
            If Not mCaret Is Nothing Then mCaret.Show()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:UpdateCaret", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The caret is sized to the character it sits on and drawn in a shape that depends on the
    ''' input mode; if Create fails an exception is raised, shown by the Catch block and not passed
    ''' on.
    ''' </summary>
    Private Sub CreateCaret()
        Try

            Dim blnCreateSucceeded As Boolean
            Dim mMeasure As New Draderex.Utils.DRADEREXStringMeasurement
            Dim mChar As Char
            mMeasure.Control = Me

            ' The measured character is the one at SelectionStart, or an underscore at the end of
            ' the text or in an empty box. Example: for "AB" the caret is sized from "B" at
            ' position 1 and from "_" at position 2.
            If Text.Length > 0 Then
                If SelectionStart >= 0 Then
                    If SelectionStart = Text.Length Then
                        mChar = "_"c
                    Else
                        mChar = Text(SelectionStart)
                    End If
                Else : mChar = "_"c
                End If
            Else
                mChar = "_"c
            End If

            ' Replace carriage return chars w/ space chars (for Multiline draderexTextBox controls). 
            If mChar = vbCr Then mChar = " "c
            Dim mSize As Size = mMeasure.Measure(mChar.ToString)


            ' Create a new caret in Insert or Overtype mode.
            DestroyCaret()
            mCaret = New Caret(Me)

            ' Insert mode and multiline boxes get a 1-pixel bar as high as the character;
            ' single-line overtype gets a block as wide as the character, covering what the next
            ' keystroke will replace.
            If GetInputType() = InputType.Insert Then
                blnCreateSucceeded = mCaret.Create(IntPtr.Zero, 1, mSize.Height)
            Else
                If Multiline Then
                    blnCreateSucceeded = mCaret.Create(IntPtr.Zero, 1, mSize.Height)
                Else
                    blnCreateSucceeded = mCaret.Create(IntPtr.Zero, mSize.Width, mSize.Height)
                End If
            End If

            If Not blnCreateSucceeded Then
                Throw New ApplicationException("Failed to create caret.")
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:CreateCaret", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes and clears mCaret, so CreateCaret always starts with no caret; with no caret it
    ''' does nothing.
    ''' </summary>
    Private Sub DestroyCaret()
        If Not (IsNothing(mCaret)) Then
            mCaret.Dispose()
            mCaret = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Puts back the selection saved by the last handled keystroke, completed paste or undo, or by
    ''' OnTextChanged just before it raised AutoEnter.
    ''' </summary>
    Public Sub RestoreSelectionStartAndLength()
        SelectionStart = mSavedSelectionStart
        SelectionLength = mSavedSelectionLength
    End Sub

    ''' <summary>
    ''' Text changes made from code also set draderexFieldChanged.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Sets the FieldChanged flag and keeps the text buffer in step with the text
        Try
            ' The -9999 marker suppresses the base call as well, so TextChanged subscribers get no
            ' event for such a box.
            If draderexNumber = -9999 Then Exit Sub
            MyBase.OnTextChanged(e)
            draderexFieldChanged = True

            ' With mapping on, a user edit is copied into the buffer; the comparison skips the
            ' copy when the change came from the buffer setter, which already made the two equal.
            If mblnMapTextBuffer Then
                If Not mTextBuffer = Text Then
                    mTextBuffer = Text
                    ' Only a type named AMSTEXTBOX (any case) with a limit above 1 and auto-enter
                    ' on raises AutoEnter here, on each change that differs from the buffer;
                    ' draderexTextBox itself never matches. The selection is saved first so a
                    ' handler can restore it.
                    If EffectiveMaxLength() > 1 AndAlso draderexAutoEnterField AndAlso Me.GetType.Name.ToUpper = "AMSTEXTBOX" Then
                        mSavedSelectionLength = SelectionLength
                        mSavedSelectionStart = SelectionStart
                        RaiseEvent AutoEnter(New amsAutoEventArgs(Me))
                    End If
                End If
            End If

            ' A draderexPrintersTextBox with auto-enter raises AutoEnter on every text change,
            ' from typing or code, whether or not mapping is on.
            If Me.GetType.Name = "draderexPrintersTextBox" Then

                If draderexAutoEnterField Then RaiseEvent AutoEnter(New amsAutoEventArgs(Me))
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnTextChanged.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Called after each accepted keystroke and when a key meets a full field at its end. It
    ''' returns without action if the box has no focus or neither auto-enter nor shared auto-tab is
    ''' set; otherwise CanAutoExit decides whether the field is complete, and auto-enter takes
    ''' priority over auto-tab.
    ''' </summary>
    Private Sub CheckAutoEnterAutoTab()
        Try
            ' Text assigned through the draderexTextBuffer setter is already in the buffer, so
            ' the buffer is only copied from Text when the change did not come from that
            ' setter.
            If Not mblnProgrammaticChange AndAlso mblnMapTextBuffer Then mTextBuffer = Text

            If mblnHasFocus Then
                If mAutoEnterField OrElse mTextBoxOptions.blnAutoTab Then
                    If Me.CanAutoExit() Then
                        If Me.draderexAutoEnterField Then
                            RaiseEvent AutoEnter(New amsAutoEventArgs(Me))
                        ElseIf mTextBoxOptions.blnAutoTab Then
                            RaiseEvent AutoTab(New amsAutoEventArgs(Me))
                        Else
                            Beep()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:CheckAutoEnterTab", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Lets outside code raise AutoTab for this box; exceptions thrown by handlers are caught and
    ''' shown here rather than passed to the caller.
    ''' </summary>
    Public Sub AutoTabRaiseEvent()
        Try
            RaiseEvent AutoTab(New amsAutoEventArgs(Me))
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AutoTabRaiseEvent.", ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Same as AutoTabRaiseEvent but for AutoEnter; handler exceptions stop here too.
    ''' </summary>
    Public Sub AutoEnterRaiseEvent()
        Try
            RaiseEvent AutoEnter(New amsAutoEventArgs(Me))
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AutoEnterRaiseEvent.", ex)
        Finally
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' In design mode each move records the full bounds, size included, in
    ''' draderexOriginalDimensions.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        If DesignMode Then
            ' remember starting position of each control in the designform
            mOriginalDimensions.X = Left
            mOriginalDimensions.Y = Top
            mOriginalDimensions.Width = Width
            mOriginalDimensions.Height = Height
        End If

    End Sub

    ''' <summary>
    ''' At design time a resize made by the user recomputes draderexLength from the width, unless
    ''' code caused it (mblnProgrammaticChange) or the box has no parent yet; the bounds are
    ''' recorded in every case. At runtime the caret is rebuilt through UpdateCaret, which only acts
    ''' when the box has focus.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)

        MyBase.OnResize(e)
        Try
            If DesignMode And Created Then
                If Not mblnProgrammaticChange Then
                    ' don't do anything if we're being called while we are setting .Text or setting
                    ' other control properties in code
                    If Not (Me.Parent Is Nothing) Then
                        SetLengthByWidth()
                    End If
                End If
                ' remember starting position of each control in the designform
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            Else
                UpdateCaret()
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnResize.", ex)
        Finally
        End Try
    End Sub

#Region "Initializers"        
    ''' <summary>
    ''' Runs when the control is first created; OnReadOnlyChanged reapplies the same scrollbar rule
    ''' whenever ReadOnly changes later.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        ' Editable multiline textboxes get a vertical scrollbar.
        If Multiline AndAlso Not [ReadOnly] Then
            ScrollBars = ScrollBars.Vertical
        End If

        If DesignMode Then draderexOriginalDimensions = Bounds
    End Sub

    Protected Overrides Sub SetClientSizeCore(ByVal x As Integer, ByVal y As Integer)
        MyBase.SetClientSizeCore(x, y)
    End Sub

    Protected Overrides Sub OnBorderStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnBorderStyleChanged(e)
    End Sub

    ''' <summary>
    ''' Keeps the scrollbar rule in step with ReadOnly: a multiline box shows a vertical scrollbar
    ''' only while editable; single-line boxes are left alone.
    ''' </summary>
    Protected Overrides Sub OnReadOnlyChanged(ByVal e As System.EventArgs)
        MyBase.OnReadOnlyChanged(e)
        Try

            If Multiline Then
                If [ReadOnly] Then
                    ScrollBars = ScrollBars.None
                Else
                    ScrollBars = ScrollBars.Vertical
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnReadOnlyChanged.", ex)
        Finally
        End Try
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    ''' Reverse of SetWidthByLength: divides the client width, less 2 pixels when there is a border,
    ''' by the width of an underscore with integer division, dropping any partial character.
    ''' Example: 102 pixels and an 8-pixel underscore give (102 - 2) \ 8 = 12. A zero measured width
    ''' raises a division error, which is shown and leaves mLength unchanged.
    ''' </summary>
    Private Sub SetLengthByWidth()
        ' ensure that property mLength is set when control is resized in designer

        Dim mMeasure As Draderex.Utils.DRADEREXStringMeasurement
        Dim mSize As Size
        Try

            mMeasure = New Draderex.Utils.DRADEREXStringMeasurement
            mMeasure.Control = Me

            If Not mMeasure.Control Is Nothing Then
                mSize = mMeasure.Measure("_")
                If BorderStyle = BorderStyle.None Then
                    mLength = ClientSize.Width \ mSize.Width
                Else

                    mLength = (ClientSize.Width - 2) \ mSize.Width
                End If

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:SetLengthByWidth", ex)
        End Try
    End Sub

    Private Sub SetWidthByLength()

        ' Find the size of an "_" character in the current font and multiply the length
        ' property value by this width to get the control width in UI pixels. With a
        ' border, add 2 more pixels for the space just inside the borders.
        Dim mMeasure As Draderex.Utils.DRADEREXStringMeasurement
        Dim mSize As Size
        Try

            mMeasure = New Draderex.Utils.DRADEREXStringMeasurement
            mMeasure.Control = Me
            mSize = mMeasure.Measure("_")
            If BorderStyle = BorderStyle.None Then
                ' Example: length 10 with an 8-pixel underscore gives 80 pixels, or 82 with a
                ' border. The draderexLength setter calls this with mblnProgrammaticChange set, so
                ' this width change does not feed back into SetLengthByWidth.
                Width = mSize.Width * mLength
            Else
                Width = (mSize.Width * mLength) + 2
            End If
            If DesignMode Then
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            End If
            Refresh()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:SetWidthByLength", ex)
        End Try
    End Sub

#End Region

#Region "DataValidation Methods"

    <Browsable(False), DefaultValue(False)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
            MyBase.CausesValidation = Value
        End Set
    End Property

    ''' <summary>
    ''' The field is complete when Text is exactly at the limit and the last keystroke left the
    ''' caret at the end. Example: with a limit of 5, typing the fifth character at position 4 sets
    ''' mintPendingStartSelection to 5, equal to Text.Length, so the result is True. A limit above
    ''' 10 beeps and returns False instead, so only fields of up to 10 characters auto-exit.
    ''' </summary>
    Protected Overridable Function CanAutoExit() As Boolean
        ' can be overriden in derived classes

        If Text.Length = EffectiveMaxLength() AndAlso mintPendingStartSelection = Text.Length Then
            If EffectiveMaxLength() > 10 Then
                Beep()
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' A required field fails when its text is empty or only spaces. For example, "   " fails
    ''' and sets garreFenString. All other field types pass.
    ''' </summary>
    Protected Overridable Overloads Function Validate() As Boolean

        If draderexFieldType = Main.draderexFieldTypes.ftRequired Then
            If Text.Trim.Length = 0 Then
                ' The message stays in garreFenString for callers of draderexValidate; a later
                ' passing check does not clear it.
                garreFenString = "The required field is empty."
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If

    End Function

#End Region

#Region " iDraderexBufferControl Implementation "

    ''' <summary>
    ''' Raises ProcessControl with the control passed in, which need not be this box, and
    ''' UserAction.None; handler exceptions are shown and not passed on.
    ''' </summary>
    Public Sub ProcessControlBuffer(ByVal buffCtl As iDraderexBufferControl)

        Try
            RaiseEvent ProcessControl(buffCtl, iDraderexBufferControl.UserAction.None)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:ProcessControlBuffer", ex)
        Finally
        End Try
    End Sub

#End Region

#Region " ValidatePreviewText "

    ''' <summary>
    ''' The DateBox object overrides this function to 
    ''' do its own adjustments to the preview text.
    ''' </summary>
    ''' <param name="strPreviewText">The text to be validated.</param>
    ''' <param name="intSelectionStart">The selection start prior to the keystroke.</param>
    ''' <remarks>Called in OnKeyPress before setting SelectionStart.
    ''' The default adjustments applied to the preview text are none.</remarks>
    Protected Overridable Function ValidatePreviewText(ByRef strPreviewText As String, ByRef intSelectionStart As Integer) As Boolean
        ' Both arguments are ByRef, so an override can rewrite the preview and move the insertion
        ' point. OnKeyPress uses the returned start plus one as the new caret and, for single-line
        ' boxes, writes the returned preview into Text. Returning False makes OnKeyPress beep,
        ' drop the key and set InputError.
        ValidatePreviewText = True
    End Function

#End Region

#Region " UI Functions "

    ''' <summary>
    ''' Interface entry point for validation; it calls the overridable Validate, so a subclass's
    ''' rules apply.
    ''' </summary>
    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return Validate()
    End Function

#End Region
    ''' <summary>
    ''' Calls the base OnKeyDown directly, so this class's own OnKeyDown, which flags Ctrl+C/V/X/Z,
    ''' is skipped for keys passed in this way.
    ''' </summary>
    Public Sub TxtBoxKeyDown(e As KeyEventArgs)
        ' roll it up to BaseControl
        MyBase.OnKeyDown(e)
    End Sub
    ''' <summary>
    ''' Calls the base OnKeyUp directly, skipping this class's copy handling and overtype caret
    ''' rebuild.
    ''' </summary>
    Public Sub TxtBoxKeyUp(e As KeyEventArgs)
        ' roll it up to BaseControl
        MyBase.OnKeyUp(e)
    End Sub
    ''' <summary>
    ''' Runs the full overridden OnKeyPress, so a key passed from outside gets the same dead-key,
    ''' length, preview and auto-exit handling as a real keystroke; e.Handled then tells the caller
    ''' whether it was consumed.
    ''' </summary>
    Public Sub ValidateKeyPress(e As KeyPressEventArgs)
        Me.OnKeyPress(e)
    End Sub


    ''' <summary>
    ''' Does the editing itself for single-line boxes, writing Text and setting e.Handled so the
    ''' base control does not insert the character again. The steps run in a fixed order: pending
    ''' clipboard work, read-only, Enter, dead key, backspace, character filter, removal of selected
    ''' text, length check, preview and validation, then auto-exit.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim strPreviewText As String
        Dim strBefore As String
        Dim strAfter As String
        Dim intSelectionStart As Integer
        Dim eInputType As InputType = GetInputType()
        Dim cbOffset As Integer = 0
        Try
            ' Make sure we process the character.
            MyBase.OnKeyPress(e)
            If e.Handled Then Exit Sub

            ' Complete a pending cut, copy, paste or undo.
            If mCutCopyPasteUndo Then
                ' The flag is cleared first, so only the keypress straight after Ctrl+C/V/X/Z is
                ' treated as clipboard work; that keypress never reaches the typing steps below.
                mCutCopyPasteUndo = False

                ' Paste goes through DoPaste, which filters the clipboard text and enforces the
                ' length limit; the key is marked handled whether or not anything was pasted, so
                ' the control character itself is not inserted.
                If mblnPaste And Not [ReadOnly] Then
                    If DoPaste() Then
                        mblnPaste = False ' paste is now complete
                    End If
                    mblnPaste = False
                    e.Handled = True
                End If

                ' After the base Undo, Text is set back to mOldText, the text saved before the
                ' last edit here or on entry, while the caret position left by Undo is kept.
                If mblnUndo And Not [ReadOnly] Then
                    Undo()
                    intSelectionStart = SelectionStart
                    Text = mOldText
                    SelectionStart = intSelectionStart
                    mblnUndo = False
                    e.Handled = True
                End If

                ' Saved so RestoreSelectionStartAndLength reflects the result of the paste or
                ' undo.
                mSavedSelectionLength = SelectionLength
                mSavedSelectionStart = SelectionStart


                Exit Sub
            End If
            ' A read-only box swallows every character that is not part of a clipboard operation.
            If [ReadOnly] Then
                e.Handled = True
                Exit Sub
            End If

            mInputError = False

            ' ignore carriage return chars (ENTER keypress)
            If Asc(e.KeyChar) = 13 Then
                ' Enter is not marked handled, which leaves it to the base control.
                Exit Sub
            End If

            ' Process any pending deadkey.
            If mDeadKeyCode <> DeadKeyType.None Then
                ' The mapped character replaces the typed one before any other check, so it is
                ' filtered, length-checked and previewed like a normal key; an unmapped letter
                ' arrives here as the default Char.
                e.KeyChar = New DeadKey().MapChar(e.KeyChar, mDeadKeyCode)
                mDeadKeyCode = DeadKeyType.None
            End If

            ' Make sure we process a backspace.
            Select Case e.KeyChar
                Case ControlChars.Back
                    ' Backspace in a multiline box is left to the base control.
                    If Multiline Then Exit Sub

                    ' Single-line backspace is done here; Handled stops the base control from
                    ' deleting a second time.
                    e.Handled = True
                    intSelectionStart = SelectionStart

                    If intSelectionStart > 0 Then
                        If Multiline Then
                            If SelectionStart - 2 > 0 Then
                                If Text.Substring(SelectionStart - 2, 2).Equals(ControlChars.CrLf) Then
                                    cbOffset = 2
                                End If
                            End If
                            If cbOffset > 0 Then
                                strBefore = Text.Substring(0, intSelectionStart - cbOffset)
                            Else
                                strBefore = Text.Substring(0, intSelectionStart - 1)
                            End If
                            mOldText = Text
                            strAfter = Text.Substring(intSelectionStart)
                            Me.Text = strBefore & strAfter
                            If cbOffset > 0 Then
                                Me.SelectionStart = intSelectionStart - cbOffset
                            Else
                                Me.SelectionStart = intSelectionStart - 1
                            End If
                            ScrollToCaret()
                        ElseIf SelectionLength > 0 Then
                            ' With a selection, the selected text is removed. In overtype the part
                            ' before it is padded with spaces to the selection's end, so later
                            ' characters keep their columns. Example: "HELLO" with "EL" selected
                            ' gives "H  LO" in overtype and "HLO" in insert mode.
                            strBefore = Text.Substring(0, intSelectionStart)
                            If GetInputType() = InputType.Overtype Then strBefore = strBefore.PadRight(intSelectionStart + SelectionLength, " "c)
                            strAfter = Text.Substring(intSelectionStart + SelectionLength)
                            mOldText = Text
                            Me.Text = strBefore & strAfter
                            Me.SelectionStart = intSelectionStart
                        Else
                            ' With no selection, the character before the caret is removed in both
                            ' modes, so overtype backspace also shortens the text. Example: "ABC"
                            ' with the caret at 2 becomes "AC" with the caret at 1.
                            If GetInputType() = InputType.Overtype Then
                                strBefore = Text.Substring(0, intSelectionStart - 1)
                                strAfter = Text.Substring(intSelectionStart)
                            Else
                                strBefore = Text.Substring(0, intSelectionStart - 1)
                                strAfter = Text.Substring(intSelectionStart)
                            End If
                            mOldText = Text
                            Me.Text = strBefore & strAfter
                            Me.SelectionStart = intSelectionStart - 1
                        End If
                    Else
                        If Not Multiline Then       ' handle case where selection start is 0 but selection length > 0

                            ' At position 0 with a selection, overtype replaces it with as many
                            ' spaces and insert deletes it; the caret goes to 0 either way.
                            ' Example: "ABCD" with "AB" selected becomes "  CD" or "CD".
                            If SelectionStart = 0 And SelectionLength > 0 Then
                                If GetInputType() = InputType.Overtype Then
                                    strBefore = ""
                                    strBefore = strBefore.PadLeft(SelectionLength, " "c)
                                    strAfter = Text.Substring(SelectionLength)
                                    mOldText = Text
                                    Text = strBefore + strAfter
                                    SelectionStart = 0
                                Else ' insert mode
                                    mOldText = Text
                                    ' just delete the selected text
                                    Text = Text.Substring(SelectionLength)
                                    SelectionStart = 0
                                End If
                            End If
                        End If

                    End If

                    ' Saved after every backspace, even one that changed nothing, such as at
                    ' position 0 with no selection.
                    mSavedSelectionLength = SelectionLength
                    mSavedSelectionStart = SelectionStart
                    Exit Sub
            End Select

            ' Make sure we process a non-printable character.
            If Not draderexAllowNonPrintableChars Then
                ' Characters rejected by IsValidDraderexChar are swallowed here: control codes,
                ' the few excluded codes, and characters whose ANSI and Unicode codes differ.
                If Not IsValidDraderexChar(e.KeyChar) Then
                    e.Handled = True
                    Exit Sub
                End If
            End If

            ' Remove selected text.
            If SelectionLength > 0 Then
                ' Typing over a selection first deletes it in both modes, so the new character
                ' goes in at the selection start. When the whole text is selected strAfter stays
                ' Nothing, which the concatenation treats as an empty string.
                strBefore = Text.Substring(0, SelectionStart)
                If SelectionLength < Text.Length Then
                    If True Then
                        strAfter = Text.Substring(SelectionStart + SelectionLength)
                    Else
                        strAfter = Text.Substring(SelectionStart + SelectionLength - 1)
                    End If
                End If

                ' The text before the deletion is the undo target, since the following steps
                ' overwrite Text again.
                mOldText = Text
                Text = strBefore & strAfter
                SelectionStart = strBefore.Length

                If Multiline Then
                    ScrollToCaret()
                End If
            End If

            ' Make sure there is room for the character.
            If Text.Length >= EffectiveMaxLength() Then

                ' A full field with the caret at its end drops the character and gives auto-enter
                ' or auto-tab a chance instead.
                If SelectionStart = Text.Length Then
                    SelectionStart = Text.Length + 1
                    e.Handled = True
                    CheckAutoEnterAutoTab()
                    Exit Sub
                Else
                    ' With the caret inside a full single-line box the key goes on: overtype
                    ' replaces one character, and in insert mode GetPreviewText cuts the result
                    ' back to the limit, losing the last character. A full multiline box beeps and
                    ' refuses.
                    If Multiline Then
                        If True Then
                            e.Handled = True
                            Beep() : Exit Sub
                        End If
                    End If
                End If

            End If

            ' Preview the text.
            If Not Multiline Then strPreviewText = GetPreviewText(e.KeyChar, eInputType)

            ' Set the new selection start.
            intSelectionStart = SelectionStart

            ' Validate the preview text.
            If Not ValidatePreviewText(strPreviewText, intSelectionStart) Then
                Beep()
                e.Handled = True
                mInputError = True
                Exit Sub
            End If

            ' Save the text and selection start.
            mintPendingStartSelection = intSelectionStart + 1
            ' Single-line boxes write the preview themselves and mark the key handled; multiline
            ' boxes leave insertion to the base control and only update mintPendingStartSelection.
            ' Example: "ABC" with the caret at 1 and key X gives "AXBC" in insert or "AXC" in
            ' overtype, with the caret at 2.
            If Not Multiline Then
                mOldText = Text
                Text = strPreviewText
                SelectionStart = mintPendingStartSelection
                e.Handled = True
            End If

            ' A DateBox moves the cursor to the start once after it is entered.
            If TypeOf Me Is draderexDateBox Then
                Dim dtBox As draderexDateBox = Me
                If dtBox.MoveCursorTostart Then
                    dtBox.MoveCursorTostart = False ' tell self we're done 
                    SelectionStart = 0
                    SelectionLength = 0
                End If
            End If

            ' Check if we need to AutoTab or AutoEnter
            CheckAutoEnterAutoTab()

            mSavedSelectionLength = SelectionLength
            mSavedSelectionStart = SelectionStart

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:OnKeyPress", ex)
        Finally
            ' Cleared on every exit, early returns and errors included, so a dead key applies only
            ' to the keypress that follows it.
            mDeadKeyCode = DeadKeyType.None
        End Try
    End Sub

    ''' <summary>
    ''' Gives the length limit that typing and pasting enforce. Lookup boxes always use
    ''' draderexMaxLength. Other boxes use draderexMaxLength when Text is mapped to the buffer,
    ''' and draderexLength otherwise. After an error the function returns 0.
    ''' </summary>
    Private Function EffectiveMaxLength() As Integer
        Try
            If TypeOf Me Is draderexLookupTextBox Then Return draderexMaxLength
            Return CInt(IIf(mblnMapTextBuffer, draderexMaxLength, draderexLength))


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in EffectiveMaxLength.", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Filters the clipboard text to what this box accepts, then puts it in place of the selection.
    ''' Only a CR followed by LF and an LF preceded by CR survive, and only in a multiline box;
    ''' other characters go through IsValidDraderexChar. Returns True when Text was changed and
    ''' False when the clipboard had no text or the user refused a truncated paste.
    ''' </summary>
    Private Function DoPaste() As Boolean
        Try
            Dim dataObj As IDataObject = Clipboard.GetDataObject()
            ' GetData with autoconvert off returns Nothing when there is no plain text on the
            ' clipboard, and the method then reports that nothing was pasted.
            Dim objData As Object = dataObj.GetData(DataFormats.Text, False)
            If IsNothing(objData) Then
                Return False
            Else
                Dim strBefore As String
                Dim strAfter As String
                Dim strPasteData As String = DirectCast(objData, String)
                Dim strTotalText As String
                Dim charsForTextBoxType As Char()

                ' Converting the String to Char() gives its characters in order for the filtering
                ' loop.
                charsForTextBoxType = CType(strPasteData, Char())
                Dim strPasteOnly As String = ""
                Dim intPasteCharAsc As Integer
                Dim intCharPtr As Integer
                Dim intLastAsciiCode As Integer = charsForTextBoxType.Length - 1
                Dim chrOneChar As Char
                For intCharPtr = 0 To intLastAsciiCode
                    chrOneChar = charsForTextBoxType(intCharPtr)

                    intPasteCharAsc = Asc(chrOneChar)
                    Select Case intPasteCharAsc
                        Case 13
                            ' keep a carriage return only if followed by a line feed
                            If Multiline AndAlso intCharPtr < intLastAsciiCode AndAlso Asc(charsForTextBoxType(intCharPtr + 1)) = 10 Then
                                strPasteOnly &= chrOneChar
                            End If
                        Case 10
                            ' keep a line feed only if preceded by a carriage return
                            If Multiline AndAlso intCharPtr > 0 AndAlso Asc(charsForTextBoxType(intCharPtr - 1)) = 13 Then
                                strPasteOnly &= chrOneChar
                            End If
                        Case 9 ' (tab)
                            ' A tab becomes one space only when it is neither first nor last and
                            ' neither neighbour is a space; otherwise it disappears. Example: "A"
                            ' tab "B" gives "A B", while a leading tab is dropped.
                            If intCharPtr > 0 And intCharPtr < intLastAsciiCode Then
                                If Not charsForTextBoxType(intCharPtr - 1) = " "c And
                                    Not charsForTextBoxType(intCharPtr + 1) = " "c Then
                                    strPasteOnly &= " " ' Just log one space on paste
                                End If
                            End If
                        Case Else
                            If IsValidDraderexChar(chrOneChar) Then
                                strPasteOnly &= chrOneChar ' can be added to pastedata
                            End If

                    End Select

                Next intCharPtr
                ' The splice points come from the current selection, so pasted text replaces
                ' whatever is selected.
                strBefore = Text.Substring(0, SelectionStart)
                strAfter = Text.Substring(SelectionStart + SelectionLength)

                ' Trailing spaces after the insertion point are removed before the length check,
                ' so space padding does not count against the pasted text. Example: "AB" followed
                ' by four spaces, with the caret at 2 and "XY" pasted, gives "ABXY".
                strAfter = strAfter.TrimEnd()

                If strBefore Is Nothing Then strBefore = ""
                If strAfter Is Nothing Then strAfter = ""

                strTotalText = strBefore & strPasteOnly & strAfter

                Dim blnOkToInsert As Boolean
                ' Ask before pasting more text than the textbox can hold.
                If strTotalText.Length > EffectiveMaxLength() Then

                    ' Example: limit 10, text "ABCD" with the caret at the end and 8 filtered
                    ' characters pasted give 12, so the message reports 2 too many. Cutting the
                    ' combined text removes characters from its end first, so text after the caret
                    ' is lost before pasted text is.
                    If DevExpress.XtraEditors.XtraMessageBox.Show("The text you are attempting to paste is " & strTotalText.Length - EffectiveMaxLength() &
                        " chars longer than the allowed limit of '" & EffectiveMaxLength() & "' characters for this textbox." &
                        ControlChars.CrLf & "Would you like to paste what will fit?", "Pasting too much text!",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                        ' Answering Yes keeps only the first EffectiveMaxLength characters of
                        ' the combined text. Answering No leaves the text unchanged.
                        strTotalText = strTotalText.Substring(0, EffectiveMaxLength())
                        blnOkToInsert = True
                    End If
                Else
                    blnOkToInsert = True
                End If
                If blnOkToInsert Then
                    ' The caret goes to where the pasted text starts, not after it, and any
                    ' selection is cleared.
                    Me.Text = strTotalText
                    SelectionLength = 0
                    SelectionStart = strBefore.Length
                    If Multiline Then ScrollToCaret()
                    Return True
                    ' paste complete.
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:DoPaste", ex)
        End Try
    End Function

    ''' <summary>
    ''' A character passes only if its ANSI code (Asc) equals its Unicode code (AscW), so characters
    ''' coded differently in the two are refused. CR and LF pass only in multiline boxes, other
    ''' codes below 32 fail, and 127, 160, 176 and 183 are excluded. Example: 'A' (65) passes and a
    ''' tab (9) fails.
    ''' </summary>
    Private Function IsValidDraderexChar(ByVal OneChar As Char) As Boolean
        Dim iChar As Integer = Asc(OneChar)
        If iChar <> AscW(OneChar) Then Return False
        Select Case iChar
            Case 10, 13
                If Multiline Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                If iChar < 32 Then
                    Return False
                Else
                    Select Case iChar
                        Case 127, 160, 183, 176
                            Return False
                        Case Else
                            Return True
                    End Select
                End If
        End Select
    End Function

    ''' <summary>
    ''' Builds the text as it would look after typing chInput at SelectionStart without changing the
    ''' control. At or past the end the character is appended; in the middle, insert keeps the
    ''' character at the caret and overtype skips it. After an exception the error is shown and an
    ''' empty string is returned.
    ''' </summary>
    Private Function GetPreviewText(ByVal chInput As Char, ByVal eInputType As InputType) As String
        ' Get the preview text.
        Try
            Dim str As String
            Dim intNextCaret As Integer
            Dim intTextLength As Integer

            If Text.Length > 0 Then

                ' At end of text.
                If SelectionStart > Text.Length - 1 Then
                    str = Text & chInput

                    ' In middle of text.
                Else
                    str = String.Empty

                    ' Get text before the character to be typed.
                    If SelectionStart > 0 Then
                        str &= Text.Substring(0, SelectionStart)
                    End If

                    ' Add the character to be typed.
                    str &= chInput

                    ' If an insert, get the insert position. 
                    ' Otherwise, get the position after the overtyped character.

                    If eInputType = InputType.Insert Then
                        intNextCaret = SelectionStart
                    Else
                        ' In a multiline textbox, don't overtype a CrLf at the caret.
                        If Multiline Then
                            ' In overtype on a multiline box, a CrLf right at the caret is kept
                            ' and the character goes in front of it, so typing at a line end does
                            ' not join two lines.
                            Dim blnCrLfAtEndOfLine As Boolean = False
                            If SelectionStart < Text.Length - 2 Then
                                If Text.Substring(SelectionStart, 2).Equals(ControlChars.CrLf) Then
                                    blnCrLfAtEndOfLine = True
                                End If
                            End If
                            If blnCrLfAtEndOfLine Then
                                intNextCaret = SelectionStart
                            Else
                                intNextCaret = SelectionStart + 1
                            End If
                        Else
                            intNextCaret = SelectionStart + 1
                        End If

                    End If

                    ' Add any remaining text.
                    If intNextCaret < Text.Length Then
                        str &= Text.Substring(intNextCaret, Text.Length - intNextCaret)
                    End If

                    ' Don't allow 'Typing' past the textbox max length
                    intTextLength = str.Length

                    ' Example: limit 5, "ABCDE" with the caret at 2 in insert mode and key X
                    ' builds "ABXCDE", which is cut to "ABXCD".
                    If intTextLength > EffectiveMaxLength() Then
                        str = str.Substring(0, EffectiveMaxLength())
                    End If

                End If
            Else
                ' Entering the first character.
                str = chInput
            End If

            Return str
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:GetPreviewText", ex)
            Return String.Empty
        End Try
    End Function

#Region "Focus Members"

    ''' <summary>
    ''' The caret is created only once focus arrives, which is what CaretAtTopOrBottomOfText and
    ''' UpdateCaret depend on.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        ' Set the has focus flag.
        mblnHasFocus = True

        Try
            ' Create and show the caret.
            CreateCaret()
            If Not mCaret Is Nothing Then mCaret.Show()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:OnGotFocus", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The caret is disposed when focus leaves; with mblnHasFocus False, UpdateCaret skips its
    ''' rebuild and CheckAutoEnterAutoTab skips auto-exit.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        Try
            ' Clear the has focus flag.
            mblnHasFocus = False

            ' Destroy the caret.
            If Not mCaret Is Nothing Then mCaret.Dispose()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:OnLostFocus", ex)
        End Try
    End Sub


#End Region


#Region "Private Methods"

#Region "iDraderexBufferControl Properties"

    <DefaultValue(2), Browsable(True)> Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mDraderexControlState
        End Get
        Set(ByVal value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = value
        End Set
    End Property
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState

    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Property draderexDataSource() As String
        Get
            Return mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property
    Private mDraderexDataSource As String


    ''' <summary>
    ''' Holds the message set by a failed Validate; the constructor starts it as an empty string.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property
    Private mErrorString As String

#End Region

    ''' <summary>
    ''' Raises AutoTab without the exception handling that AutoTabRaiseEvent adds.
    ''' </summary>
    Private Sub AutoCompleteAutoTab()
        RaiseEvent AutoTab(New amsAutoEventArgs(Me))
    End Sub


    ''' <summary>
    ''' Places a pop-up form next to this control in screen coordinates: below it when it fits,
    ''' otherwise above it, with its height capped at 40% of the primary screen's working-area
    ''' height. Example: a working height of 1000 gives a cap of 400; a 20-pixel control at Y 700
    ''' with a 300-pixel form needs 700 + 20 + 300 = 1020, more than 999, so the form goes to Y 400.
    ''' </summary>
    Private Sub SetFormPosition(ByVal frm As Form)
        Try
            Dim allScreensSize As Size
            ' Clearing Parent and choosing a manual start position let DesktopBounds place the
            ' form in screen coordinates.
            frm.Parent = Nothing
            frm.StartPosition = FormStartPosition.Manual

            ' Start at the upper left corner of the control.
            Dim pntOnScreenPositionCtlUpperLeft As Point = PointToScreen(New Point(0, 0))

            allScreensSize.Height = Screen.PrimaryScreen.WorkingArea.Height
            For Each scn As Screen In Screen.AllScreens
                allScreensSize.Width += scn.Bounds.Width
            Next
            ' Truncate the form's height to 40% of Screen height at most
            Dim map40PercentOfScreenHeight As Integer = Convert.ToInt32(allScreensSize.Height * 0.4)
            With frm
                If .Height > map40PercentOfScreenHeight Then
                    .Height = map40PercentOfScreenHeight
                End If
                ' Show the form below the control if it fits on the screen,
                ' otherwise show it above the control.
                If pntOnScreenPositionCtlUpperLeft.Y + Me.Height + .Height <= allScreensSize.Height - 1 Then
                    ' The control's bottom-right corner in screen coordinates gives the Y just
                    ' below the control.
                    Dim pntControlBottom As Point = PointToScreen(New Point(Width, Height))
                    pntOnScreenPositionCtlUpperLeft.Y = pntControlBottom.Y
                Else
                    pntOnScreenPositionCtlUpperLeft.Y = pntOnScreenPositionCtlUpperLeft.Y - .Height
                End If
            End With

            ' Keep the form within the horizontal screen bounds.
            If pntOnScreenPositionCtlUpperLeft.X + frm.Width > allScreensSize.Width Then
                ' The usable width is the sum of all screens' widths. Example: a total of 1920
                ' with a 400-wide form at X 1700 moves the form to X 1520.
                pntOnScreenPositionCtlUpperLeft.X = allScreensSize.Width - frm.Width
            ElseIf pntOnScreenPositionCtlUpperLeft.X < 0 Then
                pntOnScreenPositionCtlUpperLeft.X = 0
            End If

            With frm
                .DesktopBounds = New Rectangle(pntOnScreenPositionCtlUpperLeft.X, pntOnScreenPositionCtlUpperLeft.Y, .Width, .Height)
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:SetFormPosition", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only records what was pressed; the next OnKeyPress completes paste and undo. Ctrl+C and
    ''' Ctrl+X set only mCutCopyPasteUndo.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)

        'on key down, flag cut, copy, paste and undo operations.
        If e.Control And (e.KeyCode = Keys.C Or e.KeyCode = Keys.V Or e.KeyCode = Keys.Z Or e.KeyCode = Keys.X) Then
            mCutCopyPasteUndo = True

            If e.KeyCode = Keys.V Then mblnPaste = True
            If e.KeyCode = Keys.Z Then mblnUndo = True
        End If
    End Sub

    ''' <summary>
    ''' A released C while the clipboard flag is still set copies the selection; in overtype mode
    ''' the caret is then rebuilt on every key release so its width matches the character now under
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)

        ' Turn off the flag if the character device is the copy
        ' char and do the copy operation.
        If mCutCopyPasteUndo And e.KeyCode = Keys.C Then
            mCutCopyPasteUndo = False
            Copy()
        End If

        ' Make sure we update the caret after some delete characters.
        If GetInputType() <> InputType.Insert Then
            CreateCaret()
            If Not IsNothing(mCaret) Then mCaret.Show()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' A click that leaves the caret at position draderexMaxLength is moved to Text.Length - 1; for
    ''' a full field of 10 with a limit of 10 that is 9, so the overtype block sits on the last
    ''' character. The overtype caret is then rebuilt for the new position.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(mevent)

        ' guard against selection start equal to text length
        If SelectionStart = draderexMaxLength And SelectionStart > 0 Then SelectionStart = Text.Length - 1

        ' Make sure we update the caret after some delete characters.
        If GetInputType() <> InputType.Insert Then
            CreateCaret()
            If Not IsNothing(mCaret) Then mCaret.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs before the key reaches KeyDown and acts only on message 256 (WM_KEYDOWN). It handles
    ''' Tab itself, steps the caret into a CrLf on Right arrow in multiline boxes, and turns the
    ''' listed Ctrl or Ctrl+Shift combinations into a pending dead key. Returning True consumes the
    ''' key, so such a combination never types a character. After an exception the error is shown
    ''' and False is returned.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Try
            If msg.Msg = 256 Then
                ' pre-trap return and right-arrow keys for multiline textboxes
                ' and tab keys, which the textbox processes itself,
                ' then the deadkeys for international characters

                Dim keycode As Integer = msg.WParam.ToInt32
                If Multiline Then
                    If keycode = Keys.Return Then

                    ElseIf keycode = Keys.Right Then

                        ' Right arrow just before a CrLf, with at least three characters from the
                        ' caret to the end, first moves SelectionStart one place to sit between CR
                        ' and LF; the key then goes on to normal processing.
                        If SelectionStart <= Text.Length - 3 Then

                            Dim chFirstChar As Char = Text(SelectionStart)
                            If chFirstChar.Equals(ControlChars.Cr) Then
                                If SelectionStart + 1 < Text.Length Then
                                    Dim chSecondChar As Char = Text((SelectionStart + 1))
                                    If chSecondChar.Equals(ControlChars.Lf) Then
                                        SelectionStart = SelectionStart + 1
                                    End If
                                End If
                            End If
                        End If

                    ElseIf keycode = Keys.Tab Then
                        ' Tab and Shift+Tab are passed to OnKeyDown as new key events and
                        ' consumed, so the base control never handles them; Ctrl+Tab and
                        ' Ctrl+Shift+Tab fall through to the checks below.
                        If Not Control.ModifierKeys = Keys.Control AndAlso Not Control.ModifierKeys = (Keys.Shift Or Keys.Control) Then
                            If Control.ModifierKeys = Keys.Shift Then
                                OnKeyDown(New KeyEventArgs(Keys.Shift Or Keys.Tab))
                            Else
                                OnKeyDown(New KeyEventArgs(Keys.Tab))
                            End If
                            Return True
                        End If
                    End If
                Else
                    If keycode = Keys.Tab Then

                        If Not Control.ModifierKeys = Keys.Control AndAlso Not Control.ModifierKeys = (Keys.Shift Or Keys.Control) Then
                            If Control.ModifierKeys = Keys.Shift Then
                                OnKeyDown(New KeyEventArgs(Keys.Shift Or Keys.Tab))
                            Else
                                OnKeyDown(New KeyEventArgs(Keys.Tab))
                            End If
                            Return True
                        End If

                    End If
                End If
                ' ModifierKeys must equal the exact combination, so an extra modifier prevents a
                ' match. Each match records the dead key and consumes the keystroke; the next
                ' character typed is mapped in OnKeyPress.
                If Control.ModifierKeys = Keys.Control And keycode = 222 Then
                    mDeadKeyCode = DeadKeyType.CtlApostrophe
                    Return True

                ElseIf Control.ModifierKeys = Keys.Control And keycode = 192 Then
                    mDeadKeyCode = DeadKeyType.CtlAccentGrave
                    Return True

                ElseIf Control.ModifierKeys = Keys.Control And keycode = 188 Then
                    mDeadKeyCode = DeadKeyType.CtlComma
                    Return True

                ElseIf Control.ModifierKeys = Keys.Control And keycode = 191 Then
                    mDeadKeyCode = DeadKeyType.CtlSlash
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 192 Then
                    mDeadKeyCode = DeadKeyType.CtlShftTilde
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 54 Then
                    mDeadKeyCode = DeadKeyType.CtlShftCaret
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 192 Then
                    mDeadKeyCode = DeadKeyType.CtlShftTilde
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 186 Then
                    mDeadKeyCode = DeadKeyType.CtlShftColon
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 50 Then
                    mDeadKeyCode = DeadKeyType.CtlShftAtSign
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control) And keycode = 55 Then
                    mDeadKeyCode = DeadKeyType.CtlShftAmpersand
                    Return True

                ElseIf Control.ModifierKeys = (Keys.Shift Or Keys.Control Or Keys.Alt) Then
                    mDeadKeyCode = DeadKeyType.AltCtlShft
                    Return True
                End If
            End If

            ' Every other key, Return included, goes to the base processing.
            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProcessCmdKey.", ex)
        Finally
        End Try
    End Function

#End Region

#Region "Restore DRADEREX respository-driven MaxLength"

    <Browsable(False)> _
    Public Overrides Property MaxLength() As Integer ' this property does nothing; draderexMaxLength holds the length
        Get

        End Get

        Set(ByVal value As Integer)

        End Set
    End Property

    Private mMaxLength As Integer

    ''' <summary>The maximum length of the textbox text; visible in the design form.</summary>
    ''' <remarks></remarks>
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            ' Assigning MaxLength goes to the override above, which keeps nothing, so the limit
            ' lives only in mMaxLength.
            mMaxLength = Value
            MaxLength = mMaxLength
        End Set
    End Property

#End Region


#Region "Conversion From Dafault Selected Text to RO Highlight on OnEnter"

    ''' <summary>
    ''' Saves the entry text as the undo target and sets the starting selection. With
    ''' select-on-enter on, no error and a single-line box, the text is selected up to its last
    ''' non-space character, for example "AB" out of "AB   "; otherwise the caret goes to 0 with
    ''' nothing selected.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)

        Try
            mOldText = Text
            If mTextBoxOptions.blnSelectOn And Not draderexHasError And Not Multiline Then
                ' select the text without its trailing spaces
                Dim chrSpace As Char() = {" "c}
                SelectAll()
                SelectionLength = Text.TrimEnd(chrSpace(0)).Length
            Else
                SelectionStart = 0
                SelectionLength = 0
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTextBox:OnEnter", ex)
        End Try
    End Sub

    Private Sub draderexTextBox_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
    End Sub

#End Region

    ''' <summary>
    ''' Runs from inside the base OnFontChanged, before mOriginalFont is updated. It also fires when
    ''' the draderexLargerFont setter enlarges a DRADEREX01 font, so the flag is cleared straight
    ''' after being set.
    ''' </summary>
    Private Sub draderexTextBox_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        ' Applying the DRADEREX01 font clears the larger-font flag.
        If Font.Name.ToUpper = "DRADEREX01" Then mLargerFont = False
    End Sub
    ''' <summary>
    ''' At runtime every new font becomes the one to restore; at design time mOriginalFont keeps the
    ''' font saved by draderexLargerFont.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        If Not DesignMode Then mOriginalFont = Font
    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy: reference fields such as mCaret, the fonts and the
    ''' context menu are shared with this box.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function


    ''' <summary>
    ''' Replaces the standard edit menu. The target box is taken from SourceControl when the menu
    ''' opens and by most item handlers, and the enabled state of each item is worked out in
    ''' ctxMenu_Popup.
    ''' </summary>
    Private Class CtxMenu
        Inherits ContextMenu

        Private mTbox As draderexTextBox

        ' Edit menu items
        '------------------------
        Private miUndo As MenuItem
        Private miCut As MenuItem
        Private miCopy As MenuItem
        Private miPaste As MenuItem
        Private miDelete As MenuItem
        Private miSelectAll As MenuItem
        Private miSeparator As MenuItem
        Private miInternationalChars As MenuItem

        ''' <summary>
        ''' One separator item is used directly and CloneMenu makes separate copies for the second
        ''' and third separator positions.
        ''' </summary>
        Public Sub New()
            InitializeComponents()
        End Sub

        ''' <summary>Initializes the menu items.</summary>
        ''' <remarks></remarks>
        Private Sub InitializeComponents()
            miUndo = New MenuItem
            miCut = New MenuItem
            miCopy = New MenuItem
            miPaste = New MenuItem
            miDelete = New MenuItem
            miSelectAll = New MenuItem
            miSeparator = New MenuItem
            miInternationalChars = New MenuItem

            miUndo.Text = "&Undo"
            AddHandler miUndo.Click, AddressOf miUndo_Click
            miSeparator.Text = "-"
            miCut.Text = "Cu&t"
            AddHandler miCut.Click, AddressOf miCut_Click
            miCopy.Text = "&Copy"
            AddHandler miCopy.Click, AddressOf miCopy_Click
            miPaste.Text = "&Paste"
            AddHandler miPaste.Click, AddressOf miPaste_Click
            miDelete.Text = "&Delete"
            AddHandler miDelete.Click, AddressOf miDelete_Click
            miSelectAll.Text = "Select &All"
            AddHandler miSelectAll.Click, AddressOf SelectAll_Click
            miInternationalChars.Text = "&International Characters"
            AddHandler miInternationalChars.Click, AddressOf InternationChars_Click

            MenuItems.AddRange(New MenuItem() {miUndo, miSeparator, miCut, miCopy, miPaste, miDelete,
                                               miSeparator.CloneMenu, miSelectAll, miSeparator.CloneMenu, miInternationalChars})

            AddHandler Me.Popup, AddressOf ctxMenu_Popup
        End Sub

        ''' <summary>
        ''' Uses only the base Undo; unlike Ctrl+Z in OnKeyPress, Text is not reset to mOldText.
        ''' </summary>
        Private Sub miUndo_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox = SourceControl
                If mTbox.CanUndo Then mTbox.Undo()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miUndo_Click.", ex)
            End Try
        End Sub
        ''' <summary>
        ''' Cut and Copy act only when something is selected.
        ''' </summary>
        Private Sub miCut_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox = SourceControl
                If mTbox.SelectionLength > 0 Then mTbox.Cut()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miCut_Click.", ex)
            End Try
        End Sub
        Private Sub miCopy_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox = SourceControl
                If mTbox.SelectionLength > 0 Then mTbox.Copy()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miCopy_Click.", ex)
            End Try
        End Sub
        ''' <summary>
        ''' Uses the mTbox set by ctxMenu_Popup when the menu opened, and calls DoPaste, so the same
        ''' filtering and length prompt apply as with Ctrl+V.
        ''' </summary>
        Private Sub miPaste_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox.DoPaste()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miPaste_Click.", ex)
            End Try
        End Sub
        Private Sub miDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox = SourceControl
                If mTbox.SelectionLength > 0 Then mTbox.Clear()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miDelete_Click.", ex)
            End Try
        End Sub
        Private Sub SelectAll_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                mTbox = SourceControl
                mTbox.SelectAll()
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in miSelectAll_Click.", ex)
            End Try
        End Sub
        Private Sub ctxMenu_Popup(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' Item states are worked out each time the menu opens, using draderexReadonly
                ' rather than the base ReadOnly.
                mTbox = SourceControl
                Dim selected As Boolean = mTbox.SelectionLength > 0
                ' If the clipboard cannot be read, the exception is shown and every item keeps the
                ' state it had the last time the menu opened.
                Dim dataObj As IDataObject = Clipboard.GetDataObject()
                Dim pasteData As Boolean = dataObj.GetDataPresent(DataFormats.Text)

                ' Grey Undo if there is no undone data or if in a ReadOnly screen
                miUndo.Enabled = mTbox.CanUndo And Not mTbox.draderexReadonly

                ' Grey Cut if no selection or if in a ReadOnly screen
                miCut.Enabled = selected And Not mTbox.draderexReadonly
                ' Grey Copy if no selection
                miCopy.Enabled = selected
                ' Grey Paste if the clipboard has no text or if in a ReadOnly screen
                miPaste.Enabled = pasteData And Not mTbox.draderexReadonly
                ' Grey Delete if no selection or if in a ReadOnly screen
                miDelete.Enabled = selected And Not mTbox.draderexReadonly
                ' Grey Select All if no text
                miSelectAll.Enabled = mTbox.TextLength > 0
                miInternationalChars.Enabled = Not mTbox.draderexReadonly

            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in ctxMenu_Popup.", ex)
            End Try
        End Sub
        ''' <summary>
        ''' The help text is written out by hand and shown in a DevExpress message box; it is not
        ''' built from MapChar or ProcessCmdKey, so a change to the key combinations or mappings
        ''' needs a matching edit here.
        ''' </summary>
        Private Sub InternationChars_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim strInternationalChars As String
            strInternationalChars = "To type one of the following International Characters, hold down the " & ControlChars.CrLf &
                                    "CTRL+SHIFT+symbol keys simultaneously, and then release them before typing the letter." & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "à, è, ì, ò, ù, À, È, Ì, Ò, Ù" & ControlChars.CrLf & "CTRL+` (ACCENT GRAVE), the letter" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "á, é, í, ó, ú, ý, Á, É, Í, Ó, Ú, Ý" & ControlChars.CrLf & "CTRL+' (APOSTROPHE), the letter" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "â, ê, î, ô, û, Â, Ê, Î, Ô, Û" & ControlChars.CrLf & "CTRL+SHIFT+^ (CARET), the letter" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ã, ñ, õ, Ã, Ñ, Õ" & ControlChars.CrLf & "CTRL+SHIFT+~ (TILDE), the letter" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ä, ë, ï, ö, ü, ÿ, Ä, Ë, Ï, Ö, Ü, Ÿ" & ControlChars.CrLf & "CTRL+SHIFT+: (COLON), the letter" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "å, Å - CTRL+SHIFT+@, a or A" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "æ, Æ - CTRL+SHIFT+&, a or A" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "œ, Œ - CTRL+SHIFT+&, o or O" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ç, Ç - CTRL+, (COMMA), c or C" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ð, Ð - CTRL+' (APOSTROPHE), d or D" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ø, Ø - CTRL+/, o or O" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "¿ - ALT+CTRL+SHIFT,?" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "¡ - ALT+CTRL+SHIFT,!" & ControlChars.CrLf & ControlChars.CrLf
            strInternationalChars &= "ß - CTRL+SHIFT+&, s"
            XtraMessageBox.Show(strInternationalChars, "International Characters", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class


End Class
