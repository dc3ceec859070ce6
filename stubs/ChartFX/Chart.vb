' Stand-in for the Chart FX for WinForms chart control (outside code): a plain chart that draws
' the series it is given (lines, curves, scatter, bars, areas or a pie) with titles, axes, labels,
' legend, point labels and an optional value table, and copies or prints itself.

Namespace ChartFX.WinForms

    Public Class Chart
        Inherits Control

        Private mGallery As Gallery = Gallery.Lines
        Private ReadOnly mData As New ChartData
        Private ReadOnly mSeries As New SeriesAttributesCollection
        Private ReadOnly mToolStrip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .Visible = False}
        Private ReadOnly mMenuStrip As New MenuStrip With {.Dock = DockStyle.Top, .Visible = False}
        Private ReadOnly mBuiltInMenu As New ContextMenuStrip
        Private mPrinter As Printer

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            mPrinter = New Printer(Me)
            ToolBar = New ToolBar(mToolStrip)
            MenuBar = New ToolBar(mMenuStrip)
            mToolStrip.Items.Add("Copy", Nothing, AddressOf CopyClick)
            mToolStrip.Items.Add("Print Preview", Nothing, Sub() mPrinter.PrintPreview())
            mToolStrip.Items.Add("Print", Nothing, AddressOf PrintClick)
            Dim chartMenu As New ToolStripMenuItem("Chart")
            chartMenu.DropDownItems.Add("Copy", Nothing, AddressOf CopyClick)
            chartMenu.DropDownItems.Add("Print Preview", Nothing, Sub() mPrinter.PrintPreview())
            chartMenu.DropDownItems.Add("Print...", Nothing, AddressOf PrintClick)
            mMenuStrip.Items.Add(chartMenu)
            mBuiltInMenu.Items.Add("Copy", Nothing, AddressOf CopyClick)
            mBuiltInMenu.Items.Add("Print Preview", Nothing, Sub() mPrinter.PrintPreview())
            mBuiltInMenu.Items.Add("Print...", Nothing, AddressOf PrintClick)
            Controls.Add(mToolStrip)
            Controls.Add(mMenuStrip)
            AddHandler mData.Changed, Sub() Invalidate()
            mData.Series = 1
            mData.Points = 0
        End Sub

        Public Property Gallery As Gallery
            Get
                Return mGallery
            End Get
            Set(value As Gallery)
                mGallery = value
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property Data As ChartData
            Get
                Return mData
            End Get
        End Property

        Public ReadOnly Property Series As SeriesAttributesCollection
            Get
                Return mSeries
            End Get
        End Property

        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property Titles As New TitleCollection
        Public ReadOnly Property LegendBox As New LegendBox
        Public ReadOnly Property AllSeries As New AllSeriesAttributes
        Public ReadOnly Property View3D As New View3D
        Public ReadOnly Property Border As New Border
        Public ReadOnly Property DataGrid As New DataGrid
        Public ReadOnly Property ToolBar As ToolBar
        Public ReadOnly Property MenuBar As ToolBar

        Public ReadOnly Property Printer As Printer
            Get
                Return mPrinter
            End Get
        End Property

        ''' <summary>True: a right click shows the chart's own menu when no other menu is set.</summary>
        Public Property ContextMenus As Boolean = True

        ''' <summary>Draws again from the current values and settings.</summary>
        Public Sub RecalculateScale()
            Invalidate()
        End Sub

        Private Sub CopyClick(sender As Object, e As EventArgs)
            Using bmp As New Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
                Using g As Graphics = Graphics.FromImage(bmp)
                    DrawChart(g, New Rectangle(Point.Empty, bmp.Size))
                End Using
                Clipboard.SetImage(bmp)
            End Using
        End Sub

        Private Sub PrintClick(sender As Object, e As EventArgs)
            If mPrinter.PrintDialog() = DialogResult.OK Then mPrinter.Print()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Right AndAlso ContextMenus AndAlso ContextMenu Is Nothing AndAlso ContextMenuStrip Is Nothing Then
                mBuiltInMenu.Show(Me, e.Location)
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim top As Integer = If(mToolStrip.Visible, mToolStrip.Height, 0) + If(mMenuStrip.Visible, mMenuStrip.Height, 0)
            DrawChart(e.Graphics, New Rectangle(0, top, ClientSize.Width, ClientSize.Height - top))
        End Sub

