Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Draderex.Utils.Win32
Imports DevExpress.XtraEditors.Repository

Partial Public MustInherit Class AssistorTextBox
    Inherits draderexTextBox

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' This control's TAG property will point to this AssistorTextBox
        '  this will be useful to the ObjectTool when the AssistorTextBox
        '  is instantiated from the ObjectTool.
        mctlAssistor = mbtnDefaultAssistor
        ' The button's Tag points back to this textbox so code holding only the button can reach
        ' it.
        mbtnDefaultAssistor.Tag = Me
        ' listen for clicks on the DefaultAssistor
        AddHandler mbtnDefaultAssistor.Click, AddressOf Assistor_Click
        ' listen for visibility changes on the Assistor's visibility changes
        AddHandler mbtnDefaultAssistor.VisibleChanged, AddressOf AssistorVisibleChanged
        ' The field has no initializer; this makes it match DefaultValue(True).
        mAllowShowAssistor = True
    End Sub

#End Region

#Region " Declarations "
    ' these are common to many of the draderex controls

    Protected Const OBM_COMBO As Integer = 32738
    Protected Const IMAGE_BITMAP As Integer = 0
    Protected Const LR_DEFAULTSIZE As Integer = &H40
    Protected Const LR_SHARED As Integer = &H8000

    Protected WithEvents mfrmAssistor As AssistorTextBoxForm  ' the Assistor form
    Protected WithEvents mfrmCtlAssistor As AssistorTextBoxControl ' the Assistor control
    Private mctlAssistor As Control ' this is the Assistor button or control that's used
    ' on this form - it defaults to the form's Assistor button, and you can set it to
    ' *your* Assistor button or custom control.
    Private mLoadFromGridCell As Boolean  ' records whether a AssistorForm is being loaded from a grid cell.

#End Region

#Region " Define the Assistor Charateristics "
    Private msngDownArrowPointSize As Single = -1     ' this tracks the point size of the button font
    Private msizeDownArrow As Size = Size.Empty       ' this tracks the size used to draw the down arrow

    ' these are used to determine if the Form is legacy or not
    Private mblnFormLegacyChecked As Boolean = False
    Private mblnFormLegacy As Boolean = False

#End Region

    Private mAllowShowAssistor As Boolean ' controls whether the Assistor will be visible or not
    ''' <summary>
    ''' Stays True until IsFormLegacy first decides the form type, which then overwrites it.
    ''' </summary>
    Private mblnShowAssistorOnFocusOnly As Boolean = True ' controls whether Assistor shows as soon as the control gains focus, or only when the user clicks on the Assistor

    ' these allow access to Win32 API functions and definitions
    Protected Declare Auto Function LoadResourceImage Lib "user32" Alias "LoadImageA" _
        (ByVal hInst As IntPtr, ByVal lpsz As Integer, ByVal un1 As Integer, _
        ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As Integer) As IntPtr
    Protected Declare Auto Function DeleteObject Lib "gdi32" _
    Alias "DeleteObject" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' Returns the focused window attached to this thread's message queue, or zero.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetFocus")> _
    Public Shared Function GetFocus() As IntPtr
    End Function

#Region " Methods that must be overridden "

    Protected Overridable Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm
        Return Nothing
    End Function

    ''' <summary>
    ''' Has no Return, so the base yields Nothing; classes that use the panel must override it.
    ''' </summary>
    Protected Overridable Function AllocateAssistorTextBoxControl() As AssistorTextBoxControl
    End Function

#End Region

#Region " Assistor - Declarations, Properties and Methods "

    Protected ReadOnly Property DefaultAssistor() As Control
        Get
            Return Me.mbtnDefaultAssistor
        End Get
    End Property

    <Description("The Assistor control.  The default is a 3D button with a down arrow.") _
     , Browsable(False)> _
    Public Property Assistor() As Control
        Get
            Return mctlAssistor
        End Get
        Set(ByVal Value As Control)
            Try
                ' reset wiring to the old bdassistor if the new assistor isn't it
                If mctlAssistor Is mbtnDefaultAssistor Then
                    ' change in Assistor
                    If Value IsNot mbtnDefaultAssistor Then
                        ' A custom assistor gets no Click wiring from this class; only the default
                        ' button calls Assistor_Click.
                        RemoveHandler mbtnDefaultAssistor.Click, AddressOf Assistor_Click
                    End If
                Else ' if it's a change back to the default Assistor, add the handler
                    If Value Is mbtnDefaultAssistor Then
                        AddHandler mbtnDefaultAssistor.Click, AddressOf Assistor_Click
                    End If
                End If
                ' set the Assistor
                mctlAssistor = Value
                ' In focus-only mode a newly set assistor waits for the textbox to gain focus;
                ' otherwise it is shown and placed at once.
                If Not draderexReadonly And mAllowShowAssistor And (Not mblnShowAssistorOnFocusOnly) Then
                    Me.ShowAssistor()
                    Me.MoveAssistorLocation()
                End If
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in AssistorTextBox.Assistor property", ex)
            End Try
        End Set
    End Property

