Imports System.ComponentModel

<ToolboxBitmap(GetType(draderexButton), "Button.bmp")> _
Partial Public Class draderexButton
    Implements iDraderexBufferControl

#Region " Windows Control Code "

    'Used for the nlMiniFont
    Private mCrntMiniFont As System.Drawing.Font
    ''' <summary>
    ''' This starts at 0, so the first paint always builds a mini font.
    ''' </summary>
    Private mCrntMiniFontSize As Single

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.FlatAppearance.BorderSize = 0
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        ' The disabled pair must exist before BackColor can be set to Color.Gray. Otherwise the
        ' Gray branch would copy unset colors into BackColor1/BackColor2.
        Dim mycolorpair As ColorPair = ComputeColorPair(Color.Silver)
        DisabledColor1 = mycolorpair.Color1
        DisabledColor2 = mycolorpair.color2


        'Reset the font to compensate for OnFontChanged firing while
        'initializing the components of this class
        If mOriginalFont IsNot Nothing Then Me.Font = mOriginalFont

    End Sub

#End Region

#Region "draderexButton-specific properties"

    Private mLargerFont As Boolean
    Private mOriginalFont As System.Drawing.Font

    <Browsable(True), _
    Description("A larger font size will be used instead of the standard font size.")> _
    Public Property draderexLargerFont() As Boolean
        Get
            Return mLargerFont
        End Get
        Set(ByVal Value As Boolean)
            Try
                mLargerFont = Value
                ' Outside design mode only the flag is stored, and the font comes from the
                ' serialized Font property.
                If Me.DesignMode Then

                    'Save a pointer to the original font size
                    If mOriginalFont Is Nothing Then mOriginalFont = Me.Font

                    'Now either keep the original or change to the larger font
                    If mLargerFont Then
                        ' The larger font is 3 points above the current Font, in the same face and
                        ' style. Example: 9pt becomes 12pt.
                        Font = New System.Drawing.Font(Me.Font.Name, Me.Font.Size + 3, Me.Font.Style, GraphicsUnit.Point)
                    Else
                        Font = mOriginalFont
                    End If

                    'Allow the designer to see the change without 
                    'having to click on the control
                    Me.Refresh()

                End If

            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in DraderexButton.LargerFont", ex)
            End Try
        End Set
    End Property

    'Define a set of control-specific enumerators to configure the button type
    Public Enum draderexButtonTypeEnum
        Standard = 0
        FunctionKey = 1
    End Enum

    Private mButtonType As draderexButtonTypeEnum = draderexButton.draderexButtonTypeEnum.Standard
    <Browsable(False), _
    Description("The type of button is either a Legacy Function Key (uses FunKeys) or a Standard Button (uses SetProperty)")> _
    Public Property draderexButtonType() As draderexButtonTypeEnum
        Get
            Return mButtonType
        End Get
        Set(ByVal Value As draderexButtonTypeEnum)
            mButtonType = Value
        End Set
    End Property

    ''' <summary>
    ''' Enter and F1–F12 use the values 0–12, the same numbering as draderexFKeyIndex. None (13) and
    ''' Escape (14) fall outside the range that OnPaint draws from the index.
    ''' </summary>
    Public Enum FKey
        Enter = 0
        F1 = 1
        F2 = 2
        F3 = 3
        F4 = 4
        F5 = 5
        F6 = 6
        F7 = 7
        F8 = 8
        F9 = 9
        F10 = 10
        F11 = 11
        F12 = 12
        None = 13
        Escape = 14
    End Enum
    ''' <summary>
    ''' With None and an index of -1, OnPaint draws no key label.
    ''' </summary>
    Private mFKeyMap As FKey = FKey.None


    'Special property for the Designer to map Function Keys
    <Browsable(True), _
    Description("When the user presses one of these FKeys, cause a button-click on this button")> _
    Public Property draderexFkeyMap() As FKey
        Get
            Return mFKeyMap
        End Get
        Set(ByVal Value As FKey)
            mFKeyMap = Value
        End Set
    End Property

    'Some buttons need to draw the text of the function key on them, so they need to know
    'which one they are mapped to.  NOTE: This value is derived from what row/col the button
    'is located, and can be used in a Select statement to set the FKeyMap in the FKeyPressed Event.
    'First Row across, then Second Row across

    Private mFKeyIndex As Integer = (-1)
    ''' <summary>
    ''' The default of -1 means no key label. OnPaint only draws from this value when it is 0–12.
    ''' </summary>
    <Description("Zero based - The Index for the button. If type Function Key then use the FKey #."), _
    Browsable(False)> _
    Public Property draderexFKeyIndex() As Integer
        Get
            Return mFKeyIndex
        End Get
        Set(ByVal Value As Integer)
            Try
                mFKeyIndex = Value
                ' Reading Handle creates the native window if it does not exist yet, so this check
                ' can itself force handle creation.
                If Not Me.Handle.Equals(System.IntPtr.Zero) Then Me.Refresh()
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in DraderexButton.draderexFkeyIndex", ex)
            End Try
        End Set
    End Property

    <Browsable(False)> _
   Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property
    Private mColumn As Integer

    <Browsable(False)> _
   Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property
    Private mFieldChanged As Boolean

    <Browsable(False)> _
   Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    Private mHasError As Boolean

    <Browsable(False)> _
   Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property
    Private mKeyableScreens As String

    <Browsable(True), _
    Description("A unique name for the button")> _
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Private mName As String

    <Browsable(False)> _
   Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property
    Private mNumber As Integer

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

    <Browsable(False)> _
   Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property
    Private mRow As Integer

    <Browsable(False)> _
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mblnAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mblnAutoEnterField = Value
        End Set
    End Property
    Private mblnAutoEnterField As Boolean


    <Browsable(False)> _
   Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mstrEnhancement
        End Get
        Set(ByVal Value As String)
            Try
                mstrEnhancement = Value
                ' The original is captured only in design mode, so run-time changes to the
                ' enhancement never overwrite it.
                If Me.DesignMode Then mOriginalEnhancement = Value
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton.draderexEnhancement", ex)
            End Try
        End Set
    End Property
    Private mstrEnhancement As String

    <Browsable(False)> _
   Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property
    Private mFieldPosition As Integer

    <Browsable(False), _
    Description("Whether or not this control is included in the Screen Buffer")> _
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mblnInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mblnInBuffer = Value
        End Set
    End Property
    Private mblnInBuffer As Boolean

    <Browsable(False)> _
   Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property
    Private mLength As Integer

    <Browsable(False)> _
   Public Property draderexReadonly() As Boolean
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Try
                mblnReadOnly = Value
                ' The original read-only state is captured only in design mode, for the same
                ' reason as the enhancement.
                If Me.DesignMode Then draderexOriginalReadOnlyState = Value
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton.draderexReadOnly", ex)
            End Try
        End Set
    End Property
    Private mblnReadOnly As Boolean

    <Browsable(False), _
    Description("If draderexInBuffer = True, this is what gets sent in the ScreenBuffer")> _
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mstrTextBuffer
        End Get
        Set(ByVal Value As String)
            mstrTextBuffer = Value
        End Set
    End Property
    Private mstrTextBuffer As String

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        'Update mOriginal dimensions for the Screen Resizing
        Try
            ' The baseline is recorded only in design mode, so run-time moves and screen scaling
            ' leave the designed position and size intact.
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton.OnLocationChanged", ex)
        End Try

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        'Update mOriginal dimensions for the Screen Resizing
        Try
            ' This keeps the same design-time-only rule as OnLocationChanged, so a resize made in
            ' the designer also updates the baseline.
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton.OnResize", ex)
        End Try

    End Sub

#End Region

#Region "Probably not used in draderexButton"

    <Browsable(False), DefaultValue(False)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
            MyBase.CausesValidation = Value
        End Set
    End Property

    Public Shadows Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' The button has no input, so validation always passes.
        Return True
    End Function

#End Region

#Region "Draderex buffer control properties"

    <Browsable(True), _
    Description("Control States are Y, N, and G"), _
    DefaultValue(2)> _
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mDraderexControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = Value
        End Set
    End Property
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState

    Public Property draderexDataSource() As String
        Get
            Return mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property
    Private mDraderexDataSource As String

#End Region

#Region "Colors, button on the screen highlights on mouse over"

    Private mBackColor As Color
    Private mForeColor As Color
    Private MouseIsOverMe As Boolean = False
    Private MouseIsDown As Boolean = False
    Private BackColor1 As Color
    Private BackColor2 As Color
    ''' <summary>
    ''' This is the total brightness spread between the two gradient colors, split between
    ''' lightening and darkening.
    ''' </summary>
    Private mBrightnessRange As Integer = 15
    Private DisabledForeColor As Color = Color.FromArgb(170, 182, 206)
    'Used to calculate the Back-Color for lighning the color
    Private Class ColorPair
        Property Color1 As Color
        Property color2 As Color
    End Class

    Private DisabledColor1 As Color
    Private DisabledColor2 As Color

    ''' <summary>
    '''  override of the BackColor property to trigger Repainting when the color is changed
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal Value As Color)

            ' The pair is only recomputed when the color actually changes, so setting the same
            ' color again causes no extra HSB work and no repaint.
            If Value <> mBackColor Then

                mBackColor = Value

                ' Color equality also compares the known-color identity, not only ARGB. So only
                ' the named Color.Gray selects the disabled pair; Color.FromArgb(128, 128, 128)
                ' goes to the Else branch.
                If mBackColor = Color.Gray Then
                    'This special color is used to indicate disabled
                    BackColor1 = DisabledColor1
                    BackColor2 = DisabledColor2
                Else
                    'Cache the Color and its Lighter version when the color is changed
                    Dim mycolorpair As ColorPair = ComputeColorPair(mBackColor)
                    BackColor1 = mycolorpair.Color1
                    BackColor2 = mycolorpair.color2
                End If

                'Repaint the text area
                Me.Invalidate()

            End If

        End Set
    End Property


    ''' <summary>
    '''  override of the ForeColor property to trigger Repainting when the color is changed
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return mForeColor
        End Get
        Set(ByVal Value As Color)

            mForeColor = Value
            'Repaint the text area
            Me.Invalidate()

        End Set
    End Property

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)

    End Sub

    ''' <summary>
    '''  It's an expensive method, so the return value of this function should be saved
    '''  in the private variables for the OnPaint and OnMouseEnter events
    ''' </summary>
    ''' <param name="ColorIn">Color to compute a matching lighter version</param>
    Private Function ComputeColorPair(ByVal ColorIn As Color) As ColorPair

        'Max difference between the two colors
        ' How different do you want them?

        'Where will the color live on the gradient
        Dim mycolorpair As New ColorPair()
        Dim myHsb As Draderex.Utils.Colors.HSB
        myHsb = Draderex.Utils.Colors.RGBtoHSB(ColorIn.R, ColorIn.G, ColorIn.B)

        ' Brightness is treated as 0–100, so MaxLighten is the headroom left above the input. Up
        ' to mBrightnessRange goes to lightening and the rest to darkening, so the two colors
        ' always end up mBrightnessRange apart. Example with range 15: B=90 lightens by 10 to 100
        ' and darkens by 5 to 85. B=50 lightens to 65 and does not darken.
        Dim MaxLighten As Integer = 100 - myHsb.B
        Dim LightenAmount As Integer
        Dim darkenamount As Integer

        If MaxLighten >= mBrightnessRange Then
            LightenAmount = mBrightnessRange
        Else
            LightenAmount = MaxLighten
        End If

        ' Whatever part of the range could not be used for lightening is used for darkening
        ' instead. When LightenAmount is the full 15, this is 0, and color2 is just the input
        ' converted to HSB and back.
        darkenamount = mBrightnessRange - LightenAmount

        'Create a rbg object for the brighter color

        If LightenAmount > 0 Then
            Dim BrighterHsb As Draderex.Utils.Colors.RGB = Draderex.Utils.Colors.HSBtoRGB(myHsb.H, myHsb.S, myHsb.B + LightenAmount)
            mycolorpair.Color1 = Color.FromArgb(BrighterHsb.R, BrighterHsb.G, BrighterHsb.B)
        Else
            ' At full brightness there is no room to lighten, so the input color itself becomes
            ' the light end of the gradient.
            mycolorpair.Color1 = ColorIn
        End If

        Dim DarkerHsb As Draderex.Utils.Colors.RGB = Draderex.Utils.Colors.HSBtoRGB(myHsb.H, myHsb.S, myHsb.B - darkenamount)
        mycolorpair.color2 = Color.FromArgb(DarkerHsb.R, DarkerHsb.G, DarkerHsb.B)

        'Return the ColorPair containing color1 and color2
        Return mycolorpair



    End Function


