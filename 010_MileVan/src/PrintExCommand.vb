Imports Draderex.Utils

''' <summary>
''' Collects the print job as bytes sent over several messages. On the final message it splits them
''' into command rows and prints them through PrintDocEx, whose page events call back into
''' ProcessBuffer. Execute must run before the final message, because it creates and configures mPD,
''' which PutNextMsg then prints.
''' </summary>
Friend NotInheritable Class PrintExCommand
    Inherits Command

    ''' <summary>
    ''' Separates the fields inside one command row; field 0 holds the command name and the rest are
    ''' that command's arguments in a fixed order.
    ''' </summary>
    Public Const FIELD_SEP As Char = Chr(28)    'ASCII value, 0x1C
    ''' <summary>
    ''' Separates command rows in the decoded buffer; a separator at the very end leaves an empty
    ''' last row, which ProcessBuffer does not treat as an extra page.
    ''' </summary>
    Public Const ROW_SEP As Char = Chr(30)      'ASCII value,  0x1E

    ''' <summary>
    ''' PrintDocument subclass whose only added job is to route each page event back to the owning
    ''' PrintExCommand, so drawing state stays in the outer object across pages.
    ''' </summary>
    Public Class PrintDocEx
        Inherits Drawing.Printing.PrintDocument

        ''' <summary>
        ''' Has to be set before Print is called, because OnPrintPage calls through it without a
        ''' check; Execute assigns it.
        ''' </summary>
        Private mPrintEx As PrintExCommand             'handle back to the corresponding Print object

        Public Property PrintEx() As PrintExCommand
            Get
                Return mPrintEx
            End Get

            Set(ByVal Value As PrintExCommand)
                mPrintEx = Value
            End Set
        End Property

        Protected Overrides Sub OnBeginPrint(ByVal e As Printing.PrintEventArgs)
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnEndPrint(ByVal e As Printing.PrintEventArgs)
            MyBase.OnEndPrint(e)
        End Sub

        'Fires for each page; the commands are drawn from the buffer until the end of the page
        Protected Overrides Sub OnPrintPage(ByVal e As Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)

            ' ProcessBuffer draws rows starting from the saved position and sets e.HasMorePages;
            ' the PrintDocument keeps raising this event while that flag is True, so ENDOFPAGE
            ' rows decide the page count.
            mPrintEx.ProcessBuffer(e)
        End Sub
    End Class


    ''' <summary>
    ''' Created by Execute, printed by PutNextMsg and released in Dispose.
    ''' </summary>
    Private mPD As PrintDocEx
    ''' <summary>
    ''' Raw bytes gathered across DATA messages; a VB upper bound of 20000 gives 20001 bytes to
    ''' start, and PutNextMsg grows it as needed.
    ''' </summary>
    Private mBuffer() As Byte = New Byte(20000) {}
    ''' <summary>
    ''' Command rows produced from the whole buffer when the final message arrives; ProcessBuffer
    ''' walks through them page by page.
    ''' </summary>
    Private mCommands() As String
    ''' <summary>
    ''' Has two roles: while messages arrive it counts the bytes stored in mBuffer, and after the
    ''' final message it is reset to 0 and becomes the index of the next command row, carried from
    ''' one page to the next.
    ''' </summary>
    Private mIdx As Integer
    ''' <summary>
    ''' Running position for flowing text and rules: a Y value for horizontal text, an X value for
    ''' vertical text. Execute resets it once per job, not once per page.
    ''' </summary>
    Private mNextTextLoc As Integer
    ''' <summary>
    ''' Fixed extra gap added after each text line or horizontal rule, in the same units as the
    ''' drawing coordinates; it keeps its value until another LINEPADDINGHUNDREDTHS row changes it.
    ''' </summary>
    Private mLinePaddingHundredths As Integer = 0
    ''' <summary>
    ''' Extra gap stored as a fraction, for example 0.25, and multiplied by the line height for text
    ''' or by the pen thickness for rules.
    ''' </summary>
    Private mLinePaddingPercent As Single = 0

    Public Sub New()
        MyBase.New("PRINTEX")
    End Sub

    ''' <summary>
    ''' The HasBeenDisposed guard stops a second call from doing the work twice. The document is
    ''' released only on an explicit dispose, and the Finally makes sure the base class is still
    ''' disposed even if releasing the document throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If (Not HasBeenDisposed) Then
            Try
                If blnDisposing Then
                    If Not mPD Is Nothing Then
                        mPD.Dispose()
                        mPD = Nothing
                    End If
                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks the printer and sets the page margins from the arguments: argument 0 is the printer
    ''' name, blank or DEFAULT, and arguments 1 to 4 are the left, right, top and bottom margins. It
    ''' then prepares mPD for the print started later by PutNextMsg.
    ''' </summary>
    Public Overrides Sub Execute()
        Dim strPrinterName As String
        Try
            Dim X1 As Integer
            Dim Y1 As Integer
            Dim X2 As Integer
            Dim Y2 As Integer
            Dim lPrinterSettings As Drawing.Printing.PrinterSettings

            Dim i As Integer
            Dim intMinMargin As Integer

            lPrinterSettings = New Drawing.Printing.PrinterSettings()

            ' Starts each job with flowing text at the margin origin.
            mNextTextLoc = 0

            ' A missing argument list, a blank first argument or DEFAULT in any letter case
            ' selects the system default printer.
            If (mstrArguments Is Nothing) OrElse (mstrArguments(0).Trim.Length = 0) OrElse (mstrArguments(0).ToUpper.Trim = "DEFAULT") Then
                'its the default printer
                If lPrinterSettings.IsDefaultPrinter Then
                    strPrinterName = lPrinterSettings.PrinterName
                Else
                    For i = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                        lPrinterSettings.PrinterName = Drawing.Printing.PrinterSettings.InstalledPrinters(i)
                        If lPrinterSettings.IsDefaultPrinter Then
                            strPrinterName = lPrinterSettings.PrinterName
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Any other value is used as the printer name after trimming and is checked just
                ' below.
                strPrinterName = mstrArguments(0).Trim
            End If

            mPD = New PrintDocEx
            mPD.PrinterSettings.PrinterName = strPrinterName

            ' Stops the job early with the offending name, before any margin work is done.
            If Not mPD.PrinterSettings.IsValid Then
                Throw New Exception("Printer name " & mPD.PrinterSettings.PrinterName & " is invalid.")
            End If

            ' Default margin of 25 on each side, used when an argument is missing or not numeric.
            X1 = 25
            X2 = 25
            Y1 = 25
            Y2 = 25

            'Check for defined margins, and use them if found
            If Not (mstrArguments Is Nothing) Then          'Set Margins to arguments if present, but don't shrink them smaller than available non-printable area
                ' The argument order left, right, top, bottom matches the order of the Margins
                ' constructor used below; a non-numeric value keeps the default of 25.
                If (mstrArguments.Length > 1) AndAlso (IsNumeric(mstrArguments(1))) Then X1 = CInt(mstrArguments(1))
                If (mstrArguments.Length > 2) AndAlso (IsNumeric(mstrArguments(2))) Then X2 = CInt(mstrArguments(2))
                If (mstrArguments.Length > 3) AndAlso (IsNumeric(mstrArguments(3))) Then Y1 = CInt(mstrArguments(3))
                If (mstrArguments.Length > 4) AndAlso (IsNumeric(mstrArguments(4))) Then Y2 = CInt(mstrArguments(4))
            End If

            'Check to see if the margins are too small and adjust them to be no smaller than the non-printable area.
            intMinMargin = CInt(Math.Ceiling(mPD.DefaultPageSettings.PrintableArea.Left))
            ' The left hard margin is PrintableArea.Left rounded up; for example, 16.5 gives 17,
            ' so a requested margin of 10 is raised to 17.
            If X1 < intMinMargin Then X1 = intMinMargin

            'From the Right
            intMinMargin = CInt(Math.Ceiling(mPD.DefaultPageSettings.PaperSize.Width - (mPD.DefaultPageSettings.PrintableArea.Left + mPD.DefaultPageSettings.PrintableArea.Width)))
            ' The right hard margin is the paper width minus the right edge of the printable area;
            ' for example, width 850, Left 17 and printable width 816 give 850 - 833 = 17.
            If X2 < intMinMargin Then X2 = intMinMargin

            'From the Top
            intMinMargin = CInt(Math.Ceiling(mPD.DefaultPageSettings.PrintableArea.Top))
            ' The top hard margin is the printable area's top offset rounded up, handled the same
            ' way as the left.
            If Y1 < intMinMargin Then Y1 = intMinMargin

            'From the Bottom
            intMinMargin = CInt(Math.Ceiling(mPD.DefaultPageSettings.PaperSize.Height - (mPD.DefaultPageSettings.PrintableArea.Top + mPD.DefaultPageSettings.PrintableArea.Height)))
            ' The bottom hard margin is the paper height minus the printable area's bottom edge;
            ' for example, 1100 - (17 + 1066) = 17.
            If Y2 < intMinMargin Then Y2 = intMinMargin

            ' Constructor order is left, right, top, bottom.
            mPD.DefaultPageSettings.Margins = New Drawing.Printing.Margins(X1, X2, Y1, Y2)
            ' With the origin at the margins, every command coordinate counts from the top-left
            ' margin corner, so (0,0) in a command row falls inside the margins, not at the paper
            ' edge.
            mPD.OriginAtMargins = True

            ' The settings are checked again after the margins have been changed.
            If Not mPD.PrinterSettings.IsValid Then
                Throw New Exception("Printer Initialization for printer " & mPD.PrinterSettings.PrinterName & " failed.")
            End If

            'so the handlers have a handle back to our object.
            mPD.PrintEx = Me

            'Now set the instance value for use by the command processor
            If strPrinterName IsNot Nothing AndAlso mstrArguments IsNot Nothing Then
                ' Writes the resolved name back, so DEFAULT or a blank argument becomes the real
                ' printer name; this only happens when an argument array exists to hold it.
                mstrArguments(0) = strPrinterName
            End If


        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.D
        End Get
    End Property

    ''' <summary>
    ''' DATA messages only add bytes. END_WITH_DATA adds its bytes and then decodes, splits and
    ''' prints the whole job synchronously. All other message types, SUCCESS_WITH_DATA included, are
    ''' ignored here.
    ''' </summary>
    Public Overrides Sub PutNextMsg(ByVal msg As AgentMsg)
        Dim strBuffer As String
        Try
            Select Case msg.Type
                Case AgentMsg.MsgType.DATA, AgentMsg.MsgType.END_WITH_DATA
                    If Not IsNothing(msg.Data) Then
                        ' Grows the buffer to the needed size plus 20000 spare bytes, so a run of
                        ' small messages does not resize it every time; for example, mIdx 19990
                        ' plus 50 bytes is more than 20001, so the upper bound becomes 40040.
                        If mBuffer.Length < (mIdx + msg.Data.Length) Then     'resize the buffer
                            ReDim Preserve mBuffer(mIdx + msg.Data.Length + 20000)
                        End If
                        'place the data in the buffer
                        Array.Copy(msg.Data, 0, mBuffer, mIdx, msg.Data.Length)
                        mIdx += msg.Data.Length
                    End If
                    If (msg.Type = AgentMsg.MsgType.END_WITH_DATA) Then   'END_WITH_DATA means the last message
                        ' Only the mIdx bytes actually received are decoded; as ASCII, any byte
                        ' above 127 becomes a replacement character.
                        strBuffer = System.Text.Encoding.ASCII.GetString(mBuffer, 0, mIdx)
                        mCommands = strBuffer.Split(ROW_SEP)
                        If mCommands.Length > 0 Then
                            ' Switches mIdx from a byte count to a row index before printing,
                            ' because ProcessBuffer continues from mIdx on every page.
                            mIdx = 0
                            ' Print raises the page events and returns only when they are done, so
                            ' the whole job is drawn within this call; mPD must already exist from
                            ' Execute.
                            mPD.Print()
                        End If
                    End If
                Case AgentMsg.MsgType.SUCCESS_WITH_DATA
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Draws rows until it reaches an ENDOFPAGE row or the end of the list. Rows with an unknown
    ''' command name are skipped without a message, and each drawing helper handles its own errors,
    ''' so one bad row does not stop the page.
    ''' </summary>
    Private Sub ProcessBuffer(ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim g As Drawing.Graphics
        Dim strArgSplit() As String
        Dim i As Integer

        Try
            g = e.Graphics

            'Process commands from mIdx until the end of the page or the end of the buffer
            For mIdx = mIdx To mCommands.Length - 1
                strArgSplit = mCommands(mIdx).Split(FIELD_SEP)
                ' Pads every row to 14 fields, so the handlers below can read fields 1 to 13
                ' without bounds checks; the padded slots are Nothing, which is why the next loop
                ' changes them to empty strings.
                If strArgSplit.Length < 14 Then ReDim Preserve strArgSplit(13)

                For i = 0 To strArgSplit.Length - 1
                    If strArgSplit(i) Is Nothing Then strArgSplit(i) = ""
                Next

                Select Case strArgSplit(0).Trim.ToUpper
                    Case "TEXT"  'Text:
                        ' TEXT field order is font, size, bold, italic, underline, strikeout,
                        ' text, left, top, colour, format flags; the text uses TrimEnd only, so
                        ' leading spaces still indent it.
                        PrintText(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim, strArgSplit(6).Trim, strArgSplit(7).TrimEnd, strArgSplit(8).Trim, strArgSplit(9).Trim, strArgSplit(10).Trim, strArgSplit(11).Trim)
                    Case "RECTANGLE"
                        PrintRectangle(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim)
                    Case "VERTICALLINE"
                        PrintVerticalLine(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim)
                    Case "HORIZONTALLINE"
                        PrintHorizontalLine(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim)
                    Case "IMAGE"
                        PrintImage(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim, strArgSplit(6).Trim)
                    Case "BOX"
                        PrintBox(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).Trim, strArgSplit(4).Trim, strArgSplit(5).Trim, strArgSplit(6).Trim)
                    Case "DRAWTEXT"
                        ' DRAWTEXT uses a different order, with the text in field 3 before the
                        ' style flags, followed by a layout rectangle, colour and format flags.
                        PrintDrawText(g, strArgSplit(1).Trim, strArgSplit(2).Trim, strArgSplit(3).TrimEnd, strArgSplit(4).Trim, strArgSplit(5).Trim, strArgSplit(6).Trim, strArgSplit(7).Trim, strArgSplit(8).Trim, strArgSplit(9).Trim, strArgSplit(10).Trim, strArgSplit(11).Trim, strArgSplit(12).Trim, strArgSplit(13).Trim)
                    Case "LINEPADDINGHUNDREDTHS"
                        ' Padding settings are kept in fields and so apply to every later row,
                        ' including rows on later pages.
                        SetLinePaddingHundredths(strArgSplit(1).Trim)
                    Case "LINEPADDINGPERCENT"
                        SetLinePaddingPercent(strArgSplit(1).Trim)
                    Case "ENDOFPAGE"
                        ' Exit For skips the loop's own increment, so the row is passed over by
                        ' hand here; otherwise the next page would begin on ENDOFPAGE again and
                        ' come out blank.
                        mIdx += 1
                        Exit For
                End Select
            Next

            'Check for end of print job (a trailing empty row after the row separator is not a command)
            If mIdx >= mCommands.Length OrElse (mIdx = mCommands.Length - 1 AndAlso mCommands(mIdx).Trim.Length = 0) Then
                e.HasMorePages = False
            Else
                e.HasMorePages = True
            End If

        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub

    Private Sub SetLinePaddingHundredths(ByVal LinePaddingHundredths As String)
        ' A non-numeric value is ignored and the previous padding is kept.
        If IsNumeric(LinePaddingHundredths) Then mLinePaddingHundredths = CInt(LinePaddingHundredths)
    End Sub

    Private Sub SetLinePaddingPercent(ByVal LinePaddingPercent As String)
        ' Stored as a fraction, so 25 becomes 0.25 of the line height or the pen thickness.
        If IsNumeric(LinePaddingPercent) Then mLinePaddingPercent = CInt(LinePaddingPercent) / 100
    End Sub

    ''' <summary>
    ''' Draws text at a point. When a coordinate is left out, it comes from mNextTextLoc, so
    ''' consecutive TEXT rows flow as lines. Afterwards it moves mNextTextLoc past this line by the
    ''' font height plus both paddings.
    ''' </summary>
    Private Sub PrintText(ByVal g As Drawing.Graphics, ByVal FontName As String, ByVal FontSize As String, ByVal Bold As String, ByVal Italic As String, ByVal UnderLine As String, ByVal Strikeout As String, ByVal TextToPrint As String, ByVal Left As String, ByVal Top As String, ByVal ColorName As String, ByVal FormatFlags As String)
        Dim TheFont As Drawing.Font
        Dim FirstX As Integer
        Dim FirstY As Integer
        Dim myFontSize As Single
        Dim myFontStyle As Drawing.FontStyle

        Dim MyBrush As Drawing.SolidBrush
        Dim myFormat As Drawing.StringFormat

        Dim myHeight As Single
        Dim myPadding As Integer

        Try
            myFormat = StringFormatFromString(FormatFlags)
            ' Default size is 10, and any given size is held between 3 and 70; for example, "2"
            ' becomes 3 and "96" becomes 70.
            myFontSize = 10
            If (FontSize.Length > 0) AndAlso IsNumeric(FontSize) Then
                myFontSize = CSng(FontSize)
                If myFontSize < 3 Then myFontSize = 3 Else If myFontSize > 70 Then myFontSize = 70
            End If

            'Establish font Style
            myFontStyle = New Drawing.FontStyle
            myFontStyle = Drawing.FontStyle.Regular

            ' Only the value "1" turns a style on; FontStyle members are separate bits, so adding
            ' each one once works like combining them.
            If (Bold = "1") Then myFontStyle += Drawing.FontStyle.Bold
            If (Italic = "1") Then myFontStyle += Drawing.FontStyle.Italic
            If (UnderLine = "1") Then myFontStyle += Drawing.FontStyle.Underline
            If (Strikeout = "1") Then myFontStyle += Drawing.FontStyle.Strikeout

            FirstX = 0
            ' Horizontal text with no Left starts at 0 and takes its Y from mNextTextLoc; vertical
            ' text with no Left takes its X from mNextTextLoc and starts with Y at 0.
            If IsNumeric(Left) Then
                FirstX = CInt(Left)
            Else
                If (myFormat.FormatFlags And Drawing.StringFormatFlags.DirectionVertical) = Drawing.StringFormatFlags.DirectionVertical Then
                    FirstX = mNextTextLoc
                Else
                    FirstX = 0
                End If
            End If

            If IsNumeric(Top) Then
                FirstY = CInt(Top)
            Else
                If (myFormat.FormatFlags And Drawing.StringFormatFlags.DirectionVertical) <> Drawing.StringFormatFlags.DirectionVertical Then
                    FirstY = mNextTextLoc
                Else
                    FirstY = 0
                End If
            End If

            Try
                ' Falls back to Arial in the same size and style, and then to Arial 10 regular, so
                ' a bad font name or an unusable size still prints something.
                TheFont = New Drawing.Font(FontName, myFontSize, myFontStyle)
            Catch ex As Exception
                Try
                    'Use Arial if FontName has problems
                    TheFont = New Drawing.Font("Arial", myFontSize, myFontStyle)
                Catch ex2 As Exception
                    'Use Arial 10 normal if myFontSize has problems
                    TheFont = New Drawing.Font("Arial", 10, Drawing.FontStyle.Regular)
                End Try
            End Try

            MyBrush = New Drawing.SolidBrush(ColorFromString(ColorName))
            Try
                g.DrawString(TextToPrint, TheFont, MyBrush, FirstX, FirstY, myFormat)
            Finally
                If Not MyBrush Is Nothing Then
                    MyBrush.Dispose()
                End If
            End Try

            ' Line spacing of the font in the units of g; it drives the advance whether or not the
            ' text wrapped.
            myHeight = TheFont.GetHeight(g)
            ' Example: height 16, percent 0.25 and hundredths 2 with Top 100 give padding 4, so
            ' the next line starts at 100 + 16 + 2 + 4 = 122.
            myPadding = CInt(mLinePaddingPercent * myHeight)   'get percent padding based on vertical
            If (myFormat.FormatFlags And Drawing.StringFormatFlags.DirectionVertical) = Drawing.StringFormatFlags.DirectionVertical Then
                ' Vertical lines flow right to left, so the next column moves to a smaller X by
                ' the same amount.
                mNextTextLoc = FirstX - (CInt(myHeight) + mLinePaddingHundredths + myPadding)
            Else
                mNextTextLoc = FirstY + (CInt(myHeight) + mLinePaddingHundredths + myPadding)
            End If

        Catch ex As Exception
            ' Reports the error instead of rethrowing it, so ProcessBuffer goes on with the next
            ' row.
            GarreFenDlg.ShowError("An error occurred in PrintText.", ex)
        Finally
            ' The Nothing checks cover failures that happen before the format or the font has been
            ' created.
            If Not myFormat Is Nothing Then
                myFormat.Dispose()
                myFormat = Nothing
            End If
            If Not TheFont Is Nothing Then
                TheFont.Dispose()
                TheFont = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Filled rectangle; position defaults to 0,0 and size to 100 by 100 when values are not
    ''' numeric.
    ''' </summary>
    Private Sub PrintRectangle(ByVal g As Drawing.Graphics, ByVal Left As String, ByVal Top As String, ByVal Width As String, ByVal Height As String, ByVal ColorName As String)
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim H As Integer
        Dim MyBrush As Drawing.SolidBrush

        Try
            Y = 0
            If IsNumeric(Top) Then Y = CInt(Top)

            X = 0
            If IsNumeric(Left) Then X = CInt(Left)

            W = 100
            If IsNumeric(Width) Then W = CInt(Width)

            H = 100
            If IsNumeric(Height) Then H = CInt(Height)

            MyBrush = New Drawing.SolidBrush(ColorFromString(ColorName))
            Try
                g.FillRectangle(MyBrush, X, Y, W, H)
            Finally
                If Not MyBrush Is Nothing Then
                    MyBrush.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintRectangle.", ex)
        Finally
            'nothing to clean up
        End Try
    End Sub

    ''' <summary>
    ''' Line from (Left, Top) straight down to (Left, Bottom); a missing Bottom is 0, so the line
    ''' then runs to the top margin edge. This does not change mNextTextLoc.
    ''' </summary>
    Private Sub PrintVerticalLine(ByVal g As Drawing.Graphics, ByVal Left As String, ByVal Top As String, ByVal Bottom As String, ByVal LineThickness As String, ByVal ColorName As String)
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim Thickness As Integer
        Dim myPen As Drawing.Pen

        Try
            If IsNumeric(Left) Then
                X1 = CInt(Left)
            Else 'default
                X1 = 0
            End If

            Y1 = 0
            If IsNumeric(Top) Then Y1 = CInt(Top)

            If IsNumeric(Bottom) Then
                Y2 = CInt(Bottom)
            Else
                Y2 = 0
            End If

            Thickness = 1
            If IsNumeric(LineThickness) Then Thickness = CInt(LineThickness)

            myPen = New Drawing.Pen(ColorFromString(ColorName), Thickness)
            Try
                g.DrawLine(myPen, X1, Y1, X1, Y2)
            Finally
                If Not myPen Is Nothing Then
                    myPen.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintVerticalLine.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A missing Top uses mNextTextLoc, so a rule can follow flowing text; a missing Right is 0, so
    ''' such a line runs back to the left margin.
    ''' </summary>
    Private Sub PrintHorizontalLine(ByVal g As Drawing.Graphics, ByVal Left As String, ByVal Top As String, ByVal Right As String, ByVal LineThickness As String, ByVal ColorName As String)
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Thickness As Integer
        Dim myPen As Drawing.Pen

        Try
            Y1 = 0
            If IsNumeric(Top) Then
                Y1 = CInt(Top)
            Else 'default to the next text location
                Y1 = mNextTextLoc
            End If

            X1 = 0
            If IsNumeric(Left) Then X1 = CInt(Left)

            X2 = 0
            If IsNumeric(Right) Then X2 = CInt(Right)

            Thickness = 1
            If IsNumeric(LineThickness) Then Thickness = CInt(LineThickness)

            myPen = New Drawing.Pen(ColorFromString(ColorName), Thickness)

            Try
                g.DrawLine(myPen, X1, Y1, X2, Y1)

                ' Moves the flow position below the rule; for example, Y1 122, thickness 2,
                ' percent 0.5 (padding 1) and hundredths 0 give 122 + 3 = 125.
                Dim myPadding As Integer = CInt(mLinePaddingPercent * Thickness)   'get percent padding based on line thickness
                mNextTextLoc = Y1 + (Thickness + mLinePaddingHundredths + myPadding)

            Finally
                If Not myPen Is Nothing Then
                    myPen.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintHorizontalLine.", ex)
        Finally
        End Try
    End Sub

    'Box:  xstart, ystart, xlength, ylength, linethickness, color  <- x and y are top-left corner, X to the right and Y going down
    Private Sub PrintBox(ByVal g As Drawing.Graphics, ByVal Left As String, ByVal Top As String, ByVal Width As String, ByVal Height As String, ByVal LineThickness As String, ByVal ColorName As String)
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim H As Integer
        Dim Thickness As Integer
        Dim MyPen As Drawing.Pen

        Try
            Y = 0
            If IsNumeric(Top) Then Y = CInt(Top)

            If IsNumeric(Left) Then
                X = CInt(Left)
            Else 'default
                X = 0
            End If

            If IsNumeric(Width) Then
                W = CInt(Width)
            Else 'default
                W = 100
            End If

            If IsNumeric(Height) Then
                H = CInt(Height)
            Else
                H = 100
            End If

            Thickness = 1
            If IsNumeric(LineThickness) Then Thickness = CInt(LineThickness)

            MyPen = New Drawing.Pen(ColorFromString(ColorName), Thickness)
            Try
                g.DrawRectangle(MyPen, X, Y, W, H)
            Finally
                If Not MyPen Is Nothing Then
                    MyPen.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintBox.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Draws text laid out inside a rectangle, where wrapping and trimming follow the format flags.
    ''' It neither reads nor changes mNextTextLoc, so it does not take part in line flow.
    ''' </summary>
    Private Sub PrintDrawText(ByVal g As Drawing.Graphics, ByVal FontName As String, ByVal FontSize As String, ByVal TextToPrint As String, ByVal Bold As String, ByVal Italic As String, ByVal UnderLine As String, ByVal Strikeout As String, ByVal Left As String, ByVal Top As String, ByVal Width As String, ByVal Height As String, ByVal ColorName As String, ByVal FormatFlags As String)
        Dim TheFont As Drawing.Font
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim H As Integer
        Dim myFontSize As Single
        Dim myFontStyle As Drawing.FontStyle
        Dim MyBrush As Drawing.SolidBrush
        Dim MyRect As Drawing.RectangleF

        Try
            myFontSize = 10
            If (FontSize.Length > 0) AndAlso IsNumeric(FontSize) Then
                myFontSize = CSng(FontSize)
                ' Uses the same 3 to 70 size limit and the same font fallbacks as PrintText.
                If myFontSize < 3 Then myFontSize = 3 Else If myFontSize > 70 Then myFontSize = 70
            End If

            'Establish Font Style
            myFontStyle = New Drawing.FontStyle
            myFontStyle = Drawing.FontStyle.Regular

            If (Bold = "1") Then myFontStyle += Drawing.FontStyle.Bold
            If (Italic = "1") Then myFontStyle += Drawing.FontStyle.Italic
            If (UnderLine = "1") Then myFontStyle += Drawing.FontStyle.Underline
            If (Strikeout = "1") Then myFontStyle += Drawing.FontStyle.Strikeout

            X = 0
            If IsNumeric(Left) Then X = CInt(Left)

            Y = 0
            If IsNumeric(Top) Then Y = CInt(Top)

            W = 100
            If IsNumeric(Width) Then W = CInt(Width)

            H = 100
            If IsNumeric(Height) Then H = CInt(Height)

            Try
                TheFont = New Drawing.Font(FontName, myFontSize, myFontStyle)
            Catch ex As Exception
                Try
                    'Use Arial if FontName has problems
                    TheFont = New Drawing.Font("Arial", myFontSize, myFontStyle)
                Catch ex2 As Exception
                    'Use Arial 10 normal if myFontSize has problems
                    TheFont = New Drawing.Font("Arial", 10, Drawing.FontStyle.Regular)
                End Try
            End Try

            MyBrush = New Drawing.SolidBrush(ColorFromString(ColorName))
            Try
                MyRect = New Drawing.RectangleF(X, Y, W, H)
                ' The Using block releases the StringFormat that StringFormatFromString hands
                ' over.
                Using myFormat As Drawing.StringFormat = StringFormatFromString(FormatFlags)
                    g.DrawString(TextToPrint, TheFont, MyBrush, MyRect, myFormat)
                End Using
            Finally
                If Not MyBrush Is Nothing Then
                    MyBrush.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintDrawText.", ex)
        Finally
            If Not TheFont Is Nothing Then
                TheFont.Dispose()
                TheFont = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a colour name, a single integer or HEX-prefixed ARGB value, "alpha,name", "r,g,b" or
    ''' "a,r,g,b". An empty string, more than four parts or any conversion error, such as a part
    ''' outside 0 to 255, gives black.
    ''' </summary>
    Private Function ColorFromString(ByVal ColorNameString As String) As Drawing.Color
        Dim myColor As Drawing.Color = Drawing.Color.Black
        Dim AlphaChannel As Integer
        Dim ColorList() As String

        Try
            If ColorNameString.Length > 0 Then
                ColorList = ColorNameString.Split(","c)
                ' The first part is converted before the count is checked; it becomes a name or
                ' the red part depending on the case below, and a name converts to 0 without being
                ' used as a number.
                AlphaChannel = ConvertToInteger(ColorList(0))
                Select Case ColorList.Length - 1
                    Case 0 'single ARGB value or color name
                        If ColorList(0).ToUpper.StartsWith("HEX") OrElse IsNumeric(ColorList(0)) Then
                            ' Example: "HEXFF0000FF" parses to one 32-bit ARGB value with alpha FF
                            ' and blue FF, giving opaque blue.
                            myColor = Drawing.Color.FromArgb(AlphaChannel)
                        Else
                            myColor = Drawing.Color.FromName(ColorList(0))
                        End If
                    Case 1 'alpha and color name
                        myColor = Drawing.Color.FromArgb(AlphaChannel, Drawing.Color.FromName(ColorList(1)))
                    Case 2 'Integer color Parts
                        ' The three-integer FromArgb overload reads its arguments as red, green
                        ' and blue, so with three parts the first part is red and the colour is
                        ' opaque.
                        myColor = Drawing.Color.FromArgb(AlphaChannel, ConvertToInteger(ColorList(1)), ConvertToInteger(ColorList(2)))
                    Case 3 'Integer color parts with alpha
                        myColor = Drawing.Color.FromArgb(AlphaChannel, ConvertToInteger(ColorList(1)), ConvertToInteger(ColorList(2)), ConvertToInteger(ColorList(3)))
                    Case Else
                        myColor = Drawing.Color.Black
                End Select
            Else
                myColor = Drawing.Color.Black
            End If
        Catch ex As Exception
            myColor = Drawing.Color.Black
        End Try
        Return myColor
    End Function

    ''' <summary>
    ''' "HEX" in any letter case followed by hex digits is read as hexadecimal, so "hex1F" gives 31;
    ''' "HEX" on its own, text that is not numeric or any parse failure gives 0, and numeric text is
    ''' converted with CInt.
    ''' </summary>
    Private Function ConvertToInteger(ByVal strValue As String) As Integer
        Dim ReturnVal As Integer

        Try
            If strValue.ToUpper.StartsWith("HEX") Then
                If strValue.Length > 3 Then
                    ReturnVal = Integer.Parse(strValue.Substring(3), Globalization.NumberStyles.HexNumber)
                Else
                    ReturnVal = 0
                End If
            ElseIf IsNumeric(strValue) Then
                ReturnVal = CInt(strValue)
            Else
                ReturnVal = 0
            End If
        Catch ex As Exception
            ReturnVal = 0
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Reads comma-separated tokens without regard to letter case and ignores unknown ones; an
    ''' empty string gives a default format. The caller owns the returned object and has to dispose
    ''' it, as both callers do.
    ''' </summary>
    Private Function StringFormatFromString(ByVal StringFormatString As String) As Drawing.StringFormat
        Dim myStringFormat As New Drawing.StringFormat
        Dim StringFormatArray() As String

        StringFormatArray = Split(StringFormatString, ",")
        For Each CurrentFormat As String In StringFormatArray
            CurrentFormat = CurrentFormat.Trim.ToUpper
            With myStringFormat
                Select Case CurrentFormat
                    Case "HALIGNLEFT"
                        .Alignment = Drawing.StringAlignment.Near
                    Case "HALIGNCENTER"
                        .Alignment = Drawing.StringAlignment.Center
                    Case "HALIGNRIGHT"
                        .Alignment = Drawing.StringAlignment.Far

                    ' VALIGN tokens set LineAlignment, which places the text across lines, while
                    ' the HALIGN tokens above set alignment along the line.
                    Case "VALIGNLEFT"
                        .LineAlignment = Drawing.StringAlignment.Near
                    Case "VALIGNCENTER"
                        .LineAlignment = Drawing.StringAlignment.Center
                    Case "VALIGNRIGHT"
                        .LineAlignment = Drawing.StringAlignment.Far

                    Case "STRIMCHAR"
                        .Trimming = Drawing.StringTrimming.Character
                    Case "STRIMELLIPSISCHAR"
                        .Trimming = Drawing.StringTrimming.EllipsisCharacter
                    Case "STRIMELLIPSISPATH"
                        .Trimming = Drawing.StringTrimming.EllipsisPath
                    Case "STRIMELLIPSISWORD"
                        .Trimming = Drawing.StringTrimming.EllipsisWord
                    Case "STRIMNONE"
                        .Trimming = Drawing.StringTrimming.None
                    Case "STRIMWORD"
                        .Trimming = Drawing.StringTrimming.Word

                    Case "RIGHTTOLEFT"
                        ' Each flag token listed once adds its own bit to FormatFlags.
                        .FormatFlags += Drawing.StringFormatFlags.DirectionRightToLeft
                    Case "VERTICAL"
                        ' Besides turning the text, VERTICAL makes PrintText flow along X by way
                        ' of mNextTextLoc.
                        .FormatFlags += Drawing.StringFormatFlags.DirectionVertical
                    Case "FORMATCONTROL"
                        .FormatFlags += Drawing.StringFormatFlags.DisplayFormatControl
                    Case "FITBLACKBOX"
                        .FormatFlags += Drawing.StringFormatFlags.FitBlackBox
                    Case "LINELIMIT"
                        .FormatFlags += Drawing.StringFormatFlags.LineLimit
                    Case "NOCLIP"
                        .FormatFlags += Drawing.StringFormatFlags.NoClip
                    Case "NOFONTFALLBACK"
                        .FormatFlags += Drawing.StringFormatFlags.NoFontFallback
                    Case "NOWRAP"
                        .FormatFlags += Drawing.StringFormatFlags.NoWrap
                    Case Else
                        'Do Nothing
                End Select
            End With
        Next

        Return myStringFormat
    End Function

    ''' <summary>
    ''' Loads the image file on every call, rotates or flips it if asked, and scales it into the W
    ''' by H box, which defaults to 100 by 100.
    ''' </summary>
    Private Sub PrintImage(ByVal g As Drawing.Graphics, ByVal ImageFileName As String, ByVal Left As String, ByVal Top As String, ByVal ImageWidth As String, ByVal ImageHeight As String, ByVal RotateFlipType As String)
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim H As Integer
        Dim imgRotate As Drawing.RotateFlipType
        Dim myImage As Drawing.Image

        Try
            Y = 0
            If IsNumeric(Top) Then Y = CInt(Top)

            X = 0
            If IsNumeric(Left) Then X = CInt(Left)

            W = 100
            If IsNumeric(ImageWidth) Then W = CInt(ImageWidth)

            H = 100
            If IsNumeric(ImageHeight) Then H = CInt(ImageHeight)

            imgRotate = Drawing.RotateFlipType.RotateNoneFlipNone
            If RotateFlipType.Length > 0 Then
                Try
                    ' Enum.Parse accepts a member name such as Rotate90FlipNone or its numeric
                    ' text; anything it rejects leaves the image unrotated.
                    imgRotate = CInt([Enum].Parse(GetType(Drawing.RotateFlipType), RotateFlipType))
                Catch ex As Exception
                    imgRotate = Drawing.RotateFlipType.RotateNoneFlipNone
                End Try
            End If

            ' A missing or unreadable file throws here and is reported by the outer handler, so
            ' nothing is drawn for this row.
            myImage = Drawing.Image.FromFile(ImageFileName)
            Try
                If imgRotate <> Drawing.RotateFlipType.RotateNoneFlipNone Then
                    ' The rotation is applied before drawing, so W and H describe the box for the
                    ' image after it has been rotated.
                    myImage.RotateFlip(imgRotate)
                End If

                g.DrawImage(myImage, X, Y, W, H)
            Finally
                If Not myImage Is Nothing Then
                    myImage.Dispose()
                End If
            End Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in PrintImage.", ex)
        Finally
        End Try
    End Sub

End Class
