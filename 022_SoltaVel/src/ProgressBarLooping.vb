' A PictureBox-based activity indicator that shows a running byte count over a looping animation
' rather than a real percentage. Setting FillValue stores the count and calls UpdateProgress,
' which advances the private pixel counter mCrntVal and queues a repaint. OnPaint then redraws
' everything from that counter, the fill direction and the count. In the default Screw mode the
' counter is not used; each paint shifts a set of diagonal stripes instead. Reset zeroes both
' values and draws "Bytes: 0" at once, and OnCreateControl switches the control to double-buffered
' user painting.
Imports Draderex.Utils

<System.ComponentModel.ToolboxItem(False)> _
Public Class ProgressBarLooping
    Inherits PictureBox

    Enum ProgressFillDirection
        LeftToRight = 0
        TopToBottom = 1
        BottomToTop = 2
        Screw = 3
    End Enum

    Private mFillValue As Long
    Private mFillColor As Color
    Private mFillTextColor As Color
    ''' <summary>
    ''' Because Screw is the default, a new control shows moving stripes without any direction being
    ''' set.
    ''' </summary>
    Private mFillDirection As ProgressFillDirection = ProgressFillDirection.Screw

    Public Sub New()
        mFillColor = Color.Green
        mFillTextColor = Color.Black
    End Sub

    Public Property FillValue() As Long
        Get
            Return mFillValue
        End Get
        Set(ByVal value As Long)
            mFillValue = value
            ' Every assignment, even of an unchanged value, steps the animation once; the value
            ' itself only feeds the label text.
            UpdateProgress()
        End Set
    End Property

    Public Property FillColor() As Color
        Get
            Return mFillColor
        End Get
        Set(ByVal value As Color)
            mFillColor = value
        End Set
    End Property

    Public Property FillTextColor() As Color
        Get
            Return mFillTextColor
        End Get
        Set(ByVal value As Color)
            mFillTextColor = value
        End Set
    End Property

    Public Property FillDirection() As ProgressFillDirection
        Get
            Return mFillDirection
        End Get
        Set(ByVal value As ProgressFillDirection)
            mFillDirection = value
        End Set
    End Property

    ''' <summary>
    ''' Bar length in pixels for the three bar modes, kept apart from FillValue.
    ''' </summary>
    Private mCrntVal As Integer
    Public Sub UpdateProgress()
        Try
            ' In Screw mode neither branch runs, so only the repaint happens. Example with Height
            ' 20: the counter climbs to 20, steps to 21, and the next update sees 21 > 20 and
            ' wraps it to 0.
            If mFillDirection = ProgressFillDirection.TopToBottom Or _
               mFillDirection = ProgressFillDirection.BottomToTop Then
                If mCrntVal > Me.Height Then
                    mCrntVal = 0
                Else
                    mCrntVal += 1
                End If
            ElseIf mFillDirection = ProgressFillDirection.LeftToRight Then
                If mCrntVal > Me.Width Then
                    mCrntVal = 0
                Else
                    mCrntVal += 1
                End If
            End If

            ' Invalidate only queues the repaint; the drawing itself happens in OnPaint.
            Invalidate()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProgressBarLooping:UpdateProgress", ex)
        End Try
    End Sub

    Public Sub Reset()
        Dim solidBrush As SolidBrush
        Dim txtBrush As SolidBrush
        Dim g As Graphics

        Try
            ' This draws straight to the screen, so the result lasts only until the next paint,
            ' which shows the same zeroed text.
            g = CreateGraphics()
            txtBrush = New SolidBrush(mFillTextColor)
            solidBrush = New SolidBrush(SystemColors.Control)

            mFillValue = 0
            mCrntVal = 0

            g.FillRectangle(solidBrush, 0, 0, Me.Width, Me.Height)

            ' Centring subtracts half the measured text size from half the control size. For
            ' example, a width of 200 and text 60 wide give x = 100 - 30 = 70.
            g.DrawString("Bytes: 0", Font, txtBrush, Me.Width \ 2 - CLng(g.MeasureString("Bytes: 0", Me.Font).Width) \ 2, Me.Height \ 2 - CLng(g.MeasureString(mFillValue.ToString, Me.Font).Height) \ 2)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProgressBarLooping:Reset", ex)
        Finally
            ' Disposes whichever of the graphics and brushes were created before any failure.
            If Not g Is Nothing Then g.Dispose()
            If Not txtBrush Is Nothing Then txtBrush.Dispose()
            If Not solidBrush Is Nothing Then solidBrush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stripe offset in pixels, toggled between 0 and 3 on every paint so the stripes appear to
    ''' move.
    ''' </summary>
    Private j As Integer
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)

        Dim txtSize As SizeF
        Dim brush As SolidBrush
        Dim solidBrush As SolidBrush
        Dim txtBrush As SolidBrush
        Dim pen As Pen

        Try
            brush = New SolidBrush(mFillColor)
            solidBrush = New SolidBrush(SystemColors.Control)
            txtBrush = New SolidBrush(mFillTextColor)

            'Erase
            pe.Graphics.FillRectangle(solidBrush, 0, 0, Me.Width, Me.Height)

            Select Case mFillDirection
                Case ProgressFillDirection.LeftToRight
                    pe.Graphics.FillRectangle(brush, New Rectangle(0, 0, mCrntVal, Me.Height))

                Case ProgressFillDirection.TopToBottom
                    pe.Graphics.FillRectangle(brush, New Rectangle(0, 0, Me.Width, mCrntVal))

                Case ProgressFillDirection.BottomToTop
                    ' The rectangle starts mCrntVal pixels above the bottom edge, so the fill
                    ' appears to rise.
                    pe.Graphics.FillRectangle(brush, New Rectangle(0, Me.Height - mCrntVal, Me.Width, Me.Height))

                Case ProgressFillDirection.Screw
                    pen = New Pen(mFillColor)
                    Dim w As Integer = 5

                    If j = 0 Then
                        j = 3
                    Else
                        j = 0
                    End If

                    pen.Width = 1

                    ' Each line slants 10 pixels left from top to bottom, and i runs past both
                    ' edges so the stripes cover the corners. With width 100 and w = 5, i goes
                    ' from -10 to 30, and the tops run from x = -50 + j to 150 + j.
                    For i As Integer = -10 To CInt(Me.Width / w + 10)
                        pe.Graphics.DrawLine(pen, w * i + j, 0, w * i - 10 + j, Me.Height)
                    Next
            End Select

            ' The "#,##0" format adds group separators, so 1234567 becomes "1,234,567".
            txtSize = pe.Graphics.MeasureString("Bytes: " & Format(mFillValue, "#,##0"), Me.Font)

            ' A control-coloured box behind the label keeps the text readable over the fill or
            ' stripes.
            pe.Graphics.FillRectangle(solidBrush, Me.Width \ 2 - CLng(txtSize.Width) \ 2, Me.Height \ 2 - CLng(txtSize.Height) \ 2, txtSize.Width, txtSize.Height)
            pe.Graphics.DrawString("Bytes: " & Format(mFillValue, "#,##0"), Me.Font, txtBrush, Me.Width \ 2 - CLng(txtSize.Width) \ 2, Me.Height \ 2 - CLng(txtSize.Height) \ 2)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProgressBarLooping:OnPaint", ex)
        Finally
            ' The pen exists only in Screw mode, hence the null check.
            If Not pen Is Nothing Then pen.Dispose()
            If Not brush Is Nothing Then brush.Dispose()
            If Not txtBrush Is Nothing Then txtBrush.Dispose()
            If Not solidBrush Is Nothing Then solidBrush.Dispose()
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        Try
            ' These styles give flicker-free custom drawing, and ResizeRedraw repaints the whole
            ' control when it is resized.
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProgressBarLooping.OnCreateControl", ex)
        End Try
    End Sub
End Class