#End Region

#Region " Readonly - Declarations, Properties and Methods "

    Public Overrides Property draderexReadonly() As Boolean
        Get
            Return MyBase.draderexReadonly
        End Get
        Set(ByVal Value As Boolean)
            MyBase.draderexReadonly = Value
            ' hide the Assistor if the control was set to Readonly
            If Value Then
                ' Only hides; setting read-only back to False doesn't reshow the assistor, which
                ' returns on the next focus, resize or visibility change that shows it.
                If mctlAssistor.Visible Then
                    Me.HideAssistor()
                End If
            End If
        End Set
    End Property

#End Region ' Readonly - Declarations, Properties and Methods

#Region " AllowShowAssistor - Declarations, Properties and Methods "

    ' AllowShowAssistor - whether or not to show the Assistor - defaults to True
    <DefaultValue(True), Browsable(True), _
      Description("Whether or not to show the Assistor - usually True and Defaults to True.")> _
    Public Property AllowShowAssistor() As Boolean
        Get
            Return Me.mAllowShowAssistor
        End Get
        Set(ByVal Value As Boolean)
            mAllowShowAssistor = Value
        End Set
    End Property

#End Region ' AllowShowAssistor - Declarations, Properties and Methods

#Region " ShowAssistorOnFocusOnly - Declarations, Properties and Methods "

    ' ShowAssistorOnFocusOnly - Show the assistor on focus only
    <DefaultValue(True), Browsable(False), _
    Description("Show the Assistor ONLY when the textbox control gains focus - usually True and Defaults to True.")> _
    Protected Property ShowAssistorOnFocusOnly() As Boolean
        Get
            Return mblnShowAssistorOnFocusOnly
        End Get
        Set(ByVal Value As Boolean)
            mblnShowAssistorOnFocusOnly = Value
        End Set
    End Property

#End Region ' ShowAssistorOnFocusOnly - Declarations, Properties and Methods

#Region " LoadFromGridCell - Declarations, Properties and Methods "
    <Description("Gets/Sets whether the Assistor Form is being loaded from a grid cell."), Browsable(True)> _
    Public Property LoadFromGridCell() As Boolean
        Get
            Return mLoadFromGridCell
        End Get

        Set(ByVal Value As Boolean)
            mLoadFromGridCell = Value
        End Set
    End Property
#End Region


    ' this is a public accessor to the AssistorForm
    Public ReadOnly Property AssistorForm() As AssistorTextBoxForm
        Get
            Return mfrmAssistor
        End Get
    End Property
    ' this is a public accessor to the AssistorControl

    Public ReadOnly Property AssistorFormControl() As AssistorTextBoxControl
        Get
            Return mfrmCtlAssistor
        End Get
    End Property

