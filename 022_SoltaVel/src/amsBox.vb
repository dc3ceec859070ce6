' Draws a border around the control's client area in one of five line styles, over a background
' filled with BackColor. OnPaint reads the style, border size and ForeColor, and the setters for
' these properties trigger a repaint. In design mode, moving or resizing the control records its
' bounds in a rectangle exposed through iDraderexControl. The interface's column, row, name and
' number, plus the tab and font properties, are kept in private fields. The constructor disables
' the control, so it takes no focus or mouse input.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Public Class amsBox
    Inherits System.Windows.Forms.UserControl
    Implements iDraderexControl

    ''' <summary>
    ''' Chooses how OnPaint draws the border: one flat ForeColor rectangle, or white and dark gray
    ''' lines that make a bevel or a doubled edge.
    ''' </summary>
    Enum LineStyle As Integer
        Normal
        Raised
        Sunken
        Chiseled
        Shadowed
    End Enum

    ''' <summary>
    ''' Starts as Normal, the first enum value, until amsStyle is set.
    ''' </summary>
    Private mStyle As LineStyle
    ''' <summary>
    ''' Defaults to a one-pixel border, and the same width is used for every pen in OnPaint.
    ''' </summary>
    Private mBorderSize As Integer = 1

#Region "Constructors/Destructors"
    ' Creates a new amsBox
    Public Sub New()
        MyBase.New()
        ' A disabled control still paints, so the border shows while clicks and keys go to other
        ' controls.
        Me.Enabled = False
    End Sub
#End Region

