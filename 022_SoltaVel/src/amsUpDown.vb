Imports Draderex.Utils

<ToolboxBitmap(GetType(amsUpDown), "UpDown.bmp")> _
Partial Public Class amsUpDown : Inherits DRADEREXNumeric

#Region "Class Member Declarations"
    'Flags
    Private mstrOriginalValue As String = String.Empty
    Private mblnProgrammaticChange As Boolean = False

    'Timer for continuous adjustment of the UpDown buttons
    Private mTimer As System.Windows.Forms.Timer

    'The button on which the timer runs
    Private mbtnTimed As Button
    Private msngArrowPointSize As Single = -1
    Private msizeArrow As System.Drawing.Size

    'Bitmaps for the arrows
    Private mbmUp, mbmDown As Bitmap

    'Intervals for automatic adjustment of up/down values
    Private Enum Intervals
        ''' <summary>
        ''' Values are milliseconds for the Windows Forms timer. A held button steps through
        ''' them from Slow down to VeryFast.
        ''' </summary>
        VeryFast = 50
        Fast = 100
        Medium = 500
        Slow = 1000
    End Enum
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region

#Region "Class Property Accessors"

    ''' <summary>
    ''' Re-declared only to hide the property from the designer's property grid. Get and set
    ''' pass straight to the base.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Shadows Property AllowShowAssistor() As Boolean
        Get
            Return MyBase.AllowShowAssistor
        End Get
        Set(ByVal Value As Boolean)
            MyBase.AllowShowAssistor = Value
        End Set
    End Property

    '------------------------------------
    ' This declaration demonstrates 
    ' customizing the property metadata 
    'by setting the value of the property 
    'or attributes associated with the property. 
    '------------------------------------
    '
    ' CATEGORY, DESCRIPTION, DESIGNER ATTRIBUTES, and DEFAULT VALUE
    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(0), _
        System.ComponentModel.Description("the minimum value of the numeric field.")> _
        Public Property amsMinimum() As Single
        Get
            Return msngMinimum
        End Get
        Set(ByVal Value As Single)
            msngMinimum = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(0), _
        System.ComponentModel.Description("the maximum value of the numeric field.")> _
        Public Property amsMaximum() As Single
        Get
            Return msngMaximum
        End Get
        Set(ByVal Value As Single)
            msngMaximum = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(0), _
        System.ComponentModel.Description("the amount with which to increment the value of the numeric field.")> _
    Public Property amsIncrement() As Single
        Get
            Return msngIncrement
        End Get
        Set(ByVal Value As Single)
            'Validation
            If msngIncrement > 0 And msngIncrement <= (msngMaximum - msngMinimum) Then
                msngIncrement = Value
            End If
            msngIncrement = Value
        End Set
    End Property

    ''' <summary>
    ''' All three start at 0, so until they are set, only 0 is in range and a step adds nothing.
    ''' </summary>
    Private msngMinimum As Single
    Private msngMaximum As Single
    Private msngIncrement As Single
#End Region

