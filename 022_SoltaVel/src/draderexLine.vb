' Draws a straight line as a thin rectangular control whose BackColor is the line, with no drawing
' code of its own. LineX and LineY move the control's top-left corner, and LineX2 and LineY2 set
' width and height as the difference from those. UpdateControl then sets the thickness side to
' LinePixelWidth and applies the color. Because the end coordinates are measured from the start
' ones, LineX and LineY need setting before LineX2 and LineY2. In the designer, bounds are copied
' into draderexOriginalDimensions like the other screen controls.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Draderex.Utils

<System.Drawing.ToolboxBitmap(GetType(draderexLine), "Line.bmp")> _
Public Class draderexLine

    Implements iDraderexControl

    ''' <summary>
    ''' Line coordinates in the parent's pixel space. The constructor defaults describe a horizontal
    ''' line from (100, 50) to (300, 50).
    ''' </summary>
    Private mLineColor As Color
    Private mLineWidth As Integer
    Private mLineX As Integer
    Private mLineY As Integer
    Private mLineX2 As Integer
    Private mLineY2 As Integer
    Public Property LineColor() As System.Drawing.Color
        Get
            Return mLineColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mLineColor = Value
            ' Only repaints; LineControl_Paint then copies the new color into BackColor.
            Me.Refresh()
        End Set
    End Property
    Public Property LinePixelWidth() As Integer
        Get
            Return mLineWidth
        End Get
        Set(ByVal Value As Integer)
            mLineWidth = Value
            UpdateControl()
        End Set
    End Property
    Public Property LineX() As Integer
        Get
            Return mLineX
        End Get
        Set(ByVal Value As Integer)
            mLineX = Value
            ' Moves the control but keeps its width, so the right end shifts as well until LineX2
            ' is set again.
            Me.Left = mLineX

            UpdateControl()
        End Set
    End Property
    Public Property LineY() As Integer
        Get
            Return mLineY
        End Get
        Set(ByVal Value As Integer)
            mLineY = Value
            Me.Top = mLineY
            UpdateControl()
        End Set
    End Property
    Public Property LineX2() As Integer
        Get
            Return mLineX2
        End Get
        Set(ByVal Value As Integer)

            Try
                mLineX2 = Value
                ' The width is the horizontal span, e.g. LineX 100 and LineX2 300 give 200.
                Me.Width = mLineX2 - mLineX
                UpdateControl()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in DraderexLine.LineX2", ex)
            End Try

        End Set
    End Property
    Public Property LineY2() As Integer
        Get
            Return mLineY2
        End Get
        Set(ByVal Value As Integer)

            Try

                mLineY2 = Value
                ' The height is the vertical span, e.g. LineY 50 and LineY2 250 give 200.
                Me.Height = mLineY2 - mLineY
                UpdateControl()

            Catch ex As Exception

                GarreFenDlg.ShowError("An error occurred in DraderexLine.LineY2", ex)

            End Try

        End Set
    End Property


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

        ' Only the fields are set here; position and size follow once the Line properties are
        ' assigned.
        mLineX = 100
        mLineX2 = 300
        mLineY = 50
        mLineY2 = 50
        mLineColor = System.Drawing.Color.Black
        mLineWidth = 1

    End Sub

    Private Sub UpdateControl()

        Try
            ' The larger span picks the direction. The defaults give 200 against 0, so the line is
            ' horizontal and Height becomes 1. Equal spans, such as a single point, take the
            ' vertical branch.
            If (mLineX2 - mLineX) > (mLineY2 - mLineY) Then
                ' draw horizontal line, height determines thickness
                Me.Height = mLineWidth
            Else
                ' draw vertical line, width determines thickness
                Me.Width = mLineWidth
            End If

            ' The control paints nothing but its background, so its fill color is the line color.
            Me.BackColor = mLineColor
            Me.Refresh()

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in DraderexLine:UpdateControl", ex)

        End Try

    End Sub

    Private Sub LineControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'set so resize of image resizes correctly
        Me.ResizeRedraw = True
    End Sub

    Private Sub LineControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Try
            ' Reapplied on each paint so that a LineColor change shows, even though that setter
            ' only refreshes.
            Me.BackColor = mLineColor
        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in DraderexLine:LineControl_Paint", ex)

        End Try

    End Sub

    Private Sub LineControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Repaints after any size change from the Line properties or UpdateControl.
        Me.Refresh()
    End Sub

#Region " Interface Redirects "

    Private mColumn As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Private mName As String
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Private mNumber As Integer
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    Private mOriginalDimensions As Rectangle

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    Private mRow As Integer
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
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
            ' matches the control after either a move or a resize.
            If MyBase.DesignMode Then

                mOriginalDimensions.X = MyBase.Left
                mOriginalDimensions.Y = MyBase.Top
                mOriginalDimensions.Width = MyBase.Width
                mOriginalDimensions.Height = MyBase.Height

            End If

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in DraderexLine:OnLocationChanged", ex)

        End Try
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)

        Try

            ' Same capture as OnLocationChanged, so a thickness or span change is recorded with
            ' the current position.
            If MyBase.DesignMode Then

                mOriginalDimensions.X = MyBase.Left
                mOriginalDimensions.Y = MyBase.Top
                mOriginalDimensions.Width = MyBase.Width
                mOriginalDimensions.Height = MyBase.Height

            End If

        Catch ex As Exception

            GarreFenDlg.ShowError("An error occurred in DraderexLine:OnResize", ex)

        End Try
    End Sub

#End Region

End Class
