' Part of the report formatter stand-in (stands in for the AMSREPORTFORMATTER COM component): the text
' or column selection the viewer sets by page and pixel, and the text it covers. A text selection runs
' in reading order from its first to its last point; a column selection takes the same print columns
' on every line from its first to its last point.
Imports System.Text

Namespace AMSREPORTFORMATTER

    Friend Class CellRun
        Public Line, Column, Length As Integer
    End Class

    Friend Class Selection
        Public Const None As Integer = 0
        Public Const Text As Integer = 1
        Public Const Column As Integer = 2

        Public Kind As Integer
        Public FirstPage, FirstX, FirstY As Integer
        Public LastPage, LastX, LastY As Integer

        ''' <summary>The selected cells of one page, line by line.</summary>
        Public Function Runs(ByVal report As ArfReport, ByVal layout As PageLayout, ByVal page As Integer) As List(Of CellRun)
            Dim result As New List(Of CellRun)
            If Kind = None OrElse layout Is Nothing OrElse FirstPage < 1 OrElse LastPage < 1 Then Return result

            Dim a As Point = layout.CellAt(FirstX, FirstY), b As Point = layout.CellAt(LastX, LastY)
            Dim p1 As Integer = FirstPage, p2 As Integer = LastPage
            ' Put the two ends in reading order.
            If p2 < p1 OrElse (p2 = p1 AndAlso (b.Y < a.Y OrElse (b.Y = a.Y AndAlso b.X < a.X))) Then
                Dim tp As Integer = p1 : p1 = p2 : p2 = tp
                Dim tc As Point = a : a = b : b = tc
            End If
            If page < p1 OrElse page > p2 OrElse page > report.Pages.Count Then Return result

            Dim firstLine As Integer = If(page = p1, a.Y, 1)
            Dim lastLine As Integer = If(page = p2, b.Y, layout.Lines)
            Dim left As Integer = Math.Min(a.X, b.X), right As Integer = Math.Max(a.X, b.X)
            For l As Integer = firstLine To lastLine
                Dim c1, c2 As Integer
                If Kind = Column Then
                    c1 = left
                    c2 = right
                Else
                    c1 = If(page = p1 AndAlso l = a.Y, a.X, 1)
                    c2 = If(page = p2 AndAlso l = b.Y, b.X, layout.Columns)
                End If
                If c2 >= c1 Then result.Add(New CellRun With {.Line = l, .Column = c1, .Length = c2 - c1 + 1})
            Next
            Return result
        End Function

        ''' <summary>The selected text: lines end with CR LF, pages are not marked.</summary>
        Public Function GetText(ByVal report As ArfReport, ByVal layout As PageLayout) As String
            Dim sb As New StringBuilder
            If Kind = None OrElse FirstPage < 1 OrElse LastPage < 1 Then Return ""
            If layout Is Nothing Then
                Dim paper As SizeF = report.PaperInches
                layout = New PageLayout(report, paper.Width * 100, paper.Height * 100, 0, 0, 0, 0)
            End If
            Dim lines As New List(Of String)
            For p As Integer = Math.Min(FirstPage, LastPage) To Math.Min(Math.Max(FirstPage, LastPage), report.Pages.Count)
                Dim page As ArfPage = report.Pages(p - 1)
                For Each run As CellRun In Runs(report, layout, p)
                    Dim line As String = page.LineText(run.Line)
                    If run.Column > line.Length Then
                        lines.Add("")
                    Else
                        lines.Add(line.Substring(run.Column - 1, Math.Min(run.Length, line.Length - run.Column + 1)).TrimEnd())
                    End If
                Next
                ' The blank lines under the last line of a page are not text.
                Do While lines.Count > 0 AndAlso lines(lines.Count - 1).Length = 0 AndAlso p < Math.Max(FirstPage, LastPage)
                    lines.RemoveAt(lines.Count - 1)
                Loop
            Next
            Do While lines.Count > 0 AndAlso lines(lines.Count - 1).Length = 0
                lines.RemoveAt(lines.Count - 1)
            Loop
            Return String.Join(vbCrLf, lines)
        End Function
    End Class

End Namespace