#Region "Class Method Declarations"
    ''' <summary>
    ''' Provides the derived classes with the opportunity to create
    ''' the child controls.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        Try
            ' The panel holding the arrow buttons becomes the assistor, and it is not limited
            ' to showing only while the control has focus.
            Me.ShowAssistorOnFocusOnly = False
            Me.AllowShowAssistor = True
            Me.Assistor = Me.mPanel

            '
            ' Load the icon into the bitmap, then into the picture box.
            '
            Dim nativeBitmapHandle As IntPtr = AssistorTextBox.LoadResourceImage(IntPtr.Zero, OBM_COMBO, 0, 0, 0, 32832)
            ' If the handle is zero, the sub exits before the arrow bitmaps exist and before
            ' the buttons are added to the panel.
            If nativeBitmapHandle.Equals(IntPtr.Zero) Then Exit Sub

            ' Two bitmaps are made from the same handle so that rotating the up image leaves
            ' the down image untouched.
            Me.mbmUp = Bitmap.FromHbitmap(nativeBitmapHandle)
            Me.mbmDown = Bitmap.FromHbitmap(nativeBitmapHandle)

            '
            ' Set the transparency.
            '
            Dim colTrans As Color = Me.mbmUp.GetPixel(0, 0)
            ' The top-left pixel is taken as the background colour and made transparent.
            Me.mbmUp.MakeTransparent(colTrans)
            ' The up arrow is the same glyph turned upside down.
            Me.mbmUp.RotateFlip(Drawing.RotateFlipType.Rotate180FlipNone)

            colTrans = Me.mbmDown.GetPixel(0, 0)
            Me.mbmDown.MakeTransparent(colTrans)

            Me.mPanel.Controls.Add(Me.mbtnUp)
            Me.mPanel.Controls.Add(Me.mbtnDown)
        Catch ex As Exception
            Call GarreFenDlg.ShowError(ex.Message)
        End Try
    End Sub

    Private Sub mPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPanel.Resize
        Me.mbtnUp.Width = Me.mPanel.Width
        ' Each button takes half the panel height with integer division. A panel 21 pixels
        ' high gives two 10-pixel buttons and leaves a 1-pixel gap between the top and bottom
        ' docked buttons.
        Me.mbtnUp.Height = Me.mPanel.Height \ 2
        Me.mbtnDown.Width = Me.mPanel.Width
        Me.mbtnDown.Height = Me.mPanel.Height \ 2
    End Sub

    ''' <summary>
    ''' Used in the base class: AmsTextBox.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <exception cref="None.">
    ''' </exception>
    Protected Overrides ReadOnly Property AssistorWidth() As Integer
        Get
            ' Height 20 gives 15. Height 22 gives 16.5, which CType rounds to the even number
            ' 16.
            Return CType(Me.Height * 0.75, Integer)
        End Get
    End Property

    ''' <summary>
    ''' Classes which implement this interface provide a procedure to validate the value 
    ''' of the control and to indicate that Is either valid data Or invalid data through 
    ''' the use of a public method And a public property.
    ''' </summary>
    ''' <returns>True - The data are valid.  False - The data are not valid.</returns>
    ''' <remarks></remarks>
    ''' <exception cref="None."></exception>
    Protected Overrides Function Validate() As Boolean
        ' The result always equals the base class result.
        If MyBase.Validate() Then
            Try
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' This function is used before the check is placed into the underlying 
    ''' data store.  It is intended to centralize the validation and conversion
    ''' of the preview text before the checked value is set.  This allows pseudo-
    ''' single binding to work correctly by enforcing the validation before the
    ''' conversion is attempted.
    ''' </summary>
    ''' <param name="strPreviewText">On entry, the control constructs the 
    ''' prospective text and places it into this variable for validation.
    ''' When the function returns, this parameter contains the formatted
    ''' value guaranteed to convert to a number.</param>
    ''' <param name="intSelectionStart">On entry, the control determines where
    ''' the user placed the cursor when changing the text (if at all).  
    ''' When the function returns, this parameter contains the correct
    ''' selection start index within the preview text.</param>
    ''' <returns>True if the prospective text represents a number within
    ''' the range of known values; False otherwise.</returns>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Protected Overrides Function ValidatePreviewText(ByRef strPreviewText As String, ByRef intSelectionStart As Integer) As Boolean
        Dim sngNewValue As Single

        'Validate the base class
        If Not MyBase.ValidatePreviewText(strPreviewText, intSelectionStart) Then
            Return False
        End If

        Try
            'Convert the value into a numeric value for range evaluation
            ' Bug fix for MainKey problem (e.g., existing value = actual value = 0.5, 
            '       position = 0, new key = "D5", produces invalid value of "5.0.")
            sngNewValue = Me.GetValueAsSingle(strPreviewText)
        Catch ex As OverflowException
            'Value was technically a number, but is outside
            'of the range of Single.  In such a case, this
            'should be treated as X > Me.msngMax
            '
            'Attempting to assign the new text into the 
            'control will generate a FormatException
            'and the check will fail.
            '
            Return True
        Catch ex As FormatException
            'Value could not be converted into a single 
            'because part of the text is either not a number
            'or contains a number format separator (CurrencySymbol,
            'PositiveSign, NegativeSign, etc...)
            Return True
        Catch ex As ArgumentException
            'Value could not be converted into a single
            'because the length of the preview text is 0;
            'may be possible, but not sure...
            Return True
        Catch ex As Exception
            ' Any other exception rejects the preview text.
            Return False
        End Try

        ' Only in-range previews are accepted, and the arrow buttons are updated to the typed
        ' value at once.
        If Me.ValidRange(sngNewValue) Then
            Call EnableButtons(sngNewValue)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Apply increment or decrement to the current value of the Up/Down box.
    ''' </summary>
    ''' <param name="sngIncrement">Value to be added to the value already displayed.
    ''' Negative value to subtract from the value already displayed.</param>
    ''' <remarks></remarks>
    Private Sub ApplyIncrement(ByVal sngIncrement As Single)
        Try
            Dim decNewValue As Decimal
            Dim decIncrement As Decimal
            Dim sngNewValue As Single   ' Bug fix for MS Access version
            Dim intSpaceCount As Integer

            ' An empty box takes no step. Any downward change jumps straight to the minimum
            ' and any upward change straight to the maximum, whatever the increment.
            If Me.Text.Trim.Equals(String.Empty) Then
                If sngIncrement < 0 Then
                    Me.Text = Me.amsMinimum
                Else
                    Me.Text = Me.amsMaximum
                End If
                'Bug fix for MS Access version
                sngNewValue = CType(Me.Text, Single)
            Else
                ' Get the current value.
                Dim strValue As String
                strValue = Me.Text

                ' Count the consecutive spaces in the 
                ' beginning of the Up/Down box
                For intSpaceCount = 0 To strValue.Length - 1
                    ' Leading spaces are counted so the rewritten text keeps the same left
                    ' padding. "  4" stepped by 1 becomes "  5". The loop always stops at a
                    ' non-space character because all-space text was handled above.
                    If Not strValue.Chars(intSpaceCount).Equals(" "c) Then
                        Exit For
                    End If
                Next

                ' Bug fix for MS Access version:
                sngNewValue = Me.GetValueAsSingle(strValue)

                ' Round the new value to the desired number 
                ' of decimal places.
                decNewValue = CType(sngNewValue, Decimal)
                decNewValue = Decimal.Round(decNewValue, Me.DecimalDigits)

                ' Calculate the new value and round it.
                decIncrement = CType(sngIncrement, Decimal)
                decNewValue = decNewValue + decIncrement
                decNewValue = Decimal.Round(decNewValue, Me.DecimalDigits)

                ' Bug fix for MS Access version:
                sngNewValue = CType(decNewValue, Single)

                ' Check whether the new value is within the range
                If Me.ValidRange(sngNewValue) Then
                    Me.Text = Space(intSpaceCount) & Convert.ToString(sngNewValue)
                Else
                    ' An out-of-range result puts back the original text, padding included, so
                    ' stepping never moves the value outside the minimum and maximum.
                    Me.Text = strValue
                End If
            End If
            ' This runs even when the candidate was rejected. For a value of 9 with an
            ' increment of 3 and a maximum of 10, the text stays 9 but the candidate 12
            ' disables the up button.
            Call Me.EnableButtons(sngNewValue)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:ApplyIncrement", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enable or disable buttons based on whether the new value 
    ''' obtained by adding the up/down increment to the passed
    ''' value is equal to the minimum or maximum value 
    ''' </summary>
    ''' <param name="sngValue">Current value of the up/down box to
    ''' which increment or decrement is added</param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub EnableButtons(ByVal sngValue As Single)
        ' Each button is enabled only if one more full step stays within bounds. With a
        ' maximum of 10, an increment of 3 and a value of 8, the up button is disabled even
        ' though 10 has not been reached.
        Me.mbtnUp.Enabled = (sngValue + Me.msngIncrement) <= Me.msngMaximum
        Me.mbtnDown.Enabled = (sngValue - Me.msngIncrement) >= Me.msngMinimum
    End Sub

    ''' <summary>
    ''' Gets the value of the NumericUpDown
    ''' as a Single and validates the value.
    ''' </summary>
    ''' <param name="strText">The specified string which provides the value (e.g., -0.075-)</param>
    ''' <returns>The numeric value of the control's text
    ''' property if it is a valid value.
    ''' Otherwise, raises an ArgumentException.</returns>
    ''' <remarks></remarks>
    Private Function GetValueAsSingle(ByVal strText As String) As Single
        Try
            Dim decValue As Decimal, intPos As Integer
            Dim sngReturnValue As Single
            Dim strOutValue As String

            'Handle the case where the "-" has been placed at the end of the string by the user.
            Dim intLength As Integer = strText.Length
            ' A trailing minus is moved to the front, so "0.075-" reads as "-0.075". IndexOf
            ' finds the first "-", so "-5-" is left as is. A lone "-" is not rewritten because
            ' the length must exceed 1.
            If intLength > 1 And strText.IndexOf("-"c) = (intLength - 1) Then
                strOutValue = "-" & strText.Substring(0, strText.Length - 1)
            Else
                strOutValue = String.Copy(strText)
            End If

            ' Every space is removed, including inner ones, so "1 000" converts as "1000".
            While True
                ' Look for spaces in (presumably) a string containing digits.
                intPos = strOutValue.IndexOf(" ")
                If intPos < 0 Then
                    ' No more spaces, it is OK.
                    Exit While
                End If

                ' Remove the space by concatenating the string.
                strOutValue = strOutValue.Substring(0, intPos) & _
                    strOutValue.Substring(intPos + 1, strOutValue.Length - (intPos + 1))
            End While

            ' Get the value.
            strOutValue.Replace(" ", String.Empty)
            strOutValue.Trim()

            sngReturnValue = Convert.ToSingle(strOutValue)

            ' Round it to the designated number of decimal places.
            decValue = CType(sngReturnValue, Decimal)
            decValue = Decimal.Round(decValue, Me.DecimalDigits)
            sngReturnValue = CType(decValue, Single)

            Return sngReturnValue

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Determine whether the Up-Down value is within 
    ''' accepted range
    ''' </summary>
    ''' <param name="sngValue"></param>
    ''' <returns>True if value is within the range, otherwise False.</returns>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Function ValidRange(ByVal sngValue As Single) As Boolean
        ' Both bounds are inclusive. Since minimum and maximum both start at 0, a control that
        ' has not been configured accepts only 0.
        Return (sngValue >= Me.msngMinimum) And (sngValue <= Me.msngMaximum)
    End Function

    ''' <summary>
    ''' Create and initialize the timer used to manage automatic
    ''' adjustment of up/down buttons
    ''' </summary>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub CreateTimer()
        Try
            If mTimer Is Nothing Then
                mTimer = New System.Windows.Forms.Timer()
                With mTimer
                    AddHandler .Tick, AddressOf Me.ElapsedEventHandler
                    ' The first automatic repeat comes 1000 ms after the press.
                    .Interval = Intervals.Slow
                    .Start()
                End With
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:CreateTimer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stop, remove the events, and destroy the timer used to manage
    ''' automatic adjustment of the up/down buttons
    ''' </summary>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub DestroyTimer()
        Try
            If Not mTimer Is Nothing Then
                With mTimer
                    .Stop()
                    ' The handler is removed before disposal so the disposed timer keeps no
                    ' reference back to this control.
                    RemoveHandler .Tick, AddressOf Me.ElapsedEventHandler
                    .Dispose()
                End With
                ' Clearing the field lets the Nothing check in CreateTimer build a new timer
                ' on the next press.
                mTimer = Nothing
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:DestroyTimer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles Elapsed events for the timer with which the Up-
    ''' Down commands are automated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub ElapsedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A disabled button receives no mouse-up, so the repeat ends here instead.
            If mbtnTimed Is Nothing OrElse Not mbtnTimed.Enabled Then
                Me.DestroyTimer()
                mbtnTimed = Nothing
                Exit Sub
            End If
            Dim timerCur As System.Windows.Forms.Timer, intInterval As Integer
            ' Any button other than the up button decrements, which covers the down button.
            If mbtnTimed Is mbtnUp Then
                ApplyIncrement(Me.msngIncrement)
            Else
                ApplyIncrement(-Me.msngIncrement)
            End If
            timerCur = mTimer
            intInterval = timerCur.Interval
            ' Each tick shortens the next wait by one stage. A held button repeats after 1000
            ' ms, then 500, then 100, and after that every 50 ms. VeryFast has no branch, so
            ' the pace stays there until the timer is destroyed.
            If intInterval = Intervals.Slow Then
                timerCur.Interval = Intervals.Medium
            ElseIf intInterval = Intervals.Medium Then
                timerCur.Interval = Intervals.Fast
            ElseIf intInterval = Intervals.Fast Then
                timerCur.Interval = Intervals.VeryFast
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:ElapsedEventHandler", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the MouseMove events for the Up-Down buttons
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim btn As Button
        Try
            btn = DirectCast(sender, Button)
            ' Only the button that started the repeat can pause or resume it. Moves over the
            ' other button are ignored.
            If mbtnTimed Is btn Then
                ' Leaving the button's client area stops the repeat and resets the pace to
                ' Slow. Coming back therefore restarts at the slowest rate rather than where
                ' it left off.
                If e.X < 0 Or e.X > (btn.Width - 1) Or _
                    e.Y < 0 Or e.Y > (btn.Height - 1) Then

                    With mTimer
                        .Stop()
                        .Interval = Intervals.Slow
                    End With
                ElseIf e.Button = MouseButtons.Left Then
                    ' Re-entering the area with the left button still held resumes repeating.
                    mTimer.Enabled = True
                End If
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:MouseMoveEventHandler", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Paint events for the UP button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnUp_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mbtnUp.Paint
        Try
            ' The image is stretched to fill the button's client rectangle, so it has to be
            ' redrawn whenever the size changes.
            e.Graphics.DrawImage(mbmUp, mbtnUp.ClientRectangle)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:mbtnUp_Paint", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Paint events for the DOWN button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnDown_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mbtnDown.Paint
        Try
            e.Graphics.DrawImage(mbmDown, mbtnDown.ClientRectangle)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:mbtnDown_Paint", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This function raises the MouseWheel event for the control
    ''' and is used to trap the MouseWheel event with the associated
    ''' handler defined in the containing form.
    ''' </summary>
    ''' <param name="e">Standard event argument.</param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)

        Try
            ' One wheel notch reports a delta of 120, so the integer division turns the turn
            ' into whole steps. A delta of 240 gives two steps up and -120 gives one step
            ' down. A partial delta below 120 gives zero steps and leaves the value unchanged.
            Dim intMultiple As Integer = Convert.ToInt32(e.Delta \ 120)
            ' A negative delta gives a negative multiple, so the value decreases.
            Call Me.ApplyIncrement(intMultiple * Me.msngIncrement)
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:OnMouseWheel", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Event handler for user-supplied actions - it starts a timer
    ''' for the automatic increment or decrement
    ''' of the Up-Down value 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnUp_MouseDown( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnUp.MouseDown
        ' The increment or decrement method is called an initial time
        ' to increment or decrement the value when the standard control
        ' is pushed.
        Me.ApplyIncrement(msngIncrement)

        ' The control is stored for the timer event and the timer started.
        mbtnTimed = mbtnUp
        ' The first step has already been applied on the press, and the timer only adds
        ' repeats. CreateTimer does nothing if a timer already exists, so a running timer
        ' keeps its current pace.
        Me.CreateTimer()
    End Sub

    ''' <summary>
    ''' Event handler for user-supplied actions - it starts a timer
    ''' for the automatic increment or decrement
    ''' of the Up-Down value 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnDown_MouseDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnDown.MouseDown
        ' The increment or decrement method is called an initial time
        ' to increment or decrement the value when the standard control
        ' is pushed.
        Me.ApplyIncrement(-msngIncrement)

        ' The control is stored for the timer event and the timer started.
        mbtnTimed = mbtnDown
        Me.CreateTimer()
    End Sub

    ''' <summary>
    ''' Event handler for user-supplied actions - it stops and
    ''' and destroys the timer used for the automatic increment 
    ''' or decrement of the Up-Down value 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnUp_MouseUp( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnUp.MouseUp
        ' Destroying the timer means the next press builds a fresh one starting at the Slow
        ' pace. Focus goes back to the control so keyboard input, including Alt with an arrow,
        ' reaches it after a click on a button.
        Me.DestroyTimer()
        mbtnTimed = Nothing
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Event handler for user-supplied actions - it stops and
    ''' and destroys the timer used for the automatic increment 
    ''' or decrement of the Up-Down value 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnDown_MouseUp( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnDown.MouseUp
        ' Same teardown as for the up button, so either button's release ends any repeat.
        Me.DestroyTimer()
        mbtnTimed = Nothing
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Handle the MouseMove event for the Up arrow button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnUp_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnUp.MouseMove
        Call Me.MouseMoveEventHandler(sender, e)
    End Sub

    ''' <summary>
    ''' Handle the MouseMove event for the Down arrow button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Private Sub mbtnDown_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mbtnDown.MouseMove
        Call Me.MouseMoveEventHandler(sender, e)
    End Sub

    ''' <summary>
    ''' This function defines the action which occurrs when the
    ''' ALT-DOWN key combination is pressed.  When overridden,
    ''' it allows the control to toggle the visibility of the
    ''' drop-down listbox.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Protected Overrides Sub OnAltDownKeyDown()
        'Do Nothing!
    End Sub

    ''' <summary>
    ''' Handles KeyDown events for the Up-Down control
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <exception cref="None.">None.</exception>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        Try
            ' Alt must be the only modifier held, so Ctrl+Alt+Up does nothing here. The base
            ' handler has already run by this point.
            If ModifierKeys = Keys.Alt Then
                If e.KeyCode.Equals(System.Windows.Forms.Keys.Up) Then
                    ApplyIncrement(Me.msngIncrement)
                ElseIf e.KeyCode.Equals(System.Windows.Forms.Keys.Down) Then
                    ApplyIncrement(-Me.msngIncrement)
                End If
            End If
        Catch ex As Exception
            Call GarreFenDlg.ShowError("An error occurred in SoltaVel:AmsUpDown:OnKeyDown", ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Try
            ' Repaint so the stretched arrow images follow the new size.
            mbtnUp.Invalidate()
            mbtnDown.Invalidate()
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