#Region "Drawing"

        Private Function IsXY() As Boolean
            If mGallery <> Gallery.Lines AndAlso mGallery <> Gallery.Scatter AndAlso mGallery <> Gallery.Curve Then Return False
            For s As Integer = 0 To mData.Series - 1
                If mData.HasX(s) Then Return True
            Next
            Return False
        End Function

        Private Function XOf(s As Integer, p As Integer, xy As Boolean) As Double
            If xy AndAlso Not Double.IsNaN(mData.X(s, p)) Then Return mData.X(s, p)
            Return p
        End Function

        ''' <summary>The axis range: the set Min and Max, or one taken from the values.</summary>
        Private Shared Sub AxisRange(axis As Axis, values As IEnumerable(Of Double), includeZero As Boolean, ByRef lo As Double, ByRef hi As Double, ByRef stepBy As Double)
            Dim haveValues As Boolean = False
            lo = Double.MaxValue : hi = Double.MinValue
            For Each v As Double In values
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                lo = Math.Min(lo, v) : hi = Math.Max(hi, v) : haveValues = True
            Next
            If Not haveValues Then lo = 0 : hi = 1
            If includeZero OrElse axis.ForceZero Then lo = Math.Min(lo, 0) : hi = Math.Max(hi, 0)
            If Not axis.AutoScale AndAlso axis.Max > axis.Min Then
                lo = axis.Min : hi = axis.Max
            ElseIf hi - lo < 0.000000001 Then
                lo -= 1 : hi += 1
            End If
            stepBy = axis.Step
            If stepBy <= 0 OrElse (hi - lo) / stepBy > 100 Then
                ' About five steps of 1, 2 or 5 times a power of ten.
                Dim raw As Double = (hi - lo) / 5
                Dim mag As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
                Dim n As Double = raw / mag
                stepBy = If(n < 1.5, 1, If(n < 3.5, 2, If(n < 7.5, 5, 10))) * mag
            End If
            If axis.AutoScale Then
                lo = Math.Floor(lo / stepBy) * stepBy
                hi = Math.Ceiling(hi / stepBy) * stepBy
            End If
        End Sub

        Private Shared Function AxisText(axis As Axis, value As Double) As String
            Dim unit As Double = If(axis.ScaleUnit > 0, axis.ScaleUnit, 1)
            Return axis.LabelsFormat.FormatValue(value / unit)
        End Function

        Private Shared Function Scale(axis As Axis, v As Double) As Double
            If axis.LogBase > 1 Then Return If(v > 0, Math.Log(v) / Math.Log(axis.LogBase), 0)
            Return v
        End Function

        ''' <summary>Draws the whole chart into the rectangle.</summary>
        Friend Sub DrawChart(g As Graphics, bounds As Rectangle)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Using back As New SolidBrush(BackColor)
                g.FillRectangle(back, bounds)
            End Using
            If Not Border.Color.IsEmpty Then
                Using p As New Pen(Border.Color)
                    g.DrawRectangle(p, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1)
                End Using
            End If
            Dim area As Rectangle = bounds
            area.Inflate(-6, -6)
            Dim lineH As Integer = CInt(Math.Ceiling(Font.GetHeight(g))) + 2

            ' Titles on top.
            Using titleFont As New Font(Font.FontFamily, Font.Size * 1.3F, FontStyle.Bold),
                  center As New StringFormat With {.Alignment = StringAlignment.Center}
                For Each t As TitleDockable In Titles
                    If String.IsNullOrEmpty(t.Text) Then Continue For
                    Dim h As Integer = CInt(Math.Ceiling(titleFont.GetHeight(g))) + 2
                    g.DrawString(t.Text, titleFont, Brushes.Black, New RectangleF(area.X, area.Y, area.Width, h), center)
                    area = New Rectangle(area.X, area.Y + h, area.Width, area.Height - h)
                Next
            End Using

            Dim seriesCount As Integer = mData.Series, pointCount As Integer = mData.Points

            ' Value table at the bottom.
            If DataGrid.Visible AndAlso seriesCount > 0 AndAlso pointCount > 0 Then
                Dim h As Integer = (seriesCount + 1) * lineH
                Dim table As New Rectangle(area.X, area.Bottom - h, area.Width, h)
                DrawTable(g, table, lineH)
                area = New Rectangle(area.X, area.Y, area.Width, area.Height - h - 4)
            End If

            ' Legend.
            Dim legendItems As New List(Of KeyValuePair(Of String, Color))
            If LegendBox.Visible Then
                If mGallery = Gallery.Pie Then
                    For p As Integer = 0 To pointCount - 1
                        legendItems.Add(New KeyValuePair(Of String, Color)(PointName(p), mSeries(p).Color))
                    Next
                Else
                    For s As Integer = 0 To seriesCount - 1
                        legendItems.Add(New KeyValuePair(Of String, Color)(mSeries(s).Text, mSeries(s).Color))
                    Next
                End If
            End If
            If legendItems.Count > 0 Then
                Dim widest As Integer = 0
                For Each it In legendItems
                    widest = Math.Max(widest, CInt(g.MeasureString(it.Key, Font).Width))
                Next
                Dim itemW As Integer = widest + lineH + 8
                Dim legend As Rectangle
                Select Case LegendBox.Dock
                    Case DockArea.Left
                        legend = New Rectangle(area.X, area.Y, itemW, area.Height)
                        area = New Rectangle(area.X + itemW + 4, area.Y, area.Width - itemW - 4, area.Height)
                    Case DockArea.Top
                        legend = New Rectangle(area.X, area.Y, area.Width, lineH)
                        area = New Rectangle(area.X, area.Y + lineH + 4, area.Width, area.Height - lineH - 4)
                    Case DockArea.Bottom
                        legend = New Rectangle(area.X, area.Bottom - lineH, area.Width, lineH)
                        area = New Rectangle(area.X, area.Y, area.Width, area.Height - lineH - 4)
                    Case Else
                        legend = New Rectangle(area.Right - itemW, area.Y, itemW, area.Height)
                        area = New Rectangle(area.X, area.Y, area.Width - itemW - 4, area.Height)
                End Select
                Dim horizontal As Boolean = (LegendBox.Dock = DockArea.Top OrElse LegendBox.Dock = DockArea.Bottom)
                Dim x As Integer = legend.X, y As Integer = legend.Y
                For Each it In legendItems
                    Using b As New SolidBrush(it.Value)
                        g.FillRectangle(b, x, y + 2, lineH - 4, lineH - 4)
                    End Using
                    g.DrawString(it.Key, Font, Brushes.Black, x + lineH, y)
                    If horizontal Then x += itemW Else y += lineH
                Next
            End If

            If area.Width < 20 OrElse area.Height < 20 OrElse seriesCount = 0 OrElse pointCount = 0 Then Return
            If mGallery = Gallery.Pie Then
                DrawPie(g, area)
            Else
                DrawXY(g, area, lineH)
            End If
        End Sub

        Private Function PointName(p As Integer) As String
            Dim label As String = AxisX.Labels(p)
            Return If(String.IsNullOrEmpty(label), (p + 1).ToString(), label)
        End Function

        Private Sub DrawTable(g As Graphics, table As Rectangle, lineH As Integer)
            Dim nameW As Integer = table.Width \ (mData.Points + 1)
            Dim cellW As Integer = nameW
            Using p As New Pen(Color.LightGray)
                For r As Integer = 0 To mData.Series
                    Dim y As Integer = table.Y + r * lineH
                    g.DrawLine(p, table.X, y, table.Right, y)
                    For c As Integer = 0 To mData.Points
                        Dim cell As New RectangleF(table.X + c * cellW, y, cellW, lineH)
                        Dim text As String
                        If r = 0 Then
                            text = If(c = 0, "", PointName(c - 1))
                        ElseIf c = 0 Then
                            text = mSeries(r - 1).Text
                        Else
                            text = AxisY.DataFormat.FormatValue(mData.Y(r - 1, c - 1))
                        End If
                        g.DrawString(text, Font, Brushes.Black, cell)
                    Next
                Next
            End Using
        End Sub

        Private Sub DrawPie(g As Graphics, area As Rectangle)
            Dim total As Double = 0
            For p As Integer = 0 To mData.Points - 1
                total += Math.Abs(mData.Y(0, p))
            Next
            If total <= 0 Then Return
            Dim side As Integer = Math.Min(area.Width, area.Height)
            Dim pie As New Rectangle(area.X + (area.Width - side) \ 2, area.Y + (area.Height - side) \ 2, side, side)
            Dim start As Single = -90
            For p As Integer = 0 To mData.Points - 1
                Dim sweep As Single = CSng(Math.Abs(mData.Y(0, p)) / total * 360)
                Using b As New SolidBrush(mSeries(p).Color)
                    g.FillPie(b, pie, start, sweep)
                End Using
                g.DrawPie(Pens.White, pie, start, sweep)
                If AllSeries.PointLabels.Visible Then
                    Dim mid As Double = (start + sweep / 2) * Math.PI / 180
                    Dim pt As New PointF(CSng(pie.X + side / 2 + Math.Cos(mid) * side / 3), CSng(pie.Y + side / 2 + Math.Sin(mid) * side / 3))
                    g.DrawString(AxisY.DataFormat.FormatValue(mData.Y(0, p)), Font, Brushes.Black, pt)
                End If
                start += sweep
            Next
        End Sub

        Private Sub DrawXY(g As Graphics, area As Rectangle, lineH As Integer)
            Dim xy As Boolean = IsXY()
            Dim seriesCount As Integer = mData.Series, pointCount As Integer = mData.Points
            Dim yValues As New List(Of Double), xValues As New List(Of Double)
            For s As Integer = 0 To seriesCount - 1
                For p As Integer = 0 To pointCount - 1
                    yValues.Add(Scale(AxisY, mData.Y(s, p)))
                    If xy Then xValues.Add(Scale(AxisX, XOf(s, p, True)))
                Next
            Next
            Dim yLo, yHi, yStep As Double
            AxisRange(AxisY, yValues, mGallery = Gallery.Bar OrElse mGallery = Gallery.Area, yLo, yHi, yStep)
            Dim xLo, xHi, xStep As Double
            If xy Then AxisRange(AxisX, xValues, False, xLo, xHi, xStep)

            ' Room for the axis labels and titles.
            Dim yLabelW As Integer = 0
            If AxisY.Visible Then
                Dim v As Double = yLo
                While v <= yHi + yStep / 2
                    yLabelW = Math.Max(yLabelW, CInt(g.MeasureString(AxisText(AxisY, v), Font).Width))
                    v += yStep
                End While
            End If
            Dim left As Integer = area.X + yLabelW + 4 + If(String.IsNullOrEmpty(AxisY.Title.Text), 0, lineH)
            Dim bottom As Integer = area.Bottom - If(AxisX.Visible, lineH + If(AxisX.LabelAngle <> 0, lineH * 2, 0), 0) - If(String.IsNullOrEmpty(AxisX.Title.Text), 0, lineH)
            Dim plot As New Rectangle(left, area.Y + lineH \ 2, Math.Max(1, area.Right - left - 4), Math.Max(1, bottom - area.Y - lineH \ 2))

            Dim toY As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - (v - yLo) / (yHi - yLo) * plot.Height)
            Dim slotW As Double = plot.Width / pointCount
            Dim toX As Func(Of Double, Single) = Function(v) If(xy, CSng(plot.X + (v - xLo) / (xHi - xLo) * plot.Width), CSng(plot.X + (v + 0.5) * slotW))

            Using grid As New Pen(Color.Gainsboro), axisPen As New Pen(Color.DimGray), textBrush As New SolidBrush(AxisY.TextColor),
                  xTextBrush As New SolidBrush(AxisX.TextColor), right As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center},
                  center As New StringFormat With {.Alignment = StringAlignment.Center}
                ' Y grid and labels.
                Dim v As Double = yLo
                While v <= yHi + yStep / 2
                    Dim y As Single = toY(v)
                    g.DrawLine(grid, plot.X, y, plot.Right, y)
                    If AxisY.Visible Then g.DrawString(AxisText(AxisY, If(AxisY.LogBase > 1, Math.Pow(AxisY.LogBase, v), v)), Font, textBrush, New RectangleF(area.X, y - lineH / 2.0F, left - area.X - 4, lineH), right)
                    v += yStep
                End While
                ' X labels.
                If AxisX.Visible Then
                    If xy Then
                        v = xLo
                        While v <= xHi + xStep / 2
                            DrawXLabel(g, AxisText(AxisX, If(AxisX.LogBase > 1, Math.Pow(AxisX.LogBase, v), v)), toX(v), plot.Bottom + 2, xTextBrush, center)
                            v += xStep
                        End While
                    Else
                        For p As Integer = 0 To pointCount - 1
                            DrawXLabel(g, PointName(p), toX(p), plot.Bottom + 2, xTextBrush, center)
                        Next
                    End If
                End If
                g.DrawLine(axisPen, plot.X, plot.Y, plot.X, plot.Bottom)
                g.DrawLine(axisPen, plot.X, plot.Bottom, plot.Right, plot.Bottom)
                ' Axis titles.
                If Not String.IsNullOrEmpty(AxisX.Title.Text) Then g.DrawString(AxisX.Title.Text, Font, xTextBrush, New RectangleF(plot.X, area.Bottom - lineH, plot.Width, lineH), center)
                If Not String.IsNullOrEmpty(AxisY.Title.Text) Then
                    Dim state As GraphicsState = g.Save()
                    g.TranslateTransform(area.X, plot.Y + plot.Height / 2.0F)
                    g.RotateTransform(-90)
                    g.DrawString(AxisY.Title.Text, Font, textBrush, New RectangleF(-plot.Height / 2.0F, 0, plot.Height, lineH), center)
                    g.Restore(state)
                End If
            End Using

            ' The series.
            Dim depth As Integer = If(View3D.Enabled, 4, 0)
            Dim baseY As Single = toY(Math.Max(yLo, Math.Min(yHi, 0)))
            For s As Integer = 0 To seriesCount - 1
                Dim c As Color = mSeries(s).Color
                Dim pts(pointCount - 1) As PointF
                For p As Integer = 0 To pointCount - 1
                    pts(p) = New PointF(toX(Scale(AxisX, XOf(s, p, xy))), toY(Scale(AxisY, mData.Y(s, p))))
                Next
                Using pen As New Pen(c, 2), brush As New SolidBrush(c), shadow As New SolidBrush(ControlPaint.Dark(c))
                    Select Case mGallery
                        Case Gallery.Bar
                            Dim barW As Single = CSng(slotW * 0.8 / seriesCount)
                            For p As Integer = 0 To pointCount - 1
                                Dim x As Single = CSng(plot.X + p * slotW + slotW * 0.1 + s * barW)
                                Dim y1 As Single = Math.Min(pts(p).Y, baseY), h As Single = Math.Abs(pts(p).Y - baseY)
                                If depth > 0 Then g.FillRectangle(shadow, x + depth, y1 - depth, barW, h)
                                g.FillRectangle(brush, x, y1, barW, h)
                                pts(p).X = x + barW / 2
                            Next
                        Case Gallery.Area
                            Dim poly As New List(Of PointF)(pts)
                            poly.Add(New PointF(pts(pointCount - 1).X, baseY))
                            poly.Add(New PointF(pts(0).X, baseY))
                            Using fill As New SolidBrush(Color.FromArgb(150, c))
                                g.FillPolygon(fill, poly.ToArray())
                            End Using
                        Case Gallery.Scatter
                            For Each pt As PointF In pts
                                g.FillEllipse(brush, pt.X - 3, pt.Y - 3, 6, 6)
                            Next
                        Case Else
                            If pointCount > 1 Then
                                If depth > 0 Then
                                    Using sp As New Pen(ControlPaint.Dark(c), 2)
                                        g.DrawLines(sp, Array.ConvertAll(pts, Function(q) New PointF(q.X + depth, q.Y - depth)))
                                    End Using
                                End If
                                If mGallery = Gallery.Curve Then g.DrawCurve(pen, pts) Else g.DrawLines(pen, pts)
                            End If
                            For Each pt As PointF In pts
                                g.FillEllipse(brush, pt.X - 2.5F, pt.Y - 2.5F, 5, 5)
                            Next
                    End Select
                End Using
                If AllSeries.PointLabels.Visible Then
                    For p As Integer = 0 To pointCount - 1
                        Dim text As String = AxisY.DataFormat.FormatValue(mData.Y(s, p))
                        Dim size As SizeF = g.MeasureString(text, Font)
                        g.DrawString(text, Font, Brushes.Black, pts(p).X - size.Width / 2, pts(p).Y - size.Height - 2)
                    Next
                End If
            Next
        End Sub

        Private Sub DrawXLabel(g As Graphics, text As String, x As Single, y As Single, brush As Brush, center As StringFormat)
            If AxisX.LabelAngle = 0 Then
                g.DrawString(text, Font, brush, x, y, center)
            Else
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(x, y)
                g.RotateTransform(-AxisX.LabelAngle)
                g.DrawString(text, Font, brush, If(AxisX.LabelAngle > 0, -g.MeasureString(text, Font).Width, 0), 0)
                g.Restore(state)
            End If
        End Sub

#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mBuiltInMenu.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
