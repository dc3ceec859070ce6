' Provides a WinForms field control that shows a fixed set of lettered choices as radio buttons
' and holds the chosen key letter in a one-character text buffer. Setting Choices, or the buffer,
' or a change of visibility, rebuilds the nested radio buttons from the semicolon-separated
' Choices text. PerformLayout then places them in the requested number of rows, shrinking the font
' until the text fits. A click, a letter key or a mnemonic ends in SetSelected, which checks one
' button, writes its key letter into the parent's buffer and, with auto-enter on, raises
' ProcessControl. Setting the buffer from code runs the other way: it finds the button by letter
' and checks it with mblnProgrammaticChange set, so no buffer write or event happens.
Imports System.ComponentModel
Imports System.Windows.Forms.Keys
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports Draderex.Utils
Imports Draderex.Utils.GarreFenDlg
Imports System.Collections.Generic

Partial Public Class DRADEREXChoice
    Implements iDraderexBufferControl

#Region " Variables "

    ''' <summary>
    ''' Raised by ProcessControlBuffer with the control and either AutoEnter or None; a user
    ''' selection reaches it only when auto-enter is on.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl
    ''' <summary>
    ''' Marker that precedes the key letter inside each choice, as in "A _Apple"; each button turns
    ''' it into "&amp;" when the button is built.
    ''' </summary>
    Public Const DefaultMnemonicChar As Char = "_"c
    Public Const DefaultChar As Char = " "c
    ''' <summary>
    ''' Separator between choices in the Choices text; empty pieces between separators are skipped.
    ''' </summary>
    Private Const DelimiterChar As Char = ";"c

    ''' <summary>
    ''' Raw Choices text as set, kept unparsed; the radio buttons are rebuilt from it each time
    ''' AllocateRadioButtons runs.
    ''' </summary>
    Private mstrChoices As String = String.Empty
    Private mclrMnemonic As Color = Color.Red
    ''' <summary>
    ''' Row count used by PerformLayout for the row height and for how many buttons go in each row;
    ''' zero raises a divide error there, which ShowError reports.
    ''' </summary>
    Private mintRows As Integer = 1
    ''' <summary>
    ''' Only read when a button is constructed, so a change reaches the buttons after they are
    ''' rebuilt.
    ''' </summary>
    Private mchMnemonic As Char = DefaultMnemonicChar
    ''' <summary>The radio buttons in the choice control.</summary>
    Private mrbChoices() As DRADEREXChoiceRadioButton
    ''' <summary>
    ''' Set by OnEnter and cleared by OnLeave of the container itself, separate from each button's
    ''' own focus flag.
    ''' </summary>
    Private mblnHasFocus As Boolean = False
    'Keep track for screen auto re-draw.
    Private mblnProgrammaticChange As Boolean = False

    Private mDataType As Main.draderexDataTypes
    Private mDateSeparator As Main.draderexDateSeparator
    Private mFieldType As Main.draderexFieldTypes
    Private mEditRules As Object
    Protected mAutoEnterField As Boolean
    Private mEnhancement As String
    Private mFieldPosition As Integer
    ''' <summary>
    ''' Holds the field value, which after a user selection is just the key letter;
    ''' SelectRadioButtonByTextBuffer reads only its first character.
    ''' </summary>
    Protected mTextBuffer As String
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    ''' <summary>
    ''' Updated from the current bounds only in design mode, by OnLocationChanged and OnResize.
    ''' </summary>
    Private mOriginalDimensions As System.Drawing.Rectangle
    Private mRow As Integer
    Private mInBuffer As Boolean = True
    Protected mFieldChanged As Boolean
    Private mHasError As Boolean
    Private mKeyableScreens As String
    Private mReadOnly As Boolean
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean
    Private mAllowNonPrintableChars As Boolean
    Private mErrorString As String
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState
    Private mDraderexDataSource As String
    ''' <summary>
    ''' Base font for layout: PerformLayout derives every measuring and display font from its family
    ''' and size rather than from each button's current font.
    ''' </summary>
    Private mFormsStandardFont As System.Drawing.Font
    Private m_DisposeDone As Boolean
    ''' <summary>
    ''' Shared by every instance: while SetFocusToSelected moves focus, OnClick in any choice
    ''' control's buttons ignores the click and SetFocusToSelected will not run again.
    ''' </summary>
    Private Shared mRBProgramaticChange As Boolean = False

#End Region

#Region " Initialization "

    ''' <summary>
    ''' Creates an empty control; no buttons exist until Choices, the buffer or visibility changes
    ''' trigger AllocateRadioButtons.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Turn on double-buffering to redraw smoothly
        SetStyle(System.Windows.Forms.ControlStyles.EnableNotifyMessage, True)
        SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer, True)
        SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(System.Windows.Forms.ControlStyles.UserPaint, True)
        SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, True)

        ' Captures the font in effect at construction as the layout base; FormsStandardFont or a
        ' design-time font change can replace it later.
        mFormsStandardFont = Me.Font
    End Sub

    ''' <summary>Disposes of the radio buttons stored in me.rbChoices.</summary>
    Private Sub ClearRadioButtons()
        ' Drops the references to the old buttons, then disposes every child control; disposing a
        ' control removes it from its parent's Controls, so the loop shrinks the collection each
        ' pass until it is empty.
        If Not (mrbChoices Is Nothing) Then
            For intIndex As Integer = 0 To mrbChoices.Length - 1
                mrbChoices(intIndex) = Nothing
            Next
            mrbChoices = Nothing
        End If
        Do While Me.Controls.Count > 0
            Me.Controls.Item(0).Dispose()
        Loop
    End Sub

#End Region


