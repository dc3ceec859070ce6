' Stand-in for the report formatter COM component AMSREPORTFORMATTER (outside code, not in the repo):
' the class and members its callers use, under the names of its interop assembly. One instance holds a
' report and the settings made on it; the caller sets an operation and executes it, then reads the
' status. It reads the .ARF line-printer reports the project writes (ArfReport), draws a page on the
' device context the caller hands it (screen, bitmap or printer), finds text into the caller's result
' file, copies a selection and exports TXT, CSV and PDF.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace AMSREPORTFORMATTER

    ''' <summary>The operation codes, under the names a caller gives two of them.</summary>
    Public Enum FormatType As Integer
        PAGE = 1    ' render the current page to the device context
        PREP = 4    ' read (preprocess) the report file
    End Enum

    <ProgId("AMSREPORTFORMATTER.AMSREPORTFORMATTER")>
    Public Class AMSREPORTFORMATTER

        Private Const FO_RENDER_TO_DISPLAY As Integer = 1
        Private Const FO_EXPORT_TO_TEXT As Integer = 2
        Private Const FO_EXPORT_TO_PDF As Integer = 3
        Private Const FO_RENDER_PREPROCESS As Integer = 4
        Private Const FO_RENDER_CLEANUP As Integer = 5
        Private Const FO_EXPORT_TO_CSV As Integer = 6
        Private Const FO_COPY_TO_CLIPBOARD As Integer = 7
        Private Const FO_RENDER_TO_PRINTER As Integer = 8
        Private Const FO_PRINTER_CHANGED As Integer = 9
        Private Const FO_FIND_ALL_TEXT As Integer = 10

        Private mOperation As Integer
        Private mStatus As Integer
        Private mErrorCode As Integer
        Private mErrorMsg As String = ""

        Private mReportFileName As String = ""
        Private mReport As ArfReport
        Private mExportFileName As String = ""
        Private mExportFirst As Integer = 1
        Private mExportLast As Integer = -1

        Private mHdc As Integer
        Private mCurrentPage As Integer = 1
        Private mRenderWidth As Integer
        Private mRenderHeight As Integer
        Private mMargins As New Margins4
        Private mDisplayLayout As PageLayout       ' the layout of the last page drawn for the screen

        Private mColors As New ReportColors

        Private mFindHandle As Integer = -1
        Private mFindText As String = ""
        Private mFindTextLength As Integer
        Private mFinds As New List(Of TextHit)
        Private mFindPointer As Integer
        Private mFindLocation As Rectangle
        Private mHighlightText As String = ""
        Private mHighlightLength As Integer

        Private mSelection As New Selection

#Region "Operations"

        Public Sub SetFormatOperation(ByVal operation As Integer)
            mOperation = operation
        End Sub

        Public Sub ExecuteFormatOperation()
            mStatus = 0
            mErrorCode = 0
            mErrorMsg = ""
            Try
                Select Case mOperation
                    Case FO_RENDER_PREPROCESS
                        Preprocess()
                    Case FO_RENDER_CLEANUP
                        mReport = Nothing
                        mFinds.Clear()
                        mFindPointer = 0
                        mSelection = New Selection
                    Case FO_RENDER_TO_DISPLAY
                        Render(False)
                    Case FO_RENDER_TO_PRINTER
                        Render(True)
                    Case FO_PRINTER_CHANGED
                        ' The printer's page is taken from the device context when a page is drawn on it.
                        If mHdc = 0 Then Throw New FormatterException(FormatterException.BadDeviceContext)
                    Case FO_EXPORT_TO_TEXT
                        ReportExport.WriteText(OpenReport(), ExportPath(), ExportFirst(), ExportLast())
                    Case FO_EXPORT_TO_CSV
                        ReportExport.WriteCsv(OpenReport(), ExportPath(), ExportFirst(), ExportLast())
                    Case FO_EXPORT_TO_PDF
                        ReportExport.WritePdf(OpenReport(), ExportPath(), ExportFirst(), ExportLast(), mColors)
                    Case FO_COPY_TO_CLIPBOARD
                        Dim text As String = mSelection.GetText(OpenReport(), mDisplayLayout)
                        If text.Length > 0 Then Clipboard.SetText(text)
                    Case FO_FIND_ALL_TEXT
                        FindAll()
                    Case Else
                        Throw New FormatterException(FormatterException.BadOperation)
                End Select
            Catch ex As FormatterException
                Fail(ex.Code, ex.Message)
            Catch ex As Exception
                Fail(FormatterException.Failed, New FormatterException(FormatterException.Failed, ex.Message).Message)
            End Try
        End Sub

        Private Sub Fail(ByVal code As Integer, ByVal message As String)
            mStatus = -1
            mErrorCode = code
            mErrorMsg = message
        End Sub

        Private Function OpenReport() As ArfReport
            If mReport Is Nothing Then Throw New FormatterException(FormatterException.NoReport)
            Return mReport
        End Function

        Private Sub Preprocess()
            mReport = Nothing
            mFinds.Clear()
            mFindPointer = 0
            mSelection = New Selection
            mDisplayLayout = Nothing
            If Not File.Exists(mReportFileName) Then Throw New FormatterException(FormatterException.NotFound)
            Dim bytes As Byte()
            Try
                Using fs As New FileStream(mReportFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    ReDim bytes(CInt(fs.Length) - 1)
                    Dim got As Integer
                    Do While got < bytes.Length
                        Dim n As Integer = fs.Read(bytes, got, bytes.Length - got)
                        If n = 0 Then Exit Do
                        got += n
                    Loop
                End Using
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Throw New FormatterException(FormatterException.FileInUse)
            End Try
            mReport = ArfReport.Parse(bytes)
        End Sub

        Private Function ExportPath() As String
            Dim path As String = mExportFileName.Trim()
            If path.Length >= 2 AndAlso path.StartsWith("""") AndAlso path.EndsWith("""") Then path = path.Substring(1, path.Length - 2)
            If path.Length = 0 Then Throw New FormatterException(FormatterException.ExportFailed)
            Return path
        End Function

        Private Function ExportFirst() As Integer
            Return Math.Max(1, mExportFirst)
        End Function

        Private Function ExportLast() As Integer
            Dim pages As Integer = OpenReport().Pages.Count
            If mExportLast < 1 OrElse mExportLast > pages Then Return pages
            If mExportLast < ExportFirst() Then Throw New FormatterException(FormatterException.BadPage)
            Return mExportLast
        End Function

#End Region

#Region "Drawing"

        Private Sub Render(ByVal toPrinter As Boolean)
            Dim report As ArfReport = OpenReport()
            If mCurrentPage < 1 OrElse mCurrentPage > report.Pages.Count Then Throw New FormatterException(FormatterException.BadPage)
            Dim layout As New PageLayout(report, mRenderWidth, mRenderHeight, mMargins)
            If Not toPrinter Then mDisplayLayout = layout

            Dim current As TextHit = Nothing
            If mFindPointer >= 1 AndAlso mFindPointer <= mFinds.Count Then current = mFinds(mFindPointer - 1)

            Using dc As DeviceContext = DeviceContext.Open(mHdc)
                Dim canvas As New GdiCanvas(dc.Graphics, dc.TextScale)
                Dim painter As New PagePainter(report, layout, mColors)
                If Not toPrinter Then painter.PaintPaper(canvas)
                painter.PaintBackground(canvas, mCurrentPage)
                If Not toPrinter Then painter.PaintSelection(canvas, mCurrentPage, mSelection)
                If mHighlightText.Length > 0 Then painter.PaintHighlights(canvas, mCurrentPage, HighlightWord(), Nothing)
                If current IsNot Nothing AndAlso current.Page = mCurrentPage Then
                    painter.PaintHighlights(canvas, mCurrentPage, Nothing, current)
                End If
                painter.PaintText(canvas, mCurrentPage)
                painter.PaintRules(canvas, mCurrentPage)
            End Using

            ' Where the current find hit lies on this page, for the caller to scroll to.
            If current IsNot Nothing AndAlso current.Page = mCurrentPage Then
                mFindLocation = layout.CellRect(current.Line, current.Column, current.Length)
            End If
        End Sub

        Private Function HighlightWord() As String
            Dim n As Integer = If(mHighlightLength > 0, Math.Min(mHighlightLength, mHighlightText.Length), mHighlightText.Length)
            Return mHighlightText.Substring(0, n)
        End Function

#End Region

#Region "Find"

        ''' <summary>
        ''' Writes one 48-byte record for each hit into the caller's file (by its handle): the page
        ''' number in 5 digits, the line number in 3, then 40 characters of the line.
        ''' </summary>
        Private Sub FindAll()
            Dim report As ArfReport = OpenReport()
            Dim word As String = mFindText
            If mFindTextLength > 0 AndAlso mFindTextLength < word.Length Then word = word.Substring(0, mFindTextLength)
            If mFindHandle < 0 Then Throw New FormatterException(FormatterException.NoFindFile)
            mFinds = report.Find(word)
            mFindPointer = If(mFinds.Count > 0, 1, 0)

            Using fs As New FileStream(New Microsoft.Win32.SafeHandles.SafeFileHandle(New IntPtr(mFindHandle), False), FileAccess.ReadWrite, 1)
                fs.SetLength(0)
                fs.Seek(0, SeekOrigin.Begin)
                For Each hit As TextHit In mFinds
                    Dim record As Byte() = hit.ToRecord(report)
                    fs.Write(record, 0, record.Length)
                Next
                fs.Flush()
            End Using
        End Sub

#End Region

#Region "Settings"

        Public Sub SetReportFileName(ByVal name As String)
            mReportFileName = If(name, "")
        End Sub

        Public Sub SetExportFileName(ByVal name As String)
            mExportFileName = If(name, "")
        End Sub

        Public Sub SetExportFirstPageNumber(ByVal page As Integer)
            mExportFirst = page
        End Sub

        Public Sub SetExportLastPageNumber(ByVal page As Integer)
            mExportLast = page
        End Sub

        Public Sub SetHDC(ByVal hdc As Integer)
            mHdc = hdc
        End Sub

        Public Sub SetCurrentReportPage(ByVal page As Integer)
            mCurrentPage = page
        End Sub

        Public Sub SetRenderBitmapWidth(ByVal width As Integer)
            mRenderWidth = width
        End Sub

        Public Sub SetRenderBitmapHeight(ByVal height As Integer)
            mRenderHeight = height
        End Sub

        ' The margins set are those of the next page drawn, in its pixels.
        Public Sub SetLeftMargin(ByVal pixels As Integer)
            mMargins.Left = pixels
        End Sub

        Public Sub SetTopMargin(ByVal pixels As Integer)
            mMargins.Top = pixels
        End Sub

        Public Sub SetRightMargin(ByVal pixels As Integer)
            mMargins.Right = pixels
        End Sub

        Public Sub SetBottomMargin(ByVal pixels As Integer)
            mMargins.Bottom = pixels
        End Sub

        ' The margins read are the report's own, in inches.
        Public Function GetLeftMargin() As Double
            Return ArfReport.MarginInches
        End Function

        Public Function GetTopMargin() As Double
            Return ArfReport.MarginInches
        End Function

        Public Function GetRightMargin() As Double
            Return ArfReport.MarginInches
        End Function

        Public Function GetBottomMargin() As Double
            Return ArfReport.MarginInches
        End Function

        ' A report of this format fixes none of its margins, paper or orientation.
        Public Function GetMarginsLocked() As Integer
            Return 0
        End Function

        Public Function GetPaperSizeLocked() As Integer
            Return 0
        End Function

        Public Function GetPageOrientationLocked() As Integer
            Return 0
        End Function

        Public Function GetProcessingStatus() As Integer
            Return mStatus
        End Function

        Public Function GetErrorCode() As Integer
            Return mErrorCode
        End Function

        Public Function GetErrorMsg() As String
            Return mErrorMsg
        End Function

        Public Function GetTotalReportPages() As Integer
            Return If(mReport Is Nothing, 0, mReport.Pages.Count)
        End Function

        ''' <summary>The report's paper as a DMPAPER code (0 while no report is read).</summary>
        Public Function GetPaperSize() As Integer
            Return If(mReport Is Nothing, 0, mReport.PaperCode)
        End Function

        ''' <summary>1 portrait, 2 landscape (0 while no report is read).</summary>
        Public Function GetPageOrientation() As Integer
            Return If(mReport Is Nothing, 0, mReport.Orientation)
        End Function

        ''' <summary>The number of column separators in the report's column template.</summary>
        Public Function GetColumnSeparators() As Integer
            Return If(mReport Is Nothing, 0, mReport.ColumnSeparatorCount)
        End Function

        Public Sub SetColorRefLine(ByVal colorref As Integer)
            mColors.Line = ReportColors.FromColorRef(colorref)
        End Sub

        Public Sub SetColorRefLeft(ByVal colorref As Integer)
            mColors.LeftHeader = ReportColors.FromColorRef(colorref)
        End Sub

        Public Sub SetColorRefRight(ByVal colorref As Integer)
            mColors.RightHeader = ReportColors.FromColorRef(colorref)
        End Sub

        Public Sub SetFindTextHandle(ByVal handle As Integer)
            mFindHandle = handle
        End Sub

        Public Sub SetFindText(ByVal text As String)
            mFindText = If(text, "")
        End Sub

        Public Sub SetFindTextLength(ByVal length As Integer)
            mFindTextLength = length
        End Sub

        ''' <summary>The current find hit, from 1; 0 for none.</summary>
        Public Sub SetFindTextPointer(ByVal index As Integer)
            mFindPointer = index
        End Sub

        Public Function GetFindTextPointer() As Integer
            Return mFindPointer
        End Function

        ' Where the current hit was drawn on its page the last time that page was drawn.
        Public Function GetFindTextX1() As Integer
            Return mFindLocation.Left
        End Function

        Public Function GetFindTextY1() As Integer
            Return mFindLocation.Top
        End Function

        Public Function GetFindTextX2() As Integer
            Return mFindLocation.Right
        End Function

        Public Function GetFindTextY2() As Integer
            Return mFindLocation.Bottom
        End Function

        Public Sub SetHighlightText(ByVal text As String)
            mHighlightText = If(text, "")
        End Sub

        Public Sub SetHighlightTextLength(ByVal length As Integer)
            mHighlightLength = length
        End Sub

        ''' <summary>0 none, 1 text (reading order), 2 column (rectangle).</summary>
        Public Sub SetSelectionOption(ByVal kind As Integer)
            mSelection.Kind = kind
        End Sub

        Public Sub SetFirstSelectedPage(ByVal page As Integer)
            mSelection.FirstPage = page
        End Sub

        Public Sub SetFirstSelectedX(ByVal x As Integer)
            mSelection.FirstX = x
        End Sub

        Public Sub SetFirstSelectedY(ByVal y As Integer)
            mSelection.FirstY = y
        End Sub

        Public Sub SetLastSelectedPage(ByVal page As Integer)
            mSelection.LastPage = page
        End Sub

        Public Sub SetLastSelectedX(ByVal x As Integer)
            mSelection.LastX = x
        End Sub

        Public Sub SetLastSelectedY(ByVal y As Integer)
            mSelection.LastY = y
        End Sub

#End Region

    End Class

End Namespace
