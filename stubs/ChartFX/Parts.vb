' Stand-in for Chart FX for WinForms (outside code): the settings objects a chart is made of
' (data, series, axes, titles, legend, printer and the bars), holding what the callers set for
' the Chart control in Chart.vb to draw.

Namespace ChartFX.WinForms

    Public Enum Gallery
        Lines = 1
        Bar = 2
        Area = 3
        Scatter = 4
        Pie = 5
        Curve = 6
    End Enum

    Public Enum AxisFormat
        [General] = 0
        Number = 1
        Currency = 2
        Scientific = 3
        Percentage = 4
        [Date] = 5
        LongDate = 6
        Time = 7
        DateTime = 8
    End Enum

    Public Enum DockArea
        Left = 0
        Top = 1
        Right = 2
        Bottom = 3
    End Enum

    Public Enum PageOrientation
        Portrait
        Landscape
    End Enum

    ''' <summary>The number format of an axis' labels or of its data values.</summary>
    Public Class ValueFormat
        Public Property Format As AxisFormat = AxisFormat.General
        Public Property Decimals As Integer = -1

        Public Function FormatValue(value As Double) As String
            Dim d As String = If(Decimals >= 0, Decimals.ToString(), "")
            Select Case Format
                Case AxisFormat.Number
                    Return value.ToString("N" & If(d = "", "0", d))
                Case AxisFormat.Currency
                    Return value.ToString("C" & d)
                Case AxisFormat.Scientific
                    Return value.ToString("E" & If(d = "", "2", d))
                Case AxisFormat.Percentage
                    Return (value / 100.0).ToString("P" & If(d = "", "0", d))
                Case AxisFormat.Date, AxisFormat.LongDate, AxisFormat.Time, AxisFormat.DateTime
                    ' Dates are carried as OLE automation dates.
                    Dim dt As Date
                    Try
                        dt = Date.FromOADate(value)
                    Catch ex As ArgumentException
                        Return value.ToString()
                    End Try
                    Select Case Format
                        Case AxisFormat.Date : Return dt.ToShortDateString()
                        Case AxisFormat.LongDate : Return dt.ToLongDateString()
                        Case AxisFormat.Time : Return dt.ToShortTimeString()
                        Case Else : Return dt.ToString("g")
                    End Select
                Case Else
                    Return If(Decimals >= 0, Math.Round(value, Decimals).ToString("F" & d), value.ToString("G6"))
            End Select
        End Function
    End Class

    Public Class Title
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Property Text As String = ""
    End Class

    ''' <summary>A title over the chart.</summary>
    Public Class TitleDockable
        Inherits Title
        Public Sub New(text As String)
            MyBase.New(text)
        End Sub
    End Class

    Public Class TitleCollection
        Inherits List(Of TitleDockable)
    End Class

    ''' <summary>Custom axis labels by point index; setting a label past the end extends the list.</summary>
    Public Class AxisLabels
        Private ReadOnly mLabels As New List(Of String)

        Public ReadOnly Property Count As Integer
            Get
                Return mLabels.Count
            End Get
        End Property

        Default Public Property Item(index As Integer) As String
            Get
                If index < 0 OrElse index >= mLabels.Count Then Return Nothing
                Return mLabels(index)
            End Get
            Set(value As String)
                While mLabels.Count <= index
                    mLabels.Add(Nothing)
                End While
                mLabels(index) = value
            End Set
        End Property
    End Class

    Public Class Axis
        Public Property AutoScale As Boolean = True
        Public Property ForceZero As Boolean
        ''' <summary>0: a linear scale; greater than 1: a logarithmic scale of that base.</summary>
        Public Property LogBase As Double
        Public Property Min As Double
        Public Property Max As Double
        ''' <summary>Values are shown divided by this unit (1 shows them as they are).</summary>
        Public Property ScaleUnit As Double = 1
        ''' <summary>The distance between two grid lines; 0 picks one.</summary>
        Public Property [Step] As Double
        Public Property Visible As Boolean = True
        Public Property TextColor As Color = Color.Black
        Public Property LabelAngle As Short
        Public ReadOnly Property Title As New Title
        Public ReadOnly Property LabelsFormat As New ValueFormat
        Public ReadOnly Property DataFormat As New ValueFormat
        Public ReadOnly Property Labels As New AxisLabels
    End Class

    Public Class SeriesAttributes
        Public Property Text As String = ""
        Public Property Color As Color
    End Class

    Public Class SeriesAttributesCollection
        Private ReadOnly mItems As New List(Of SeriesAttributes)
        Private Shared ReadOnly Palette As Color() = {Color.RoyalBlue, Color.OrangeRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple, Color.Teal, Color.Crimson, Color.SaddleBrown}

        Default Public ReadOnly Property Item(index As Integer) As SeriesAttributes
            Get
                While mItems.Count <= index
                    mItems.Add(New SeriesAttributes With {.Color = Palette(mItems.Count Mod Palette.Length), .Text = "Series " & (mItems.Count + 1)})
                End While
                Return mItems(index)
            End Get
        End Property
    End Class

    ''' <summary>The values: Series × Points, each point with a Y and an optional X.</summary>
    Public Class ChartData
        Private mSeries As Integer
        Private mPoints As Integer
        Private mX(,) As Double = New Double(-1, -1) {}
        Private mY(,) As Double = New Double(-1, -1) {}
        Friend Event Changed As EventHandler

        Private Sub Resize(series As Integer, points As Integer)
            Dim nx(series - 1, points - 1) As Double, ny(series - 1, points - 1) As Double
            For s As Integer = 0 To series - 1
                For p As Integer = 0 To points - 1
                    If s < mSeries AndAlso p < mPoints Then
                        nx(s, p) = mX(s, p) : ny(s, p) = mY(s, p)
                    Else
                        nx(s, p) = Double.NaN : ny(s, p) = 0
                    End If
                Next
            Next
            mX = nx : mY = ny
            mSeries = series : mPoints = points
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property Series As Integer
            Get
                Return mSeries
            End Get
            Set(value As Integer)
                Resize(Math.Max(0, value), mPoints)
            End Set
        End Property

        Public Property Points As Integer
            Get
                Return mPoints
            End Get
            Set(value As Integer)
                Resize(mSeries, Math.Max(0, value))
            End Set
        End Property

        Public Property X(series As Integer, point As Integer) As Double
            Get
                Return mX(series, point)
            End Get
            Set(value As Double)
                mX(series, point) = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Y(series As Integer, point As Integer) As Double
            Get
                Return mY(series, point)
            End Get
            Set(value As Double)
                mY(series, point) = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Removes all values.</summary>
        Public Sub Clear()
            mX = New Double(-1, -1) {}
            mY = New Double(-1, -1) {}
            mSeries = 0 : mPoints = 0
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>True when some X value of the series was set.</summary>
        Friend Function HasX(series As Integer) As Boolean
            For p As Integer = 0 To mPoints - 1
                If Not Double.IsNaN(mX(series, p)) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class LegendBox
        Public Property Visible As Boolean = True
        Public Property Dock As DockArea = DockArea.Right
    End Class

    Public Class PointLabels
        Public Property Visible As Boolean
    End Class

    Public Class AllSeriesAttributes
        Public ReadOnly Property PointLabels As New PointLabels
    End Class

    Public Class View3D
        Public Property Enabled As Boolean
    End Class

    Public Class Border
        Public Property Color As Color = Color.Gray
    End Class

    ''' <summary>A value table under the plot.</summary>
    Public Class DataGrid
        Public Property Visible As Boolean
    End Class

    ''' <summary>A strip of commands (copy, print preview, print) shown at the top of the chart.</summary>
    Public Class ToolBar
        Friend ReadOnly Strip As ToolStrip
        Friend Sub New(strip As ToolStrip)
            Me.Strip = strip
        End Sub
        Public Property Visible As Boolean
            Get
                Return Strip.Visible
            End Get
            Set(value As Boolean)
                Strip.Visible = value
            End Set
        End Property
    End Class

    Public Class Printer
        Private ReadOnly mChart As Chart
        Private ReadOnly mDocument As New PrintDocument

        Friend Sub New(chart As Chart)
            mChart = chart
            AddHandler mDocument.PrintPage, AddressOf PrintPage
        End Sub

        Public Property Orientation As PageOrientation = PageOrientation.Portrait

        Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
            Dim area As Rectangle = e.MarginBounds
            Dim size As Size = mChart.ClientSize
            If size.Width <= 0 OrElse size.Height <= 0 Then size = New Size(600, 400)
            ' The chart is drawn at its own proportions, as large as the page allows.
            Dim scale As Single = Math.Min(area.Width / CSng(size.Width), area.Height / CSng(size.Height))
            Dim state As GraphicsState = e.Graphics.Save()
            e.Graphics.TranslateTransform(area.X, area.Y)
            e.Graphics.ScaleTransform(scale, scale)
            mChart.DrawChart(e.Graphics, New Rectangle(Point.Empty, size))
            e.Graphics.Restore(state)
            e.HasMorePages = False
        End Sub

        Private Sub Prepare()
            mDocument.DefaultPageSettings.Landscape = (Orientation = PageOrientation.Landscape)
            mDocument.DocumentName = If(mChart.Titles.Count > 0, mChart.Titles(0).Text, "Chart")
        End Sub

        Public Sub Print()
            Prepare()
            mDocument.Print()
        End Sub

        Public Function PrintDialog() As DialogResult
            Prepare()
            Using dlg As New PrintDialog With {.Document = mDocument, .UseEXDialog = True}
                Return dlg.ShowDialog(mChart.FindForm())
            End Using
        End Function

        Public Sub PrintPreview()
            Prepare()
            Using dlg As New PrintPreviewDialog With {.Document = mDocument}
                dlg.ShowDialog(mChart.FindForm())
            End Using
        End Sub
    End Class

End Namespace
