' Shows a label whose text and background the control paints itself whenever its parent uses the
' DRADEREX01 font, and holds screen-position and buffer-field values through iDraderexControl and
' iDraderexBufferControl. Text comes in through draderexText or the base Text and always ends up
' in mText, by the setter or by OnTextChanged. OnPaintBackground fills the clip area with
' BackColor, then OnPaint measures mText and places it by draderexAlignment. In the designer,
' moves and resizes update draderexOriginalDimensions, and enhancement and read-only sets update
' their Original* properties, giving run-time code the designed values. draderexLargerFont,
' Label_FontChanged and OnFontChanged share mOriginalFont and mLargerFont to switch and restore
' the font.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Draderex.Utils

''' <summary>
''' Label subclass that keeps its own copy of the text in mText and carries screen layout and buffer
''' field metadata. When the parent's font is DRADEREX01 it paints its own background and text and
''' aligns the text by draderexAlignment.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(draderexLabel), "Label.bmp")> _
Public Class draderexLabel

    Implements iDraderexControl
    Implements iDraderexBufferControl

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' A default 3-pixel margin is narrowed to 1 pixel; any other margin is kept as set.
        If MyBase.DesignMode Then
            If (Margin.All = 3) Then Margin = New Padding(1)
        End If
        ' These styles route all painting through WM_PAINT with double buffering and through this
        ' class's OnPaintBackground and OnPaint. ResizeRedraw repaints after any size change so
        ' that centred or right-aligned text is placed again.
        SetStyle(ControlStyles.EnableNotifyMessage, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

        ' mText starts as an empty string, so draderexText returns an empty string rather than
        ' Nothing before any text is assigned.
        mText = ""
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.System
        ' AutoSize stays off so the set bounds, which OnResize records in the designer, decide the
        ' layout rather than the text length.
        MyBase.AutoSize = False

    End Sub

    ' *******************************************************************
    ' ControlState sections
    ' *******************************************************************
#Region " ControlState handlers "

    ''' <summary>
    ''' Hidden and made Protected so callers set text through draderexText, which also updates mText
    ''' and repaints.
    ''' </summary>
    <DefaultValue(""), Browsable(False)> Protected Shadows Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    ' We need to override the DefaultValue attribute for the FlatStyle Property.
    <DefaultValue(System.Windows.Forms.FlatStyle.System), Browsable(False)> Public Shadows Property FlatStyle As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(value As System.Windows.Forms.FlatStyle)
            MyBase.FlatStyle = value
        End Set
    End Property

    Public Property draderexText() As String
        Get
            Return mText
        End Get
        Set(ByVal Value As String)

            ' Writing MyBase.Text raises TextChanged, and OnTextChanged copies the same value back
            ' into mText. Refresh then repaints at once instead of waiting for the next
            ' invalidation.
            mText = Value
            MyBase.Text = Value
            Refresh()

        End Set
    End Property

    Public Property draderexAlignment() As System.Windows.Forms.HorizontalAlignment
        Get
            Return mAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
            ' The value is only stored, with no repaint requested, so the new alignment shows on
            ' the next paint. The enum default, Left, draws at x = 0.
            mAlignment = Value
        End Set
    End Property

    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
            ' In the designer the value also becomes the original enhancement, so the designed
            ' value stays as a baseline and run-time sets change only mEnhancement.
            If (Me.DesignMode) Then
                draderexOriginalEnhancement = Value
            End If
        End Set

    End Property

    Public Property draderexBlink() As Boolean
        Get
            Return mBlink
        End Get
        Set(ByVal value As Boolean)
            mBlink = value
        End Set
    End Property


    <Browsable(True), Description("Set to True will cause the font size for this control to be 3 sizes larger than normal. Only available in Non-Legacy mode!"), DefaultValue(False)> Public Property draderexLargerFont() As Boolean

        Get
            draderexLargerFont = mLargerFont

        End Get

        Set(ByVal value As Boolean)
            ' The flag is stored at any time, but the font is swapped only in the designer; at run
            ' time this setter changes no font.
            Try
                mLargerFont = value

                If MyBase.DesignMode Then
                    ' The font in use before the first enlargement is kept so that clearing the
                    ' flag can restore it.
                    If mOriginalFont Is Nothing Then
                        mOriginalFont = Me.Font
                    End If

                    If mLargerFont Then
                        ' The size grows by 3 points from the current font with name and style
                        ' kept, e.g. 9 pt becomes 12 pt.
                        Me.Font = New Drawing.Font(Me.Font.Name, Me.Font.Size + 3, Me.Font.Style, GraphicsUnit.Point)
                    Else
                        Me.Font = mOriginalFont
                    End If

                    Me.Refresh()
                End If

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in draderexLabel:draderexLargerFont", ex)
            End Try

        End Set

    End Property


    Private Sub Label_FontChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.FontChanged
        Try

            If MyBase.Handle.Equals(IntPtr.Zero) Then Exit Sub

            If Me.Font Is Nothing Then Exit Sub

            ' Repaints with the new font before the DRADEREX01 check below.
            Me.Refresh()

            If Not Me.Font Is Nothing Then

                ' Comparing in upper case lets any casing of DRADEREX01 match. That font turns the
                ' larger-font flag off and keeps AutoSize off, without changing the font itself.
                If Me.Font.Name.ToUpper = "DRADEREX01" Then

                    mLargerFont = False
                    Me.AutoSize = False


                End If
            End If

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in draderexLabel:Label_FontChanged", ex)

        End Try
    End Sub


    Private Sub Label_ForeColorChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.ForeColorChanged

        If MyBase.Handle.Equals(IntPtr.Zero) Then Exit Sub

        ' Repaints so that OnPaint builds its brush from the new ForeColor.
        Me.Refresh()

    End Sub


    ''' <summary>
    ''' The base label paints first. Custom drawing happens only when the parent's font, not this
    ''' control's, is DRADEREX01. Text is always drawn at the top (y = 0).
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)
        Dim brush As System.Drawing.SolidBrush

        Try
            ' A new brush is built on each paint from the current ForeColor and is disposed in
            ' Finally.
            brush = New System.Drawing.SolidBrush(MyBase.ForeColor)

            If Not MyBase.Parent Is Nothing Then

                ' The parent's font name decides, so the same label is drawn only by the base
                ' under other parents.
                If MyBase.Parent.Font.Name.ToUpper = "DRADEREX01" Then

                    Dim g As Graphics = e.Graphics


                    ' Only the measured width is used, to place the text horizontally.
                    Dim sizef = g.MeasureString(mText, MyBase.Font)
                    Dim x As Single

                    Select Case mAlignment

                        Case HorizontalAlignment.Center

                            ' Centre, e.g. Width 100 and text width 60 give x = 20. Text wider
                            ' than the control gives a negative x and is cut off on both sides.
                            x = (MyBase.Width - sizef.Width) / 2
                            g.DrawString(mText, MyBase.Font, brush, x, 0)

                        Case HorizontalAlignment.Left

                            g.DrawString(mText, MyBase.Font, brush, 0, 0)

                        Case HorizontalAlignment.Right

                            ' Right: the text ends at the right edge, e.g. 100 - 60 = 40.
                            g.DrawString(mText, MyBase.Font, brush, MyBase.Width - sizef.Width, 0)
                    End Select

                End If
            End If

        Catch ex As Exception
            garreFenDlg.ShowError("An error occurred in DraderexLabel:OnPaint", ex)
        Finally
            If Not brush Is Nothing Then brush.Dispose()
        End Try

    End Sub


    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)

        Dim myBrush As System.Drawing.SolidBrush

        ' The base background is painted first; under a DRADEREX01 parent the clip rectangle is
        ' then painted over with BackColor.
        MyBase.OnPaintBackground(pevent)

        Try

            If Not MyBase.Parent Is Nothing Then

                If MyBase.Parent.Font.Name.ToUpper = "DRADEREX01" Then

                    ' The inner Try disposes the brush even when the fill fails; the outer Try
                    ' covers reading the parent's font.
                    Try

                        myBrush = New SolidBrush(MyBase.BackColor)

                        With pevent
                            .Graphics.FillRectangle(myBrush, .ClipRectangle)
                        End With

                    Catch ex As Exception

                        GarreFenDlg.ShowError("An error occurred in DraderexLabel:OnPaintBackground", ex)
                    Finally
                        If Not myBrush Is Nothing Then
                            myBrush.Dispose()
                            myBrush = Nothing
                        End If
                    End Try

                End If

            End If

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in DraderexLabel:OnPaintBackground", ex)

        End Try


    End Sub

#End Region

    ' *******************************************************************
    ' iDraderexControl implementation
    ' *******************************************************************
#Region " Interface Redirects "

    <Browsable(False)>
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Visible serialization makes the designer write this rectangle into the form code, so the
    ''' bounds captured by OnLocationChanged and OnResize carry over to run time.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    Protected Overrides Sub OnLocationChanged(e As EventArgs)
        MyBase.OnLocationChanged(e)

        Try

            ' Only in the designer. All four bounds are copied on each move, so the rectangle
            ' matches the control whether it was last moved or resized.
            If MyBase.DesignMode Then

                mOriginalDimensions.X = MyBase.Left
                mOriginalDimensions.Y = MyBase.Top
                mOriginalDimensions.Width = MyBase.Width
                mOriginalDimensions.Height = MyBase.Height

            End If

        Catch ex As Exception

            garreFenDlg.ShowError("An error occurred in DraderexLabel.OnLocationChanged", ex)

        End Try
    End Sub


    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)

        Try

            ' Same capture as OnLocationChanged, so a size change is recorded together with the
            ' current position.
            If MyBase.DesignMode Then

                mOriginalDimensions.X = MyBase.Left
                mOriginalDimensions.Y = MyBase.Top
                mOriginalDimensions.Width = MyBase.Width
                mOriginalDimensions.Height = MyBase.Height

            End If

        Catch ex As Exception

            garreFenDlg.ShowError("An error occurred in DraderexLabel.OnResize", ex)

        End Try
    End Sub


    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
        ' Keeps mText in step when text arrives through the base Text, whether from draderexText,
        ' the designer or a subclass, so OnPaint draws the latest value.
        Me.mText = MyBase.Text
    End Sub


    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoenterfield
        End Get
        Set(ByVal Value As Boolean)
            mAutoenterfield = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property

    Public Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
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

    <Browsable(False)>
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    <Browsable(False), DefaultValue(False)>
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property

    <Browsable(True), Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")>
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal value As String)
            mKeyableScreens = value
        End Set
    End Property

    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property

    Public Property draderexReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)

            mReadonly = Value

            ' As with draderexEnhancement, a value set in the designer also becomes the original
            ' read-only state, and run-time sets leave that baseline alone.
            If MyBase.DesignMode Then
                draderexOriginalReadOnlyState = Value
            End If
        End Set
    End Property

    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value
        End Set
    End Property

    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate

    End Function

    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    <Browsable(False)>
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

