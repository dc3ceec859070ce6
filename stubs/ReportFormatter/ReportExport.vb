' Part of the report formatter stand-in (stands in for the AMSREPORTFORMATTER COM component): export of
' a page range as plain text (lines, pages ended by a form feed), as CSV split at the column template's
' separators (the column heading line, then every body line), and as PDF (PDFsharp), each page drawn as
' on paper.
Imports System.IO
Imports System.Text
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace AMSREPORTFORMATTER

    Friend NotInheritable Class ReportExport

        Private Shared Function Writer(ByVal path As String) As StreamWriter
            Try
                Return New StreamWriter(path, False, New UTF8Encoding(False))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                Throw New FormatterException(FormatterException.ExportFailed, ex.Message)
            End Try
        End Function

        Public Shared Sub WriteText(ByVal report As ArfReport, ByVal path As String, ByVal first As Integer, ByVal last As Integer)
            Using w As StreamWriter = Writer(path)
                w.NewLine = vbCrLf
                For p As Integer = first To last
                    For Each line As String In report.Pages(p - 1).Lines
                        w.WriteLine(line)
                    Next
                    If p < last Then w.Write(vbFormFeed)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' One CSV row per line: the column heading (the last heading line of the first page) and every
        ''' non-blank line after the heading block. Each field is the text between two separators.
        ''' </summary>
        Public Shared Sub WriteCsv(ByVal report As ArfReport, ByVal path As String, ByVal first As Integer, ByVal last As Integer)
            If report.ColumnSeparatorCount = 0 Then Throw New FormatterException(FormatterException.NoColumns)
            Using w As StreamWriter = Writer(path)
                w.NewLine = vbCrLf
                Dim headingWritten As Boolean = False
                For p As Integer = first To last
                    Dim page As ArfPage = report.Pages(p - 1)
                    If page.Separators.Count = 0 Then Continue For
                    If Not headingWritten Then
                        For l As Integer = page.HeadingEnd To 1 Step -1
                            If page.LineText(l).Trim().Length > 0 Then
                                w.WriteLine(CsvRow(page.LineText(l), page.Separators))
                                Exit For
                            End If
                        Next
                        headingWritten = True
                    End If
                    For l As Integer = page.HeadingEnd + 1 To page.Lines.Count
                        If page.LineText(l).Trim().Length > 0 Then w.WriteLine(CsvRow(page.LineText(l), page.Separators))
                    Next
                Next
            End Using
        End Sub

        Private Shared Function CsvRow(ByVal line As String, ByVal separators As List(Of Integer)) As String
            Dim fields As New List(Of String)
            Dim start As Integer = 1
            For Each s As Integer In separators.Concat({Integer.MaxValue})
                Dim field As String = ""
                If start <= line.Length Then field = line.Substring(start - 1, Math.Min(s, line.Length + 1) - start).Trim()
                If field.IndexOfAny({","c, """"c}) >= 0 Then field = """" & field.Replace("""", """""") & """"
                fields.Add(field)
                If s = Integer.MaxValue Then Exit For
                start = s + 1
            Next
            Return String.Join(",", fields)
        End Function

        Public Shared Sub WritePdf(ByVal report As ArfReport, ByVal path As String, ByVal first As Integer, ByVal last As Integer, ByVal colors As ReportColors)
            MonospaceFontResolver.Install()
            Using document As New PdfDocument()
                document.Info.Title = System.IO.Path.GetFileNameWithoutExtension(path)
                Dim paper As SizeF = report.PaperInches
                Dim margin As Double = ArfReport.MarginInches * 72
                For p As Integer = first To last
                    Dim page As PdfPage = document.AddPage()
                    page.Width = XUnit.FromPoint(paper.Width * 72)
                    page.Height = XUnit.FromPoint(paper.Height * 72)
                    Using g As XGraphics = XGraphics.FromPdfPage(page)
                        Dim layout As New PageLayout(report, paper.Width * 72, paper.Height * 72, margin, margin, margin, margin)
                        Dim painter As New PagePainter(report, layout, colors)
                        Dim canvas As New PdfCanvas(g)
                        painter.PaintBackground(canvas, p)
                        painter.PaintText(canvas, p)
                        painter.PaintRules(canvas, p)
                    End Using
                Next
                Try
                    document.Save(path)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Throw New FormatterException(FormatterException.ExportFailed, ex.Message)
                End Try
            End Using
        End Sub
    End Class

    ''' <summary>Drawing on a PDF page, in points.</summary>
    Friend Class PdfCanvas
        Implements IReportCanvas

        Private ReadOnly mGraphics As XGraphics
        Private mFont As XFont
        Private mCharWidth, mLineHeight As Double

        Public Sub New(ByVal g As XGraphics)
            mGraphics = g
        End Sub

        Private Shared Function XColorOf(ByVal c As Color) As XColor
            Return XColor.FromArgb(c.A, c.R, c.G, c.B)
        End Function

        Public Sub FillRectangle(ByVal color As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.FillRectangle
            mGraphics.DrawRectangle(New XSolidBrush(XColorOf(color)), x, y, w, h)
        End Sub

        Public Sub FillGradient(ByVal left As Color, ByVal right As Color, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.FillGradient
            If w <= 0 OrElse h <= 0 Then Return
            Dim b As New XLinearGradientBrush(New XPoint(x, y), New XPoint(x + w, y), XColorOf(left), XColorOf(right))
            mGraphics.DrawRectangle(b, x, y, w, h)
        End Sub

        Public Sub DrawRectangle(ByVal color As Color, ByVal pen As Double, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) Implements IReportCanvas.DrawRectangle
            mGraphics.DrawRectangle(New XPen(XColorOf(color), pen), x, y, w, h)
        End Sub

        Public Sub DrawLine(ByVal color As Color, ByVal pen As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) Implements IReportCanvas.DrawLine
            mGraphics.DrawLine(New XPen(XColorOf(color), pen), x1, y1, x2, y2)
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal x As Double, ByVal y As Double, ByVal cellWidth As Double, ByVal cellHeight As Double) Implements IReportCanvas.DrawText
            If mFont Is Nothing Then
                mFont = New XFont(MonospaceFontResolver.FamilyName, 100)
                mCharWidth = mGraphics.MeasureString("0123456789", mFont).Width / 10
                mLineHeight = mFont.GetHeight()
            End If
            Dim state As XGraphicsState = mGraphics.Save()
            mGraphics.TranslateTransform(x, y + cellHeight * 0.1)
            mGraphics.ScaleTransform(cellWidth / mCharWidth, cellHeight * 0.85 / mLineHeight)
            mGraphics.DrawString(text, mFont, XBrushes.Black, 0, 0, XStringFormats.TopLeft)
            mGraphics.Restore(state)
        End Sub
    End Class

    ''' <summary>
    ''' PDFsharp finds no system fonts here: every family resolves to the machine's monospace font, as
    ''' fontconfig names it (fc-match), or a usual file of one.
    ''' </summary>
    Friend Class MonospaceFontResolver
        Implements IFontResolver

        Public Const FamilyName As String = "Report Monospace"
        Private Shared mBytes As Byte()

        Public Shared Sub Install()
            SyncLock GetType(MonospaceFontResolver)
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New MonospaceFontResolver()
            End SyncLock
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("ReportMonospace")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            If mBytes Is Nothing Then mBytes = File.ReadAllBytes(FontFile())
            Return mBytes
        End Function

        Private Shared Function FontFile() As String
            Try
                Dim psi As New ProcessStartInfo("fc-match", "-f %{file} monospace:fontformat=TrueType") With {
                    .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
                Using p As Process = Process.Start(psi)
                    Dim file As String = p.StandardOutput.ReadToEnd().Trim()
                    p.WaitForExit()
                    If file.Length > 0 AndAlso System.IO.File.Exists(file) Then Return file
                End Using
            Catch ex As ComponentModel.Win32Exception
                ' No fontconfig: look for a usual monospace font.
            End Try
            For Each candidate As String In {"/usr/share/fonts/truetype/dejavu/DejaVuSansMono.ttf",
                                            "/usr/share/fonts/truetype/liberation/LiberationMono-Regular.ttf",
                                            "/usr/share/fonts/truetype/noto/NotoSansMono-Regular.ttf",
                                            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "cour.ttf")}
                If File.Exists(candidate) Then Return candidate
            Next
            Throw New FormatterException(FormatterException.ExportFailed, "No monospace font was found.")
        End Function
    End Class

End Namespace