#End Region

#Region "DraderexBufferControl - ProcessControlEvent"

    ''' <summary>
    ''' This is raised only from OnClick, and only when the state is not N and the button is
    ''' enabled.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl


#End Region

#Region "Paint, MouseEnter, MouseLeave, Click events"

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        MouseIsDown = True
        Me.Invalidate()

    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)

        ' The flag is cleared before the base OnMouseUp, which is where Button raises Click. Click
        ' handlers and any repaint they cause therefore already see the released state.
        MouseIsDown = False

        MyBase.OnMouseUp(e)

        Me.Invalidate()

    End Sub


    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)

        ' The flag is set before the base raises MouseEnter, so handlers that repaint see the
        ' hover state.
        MouseIsOverMe = True
        Me.Invalidate()
        'Raise the event in the base class
        MyBase.OnMouseEnter(e)

    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)

        MouseIsOverMe = False
        Me.Invalidate()
        MyBase.OnMouseLeave(e)

    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' The base raises Click first, so Click subscribers run before the activity time update
        ' and before ProcessControl.
        MyBase.OnClick(e)

        Try
            'We are clicking ourselves, update the last active date and time of the user
            Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()

            'When this actuator is clicked, redirect the event to the Screen
            If draderexControlState <> iDraderexBufferControl.buffCtlState.N And Me.Enabled Then
                ' UserAction.None is passed because a click carries no key action of its own.
                RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("And error occurred in draderexButton:OnClick", ex)
        Finally

        End Try

    End Sub


    'Draw for the main text area , since the button has to be "owner-drawn"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' The brush is created only when a key label is drawn. Finally disposes it on every path,
        ' including when an exception is shown.
        Dim mySolidBrush As SolidBrush = Nothing


        Try

            'Draw the background and foreground image based on the Enabled and MouseState
            PaintBackground(e)
            PaintForeground(e)

            'The derived input control will handle the rest of the painting
            If (Me.draderexFKeyIndex > -1) And (Me.draderexFKeyIndex < 13) Or mFKeyMap <> draderexButton.FKey.None Then

                Dim currentFontSize As Single = Me.Font.Size * 0.6F
                'Check to see if we need to rescale the nlMiniFont
                'We want the small font to be about one font-size smaller than the screen font
                If currentFontSize <> mCrntMiniFontSize Then
                    mCrntMiniFont = Draderex.Utils.Common.GetNlFontBasedOnFontSize(currentFontSize)
                    mCrntMiniFontSize = currentFontSize
                End If


                mySolidBrush = New SolidBrush(mForeColor)

                'Disabled buttons show only the main text (for instance, Change for the ValidationPalette)
                If Me.draderexControlState = iDraderexBufferControl.buffCtlState.N Then
                    ' State N only dims the brush color. None of the branches that draw the key
                    ' label run, so no key label appears.
                    mySolidBrush.Color = Draderex.Utils.Colors.GetColorPercentage(mySolidBrush.Color, 0.7)
                ElseIf draderexFkeyMap <> FKey.None Then
                    'The Designer determined the Function Key visually by placing 
                    'the FKey on this control and use the FKeyMap property.  This
                    'Needs to be handled first.  Drives standard buttons to act like Function Keys (for instance,
                    'Save and Cancel buttons on the main screens).
                    If draderexFkeyMap = FKey.Enter Then
                        'Code the Enter Key here
                        Dim mySizeF As System.Drawing.SizeF = e.Graphics.MeasureString("Enter", mCrntMiniFont)
                        Dim size As Integer = Convert.ToInt32(Math.Ceiling(mySizeF.Width))
                        ' The width is rounded up with Ceiling so the right-aligned label never
                        ' overhangs the edge by a fractional pixel. It is drawn 3 pixels from the
                        ' top.
                        e.Graphics.DrawString("Enter", mCrntMiniFont, mySolidBrush, (Me.Width - size) - 2, 3)
                    Else
                        Dim mySizeF As System.Drawing.SizeF = e.Graphics.MeasureString(draderexFkeyMap.ToString, mCrntMiniFont)
                        Dim size As Integer = Convert.ToInt32(Math.Ceiling(mySizeF.Width))
                        ' Enum ToString gives the member name, so F5 draws "F5" and Escape draws
                        ' "Escape". The F-key labels sit 3 pixels from the right edge, and Enter
                        ' sits 2.
                        e.Graphics.DrawString(mFKeyMap.ToString, mCrntMiniFont, mySolidBrush, (Me.Width - size) - 3, 3)
                    End If

                ElseIf Me.draderexFKeyIndex = 0 Then
                    'Next, draw the Enter Key if FkeyIndex is Zero
                    Dim mySizeF As System.Drawing.SizeF = e.Graphics.MeasureString("Enter", mCrntMiniFont)
                    Dim size As Integer = Convert.ToInt32(Math.Ceiling(mySizeF.Width))
                    e.Graphics.DrawString("Enter", mCrntMiniFont, mySolidBrush, (Me.Width - size) - 2, 3)
                Else
                    'If an FKey is underneath the button and wasn't converted to a FKeyMap 
                    'property value, then FKeyIndex value will draw it.  This allows 
                    'a quick "slide and drop" of the function keys
                    Dim mySizeF As System.Drawing.SizeF = e.Graphics.MeasureString("F" & Me.draderexFKeyIndex.ToString, mCrntMiniFont)
                    Dim size As Integer = Convert.ToInt32(Math.Ceiling(mySizeF.Width))
                    e.Graphics.DrawString("F" & Me.draderexFKeyIndex.ToString, mCrntMiniFont, mySolidBrush, (Me.Width - size) - 3, 3)
                End If
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton:OnPaint", ex)
        Finally
            If mySolidBrush IsNot Nothing Then
                mySolidBrush.Dispose()
                mySolidBrush = Nothing
            End If
        End Try

    End Sub

    Private Sub PaintBackground(ByVal e As PaintEventArgs)

        ' Hover only counts while enabled, so a disabled button never shows the reversed gradient.
        Dim MouseOverMultiplier As Integer = If(MouseIsOverMe AndAlso Me.Enabled, 1, 0)

        Dim GradientAngle As Integer
        ' The Integer is used as a Boolean here: 1 gives 225 degrees, which runs the gradient the
        ' opposite way from the 45 degrees used when not hovering.
        If MouseOverMultiplier Then
            GradientAngle = 225
        Else
            GradientAngle = 45
        End If

        If Me.Enabled Then
            If MouseIsDown Then
                ' While pressed, the gradient is replaced by a flat fill of the lighter color.
                Using brush_solid As New SolidBrush(BackColor1)
                    e.Graphics.FillRectangle(brush_solid, Me.ClientRectangle)
                End Using
            Else
                Using btnBackBrush As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, BackColor1, BackColor2, GradientAngle)
                    e.Graphics.FillRectangle(btnBackBrush, Me.ClientRectangle)
                End Using
            End If
        Else
            ' When disabled, the background uses the same gradient as the idle state. The disabled
            ' look comes from whatever BackColor1/BackColor2 hold and from DisabledForeColor in
            ' PaintForeground.
            Using lineargradientbrush As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, BackColor1, BackColor2, GradientAngle)
                e.Graphics.FillRectangle(lineargradientbrush, Me.ClientRectangle)
            End Using
        End If

    End Sub

    'Draw the centered text in the button
    Private Sub PaintForeground(ByVal e As PaintEventArgs)
        Dim strFormat As StringFormat = New StringFormat(StringFormatFlags.NoClip)
        strFormat.LineAlignment = StringAlignment.Center
        strFormat.Alignment = StringAlignment.Center
        ' Show renders "&" as an underline on the next character, so a literal ampersand in Text
        ' needs "&&".
        strFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        If Me.Enabled Then
            Using fore_brush As New SolidBrush(mForeColor)
                e.Graphics.DrawString(Me.Text, Me.Font, fore_brush, Me.ClientRectangle, strFormat)
            End Using
        Else
            Using foreColor As New SolidBrush(DisabledForeColor)
                e.Graphics.DrawString(Me.Text, Me.Font, foreColor, Me.ClientRectangle, strFormat)
            End Using
        End If
        strFormat.Dispose()

    End Sub


#End Region

#Region "Container Overridden properties"

    'Error String associated with the Field
    <Browsable(False)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property
    Private mErrorString As String

    ''' <Summary>
    ''' The field modes determine the messages displayed above the error bar.
    ''' Field Modes are: Display, Optional, Process, and Required.
    ''' </Summary>
    <Browsable(False), Description("Field Types are Display, Optional, Process, and Required.")> _
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property
    Private mFieldType As Main.draderexFieldTypes

    ' Maximum length.
    <Browsable(False)> _
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxlength
        End Get
        Set(ByVal Value As Integer)
            mMaxlength = Value
        End Set
    End Property
    Private mMaxlength As Integer

    <Browsable(False)> _
   Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(value As String)
            mOriginalEnhancement = value
        End Set
    End Property
    Private mOriginalEnhancement As String


    <Browsable(False)> _
   Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property
    Private mOriginalReadOnlyState As Boolean

#End Region


    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        Try
            'Always set the OriginalFont when not in design mode.
            'Stanrd buttons may be 4 or 5 point sizes in size and LargeTachButtons
            'should be calculated to be slightly larger.
            If Not Me.DesignMode Then
                ' At run time every font change becomes the new original. In design mode the first
                ' captured font is kept, so switching draderexLargerFont off can restore it.
                mOriginalFont = Me.Font
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexButton:OnFontChanged", ex)
        End Try

    End Sub

    'End of class.
End Class