#End Region


    ' *******************************************************************
    ' Property declarations for draderexControl interface
    ' *******************************************************************
#Region " Declarations "

    ''' <summary>
    ''' The font that clearing draderexLargerFont restores. It is captured in the designer on the
    ''' first enlargement and at run time on each font change.
    ''' </summary>
    Private mOriginalFont As Drawing.Font
    ''' <summary>
    ''' The text that OnPaint measures and draws, kept equal to the base Text.
    ''' </summary>
    Private mText As String
    Private mAlignment As System.Windows.Forms.HorizontalAlignment
    Private mEnhancement As String
    Private mBlink As Boolean
    Private mLargerFont As Boolean

    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    ''' <summary>
    ''' Bounds recorded in the designer by OnLocationChanged and OnResize.
    ''' </summary>
    Private mOriginalDimensions As Rectangle
    Private mRow As Integer

    Private mAutoenterfield As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState
    Private mDataSource As String
    Private mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mReadonly As Boolean

    Private mTextBuffer As String

    Private mErrorString As String
    Private mFieldType As Main.draderexFieldTypes
    Private mMaxLength As Integer
    ''' <summary>
    ''' Designer-set enhancement, written by draderexEnhancement only in design mode.
    ''' </summary>
    Private mOriginalEnhancement As String

    ' save the original state from within the defined interface here
    Private mOriginalReadOnlyState As Boolean

#End Region


    ' *******************************************************************
    ' Implementation Section, Property set/get declarations for draderexControl
    ' *******************************************************************
#Region " isDraderexControlImplementation Property Declarations "

    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal value As Main.draderexFieldTypes)
            mFieldType = value
        End Set
    End Property

    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal value As Integer)
            mMaxLength = value
        End Set
    End Property

    <Browsable(False)>
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal value As String)
            mOriginalEnhancement = value
        End Set
    End Property

    <Browsable(False)>
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property

#End Region

    ' *******************************************************************
    ' Implementation Section, Control specific properties, methods, overrides
    ' *******************************************************************
#Region " Implementation Section, Property set/get declarations for isDraderexLabel "

    ''' <summary>
    ''' Calling the base raises FontChanged, so Label_FontChanged runs before this captures the
    ''' font. At run time every new font becomes the one that draderexLargerFont restores.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(e As System.EventArgs)

        MyBase.OnFontChanged(e)

        If Not MyBase.DesignMode Then
            mOriginalFont = Me.Font
        End If

    End Sub

    ' *******************************************************************
    'Overrides the OnCreateControl procedure and sets the autosize flag
    ' to false when DesignMode
    Protected Overrides Sub OnCreateControl()

        MyBase.OnCreateControl()

        ' This runs when the handle is created; in the designer it reapplies the constructor's
        ' fixed size and System flat style.
        If MyBase.DesignMode Then

            MyBase.AutoSize = False
            MyBase.FlatStyle = System.Windows.Forms.FlatStyle.System

        End If
    End Sub

#End Region

End Class