#Region " Methods for showing and hiding the AssistorForm "

    Public Sub ShowAssistorControl()
        Try
            ' Read-only blocks every way of opening: click, F12 and Alt+Down all end here or in
            ' ShowAssistorForm.
            If Me.draderexReadonly Then : Exit Sub : End If
            If mfrmCtlAssistor Is Nothing Then
                ' The panel is built once, hosted in the textbox's grandparent, and kept for later
                ' shows.
                mfrmCtlAssistor = Me.AllocateAssistorTextBoxControl()
                mfrmCtlAssistor.AssistorTextBox = Me
                If TypeOf mfrmCtlAssistor Is SelectWizardControl Then
                    Dim ctl As SelectWizardControl = mfrmCtlAssistor
                    ' Needs a grandparent whose Tag is set; the module name is taken from it.
                    CType(mfrmCtlAssistor, SelectWizardControl).ModuleName = Parent.Parent.Tag.ToString
                    If Not ctl.InitializedDbs Then
                        ctl.InitializeDBs()
                    End If
                End If
                ' The panel always uses this fixed 8.25 pt font, whatever the textbox's font is.
                mfrmCtlAssistor.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                Parent.Parent.Controls.Add(mfrmCtlAssistor)
            End If

            With mfrmCtlAssistor
                .Show()
                .BringToFront()
                .CenterPanel()

                If SystemInformation.IsSnapToDefaultEnabled Then
                    'Snap the mouse to the default button.
                    'cfrmObject sets the 'Accept' button to the nbtnOK button. The GetNextControl fcn can't find
                    ' the button on the cfrmObject since it's form the base class, so I explicitly look for
                    ' and save the button here.
                    Dim ctl As Control
                    Dim btn As Button
                    ' This looks for the button among the shown panel's direct children.
                    If Not mfrmCtlAssistor Is Nothing Then
                        If mfrmCtlAssistor.Controls.Count > 0 Then
                            For Each ctl In mfrmCtlAssistor.Controls
                                If TypeOf ctl Is Button Then
                                    If ctl.Name = "mbtnOK" Then
                                        btn = ctl
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If Not btn Is Nothing Then
                            'Snap the mouse to the button.
                            Dim rect As Rectangle = btn.RectangleToScreen(btn.ClientRectangle)
                            User32.SetCursorPos(rect.Left + Convert.ToInt32(btn.Width / 2), rect.Top + Convert.ToInt32(btn.Height / 2))
                        End If
                    End If
                End If
            End With

            ' this turns I did this to fix a bug in which the DropDownButton flashed when the
            '  form/ctl was shown since it was left over from the design, even though it
            '  was hidden from the designer
            ' I can't use any such fix here because all I have is a handle to a control when it's
            '  being used by a grid
            If Not mfrmCtlAssistor Is Nothing Then

                ' make sure we don't double-wire the event - it happens
                RemoveHandler mfrmCtlAssistor.VisibleChanged, AddressOf AssistorControl_VisibleChanged
                ' Same remove-then-add, so repeated shows leave a single VisibleChanged handler on
                ' the panel.
                AddHandler mfrmCtlAssistor.VisibleChanged, AddressOf AssistorControl_VisibleChanged
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ShowAssistorControl.", ex)
        Finally
        End Try
    End Sub

    Public Sub ShowAssistorForm()
        Try
            If Me.draderexReadonly Then : Exit Sub : End If
            ' Select-wizard textboxes open an in-place panel instead of a separate form.
            If TypeOf Me Is amsSelectWizardTextBox Then
                ShowAssistorControl()
                Exit Sub
            End If
            ' The form is created once and reused until it is closed or CloseAssistorForm disposes
            ' it; both clear the field so the next show allocates a new one.
            If mfrmAssistor Is Nothing Then
                ' The base allocator returns Nothing; a derived class must return a form, or
                ' setting AssistorTextBox on the next line throws into the error dialog.
                mfrmAssistor = AllocateAssistorTextBoxForm()
                mfrmAssistor.AssistorTextBox = Me
            End If
            With mfrmAssistor
                .Show()
                .BringToFront()

                If SystemInformation.IsSnapToDefaultEnabled Then
                    'Snap the mouse to the default button.
                    'cfrmObject sets the 'Accept' button to the nbtnOK button. The GetNextControl fcn can't find
                    ' the button on the cfrmObject since it's form the base class, so I explicitly look for
                    ' and save the button here.
                    Dim ctl As Control
                    Dim btn As Button
                    ' Only runs when the form has an AcceptButton, and only checks the form's
                    ' direct children for a Button named "mbtnOK"; a nested or renamed button is
                    ' not found and the cursor stays put.
                    If Not mfrmAssistor.AcceptButton Is Nothing Then
                        For Each ctl In mfrmAssistor.Controls
                            If TypeOf ctl Is Button Then
                                If ctl.Name = "mbtnOK" Then
                                    btn = ctl
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If Not btn Is Nothing Then
                        'Snap the mouse to the button.
                        Dim rect As Rectangle = btn.RectangleToScreen(btn.ClientRectangle)
                        ' Convert.ToInt32 rounds half to even, so a 75 by 23 button whose screen
                        ' rectangle starts at 500,300 puts the cursor at 538,312.
                        User32.SetCursorPos(rect.Left + Convert.ToInt32(btn.Width / 2), rect.Top + Convert.ToInt32(btn.Height / 2))
                    End If
                End If
            End With

            ' this turns I did this to fix a bug in which the DropDownButton flashed when the
            '  form/ctl was shown since it was left over from the design, even though it
            '  was hidden from the designer
            ' I can't use any such fix here because all I have is a handle to a control when it's
            '  being used by a grid
            If Not mfrmAssistor Is Nothing Then

                ' make sure we don't double-wire the event - it happens
                RemoveHandler mfrmAssistor.VisibleChanged, AddressOf AssistorForm_VisibleChanged
                ' Removing first keeps exactly one subscription however many times the form is
                ' shown; removing a handler that isn't attached does nothing.
                AddHandler mfrmAssistor.VisibleChanged, AddressOf AssistorForm_VisibleChanged
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in AssistorTextBox.ShowAssistorForm.", ex)
        Finally
        End Try

    End Sub

    Public Sub CloseAssistorForm()
        Try
            If Not mfrmAssistor Is Nothing Then
                ' Unhook before disposing so the refocus handler isn't run for a form being torn
                ' down.
                RemoveHandler mfrmAssistor.VisibleChanged, AddressOf AssistorForm_VisibleChanged
                mfrmAssistor.Dispose()
                mfrmAssistor = Nothing
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in AssistorTextBox.CloseAssistorForm.", ex)
        Finally
        End Try
    End Sub

    Public Sub SetFormPosition()
        Try
            ' here were're putting things in screen coordinates so it works for any 'container'
            ' since screen coordinates always work.
            Dim rectButtonArea As Rectangle
            Dim controlOriginInScreenCoords As Point

            ' The whole textbox, not just its button, becomes the anchor rectangle, in screen
            ' coordinates so any nesting of containers works.
            controlOriginInScreenCoords = Me.PointToScreen(New Point(0, 0))
            rectButtonArea.X = controlOriginInScreenCoords.X
            rectButtonArea.Y = controlOriginInScreenCoords.Y
            rectButtonArea.Width = Me.Width
            rectButtonArea.Height = Me.Height

            SetFormPositionCommon(rectButtonArea)

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.SetFormPosition.", ex)
        End Try
    End Sub

    Private Sub SetFormPositionCommon(ByVal ControlsBoundsInScreenCoords As Rectangle)
        Dim offset As New Point
        Dim height As Integer
        Dim scr As Screen
        Dim formCenterX As Integer

        Try
            If mfrmAssistor Is Nothing Then : Exit Sub : End If
            ' special handling if the control snapping to the form is a wizardControl
            If TypeOf mfrmAssistor Is iWizardControl Then
                ' Wizard forms skip the screen logic and are centered with integer division in the
                ' textbox's grandparent; e.g. a 400-wide form in a 1000-wide container gets Left
                ' 300.
                mfrmAssistor.Left = (Me.Parent.Parent.Width - mfrmAssistor.Width) \ 2
                mfrmAssistor.Top = (Me.Parent.Parent.Height - mfrmAssistor.Height) \ 2
                Exit Sub
            End If

            ' we don't want to set a parent since it causes problems, but in this app, the AssistorForm
            '  basically has to be a child of the form the the textbox is sitting on.
            mfrmAssistor.Parent = Nothing
            ' Manual start position keeps the Bounds set below instead of letting Windows choose
            ' where the form appears.
            mfrmAssistor.StartPosition = FormStartPosition.Manual

            ' set it's position once in screen coordinates - have to have the screen because
            ' the controls position could be on another screen and if the draderex control is on another
            ' screen and FromRectangle is used, it puts the form on the primary screen ...not good.
            scr = Screen.FromRectangle(ControlsBoundsInScreenCoords)

            ' now determine whether putting the TetherForm below or above the control will display the most
            '  of the TetherForm on the screen.
            If (ControlsBoundsInScreenCoords.Top - scr.WorkingArea.Top) > (scr.WorkingArea.Bottom - ControlsBoundsInScreenCoords.Bottom) Then
                ' Take the larger of the gaps above and below the control inside the working area.
                ' E.g. a working area from 0 to 1040 with the control at 600 to 620 gives 600
                ' above against 420 below, so 600, which the 90% step then cuts to 540.
                height = ControlsBoundsInScreenCoords.Top - scr.WorkingArea.Top
            Else
                height = scr.WorkingArea.Bottom - ControlsBoundsInScreenCoords.Bottom
            End If

            ' if the TetherForm doesn't fit on the screen, reduce it's height
            ' make .9 to allow for some room at the bottom to ensure it will fit
            height = CInt(height * 0.9)

            ' now determine whether the TetherForm fits on the screen...if it doesn't we'll have to reduce its height
            With mfrmAssistor
                ' Only shrinks; a form already shorter than the allowed height keeps its size and
                ' is never grown.
                If .Height > height Then .Height = height

                ' do top and bottom first
                If (ControlsBoundsInScreenCoords.Bottom + .Height) <= ((scr.WorkingArea.Bottom - 1)) Then
                    ' OK to put TetherForm below control
                    offset.Y = ControlsBoundsInScreenCoords.Bottom
                Else
                    ' put TetherForm above control
                    offset.Y = ControlsBoundsInScreenCoords.Top - .Height
                End If

                ' do the left and right
                formCenterX = ControlsBoundsInScreenCoords.Left + ControlsBoundsInScreenCoords.Width \ 2
                ' Center under the control. E.g. a control at X 100 with width 86 has center 143,
                ' and a 300-wide form starts at -7, which the left clamp moves to the working
                ' area's left edge.
                offset.X = formCenterX - mfrmAssistor.Width \ 2
                ' if form is off right side, bring it into view
                If (offset.X + mfrmAssistor.Width) > scr.WorkingArea.Right Then
                    ' The right edge is checked first, so a form wider than the working area ends
                    ' flush with the right edge and its left side may fall off screen.
                    offset.X = scr.WorkingArea.Right - mfrmAssistor.Width
                ElseIf offset.X < scr.WorkingArea.Left Then
                    offset.X = scr.WorkingArea.Left
                End If

                ' set form position
                mfrmAssistor.Bounds = New Rectangle(offset.X, offset.Y, mfrmAssistor.Width, mfrmAssistor.Height)
            End With

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.SetFormPosition.", ex)
        Finally
        End Try
    End Sub

    Private Sub MoveAssistorLocation()
        Try
            If mctlAssistor.IsDisposed Then
                Exit Sub
            End If
            With mctlAssistor
                If Me.DesignMode Or Not Me.IsFormLegacy Then
                    ' Both branches put the assistor flush against the textbox's right edge,
                    ' top-aligned.
                    .Left = Me.Right
                    .Top = Me.Top
                Else
                    ' I have to wait until local coords are finalized before converting,
                    '   which doesn't happen inside the Size set code, so I moved it here.
                    .Left = Me.Right
                    .Top = Me.Top
                End If
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox:MoveAssistorLocation", ex)
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        ' Always-shown mode is handled by resize, visibility and enabled changes, so focus only
        ' matters in focus-only mode.
        If Not Me.draderexReadonly And mAllowShowAssistor And mblnShowAssistorOnFocusOnly Then
            Me.ShowAssistor()
        End If

    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)

        If Me.Disposing Then
            Return
        End If

        MyBase.OnLostFocus(e)

        Try
            ' this is getting a bit klunky.  so, tires have a scrub mode where you can boot them up so they
            ' don't lose grip.  the Assistor is a bit like a tire (ok, maybe not a tire...let's say a spark plug)
            ' it runs at a temperature because it gets hot when it "fires".  thus, we have to keep it
            ' from seizing by "scrubbing" it in between firings.  in this case, that scrubbing just shows and hides
            ' it.  UNLESS, the user clicks on the "firing button"  in that case, we shouldn't hide it.
            '
            ' NOTE: Don't check it if it's readonly because then it wouldn't be visible in any case

            If Not Me.draderexReadonly And mAllowShowAssistor And mblnShowAssistorOnFocusOnly Then

                ' added this API call because the new form in win2000 will pop up in the 
                '  middle of the parent (frmObject) - not on the parent as requested.
                ' so, we end up having to grab focus - do the form, and >then< give it back
                '  to the control that's calling it.  Well, that caused it to get an ExitFocus
                '  event BEFORE it could finish (per above) which meant it popped down which
                '  was really annoying.
                ' the API GetFocus Lets us see if the ExitFocus event was really legit
                Dim focusHandle As IntPtr = GetFocus()

                ' Get the handle to mctlAssistor control that is currently active.
                If Not focusHandle.ToInt32.Equals(mctlAssistor.Handle.ToInt32) Then
                    ' Hide only when Windows reports focus on some window other than the assistor.
                    ' If focus has landed on the assistor itself, it stays up so its click can
                    ' finish.
                    Me.HideAssistor()
                End If
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in AssistorTextBox.OnLostFocus", ex)
        End Try

    End Sub
    Private Sub ShowAssistor()
        Try
            ' why hide the assistor if we hide it we can't resize it.
            ' on resize should we show the assistor if it's not shown? maybe.
            ' hiding it when the control it's attached to loses focus sends it 
            '   funky options menu...annoying...do it manually when form navigates
            If mctlAssistor Is Nothing Then Exit Sub
            If Me.Handle.Equals(IntPtr.Zero) Then Exit Sub
            If mctlAssistor.Disposing Then Exit Sub
            If mctlAssistor.IsDisposed Then Exit Sub
            ' The framework ReadOnly is checked here; draderexReadonly is checked by the callers.
            If Me.ReadOnly Then Exit Sub

            ' set thinsg up per the owner control
            With mctlAssistor
                ' make sure the parent's the same
                If .Parent IsNot Me.Parent Then
                    ' The assistor must share the textbox's parent because MoveAssistorLocation
                    ' uses Me.Right and Me.Top, which are in the parent's coordinates.
                    .Parent = Me.Parent
                End If
                ' Shown first, then sized and placed, then raised above siblings that overlap it.
                .Show()
                ' resize and move the Assistor before we display it
                Me.ResizeAssistor()
                Me.MoveAssistorLocation()
                .BringToFront()
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.ShowAssistor.", ex)
        End Try
    End Sub

    Private Sub HideAssistor()
        Try
            If mctlAssistor Is Nothing Then Exit Sub
            If Me.Handle.Equals(IntPtr.Zero) Then Exit Sub

            With mctlAssistor
                .SendToBack()
                .Hide()
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.HideAssistor.", ex)
        End Try
    End Sub
    Private Sub ResizeAssistor()
        Try
            If mctlAssistor Is Nothing Then
                Exit Sub
            End If
            If Me.Handle.Equals(IntPtr.Zero) Then Exit Sub
            With mctlAssistor
                If .IsDisposed Then
                    Exit Sub
                End If
                ' A multiline box would give a tall button, so it is held to one line of the font.
                If Me.Multiline = True Then
                    ' just so it doesn't spill out of the dross
                    .Height = Me.Font.Height
                Else
                    .Height = Me.Height
                End If
                .Width = Me.AssistorWidth
                Me.MoveAssistorLocation()
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in AssistorTextBox.ResizeAssistor.", ex)
        End Try
    End Sub

    Protected Overridable ReadOnly Property AssistorWidth() As Integer
        Get
            Try
                If IsFormLegacy() Then
                    ' trick here is that we need to know how wide the largest middle character in the framework of the font.
                    ' typically would be roughly the "M"
                    Dim c As New Draderex.Utils.DRADEREXStringMeasurement
                    Dim sz As Size
                    c.Control = Me
                    sz = c.Measure("_")
                    ' Legacy width is one underscore in the textbox font plus 2 pixels; e.g. an
                    ' underscore measured at 7 gives 9.
                    Return sz.Width + 2
                Else
                    ' MeasureString returns a Single and Convert.ToInt32 rounds half to even, so
                    ' 11.5 becomes 12 and 10.5 becomes 10.
                    Using g As Graphics = CreateGraphics()
                        Return Convert.ToInt32(g.MeasureString("M", Me.Font).Width)
                    End Using
                End If
            Catch ex As Exception
                ' Errors with this message are dropped without a dialog. After any exception the
                ' getter falls through and returns 0, so the assistor gets zero width.
                If ex.Message.StartsWith("The operation completed successfully") Then
                    ' don't log this error - for some reason it will happen if we asynchronously reposition the assistor form.
                Else
                    Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in AssistorTextBox.AssistorWidth", ex)
                End If
            End Try
        End Get
    End Property

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            ' On non-legacy forms the assistor follows the textbox's visibility. On legacy forms
            ' it shows only while the textbox has focus and focus-only mode is on.
            If Not IsFormLegacy() Then
                If Me.Visible = True Then
                    ShowAssistor()
                Else
                    HideAssistor()
                End If
            Else
                If Me.Focused = True Then
                    If Not Me.draderexReadonly And mAllowShowAssistor And mblnShowAssistorOnFocusOnly Then
                        ShowAssistor()
                    Else
                        HideAssistor()
                    End If
                Else
                    HideAssistor()
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnVisibleChanged.", ex)
        Finally
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)

        MyBase.OnResize(e)
        Try
            ' Size is updated on every resize; on legacy forms visibility is left to focus
            ' handling.
            Me.ResizeAssistor()
            If Not IsFormLegacy() Then
                ' show Assistor only if textbox is visible
                If Me.Visible Then
                    If Not Me.draderexReadonly And mAllowShowAssistor And (Not mblnShowAssistorOnFocusOnly) Then
                        Me.ShowAssistor()
                    End If
                Else
                    Me.HideAssistor()
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.OnResize.", ex)
        End Try
    End Sub

