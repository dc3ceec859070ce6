' Wraps the pivot control mPCX, gives it fixed styling, and offers file, print, export and
' full-screen operations to the form that contains it. The first instance writes a temporary
' key=value language file and loads it into its pivot control, and a shared counter stops later
' instances from repeating this. Map and cube loads set mblnLoading so that the control's
' OnMapChange event does not mark the map changed. Any other map change sets mblnChanged and
' raises OnMapChanged, and the flag stays set until the next load or save. ExportToDRADEREXReport
' walks the visible grid cells and writes a paged, column-aligned text report with drawing
' commands between its lines.
Option Strict On
Imports System.IO
Imports System.CodeDom.Compiler
Imports AxPivotCubeXLib
Imports PivotCubeXLib

''' <summary>
''' Toolbox entry for the control; its icon is the embedded resource Cube.ICO, resolved relative to
''' this type.
''' </summary>
<ToolboxBitmap(GetType(DRADEREXCubeControl), "Cube.ICO")> _
Public Class DRADEREXCubeControl

    ''' <summary>
    ''' Builds the designer components, applies the fixed colour and grid settings, then, for the
    ''' first instance only, creates the language file and loads it; any failure in that step is
    ''' swallowed so construction still succeeds.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        InitializeProperties()

        ' Only the instance that finds the counter at zero writes the language file, and
        ' LoadLanguageFile loads it into that instance's mPCX alone; later instances skip both
        ' steps.
        SyncLock Me
            If mintNoOfControls = 0 Then
                Try
                    DRADEREXCubeControl.CreateLanguageFile()
                    LoadLanguageFile(DRADEREXCubeControl.mstrLanguageFileName)
                Catch ex As Exception
                End Try
            End If
            ' The count rises even when creating or loading the language file failed, so no later
            ' instance tries again.
            mintNoOfControls += 1
        End SyncLock
    End Sub

    Private mblnDisposed As Boolean = False
    Private mCubeToolbar As CubeToolbar
    Private mfrmFullScreen As FullScreenForm
    Private mblnShowingFullScreen As Boolean = False
    ''' <summary>
    ''' Set by LoadMap and LoadCube for the length of a load so that mPCX_OnMapChange ignores the
    ''' changes the load causes.
    ''' </summary>
    Private mblnLoading As Boolean = False
    ''' <summary>
    ''' Set by map changes made outside a load and cleared by a successful load or save; read
    ''' through MapChanged.
    ''' </summary>
    Private mblnChanged As Boolean = False

    ''' <summary>
    ''' Moves the live mCubePanel into a borderless, maximized modal form and puts it back when that
    ''' form closes. BackColor, Dock and BorderStyle are saved before they change and restored
    ''' afterwards, and ShowingFullScreen is true only while the dialog is open. Escape closes the
    ''' dialog through KeyEventHandler.
    ''' </summary>
    Public Sub ShowFullScreen()
        Dim frm As FullScreenForm
        frm = New FullScreenForm(mCubePanel)
        Try
            Dim fstyle As System.Windows.Forms.BorderStyle
            Dim clrBack As System.Drawing.Color
            Dim dckSaved As DockStyle

            frm.FormBorderStyle = FormBorderStyle.None
            frm.WindowState = FormWindowState.Maximized
            ' KeyPreview lets the form's KeyDown handler see Escape before the focused panel does.
            frm.KeyPreview = True
            clrBack = mCubePanel.BackColor
            mCubePanel.BackColor = Color.Black
            ' The panel is taken out of this control before it is added to the form; after
            ' ShowDialog returns, the reverse pair puts it back here.
            Me.Controls.Remove(mCubePanel)
            frm.Controls.Add(mCubePanel)
            dckSaved = mCubePanel.Dock
            mCubePanel.Dock = DockStyle.Fill
            ' While this is set, FullScreenFormObject returns the form; it is cleared once the
            ' dialog closes.
            mfrmFullScreen = frm
            AddHandler frm.KeyDown, AddressOf KeyEventHandler
            fstyle = mCubePanel.BorderStyle
            mCubePanel.BorderStyle = BorderStyle.None
            mCubePanel.ShowingFullScreen = True
            ' ShowDialog blocks until the form closes, so every line below it is the restore path.
            frm.ShowDialog()
            mCubePanel.ShowingFullScreen = False
            mCubePanel.BorderStyle = fstyle
            RemoveHandler frm.KeyDown, AddressOf KeyEventHandler
            mfrmFullScreen = Nothing

            mCubePanel.Dock = dckSaved
            frm.Controls.Remove(mCubePanel)
            Me.Controls.Add(mCubePanel)
            mCubePanel.BackColor = clrBack

            mCubePanel.Focus()
        Finally
            ' The modal form is disposed whether or not the body threw, because a form shown with
            ' ShowDialog is hidden, not disposed, when it closes.
            If Not frm Is Nothing Then frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Minimal host form for full-screen mode; it keeps the panel it was given so that focus can
    ''' move there when the form loads and keyboard input reaches the grid at once.
    ''' </summary>
    Private Class FullScreenForm
        Inherits System.Windows.Forms.Form
        Private mctl As CubePanel

        Sub New(ByVal ctl As CubePanel)
            mctl = ctl
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            mctl.Focus()
        End Sub
    End Class

    ''' <summary>
    ''' Returns the full-screen form while the ShowFullScreen dialog is open, otherwise Nothing.
    ''' </summary>
    Friend ReadOnly Property FullScreenFormObject() As Form
        Get
            Return mfrmFullScreen
        End Get
    End Property

    ''' <summary>
    ''' Attached only to the full-screen form. Escape is marked handled and closes that form, which
    ''' ends ShowDialog in ShowFullScreen; all other keys pass through untouched.
    ''' </summary>
    Private Sub KeyEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Dim frm As Form = CType(sender, Form)
            frm.Close()
        End If
    End Sub

    ''' <summary>
    ''' File dialog filters in description|pattern form, one for cube files and one for cube view
    ''' files.
    ''' </summary>
    Public Shared DRADEREXCubeFilter As String = "DRADEREX Cube File (*.yac)|*.yac"
    Public Shared DRADEREXCubeViewFilter As String = "DRADEREX Cube View File (*.zcd)|*.zcd"
    ''' <summary>
    ''' Writes the current grid as a fixed-width text report. Each column is as wide as the longest
    ''' trimmed text in that grid column, with one space between columns. A page holds about 50
    ''' counted lines and repeats the heading rows, the format line and a blank line. A drawing
    ''' command, placed by column offset and line number, may follow each data line. A report wider
    ''' than 270 print positions is rejected before any file exists, and a failure while writing
    ''' deletes the partial file.
    ''' </summary>
    Public Sub ExportToDRADEREXReport(ByVal strExportFileName As String)

        Dim sw As StreamWriter
        Dim ex As Exception
        Dim intBlankRows As Integer
        ' Starting one past the page size forces the headings to be written before the first data
        ' row.
        Dim intLineNo As Integer = 50 + 1
        Dim intLastOutputCol As Integer
        Dim strDRADEREXReport As String
        Dim blnEmpty As Boolean
        Dim blnShowGrid As Boolean
        Dim strFormatLine As String
        Dim intLinesPerPage As Integer = 50
        Dim intLength As Integer
        Dim intRepColWidth As Integer
        Dim intLeadSpaces As Integer
        Dim intTrailSpaces As Integer
        Dim strDateTime As String
        Dim intColIndexes() As Integer
        Dim intFirstCell As Integer
        Dim intRow As Integer
        Dim intCheckRow As Integer
        Dim intDash As Integer
        Dim intLastRowLevel As Integer
        Dim intTableRepColIndex As Integer
        Dim intRepCol As Integer
        Dim intActualIndex As Integer
        Dim intLastColLevel As Integer
        Dim intCell As Integer
        Dim intLastDataRow As Integer
        Dim intLastDataCol As Integer
        Dim intMaxColChars() As Integer
        Dim intFixedLevels As Integer

        ' Grid rows 0 through intFixedLevels (ColumnLevelCount + 1) are heading rows and data
        ' starts after them, while grid columns 0 through intLastRowLevel hold row-level headers.
        ' With 2 column levels, rows 0 to 3 are headings and data starts at row 4.
        intLastColLevel = mPCX.MapIntf.ColumnLevelCount - 1
        intFixedLevels = 2 + intLastColLevel
        intLastRowLevel = mPCX.MapIntf.RowLevelCount - 1
        ' With no row levels intLastRowLevel is -1, so every column is treated as a column heading
        ' and intFirstCell is clamped to 0.
        If intLastRowLevel < 0 Then
            intFirstCell = 0
        Else
            intFirstCell = intLastRowLevel
        End If
        intLastDataRow = mPCX.Grid.RowCount - 1
        intLastDataCol = mPCX.Grid.ColumnCount - 1
        ' Both arrays get one spare slot past the last grid column; only indexes 0 to
        ' intLastDataCol are filled.
        ReDim intMaxColChars(intLastDataCol + 1)
        ReDim intColIndexes(intLastDataCol + 1)
        ' Grid.Cells is indexed column first, then row; every cell, headings included, can widen
        ' its column.
        For intRow = 0 To intLastDataRow
            For intCell = 0 To intLastDataCol
                intLength = Len(Trim(mPCX.Grid.Cells(intCell, intRow)))
                If intLength > intMaxColChars(intCell) Then intMaxColChars(intCell) = intLength
            Next intCell
        Next intRow

        ' Provide one space between columns  and initialize array of column indexes.
        intRepColWidth = 1
        ' intColIndexes holds each column's 1-based starting print position, not counting the
        ' two-character line prefix. Widths 5, 3 and 7 give starts 1, 7 and 11, and intRepColWidth
        ' reaches 19 before the next adjustment.
        For intCell = 0 To intLastDataCol
            intColIndexes(intCell) = intRepColWidth
            intRepColWidth = intRepColWidth + intMaxColChars(intCell) + 1
        Next
        ' With the widths above this gives 17, the position of the last character of the last
        ' column.
        intRepColWidth = intRepColWidth - 2 ' Last one does not need 2 trailing spaces

        ' The check comes before the file is created, so an over-wide grid leaves no output file
        ' behind.
        If intRepColWidth > 270 Then
            Throw New Exception("The report is too wide.  It would have " & intRepColWidth & _
             " printer columns.  The maximum is 270.  Reduce the number of columns and try again.")
        End If

        ' Every column except the last adds a run of spaces as wide as the column followed by a c
        ' marker, so each marker lands on the separator after its column. Widths 5 and 3 ahead of
        ' a last column append five spaces, c, three spaces, c.
        strFormatLine = "`ENDHEAD   SU  001020 001020  001       "
        For intCell = 0 To intLastDataCol - 1
            strDRADEREXReport = ""
            For intTableRepColIndex = 1 To intMaxColChars(intCell)
                strDRADEREXReport = strDRADEREXReport & " "
            Next
            strFormatLine = strFormatLine & strDRADEREXReport & "c"
        Next intCell

        Try
            ' Passing False overwrites any existing file instead of appending to it.
            sw = New StreamWriter(strExportFileName, False)

            ' The run time is captured once, so every page header shows the same value.
            strDateTime = Format(Now(), "General Date")

            ' Only grid rows below the heading rows become data lines; the heading rows are
            ' rewritten from the top of the grid on every page.
            For intRow = intFixedLevels + 1 To intLastDataRow

                ' intLineNo counts lines written on the current page, not counting drawing-command
                ' lines; once it passes intLinesPerPage a new heading block starts.
                If intLineNo > intLinesPerPage Then

                    ' Print the headings
                    sw.WriteLine("PGAMS Cube Report")
                    sw.WriteLine("01Run " & strDateTime)
                    sw.WriteLine()
                    ' The title line, the run line and the blank line are the first three lines of
                    ' a page.
                    intLineNo = 3
                    ' One output line per heading row, from row 0 to intFixedLevels inclusive.
                    For intCell = 0 To intFixedLevels
                        sw.Write("01")
                        For intTableRepColIndex = 0 To intLastDataCol
                            strDRADEREXReport = Trim(mPCX.Grid.Cells(intTableRepColIndex, intCell))
                            ' Columns to the right of the row-level columns carry column headings,
                            ' which may span several grid columns.
                            If intTableRepColIndex > intLastRowLevel Then
                                ' Column heading - span it over the following blank heading cells
                                intLength = intMaxColChars(intTableRepColIndex)
                                intBlankRows = 0
                                ' A following column joins the span only while its cells in every
                                ' heading row from 0 down to the current one are blank, so a label
                                ' stops spanning where a higher heading level has text.
                                For intRepCol = intTableRepColIndex + 1 To intLastDataCol
                                    blnEmpty = True
                                    For intCheckRow = 0 To intCell
                                        If Trim(mPCX.Grid.Cells(intRepCol, intCheckRow)) <> "" Then
                                            blnEmpty = False
                                            Exit For
                                        End If
                                    Next
                                    If Not blnEmpty Then Exit For
                                    intLength = intLength + intMaxColChars(intRepCol)
                                    intBlankRows = intBlankRows + 1
                                Next intRepCol
                                ' The span is the sum of the spanned widths plus one joining space
                                ' for each extra column; two 6-wide columns give 13.
                                intLength = intLength + intBlankRows   ' joining spaces in between the spanned columns
                                ' A blank heading cell is printed as All.
                                If strDRADEREXReport = "" Then
                                    strDRADEREXReport = "All"
                                End If
                                ' Math.Max keeps the padding at zero when the label is longer than
                                ' its columns.
                                intLeadSpaces = Math.Max(0, intLength - Len(strDRADEREXReport))
                                ' A single-column heading is right-justified. A spanned heading is
                                ' centred between asterisks, padded with dashes, and keeps the
                                ' same total width plus its trailing space.
                                If intBlankRows = 0 Then
                                    sw.Write(Space(intLeadSpaces) & strDRADEREXReport & " ")
                                Else
                                    ' For a 13-wide span with the label Sales, intLeadSpaces is 8
                                    ' and the left half is 4, giving *---Sales---* and a space: 14
                                    ' characters, the span width plus its separator.
                                    intActualIndex = intLeadSpaces \ 2
                                    sw.Write("*")
                                    For intDash = 2 To intActualIndex
                                        sw.Write("-")
                                    Next
                                    sw.Write(strDRADEREXReport)
                                    intTrailSpaces = intLeadSpaces - intActualIndex
                                    For intDash = 1 To intTrailSpaces - 1
                                        sw.Write("-")
                                    Next
                                    sw.Write("* ")
                                    ' The For loop's Next adds one, so work resumes at intRepCol,
                                    ' the first column that was not blank, or the loop ends when
                                    ' the span reached the last column.
                                    intTableRepColIndex = intRepCol - 1   ' Skip ahead for next column
                                End If
                            Else
                                ' Row level headings
                                intLength = Len(strDRADEREXReport)
                                ' Row-level header columns are left-justified and padded to the
                                ' column width.
                                intActualIndex = intMaxColChars(intTableRepColIndex) - intLength
                                sw.Write(strDRADEREXReport & Space(intActualIndex) & " ")
                            End If
                        Next intTableRepColIndex
                        sw.WriteLine()
                        intLineNo = intLineNo + 1
                    Next intCell

                    ' Print the underlines and cell templates
                    sw.WriteLine("01" & strFormatLine)
                    ' The format line and this blank line add two more counted lines.
                    sw.WriteLine("01")
                    intLineNo = intLineNo + 2
                    ' Reset so that the first data row under fresh headings does not draw a
                    ' separator line above itself.
                    blnShowGrid = False
                End If

                ' Set up box drawing parameters with innocuous default values
                intLastOutputCol = intLastDataCol

                sw.Write("01")  ' Leave space for carriage control character
                For intCell = 0 To intLastDataCol
                    strDRADEREXReport = Trim(mPCX.Grid.Cells(intCell, intRow))
                    intBlankRows = intMaxColChars(intCell) - Len(strDRADEREXReport)
                    ' Data columns are right-justified and row-level columns left-justified, each
                    ' padded to its computed width and followed by one space.
                    If intCell > intLastRowLevel Then
                        ' Other data must be right-justified - no embedded blanks there yet
                        sw.Write(Space(intBlankRows) & strDRADEREXReport & " ")
                    Else
                        sw.Write(strDRADEREXReport & Space(intBlankRows) & " ")
                        ' Only deal with the lowest visible level
                        ' (even if a non-visible one has a later sort sequence)
                        If intCell < intLastRowLevel Then
                            ' Only the higher row levels are checked, never the lowest one at
                            ' intLastRowLevel. The rightmost non-blank one sets where the box
                            ' starts, so a row with text at a higher row level gets a box from
                            ' that column to the right edge of the report.
                            If strDRADEREXReport <> "" Then intLastOutputCol = intCell
                        End If
                    End If
                Next intCell
                sw.WriteLine()
                ' Draw the box on our output - maximum size just goes over blank rows
                ' if we are on the last column, DRAWBOX doesn't get you past the end of the
                ' grid - DRAWLINE is used instead
                If intLastOutputCol < intLastDataCol Then
                    sw.Write("00`DRAWBOX   ")
                    sw.Write("T")
                    sw.Write(Format(intColIndexes(intLastOutputCol), "000"))
                    sw.Write(Format(intLineNo, "000"))
                    sw.Write(Format(intRepColWidth, "000"))
                    sw.Write(Format(intLineNo, "000"))
                    sw.Write("1313  ")
                    sw.Write("00`SHADE     ")
                    sw.Write(Format(intColIndexes(intLastOutputCol), "000"))
                    sw.Write(Format(intLineNo, "000"))
                    sw.Write(Format(intRepColWidth, "000"))
                    sw.Write(Format(intLineNo, "000"))
                    sw.WriteLine("131310")
                Else
                    ' A line is drawn on the previous line number, starting at the first row-level
                    ' column, for each row with only lowest-level text except the first data row
                    ' after a heading block. Rows that get a box leave blnShowGrid unchanged.
                    If blnShowGrid Then
                        sw.Write("00`DRAWLINE  ")
                        sw.Write("T")
                        sw.Write(Format(intColIndexes(intFirstCell), "000"))
                        sw.Write(Format(intLineNo - 1, "000"))
                        sw.Write(Format(intRepColWidth, "000"))
                        sw.Write(Format(intLineNo - 1, "000"))
                        sw.WriteLine("313")
                    End If
                    blnShowGrid = True
                End If
                ' Only the data line is counted; drawing-command lines are not.
                intLineNo = intLineNo + 1
            Next intRow
        Catch exex As Exception
            ' The exception is kept so that the Finally block deletes the partial file before the
            ' error propagates.
            ex = exex
            Throw ex
        Finally
            ' If the StreamWriter could not be created, sw is Nothing and nothing is closed or
            ' deleted.
            If Not sw Is Nothing Then
                sw.Flush()
                sw.Close()
                If Not ex Is Nothing Then
                    Try
                        File.Delete(strExportFileName)
                    Catch exDelete As Exception
                        ' do nothing
                    End Try
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the fixed look and behaviour of the pivot control: empty rows and columns hidden,
    ''' gradient toolbars, coloured headers and totals, black grid lines, and white backgrounds for
    ''' positive, negative and zero cells. Colours are first converted to the packed integer form
    ''' the control's Color properties take.
    ''' </summary>
    Private Sub InitializeProperties()
        ' These colours have alpha 0, but ColorToCOLORREF reads only red, green and blue, so the
        ' alpha has no effect.
        Dim clrLat As UInteger = ColorToCOLORREF(Color.FromArgb(0, 255, 245, 245))
        Dim clrLight As UInteger = ColorToCOLORREF(Color.FromArgb(0, 255, 255, 235))
        Dim clrDark As UInteger = ColorToCOLORREF(Color.FromArgb(0, 243, 254, 255))
        Dim clrMedium As UInteger = ColorToCOLORREF(Color.FromArgb(0, 183, 240, 255))
        Dim clrToolbarLight As UInteger = ColorToCOLORREF(Color.FromArgb(0, 234, 236, 238))
        Dim clrToolbarDark As UInteger = ColorToCOLORREF(Color.FromArgb(0, 219, 222, 227))
        Dim clrMeasureToolbarDark As UInteger = ColorToCOLORREF(Color.FromArgb(0, 234, 224, 215))
        Dim clrBlack As UInteger = ColorToCOLORREF(Color.Black)
        Dim clrWhite As UInteger = ColorToCOLORREF(Color.White)
        Dim clrMeasureToolbarMedium As UInteger = ColorToCOLORREF(Color.FromArgb(0, 224, 211, 197))

        With mPCX
            .MapIntf.AutoExpand = True
            .TopPanelVisible = False   ' disables chart display but keeps Cube/chart toggle buttons
            .HideEmptyColumns = True
            .HideEmptyRows = True
            With .DimToolBar
                .Options.Settings.Style = TxStyleType.gssGradient
                .Options.Settings.Color = clrToolbarLight
                .Options.ItemSettings.Style = TxStyleType.gssGradient
                .Options.ItemSettings.Color = clrToolbarDark
            End With
            With .ColToolBar
                .Options.Settings.Style = TxStyleType.gssGradient
                .Options.Settings.Color = clrToolbarLight
                .Options.ItemSettings.Style = TxStyleType.gssGradient
                .Options.ItemSettings.Color = clrToolbarDark
            End With
            With .RowToolBar
                .Options.Settings.Style = TxStyleType.gssGradient
                .Options.Settings.Color = clrToolbarLight
                .Options.ItemSettings.Style = TxStyleType.gssGradient
                .Options.ItemSettings.Color = clrToolbarDark
            End With
            With .MeasureToolBar
                .Options.Settings.Style = TxStyleType.gssGradient
                .Options.Settings.Color = clrMeasureToolbarDark
                .Options.ItemSettings.Style = TxStyleType.gssGradient
                .Options.ItemSettings.Color = clrMeasureToolbarMedium
            End With


            With .Grid
                .MaxColWidth = 500
                .FixedColWidth = 0
                .BorderStyle = TxActiveFormBorderStyle.bsNone
                With .Settings
                    With .ColumnHeader
                        .Style = TxStyleType.gssColor
                        .Color = clrDark
                    End With

                    With .RowHeader
                        .Style = TxStyleType.gssColor
                        .Color = clrDark
                    End With

                    With .Totals
                        .Style = TxStyleType.gssColor
                        .Color = clrLight
                    End With

                    With .Specific
                        .ColumnTotals = TxPivotGridTotalsType.gtRunTotals3
                        .RowTotals = TxPivotGridTotalsType.gtRunTotals3
                    End With

                    ' Subtotals stay enabled even when a group has only one member.
                    .Subtotals.DisableIfOnlyOne = False

                    With .Specific
                        .ChartDropDownInColumn = True
                        .ChartDropDownInView = True
                        .DoubleBuffering = True
                        .Lines = True
                        .LineColor = clrBlack

                        With .Background
                            .Style = TxStyleType.gssGradient
                        End With

                        With .Dimension
                            .Style = TxStyleType.gssGradient
                        End With
                    End With

                    With .Cells
                        .Focused.Style = TxStyleType.gssColor
                        .Focused.FontColor = clrBlack
                        .Focused.Color = clrMedium
                        .Selected.Style = TxStyleType.gssColor
                        .Selected.Color = clrMedium
                        .Sort.Style = TxStyleType.gssColor
                        .Sort.FontColor = clrBlack
                        .Sort.Color = clrLat
                        .Negative.Style = TxStyleType.gssColor
                        .Negative.Color = clrWhite
                        .Positive.Style = TxStyleType.gssColor
                        .Positive.Color = clrWhite
                        .Zero.Style = TxStyleType.gssColor
                        .Zero.Color = clrWhite
                        .Zero.FontColor = clrBlack
                    End With
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' Packs red into the low byte, green into the next byte and blue into the third, leaving the
    ''' top byte zero. RGB (183, 240, 255) gives 183 + 240*256 + 255*65536 = 16773303. The largest
    ''' possible result, 16777215, fits in both the Integer arithmetic and the UInteger.
    ''' </summary>
    Private Function ColorToCOLORREF(ByVal clr As Color) As UInteger
        ' Translate to little-endian form - least significant byte is red, most is blue.
        Dim lngColor As Long = CLng(clr.R + clr.G * 256 + clr.B * 65536)
        ColorToCOLORREF = Convert.ToUInt32(lngColor)
    End Function

    ''' <summary>
    ''' mblnLoading is set around MapLoad so that the OnMapChange events it raises do not mark the
    ''' map changed. The flag is cleared in Finally even when the load fails, and the exception is
    ''' rethrown unchanged.
    ''' </summary>
    Public Sub LoadMap(ByVal strMapFileName As String)
        Try
            mblnLoading = True
            mPCX.MapLoad(strMapFileName)
            ' This line is reached only after a successful load, so a failed load keeps the
            ' previous changed state.
            mblnChanged = False
        Catch ex As Exception
            Throw
        Finally
            mblnLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' The changed flag is cleared only if MapSave returns without throwing.
    ''' </summary>
    Public Sub SaveMap(ByVal strMapFileName As String)
        mPCX.MapSave(strMapFileName)
        mblnChanged = False
    End Sub

    Public Sub SendToExcel()
        mPCX.ExportToExcel(True)
    End Sub

    Public Sub ExportToXLS(ByVal strExportFileName As String)
        mPCX.ExportToXLS(strExportFileName, True)
    End Sub

    ' used to call properties from the form.
    Public Property CubeToolbar() As CubeToolbar
        Get
            Return mCubeToolbar
        End Get
        Set(ByVal Value As CubeToolbar)
            mCubeToolbar = Value
        End Set
    End Property

    ''' <summary>
    ''' True after any map change raised outside a load, until the next successful LoadMap, SaveMap
    ''' or LoadCube.
    ''' </summary>
    ReadOnly Property MapChanged() As Boolean
        Get
            Return mblnChanged
        End Get
    End Property

    Public Sub ShowProperties()
        MessageBox.Show("ShowCubeProperties is not yet implemented.", "Menu Selection Not Available", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Sub

    Public Sub Export()
        MessageBox.Show("Export is not yet implemented.", "Menu Selection Not Available", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Sub

    Public Sub Send()
        MessageBox.Show("Send is not yet implemented.", "Menu Selection Not Available", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' Print and PrintPreview pass PrintGrid the same arguments except the fifth and the last
    ''' Booleans, whose values are reversed between the two calls.
    ''' </summary>
    Public Sub Print()
        mPCX.PrintGrid(0, 0, 0, 0, False, True, TxGridPrintQuality.gpqAdaptive, True)
    End Sub
    Public Sub PrintPreview()
        mPCX.PrintGrid(0, 0, 0, 0, True, True, TxGridPrintQuality.gpqAdaptive, False)
    End Sub

    ' Loads a Cube File into the PivotCube. 
    Public Sub LoadCube(ByVal strFileName As String)
        ' Loads cube data with mblnLoading set so that map-change events from the load are
        ' ignored. A failure is replaced by a new exception that carries only the file name, and
        ' the loading flag is cleared in every case.
        With mPCX
            Try
                mblnLoading = True
                ' load the Cube Data
                .CubeLoad(strFileName)
                mblnChanged = False
            Catch ex As Exception
                Throw New Exception("Error loading cube file: " & strFileName)
            Finally
                mblnLoading = False
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Path of the temporary language file shared by all instances; it is empty when no file exists
    ''' or when creating one failed.
    ''' </summary>
    Private Shared mstrLanguageFileName As String = String.Empty
    ''' <summary>
    ''' Number of instances counted in New so far; zero means the language file has not yet been
    ''' tried.
    ''' </summary>
    Private Shared mintNoOfControls As Integer = 0
    ''' <summary>
    ''' Writes the fixed key=value texts for the pivot control to a new temp file and records its
    ''' path in mstrLanguageFileName. On any failure both streams are closed, the file is deleted if
    ''' possible, the path is reset to empty and the exception is rethrown.
    ''' </summary>
    Private Shared Sub CreateLanguageFile()
        Dim ex As Exception
        Dim fs As FileStream
        Dim sw As StreamWriter
        Try
            ' create a language file in the temp directory
            Dim tfc As TempFileCollection
            ' TempFileCollection supplies a unique name in the temp directory; AddExtension adds a
            ' .txt file name to the collection, and the enumerator's first item is that name.
            tfc = New TempFileCollection
            tfc.KeepFiles = False
            tfc.AddExtension("txt")
            Dim en As IEnumerator = tfc.GetEnumerator
            en.MoveNext()
            mstrLanguageFileName = CStr(en.Current)
            ' FileMode.Create overwrites the file if it already exists.
            fs = File.Open(mstrLanguageFileName, FileMode.Create)
            sw = New StreamWriter(fs)
            sw.WriteLine("RowTotalName=Total by ROWS")
            sw.WriteLine("ColumnTotalName=Total by COLUMNS")
            sw.WriteLine("PanelRowsCaption = Rows")
            sw.WriteLine("PanelColumnsCaption = Columns")
            sw.WriteLine("PanelDimsCaption = Dimensions")
            sw.WriteLine("CustomFilter=Custom Filter")
            'new international resource strings
            sw.WriteLine("pvToolBarCollapseError=Could not collapse TOOLBAR without border alignment")
            sw.WriteLine("pvToolBarTreeFilterWarn=Cannot use incremental filtering on hierarhical dimensions!")
            sw.WriteLine("pvToolBarNoFilter=No filter")
            sw.WriteLine("pvToolBarCustomFilter=Custom filter")
            sw.WriteLine("pvCubeErr1=Could not load dimension data!")
            sw.WriteLine("pvCubeErr2=Could not load measure data!")
            sw.WriteLine("pvCubeErr3=: You must specify dataset for dimension!")
            sw.WriteLine("pvCubeErr4=Could not load dimension items! Dimension: %s  Dimension item: %s")
            sw.WriteLine("pvCubeErr5=Could not start building cube! Unknown error")
            sw.WriteLine("pvCubeErr6=You must set appropriate EventHandler for custom wrapped dimensions! : %s")
            sw.WriteLine("pvCubeErr7=You must set FactTableDataSet property!")
            sw.WriteLine("pvCubeErr8=You must set at least ONE measure")
            sw.WriteLine("pvCubeErr9=You must set at least ONE dimension")
            sw.WriteLine("pvMapErr1=Invalid measure index")
            sw.WriteLine("pvMapErr2=One measure always must be visible!")
            sw.WriteLine("pvGridExcel0=Export note")
            sw.WriteLine("pvGridExcel1=Number of columns more than 256. Only first 255 columns will be exported!")
            sw.WriteLine("pvGridExcel2=Number of columns must be more than 0!")
            sw.WriteLine("pvGridExcel3=Number of rows must be more than 0!")
            sw.WriteLine("pvGridExcel4=Could not export data to Excel! Check your MS Excel installation")
            sw.WriteLine("pvAMFAddMeasureForm=Calculated measures manager")
            sw.WriteLine("pvAMFAddMeasureBtn=Add new measure")
            sw.WriteLine("pvAMFEditMeasureBtn=Edit measure name")
            sw.WriteLine("pvAMFDelMeasureBtn=Delete calculated measure")
            sw.WriteLine("pvAMFCalcLabel=Calculated measures")
            sw.WriteLine("pvAMFCalcEditLabel=Calculation formula")
            sw.WriteLine("pvAMFMeasureLabel=Available measures")
            sw.WriteLine("pvAMFViewsLabel=Available views")
            sw.WriteLine("pvAMFCheckBtn=Check formula")
            sw.WriteLine("pvAMFSynaxError=Syntax Error")
            sw.WriteLine("pvAMFFormulaError=: Error in formula")
            sw.WriteLine("pvAMFDuplicateError=Duplicate measure name")
            sw.WriteLine("pvAMFCheckOKName = Checked!")
            sw.WriteLine("pvToolBarDDOKBtnHint=Accept changes")
            sw.WriteLine("pvToolBarDDCancelBtnHint=Cancel changes")
            sw.WriteLine("pvToolBarDDFillBtnHint=Set all items to selected")
            sw.WriteLine("pvToolBarDDClearBtnHint=Set all items to un-selected")
            sw.WriteLine("pvToolBarDDRevertBtnHint=Set all selected items to unselected and all select all unselected items")
            sw.WriteLine("pvToolBarDDExpandBtnHint=Expand/Collapse all tree nodes(if any)")
            sw.WriteLine("pvMapValueName = Value")
            sw.WriteLine("pvMapRowPercentName=Percents by ROW")
            sw.WriteLine("pvMapColPercentName=Percents by COLUMN")
            sw.WriteLine("pvMapRecordCountName = Count")
            sw.WriteLine("pvMapRankName=Rank[Column]")
            sw.WriteLine("pvMapRankRName=Rank[Row]")
            sw.WriteLine("pvMapSubPrevCName=Difference with previous Column")
            sw.WriteLine("pvMapSubPrevRName=Difference with previous Row")
            sw.WriteLine("pvMapAddPrevCName=Sum with previous Column")
            sw.WriteLine("pvMapAddPrevRName=Sum with previous Row")
            sw.WriteLine("pvMapRunningTotalName1=Running Total by Column")
            sw.WriteLine("pvMapRunningTotalName2=Running Total by Row")
            sw.WriteLine("pvBtnHintAccept = Accept")
            sw.WriteLine("pvBtnHintCancel = Cancel")
            sw.WriteLine("pvBtnHintExpandTree=Expand/Collapse tree nodes")
            sw.WriteLine("pvBtnHintCalcMeasureDialog=Run calculated measure dialog - to create,edit or delete calculate measures")
            sw.WriteLine("pvBtnHintMeasureFillEnable=Set all measures to enabled state")
            sw.WriteLine("pvBtnHintMeasureFillDisable=Set all measures to disabled state")
            sw.WriteLine("pvBtnHintMeasureRevert=Toggle measure state - enabled to disabled, disabled to enabled")
            sw.WriteLine("pvBtnHintDimFillActive=Set all dimensions to visible state")
            sw.WriteLine("pvBtnHintDimFillHided=Set all dimensions to invisible state")
            sw.WriteLine("pvBtnHintDimFillFiltered=Set all dimensions to filtered state")
            sw.WriteLine("pvBtnHintDimRevert=Circular shift of dimension state - visible to invisible, invisible to filtered filtered to visible")
            sw.WriteLine("pvBtnHintDimAddGroup=Add hierarchy group")
            sw.WriteLine("pvBtnHintDimDelGroup=Delete hierarchy group")
            sw.WriteLine("mbFormCaption=Map builder")
            sw.WriteLine("mbRowsCaption = Rows")
            sw.WriteLine("mbColumnsCaption = Columns")
            sw.WriteLine("mbDimsCaption = Dimensions")
            sw.WriteLine("mbDisabledDimsCaption=Disabled Dimensions")
            sw.WriteLine("mbRunEditBtnHint=Execute dimension editor for selected dimension")
            sw.WriteLine("mbTreeViewHint = Drag ''n''Drop dimension lable to choosen group. Dbl-click to run dimension editor")
            sw.WriteLine("DimensionFormCaption=Dimension editor : ")
            sw.WriteLine("dimDisplayName = Caption")
            sw.WriteLine("dimCount=Items count")
            sw.WriteLine("dimSOrtBtn = Sort")
            sw.WriteLine("dimSortBtnHint=Sort dimension items for specified order")
            sw.WriteLine("dimActiveItems=Active items")
            sw.WriteLine("dimInActiveItems=Repository(inactive items)")
            sw.WriteLine("dimSearch = Find")
            sw.WriteLine("dimTVHint = Drag ''n''drop selected item(s) to group or repository area")
            sw.WriteLine("dimSortByName=Sort by name")
            sw.WriteLine("dimSortByKey=Sort by key")
            sw.WriteLine("dimNoSort = Unsorted")
            sw.WriteLine("dimSortAscending = Ascending")
            sw.WriteLine("dimSortDescending = Descending")
            sw.WriteLine("MeasureCommonFormCaption=Measure manager")
            sw.WriteLine("MFormatBtnName=Build format")
            sw.WriteLine("MFormatFormCaption=Build format string")
            sw.WriteLine("pvMapMVFmt0=Change measure type")
            sw.WriteLine("pvMapMVFmt1 = Cell")
            sw.WriteLine("pvMapMVFmt2=Percent by Column")
            sw.WriteLine("pvMapMVFmt3=Percent by Row")
            sw.WriteLine("pvMapMVFmt4=Record count")
            sw.WriteLine("pvMapMVFmt5=Rank by Column")
            sw.WriteLine("pvMapMVFmt6=Rank by Row")
            sw.WriteLine("pvMapMVFmt7=Previous member by Row")
            sw.WriteLine("pvMapMVFmt8=Next member by Row")
            sw.WriteLine("pvMapMVFmt9=Previous member by Column")
            sw.WriteLine("pvMapMVFmt10=Next member by Column")
            sw.WriteLine("pvMapMVFmt11=Running Total by Column")
            sw.WriteLine("pvMapMVFmt12=Running Total by Row")
            sw.WriteLine("pmMapMVOp1 = Value")
            sw.WriteLine("pmMapMVOp2 = Subtract")
            sw.WriteLine("pmMapMVOp3 = Add")
            sw.WriteLine("pmMapMVOp4 = Divide")
            sw.WriteLine("pmMapMVOp5 = Multiply")
            sw.WriteLine("pvMeasureCommon5 = Min.value")
            sw.WriteLine("pvMeasureCommon6 = Max.value")
            sw.WriteLine("pvMeasureCommon9 = Value")
            sw.WriteLine("pvMeasureCommon10 = Operation")
            sw.WriteLine("pvMeasureCommon11=Only one measure visible")
            sw.WriteLine("pvMeasureCommon12=Value representation")
            sw.WriteLine("pvMeasureCommon13 = Filters")
            sw.WriteLine("pvMeasureCommon14=Filter by Map cells")
            sw.WriteLine("pvMeasureCommon15=Filter by fact table records")
            sw.WriteLine("pvMeasureCommon16=Measure formating")
            sw.WriteLine("pvMeasureCommon17=Formula (is calculated measure)")
            sw.WriteLine("pvMeasureCommon18 = Enabled")
            sw.WriteLine("pvMeasureCommon19=Running Total by Column")
            sw.WriteLine("pvMeasureCommon20=Running Total by Row")
            sw.WriteLine("MeasureFilterError= Measure filter error")
            sw.WriteLine("mfeWrongValue=Wrong value in  measure filter: ")
            sw.WriteLine("pvgSearchFormCaption = Search")
            sw.WriteLine("pvgSearchArea=Search area")
            sw.WriteLine("pvgSearchRow=Row header")
            sw.WriteLine("pvgSearchCol=Column header")
            sw.WriteLine("pvgSearchText=Text for search")
            sw.WriteLine("pvgSearch1=Next")
            sw.WriteLine("pvgSearch2 = Forward")
            sw.WriteLine("pvgSearch3=Case sensitive")
            sw.WriteLine("pvgSearchBtn=Find again")
            sw.WriteLine("pvgSearchFinish=Cannot find more")
            sw.WriteLine("uHtmBuildHeaders=building headers...")
            sw.WriteLine("uHtmPreparing=prepearing...")
            sw.WriteLine("uHtmColTotal=Total by COLUMNS")
            sw.WriteLine("uHtmRowTotal=Total by ROWS")
            sw.WriteLine("uHtmExportColHeader=exporting column headers...")
            sw.WriteLine("uHtmExportCells=exporting row headers, cell values and row totals...")
            sw.WriteLine("uHtmExportColTotal=exporting column totals...")
            sw.WriteLine("uHtmSave=saving and executing...")
            sw.WriteLine("uHtmLabel=Action...")
            sw.WriteLine("ChartDDRows = Rows")
            sw.WriteLine("ChartDDColumns = Columns")
            sw.WriteLine("pvGridSubTotal = Subtotal")
            sw.WriteLine("pvGridSubTotalwName=Sub-total by ")
            ' MFormatCount gives the number of MFormatName and MFormatValue pairs that follow,
            ' numbered 0 to 2.
            sw.WriteLine("MFormatCount = 3")
            sw.WriteLine("MFormatName0 = Generic")
            sw.WriteLine("MFormatValue0=#0.00")
            sw.WriteLine("MFormatName1 = Price(US)")
            sw.WriteLine("MFormatValue1=$ #0.00")
            sw.WriteLine("MFormatName2 = Summa")
            sw.WriteLine("MFormatValue2=# ##0.00")
            sw.WriteLine("MFormatCap1=Predefined formats")
            sw.WriteLine("MFormatCap2=Format string")
            sw.WriteLine("MFormatCap3=Number of decimals")
            sw.WriteLine("MFormatCap4 = Before")
            sw.WriteLine("MFormatCap5 = After")
            sw.WriteLine("MFormatCap6 = Design")
            sw.WriteLine("MFormatCap7 = Symbol")
            sw.WriteLine("MFormatCap8 = Example")
            sw.WriteLine("MFormatCap9=Thousand separator")
            sw.WriteLine("uXLSActionLabel = Action")
            sw.WriteLine("uXLSAction1=Prepearing basic fonts")
            sw.WriteLine("uXLSAction2=Prepearing basic formats")
            sw.WriteLine("uXLSAction3=Applying row totals headers merging")
            sw.WriteLine("uXLSAction4=Applying cells format")
            sw.WriteLine("uXLSAction5=Applying columns headers merging")
            sw.WriteLine("uXLSAction6=Applying rows headers merging")
            sw.WriteLine("uXLSAction7=Applying column totals headers merging")
            sw.WriteLine("uXLSAction8=Applying auto width for columns")
            sw.WriteLine("uXLActionLabel = Action")
            sw.WriteLine("uXLAction1=Prepearing cells array")
            sw.WriteLine("uXLAction2=Prepearing column headers")
            sw.WriteLine("uXLAction3 = Processing")
            sw.WriteLine("uXLAction4=Merging column headers")
            sw.WriteLine("uXLAction5=Merging row headers")
            sw.WriteLine("uXLAction6=Merging row total headers")
            sw.WriteLine("uXLAction7=Applying cells format")
            sw.WriteLine("pvGridPrint1=Print All")
            sw.WriteLine("pvGridPrint2=Print selected")
            sw.WriteLine("pvGridPrint3=Right click to scale menu")
            sw.WriteLine("ddChartViews = Views")
            sw.WriteLine("ddChartLegend = Legend")
            sw.WriteLine("ddChartMarks = Marks")
            sw.WriteLine("ChartXNextPage=Next page")
            sw.WriteLine("ChartXPrevPage = Prev.page")
            sw.WriteLine("CubeButtonCaption = Cube")
            sw.WriteLine("ChartButtonCaption = Chart")
        Catch exex As Exception
            ex = exex
            Throw ex
        Finally
            If Not sw Is Nothing Then
                sw.Close()
            End If

            If Not fs Is Nothing Then
                fs.Close()
            End If

            ' Cleanup runs only when writing failed, so a file written successfully stays in place
            ' for LoadLanguageFile.
            If Not ex Is Nothing Then
                If Not mstrLanguageFileName.Equals(String.Empty) Then
                    Try
                        IO.File.Delete(mstrLanguageFileName)
                    Catch exDelete As Exception
                        ' just go on
                    End Try
                    mstrLanguageFileName = String.Empty
                End If
            End If
        End Try
    End Sub

    Public Event OpenOnDragDrop(ByVal strFileName As String)
    ''' <summary>
    ''' Lets code in this assembly pass a dropped file name up as the public OpenOnDragDrop event;
    ''' this control does not open the file itself.
    ''' </summary>
    Friend Sub OnCubePanelDragDrop(ByVal strFileName As String)
        RaiseEvent OpenOnDragDrop(strFileName)
    End Sub

    ''' <summary>
    ''' Removes the shared language file if a path was recorded; errors are ignored and the stored
    ''' path is not reset.
    ''' </summary>
    Private Shared Sub DeleteLanguageFile()
        If Not mstrLanguageFileName.Equals(String.Empty) Then
            Try
                IO.File.Delete(mstrLanguageFileName)
            Catch ex As Exception
                ' just go on if there is an error
            End Try
        End If
    End Sub

    'Load the language file into the PivotCubeX control

    Private Sub LoadLanguageFile(ByVal strFileName As String)
        ' Any load error is replaced by an exception naming the file; when called from the
        ' constructor, that exception is swallowed.
        With mPCX
            Try
                .LoadLNGFile(strFileName)
            Catch ex As Exception
                Throw New Exception("Error loading cube language file: " & strFileName)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' After the base load, gives the panel a reference back to this control and registers a user
    ''' name and serial with mPCX.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' initialize the cube just before loading
        MyBase.OnLoad(e)
        mCubePanel.DRADEREXCubeControl = Me
        With mPCX
            .set_Serial("Licensed User", "YOUR-PIVOTCUBE-SERIAL")
        End With
    End Sub

    Public Event OnMapChanged()
    Private Sub mPCX_OnMapChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPCX.OnMapChange
        ' Changes raised while LoadMap or LoadCube is running are ignored. Every other change sets
        ' the flag and raises OnMapChanged, even when the map is already marked changed.
        If mblnLoading = False Then
            mblnChanged = True
            RaiseEvent OnMapChanged()
        End If
    End Sub
End Class