#Region "Methods"
    Public Property amsStyle() As SoltaVel.amsBox.LineStyle
        Get
            amsStyle = mStyle
        End Get
        Set(ByVal Value As SoltaVel.amsBox.LineStyle)
            mStyle = Value
            ' Refresh repaints at once, rather than waiting for the next paint message, so the new
            ' style shows straight away.
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid because amsBorderColor exposes the same value under a border
    ''' name.
    ''' </summary>
    <Browsable(False)> _
    Public Overloads Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = MyBase.ForeColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
        End Set
    End Property
    <Browsable(True), Description("Border Color")> _
    Public Property amsBorderColor() As System.Drawing.Color
        Get
            ' Reads and writes ForeColor, so a new border color raises OnForeColorChanged, which
            ' invalidates the control.
            amsBorderColor = ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ForeColor = Value
        End Set
    End Property

    <Browsable(True), Description("The Border Size in pixels")> _
    Public Property amsBorderSize() As Integer
        Get
            Return mBorderSize
        End Get

        Set(ByVal Value As Integer)
            ' No range check is made here, and a value of zero makes OnPaint return before drawing
            ' any border.
            mBorderSize = Value
            Me.Invalidate()
        End Set
    End Property

    Private mAmsCol As Integer
    ''' <summary>
    ''' Implemented privately, so this is reachable only through iDraderexControl.
    ''' </summary>
    Private Property amsColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            amsColumn = mAmsCol
        End Get
        Set(ByVal Value As Integer)
            mAmsCol = Value
        End Set
    End Property

    Private mAmsName As String
    <Browsable(True), Description("A box to put around controls.")> _
    Private Property amsName() As String Implements iDraderexControl.draderexName
        Get
            amsName = mAmsName
        End Get

        Set(ByVal Value As String)
            mAmsName = Value
        End Set
    End Property

    Private mAmsNumber As Integer

    Private Property amsNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            amsNumber = mAmsNumber
        End Get

        Set(ByVal Value As Integer)
            mAmsNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled in automatically by OnLocationChanged and OnResize in design mode, but it can also be
    ''' set from outside.
    ''' </summary>
    <Browsable(False)> _
    Public Property amsOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            amsOriginalDimensions = mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    Private mAmsRow As Integer

    Private Property amsRow() As Integer Implements iDraderexControl.draderexRow
        Get
            amsRow = mAmsRow
        End Get

        Set(ByVal Value As Integer)
            mAmsRow = Value
        End Set
    End Property

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        Try
            ' Only in design mode is the rectangle updated, so moves at run time leave the
            ' recorded layout unchanged.
            If Me.DesignMode Then
                ' All four fields are copied, so whichever of the move or resize events fires last
                ' leaves a complete rectangle.
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsBox.OnLocationChanged.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Try
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
            ' Repaints so the edges, which are placed relative to ClientSize, follow the new size.
            Me.Refresh()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsBox.OnResize", ex)
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim mpShadowEdge As Pen = Nothing
        Dim mpLightEdge As Pen = Nothing
        Dim mpBorder As Pen = Nothing
        Try
            ' With no border the method returns here, but the background is still filled by
            ' OnPaintBackground.
            If Me.amsBorderSize = 0 Then
                Return
            End If

            Select Case mStyle
                Case LineStyle.Normal

                    mpBorder = New Pen(Me.ForeColor, amsBorderSize)

                    ' DrawRectangle covers width plus one pixels, so a 100 by 50 client area is
                    ' outlined from 0 to 99 and from 0 to 49.
                    e.Graphics.DrawRectangle(mpBorder, 0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)

                Case LineStyle.Raised
                    mpLightEdge = New Pen(Color.White, amsBorderSize)
                    mpShadowEdge = New Pen(Color.DarkGray, amsBorderSize)
                    mpBorder = New Pen(Me.ForeColor, amsBorderSize)

                    ' Raised puts white on the top and left edges and dark gray on the bottom and
                    ' right, so the box looks lit from the upper left.
                    e.Graphics.DrawLine(mpLightEdge, 0, 0, Me.ClientSize.Width - 1, 0)
                    e.Graphics.DrawLine(mpLightEdge, 0, 0, 0, Me.ClientSize.Height - 1)

                    e.Graphics.DrawLine(mpShadowEdge, 0, Me.ClientSize.Height - 1, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
                    e.Graphics.DrawLine(mpShadowEdge, Me.ClientSize.Width - 1, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)

                Case LineStyle.Sunken
                    mpLightEdge = New Pen(Color.White, amsBorderSize)
                    mpShadowEdge = New Pen(Color.DarkGray, amsBorderSize)
                    mpBorder = New Pen(Me.ForeColor, amsBorderSize)

                    ' Sunken swaps the two pens used by Raised, so the dark edges are at top and
                    ' left.
                    e.Graphics.DrawLine(mpShadowEdge, 0, 0, Me.ClientSize.Width - 1, 0)
                    e.Graphics.DrawLine(mpShadowEdge, 0, 0, 0, Me.ClientSize.Height - 1)

                    e.Graphics.DrawLine(mpLightEdge, 0, Me.ClientSize.Height - 1, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
                    e.Graphics.DrawLine(mpLightEdge, Me.ClientSize.Width - 1, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)

                Case LineStyle.Chiseled
                    mpLightEdge = New Pen(Color.White, amsBorderSize)
                    mpShadowEdge = New Pen(Color.DarkGray, amsBorderSize)
                    mpBorder = New Pen(Me.ForeColor, amsBorderSize)

                    ' Chiseled draws two parallel lines per edge, one border size apart, with dark
                    ' gray at the smaller coordinate and white at the larger. With a border size
                    ' of 2 on a 100 by 60 area, the top lines lie at y 0 and 2, the bottom lines
                    ' at y 56 and 58, and the right lines at x 96 and 98.
                    e.Graphics.DrawLine(mpShadowEdge, 0, 0, Me.ClientSize.Width - (amsBorderSize * 2), 0)
                    e.Graphics.DrawLine(mpLightEdge, amsBorderSize, amsBorderSize, Me.ClientSize.Width - (amsBorderSize * 2), amsBorderSize)


                    e.Graphics.DrawLine(mpShadowEdge, 0, 0, 0, Me.ClientSize.Height - 1)
                    e.Graphics.DrawLine(mpLightEdge, amsBorderSize, amsBorderSize, amsBorderSize, Me.ClientSize.Height - amsBorderSize)

                    e.Graphics.DrawLine(mpShadowEdge, amsBorderSize, Me.ClientSize.Height - (amsBorderSize * 2), Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - (amsBorderSize * 2))
                    e.Graphics.DrawLine(mpLightEdge, 0, Me.ClientSize.Height - amsBorderSize, Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - amsBorderSize)


                    e.Graphics.DrawLine(mpShadowEdge, Me.ClientSize.Width - (amsBorderSize * 2), amsBorderSize, Me.ClientSize.Width - (amsBorderSize * 2), Me.ClientSize.Height - (amsBorderSize * 2))
                    e.Graphics.DrawLine(mpLightEdge, Me.ClientSize.Width - amsBorderSize, 0, Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - amsBorderSize)
                ' Shadowed keeps the Chiseled coordinates but swaps the pens, so white lies at the
                ' smaller coordinate of each pair.
                Case LineStyle.Shadowed
                    mpLightEdge = New Pen(Color.White, amsBorderSize)
                    mpShadowEdge = New Pen(Color.DarkGray, amsBorderSize)
                    mpBorder = New Pen(Me.ForeColor, amsBorderSize)


                    e.Graphics.DrawLine(mpLightEdge, 0, 0, Me.ClientSize.Width - (amsBorderSize * 2), 0)
                    e.Graphics.DrawLine(mpShadowEdge, amsBorderSize, amsBorderSize, Me.ClientSize.Width - (amsBorderSize * 2), amsBorderSize)


                    e.Graphics.DrawLine(mpLightEdge, 0, 0, 0, Me.ClientSize.Height - 1)
                    e.Graphics.DrawLine(mpShadowEdge, amsBorderSize, amsBorderSize, amsBorderSize, Me.ClientSize.Height - amsBorderSize)

                    e.Graphics.DrawLine(mpLightEdge, amsBorderSize, Me.ClientSize.Height - (amsBorderSize * 2), Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - (amsBorderSize * 2))
                    e.Graphics.DrawLine(mpShadowEdge, 0, Me.ClientSize.Height - amsBorderSize, Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - amsBorderSize)


                    e.Graphics.DrawLine(mpLightEdge, Me.ClientSize.Width - (amsBorderSize * 2), amsBorderSize, Me.ClientSize.Width - (amsBorderSize * 2), Me.ClientSize.Height - (amsBorderSize * 2))
                    e.Graphics.DrawLine(mpShadowEdge, Me.ClientSize.Width - amsBorderSize, 0, Me.ClientSize.Width - amsBorderSize, Me.ClientSize.Height - amsBorderSize)
            End Select
        Catch ex As Exception
            ' A failure while drawing is shown in a dialog and is not passed back up to the paint
            ' message.
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsBox:OnPaint", ex)
        Finally
            ' Only the pens created in the chosen branch are disposed; Normal creates just
            ' mpBorder, and the early return creates none.
            If Not mpBorder Is Nothing Then mpBorder.Dispose()
            If Not mpLightEdge Is Nothing Then mpLightEdge.Dispose()
            If Not mpShadowEdge Is Nothing Then mpShadowEdge.Dispose()
        End Try
    End Sub

    Private mOriginalDimensions As System.Drawing.Rectangle

#Region "iDraderexControl Members"

    ''' <summary>
    ''' This property hides the base TabStop and stores its value only in mTabStop, so the base
    ''' control's setting is not changed through it.
    ''' </summary>
    <Browsable(False)> _
    Public Property TabStop() As Boolean
        Get
            TabStop = mTabStop
        End Get
        Set(ByVal Value As Boolean)
            mTabStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Like TabStop, the value is kept in mTabIndex and is not passed to the base TabIndex.
    ''' </summary>
    <Browsable(False)> _
    Public Property TabIndex() As Integer
        Get
            TabIndex = mTabIndex
        End Get
        Set(ByVal Value As Integer)
            mTabIndex = Value
        End Set
    End Property

