' A WinForms user control that shows one line of text in MessageLabel, placed between an optional
' left-end icon button and a keyboard button, with a second label that can be shown for a few
' seconds. Most interface members are plain backing fields that other code reads and writes; the
' control itself only uses the text, icon, keyboard-visibility and dimension members. Layout is
' done in one place, SetMessageLabelBound, which runs after every resize and every visibility
' change of the child parts, so MessageLabel fills whatever width the other parts leave. Icons are
' scaled to the control height by ResizeBitmap from stored source bitmaps. Clicks on the three
' parts come out as this control's own events, and font and colour changes are passed down to the
' children.
Imports Main
Imports Draderex.Utils
Public Class draderexMessageLabel
    Inherits System.Windows.Forms.UserControl
    Implements iDraderexBufferControl

    Sub New()
        InitializeComponent()
        If DesignMode Then
            ' Margin is only replaced when it still has the default of 3 on every side, so a
            ' margin set in the designer is kept.
            If Margin.All = 3 Then ' If the user hasn't changed the default value of 3
                Margin = New Padding(1)
            End If
        End If

        ' With TabStop off, tabbing moves past this control instead of stopping on it.
        TabStop = False

        ' The keyboard button follows a shared setting in cUtils: this handler applies later
        ' changes, and the next line applies the current value, so the control starts in step
        ' before any change event fires.
        AddHandler cUtils.onKeyboardIconShouldBeVisibleChanged, AddressOf ShowOrHideKeyboardIcon
        KeyboardButton.Visible = cUtils.KeyboardIconShouldBeVisible
        ' ResizeBitmap returns a scaled copy, so cUtils.KeyboardIcon itself is never altered here,
        ' and OnResize can scale it again from the same source.
        KeyboardButton.Image = ResizeBitmap(cUtils.KeyboardIcon)

        ' Putting LeftEndButton at the back of the z-order means any child control that overlaps
        ' it is drawn on top of it.
        LeftEndButton.SendToBack()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Public Properties
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexText() As String
        Get
            ' The text is kept only in MessageLabel, so reading it back returns the trimmed form
            ' made by the setter.
            Return MessageLabel.Text
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string, and any other value is trimmed before it is shown;
            ' for example "  Ready " is stored as "Ready".
            If Value Is Nothing Then
                MessageLabel.Text = String.Empty
            Else
                MessageLabel.Text = Value.Trim
            End If
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexAlignment() As System.Windows.Forms.HorizontalAlignment
        Get
            ' The value is held in mAlignment and returned as it was set.
            Return mAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
            mAlignment = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property LeftEndIcon() As Bitmap
        Get
            ' The getter returns the bitmap as it was given, not the scaled copy on the button.
            Return mLeftEndIcon
        End Get
        Set(ByVal value As Bitmap)
            ' The unscaled source is kept so that every resize scales from the original image and
            ' not from an already shrunk one; setting Nothing makes ResizeBitmap return Nothing,
            ' which clears the button image.
            mLeftEndIcon = value
            LeftEndButton.Image = ResizeBitmap(mLeftEndIcon)
        End Set
    End Property
    Private mLeftEndIcon As Bitmap

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
   Public Property ShowKeyboard() As Boolean
        Get
            ' The getter follows Control.Visible, which also reads False while the control or a
            ' parent is not shown, so it can differ from the last value set.
            Return KeyboardButton.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Changing this raises KeyboardButton.VisibleChanged, which reflows MessageLabel
            ' through SetMessageLabelBound.
            KeyboardButton.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' The three click events pass on the sender and arguments of the inner control that was
    ''' clicked (see LeftEndButton_MouseClick).
    ''' </summary>
    Public Event LeftEndIconClicked(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event MessageAreaClicked(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event KeyBordClicked(ByVal sender As Object, ByVal e As System.EventArgs)

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            ' At run time only mEnhancement changes, so draderexOriginalEnhancement keeps the
            ' value set in the designer as the baseline.
            mEnhancement = Value
            If DesignMode Then
                draderexOriginalEnhancement = Value
            End If
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexBlink() As Boolean
        Get
            Return mBlink
        End Get
        Set(ByVal Value As Boolean)
            mBlink = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the other interface properties down to draderexTextBuffer only store their value;
    ''' nothing in this class acts on them apart from draderexOriginalDimensions, which
    ''' OnLocationChanged and OnResize also write in design mode.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property


    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
            If DesignMode Then
                draderexOriginalReadOnlyState = Value
            End If
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            ' The property is shadowed only to hide it from the designer and property grid; reads
            ' and writes go straight to the base control.
            Return MyBase.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
            MyBase.CausesValidation = Value
        End Set
    End Property

    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' There is no input to check in this control, so it always passes validation.
        Return True
    End Function

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mDraderexControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = Value
        End Set
    End Property

    ''' <summary>
    ''' No code in this class raises ProcessControl; it exists to satisfy the interface.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Property draderexDataSource() As String
        Get
            Return mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property


    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            ' The value is kept in mErrorString and returned as it was set.
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(Componentmodel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Private variables
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private mAlignment As System.Windows.Forms.HorizontalAlignment
    Private mEnhancement As String
    Private mBlink As Boolean
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    ''' <summary>
    ''' Besides its setter, OnLocationChanged and OnResize write this field in design mode only.
    ''' </summary>
    Private mOriginalDimensions As System.Drawing.Rectangle
    Private mRow As Integer
    Private mAutoEnterField As Boolean
    Private mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mReadonly As Boolean
    Private mTextBuffer As String
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState
    Private mDraderexDataSource As String
    Private mErrorString As String
    Private mFieldType As Main.draderexFieldTypes
    Private mMaxLength As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Methods & Events
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub ShowOrHideKeyboardIcon(ByVal KeyboardIconShouldBeVisible As Boolean)
        ' Handler for the cUtils change event; it goes through ShowKeyboard, so the layout reflows
        ' as well.
        ShowKeyboard = KeyboardIconShouldBeVisible
    End Sub

    Public Sub ShowUnFullscreenMessage()
        ' The timer is a one-shot: its Tick handler stops it, hides the label and reflows, so the
        ' label disappears about 3000 ms after it was shown.
        HideUnFullscreenMessageTimer.Enabled = True
        HideUnFullscreenMessageTimer.Interval = 3000
        UnFullscreenMessageLabel.Visible = True
        ' UnFullscreenMessageLabel has no VisibleChanged handler, so the layout has to be redone
        ' by hand after each change to its visibility, here and in HideUnFullscreenMessage.
        SetMessageLabelBound()
    End Sub

    ''' <summary>
    ''' This is public and can also be called directly to hide the label early; stopping the timer
    ''' first keeps a later Tick from running it again.
    ''' </summary>
    Public Sub HideUnFullscreenMessage() Handles HideUnFullscreenMessageTimer.Tick
        HideUnFullscreenMessageTimer.Stop()
        UnFullscreenMessageLabel.Visible = False
        SetMessageLabelBound()
    End Sub
    Private Sub Label_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        Try
            ' A Nothing font is ignored, and any error while applying the font goes to the error
            ' dialog instead of out of the event.
            If Me.Font Is Nothing Then Exit Sub
            MessageLabel.Font = Me.Font
            UnFullscreenMessageLabel.Font = Me.Font
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexMessageLabel:Label_FontChanged", ex)
        End Try
    End Sub
    Private Sub Label_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged
        ' Only MessageLabel takes the control's ForeColor; UnFullscreenMessageLabel keeps its own
        ' colour.
        MessageLabel.ForeColor = ForeColor
    End Sub

    Private Sub draderexMessageLabel_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        MessageLabel.BackColor = BackColor

        ' Both buttons take the label background for their normal look and a darker shade for
        ' hover. For example, a BackColor of (200, 220, 20) gives a hover colour of (170, 190, 0).
        LeftEndButton.Appearance.BackColor = MessageLabel.BackColor
        LeftEndButton.AppearanceHovered.BackColor = AdjustColor(MessageLabel.BackColor)

        KeyboardButton.Appearance.BackColor = MessageLabel.BackColor
        KeyboardButton.AppearanceHovered.BackColor = AdjustColor(MessageLabel.BackColor)
    End Sub

    Private Function AdjustColor(ByVal BackColor As Color) As Color
        ' Each of the R, G and B channels is made darker by 30 and clamped at 0. Color.FromArgb
        ' with three arguments gives an opaque colour, so the alpha of the input is not carried
        ' over.
        Return color.FromArgb(Subtract30(BackColor.R), Subtract30(BackColor.G), Subtract30(BackColor.B))
    End Function

    Private Function Subtract30(ByVal Number As Integer) As Integer
        ' The result is never negative: 20 becomes 0, and 200 becomes 170.
        Subtract30 = Number - 30
        If Subtract30 < 0 Then
            Subtract30 = 0
        End If
    End Function

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        Try
            ' Only design-time moves are recorded, so draderexOriginalDimensions holds the layout
            ' from the designer, not later runtime moves.
            If DesignMode Then
                ' OnResize records the same four values, because a resize with no move raises no
                ' LocationChanged event.
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexMessageLabel.OnLocationChanged", ex)
        End Try
    End Sub

    Private Sub LeftEndButton_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftEndButton.VisibleChanged
        SetMessageLabelBound()
    End Sub

    Private Sub KeyboardButton_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyboardButton.VisibleChanged
        SetMessageLabelBound()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        Try
            If DesignMode Then
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            End If

            ' Each button gets 7% of the control width; for example, a control 400 wide gives two
            ' buttons 28 wide. The product is a Double that is rounded when it is assigned to the
            ' integer Width.
            LeftEndButton.Width = Me.Width * 0.07
            KeyboardButton.Width = Me.Width * 0.07

            ' The images are scaled again because their size depends on the control height. The
            ' keyboard icon is scaled from the shared cUtils source, and the left icon from
            ' mLeftEndIcon.
            LeftEndButton.Image = ResizeBitmap(mLeftEndIcon)
            KeyboardButton.Image = ResizeBitmap(cUtils.KeyboardIcon)

            ' This runs after the button widths are set, because SetMessageLabelBound takes away
            ' the current button widths.
            SetMessageLabelBound()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexMessageLabel.OnResize", ex)
        End Try
    End Sub

    Private Sub SetMessageLabelBound()
        ' The label starts at the full control width, and the width of each visible part beside it
        ' is taken away. For example, with a width of 400, both buttons 28 wide and the message
        ' label hidden, the width is 400 − 28 − 28 = 344.
        Dim MessageLabelWidth As Integer = Me.Width
        Dim LeftEdgeOfMessageLabel As Integer

        If cUtils.WouldBeVisible(LeftEndButton) Then
            MessageLabelWidth = MessageLabelWidth - LeftEndButton.Width
        End If

        ' When UnFullscreenMessageLabel is visible, MessageLabel starts at its right edge, so that
        ' label is placed between the left button and the message text. Otherwise MessageLabel
        ' starts at LeftEndButton.Right.
        If cUtils.WouldBeVisible(UnFullscreenMessageLabel) Then
            MessageLabelWidth = MessageLabelWidth - UnFullscreenMessageLabel.Width
            LeftEdgeOfMessageLabel = UnFullscreenMessageLabel.Right
        Else
            LeftEdgeOfMessageLabel = LeftEndButton.Right
        End If

        If cUtils.WouldBeVisible(KeyboardButton) Then
            MessageLabelWidth = MessageLabelWidth - KeyboardButton.Width
        End If

        ' MessageLabel always fills the full control height, starting at the top (y = 0).
        MessageLabel.Bounds = New Rectangle(LeftEdgeOfMessageLabel, 0, MessageLabelWidth, Me.Height)
    End Sub

    Private Function ResizeBitmap(ByVal Bm As Bitmap) As Bitmap
        Try
            ' Nothing is returned for a Nothing source, for a control less than 6 pixels high, or
            ' for any error while scaling. Callers assign the result straight to a button image,
            ' which leaves the button with no image.
            If Bm Is Nothing Then Return Nothing
            Dim NewHeight As Size
            NewHeight.Height = Me.Height
            If NewHeight.Height < 6 Then Return Nothing
            ' The width keeps the aspect ratio of the source at the control height; for example, a
            ' 32×16 source in a control 24 high becomes 48×24.
            NewHeight.Width = NewHeight.Height * (Bm.Width / Bm.Height)
            Return New Bitmap(Bm, NewHeight)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub LeftEndButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LeftEndButton.MouseClick
        ' The inner button is passed as sender, not this control, so handlers should not cast
        ' sender to draderexMessageLabel.
        RaiseEvent LeftEndIconClicked(sender, e)
    End Sub

    Private Sub KeyboardButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles KeyboardButton.MouseClick
        ' The keyboard button's sender and mouse arguments are passed on unchanged, in the same
        ' way as for the left button.
        RaiseEvent KeyBordClicked(sender, e)
    End Sub

    Private Sub MessageLabel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MessageLabel.MouseClick
        ' The sender here is MessageLabel itself, so a click on UnFullscreenMessageLabel or on an
        ' empty part of the control does not raise this event.
        RaiseEvent MessageAreaClicked(sender, e)
    End Sub

End Class