#End Region

#Region " Events "
    ''' <summary>
    ''' Disposing and clearing on close makes the next ShowAssistorForm allocate a fresh form.
    ''' </summary>
    Private Sub mfrmAssistor_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles mfrmAssistor.Closed
        If Not mfrmAssistor Is Nothing Then
            mfrmAssistor.Dispose()
            mfrmAssistor = Nothing
        End If
    End Sub

    Private Sub AssistorForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When the form hides, focus returns to the textbox so typing continues there.
        If Not mfrmAssistor.Visible Then
            Me.Focus()
        End If
    End Sub

    Private Sub AssistorControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsNothing(mfrmCtlAssistor) Then
            If Not mfrmCtlAssistor.Visible Then
                Me.Focus()
            End If
        End If
    End Sub
#End Region

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Try
            ' this is because when the key is PRESSED, the AltDown keyup...if it's not raised, return
            '  to the base class
            If msg.Msg <> &H100 Then ' WM_KEYDOWN
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If

            ' Exact match, so Shift+F12 or Ctrl+F12 is not consumed; returning True keeps F12 from
            ' reaching the form.
            If keyData = Keys.F12 Then
                OnF12KeyDown()
                Return True
            Else
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ProcessCmdKey.", ex)
        Finally
        End Try
    End Function

    Private Sub Assistor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.AssistorClickEventHandler(sender, e)
    End Sub

    Private Sub AssistorVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Created to try to stop cursor form  jumping when assistors show up.
        Try
            If Me.Parent Is Nothing OrElse Me.Parent.Font Is Nothing Then
                Exit Sub
            End If
            ' Only the default button is wired to this handler; under a parent font named
            ' "DRADEREX01" it is kept hidden at design time.
            If Me.Parent.Font.Name.ToUpper = "DRADEREX01" Then
                'This was originally necessary because Assistors in DRADEREX bold forms would show up in the wrong sport
                'in ad-hoc reports.  I'm leaving it in because it works.
                If DesignMode Then
                    DirectCast(sender, Control).Visible = False
                End If
            Else
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorVisibleChanged.", ex)
        End Try
    End Sub

    Protected Overridable Sub OnF12KeyDown()
        Me.ShowAssistorForm()
    End Sub

    Protected Overridable Sub OnAltDownKeyDown()
        Me.ShowAssistorForm()
    End Sub

    Protected Overridable Sub AssistorClickEventHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ShowAssistorForm()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        'Pop the Assistor if the user hit alt-down.
        If Control.ModifierKeys = Keys.Alt AndAlso e.KeyCode.Equals(Keys.Down) Then
            OnAltDownKeyDown()
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        If Me.Enabled Then
            'Enable the control
            If Not draderexReadonly And mAllowShowAssistor And Not mblnShowAssistorOnFocusOnly And Me.Visible Then
                ShowAssistor()
                Me.Assistor.Enabled = True
            End If
        Else
            ' Focus-only mode hides the assistor; always-shown mode keeps it visible but greyed
            ' and disabled.
            If mblnShowAssistorOnFocusOnly Then
                'Disable while the control has focus.
                HideAssistor()
            Else
                'We don't ever hide the control so show it to be disabled.
                Me.Assistor.BackColor = SystemColors.Control
                Me.Assistor.Enabled = False
            End If
        End If
    End Sub

#Region " IsFormLegacy - Declarations and Business Rules "
    Private Function AncestorForm() As Form
        Dim objCtl As Control = Me
        Try
            ' Walks up the parent chain to the nearest Form; returns Nothing while the control
            ' isn't yet on a form.
            While (Not IsNothing(objCtl))
                If (TypeOf (objCtl) Is Form) Then
                    Return CType(objCtl, Form)
                End If
                objCtl = objCtl.Parent
            End While
            Return Nothing
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in AssistorTextBox.AncestorForm", ex)
        End Try
    End Function

    ''' <summary>
    ''' The answer is cached only once it is known. With no ancestor form it stays unchecked and is
    ''' retried on the next call, except in design mode, where False is cached. If the IsFormLegacy
    ''' delegate is Nothing it is also retried, returning False meanwhile. After an exception the
    ''' function returns False.
    ''' </summary>
    Private Function IsFormLegacy() As Boolean

        Dim d As [Delegate]
        Dim f As Form
        Try
            If Me.mblnFormLegacyChecked Then
                Return Me.mblnFormLegacy
            End If

            ' get the form
            f = Me.AncestorForm

            If IsNothing(f) Then
                ' if they're asking before Frm is set, set it "prior" to that.
                If Me.DesignMode Then
                    ' at designtime there's no cControl
                    mblnFormLegacyChecked = True
                End If
            Else
                ' avoid constant callouts to our parent form - that will bog things down.
                d = Draderex.Utils.cUtils.IsFormLegacy
                If Not IsNothing(d) Then
                    ' The delegate is called with the ancestor form as its one argument, and its
                    ' result must unbox to Boolean or the cast throws into the handler below.
                    Me.mblnFormLegacy = DirectCast(d.DynamicInvoke(New Form() {f}), Boolean)
                    mblnFormLegacyChecked = True
                End If
            End If

            ' set automatic assistor display
            If mblnFormLegacyChecked Then
                ' Deciding legacy also decides the display mode, overwriting any earlier
                ' ShowAssistorOnFocusOnly value. Legacy forms show the assistor on focus only;
                ' others keep it shown whenever the textbox is visible.
                If Me.mblnFormLegacy Then
                    Me.mblnShowAssistorOnFocusOnly = True
                    Me.HideAssistor()
                Else
                    Me.mblnShowAssistorOnFocusOnly = False
                    If Not Me.Visible Then
                        Me.HideAssistor()
                    End If
                End If
            End If

            Return Me.mblnFormLegacy
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in AssistorTextBox.IsFormLegacy", ex)
        End Try
    End Function
#End Region

    Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
        MyBase.OnLocationChanged(e)
        ' Moving the textbox must also move the assistor, which is placed relative to it.
        Me.ResizeAssistor()
    End Sub

    Private Sub mbtnDefaultAssistor_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mbtnDefaultAssistor.Paint
        Dim tempImage As Bitmap
        Dim tempImageHandle As IntPtr
        Dim dllResource As IntPtr
        Dim tempImageRect As Rectangle
        Dim transparentColor As Color
        Dim offset As Size

        Try
            ' A zero instance handle with an OBM_ id asks Windows for a predefined system bitmap,
            ' loaded again on every paint; if loading fails nothing is drawn.
            dllResource = LoadResourceImage(IntPtr.Zero, OBM_COMBO, IMAGE_BITMAP, 0, 0, LR_DEFAULTSIZE)
            If dllResource.Equals(IntPtr.Zero) Then
                Exit Sub
            End If

            tempImage = Bitmap.FromHbitmap(dllResource)
            ' The top-left pixel is taken as the bitmap's background color and made transparent.
            transparentColor = tempImage.GetPixel(0, 0)
            tempImage.MakeTransparent(transparentColor)
            offset = Windows.Forms.SystemInformation.Border3DSize
            With mbtnDefaultAssistor
                ' kind of confused here but it luked right to just make it the size of the button with a little border area
                tempImageRect.X = 1
                tempImageRect.Y = 1
                ' The image is stretched into the button inset by 1 pixel per side; e.g. a 17 by
                ' 20 button draws into 15 by 18 at 1,1.
                tempImageRect.Width = Me.mbtnDefaultAssistor.Width - 2
                tempImageRect.Height = Me.mbtnDefaultAssistor.Height - 2
                e.Graphics.DrawImage(tempImage, tempImageRect)
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AssistorTextBox.mbtnDefaultAssistor_Paint.", ex)
        Finally
            If Not IsNothing(tempImage) Then
                tempImage.Dispose()
            End If

            If Not DeleteObject(dllResource) Then
                Draderex.Utils.GarreFenDlg.LogMessage("AssistorTextBox.mBtnDefaultAssistor_Paint - couldn't delete object!")
            End If
        End Try

    End Sub

#Region "   AssistorButton "
    Public Class AssistorButton
        Inherits Button
        Public Sub New()
            MyBase.New()
            ' A non-selectable button never takes focus when clicked. The textbox keeps focus, so
            ' OnLostFocus does not fire and hide the assistor before its Click runs.
            SetStyle(ControlStyles.Selectable, False)
            Me.TabStop = False
        End Sub
    End Class
#End Region

End Class