#Region " DRADEREXChoice control properties "

    ''' <summary>
    ''' Example "A _Apple;P _Pear" gives two buttons whose key letters are A and P; assigning the
    ''' same text again does nothing.
    ''' </summary>
    <Browsable(True)> _
        <Description("The choices to display in the choice control.  Example: A _Apple;P _Pear")> _
        <Category("DRADEREX")> _
        <Editor(GetType(ChoicesEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Choices() As String
        Get
            Return Me.mstrChoices
        End Get
        Set(ByVal Value As String)
            Try
                ' Rebuilding is skipped for an unchanged value so that repeated designer
                ' assignments keep the current buttons and selection.
                If Me.mstrChoices.Equals(Value) Then Exit Property
                Me.mstrChoices = Value
                Me.AllocateRadioButtons()
                ' Reselect after the rebuild because the new buttons all start unchecked; the
                ' buffer still holds the previous letter.
                Me.SelectRadioButtonByTextBuffer()
                Me.Invalidate()
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:Choices", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Changing the marker only repaints; captions already parsed keep the old marker until the
    ''' buttons are rebuilt from Choices.
    ''' </summary>
    <Browsable(True), _
    DefaultValue(DefaultMnemonicChar), _
    Category("DRADEREX"), _
    Description("The character which precedes a mnemonic character.")> _
    Public Property MnemonicChar() As Char
        Get
            Return Me.mchMnemonic
        End Get
        Set(ByVal Value As Char)
            Try
                If Me.mchMnemonic = Value Then Exit Property
                Me.mchMnemonic = Value
                Me.Invalidate()
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:MnemonicChar", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Setting a new count lays the existing buttons out again without rebuilding them.
    ''' </summary>
    <Browsable(True), DefaultValue(1), Category("DRADEREX"), _
        Description("The number of rows in which to display the choices.")> _
        Public Property Rows() As Integer
        Get
            Return Me.mintRows
        End Get

        Set(ByVal Value As Integer)
            If Value = Me.mintRows Then Exit Property

            Me.mintRows = Value

            Me.PerformLayout()

            Me.Invalidate()
        End Set
    End Property

    <Browsable(False), Category("DRADEREX"), _
    Description("The Mnemonic foreground and underline color.")> _
    Public Property MnemonicColor() As Color
        Get
            Return Me.mclrMnemonic
        End Get
        Set(ByVal Value As Color)
            ' Compared by ARGB value, so two Color values with the same components count as equal
            ' even when one is a named color.
            If Me.mclrMnemonic.ToArgb = Value.ToArgb Then Exit Property

            Me.mclrMnemonic = Value

            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Exposes the button array to the nested button class, which searches it for mnemonics and
    ''' unchecks its siblings; it is Nothing before any choices are built.
    ''' </summary>
    Friend ReadOnly Property DRADEREXChoiceRadioButtons() As DRADEREXChoiceRadioButton()
        Get
            Return Me.mrbChoices
        End Get
    End Property

    ''' <summary>
    ''' Reports the container's own enter/leave state as tracked by OnEnter and OnLeave.
    ''' </summary>
    Friend ReadOnly Property HasFocus() As Boolean
        Get
            Return Me.mblnHasFocus
        End Get
    End Property

#End Region

#Region " DRADEREXChoice methods "

    ''' <summary>
    ''' Rebuilds the buttons from mstrChoices: old ones are disposed, the text is split on the
    ''' delimiter, and one button is made for each non-empty piece, in order.
    ''' </summary>
    Private Sub AllocateRadioButtons()
        Dim intChoice As Integer
        Dim intIndex As Integer
        Dim intCount As Integer
        Dim chDelimeter(0) As Char

        Try
            ' Existing buttons are always discarded first, so a rebuild never keeps a previous
            ' selection; callers reselect from the buffer afterwards.
            If Not Me.mrbChoices Is Nothing Then Me.ClearRadioButtons()

            If Me.mstrChoices <> String.Empty Then
                'Initialize delimeter string:
                chDelimeter(0) = DelimiterChar
                'Parse the choices so that we know the number of radio buttons
                'needed and their associated text.
                Dim aryChoices As String() = Me.mstrChoices.Split(chDelimeter)
                'Count the number of non-blank choices
                intCount = 0
                ' First pass only counts, so the array can be sized exactly; "A _Apple;;P _Pear;"
                ' splits into four pieces, of which two are non-empty, giving two buttons.
                For intIndex = 0 To aryChoices.Length - 1
                    If Not aryChoices(intIndex).Equals(String.Empty) Then
                        intCount += 1
                    End If
                Next
                ' When every piece is empty no array is allocated and mrbChoices stays Nothing,
                ' which every layout and search method checks for.
                If intCount > 0 Then
                    'Allocate the radio buttons:
                    ReDim Me.mrbChoices(intCount - 1)
                    'Create the radio buttons to display the choices
                    intCount = 0
                    For intIndex = 0 To aryChoices.Length - 1
                        If Not aryChoices(intIndex).Equals(String.Empty) Then
                            ' Each button parses its own caption and key position in its
                            ' constructor, using this control's MnemonicChar.
                            Me.mrbChoices(intCount) = New DRADEREXChoiceRadioButton(Me, aryChoices(intIndex))
                            With Me.mrbChoices(intCount)
                                ' The Tag records the button's position among the non-empty
                                ' choices, 0 for the first, not its position in the split text.
                                .Tag = intCount
                                ' With AutoCheck off, a click does not change Checked by itself;
                                ' only SetSelected and DeselectButtons set it, which keeps exactly
                                ' one button checked.
                                .AutoCheck = False
                            End With
                            intCount += 1
                        End If
                    Next
                    ' We need to do this here for initial layout.  This is because new radio buttons are created and added
                    ' at runtime.
                    Me.PerformLayout()
                    ' Layout runs on the new array before the buttons join Controls, so they are
                    ' added already sized and placed.
                    Me.Controls.AddRange(Me.mrbChoices)
                End If
            ElseIf Me.mstrChoices.Length = 1 AndAlso Me.mstrChoices(0) = " " Then
                For intIndex = 0 To Me.mrbChoices.Length - 1
                    Me.mrbChoices(intChoice).Checked = False
                Next
            Else
                Me.ClearRadioButtons()
            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:AllocateRadioButtons", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the button whose key letter matches the first character of the buffer, compared in
    ''' upper case; an unset or empty buffer, or a letter no button has, leaves the buttons as they
    ''' are.
    ''' </summary>
    Private Sub SelectRadioButtonByTextBuffer()
        Dim ch As Char
        Dim rb As DRADEREXChoiceRadioButton

        Try
            If IsNothing(Me.mTextBuffer) Then Exit Sub
            If Me.mTextBuffer.Length = 0 Then Exit Sub

            ' Upper-casing here is required because FindRadioButton upper-cases only the button's
            ' letter, not the one passed in; a buffer of "p" still finds "P _Pear".
            ch = Char.ToUpper(CChar(mTextBuffer.Chars(0)))

            rb = DRADEREXChoiceRadioButton.FindRadioButton(Me.mrbChoices, ch)

            If Not rb Is Nothing Then
                ' Raising the flag makes SetSelected skip the buffer write, the field-changed mark
                ' and the auto-enter event, since the value came from the buffer already.
                Me.mblnProgrammaticChange = True

                rb.SetSelected()

                Me.mblnProgrammaticChange = False

            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:SelectRadioButtonByTextBuffer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Places the buttons in mintRows rows. The first loop shrinks the font in half-point steps
    ''' until the text height fits one row, the second until the summed column widths fit the client
    ''' width, and the last pass positions every button with even horizontal gaps.
    ''' </summary>
    Public Overloads Sub PerformLayout()
        Dim rbButton As DRADEREXChoiceRadioButton
        Dim intMaxForColumn() As Integer
        Dim intColumnWidths() As Integer
        Dim intMaxTextWidth As Integer
        Dim blnFits As Boolean
        Dim blnEqual As Boolean
        Dim intRemainder As Integer
        Dim intItemsInColumn As Integer
        Dim intMaxRowHeight As Integer
        Dim intVerticalSpacing As Integer
        Dim intHorizontalSpacing As Integer
        Dim intLeftPosition As Integer
        Dim intTotalItemPadding As Integer
        Dim intRowPosition As Integer
        Dim intColumnPosition As Integer
        Dim sizTextLayout As System.Drawing.Size
        Dim sngNewFontSize As Single
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer
        'assume that space is equally divided in column

        ReDim intMaxForColumn(Me.mintRows - 1)

        blnEqual = False

        blnFits = False

        Try
            ' With no buttons built, nothing is measured or moved.
            If Not Me.mrbChoices Is Nothing Then
                'Get the remainder
                intRemainder = (Me.mrbChoices.Length Mod Me.mintRows)
                'Get the row height
                intMaxRowHeight = Me.Height \ Me.mintRows
                intVerticalSpacing = intMaxRowHeight \ 2
                ' Measurement uses an underlined copy of the base font, which is slightly taller
                ' and wider than the regular style applied at the end.
                Dim fntNewControl As New System.Drawing.Font(Me.mFormsStandardFont.FontFamily, Me.mFormsStandardFont.Size, FontStyle.Underline)

                sngNewFontSize = fntNewControl.Size

                ' A font size at or below zero ends both shrink loops even when the text never
                ' fits.
                Do While Not blnFits And sngNewFontSize > 0
                    i = 0

                    For y = 0 To Me.mintRows - 1
                        intItemsInColumn = Me.mrbChoices.Length \ Me.mintRows

                        If intRemainder > 0 Then
                            intItemsInColumn += 1
                            intRemainder -= 1
                        End If

                        intRowPosition = (y * intMaxRowHeight)

                        For x = 0 To intItemsInColumn - 1
                            rbButton = Me.mrbChoices(i)
                            rbButton.Font = fntNewControl

                            sizTextLayout = rbButton.MeasureString


                            ' Measuring stops at the first button whose text reaches 90% of the
                            ' row height; with a 40-pixel control and 2 rows the row is 20 pixels,
                            ' so a height of 18 or more stops the scan.
                            If sizTextLayout.Height >= (intMaxRowHeight - (0.1 * intMaxRowHeight)) Then
                                GoTo CheckFontFits
                            Else
                                rbButton = Nothing
                                i += 1
                            End If
                        Next

                    Next
CheckFontFits:
                    ' The last measured size decides: taller than the row means shrink by half a
                    ' point and measure again, otherwise the height check is done.
                    If sizTextLayout.Height > intMaxRowHeight Then
                        'Adjust font to accomadate
                        sngNewFontSize = sngNewFontSize - 0.5

                        If sngNewFontSize > 0 Then
                            'Dispose and create a new item
                            fntNewControl.Dispose()
                            fntNewControl = New Font(fntNewControl.FontFamily, sngNewFontSize, fntNewControl.Style)
                        End If
                    Else
                        blnFits = True
                    End If
                Loop

                ' On this pass the leftover items go one each to the first rows; with 5 buttons in
                ' 2 rows, row 0 holds 3 and row 1 holds 2.
                Do While Not blnEqual And sngNewFontSize > 0
                    ' Remainder gets replaced with leftover number of items
                    intRemainder = (Me.mrbChoices.Length Mod Me.mintRows)

                    i = 0

                    For y = 0 To Me.mintRows - 1

                        intItemsInColumn = Me.mrbChoices.Length \ Me.mintRows

                        If intRemainder > 0 Then
                            intItemsInColumn += 1
                            intRemainder -= 1
                        End If

                        ' The per-row counts are kept so that the final placement pass walks the
                        ' same rows in the same order.
                        intMaxForColumn(y) = intItemsInColumn
                        If y = 0 Then
                            'The size of this represents the columns
                            ReDim intColumnWidths(intItemsInColumn - 1)
                            'Initial column set
                            intColumnPosition = intItemsInColumn
                        End If
                        intRowPosition = (y * intMaxRowHeight)

                        For x = 0 To intItemsInColumn - 1
                            rbButton = Me.mrbChoices(i)
                            rbButton.Font = fntNewControl
                            sizTextLayout = rbButton.MeasureString
                            ' Each column is as wide as its widest text in any row plus 18 pixels
                            ' for the radio glyph; all buttons in a row share the row height and
                            ' top.
                            intMaxTextWidth = sizTextLayout.Width + 18
                            If intMaxTextWidth > intColumnWidths(x) Then
                                intColumnWidths(x) = intMaxTextWidth
                            End If

                            rbButton.Height = intMaxRowHeight
                            rbButton.Top = intRowPosition

                            rbButton = Nothing
                            i += 1

                        Next

                    Next

                    intTotalItemPadding = 0
                    For x = 0 To intColumnPosition - 1
                        intTotalItemPadding += intColumnWidths(x)
                    Next

                    ' A negative difference means the columns overflow the client area, so the
                    ' font shrinks and both widths and heights are measured again.
                    If (Me.ClientSize.Width - intTotalItemPadding) < 0 Then
                        'Adjust font to accomadate
                        sngNewFontSize = sngNewFontSize - 0.5

                        If sngNewFontSize > 0 Then
                            'Dispose and create a new item
                            fntNewControl.Dispose()
                            fntNewControl = New Font(fntNewControl.FontFamily, sngNewFontSize, fntNewControl.Style)
                        End If
                    Else
                        blnEqual = True
                    End If
                Loop

                ' Leftover width is split into one gap more than the number of columns; widths 60,
                ' 70 and 50 in a 240-pixel area leave 60, so each gap is 60 / 4 = 15.
                intHorizontalSpacing = CInt((Me.ClientSize.Width - intTotalItemPadding) / (intColumnPosition + 1))
                'set curent x control to 0
                i = 0
                ' The buttons still hold the measuring font. Once a pass has shrunk it to
                ' nothing, the loop below may set no button, so it is then left undisposed.
                If sngNewFontSize > 0 Then fntNewControl.Dispose()
                ' The buttons display the regular style at the final size, while the widths were
                ' measured with the underlined style.
                fntNewControl = New Font(fntNewControl.FontFamily, fntNewControl.Size, FontStyle.Regular)

                For intRow As Integer = 0 To Me.mintRows - 1
                    ' When the font has shrunk to nothing the rows start at the left edge instead
                    ' of after one gap.
                    If sngNewFontSize > 0 Then
                        intLeftPosition = intHorizontalSpacing
                    Else
                        intLeftPosition = 0
                    End If

                    For iControlCount As Integer = 0 To intMaxForColumn(intRow) - 1
                        rbButton = Me.mrbChoices(i)
                        rbButton.Font = fntNewControl
                        ' Continuing the 15-pixel example, the buttons get Left 20, 95 and 180
                        ' with widths 75, 85 and 65; each takes its column width plus one gap, and
                        ' the running position moves by the same amount.
                        rbButton.Left = intLeftPosition + 5
                        rbButton.Width = intColumnWidths(iControlCount) + intHorizontalSpacing
                        intLeftPosition = intLeftPosition + (intColumnWidths(iControlCount) + intHorizontalSpacing)
                        rbButton = Nothing

                        i += 1
                    Next
                Next

            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:PerformLayout", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives focus to the checked button; failing that, it checks and focuses the first button
    ''' whose key character is a space; failing that, it focuses the first button and leaves it
    ''' unchecked.
    ''' </summary>
    Public Sub SetFocusToSelected()
        Dim first As DRADEREXChoiceRadioButton
        Dim choice As DRADEREXChoiceRadioButton
        Dim choices() As DRADEREXChoiceRadioButton

        Try
            ' The shared flag makes a nested call return at once and tells OnClick to ignore
            ' clicks while focus moves.
            If Me.mrbChoices Is Nothing Or mRBProgramaticChange Then Exit Sub

            mRBProgramaticChange = True

            ' Assign to local array of radio buttons.
            choices = mrbChoices
            ' The first button is remembered during the same pass so the fallback after the loop
            ' needs no second scan.
            For Each choice In choices
                If first Is Nothing Then
                    first = choice
                End If
                If choice.Checked Then
                    choice.Focus()
                    mRBProgramaticChange = False
                    Exit Sub
                'Is this supposed to be the first choice?
                ElseIf choice.MnemonicIndex >= 0 AndAlso Not choice.Text Is Nothing AndAlso choice.Text(choice.MnemonicIndex) = Chr(32) Then
                    choice.Checked = True
                    choice.Focus()
                    mRBProgramaticChange = False
                    Exit Sub
                End If
            Next

            ' Instead of making the first radio button active, make
            ' it not selected.  Checking it makes it selected and active
            ' thus meaning something is selected which draderexChoice is not.
            If Not first Is Nothing Then
                ' Focus is given before unchecking, so the button ends focused but not checked and
                ' no value appears selected.
                first.Focus()
                first.Checked = False
                mRBProgramaticChange = False
            End If


        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:SetFocusToSelected. ", ex)
        End Try
    End Sub

#End Region

#Region " DRADEREXChoice event overrides "

    ''' <summary>
    ''' Paints only the invalidated area with the control's BackColor; the brush is released in
    ''' Finally even when filling fails.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground( _
        ByVal pevent As PaintEventArgs)

        Dim br As SolidBrush

        Try
            br = New SolidBrush(Me.BackColor)
            With pevent
                .Graphics.FillRectangle(br, .ClipRectangle)
            End With

        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnPaintBackground", ex)
        Finally
            If Not br Is Nothing Then br.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Passes the event to the base first, then records the bounds as the original dimensions only
    ''' in the designer.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged( _
        ByVal e As System.EventArgs)
        'Does not seem to be triggered when SetBoundsCore is called.
        Try
            MyBase.OnLocationChanged(e)
            ' At run time a move changes nothing here; only the designer keeps mOriginalDimensions
            ' in step.
            If Me.DesignMode Then
                ' Catching the processing of control info in designer mode.
                With mOriginalDimensions
                    .X = Me.Left
                    .Y = Me.Top
                    .Width = Me.Width
                    .Height = Me.Height
                End With
            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnLocationChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' In the designer a resize only records the new bounds; at run time it lays the buttons out
    ''' again for the new size and repaints.
    ''' </summary>
    Protected Overrides Sub OnResize( _
        ByVal e As System.EventArgs)
        'Does not seem to be triggered when SetBoundsCore is called.
        Try
            MyBase.OnResize(e)
            If Me.DesignMode Then
                ' Catching the processing of control info in designer mode.
                With mOriginalDimensions
                    .X = Me.Left
                    .Y = Me.Top
                    .Width = Me.Width
                    .Height = Me.Height
                End With
            Else
                ' Row height and available width both come from the current size, so every resize
                ' reruns the full font fitting.
                Me.PerformLayout()
                Me.Invalidate()
            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnResize", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the designer refreshes the layout base font here; at run time the base comes from the
    ''' constructor or from FormsStandardFont.
    ''' </summary>
    Protected Overrides Sub OnFontChanged( _
        ByVal e As System.EventArgs)

        Try
            MyBase.OnFontChanged(e)
            If Me.DesignMode Then
                mFormsStandardFont = Me.Font
                Me.PerformLayout()
                Me.Invalidate()
            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnFontChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the container as focused once the base has raised Enter.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        Try
            MyBase.OnEnter(e)
            Me.mblnHasFocus = True
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnEnter", ex)
        End Try
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        Try
            MyBase.OnLeave(e)
            Me.mblnHasFocus = False
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnLeave", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles Tab without Ctrl, and Down and Up, as key-downs on this control and consumes them;
    ''' all other keys go to the base. After an exception the function returns False, the Boolean
    ''' default.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim intKey As Integer
        Try
            ' Only WM_KEYDOWN messages are examined, and WParam carries the virtual-key code
            ' compared with the Keys values below.
            If msg.Msg = &H100 Then   ' WM_KEYDOWN
                intKey = msg.WParam.ToInt32
                Select Case intKey
                    Case Keys.Tab ' Tab key
                        ' Ctrl+Tab and Ctrl+Shift+Tab fall through to the base processing; plain
                        ' Tab and Shift+Tab are redirected.
                        If System.Windows.Forms.Control.ModifierKeys <> Keys.Control And System.Windows.Forms.Control.ModifierKeys <> (Keys.Control Or Keys.Shift) Then
                            If System.Windows.Forms.Control.ModifierKeys = Keys.Shift Then
                                Me.OnKeyDown(New KeyEventArgs(Keys.Tab Or Keys.Shift))
                            Else
                                Me.OnKeyDown(New KeyEventArgs(Keys.Tab))
                            End If
                            ' Returning True stops the message from reaching normal Tab
                            ' navigation, so focus does not move on its own.
                            Return True
                        End If
                    ' Arrow keys are consumed too, so the focused radio button does not move the
                    ' selection between siblings itself.
                    Case Keys.Down ' DownArrow key
                        Me.OnKeyDown(New KeyEventArgs(Keys.Down))
                        Return True
                    Case Keys.Up ' UpArrow key
                        Me.OnKeyDown(New KeyEventArgs(Keys.Up))
                        Return True
                End Select
            End If
            ' Keys not handled above keep their normal command-key processing.
            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            ShowError("An exception occurred in DraderexChoice.ProcessCmdKey.", ex)
            ' Continue as if nothing occurred.
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Radio button for one choice: it keeps its caption with the marker turned into "&amp;", the
    ''' position of its key letter, and a back reference to the owning choice control, whose buffer
    ''' it writes on selection.
    ''' </summary>
    Friend Class DRADEREXChoiceRadioButton
        Inherits System.Windows.Forms.RadioButton

        Public Const NoMnemonic As Integer = -1
        Private mDRADEREXChoice As DRADEREXChoice
        ''' <summary>
        ''' Buffer value recorded at the last SetSelected; OnClick compares it with the field's
        ''' buffer to drop repeated clicks.
        ''' </summary>
        Private mLastDRADEREXChoiceStr As String
        Private mstrText As String
        ''' <summary>
        ''' Position of the key letter within the caption after parsing; "A _Apple" becomes "A
        ''' &amp;Apple" with the position 3, which holds "A".
        ''' </summary>
        Private mintMnemonicIndex As Integer
        Private mrctTextLocation As Rectangle
        Private mblnHasFocus As Boolean = False

        ''' <summary>
        ''' The owner must be set before parsing because ParseTextHotKey reads the owner's
        ''' MnemonicChar.
        ''' </summary>
        Public Sub New(ByVal draderexChoice As DRADEREXChoice, ByVal strText As String)
            MyBase.New()

            ' In the designer a default margin of 3 on all sides is reduced to 1.
            If Me.DesignMode Then
                If Me.Margin.All = 3 Then
                    Me.Margin = New Padding(1)
                End If
            End If


            Me.mDRADEREXChoice = draderexChoice

            Me.ParseTextHotKey(strText)

            Me.CheckAlign = ContentAlignment.MiddleLeft
        End Sub

        Public Property DRADEREXChoice() As DRADEREXChoice
            Get
                Return Me.mDRADEREXChoice
            End Get
            Set(ByVal Value As DRADEREXChoice)
                Me.mDRADEREXChoice = Value
            End Set
        End Property

        ''' <summary>
        ''' Caption is kept in a private field and returned from here; FindRadioButton and
        ''' SetSelected read the key letter from this text.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return Me.mstrText
            End Get

            Set(ByVal Value As String)
                Me.mstrText = Value
            End Set
        End Property

        Public Property MnemonicIndex() As Integer
            Get
                Return Me.mintMnemonicIndex
            End Get
            Set(ByVal Value As Integer)
                Me.mintMnemonicIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Measures the caption with TextRenderer against a practically unbounded area, adding left
        ''' and right padding; a disposed button gives an empty size of 0 by 0, the Size default.
        ''' </summary>
        Public Function MeasureString() As Size
            Dim g As Graphics
            Dim s As Size

            Try
                ' Exiting the Try on a disposed button skips handle creation and returns the
                ' default size.
                If Me.IsDisposed Then Exit Try

                g = Graphics.FromHwnd(Me.Handle)

                With g
                    ' The Graphics comes from the button's own window handle so measurement
                    ' matches the device the button draws on.
                    s = TextRenderer.MeasureText(g, Me.mstrText, Me.Font, New Size(999999, 999999), TextFormatFlags.LeftAndRightPadding)
                End With

                g.Dispose()
                Return s

            Catch ex As Exception
                ' I put the disposal in the 'catch' rather than the 'finally' block in case we got hung up here due to
                ' the control's being disposed.
                If Not g Is Nothing Then
                    g.Dispose()
                End If

                If Not Me.mstrText Is Nothing Then
                    ShowError("An error occurred in draderexChoice:MeasureString - radiobutton text: " & Me.mstrText, ex)
                Else
                    ShowError("An error occurred in draderexChoice:MeasureString - radiobutton text: nothing", ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Finds the marker and turns it into "&amp;"; the stored index is the character just after
        ''' the marker, which is the key letter.
        ''' </summary>
        Private Sub ParseTextHotKey(ByVal strText As String)
            Try
                ' With no marker IndexOf gives -1, so the index becomes 0 and the first character
                ' of the caption serves as the key letter.
                Me.mintMnemonicIndex = strText.IndexOf(Me.mDRADEREXChoice.MnemonicChar) + 1
                If Me.mintMnemonicIndex > DRADEREXChoiceRadioButton.NoMnemonic Then
                    ' Replace turns every copy of the marker into "&", not just the first.
                    Me.mstrText = strText.Replace(Me.mDRADEREXChoice.MnemonicChar.ToString, "&")
                Else
                    'At the present time, a radio button must have a mnemonic:
                    Me.mstrText = strText
                End If
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:ParseText", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first button whose key letter, upper-cased, equals ch, or Nothing when none
        ''' matches or choices is Nothing; callers pass ch already in upper case.
        ''' </summary>
        Public Shared Function FindRadioButton(ByVal choices() As DRADEREXChoiceRadioButton, _
            ByVal ch As Char) As DRADEREXChoiceRadioButton

            Dim radioChoice As DRADEREXChoiceRadioButton
            Dim chRadio As Char

            Try
                If Not IsNothing(choices) Then
                    For Each radioChoice In choices
                        If radioChoice.MnemonicIndex <> DRADEREXChoiceRadioButton.NoMnemonic Then
                            chRadio = CChar(radioChoice.Text.Chars(radioChoice.MnemonicIndex))
                            ' Only the button's letter is upper-cased here, so a lower-case ch
                            ' never matches a letter.
                            If Char.ToUpper(chRadio) = ch Then
                                'This is the radio button we're looking for.
                                FindRadioButton = radioChoice
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:FindRadioButton", ex)
            End Try
        End Function

        ''' <summary>
        ''' Makes this button the only checked one and the only tab stop, and for a user selection
        ''' writes the key letter into the owner's buffer.
        ''' </summary>
        Public Sub SetSelected()

            ' Siblings are cleared first because AutoCheck is off and nothing else unchecks them.
            DeselectButtons(Me)

            Checked = True
            ' Keeping only the checked button as a tab stop makes Tab enter the group at the
            ' current choice.
            TabStop = True

            Try

                With mDRADEREXChoice
                    If Not mDRADEREXChoice.mblnProgrammaticChange Then
                        ' The field buffer holds just the single key letter, never the caption.
                        ' That matches draderexLength and draderexMaxLength, which always report 1.
                        mDRADEREXChoice.mTextBuffer = CStr(Me.Text.Chars(MnemonicIndex))
                        .draderexFieldChanged = True

                        ' If DRADEREXChoice is checked and autofield was set, check Autofield processing.
                        If Checked Then
                            If mDRADEREXChoice.mAutoEnterField Then
                                ' Check AutoEnter processing
                                Me.DRADEREXChoice.ProcessControlBuffer(Me.DRADEREXChoice)
                            End If
                        End If
                    End If
                    ' This is recorded even during programmatic selection. OnClick compares
                    ' against it so that re-picking the current letter does nothing; OnKeyDown and
                    ' ProcessMnemonic compare against the field's buffer.
                    mLastDRADEREXChoiceStr = mDRADEREXChoice.mTextBuffer
                End With

            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:SetSelected", ex)
            End Try

        End Sub

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            Dim radioChoice As DRADEREXChoiceRadioButton

            Try
                MyBase.ProcessMnemonic(charCode)

                If Me.mintMnemonicIndex = NoMnemonic Then
                    'The user did not embed a mnemonic with
                    'this choice, so it has none.
                    Return False
                ElseIf String.Equals(CStr(charCode), mDRADEREXChoice.mTextBuffer, StringComparison.OrdinalIgnoreCase) Then
                    ' Typing the letter already in the buffer returns False without reselecting,
                    ' so the field is not marked changed again.
                    Exit Function
                Else
                    ' The search covers all sibling buttons, so the mnemonic of any choice selects
                    ' that choice, whichever button received the message.
                    radioChoice = DRADEREXChoiceRadioButton.FindRadioButton(mDRADEREXChoice.DRADEREXChoiceRadioButtons, Char.ToUpper(charCode))
                    If Not radioChoice Is Nothing Then
                        radioChoice.SetSelected()
                        Return True
                    End If
                End If

            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:ProcessMnemonic", ex)
            End Try

        End Function

        ''' <summary>
        ''' Ignores a click when the buffer already equals the value recorded at the last selection,
        ''' and while SetFocusToSelected is moving focus; otherwise raises Click and selects this
        ''' button.
        ''' </summary>
        Protected Overloads Overrides Sub OnClick(ByVal e As System.EventArgs)
            Try

                ' Before any selection the recorded value is Nothing, so the first click always
                ' proceeds.
                If Not Me.mLastDRADEREXChoiceStr Is Nothing Then
                    If mDRADEREXChoice.draderexTextBuffer = mLastDRADEREXChoiceStr Then
                        ' choice buffer value was already populated. (Note: appears to trigger twice with tab.)
                        Exit Sub
                    End If
                End If

                ' The shared flag is read here, so a programmatic focus move in any choice control
                ' blocks clicks in all of them until it is cleared.
                If mRBProgramaticChange = False Then
                    MyBase.OnClick(e)

                    SetSelected()
                End If

            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:OnClick", ex)
            End Try
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal kevent As System.Windows.Forms.KeyEventArgs)
            MyBase.OnKeyUp(kevent)
        End Sub
        ''' <summary>
        ''' Selects a sibling by its letter; a letter already in the buffer is swallowed without
        ''' base handling, and keys that match no button fall through to the base.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal kevent As System.Windows.Forms.KeyEventArgs)
            Dim chRadio As Char
            Dim radioChoice As DRADEREXChoiceRadioButton
            mblnHasFocus = True
            Try
                ' The empty Then branch sends these keys straight to the base handler.
                If kevent.Alt = True Or kevent.Control = True Or (kevent.KeyCode >= Keys.NumPad0 And kevent.KeyCode <= Keys.F24) Then
                Else
                    ' For letter keys, the KeyCode value equals the upper-case character code. Alt
                    ' and Ctrl combinations, number-pad keys and function keys skip the lookup and
                    ' go to the base handling.
                    chRadio = Char.ToUpper(Convert.ToChar(kevent.KeyCode))
                    ' Compared without regard to case, so "a" pressed while the buffer holds "A"
                    ' does nothing.
                    If String.Equals(CStr(chRadio), mDRADEREXChoice.mTextBuffer, StringComparison.OrdinalIgnoreCase) Then
                        Exit Sub
                    End If
                    ' A match selects that button and marks the key handled so it is not processed
                    ' again.
                    radioChoice = DRADEREXChoiceRadioButton.FindRadioButton(mDRADEREXChoice.DRADEREXChoiceRadioButtons, chRadio)
                    If Not radioChoice Is Nothing Then
                        radioChoice.SetSelected()
                        kevent.Handled = True
                        Exit Sub
                    End If
                End If

                MyBase.OnKeyDown(kevent)

            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:OnKeyDown", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Tracks this button's own focus, separate from the owner's flag.
        ''' </summary>
        Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
            Try
                MyBase.OnEnter(e)
                Me.mblnHasFocus = True
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:OnEnter", ex)
            End Try
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            Try
                MyBase.OnLeave(e)
                Me.mblnHasFocus = False
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:OnLeave", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Unchecks every sibling and removes it from the tab order, leaving the given button
        ''' untouched; with no buttons built it does nothing.
        ''' </summary>
        Private Sub DeselectButtons(ByVal rbChoiceToExclude As DRADEREXChoiceRadioButton)
            Dim rbChoice As DRADEREXChoiceRadioButton

            Try
                If Not mDRADEREXChoice.DRADEREXChoiceRadioButtons Is Nothing Then
                    For Each rbChoice In mDRADEREXChoice.DRADEREXChoiceRadioButtons
                        If Not rbChoice Is rbChoiceToExclude Then
                            rbChoice.Checked = False
                            rbChoice.TabStop = False
                        End If
                    Next
                End If
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:DeselectButtons", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Rounds up to the next whole number: 2.3 converts to 2, leaves 0.3, and becomes 3; 2.5
        ''' converts to 2 under round-half-to-even, leaves 0.5, and also becomes 3.
        ''' </summary>
        Private Function RoundUp(ByVal sngValue As Single) As Integer
            Try
                RoundUp = Convert.ToInt32(sngValue)
                If sngValue - RoundUp > 0 Then RoundUp += 1
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:RoundUp", ex)
            End Try
        End Function

    End Class

#Region "iDraderexBufferControl Properties"

    Public Property draderexDataType() As Main.draderexDataTypes
        Get
            draderexDataType = mDataType
        End Get
        Set(ByVal Value As Main.draderexDataTypes)
            mDataType = Value
        End Set
    End Property

    Public Property draderexDateSeparator() As Main.draderexDateSeparator
        Get
            draderexDateSeparator = mDateSeparator
        End Get
        Set(ByVal Value As Main.draderexDateSeparator)
            mDateSeparator = Value
        End Set
    End Property

    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            draderexFieldType = mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    Public Property draderexEditRules() As Object
        Get
            draderexEditRules = mEditRules
        End Get
        Set(ByVal Value As Object)
            mEditRules = Value
        End Set
    End Property

    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            draderexAutoEnterField = mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property

    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            draderexEnhancement = mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
            ' Catching the processing of control info in designer mode.
            ' FormsManager.Run() runs the form and then closes it immediately, so the change to the dimensions in the event handler
            ' for the enhancement definition screen do not get reflected. This gets around that.
            If Me.DesignMode Then draderexOriginalEnhancement = Value
        End Set
    End Property

    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            draderexFieldPosition = mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the buffer rebuilds the buttons and checks the one whose letter matches the new
    ''' value's first character.
    ''' </summary>
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return Me.mTextBuffer
        End Get
        Set(ByVal Value As String)
            Try
                Me.mTextBuffer = Value
                ' Nothing or an empty value is stored but returns early, so the buttons are
                ' neither rebuilt nor unchecked and the previous choice stays shown.
                If Value Is Nothing Then
                    Exit Property
                ElseIf Value.Equals(String.Empty) Then
                    Exit Property
                End If
                ' Allocate radio buttons if they don't exist. This gets the programatic 
                ' form to work. (i.e. without additional logic being coded beyond initialization of the choice object)
                Me.AllocateRadioButtons()
                ' The rebuild always runs before the selection, since AllocateRadioButtons leaves
                ' every button unchecked.
                Me.SelectRadioButtonByTextBuffer()
                ' Make sure that defaults will show for empty screens.
                Me.Invalidate()
            Catch ex As Exception
                ShowError("An error occurred in draderexChoice:draderexTextBuffer", ex)
            End Try
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(False)> _
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            draderexColumn = mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            draderexName = mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            draderexNumber = mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   <Browsable(False)> _
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            draderexOriginalDimensions = mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(False)> _
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            draderexRow = mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    ''' <summary>
    ''' Field length is fixed at one character, matching the single key letter kept in the buffer;
    ''' the setter ignores its value.
    ''' </summary>
    <DefaultValue(1)> _
    <Browsable(False)> _
    Public Overridable Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return 1
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            draderexInBuffer = mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(False)> _
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            draderexFieldChanged = mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Browsable(False)> _
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            draderexHasError = mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    <Browsable(True), _
     Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            draderexKeyableScreens = mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property

    ''' <summary>
    ''' In the designer the value is also copied into draderexOriginalReadOnlyState.
    ''' </summary>
    Public Property draderexReadonly() As Boolean
        Get
            draderexReadonly = mReadOnly
        End Get

        Set(ByVal Value As Boolean)
            mReadOnly = Value
            ' Catching the processing of control info in designer mode.
            ' FormsManager.Run() runs the form and then closes it immediately, so the change to the dimensions in the event handler
            ' for the enhancement definition screen do not get reflected. This gets around that.
            If Me.DesignMode Then draderexOriginalReadOnlyState = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            draderexOriginalEnhancement = mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            draderexOriginalReadOnlyState = mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property

    <Browsable(True)> _
        <DefaultValue(False)> _
    Public Property draderexAllowNonPrintableChars() As Boolean
        Get
            Return Me.mAllowNonPrintableChars
        End Get
        Set(ByVal Value As Boolean)
            Me.mAllowNonPrintableChars = Value
        End Set
    End Property

    ''' <summary>
    ''' No check is made here; every value passes.
    ''' </summary>
    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return True
    End Function

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            garreFenString = mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

    <Browsable(True), DefaultValue(2)> Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mDraderexControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = Value
        End Set
    End Property

    Public Property draderexDataSource() As String
        Get
            Return mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property

#End Region

#Region "  iDraderexBufferControl Methods "

    ''' <summary>
    ''' Replaces the layout base font; the new font takes effect at the next PerformLayout, which
    ''' this setter does not call.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property FormsStandardFont() As Font
        Set(ByVal Value As Font)
            mFormsStandardFont = Value
        End Set
    End Property
    ''' <summary>
    ''' Called by a button's SetSelected when auto-enter is on, so in that path the AutoEnter action
    ''' is the one raised; buffCtl is passed through unchanged as the event sender.
    ''' </summary>
    Public Sub ProcessControlBuffer(ByVal buffCtl As iDraderexBufferControl)
        Try
            If draderexAutoEnterField Then
                RaiseEvent ProcessControl(buffCtl, iDraderexBufferControl.UserAction.AutoEnter)
            Else
                ' No field Control processing.
                RaiseEvent ProcessControl(buffCtl, iDraderexBufferControl.UserAction.None)
            End If
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:ProcessControlBuffer", ex)
        Finally
        End Try
    End Sub
#End Region
#Region "Hide Inherited properties of base class"

    ' draderexChoice length is always 1.
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return 1
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer and not serialized; layout ignores this font and uses
    ''' mFormsStandardFont instead.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
        End Set
    End Property

#End Region

#Region " Additional Control code "

    ''' <summary>
    ''' Each show or hide rebuilds the buttons from Choices and reselects from the buffer, so
    ''' choices set before the control became visible are built here.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            Me.AllocateRadioButtons()
            Me.SelectRadioButtonByTextBuffer()
            Me.Invalidate()
        Catch ex As Exception
            ShowError("An error occurred in draderexChoice:OnVisibleChanged", ex)
        End Try
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' ProcessCmdKey sends Tab, Shift+Tab, Up and Down here; the base raises the KeyDown event so
    ''' form-level handlers receive these keys.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub



#End Region

End Class
