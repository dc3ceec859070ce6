' Prints plain text line by line in Arial at a given size, from a file or from a string written to
' a temporary file. Each public method opens the shared streamToPrint reader and builds a
' PrintDocument whose PrintPage event goes to pd_PrintPage. It then calls Print and closes the
' reader in Finally. pd_PrintPage keeps its place between pages only through the reader position
' and pageNumber, so an instance can serve one print job at a time.
Imports System.Drawing.Printing
Imports System.IO


Public Class PrintingDocs

    Private printFont As Font
    Private streamToPrint As StreamReader
    Private streamToWrite As StreamWriter
    ''' <summary>
    ''' Counts pages for page-range skipping in pd_PrintPage. PrintDocumentWithDialog sets it to 0
    ''' before each job.
    ''' </summary>
    Private pageNumber As Integer

    ''' <summary>
    ''' Prints without a dialog, using the PrintDocument defaults, so output goes to the default
    ''' printer with default margins.
    ''' </summary>
    Public Sub PrintDocument(ByVal documentToPrint As String, Optional ByVal fontSize As Short = 10)
        Try
            ' Open the file created.
            streamToPrint = New StreamReader(documentToPrint)
            Try
                printFont = New Font("Arial", fontSize)
                Dim pd As New PrintDocument()
                AddHandler pd.PrintPage, AddressOf Me.pd_PrintPage

                ' Print the document.
                pd.Print()
            Finally
                ' Print raises all PrintPage events before it returns, so the reader is closed
                ' only after the last page has been read.
                streamToPrint.Close()
            End Try
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Printing.PrintDocument", ex)
        End Try
    End Sub

    Public Sub PrintDocumentWithDialog(ByVal documentToPrint As String, Optional ByVal fontSize As Short = 10)
        Try
            ' Open the file created.
            streamToPrint = New StreamReader(documentToPrint)
            pageNumber = 0
            Try
                printFont = New Font("Arial", fontSize)
                Dim pd As New PrintDocument()
                AddHandler pd.PrintPage, AddressOf Me.pd_PrintPage
                Dim PDialog As New PrintDialog()


                With PDialog
                    .AllowPrintToFile = True
                    .Document = pd
                    .ShowHelp = True
                    .AllowSelection = False
                    ' Lets the user pick a From/To page range, which pd_PrintPage honours by
                    ' skipping and stopping.
                    .AllowSomePages = True

                    'This is for margins
                    .Document.DefaultPageSettings.Margins.Left = 50
                    .Document.DefaultPageSettings.Margins.Top = 50
                    .Document.DefaultPageSettings.Margins.Right = 50
                    .Document.DefaultPageSettings.Margins.Bottom = 50

                    ' Determine whether to print.
                    If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        ' Nothing is printed on Cancel, but the Finally block still closes the
                        ' reader.
                        pd.Print()
                    End If

                End With

            Catch ex As Exception
                ' Setup and printing errors end here as a failed assertion. They do not reach the
                ' outer Catch, which handles failures to open the file.
                Trace.Assert(False, ex.Message, ex.StackTrace)
            Finally
                streamToPrint.Close()
            End Try
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Printing.PrintDocumentWithDialog", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the string to temp.tmp in the application directory and then prints that file like
    ''' PrintDocumentWithDialog, with 75-unit margins. The file is deleted afterwards. This dialog
    ''' does not enable page ranges, so PrintRange stays AllPages and pd_PrintPage never skips
    ''' pages.
    ''' </summary>
    Public Sub StringToPrintWithDialog(ByVal stringToPrint As String, Optional ByVal fontSize As Short = 10)
        Dim dir As New DRADEREXApplicationDirectory
        Dim fi As New System.IO.FileInfo(dir.Directory + "\temp.tmp")

        Try
            ' Create the file.
            streamToWrite = New StreamWriter(dir.Directory + "\temp.tmp")
            streamToWrite.WriteLine(stringToPrint)
            ' The writer must be closed before the reader opens the same file, so the text is
            ' flushed to disk.
            streamToWrite.Close()

            ' Open the file created.
            streamToPrint = New StreamReader(dir.Directory + "\temp.tmp")
            Try
                printFont = New Font("Arial", fontSize)
                Dim pd As New PrintDocument()
                AddHandler pd.PrintPage, AddressOf Me.pd_PrintPage
                Dim PDialog As New PrintDialog()


                With PDialog
                    .AllowPrintToFile = True
                    .Document = pd
                    .ShowHelp = True

                    'This is for margins
                    .Document.DefaultPageSettings.Margins.Left = 75
                    .Document.DefaultPageSettings.Margins.Top = 75
                    .Document.DefaultPageSettings.Margins.Right = 75
                    .Document.DefaultPageSettings.Margins.Bottom = 75

                    ' Determine whether to print.
                    If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        pd.Print()
                    End If

                End With

            Catch ex As Exception
                Trace.Assert(False, ex.Message, ex.StackTrace)
            Finally
                streamToPrint.Close()
                ' Runs after the reader is closed, because the open file could not be deleted
                ' while it is held.
                fi.Delete()
            End Try
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Printing.StringToPrintWithDialog", ex)
        Finally
            dir = Nothing
            fi = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called once per page by PrintDocument. It draws up to a page's worth of lines from
    ''' streamToPrint, starting at the margin bounds, and sets HasMorePages from what is left in the
    ''' stream and from the chosen range.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Dim linesPerPage As Single = 0
        Dim yPos As Single = 0
        Dim count As Integer = 0
        Dim leftMargin As Single = ev.MarginBounds.Left
        Dim topMargin As Single = ev.MarginBounds.Top
        Dim line As String = Nothing

        ' Calculate the number of lines per page.
        linesPerPage = ev.MarginBounds.Height / printFont.GetHeight(ev.Graphics)

        ' With a page range picked in the print dialog, the pages before it are read but not
        ' drawn, and its last page ends the print.
        Dim settings As PrinterSettings = CType(sender, PrintDocument).PrinterSettings
        ' Example with FromPage 3: on the first event pageNumber becomes 1, and the loop reads two
        ' pages of lines and lifts pageNumber to 3, so drawing begins with page 3. On later events
        ' pageNumber only rises by 1 and the loop is skipped.
        If settings.PrintRange = PrintRange.SomePages Then
            pageNumber += 1
            While pageNumber < settings.FromPage AndAlso streamToPrint.Peek() >= 0
                ' linesPerPage is usually fractional, and the drawing loop runs while count is
                ' below it. For example, 900 / 16 = 56.25 lets count reach 56, which draws 57
                ' lines. Ceiling(56.25) = 57 skips the same number per page.
                For count = 1 To CInt(Math.Ceiling(linesPerPage))
                    streamToPrint.ReadLine()
                Next
                pageNumber += 1
            End While
            ' The For loop leaves count at Ceiling(linesPerPage) + 1. Without this reset, the
            ' drawing loop would draw nothing.
            count = 0
        End If

        ' Print each line of the file.
        While count < linesPerPage
            line = streamToPrint.ReadLine()
            ' ReadLine returns Nothing at the end of the stream, which ends the page early.
            If line Is Nothing Then
                Exit While
            End If
            yPos = topMargin + count * printFont.GetHeight(ev.Graphics)
            ev.Graphics.DrawString(line, printFont, System.Drawing.Brushes.Black, leftMargin, yPos, New StringFormat())
            count += 1
        End While

        ' If more lines exist, print another page.
        If (Not line Is Nothing AndAlso streamToPrint.Peek() >= 0) Then
            ' A line that is not Nothing, with more text still to read, means the page filled
            ' before the end of the file was reached.
            ev.HasMorePages = Not (settings.PrintRange = PrintRange.SomePages AndAlso pageNumber >= settings.ToPage)
        Else
            ev.HasMorePages = False
        End If
    End Sub

    ''' <summary>
    ''' A new PrinterSettings targets the system default printer, so its name is returned when
    ''' IsDefaultPrinter confirms that. Otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function DefaultPrinterName() As String
        Try
            Dim defaultPrinter As New PrinterSettings()
            If defaultPrinter.IsDefaultPrinter Then
                Return defaultPrinter.PrinterName
            Else
                Return Nothing
            End If
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function
End Class
