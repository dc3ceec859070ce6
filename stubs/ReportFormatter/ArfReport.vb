' Part of the report formatter stand-in (stands in for the AMSREPORTFORMATTER COM component): the .ARF
' report read into pages. An .ARF file is line-printer spool text as the project writes it (035
' ExportToDRADEREXReport): every line starts with a two-character carriage-control field, "PG" for a new
' page (the rest of the line is its first line, the title) or two digits for the lines to advance
' before printing ("01" the next line, "00" over the current one). A line with no field advances one
' line. A line whose text starts with a backtick holds commands and takes no line: `ENDHEAD ends the
' heading block and carries the column template ("c" at each column separator), `DRAWBOX and `SHADE
' outline and fill a block of print columns and lines, `DRAWLINE draws a rule under a line. Each
' command is a backtick, a keyword blank-padded to 10 characters and fixed-width numbers: 3-digit print
' columns and page line numbers, from 1.
Imports System.Text

Namespace AMSREPORTFORMATTER

    Friend Class ArfCommand
        Public Keyword As String
        Public Column1, Line1, Column2, Line2 As Integer
    End Class

    Friend Class ArfPage
        ''' <summary>The print lines by number: index 0 is line 1. Blank lines are empty strings.</summary>
        Public ReadOnly Lines As New List(Of String)
        ''' <summary>The last line of the heading block (0: the page has no `ENDHEAD).</summary>
        Public HeadingEnd As Integer
        ''' <summary>The print columns (from 1) of the column separators of this page's template.</summary>
        Public Separators As New List(Of Integer)
        Public ReadOnly Commands As New List(Of ArfCommand)

        Public Function LineText(ByVal line As Integer) As String
            If line < 1 OrElse line > Lines.Count Then Return ""
            Return Lines(line - 1)
        End Function

        Friend Sub Put(ByVal line As Integer, ByVal text As String, ByVal overprint As Boolean)
            Do While Lines.Count < line
                Lines.Add("")
            Loop
            If Not overprint Then
                Lines(line - 1) = text
            Else
                ' Overprinted characters fill the blanks of the line below them.
                Dim chars As Char() = Lines(line - 1).PadRight(text.Length).ToCharArray()
                For i As Integer = 0 To text.Length - 1
                    If chars(i) = " "c Then chars(i) = text(i)
                Next
                Lines(line - 1) = New String(chars)
            End If
        End Sub
    End Class

    ''' <summary>A found piece of text: page, line and column from 1.</summary>
    Friend Class TextHit
        Public Page, Line, Column, Length As Integer

        Private Const TEXT_LENGTH As Integer = 40

        ''' <summary>The 48-byte result record: page (5 digits), line (3 digits), 40 characters of the line.</summary>
        Public Function ToRecord(ByVal report As ArfReport) As Byte()
            Dim text As String = report.Pages(Page - 1).LineText(Line)
            ' The text shown starts a little before the hit, so that the hit is in it.
            Dim start As Integer = Math.Max(0, Column - 1 - 10)
            text = text.Substring(Math.Min(start, text.Length)).TrimStart()
            If text.Length > TEXT_LENGTH Then text = text.Substring(0, TEXT_LENGTH)
            Dim record As String = Page.ToString("00000") & Math.Min(Line, 999).ToString("000") & text.PadRight(TEXT_LENGTH)
            Return Encoding.ASCII.GetBytes(record)
        End Function
    End Class

    Friend Class ArfReport
        Public Const MarginInches As Double = 0.25
        Private Const KEYWORD_LENGTH As Integer = 10
        ''' <summary>The fixed parameters of `ENDHEAD before its column template.</summary>
        Private Const ENDHEAD_PARAMETERS As Integer = 29

        Public ReadOnly Pages As New List(Of ArfPage)
        ''' <summary>The widest line in print columns, and the longest page in lines.</summary>
        Public Columns As Integer
        Public LinesPerPage As Integer

        ''' <summary>Reads a report; an input that is not one throws FormatterException 004.</summary>
        Public Shared Function Parse(ByVal bytes As Byte()) As ArfReport
            Dim text As String = New UTF8Encoding(False, False).GetString(bytes)
            If text.Length > 0 AndAlso text(0) = ChrW(&HFEFF) Then text = text.Substring(1)
            For Each ch As Char In text
                If AscW(ch) < 32 AndAlso ch <> vbCr AndAlso ch <> vbLf AndAlso ch <> vbTab AndAlso ch <> vbFormFeed Then
                    Throw New FormatterException(FormatterException.UnknownFormat)
                End If
            Next

            Dim rawLines As String() = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
            Dim count As Integer = rawLines.Length
            If count > 0 AndAlso rawLines(count - 1).Length = 0 Then count -= 1     ' the end of the last line

            Dim report As New ArfReport
            Dim page As ArfPage = Nothing
            Dim line As Integer = 0
            For i As Integer = 0 To count - 1
                Dim raw As String = rawLines(i).Replace(vbTab, " ").Replace(vbFormFeed, "")
                Dim control As String
                Dim content As String
                If raw.Length = 0 Then
                    control = "01"
                    content = ""
                ElseIf raw.Length >= 2 Then
                    control = raw.Substring(0, 2)
                    content = raw.Substring(2)
                Else
                    Throw New FormatterException(FormatterException.UnknownFormat)
                End If

                Dim isCommand As Boolean = content.StartsWith("`")
                If control = "PG" Then
                    page = New ArfPage
                    report.Pages.Add(page)
                    line = 1
                ElseIf Char.IsDigit(control(0)) AndAlso Char.IsDigit(control(1)) Then
                    If page Is Nothing Then
                        page = New ArfPage
                        report.Pages.Add(page)
                    End If
                    ' A command line takes no line of the page.
                    If Not isCommand Then line += Integer.Parse(control)
                    If line < 1 Then line = 1
                Else
                    Throw New FormatterException(FormatterException.UnknownFormat)
                End If

                If isCommand Then
                    report.ReadCommands(page, line, content)
                Else
                    page.Put(line, content.TrimEnd(), control = "00")
                End If
            Next
            If report.Pages.Count = 0 Then Throw New FormatterException(FormatterException.UnknownFormat)

            For Each p As ArfPage In report.Pages
                report.LinesPerPage = Math.Max(report.LinesPerPage, p.Lines.Count)
                For Each l As String In p.Lines
                    report.Columns = Math.Max(report.Columns, l.Length)
                Next
                For Each c As ArfCommand In p.Commands
                    report.Columns = Math.Max(report.Columns, Math.Max(c.Column1, c.Column2))
                    report.LinesPerPage = Math.Max(report.LinesPerPage, Math.Max(c.Line1, c.Line2))
                Next
                If p.Separators.Count > 0 Then report.Columns = Math.Max(report.Columns, p.Separators(p.Separators.Count - 1))
            Next
            Return report
        End Function

        Private Sub ReadCommands(ByVal page As ArfPage, ByVal line As Integer, ByVal content As String)
            For Each piece As String In content.Split("`"c)
                If piece.Length = 0 Then Continue For
                Dim keyword As String = piece.PadRight(KEYWORD_LENGTH).Substring(0, KEYWORD_LENGTH).Trim().ToUpperInvariant()
                Dim args As String = If(piece.Length > KEYWORD_LENGTH, piece.Substring(KEYWORD_LENGTH), "")
                Select Case keyword
                    Case "ENDHEAD"
                        page.HeadingEnd = line
                        page.Separators.Clear()
                        If args.Length > ENDHEAD_PARAMETERS Then
                            Dim template As String = args.Substring(ENDHEAD_PARAMETERS)
                            For c As Integer = 0 To template.Length - 1
                                If template(c) = "c"c Then page.Separators.Add(c + 1)
                            Next
                        End If
                    Case "DRAWBOX", "DRAWLINE"
                        ' A style letter, then column, line, column, line.
                        AddBox(page, keyword, args, 1)
                    Case "SHADE"
                        AddBox(page, keyword, args, 0)
                End Select
            Next
        End Sub

        Private Shared Sub AddBox(ByVal page As ArfPage, ByVal keyword As String, ByVal args As String, ByVal at As Integer)
            Dim n(3) As Integer
            If args.Length < at + 12 Then Return
            For k As Integer = 0 To 3
                If Not Integer.TryParse(args.Substring(at + k * 3, 3), n(k)) Then Return
            Next
            page.Commands.Add(New ArfCommand With {.Keyword = keyword, .Column1 = n(0), .Line1 = n(1), .Column2 = n(2), .Line2 = n(3)})
        End Sub

        ''' <summary>The paper the report's width calls for: letter up to 85 print columns, letter
        ''' landscape up to 145, else ledger (17 x 11 in).</summary>
        Public ReadOnly Property PaperCode() As Integer
            Get
                If Columns <= 145 Then Return 1
                Return 4
            End Get
        End Property

        Public ReadOnly Property Orientation() As Integer
            Get
                If Columns > 85 AndAlso Columns <= 145 Then Return 2
                Return 1
            End Get
        End Property

        ''' <summary>The paper in inches, as the report is laid out on it.</summary>
        Public ReadOnly Property PaperInches() As SizeF
            Get
                If PaperCode = 4 Then Return New SizeF(17, 11)
                If Orientation = 2 Then Return New SizeF(11, 8.5F)
                Return New SizeF(8.5F, 11)
            End Get
        End Property

        ''' <summary>The print grid a page is laid out on: at least 10 characters and 6 lines an inch of
        ''' the paper (as it is turned for the page) inside the margins, more when the report is wider or longer.</summary>
        Public Function GridColumns(ByVal paper As SizeF) As Integer
            Return Math.Max(Columns, CInt(Math.Floor((paper.Width - 2 * MarginInches) * 10)))
        End Function

        Public Function GridLines(ByVal paper As SizeF) As Integer
            Return Math.Max(LinesPerPage, CInt(Math.Floor((paper.Height - 2 * MarginInches) * 6)))
        End Function

        Public ReadOnly Property ColumnSeparatorCount() As Integer
            Get
                For Each p As ArfPage In Pages
                    If p.Separators.Count > 0 Then Return p.Separators.Count
                Next
                Return 0
            End Get
        End Property

        ''' <summary>Every place the text occurs, ignoring case, in page and line order.</summary>
        Public Function Find(ByVal word As String) As List(Of TextHit)
            Dim hits As New List(Of TextHit)
            If String.IsNullOrEmpty(word) Then Return hits
            For p As Integer = 1 To Pages.Count
                Dim page As ArfPage = Pages(p - 1)
                For l As Integer = 1 To page.Lines.Count
                    Dim text As String = page.Lines(l - 1)
                    Dim at As Integer = text.IndexOf(word, StringComparison.OrdinalIgnoreCase)
                    Do While at >= 0
                        hits.Add(New TextHit With {.Page = p, .Line = l, .Column = at + 1, .Length = word.Length})
                        at = text.IndexOf(word, at + word.Length, StringComparison.OrdinalIgnoreCase)
                    Loop
                Next
            Next
            Return hits
        End Function
    End Class

    Friend Class FormatterException
        Inherits Exception

        Public Const FileInUse As Integer = 1
        Public Const NotFound As Integer = 2
        Public Const NoReport As Integer = 3
        Public Const UnknownFormat As Integer = 4
        Public Const BadPage As Integer = 5
        Public Const BadDeviceContext As Integer = 6
        Public Const ExportFailed As Integer = 7
        Public Const NoColumns As Integer = 8
        Public Const NoFindFile As Integer = 9
        Public Const BadOperation As Integer = 10
        Public Const Failed As Integer = 99

        Public ReadOnly Code As Integer

        Public Sub New(ByVal code As Integer, Optional ByVal detail As String = Nothing)
            MyBase.New(MessageOf(code, detail))
            Me.Code = code
        End Sub

        Private Shared Function MessageOf(ByVal code As Integer, ByVal detail As String) As String
            Dim text As String
            Select Case code
                Case FileInUse : text = "Report file is in use by another process."
                Case NotFound : text = "Report file was not found."
                Case NoReport : text = "No report file has been read."
                Case UnknownFormat : text = "Report file has an unknown format."
                Case BadPage : text = "The page is not in the report."
                Case BadDeviceContext : text = "The device context is not valid."
                Case ExportFailed : text = "The export file could not be written."
                Case NoColumns : text = "The report has no column template."
                Case NoFindFile : text = "No file has been given for the find results."
                Case BadOperation : text = "Unknown format operation."
                Case Else : text = "The report could not be processed."
            End Select
            If Not String.IsNullOrEmpty(detail) Then text &= " " & detail
            Return text & " (FMTERR " & code.ToString("000") & ")"
        End Function
    End Class

End Namespace