#End Region

#End Region

#Region "Events"

#Region "Paint background to transparency"

#End Region

#End Region

#Region "Private Members"
    Private mTabStop As Boolean
    Private mTabIndex As Integer
    ''' <summary>
    ''' The font is kept in mFont and is not handed to the base Font, and this control does not draw
    ''' any text.
    ''' </summary>
    <Browsable(False)> _
    Public Overloads Property Font() As System.Drawing.Font
        Get
            Font = mFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            mFont = Value
        End Set
    End Property
    Private mFont As System.Drawing.Font

    ''' <summary>
    ''' The base background is painted first, then the clip rectangle is filled with BackColor, so a
    ''' partial invalidation refills only the region being repainted.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(pevent)
        Dim brush As SolidBrush = Nothing
        Try
            'Clear client rectangle.
            brush = New SolidBrush(Me.BackColor)
            With pevent
                .Graphics.FillRectangle(brush, .ClipRectangle)
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsBox.OnPaintBackground", ex)
        Finally
            If Not brush Is Nothing Then brush.Dispose()
        End Try
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)
        MyBase.OnForeColorChanged(e)
        ' Invalidates so the border is redrawn with the new ForeColor.
        Invalidate()
    End Sub
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        ' Invalidates so OnPaintBackground refills the area with the new BackColor.
        Invalidate()
    End Sub
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' With double buffering and AllPaintingInWmPaint, the background and border are drawn in
        ' one buffered pass, which avoids flicker between the fill and the lines.
        MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        ' UserPaint makes the control paint itself through OnPaint, and ResizeRedraw invalidates
        ' the whole control on every resize.
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

#End Region

End Class
