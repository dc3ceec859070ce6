' Part of the report formatter stand-in (stands in for the AMSREPORTFORMATTER COM component): how a page
' is laid out on the area the caller gives (a grid of print columns and lines inside the margins) and
' drawn: paper, the shaded heading band and SHADE blocks, the selection, find highlights, the text, and
' the DRAWBOX / DRAWLINE rules. The same painter draws on a screen or printer Graphics and on a PDF page.

Namespace AMSREPORTFORMATTER

    Friend Class Margins4
        Public Left, Top, Right, Bottom As Integer
    End Class

    Friend Class ReportColors
        ' The colours a caller sets; these are also the viewer's defaults.
        Public LeftHeader As Color = Color.FromArgb(200, 240, 255)
        Public RightHeader As Color = Color.FromArgb(234, 250, 255)
        Public Line As Color = Color.FromArgb(0, 98, 123)

        ''' <summary>A Win32 COLORREF is 0x00BBGGRR.</summary>
        Public Shared Function FromColorRef(ByVal colorref As Integer) As Color
            Return Color.FromArgb(colorref And &HFF, (colorref >> 8) And &HFF, (colorref >> 16) And &HFF)
        End Function
    End Class

    ''' <summary>The print grid of a page on a drawing area of Width x Height units.</summary>
    Friend Class PageLayout
        Public ReadOnly Width, Height As Double
        Public ReadOnly Left, Top As Double
        Public ReadOnly CellWidth, CellHeight As Double
        Public ReadOnly Columns, Lines As Integer

        Public Sub New(ByVal report As ArfReport, ByVal width As Double, ByVal height As Double, ByVal margins As Margins4)
            Me.New(report, width, height, margins.Left, margins.Top, margins.Right, margins.Bottom)
        End Sub

        Public Sub New(ByVal report As ArfReport, ByVal width As Double, ByVal height As Double,
                       ByVal left As Double, ByVal top As Double, ByVal right As Double, ByVal bottom As Double)
            Me.Width = width
            Me.Height = height
            Me.Left = left
            Me.Top = top
            ' The caller hands the page's orientation as the shape of the area: the report's paper is
            ' turned to it, so that a landscape page is laid out for the landscape paper.
            Dim paper As SizeF = report.PaperInches
            If (width > height) <> (paper.Width > paper.Height) Then paper = New SizeF(paper.Height, paper.Width)
            Columns = report.GridColumns(paper)
            Lines = report.GridLines(paper)
            CellWidth = Math.Max(0.01, (width - left - right) / Columns)
            CellHeight = Math.Max(0.01, (height - top - bottom) / Lines)
        End Sub

        Public Function X(ByVal column As Integer) As Double
            Return Left + (column - 1) * CellWidth
        End Function

        Public Function Y(ByVal line As Integer) As Double
            Return Top + (line - 1) * CellHeight
        End Function

        ''' <summary>The cells of a run of characters, in whole units.</summary>
        Public Function CellRect(ByVal line As Integer, ByVal column As Integer, ByVal length As Integer) As Rectangle
            Dim x1 As Integer = CInt(Math.Floor(X(column)))
            Dim y1 As Integer = CInt(Math.Floor(Y(line)))
            Return Rectangle.FromLTRB(x1, y1, CInt(Math.Ceiling(X(column + length))), CInt(Math.Ceiling(Y(line + 1))))
        End Function

        ''' <summary>The cell under a point (column and line from 1, kept on the grid).</summary>
        Public Function CellAt(ByVal px As Integer, ByVal py As Integer) As Point
            Dim c As Integer = CInt(Math.Floor((px - Left) / CellWidth)) + 1
            Dim l As Integer = CInt(Math.Floor((py - Top) / CellHeight)) + 1
            Return New Point(Math.Max(1, Math.Min(Columns, c)), Math.Max(1, Math.Min(Lines, l)))
        End Function
    End Class

    ''' <summary>What the painter draws on.</summary>
    Friend Interface IReportCanvas
        Sub FillRectangle(ByVal color As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
        Sub FillGradient(ByVal left As Color, ByVal right As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
        Sub DrawRectangle(ByVal color As Color, ByVal pen As Double, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
        Sub DrawLine(ByVal color As Color, ByVal pen As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        ''' <summary>Draws characters at a cell, each character as wide as a cell.</summary>
        Sub DrawText(ByVal text As String, ByVal x As Double, ByVal y As Double, ByVal cellWidth As Double, ByVal cellHeight As Double)
    End Interface

    Friend Class PagePainter
        Private ReadOnly mReport As ArfReport
        Private ReadOnly mLayout As PageLayout
        Private ReadOnly mColors As ReportColors

        Private Shared ReadOnly HighlightColor As Color = Color.FromArgb(255, 255, 128)
        Private Shared ReadOnly CurrentHitColor As Color = Color.FromArgb(255, 170, 60)
        Private Shared ReadOnly SelectionColor As Color = Color.FromArgb(170, 205, 240)

        Public Sub New(ByVal report As ArfReport, ByVal layout As PageLayout, ByVal colors As ReportColors)
            mReport = report
            mLayout = layout
            mColors = colors
        End Sub

        Private ReadOnly Property PenWidth() As Double
            Get
                Return Math.Max(1.0, mLayout.CellHeight / 14)
            End Get
        End Property

        Public Sub PaintPaper(ByVal canvas As IReportCanvas)
            canvas.FillRectangle(Color.White, 0, 0, mLayout.Width, mLayout.Height)
        End Sub

        ''' <summary>The heading band (the lines up to `ENDHEAD) and the SHADE blocks.</summary>
        Public Sub PaintBackground(ByVal canvas As IReportCanvas, ByVal pageNumber As Integer)
            Dim page As ArfPage = mReport.Pages(pageNumber - 1)
            If page.HeadingEnd > 0 Then
                canvas.FillGradient(mColors.LeftHeader, mColors.RightHeader, mLayout.X(1), mLayout.Y(1),
                                    mReport.Columns * mLayout.CellWidth, page.HeadingEnd * mLayout.CellHeight)
            End If
            For Each c As ArfCommand In page.Commands
                If c.Keyword = "SHADE" Then
                    With BlockOf(c)
                        canvas.FillRectangle(mColors.LeftHeader, .X, .Y, .Width, .Height)
                    End With
                End If
            Next
        End Sub

        Public Sub PaintSelection(ByVal canvas As IReportCanvas, ByVal pageNumber As Integer, ByVal selection As Selection)
            For Each run As CellRun In selection.Runs(mReport, mLayout, pageNumber)
                canvas.FillRectangle(SelectionColor, mLayout.X(run.Column), mLayout.Y(run.Line), run.Length * mLayout.CellWidth, mLayout.CellHeight)
            Next
        End Sub

        ''' <summary>Every occurrence of a word on the page, or the one current hit.</summary>
        Public Sub PaintHighlights(ByVal canvas As IReportCanvas, ByVal pageNumber As Integer, ByVal word As String, ByVal current As TextHit)
            Dim hits As IEnumerable(Of TextHit)
            Dim color As Color
            If current IsNot Nothing Then
                hits = {current}
                color = CurrentHitColor
            Else
                hits = mReport.Find(word).Where(Function(h) h.Page = pageNumber)
                color = HighlightColor
            End If
            For Each h As TextHit In hits
                canvas.FillRectangle(color, mLayout.X(h.Column), mLayout.Y(h.Line), h.Length * mLayout.CellWidth, mLayout.CellHeight)
            Next
        End Sub

        Public Sub PaintText(ByVal canvas As IReportCanvas, ByVal pageNumber As Integer)
            Dim page As ArfPage = mReport.Pages(pageNumber - 1)
            For l As Integer = 1 To page.Lines.Count
                Dim text As String = page.Lines(l - 1)
                ' Each word goes to its own print column.
                Dim c As Integer = 0
                Do While c < text.Length
                    If text(c) = " "c Then
                        c += 1
                        Continue Do
                    End If
                    Dim e As Integer = text.IndexOf(" "c, c)
                    If e < 0 Then e = text.Length
                    canvas.DrawText(text.Substring(c, e - c), mLayout.X(c + 1), mLayout.Y(l), mLayout.CellWidth, mLayout.CellHeight)
                    c = e
                Loop
            Next
        End Sub

        Public Sub PaintRules(ByVal canvas As IReportCanvas, ByVal pageNumber As Integer)
            For Each c As ArfCommand In mReport.Pages(pageNumber - 1).Commands
                Select Case c.Keyword
                    Case "DRAWBOX"
                        With BlockOf(c)
                            canvas.DrawRectangle(mColors.Line, PenWidth, .X, .Y, .Width, .Height)
                        End With
                    Case "DRAWLINE"
                        ' Along the bottom of the lines, from the left of the first column to the right of the last.
                        canvas.DrawLine(mColors.Line, PenWidth, mLayout.X(c.Column1), mLayout.Y(c.Line1 + 1),
                                        mLayout.X(c.Column2 + 1), mLayout.Y(c.Line2 + 1))
                End Select
            Next
        End Sub

        Private Function BlockOf(ByVal c As ArfCommand) As RectangleF
            Dim c1 As Integer = Math.Min(c.Column1, c.Column2), c2 As Integer = Math.Max(c.Column1, c.Column2)
            Dim l1 As Integer = Math.Min(c.Line1, c.Line2), l2 As Integer = Math.Max(c.Line1, c.Line2)
            Return New RectangleF(CSng(mLayout.X(c1)), CSng(mLayout.Y(l1)),
                                  CSng((c2 - c1 + 1) * mLayout.CellWidth), CSng((l2 - l1 + 1) * mLayout.CellHeight))
        End Function
    End Class

    ''' <summary>Drawing on a System.Drawing Graphics whose unit is the device pixel.</summary>
    Friend Class GdiCanvas
        Implements IReportCanvas

        Private ReadOnly mGraphics As Graphics
        Private ReadOnly mTextScale As Single
        Private mFont As Font
        Private mCharWidth, mLineHeight As Single

        ''' <summary>
        ''' textScale: how much larger than measured the device draws text and pen widths. A Mono
        ''' (libgdiplus) printer page draws each font unit and pen width unit as a point while it
        ''' measures in device pixels, so there it is the device resolution over 72.
        ''' </summary>
        Public Sub New(ByVal g As Graphics, Optional ByVal textScale As Single = 1)
            mGraphics = g
            mTextScale = textScale
        End Sub

        Public Sub FillRectangle(ByVal color As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.FillRectangle
            Using b As New SolidBrush(color)
                mGraphics.FillRectangle(b, CSng(x), CSng(y), CSng(w), CSng(h))
            End Using
        End Sub

        Public Sub FillGradient(ByVal left As Color, ByVal right As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.FillGradient
            If w < 1 OrElse h < 1 Then Return
            Dim r As New RectangleF(CSng(x), CSng(y), CSng(w), CSng(h))
            Using b As New Drawing2D.LinearGradientBrush(r, left, right, Drawing2D.LinearGradientMode.Horizontal)
                mGraphics.FillRectangle(b, r)
            End Using
        End Sub

        Public Sub DrawRectangle(ByVal color As Color, ByVal pen As Double, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.DrawRectangle
            Using p As New Pen(color, CSng(pen) / mTextScale)
                mGraphics.DrawRectangle(p, CSng(x), CSng(y), CSng(w), CSng(h))
            End Using
        End Sub

        Public Sub DrawLine(ByVal color As Color, ByVal pen As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) Implements IReportCanvas.DrawLine
            Using p As New Pen(color, CSng(pen) / mTextScale)
                mGraphics.DrawLine(p, CSng(x1), CSng(y1), CSng(x2), CSng(y2))
            End Using
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal x As Double, ByVal y As Double, ByVal cellWidth As Double, ByVal cellHeight As Double) Implements IReportCanvas.DrawText
            If mFont Is Nothing Then
                ' The font is measured on this Graphics and scaled to the cells, whatever size the
                ' device makes of it.
                mFont = New Font(FontFamily.GenericMonospace, 100, FontStyle.Regular, GraphicsUnit.Pixel)
                mCharWidth = mGraphics.MeasureString("0123456789", mFont, PointF.Empty, StringFormat.GenericTypographic).Width / 10 * mTextScale
                mLineHeight = mFont.GetHeight(mGraphics) * mTextScale
                mGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            End If
            Dim state As Drawing2D.GraphicsState = mGraphics.Save()
            mGraphics.TranslateTransform(CSng(x), CSng(y + cellHeight * 0.1))
            mGraphics.ScaleTransform(CSng(cellWidth / mCharWidth), CSng(cellHeight * 0.85 / mLineHeight))
            mGraphics.DrawString(text, mFont, Brushes.Black, 0, 0, StringFormat.GenericTypographic)
            mGraphics.Restore(state)
        End Sub
    End Class

End Namespace
