' Wraps one COM report formatter object behind .NET-typed methods, so callers never handle its raw
' integer codes. Callers first push parameters into the shared instance (file names, page numbers,
' bitmap size, margins, search text, selection bounds, colours). They then run an operation
' through ExecuteFormatOperation and read results back through the getters. Every method goes
' through the one instance made in the constructor, so a value set by one call stays in place for
' later operations. Raw status, paper and orientation codes are mapped to enums, and a failure can
' be raised as an RVException carrying the object's own message and code.
Imports System.Runtime.InteropServices
Friend NotInheritable Class ReportFormatter

#Region "Constructors"

  ''' <summary>
  ''' The single COM instance behind every method; parameters set on it persist between calls until
  ''' overwritten.
  ''' </summary>
  Private mReportFormatter As AMSREPORTFORMATTER.AMSREPORTFORMATTER

  Public Sub New()

    'Create the Report Formatter COM object
    Me.mReportFormatter = New AMSREPORTFORMATTER.AMSREPORTFORMATTER

  End Sub

#End Region

#Region "Enums"
  'Operations supported by the Report Formatter
  Public Enum FormatOperation As System.Int32
    'Rendering ops
    FO_RENDER_TO_DISPLAY = 1
    FO_EXPORT_TO_TEXT = 2
    FO_EXPORT_TO_PDF = 3
    FO_RENDER_PREPROCESS = 4
    FO_RENDER_CLEANUP = 5
    FO_EXPORT_TO_CSV = 6
    FO_COPY_TO_CLIPBOARD = 7
    FO_RENDER_TO_PRINTER = 8
    FO_PRINTER_CHANGED = 9
    'Searching ops
    FO_FIND_ALL_TEXT = 10
  End Enum

  'The paper sizes supported by the Report Formatter
  Public Enum RFPaperSize As Integer
    ''' <summary>
    ''' These values match the case labels in GetRFPaperSize one for one.
    ''' </summary>
    PS_NOT_DETERMINED = 0
    PS_LETTER = 1
    PS_LEGAL = 5
    PS_LEDGER = 4
    PS_US_STANDARD_FANFOLD = 39
    PS_CHECK = 9999
  End Enum

  'The paper orientations - same values as in the .DEVMODE structure
  Public Enum RFPaperOrientation As Integer
    PO_NOT_DETERMINED = 0
    PO_PORTRAIT = 1
    PO_LANDSCAPE = 2
  End Enum

  'The processing status returned from the Report Formatter - the Report Formatter
  'uses "-1", this code uses "0" to make it a bit more readable
  Public Enum ProcessingStatus As Integer
    PS_OK = 0
    PS_ERROR = -1
  End Enum

  Public Enum SelectionOption As Integer
    SO_NONE = 0
    SO_TEXT = 1
    SO_COLUMN = 2
  End Enum

#End Region

#Region "Structures"

  Public Structure PageDescription
    Dim bytPageSize As Byte
    Dim bytPageOrientation As Byte
  End Structure

#End Region

#Region "Methods"

  ''' <summary>
  ''' The operation code is stored first and only then run, so the two calls must stay in this
  ''' order; every parameter the operation needs must already be set.
  ''' </summary>
  Public Sub ExecuteFormatOperation(ByVal fo As FormatOperation)

    'Execute the specified format operation
    Me.mReportFormatter.SetFormatOperation(System.Convert.ToInt32(fo))
    Me.mReportFormatter.ExecuteFormatOperation()

  End Sub

  ''' <summary>
  ''' The four values are passed to the COM object as they are, with no scaling.
  ''' </summary>
  Public Sub SetMargins(ByVal m As System.Drawing.Printing.Margins)

    'Sets the margins specified in 1/100 of a mm
    Me.mReportFormatter.SetLeftMargin(m.Left)
    Me.mReportFormatter.SetTopMargin(m.Top)
    Me.mReportFormatter.SetRightMargin(m.Right)
    Me.mReportFormatter.SetBottomMargin(m.Bottom)

  End Sub

  ''' <summary>
  ''' Each value read back is multiplied by 100 before it is stored, e.g. a reported left margin of
  ''' 5 becomes 500; SetMargins applies no such factor.
  ''' </summary>
  Public Sub GetMargins(ByRef m As System.Drawing.Printing.Margins)

    'Returns the specified margin in 1/100 of a mm
    m.Left = Me.mReportFormatter.GetLeftMargin * 100
    m.Top = Me.mReportFormatter.GetTopMargin * 100
    m.Right = Me.mReportFormatter.GetRightMargin * 100
    m.Bottom = Me.mReportFormatter.GetBottomMargin * 100

  End Sub

  Public Function MarginsLocked() As Boolean

    ' The COM flag counts as locked whenever it is nonzero, so both -1 and 1 give True. The two
    ' methods below use the same test.
    Return Not (Me.mReportFormatter.GetMarginsLocked = 0)

  End Function

  Public Function PaperSizeLocked() As Boolean

    Return Not (Me.mReportFormatter.GetPaperSizeLocked = 0)

  End Function

  Public Function PageOrientationLocked() As Boolean

    Return Not (Me.mReportFormatter.GetPageOrientationLocked = 0)

  End Function

  Public Function GetProcessingStatus() As ProcessingStatus

    ' A raw code other than -1 or 0 matches no case and falls out of the function, which then
    ' returns the enum default 0, i.e. PS_OK.
    Select Case Me.mReportFormatter.GetProcessingStatus

      Case -1
        Return ProcessingStatus.PS_ERROR

      Case 0
        Return ProcessingStatus.PS_OK

    End Select

  End Function

  Public Function GetTotalReportPages() As Integer

    Return Me.mReportFormatter.GetTotalReportPages

  End Function

  Public Function GetRFPaperSize() As RFPaperSize

    Dim i As Integer

    i = Me.mReportFormatter.GetPaperSize

    ' Both 9999 and every unlisted code map to PS_CHECK, e.g. a raw size of 12 also returns
    ' PS_CHECK.
    Select Case i

      'List of supported paper sizes
      Case 0
        Return RFPaperSize.PS_NOT_DETERMINED
      Case 1
        Return RFPaperSize.PS_LETTER
      Case 5
        Return RFPaperSize.PS_LEGAL
      Case 4
        Return RFPaperSize.PS_LEDGER
      Case 39
        Return RFPaperSize.PS_US_STANDARD_FANFOLD
      Case 9999
        Return RFPaperSize.PS_CHECK

      Case Else
        'This must be the "Check" size - it will have width/height dimensions
        'to be checked later
        Return RFPaperSize.PS_CHECK

    End Select

  End Function

  Public Function GetPageOrientation() As RFPaperOrientation

    ' A code outside 0 to 2 falls out of the Select and returns the enum default,
    ' PO_NOT_DETERMINED.
    Select Case Me.mReportFormatter.GetPageOrientation
      Case 0
        Return RFPaperOrientation.PO_NOT_DETERMINED
      Case 1
        Return RFPaperOrientation.PO_PORTRAIT
      Case 2
        Return RFPaperOrientation.PO_LANDSCAPE
    End Select

  End Function

  Public Function GetErrorCode() As Integer

    Return Me.mReportFormatter.GetErrorCode

  End Function

  Public Function GetErrorMsg() As String

    Return (Me.mReportFormatter.GetErrorMsg)

  End Function

  Public Function GetColumnSeparators() As Integer

    Return Me.mReportFormatter.GetColumnSeparators()

  End Function

  ''' <summary>
  ''' The device context handle is passed as a plain Integer.
  ''' </summary>
  Public Sub SetHDC(ByVal intValue As Integer)

    Me.mReportFormatter.SetHDC(intValue)

  End Sub

  Public Sub SetCurrentReportPage(ByVal intValue As Integer)

    Me.mReportFormatter.SetCurrentReportPage(intValue)

  End Sub

  Public Sub SetRenderBitmapWidth(ByVal intValue As Integer)

    Me.mReportFormatter.SetRenderBitmapWidth(intValue)

  End Sub

  Public Sub SetRenderBitmapHeight(ByVal intValue As Integer)

    Me.mReportFormatter.SetRenderBitmapHeight(intValue)

  End Sub

  Public Sub SetReportFileName(ByVal strReportFileName As String)

    Me.mReportFormatter.SetReportFileName(strReportFileName)

  End Sub

  Public Sub SetExportFileName(ByVal strExportFileName As String)

    ' The name is sent wrapped in literal double quotes, e.g. report.pdf is passed as "report.pdf"
    ' with the quote characters included.
    Me.mReportFormatter.SetExportFileName("""" + strExportFileName + """")

  End Sub

  Public Sub SetExportFirstPageNumber(ByVal intFirstPageNumber As Integer)

    Me.mReportFormatter.SetExportFirstPageNumber(intFirstPageNumber)

  End Sub

  Public Sub SetExportLastPageNumber(ByVal intLastPageNumber As Integer)

    Me.mReportFormatter.SetExportLastPageNumber(intLastPageNumber)

  End Sub

  Public Sub SetFindTextHandle(ByVal hFile As IntPtr)

    ' IntPtr.ToInt32 throws OverflowException if the handle value does not fit in 32 bits.
    Me.mReportFormatter.SetFindTextHandle(hFile.ToInt32())

  End Sub

  Public Sub SetFindText(ByVal strText As String)

    Me.mReportFormatter.SetFindText(strText)

  End Sub

  Public Sub SetFindTextLength(ByVal intLength As Integer)

    Me.mReportFormatter.SetFindTextLength(intLength)

  End Sub

  Public Sub SetFindTextPointer(ByVal intIndex As Integer)

    Me.mReportFormatter.SetFindTextPointer(intIndex)

  End Sub

  Public Function GetFindTextPointer() As Integer

    Return Me.mReportFormatter.GetFindTextPointer()

  End Function

  Public Sub SetHighlightText(ByVal strText As String)

    Me.mReportFormatter.SetHighlightText(strText)

  End Sub

  Public Sub SetHighlightTextLength(ByVal intLength As Integer)

    Me.mReportFormatter.SetHighlightTextLength(intLength)

  End Sub

  Public Sub ThrowReportFormatterException(ByVal strSource As String)

    With Me.mReportFormatter
      ' The message and code are read from the COM object at the moment of throwing, so they
      ' describe its most recent failure; this method never returns normally.
      Throw New RVException(.GetErrorMsg(), .GetErrorCode(), strSource)
    End With

  End Sub

  ''' <summary>
  ''' The COM object reports the found text as two corner points, which are turned here into
  ''' position plus size.
  ''' </summary>
  Public Function GetFindTextLocation() As Rectangle

    Dim recFindTextLocation As New Rectangle

    recFindTextLocation.X = Me.mReportFormatter.GetFindTextX1()
    recFindTextLocation.Y = Me.mReportFormatter.GetFindTextY1()
    ' Width and height are the corner differences, e.g. X1 = 10 and X2 = 90 give Width 80.
    recFindTextLocation.Width = Me.mReportFormatter.GetFindTextX2 - recFindTextLocation.X
    recFindTextLocation.Height = Me.mReportFormatter.GetFindTextY2 - recFindTextLocation.Y

    Return recFindTextLocation

  End Function

  ''' <summary>
  ''' Has the same effect as calling SetExportFirstPageNumber and then SetExportLastPageNumber.
  ''' </summary>
  Public Sub SetPagesToExport(ByVal intFirstPage As Integer, ByVal intLastPage As Integer)

    Me.mReportFormatter.SetExportFirstPageNumber(intFirstPage)
    Me.mReportFormatter.SetExportLastPageNumber(intLastPage)

  End Sub

  Public Sub SetSelectionOption(ByVal so As SelectionOption)

    Dim i As Integer

    ' Maps each option to the integer the COM object expects; an undefined value matches no case
    ' and leaves i at 0, the same as SO_NONE.
    Select Case so
      Case SelectionOption.SO_NONE
        i = 0
      Case SelectionOption.SO_TEXT
        i = 1
      Case SelectionOption.SO_COLUMN
        i = 2
    End Select

    Me.mReportFormatter.SetSelectionOption(i)

  End Sub

  ''' <summary>
  ''' This setter and the five after it give the start and end of a selection as a page plus X and Y
  ''' coordinates.
  ''' </summary>
  Public Sub SetFirstSelectedPage(ByVal intPageNumber As Integer)

    Me.mReportFormatter.SetFirstSelectedPage(intPageNumber)

  End Sub

  Public Sub SetFirstSelectedX(ByVal intX As Integer)

    Me.mReportFormatter.SetFirstSelectedX(intX)

  End Sub

  Public Sub SetFirstSelectedY(ByVal intY As Integer)

    Me.mReportFormatter.SetFirstSelectedY(intY)

  End Sub

  Public Sub SetLastSelectedPage(ByVal intPageNumber As Integer)

    Me.mReportFormatter.SetLastSelectedPage(intPageNumber)

  End Sub

  Public Sub SetLastSelectedX(ByVal intX As Integer)

    Me.mReportFormatter.SetLastSelectedX(intX)

  End Sub

  Public Sub SetLastSelectedY(ByVal intY As Integer)

    Me.mReportFormatter.SetLastSelectedY(intY)

  End Sub

  Public Sub SetLineColor(ByVal clr As System.Drawing.Color)

    Dim colorref As Integer

    'Set the line color from the controls VB color
    colorref = Me.ColorToCOLORREF(clr)
    Me.mReportFormatter.SetColorRefLine(colorref)

  End Sub

  Public Sub SetLeftHeaderColor(ByVal clr As System.Drawing.Color)

    Dim colorref As Integer

    'Set the left header color from the controls VB color
    colorref = Me.ColorToCOLORREF(clr)
    Me.mReportFormatter.SetColorRefLeft(colorref)

  End Sub

  Public Sub SetRightHeaderColor(ByVal clr As System.Drawing.Color)

    Dim colorref As Integer

    'Set the right header color from the controls VB color
    colorref = Me.ColorToCOLORREF(clr)
    Me.mReportFormatter.SetColorRefRight(colorref)

  End Sub

  ''' <summary>
  ''' Packs the colour as a Win32 COLORREF (0x00BBGGRR) and drops alpha, e.g. R = 255, G = 128, B =
  ''' 0 gives 255 + 32768 + 0 = 33023.
  ''' </summary>
  Private Function ColorToCOLORREF(ByVal clr As System.Drawing.Color) As Integer

    Return clr.R + (clr.G * 256) + (clr.B * 65536)

  End Function

#End Region

End Class
