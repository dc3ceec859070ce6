' Extends the C1FlexGrid control to list delivered files (rows whose Type is I, E or F) for one
' location, taken from the DeliverHdr and DeliverDtl tables, and to act on those files. DefineGrid
' must run first: it lays out 35 named columns, sets Name and Text from the page name and takes
' the connection, and every other member finds cells by column name through GetColumnNumber.
' UpdateGrid reloads all rows and UpdateGridRow refreshes or adds one row; both colour each row by
' its DoneSw state with the cs* styles and then reapply the last sort kept in sortColArgs.
' GetFileInfo turns a row back into a RowFileInfo for the handlers here and for
' ValidateEmailGroup, while the move, copy and delete methods shift rows between DeliveryGrid
' instances and rewrite ClientLoc in DeliverDtl to match. Mouse, key and timer handlers drive
' selection, the delayed row tooltip, and opening or deleting files through the ctxGridsDelivery
' menu.
Option Strict On

Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

''' <summary>
''' Each row below the single fixed header row holds one delivered file, keyed by the FileName and
''' SeqNo columns together. FindRowWithFileName, the move methods and UpdateGridRow rely on that
''' pair rather than on a row index, because any sort reorders the rows.
''' </summary>
Public Class DeliveryGrid
    Inherits C1FlexGrid

#Region "Class Global Variables"
    ''' <summary>
    ''' Row styles for download and delivery states. UpdateGrid and UpdateGridRow assign
    ''' csInProgress, csDownloaded, csNotDownloaded and csRequestedFromServer. The fields are
    ''' Friend, so code elsewhere in the assembly can pass any of them to ChangeRowStyle.
    ''' </summary>
    Friend csInProgress As C1.Win.C1FlexGrid.CellStyle
    Friend csNotDownloaded As C1.Win.C1FlexGrid.CellStyle
    Friend csDownloaded As C1.Win.C1FlexGrid.CellStyle
    Friend csFileOpen As C1.Win.C1FlexGrid.CellStyle
    Friend csRequestedFromServer As C1.Win.C1FlexGrid.CellStyle
    Friend csEmailPending As C1.Win.C1FlexGrid.CellStyle
    Friend csEmailFaxNotSent As C1.Win.C1FlexGrid.CellStyle
    Friend csFailedToPrint As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Delay timer for the row tooltip. OnMouseMove starts it after building mOutPut, and
    ''' mTimer_Tick stops it and shows that text, so the tooltip appears about 700 ms after the
    ''' pointer enters a new data row.
    ''' </summary>
    Private WithEvents mTimer As System.Windows.Forms.Timer
    Private tt As ToolTip
    ''' <summary>
    ''' Archive age read only by DeleteOldFiles, which subtracts it from the current time to get the
    ''' cutoff sent date.
    ''' </summary>
    Private tsArchive As TimeSpan
    ''' <summary>
    ''' Tooltip text for the row under the pointer; OnMouseMove builds it and mTimer_Tick displays
    ''' it.
    ''' </summary>
    Private mOutPut As String
    ''' <summary>
    ''' One-shot flag: when it is set, DeliveryGrid_KeyUp swallows the next Enter key-up and clears
    ''' the flag.
    ''' </summary>
    Private mIgnoreEnterKey As Boolean
    ''' <summary>
    ''' Last hit-test result from OnMouseDown or OnMouseMove. The double-click handler and
    ''' mTimer_Tick read it instead of testing again, so they act on the position of the most recent
    ''' mouse event.
    ''' </summary>
    Private mHitTest As HitTestInfo
    Private mConn As Connection
    ''' <summary>
    ''' Set to True at the end of a successful UpdateGrid. MoveFromInboxToDeleted clears it on the
    ''' deleted grid, and DeleteOldFiles clears it on this grid.
    ''' </summary>
    Private mDownloaded As Boolean
    ''' <summary>
    ''' Menu tree that FindMenuDescriptionFromTree searches to turn a row's MenuOpt into a
    ''' description; it must be set before UpdateGrid or UpdateGridRow runs.
    ''' </summary>
    Private mMenuTreeNodes As TreeNodeCollection
    ''' <summary>
    ''' Last applied sort column and order. It defaults to cnvDateTime descending on the first load
    ''' and is replaced by DeliveryGrid_AfterSort on every sort, so reloads and moved or copied rows
    ''' keep the user's sort.
    ''' </summary>
    Private sortColArgs As SortColEventArgs
    ''' <summary>
    ''' Result slot for the recursive FindMenuDescriptionFromTree, which returns nothing itself;
    ''' callers reset it to an empty string before each search.
    ''' </summary>
    Private mMnuOptDesc As String
    ''' <summary>
    ''' Guards Dispose so that its cleanup runs at most once.
    ''' </summary>
    Private mDisposed As Boolean
    ''' <summary>
    ''' Row index under the pointer at the previous OnMouseMove, so the tooltip text is rebuilt only
    ''' when the pointer crosses to another row.
    ''' </summary>
    Private mCurRow As Integer
#End Region

    ''' <summary>
    ''' Sets up what the grid's members expect before it takes input: its context menu, the row
    ''' styles of the document states, the tooltip shown by mTimer after the pointer rests on a row,
    ''' the menu font, and its double-click, sort and key handlers.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            ' Assigning through the ContextMenu property stores the menu in ContextMenuStrip; the
            ' mouse and key handlers below read it back as ctxGridsDelivery.
            Me.ContextMenu = New ctxGridsDelivery
            Me.Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL

            ' Styles.Add registers each style by name in the grid's style collection. csInProgress
            ' alone gets its own italic Font object, which Dispose releases later.
            csInProgress = Styles.Add("InProgress")
            csInProgress.Font = New Font(Me.Font, FontStyle.Italic)
            csInProgress.ForeColor = Color.DarkGreen
            csNotDownloaded = Styles.Add("NotDownloaded")
            csNotDownloaded.ForeColor = Color.Gray
            csDownloaded = Styles.Add("Downloaded")
            csDownloaded.ForeColor = Color.Black
            csFileOpen = Styles.Add("FileOpen")
            csFileOpen.ForeColor = Color.Blue
            csRequestedFromServer = Styles.Add("RequestedFromServer")
            csRequestedFromServer.ForeColor = Color.DarkOrange
            csEmailPending = Styles.Add("EmailPending")
            csEmailPending.ForeColor = Color.Purple
            csEmailFaxNotSent = Styles.Add("EmailFaxNotSent")
            csEmailFaxNotSent.ForeColor = Color.Red
            csFailedToPrint = Styles.Add("FailedToPrint")
            csFailedToPrint.ForeColor = Color.Red
            csFailedToPrint.BackColor = Color.MistyRose

            tt = New ToolTip
            ' The timer is created stopped; only OnMouseMove starts it.
            mTimer = New System.Windows.Forms.Timer With {.Interval = 700}

            ' The event is reached through the class name, so the subscription outlives any single
            ' grid. Dispose removes it so that UpdateFont is not called on a disposed control.
            AddHandler cUtils.OnMenuFontIndexChange, AddressOf Me.UpdateFont
            AddHandler Me.DoubleClick, AddressOf DeliveryGrid_DoubleClick
            AddHandler Me.AfterSort, AddressOf DeliveryGrid_AfterSort
            AddHandler Me.KeyUp, AddressOf DeliveryGrid_KeyUp
        Catch ex As Exception
            ' A failure here is reported and swallowed, so the grid can still exist with some
            ' styles, the tooltip or the timer left as Nothing.
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid.New", ex)
        End Try
    End Sub



#Region "Class Properties"

    ''' <summary>
    ''' Reapplies the current menu font when the shared font index changes, then autosizes every
    ''' data column with 5 pixels of extra space. The size check skips a grid that has no data row
    ''' or no data column, where the range would be empty.
    ''' </summary>
    Private Sub UpdateFont()
        Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL
        If (Rows.Count > 1 And Cols.Count > 1) Then
            AutoSizeCols(0, 1, Rows.Count - 1, Cols.Count - 1, 5, CType(2, AutoSizeFlags))
        End If
    End Sub

    ''' <summary>
    ''' Exposes ContextMenuStrip as a ctxGridsDelivery. Under Option Strict the CType raises an
    ''' error if a strip of another type was assigned to ContextMenuStrip directly.
    ''' </summary>
    Public Property ContextMenu() As ctxGridsDelivery
        Get
            Return CType(Me.ContextMenuStrip, ctxGridsDelivery)
        End Get
        Set(ByVal Value As ctxGridsDelivery)
            Me.ContextMenuStrip = Value
        End Set
    End Property

    Public Property IgnoreEnterKey() As Boolean
        Get
            Return mIgnoreEnterKey
        End Get
        Set(ByVal Value As Boolean)
            mIgnoreEnterKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets outside code read or replace the hit test that the double-click handler and the tooltip
    ''' timer rely on.
    ''' </summary>
    Public Property HitTestStuff() As HitTestInfo
        Get
            Return mHitTest
        End Get
        Set(ByVal Value As HitTestInfo)
            mHitTest = Value
        End Set
    End Property

    ''' <summary>
    ''' Connection whose Company, UserID and InboxPath feed the queries and file checks; DefineGrid
    ''' sets it from the main form.
    ''' </summary>
    Public Property oConn() As Connection
        Get
            Return mConn
        End Get
        Set(ByVal Value As Connection)
            mConn = Value
        End Set
    End Property

    Public Property DownLoaded() As Boolean
        Get
            Return mDownloaded
        End Get
        Set(ByVal Value As Boolean)
            mDownloaded = Value
        End Set
    End Property

    Public Property MenuTreeNodes() As TreeNodeCollection
        Get
            Return mMenuTreeNodes
        End Get
        Set(ByVal Value As TreeNodeCollection)
            mMenuTreeNodes = Value
        End Set
    End Property

#End Region


#Region "UpdateGrid Method"

    ''' <summary>
    ''' Rebuilds every data row from the database for the location named by the grid's Text, limited
    ''' to the connection's company and user, then restyles, re-sorts and autosizes the grid. It
    ''' returns early and leaves the current rows untouched when the user is disconnected or the
    ''' query finds no rows. Finally still restores Visible and the cursor on those paths.
    ''' </summary>
    Friend Sub UpdateGrid()
        Dim cUtil As New cUtils
        ' dTable starts as an empty table, so the Dispose in Finally always has an object even
        ' when the query is never reached.
        Dim dTable As New DataTable("Delivery")
        Dim strDL As String

        Try
            GarreFenDlg.LogMessage("Enter DeliveryGrid: UpdateGrid " & Name)

            Cursor = Cursors.WaitCursor

            'if we are currently setting up a connection to
            'DRADEREX then we better get out 'cause something is wrong
            'majorly.
            If modMain.MdiMainFrm.mUserDisconnected Then
                Exit Sub
            End If

            'get the rows from the database
            strDL = "Select d.Type, h.FileName, h.JobName, d.SeqNo, " & _
                    "d.ViewSw, d.PrintSw, d.PdfSw, d.DoneSw, h.FileBytes, " & _
                    "h.JobDesc, h.RepTitle, h.UserName, " & _
                    "h.MenuOpt, h.JoblibDate, h.JoblibTime, " & _
                    "h.JoblibName, d.DestName, d.ClientLoc, " & _
                    "d.SentDate, d.SentTime, d.BodySw, d.AttachFlag, " & _
                    "d.BodyFileName, d.BodySeqNo, d.AttachSeqNo, " & _
                    "d.CoverLetterCd, d.ClientSentFlag " & _
                    "From DeliverHdr h, DeliverDtl d " & _
                    " Where h.FileName = d.FileName and d.ClientLoc= " & _
                    "'" & cUtils.CleanSqlString(Text).ToUpper & "' and " & _
                    "h.Acnt='" & cUtils.CleanSqlString(oConn.Company.ToUpper) & "' and " & _
                    "d.via='" & cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' " & _
                    "Order By h.JoblibDate, h.JoblibTime Desc"

            'this retrieves the tables that
            'we will use to populate the grid.
            dTable = modMain.MdiMainFrm.oPgmsDb.GetDataTable(strDL, False)

            'if there are no records...then get out.
            If dTable Is Nothing OrElse dTable.Rows.Count < 1 Then
                Exit Sub
            End If

            'Set the grid rows visible to false so that
            'it does not flicker as the rows are added.
            Visible = False

            'We are going to clear the rows in the grid
            'and then add them again so we do not have to 
            'worry about existing rows...
            Rows.Count = Rows.Fixed

            'Set up the sorting arguments for this
            'grid.
            Try
                ' Only the first load sets this default. After any sort, DeliveryGrid_AfterSort
                ' has stored the user's choice, and reloads keep it.
                If sortColArgs Is Nothing Then
                    sortColArgs = New SortColEventArgs(GetColumnNumber("cnvDateTime"), SortFlags.Descending)
                End If
            Catch ex As Exception
                ' The original error is replaced by a fixed message, which the outer Catch
                ' reports.
                Throw New Exception("An error occurred setting up sort column args.")
            End Try

            'set up the grid with the new number of rows.
            Rows.Count = dTable.Rows.Count + Rows.Fixed

            'load all rows with data
            Dim dRow As DataRow
            Dim iVal As Integer
            Dim row As Integer = Rows.Fixed
            Dim strJobLibDate As String
            Dim strJobLibTime As String
            Dim cnvJobLibDateTime As DateTime
            Dim fileType As String
            Dim fCode As String
            Dim strFileName As String
            Dim idx As Integer
            Dim dFile As System.IO.FileInfo

            ' The per-row locals are reset at the top of each pass so that nothing carries over
            ' from the previous row.
            For Each dRow In dTable.Rows

                strJobLibDate = ""
                strJobLibTime = ""
                cnvJobLibDateTime = Nothing
                strFileName = ""
                fileType = ""
                idx = -1

                'the valid types are I - Inbox, E - Email, F- Fax
                Select Case System.Convert.ToString(dRow("Type"))
                    Case "I", "F", "E"

                        ' Copies every query column into the grid column of the same name.
                        ' GetColumnNumber ignores case, which is how the query's JoblibDate
                        ' reaches the grid's JobLibDate column. Values go in as strings with
                        ' leading spaces trimmed, and several are overwritten below with converted
                        ' forms.
                        For iVal = 0 To dTable.Columns.Count - 1
                            Rows(row).Item(GetColumnNumber(dTable.Columns.Item(iVal).ColumnName)) = Convert.ToString(dRow.Item(dTable.Columns.Item(iVal).ColumnName)).TrimStart()
                        Next

                        ' FileBytes arrives either as a 64-bit integer or as raw bytes. For raw
                        ' bytes, BitConverter.ToInt32 reads the first four in the machine's byte
                        ' order, so on a little-endian machine {16, 0, 0, 0} gives 16. CInt raises
                        ' an overflow error for a value beyond Integer range, and that ends the
                        ' whole load through the outer Catch.
                        If dRow("FileBytes").GetType.Name = "Int64" Then
                            idx = CInt(CLng(dRow("FileBytes")))
                        Else
                            idx = BitConverter.ToInt32(CType(dRow("FileBytes"), Byte()), 0)
                        End If
                        ' The decoded count replaces the string the copy loop wrote into
                        ' FileBytes.
                        Rows(row).Item(GetColumnNumber("FileBytes")) = Convert.ToString(idx)

                        strJobLibDate = System.Convert.ToString(dRow("JoblibDate"))
                        strJobLibTime = System.Convert.ToString(dRow("JoblibTime"))
                        ' A converted date and time is stored only when neither the date nor the
                        ' time equals its all-zero form. Otherwise the cell gets the reset value,
                        ' DateTime's default, which puts such rows last under the default
                        ' descending sort.
                        If strJobLibDate <> "00000000" And strJobLibTime <> "000000" Then
                            cnvJobLibDateTime = cUtil.ConvertDateTimeFromServer(strJobLibDate, strJobLibTime)
                            Rows(row).Item(GetColumnNumber("cnvDateTime")) = cnvJobLibDateTime
                        Else
                            Rows(row).Item(GetColumnNumber("cnvDateTime")) = cnvJobLibDateTime
                        End If

                        ' SentDate and SentTime are written again as the raw column objects,
                        ' replacing the trimmed strings from the copy loop.
                        Rows(row).Item(GetColumnNumber("SentDate")) = dRow("SentDate")
                        Rows(row).Item(GetColumnNumber("SentTime")) = dRow("SentTime")

                        'Find the menu description now for the file.
                        mMnuOptDesc = ""
                        ' The result comes back in mMnuOptDesc, which is why it is reset first.
                        ' MenuOpt is trimmed at the end before matching tree tags. A MenuOpt with
                        ' no match leaves the description cell empty.
                        FindMenuDescriptionFromTree(System.Convert.ToString(dRow("MenuOpt")).TrimEnd(), mMenuTreeNodes)

                        Rows(row).Item(GetColumnNumber("MenuOptDesc")) = mMnuOptDesc

                        'set the type of file
                        '.ARF = 'Report'
                        '.YAC = 'Cube (Nerve Center)'
                        '.TXT = 'Text Document'
                        strFileName = System.Convert.ToString(dRow("FileName"))
                        ' The extension is whatever follows the last dot. With no dot, LastIndexOf
                        ' returns -1 and the whole name becomes fCode, so "REPORT1" shows as
                        ' Unknown - 'REPORT1'. "A.B.pdf" gives PDF. A name ending in a dot gives
                        ' an empty fCode and an empty FileType.
                        Dim pos As Integer = strFileName.LastIndexOf(".")
                        fCode = strFileName.Substring(pos + 1)
                        If fCode.Length > 0 Then
                            Select Case fCode.ToUpper
                                Case "ARF"
                                    fileType = "Report"
                                Case "YAC"
                                    fileType = "Cube"
                                Case "TXT"
                                    fileType = "Text Document"
                                Case "XLS"
                                    fileType = "Excel Spreadsheet"
                                Case "CSV"
                                    fileType = "Comma Separated (CSV)"
                                Case "MSG"
                                    fileType = "Outlook Message"
                                Case "PDF"
                                    fileType = "Adobe Acrobat Reader"
                                Case "PCL"
                                    fileType = "Laser - PCL"
                                Case Else
                                    fileType = "Unknown - '" & fCode & "'"
                            End Select
                        End If

                        Rows(row).Item(GetColumnNumber("FileType")) = fileType

                        ' Body and attachment columns are filled only when the Dl_Via interface
                        ' version string is at or above a fixed threshold. The test is a plain
                        ' string comparison, which orders correctly only while both sides have the
                        ' same number of digits.
                        If modMain.MdiMainFrm.mVersionInterfaces(InterfaceName.Dl_Via).CCYYMMDD >= "20050919" Then
                            Rows(row).Item(GetColumnNumber("BodySw")) = Convert.ToString(dRow("BodySw")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("AttachFlag")) = Convert.ToString(dRow("AttachFlag")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("BodyFileName")) = Convert.ToString(dRow("BodyFileName")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("BodySeqNo")) = dRow("BodySeqNo")
                            Rows(row).Item(GetColumnNumber("AttachSeqNo")) = dRow("AttachSeqNo")
                            Rows(row).Item(GetColumnNumber("CoverLetterCd")) = Convert.ToString(dRow("CoverLetterCd")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("ClientSentFlag")) = Convert.ToString(dRow("ClientSentFlag")).TrimEnd()
                        End If

                        'DoneSw is S, Y,or N.  When it is 'D' it's been 
                        'deleted...when it is 'Y' it's been downloaded, or
                        'when it is 'N' it has not yet been downloaded.
                        'When it is 'S', it means the file is in the process of downloading.
                        'it is a value youself when you open an inbox 
                        'file...your system will set it to a 'Y' after
                        'you open the file.
                        Select Case System.Convert.ToString(dRow("DoneSw"))
                            Case "S"
                                Rows(row).Style = csInProgress
                            Case "Y"
                                dFile = New System.IO.FileInfo(oConn.InboxPath & "\" & strFileName)
                                If dFile.Exists Then
                                    Rows(row).Style = csDownloaded
                                Else
                                    'The file is in the server database but we don't
                                    'have the file in our INBOX folder.
                                    'If we sent an email to ourselves with the job
                                    'that we received then we will still have the
                                    'file, but the Email page will show that the
                                    'email has not been sent and we can proceed
                                    'from there and sent the required stuff.
                                    Rows(row).Style = csNotDownloaded
                                    ' Writing "N" back means GetFileInfo later reports DownLoaded
                                    ' as False for this row, the same as for a file never fetched.
                                    Rows(row).Item(GetColumnNumber("DoneSw")) = "N"
                                End If
                            Case "N", " "
                                Rows(row).Style = csNotDownloaded
                        End Select

                        ' row advances only for accepted types, so skipped table rows leave no gap
                        ' in the grid.
                        row += 1

                End Select

            Next

            ' Trims the surplus rows reserved at sizing time.
            Rows.Count = row

            ' The grid is shown before sorting and autosizing; Finally sets Visible again in case
            ' an early exit or an error left it hidden.
            Visible = True

            ' Reapplies the stored sort, because the rows arrive in query order. ShowSortAt draws
            ' the sort glyph on that column.
            If Not sortColArgs Is Nothing Then
                Sort(sortColArgs.Order, sortColArgs.Col)
                ShowSortAt(sortColArgs.Order, sortColArgs.Col)
            End If

            Try
                If (Rows.Count > 1 And Cols.Count > 1) Then
                    AutoSizeCols(0, 1, Rows.Count - 1, Cols.Count - 1, 5, CType(2, AutoSizeFlags))
                End If
            Catch ex As Exception
                ' The inner error is replaced by a message carrying the row and column counts,
                ' which the outer Catch reports.
                Throw New Exception("An error occurred Autosizing Grid Cols. Rows.Count= '" & Rows.Count & "' Cols.Count= '" & Cols.Count & "'")
            End Try

            ' Set only after a full pass. An early exit on no rows, or any error, leaves the
            ' previous value.
            mDownloaded = True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred updating the delivery grid.", ex)
        Finally
            ' Runs on every exit path, including the early Exit Sub branches above.
            If Not dTable Is Nothing Then
                dTable.Dispose()
            End If
            cUtil = Nothing
            Visible = True
            Cursor = Cursors.Default
            GarreFenDlg.LogMessage("Leave DeliveryGrid: UpdateGrid " & Name)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the grid row for one FileName and SeqNo pair from the database, adding it at the
    ''' end when the grid does not yet hold it, then re-sorts and autosizes. Returns True only when
    ''' the whole pass finishes. A disconnected user or any error returns False, and an error is
    ''' reported here rather than thrown to the caller.
    ''' </summary>
    Friend Function UpdateGridRow(ByVal FileName As String, ByVal SeqNo As String, ByVal requestedFiles As RequestedFilesFromServer) As Boolean

        Dim dTable As DataTable
        Dim UpdateSucceeded As Boolean

        Dim cUtil As New cUtils

        Try
            Dim strJobLibDate, strJobLibTime As String
            Dim cnvJobLibDateTime As DateTime

            Cursor = Cursors.WaitCursor

            'get out if user is disconnected from mainframe
            If modMain.MdiMainFrm.mUserDisconnected Then
                ' Exit Try jumps to Finally and leaves UpdateSucceeded False.
                Exit Try
            End If

            If sortColArgs Is Nothing Then
                sortColArgs = New SortColEventArgs(GetColumnNumber("cnvDateTime"), SortFlags.Descending)
            End If

            Dim strDL As String

            ' The two statements differ only in whether the body and attachment columns are
            ' selected. The version test further down, which fills those grid columns, uses the
            ' same threshold, so it never reads a column this query left out.
            If modMain.MdiMainFrm.mVersionInterfaces(InterfaceName.Dl_Via).CCYYMMDD >= "20050919" Then

                strDL = "Select d.Type, h.FileName, h.JobName, d.SeqNo, " & _
                        "d.ViewSw, d.PrintSw, d.PdfSw, d.DoneSw, h.FileBytes, " & _
                        "h.JobDesc, h.RepTitle, h.UserName, " & _
                        "h.MenuOpt, h.JoblibDate, h.JoblibTime, " & _
                        "h.JoblibName, d.DestName, d.ClientLoc, " & _
                        "d.SentDate, d.SentTime, d.BodySw, d.AttachFlag, " & _
                        "d.BodyFileName, d.BodySeqNo, d.AttachSeqNo, " & _
                        "d.CoverLetterCd, d.ClientSentFlag " & _
                        "From DeliverHdr h,  DeliverDtl d " & _
                        " Where h.filename = d.filename and " & _
                        "h.FileName = '" & cUtils.CleanSqlString(FileName) & "' and " & _
                        "d.SeqNo = '" & cUtils.CleanSqlString(SeqNo) & "' " & _
                        "Order By h.JoblibDate, h.JoblibTime Desc"

            Else

                strDL = "Select d.Type, h.FileName, h.JobName, d.SeqNo, " & _
                        "d.ViewSw, d.PrintSw, d.PdfSw, d.DoneSw, h.FileBytes, " & _
                        "h.JobDesc, h.RepTitle, h.UserName, " & _
                        "h.MenuOpt, h.JoblibDate, h.JoblibTime, " & _
                        "h.JoblibName, d.DestName, d.ClientLoc, " & _
                        "d.SentDate, d.SentTime " & _
                        "From DeliverHdr h, DeliverDtl d " & _
                        "Where h.filename = d.filename and " & _
                        "h.FileName = '" & cUtils.CleanSqlString(FileName) & "' and " & _
                        "d.SeqNo = '" & cUtils.CleanSqlString(SeqNo) & "' " & _
                        "Order By h.JoblibDate, h.JoblibTime Desc"

            End If

            dTable = modMain.MdiMainFrm.oPgmsDb.GetDataTable(strDL, False)
            GarreFenDlg.LogMessage("UpdateGridRow, FileName: " & FileName & ", SeqNo: " & SeqNo)

            'this should never happen.
            If dTable Is Nothing Then
                Throw New mdiMainExceptions.RowNotFoundInDeliveryTables(FileName, SeqNo)
            End If

            'find out which row to update....
            Dim iVal As Integer

            Dim dRow As DataRow
            Dim row As Integer = Rows.Fixed
            Dim CurrentRowExists As Boolean
            Dim idx As Integer
            Dim fileType As String
            Dim fCode As String
            Dim reqFile As RequestedFile
            Dim dFile As System.IO.FileInfo

            For Each dRow In dTable.Rows

                strJobLibDate = ""
                strJobLibTime = ""
                cnvJobLibDateTime = Nothing
                ' The FileName parameter is reused as a working variable: it is cleared here and
                ' set from the database row below. The requestedFiles lookup therefore uses the
                ' database's file name together with the caller's SeqNo.
                FileName = ""
                fileType = ""
                idx = -1

                ' Linear scan for a data row whose FileName and SeqNo text equal the database
                ' row's values. When one is found, row keeps its index and CurrentRowExists is
                ' set.
                For row = Rows.Fixed To Rows.Count - 1
                    If Convert.ToString(Item(row, GetColumnNumber("FileName"))) = Convert.ToString(dRow("FileName")) And
                        Convert.ToString(Item(row, GetColumnNumber("SeqNo"))) = Convert.ToString(dRow("SeqNo")) Then

                        CurrentRowExists = True
                        Exit For
                    End If
                Next

                Select Case System.Convert.ToString(dRow("Type"))
                    Case "I", "E", "F"

                        If Not CurrentRowExists Then
                            ' A new row is appended at the end; the sort at the bottom gives it
                            ' its final place.
                            row = Rows.Insert(Rows.Count).Index
                        End If

                        If row = -1 Then
                            Throw New Exception("The row failed to insert for some reason.")
                        End If

                        For iVal = 0 To dTable.Columns.Count - 1
                            ' Same name-based copy as in UpdateGrid, reading each value by
                            ' position instead of by name.
                            Rows(row).Item(GetColumnNumber(dTable.Columns.Item(iVal).ColumnName)) = Convert.ToString(dRow.Item(iVal)).TrimStart()
                        Next

                        If dRow("FileBytes").GetType.Name = "Int64" Then
                            idx = CInt(CLng(dRow("FileBytes")))
                        Else
                            idx = BitConverter.ToInt32(CType(dRow("FileBytes"), Byte()), 0)
                        End If

                        Rows(row).Item(GetColumnNumber("FileBytes")) = Convert.ToString(idx)

                        strJobLibDate = System.Convert.ToString(dRow("JoblibDate"))
                        strJobLibTime = System.Convert.ToString(dRow("JoblibTime"))
                        If strJobLibDate <> "00000000" And strJobLibTime <> "000000" Then
                            cnvJobLibDateTime = cUtil.ConvertDateTimeFromServer(strJobLibDate, strJobLibTime)
                            Rows(row).Item(GetColumnNumber("cnvDateTime")) = cnvJobLibDateTime
                        Else
                            Rows(row).Item(GetColumnNumber("cnvDateTime")) = cnvJobLibDateTime
                        End If

                        Rows(row).Item(GetColumnNumber("SentDate")) = dRow("SentDate")
                        Rows(row).Item(GetColumnNumber("SentTime")) = dRow("SentTime")

                        'Find the menu description now for the file.
                        mMnuOptDesc = ""
                        FindMenuDescriptionFromTree(System.Convert.ToString(dRow("MenuOpt")).TrimEnd(), mMenuTreeNodes)

                        Rows(row).Item(GetColumnNumber("MenuOptDesc")) = mMnuOptDesc

                        'set the type of file
                        '.ARF = 'Report'
                        '.YAC = 'Cube (Nerve Center)'
                        '.TXT = 'Text Document'
                        FileName = System.Convert.ToString(dRow("FileName"))
                        Dim pos As Integer = FileName.LastIndexOf(".")
                        fCode = FileName.Substring(pos + 1)
                        If fCode.Length > 0 Then
                            Select Case fCode.ToUpper
                                Case "ARF"
                                    fileType = "Report"
                                Case "YAC"
                                    fileType = "Cube"
                                Case "TXT"
                                    fileType = "Text Document"
                                Case "XLS"
                                    fileType = "Excel Spreadsheet"
                                Case "CSV"
                                    fileType = "Comma Separated (CSV)"
                                Case "MSG"
                                    fileType = "Outlook Message"
                                Case "PDF"
                                    fileType = "Adobe Acrobat Reader"
                                Case "PCL"
                                    fileType = "Laser - PCL"
                                Case Else
                                    fileType = "Unknown - '" & fCode & "'"
                            End Select
                        End If

                        Rows(row).Item(GetColumnNumber("FileType")) = fileType

                        If modMain.MdiMainFrm.mVersionInterfaces(InterfaceName.Dl_Via).CCYYMMDD >= "20050919" Then
                            Rows(row).Item(GetColumnNumber("BodySw")) = Convert.ToString(dRow("BodySw")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("AttachFlag")) = Convert.ToString(dRow("AttachFlag")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("BodyFileName")) = Convert.ToString(dRow("BodyFileName")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("BodySeqNo")) = dRow("BodySeqNo")
                            Rows(row).Item(GetColumnNumber("AttachSeqNo")) = dRow("AttachSeqNo")
                            Rows(row).Item(GetColumnNumber("CoverLetterCd")) = Convert.ToString(dRow("CoverLetterCd")).TrimEnd()
                            Rows(row).Item(GetColumnNumber("ClientSentFlag")) = Convert.ToString(dRow("ClientSentFlag")).TrimEnd()
                        End If

                        'DoneSw is S, Y,or N.  When it is 'D' it's been 
                        'deleted...when it is 'Y' it's been downloaded, or
                        'when it is 'N' it has not yet been downloaded.
                        'When it is 'S', it means the file is in the process of downloading.
                        'it is a value youself when you open an inbox 
                        'file...your system will set it to a 'Y' after
                        'you open the file.
                        Select Case System.Convert.ToString(dRow("DoneSw"))
                            Case "S"
                                Rows(row).Style = csInProgress
                            Case "Y"
                                ' A Y row whose file is missing from InboxPath is styled as not
                                ' downloaded, but its DoneSw cell keeps the value copied from the
                                ' database.
                                dFile = New System.IO.FileInfo(oConn.InboxPath & "\" & FileName)
                                If dFile.Exists Then
                                    Rows(row).Style = csDownloaded
                                Else
                                    Rows(row).Style = csNotDownloaded
                                End If
                            Case "N", " "
                                Rows(row).Style = csNotDownloaded
                        End Select

                        'This should always be valid since requestedFiles will always
                        'be a dictionary.
                        If Not requestedFiles Is Nothing Then
                            ' A file listed in requestedFiles and not marked OpenFile gets
                            ' csRequestedFromServer, replacing the DoneSw style set just above;
                            ' the entry is looked up by file name and sequence number.
                            reqFile = requestedFiles(FileName, SeqNo)
                            If Not reqFile Is Nothing AndAlso Not reqFile.OpenFile Then
                                Rows(row).Style = csRequestedFromServer
                            End If
                        End If

                End Select

            Next

            If Not sortColArgs Is Nothing Then
                Sort(sortColArgs.Order, sortColArgs.Col)
                ShowSortAt(sortColArgs.Order, sortColArgs.Col)
            End If

            ' Autosizing starts at row 0, so header captions count toward each column's width.
            AutoSizeCols(0, 1, Rows.Count - 1, Cols.Count - 1, 5, CType(2, AutoSizeFlags))

            UpdateSucceeded = True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred updating a delivery grid row.", ex)
        Finally
            If Not dTable Is Nothing Then
                dTable.Dispose()
            End If
            Cursor = Cursors.Default
        End Try

        Return UpdateSucceeded

    End Function


#Region "Email Methods"

    ''' <summary>
    ''' Collects RowFileInfo for a file and for every row that names it as its body file, provided
    ''' each is also present in this grid. The query matches the row for FileName and SeqNo itself,
    ''' plus rows whose BodyFileName and BodySeqNo point to it with DoneSw 'Y' and AttachFlag other
    ''' than 'S'. A Nothing table gives an empty list, and an error gives Nothing.
    ''' </summary>
    Friend Function ValidateEmailGroup(ByVal FileName As String, ByVal SeqNo As String) As ArrayList

        Dim dTable As DataTable
        Dim aList As New ArrayList
        Try
            GarreFenDlg.LogMessage("ValidateEmailGroup, FileName: " & FileName & ", SeqNo: " & SeqNo)

            'use the associated email body file to pass the information
            'to the mailing system.  This information will be pulled
            'from the server database.  If the record does not exist then
            'it will not be added to the arraylist.
            dTable = modMain.MdiMainFrm.oPgmsDb.GetDataTable( _
                    "Select d.Type, h.FileName, h.JobName, d.SeqNo, " & _
                    "d.ViewSw, d.PrintSw, d.DoneSw, h.FileBytes, h.JobDesc, h.RepTitle, h.UserName, " & _
                    "h.MenuOpt, h.JoblibDate, h.JoblibTime, " & _
                    "h.JoblibName, d.DestName, d.ClientLoc, " & _
                    "d.SentDate, d.SentTime, d.BodySw, d.AttachFlag, " & _
                    "d.BodyFileName, d.BodySeqNo, d.AttachSeqNo, " & _
                    "d.CoverLetterCd, d.ClientSentFlag " & _
                    "From DeliverDtl d, DeliverHdr h " & _
                    "Where h.filename = d.filename " & _
                    "and ((d.FileName = '" & cUtils.CleanSqlString(FileName) & "' and " & _
                    "d.SeqNo = '" & cUtils.CleanSqlString(SeqNo) & "') or " & _
                    "(d.BodyFileName = '" & cUtils.CleanSqlString(FileName) & "' and d.BodySeqNo = '" & cUtils.CleanSqlString(SeqNo) & "' and d.DoneSw='Y' " & _
                    "and d.AttachFlag <> 'S')) " & _
                    "Order By h.JoblibDate, h.JoblibTime Desc", False)

            'if no info exists...then just return empty arraylist
            If Not dTable Is Nothing Then

                'now we need to see if the files in question are in the 
                'files grid or not.  If they are then we will get their rows and save them in an
                'arraylist to be passed to the mailer.
                Dim fRow As C1.Win.C1FlexGrid.Row
                Dim ri As RowFileInfo
                Dim dRow As DataRow
                Dim foundRow As Boolean
                For Each dRow In dTable.Rows

                    foundRow = True
                    ' Rows are matched through FindRowWithFileName, so the grid's sort order
                    ' doesn't matter.
                    fRow = FindRowWithFileName(Convert.ToString(dRow("FileName")), Convert.ToString(dRow("SeqNo")))

                    'possible that the file information hasn't been cleared
                    'on the server if the user is receiving a file but during 
                    'the time the file is flagged as available and the time
                    'the emal is being sentm the file is removed from
                    'the server by the user.  
                    If fRow Is Nothing Then
                        ' The first database row with no grid row ends the loop, so the returned
                        ' list holds only the rows matched before it.
                        foundRow = False
                        Exit For
                    End If

                    'get info from that row
                    ri = New RowFileInfo()
                    ' GetFileInfo returns Nothing if reading the row fails, and that Nothing is
                    ' then added as a list entry.
                    ri = GetFileInfo(fRow.Index)

                    'now add it to the list...
                    aList.Add(ri)

                Next

            End If

            Return aList

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateEmailGroup.", ex)
        Finally
            If Not dTable Is Nothing Then
                dTable.Dispose()
            End If
        End Try

        Return Nothing

    End Function

#End Region

#Region "Read Menu Tree Methods"

    ''' <summary>
    ''' Depth-first search for a node whose TreeNodeTag.MenuOption equals menuOpt exactly; the
    ''' node's ModDescription is written into mMnuOptDesc. Each node is tested before its children.
    ''' A match ends only the loop at its own level, so an enclosing level keeps looping and a later
    ''' match overwrites the result. Nodes without a Tag are skipped, but their children are still
    ''' searched. A Nothing collection or a Tag of another type raises an error, which is reported
    ''' and ends the search at that level.
    ''' </summary>
    Private Sub FindMenuDescriptionFromTree(ByVal menuOpt As String, ByVal nodes As TreeNodeCollection)

        Try
            Dim node As TreeNode

            For Each node In nodes

                With node
                    If Not .Tag Is Nothing Then

                        Dim tagInfo As TreeNodeTag = CType(.Tag, TreeNodeTag)
                        ' An empty MenuOption never matches, so an empty menuOpt leaves
                        ' mMnuOptDesc empty.
                        If tagInfo.MenuOption.Length > 0 AndAlso tagInfo.MenuOption = menuOpt Then
                            mMnuOptDesc = tagInfo.ModDescription
                            Exit For
                        End If

                    End If

                    FindMenuDescriptionFromTree(menuOpt, .Nodes)
                End With

            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred finding the menu description in the menu tree.", ex)
        End Try

    End Sub

#End Region

#Region "Clear Grid Methods"

    ''' <summary>
    ''' Removes every row below the fixed rows and keeps the header and column layout. On a grid
    ''' with no data rows, the range count is 0.
    ''' </summary>
    Public Sub ClearGrid()

        Try
            'Removes rows from the grid.
            Me.Rows.RemoveRange(Me.Rows.Fixed, Me.Rows.Count - Me.Rows.Fixed)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred clearing the delivery grid.", ex)
        Finally

        End Try

    End Sub

#End Region

#Region "Column Number Retrieval Method"

    ''' <summary>
    ''' Finds a column's index by name, ignoring case, and scans all columns on every call. When no
    ''' name matches, Number keeps its default of 0, the index of the fixed column named "Fixed", so
    ''' a misspelled name reads and writes that column instead of raising an error. Asking for the
    ''' last fixed column by name shows an error message but still returns its index.
    ''' </summary>
    Friend Function GetColumnNumber(ByVal colName As String) As Integer

        Dim Number As Integer

        Try
            Dim col As Column

            For Each col In Cols
                If col.Name.ToUpper = colName.ToUpper Then
                    If col.Index = Cols.Fixed - 1 Then
                        GarreFenDlg.ShowError("GetColumnNumber is returning a fixed column!")
                    End If
                    Number = col.Index
                    Exit For
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting the column number for the delivery grid.", ex)
        Finally

        End Try

        Return Number

    End Function

#End Region

#Region "DefineGrid Method"

    ''' <summary>
    ''' Resets the grid to one fixed row, one fixed column and 34 named data columns for a page, and
    ''' ties it to the main form's connection. It must run before UpdateGrid and the lookup methods,
    ''' because they all find cells by column name. Name becomes "grd" plus PageName, and Text
    ''' becomes PageName, which UpdateGrid uses as the ClientLoc filter.
    ''' </summary>
    Public Sub DefineGrid(ByVal PageName As String)

        Try

            Dim col As Column

            'Clear the grid first...
            Me.Clear(ClearFlags.All)

            'Now remove the number of cols from the grid.  Set fixed to 1 colunm and remove
            'the rest so that we can add them over again correctly as needed.
            Me.Cols.RemoveRange(0, Me.Cols.Count - 1)

            'Now remove the number of rows from the grid...
            Me.Rows.RemoveRange(0, Me.Rows.Count - 1)

            'Set fixed to be one and then add the rest of the columns.
            Me.Rows.Fixed = 1
            Me.Cols.Fixed = 1
            Me.Cols(0).Width = 20
            ' Inserting 34 columns after the fixed one gives indexes 0 to 34, and each of 1 to 34
            ' is named exactly once below, out of numeric order. Position affects only the
            ' on-screen order, because all other code looks columns up by name; a slot left
            ' unnamed could never be found.
            Me.Cols.InsertRange(1, 34)

            'Set grid properties...
            AutoResize = True

            ' Name is assigned before the columns are set up because the DoneSw column's
            ' visibility tests it.
            Me.Name = "grd" & PageName
            Me.Text = PageName

            ' UpdateGrid and the move methods read Company, UserID and InboxPath from this
            ' connection.
            oConn = modMain.MdiMainFrm.oConn

            ' set format of empty cell
            Styles.EmptyArea.BackColor = Color.LightGoldenrodYellow
            Me.AllowAddNew = False
            Me.AllowDelete = False
            Me.AllowEditing = False
            Me.AllowFreezing = AllowFreezingEnum.None
            Me.AllowDragging = AllowDraggingEnum.Columns
            AllowMerging = AllowMergingEnum.None
            ' ListBox mode selects whole rows, which RemoveSelectedRows and OnMouseDown test
            ' through Rows(i).Selected.
            SelectionMode = SelectionModeEnum.ListBox
            FocusRect = FocusRectEnum.None

            col = Me.Cols(0)
            With col
                .Name = "Fixed"
            End With
            col = Nothing

            'add additional Columns in pGrid
            'Set the key information

            col = Me.Cols(1)
            With col
                .Name = "Type"
                .Caption = "Type"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing

            col = Me.Cols(2)
            With col
                .Name = "FileName"
                .Caption = "File Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(3)
            With col
                .Name = "ViewSw"
                .Caption = "View Switch"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(4)
            With col
                .Name = "PrintSw"
                .Caption = "Print Switch"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(5)
            With col
                .Name = "DoneSw"
                .Caption = "DL'd"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                ' The DL'd column is visible only on the grid whose page name is Inbox.
                .Visible = (Me.Name = "grdInbox")
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(6)
            With col
                .Name = "PdfSw"
                .Caption = "PDF Switch"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(7)
            With col
                .Name = "FileBytes"
                .Caption = "File Bytes"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(23)
            With col
                .Name = "JobDesc"
                .Caption = "Job Desc"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(8)
            With col
                .Name = "RepTitle"
                .Caption = "Title"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(10)
            With col
                .Name = "Via"
                .Caption = "User"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(11)
            With col
                .Name = "JobNumber"
                .Caption = "Job Number"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(12)
            With col
                .Name = "JobName"
                .Caption = "Job Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(13)
            With col
                .Name = "MenuOpt"
                .Caption = "Menu Option"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(14)
            With col
                .Name = "JobLibDate"
                .Caption = "Job Lib Date"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(15)
            With col
                .Name = "JobLibTime"
                .Caption = "Job Lib Time"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(16)
            With col
                .Name = "JobLibName"
                .Caption = "Job Lib Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(17)
            With col
                .Name = "DestName"
                .Caption = "Dest Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(18)
            With col
                .Name = "ClientLoc"
                .Caption = "Location"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(19)
            With col
                .Name = "UserName"
                .Caption = "User Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(20)
            With col
                .Name = "Acnt"
                .Caption = "Company"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(21)
            With col
                .Name = "Server"
                .Caption = "Server"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(22)
            With col
                .Name = "cnvDateTime"
                .Caption = "Date/Time"
                ' This is the only non-string column: a DateTime shown in the general "G" format,
                ' and the default sort key used by UpdateGrid and UpdateGridRow.
                .DataType = System.Type.GetType("System.DateTime")
                .Format = "G"
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(9)
            With col
                .Name = "MenuOptDesc"
                .Caption = "Menu Option Description"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(24)
            With col
                .Name = "FileType"
                .Caption = "File Type"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = True
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(26)
            With col
                .Name = "SentDate"
                .Caption = "SentDate"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(25)
            With col
                .Name = "SentTime"
                .Caption = "SentTime"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(27)
            With col
                .Name = "SeqNo"
                .Caption = "Sequence Number"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(28)
            With col
                .Name = "BodySw"
                .Caption = "Body Switch"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(29)
            With col
                .Name = "AttachFlag"
                .Caption = "Attach Flag"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(30)
            With col
                .Name = "BodyFileName"
                .Caption = "Body File Name"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(31)
            With col
                .Name = "BodySeqNo"
                .Caption = "Body Sequence No"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(32)
            With col
                .Name = "AttachSeqNo"
                .Caption = "Attach Sequence No"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(33)
            With col
                .Name = "CoverLetterCd"
                .Caption = "Cover Letter Code"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing
            col = Me.Cols(34)
            With col
                .Name = "ClientSentFlag"
                .Caption = "Client Sent Flag"
                .DataType = System.Type.GetType("System.String")
                .TextAlign = TextAlignEnum.LeftCenter
                .Visible = False
                .Width = -1
            End With
            col = Nothing

            ' No data rows exist yet, so this autosize fits the header captions only.
            Me.AutoSizeCols(0, 1, Rows.Count - 1, Cols.Count - 1, 5, CType(2, AutoSizeFlags))

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred defining the delivery grid.", ex)
        Finally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Records the hit test, clears the popped-up flag and any tooltip, then adjusts the selection.
    ''' A right click on an unselected data row makes it current and selected so the menu acts on
    ''' it; a right click inside an existing selection keeps that selection. A left click moves the
    ''' current row unless Shift, Alt or Control alone is held, in which case the base grid handles
    ''' the selection.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        Try

            mHitTest = HitTest(e.X, e.Y)
            ' mTimer_Tick shows no tooltip while PoppedUp is True, so each mouse-down resets it.
            ContextMenu.PoppedUp = False
            tt.SetToolTip(Me, "")

            If mHitTest.Row >= Me.Rows.Fixed Then

                'Popup the right-click menu if the user right clicked
                'otherwise if the user left clicked then show the
                'cell they clicked on...
                If e.Button = MouseButtons.Right Then
                    If Me.Selection.IsValid AndAlso Not Me.Rows(mHitTest.Row).Selected Then
                        Me.Row = mHitTest.Row
                        Me.Rows(mHitTest.Row).Selected = True
                    End If
                ElseIf e.Button = MouseButtons.Left And _
                        Not (ModifierKeys = Keys.Shift Or ModifierKeys = Keys.Alt Or ModifierKeys = Keys.Control) Then
                    Me.Row = mHitTest.Row
                End If

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnMouseDown in the delivery grid.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selection through the context menu when a data row is double-clicked with no
    ''' modifier held. mHitTest comes from the preceding mouse-down, so a double-click on the header
    ''' row, or with Control, Shift or Alt held, does nothing.
    ''' </summary>
    Private Sub DeliveryGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If ModifierKeys = Keys.Control Or ModifierKeys = Keys.Shift Or ModifierKeys = Keys.Alt Or mHitTest.Row < Me.Rows.Fixed Then Exit Sub

            Dim fileInfo As RowFileInfo = GetFileInfo(mHitTest.Row)
            If fileInfo Is Nothing Then
                Throw New Exception("Row information not found for Delivery File.")
            End If

            ' A row with an empty FileName yields a RowFileInfo with nothing set, and no open is
            ' attempted for it.
            If fileInfo.FileName.Length > 0 Then
                Dim dgm As ctxGridsDelivery = ContextMenu
                dgm.OpenFile(Me, Me.Selection)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred while double-clicking on the delivery grid.", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Releases what the constructor created beyond the base grid (the italic font of csInProgress,
    ''' the tooltip timer and the ToolTip) and unsubscribes from the shared font-change event, then
    ''' disposes the base control. mDisposed is set after the base call, so a second Dispose does
    ''' nothing.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try

            If Not mDisposed Then

                If Not csInProgress Is Nothing Then
                    If Not csInProgress.Font Is Nothing Then
                        ' Only csInProgress owns a Font created in the constructor; the other
                        ' styles set colours only.
                        csInProgress.Font.Dispose()
                        csInProgress.Font = Nothing
                    End If
                    csInProgress = Nothing
                End If

                If Not mTimer Is Nothing Then
                    mTimer.Stop()
                    mTimer.Dispose()
                    mTimer = Nothing
                End If

                If Not tt Is Nothing Then
                    tt.Dispose()
                    tt = Nothing
                End If

                'remove the events
                RemoveHandler cUtils.OnMenuFontIndexChange, AddressOf Me.UpdateFont

                MyBase.Dispose(disposing)

                'after he calls dispose then call it
                mDisposed = True

                GC.SuppressFinalize(Me)

            End If

        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "An error occurred in DeliveryGrid:Dispose. Please save " & _
                        "a copy of this error message and notify DRADEREX." & vbCrLf & ex.Message & vbCrLf & _
                        ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Raised after every sort, whether from the user or from code, so sortColArgs always holds the
    ''' last sort applied; UpdateGrid, UpdateGridRow and the move and copy methods reuse it.
    ''' </summary>
    Private Sub DeliveryGrid_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs)
        sortColArgs = e
    End Sub

    ''' <summary>
    ''' Handles keyboard actions on key release. With no modifier, Enter opens the selection unless
    ''' the current row's DoneSw is S; if IgnoreEnterKey was set, that one Enter is swallowed
    ''' instead. Delete asks the menu to delete. Control+A selects every data cell, but only when
    ''' there is at least one data row and one data column.
    ''' </summary>
    Private Sub DeliveryGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            If Not e.Control AndAlso Not e.Shift AndAlso Not e.Alt Then
                Dim dgm As ctxGridsDelivery = ContextMenu
                Select Case e.KeyCode
                    Case Keys.Enter
                        If mIgnoreEnterKey Then
                            mIgnoreEnterKey = False
                            Exit Sub
                        Else
                            ' GetFileInfo returns Nothing if reading the row fails; reading
                            ' Downloading then raises an error, which the Catch reports.
                            Dim fInfo As RowFileInfo = GetFileInfo(Me.Row)
                            If Not fInfo.Downloading Then
                                dgm.OpenFile(Me, Me.Selection)
                            End If
                            e.Handled = True
                        End If

                    Case Keys.Delete
                        dgm.DeleteFile(Me, Nothing)
                        e.Handled = True
                End Select

            ElseIf e.Control AndAlso Not e.Shift AndAlso Not e.Alt Then

                Select Case e.KeyCode

                    Case Keys.A
                        If Me.Rows.Count > Me.Rows.Fixed And Me.Cols.Count > Me.Cols.Fixed Then
                            Dim cr As CellRange
                            ' cr spans rows Fixed to Count-1 and columns Fixed to Count-1. With 10
                            ' rows and 35 columns, each with one fixed, that is rows 1 to 9 and
                            ' columns 1 to 34.
                            cr.r1 = Me.Rows.Fixed
                            cr.r2 = Me.Rows.Count - 1
                            cr.c1 = Me.Cols.Fixed
                            cr.c2 = Me.Cols.Count - 1
                            Me.Select(cr)
                        End If

                End Select

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid.DeliveryGrid_KeyUp", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the new row through GetFileInfo only when the first selected row changed and the
    ''' current row is a data row; moving between columns of the same row skips it. Errors from the
    ''' read are reported here.
    ''' </summary>
    Protected Overrides Sub OnAfterRowColChange(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        MyBase.OnAfterRowColChange(e)
        Try

            If Me.Row >= Rows.Fixed Then

                If e.NewRange.r1 <> e.OldRange.r1 Then
                    GetFileInfo(e.NewRange.r1)
                End If

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid.OnAfterRowColChange", ex)
        End Try

    End Sub

#Region "GetFileInfo Method"

    ''' <summary>
    ''' Builds a RowFileInfo from one grid row, defaulting to the current row when rowIdx is -1. A
    ''' row outside the data range, or one with an empty FileName, gives a RowFileInfo with nothing
    ''' set; any error while reading gives Nothing. DoneSw 'Y' maps to DownLoaded and 'S' to
    ''' Downloading, case-insensitively, and ClientSentFlag is True only for an uppercase 'Y'.
    ''' </summary>
    Public Function GetFileInfo(Optional ByVal rowIdx As Integer = -1) As RowFileInfo
        Dim cUtil As New cUtils
        Dim ri As New RowFileInfo

        Try
            If rowIdx = -1 Then rowIdx = Row

            If rowIdx >= Rows.Fixed And rowIdx < Rows.Count Then
                With ri
                    If Convert.ToString(Item(rowIdx, GetColumnNumber("FileName"))).Length > 0 Then
                        .FileName = Convert.ToString(Item(rowIdx, GetColumnNumber("FileName"))).TrimEnd
                        .SeqNo = Convert.ToString(Item(rowIdx, GetColumnNumber("SeqNo"))).TrimEnd
                        .MenuOpt = Convert.ToString(Item(rowIdx, GetColumnNumber("MenuOpt"))).TrimEnd
                        .JobLibName = Convert.ToString(Item(rowIdx, GetColumnNumber("JobLibName"))).TrimEnd

                        ' The JobLibDate cell is converted with Convert.ToDateTime before
                        ' cUtil.ConvertDateToServer. A cell that cannot be converted raises an
                        ' error, and the method then returns Nothing. JobLibDateTime is the
                        ' server-form date followed directly by the server-form time.
                        Dim svrDate As String = cUtil.ConvertDateToServer(Convert.ToDateTime(Me(rowIdx, GetColumnNumber("JobLibDate"))))
                        Dim svrTime As String = cUtil.ConvertTimeToServer(Convert.ToString(Me(rowIdx, GetColumnNumber("JobLibTime"))))
                        .JobLibDateTime = svrDate & svrTime

                        .DownLoaded = (Convert.ToString(Item(rowIdx, GetColumnNumber("DoneSw"))).TrimEnd.ToUpper = "Y")
                        .Downloading = (Convert.ToString(Item(rowIdx, GetColumnNumber("DoneSw"))).TrimEnd.ToUpper = "S")
                        .Title = Convert.ToString(Item(rowIdx, GetColumnNumber("RepTitle"))).TrimEnd
                        .DestName = Convert.ToString(Item(rowIdx, GetColumnNumber("DestName"))).TrimEnd
                        .Type = Convert.ToString(Item(rowIdx, GetColumnNumber("Type"))).TrimEnd
                        .ClientSentFlag = Convert.ToString(Item(rowIdx, GetColumnNumber("ClientSentFlag"))).TrimEnd = "Y"
                        .BodyFileName = Convert.ToString(Item(rowIdx, GetColumnNumber("BodyFileName"))).TrimEnd
                        .PdfSw = Convert.ToString(Item(rowIdx, GetColumnNumber("PdfSw"))).TrimEnd
                        .BodySw = Convert.ToString(Item(rowIdx, GetColumnNumber("BodySw"))).TrimEnd
                        .AttachFlag = Convert.ToString(Item(rowIdx, GetColumnNumber("AttachFlag"))).TrimEnd
                    End If
                End With
            End If

            Return ri

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetFileInfo(RowIndex) for delivery grid.", ex)
        Finally
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same mapping as the row-index overload, read from GridRow.Index but without the range check.
    ''' A Nothing GridRow makes it report the error and return Nothing.
    ''' </summary>
    Public Function GetFileInfo(ByVal GridRow As C1.Win.C1FlexGrid.Row) As RowFileInfo
        Dim cUtil As New cUtils
        Dim ri As New RowFileInfo

        Try
            With ri
                If Convert.ToString(Item(GridRow.Index, GetColumnNumber("FileName"))).Length > 0 Then
                    .FileName = Convert.ToString(Item(GridRow.Index, GetColumnNumber("FileName"))).TrimEnd
                    .SeqNo = Convert.ToString(Item(GridRow.Index, GetColumnNumber("SeqNo"))).TrimEnd
                    .MenuOpt = Convert.ToString(Item(GridRow.Index, GetColumnNumber("MenuOpt"))).TrimEnd
                    .JobLibName = Convert.ToString(Item(GridRow.Index, GetColumnNumber("JobLibName"))).TrimEnd

                    Dim svrDate As String = cUtil.ConvertDateToServer(Convert.ToDateTime(Me(GridRow.Index, GetColumnNumber("JobLibDate"))))
                    Dim svrTime As String = cUtil.ConvertTimeToServer(Convert.ToString(Me(GridRow.Index, GetColumnNumber("JobLibTime"))))
                    .JobLibDateTime = svrDate & svrTime

                    .DownLoaded = (Convert.ToString(Item(GridRow.Index, GetColumnNumber("DoneSw"))).TrimEnd.ToUpper = "Y")
                    .Downloading = (Convert.ToString(Item(GridRow.Index, GetColumnNumber("DoneSw"))).TrimEnd.ToUpper = "S")
                    .Title = Convert.ToString(Item(GridRow.Index, GetColumnNumber("RepTitle"))).TrimEnd
                    .DestName = Convert.ToString(Item(GridRow.Index, GetColumnNumber("DestName"))).TrimEnd
                    .Type = Convert.ToString(Item(GridRow.Index, GetColumnNumber("Type"))).TrimEnd
                    .ClientSentFlag = Convert.ToString(Item(GridRow.Index, GetColumnNumber("ClientSentFlag"))).TrimEnd = "Y"
                    .BodyFileName = Convert.ToString(Item(GridRow.Index, GetColumnNumber("BodyFileName"))).TrimEnd
                    .PdfSw = Convert.ToString(Item(GridRow.Index, GetColumnNumber("PdfSw"))).TrimEnd
                    .BodySw = Convert.ToString(Item(GridRow.Index, GetColumnNumber("BodySw"))).TrimEnd
                    .AttachFlag = Convert.ToString(Item(GridRow.Index, GetColumnNumber("AttachFlag"))).TrimEnd
                End If
            End With

            Return ri

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetFileInfo(GridRow) for delivery grid.", ex)
        Finally
        End Try

        Return Nothing

    End Function

#End Region

    ''' <summary>
    ''' Reads the current row's info when the grid gains focus; any error in that read is reported
    ''' rather than raised.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Try
            GetFileInfo()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in onGotFocus for delivery grid.", ex)
        End Try
    End Sub

#Region "Change Row Style Method"

    ''' <summary>
    ''' Restyles the row for FileName and SeqNo. The FileName cell is compared after trimming its
    ''' trailing spaces, and SeqNo is compared exactly. A missing row is logged rather than shown as
    ''' an error.
    ''' </summary>
    Public Sub ChangeRowStyle(ByVal FileName As String, ByVal SeqNo As String, ByVal CStyle As C1.Win.C1FlexGrid.CellStyle)

        Try

            Dim fRow As C1.Win.C1FlexGrid.Row = FindRowWithFileName(FileName, SeqNo)
            If Not fRow Is Nothing Then
                Rows(fRow.Index).Style = CStyle
            Else
                GarreFenDlg.LogMessage("The Filename '" & FileName & "' could not be found in the Files Grid(s) and the row style was not changed.")
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ChangeRowStyle.", ex)
        Finally

        End Try

    End Sub

#End Region

#Region "Find Row Number using File Name (obsolete)"

    'This looks for the column number using the file name, which is ok as a default
    'parameter but not for the global array index which is what this routine is used
    'for.
    Public Function zzFindRowNumWithFileName(ByVal FileName As String, ByVal SeqNo As String) As Integer

        ' Index of the first data row with this FileName (cell trimmed at the end) and this exact
        ' SeqNo, or -1 when none matches or an error occurs.
        Dim row As Integer = -1
        Dim fNameColNo As Integer
        Dim seqNoColNo As Integer

        Try

            fNameColNo = GetColumnNumber("FileName")
            seqNoColNo = GetColumnNumber("SeqNo")

            Dim r As Integer
            For r = Rows.Fixed To Rows.Count - 1
                If Convert.ToString(Item(r, fNameColNo)).TrimEnd = FileName And Convert.ToString(Item(r, seqNoColNo)) = SeqNo Then
                    row = r
                    Exit For
                End If
            Next

            Return row

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred locating a file in the Files Grid (FindRowNumWithFileName).", ex)
            Return row
        Finally
        End Try

    End Function

#End Region

#Region "Find Delivery File Row Methods"

    ''' <summary>
    ''' Returns the first Row whose FileName cell, trimmed at the end, and SeqNo cell equal the
    ''' arguments, or Nothing. The scan includes the fixed header row. Both comparisons are
    ''' case-sensitive, so callers must pass the values exactly as stored in the grid.
    ''' </summary>
    Public Function FindRowWithFileName(ByVal FileName As String, ByVal SeqNo As String) As C1.Win.C1FlexGrid.Row

        Try

            Dim fNameColNo As Integer = GetColumnNumber("FileName")
            Dim seqNoColNo As Integer = GetColumnNumber("SeqNo")
            Dim fRow As C1.Win.C1FlexGrid.Row

            For Each fRow In Rows
                If Convert.ToString(Item(fRow.Index, fNameColNo)).TrimEnd = FileName And Convert.ToString(Item(fRow.Index, seqNoColNo)) = SeqNo Then
                    Return fRow
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred locating a file in the Files Grid (FindRowWithFileName).", ex)
        Finally
        End Try

        Return Nothing

    End Function

#End Region

    ''' <summary>
    ''' Rebuilds the tooltip text only when the pointer reaches a different row. Over a data cell,
    ''' the text lists the row's type, file name, file type, title, menu option, date, description
    ''' and switches, and the timer is started. Over header rows or the fixed column, the tooltip is
    ''' cleared instead.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        Try

            mHitTest = HitTest(e.X, e.Y)

            If mCurRow <> mHitTest.Row Then
                If mHitTest.Row >= Me.Rows.Fixed And mHitTest.Column >= Me.Cols.Fixed Then
                    mOutPut = ""
                    Dim rowType As String

                    mOutPut &= "Function: "
                    rowType = Convert.ToString(Me(mHitTest.Row, GetColumnNumber("Type"))).TrimEnd
                    ' A Type other than I, E or F adds only the "Function: " label, with no line
                    ' break.
                    If rowType = "I" Then
                        mOutPut &= "I - Inbox" & vbCrLf
                    ElseIf rowType = "E" Then
                        mOutPut &= "E - Email" & vbCrLf
                    ElseIf rowType = "F" Then
                        mOutPut &= "F - Fax" & vbCrLf
                    End If

                    mOutPut &= "FileName: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("FileName"))).TrimEnd & vbCrLf
                    mOutPut &= "FileType: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("FileType"))) & vbCrLf
                    mOutPut &= "Title: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("RepTitle"))) & vbCrLf
                    mOutPut &= "Menu Opt: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("MenuOpt"))) & vbCrLf
                    mOutPut &= "Date/Time: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("cnvDateTime"))) & vbCrLf
                    mOutPut &= "Job Desc: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("JobDesc"))) & vbCrLf
                    mOutPut &= "View: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("ViewSw"))) & vbCrLf
                    mOutPut &= "Print: " & Convert.ToString(Me(mHitTest.Row, GetColumnNumber("PrintSw")))

                    ' mTimer_Tick, not this method, shows the text, so the tooltip waits for the
                    ' timer interval.
                    mTimer.Start()
                Else
                    tt.SetToolTip(Me, "")
                End If
            End If

            mCurRow = mHitTest.Row

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid.OnMouseMove", ex)
        End Try

    End Sub

#Region "Move/Copy Rows Methods"

    ''' <summary>
    ''' Marks one INBOX file as DELETED in DeliverDtl for the current user and company, then removes
    ''' its rows from this grid. The deleted grid's DownLoaded flag is cleared, so it no longer
    ''' reports a completed load. Returns True on success, or False after reporting an error.
    ''' </summary>
    Public Function MoveFromInboxToDeleted(ByVal filename As String, ByVal seqNo As String, ByVal deletedGrid As DeliveryGrid) As Boolean

        Try
            'update the services column to show that this is completed.
            Dim cnt As Integer
            ' A failed update is tried once more with the same statement, and a second failure
            ' falls to the outer Catch. A result of -1 from ExecuteNonQuery is also treated as
            ' failure.
            Try
                cnt = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED' Where dt.ClientLoc = 'INBOX' " & _
                                                        "And dt.FileName= '" & cUtils.CleanSqlString(filename.ToUpper) & "' " & _
                                                        "AND SeqNo='" & cUtils.CleanSqlString(seqNo) & "' AND Via='" & _
                                                        cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' and Acnt='" & _
                                                        cUtils.CleanSqlString(oConn.Company.ToUpper) & "'")
            Catch ex As Exception
                cnt = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED' Where dt.ClientLoc = 'INBOX' " & _
                                                        "And dt.FileName= '" & cUtils.CleanSqlString(filename.ToUpper) & "' " & _
                                                        "AND SeqNo='" & cUtils.CleanSqlString(seqNo) & "' AND Via='" & _
                                                        cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' and Acnt='" & _
                                                        cUtils.CleanSqlString(oConn.Company.ToUpper) & "'")
            End Try

            If cnt = -1 Then
                Throw New Exception("There was an error moving the file to the Deleted page.")
            End If

            If Not deletedGrid Is Nothing Then
                deletedGrid.DownLoaded = False
            End If

            Dim row As Integer
            ' Walks from the bottom so that removing a row does not shift rows still to be
            ' visited, and every matching row is removed, not only the first. The grid's FileName
            ' is compared as given, while the database statement used the uppercased name.
            For row = Rows.Count - 1 To Rows.Fixed Step -1
                If Item(row, GetColumnNumber("FileName")).ToString = filename And _
                    Item(row, GetColumnNumber("SeqNo")).ToString = seqNo Then
                    Rows.Remove(row)
                End If
            Next

            Return True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid:MoveFromInboxToDeleted", ex)
        Finally
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Moves one row to another DeliveryGrid and records the new location in DeliverDtl, using the
    ''' target's parent text, uppercased, as ClientLoc; a DELETED target also sets DeleteDate to
    ''' today in yyyy-MM-dd form. Returns False when the row is not in this grid and True after the
    ''' update; errors go to the caller. The grid rows move before the database update, so a failed
    ''' update leaves the row already in the target grid.
    ''' </summary>
    Public Function MoveRowToGrid(ByVal FileName As String, ByVal SeqNo As String, ByVal MoveToGrid As DeliveryGrid) As Boolean

        Dim cUtil As New cUtils
        Try
            Dim rowToMove As C1.Win.C1FlexGrid.Row = FindRowWithFileName(FileName, SeqNo)
            If rowToMove Is Nothing Then
                Exit Try
            End If

            ' The row's data cells are carried as Clip text, with cells separated by tabs, and
            ' pasted over the new row's data cells in the same order. Both grids therefore need
            ' the column layout that DefineGrid creates.
            Dim dataRange As C1.Win.C1FlexGrid.CellRange = GetCellRange(rowToMove.Index, Cols.Fixed, rowToMove.Index, Cols.Count - 1)
            Dim clipText As String = dataRange.Clip

            Dim ntr As C1.Win.C1FlexGrid.Row = MoveToGrid.Rows.Add
            ' The source style travels with the row, so a downloaded or in-progress colouring
            ' survives the move.
            ntr.Style = Rows(rowToMove.Index).Style
            MoveToGrid.Select(ntr.Index, MoveToGrid.Cols.Fixed, ntr.Index, MoveToGrid.Cols.Count - 1)
            MoveToGrid.Clip = clipText

            If Not MoveToGrid.sortColArgs Is Nothing Then
                MoveToGrid.Sort(MoveToGrid.sortColArgs.Order, MoveToGrid.sortColArgs.Col)
                MoveToGrid.ShowSortAt(MoveToGrid.sortColArgs.Order, MoveToGrid.sortColArgs.Col)
                ' After the re-sort, the first data cell becomes the selection, replacing the
                ' paste selection, and is scrolled into view.
                MoveToGrid.Select(MoveToGrid.Rows.Fixed, MoveToGrid.Cols.Fixed, True)
            End If

            Rows.Remove(rowToMove.Index)

            ' Parent.Text is the hosting page's caption, not the grid's own Text.
            If MoveToGrid.Parent.Text.ToUpper = "DELETED" Then
                Try
                    Dim numRows As Integer = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', " & _
                                                                                "dt.DeleteDate='" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' " & _
                                                                                "Where dt.FileName= '" & cUtils.CleanSqlString(FileName.ToUpper) & "' AND " & _
                                                                                "SeqNo='" & cUtils.CleanSqlString(SeqNo) & "'")
                    If numRows = -1 Then
                        Throw New Exception("There was an error moving the file to the Deleted page.")
                    End If
                Catch ex As Exception
                    ' The retry repeats the same statement. If it also fails, the new error
                    ' carries the SQL text and wraps the first exception.
                    Dim numRows As Integer
                    Try
                        numRows = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', " & _
                                                                       "dt.DeleteDate='" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' " & _
                                                                       "Where dt.FileName= '" & cUtils.CleanSqlString(FileName.ToUpper) & "' AND " & _
                                                                       "SeqNo='" & cUtils.CleanSqlString(SeqNo) & "'")
                    Catch ex2 As Exception
                        Throw New Exception("Data access error. SQL - Update DeliverDtl dt Set dt.ClientLoc='DELETED', " & _
                                                "dt.DeleteDate='" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' " & _
                                                "Where dt.FileName= '" & FileName.ToUpper & "' AND " & _
                                                "SeqNo='" & SeqNo & "'", ex)
                    End Try
                    If numRows = -1 Then
                        Throw New Exception("There was an error moving the file to the Deleted page.")
                    End If
                End Try
            Else
                Try
                    Dim numRows As Integer = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='" & _
                                                cUtils.CleanSqlString(MoveToGrid.Parent.Text.ToUpper) & "' " & _
                                                "Where dt.FileName= '" & cUtils.CleanSqlString(FileName.ToUpper) & "' AND " & _
                                                "SeqNo='" & cUtils.CleanSqlString(SeqNo) & "'")
                    If numRows = -1 Then
                        Throw New Exception("There was an error moving the file to the Deleted page.")
                    End If
                Catch ex As Exception
                    Dim numRows As Integer
                    Try
                        numRows = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='" & _
                                                    cUtils.CleanSqlString(MoveToGrid.Parent.Text.ToUpper) & "' " & _
                                                    "Where dt.FileName= '" & cUtils.CleanSqlString(FileName.ToUpper) & "' AND " & _
                                                    "SeqNo='" & cUtils.CleanSqlString(SeqNo) & "'")
                    Catch ex2 As Exception
                        Throw New Exception("Data access error. SQL - Update DeliverDtl dt Set dt.ClientLoc='" & _
                                                    cUtils.CleanSqlString(MoveToGrid.Parent.Text.ToUpper) & "' " & _
                                                    "Where dt.FileName= '" & FileName.ToUpper & "' AND " & _
                                                    "SeqNo='" & SeqNo & "'", ex)
                    End Try
                    If numRows = -1 Then
                        Throw New Exception("There was an error moving the file to the Deleted page.")
                    End If
                End Try
            End If

            Return True

        Catch ex As Exception
            Throw ex
        Finally
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Copies one row's data cells to the end of another DeliveryGrid through Clip text and
    ''' re-sorts the target. Unlike MoveRowToGrid, it leaves the source row, the row style and the
    ''' database unchanged. A missing row is reported, and nothing is copied.
    ''' </summary>
    Public Sub CopyRowToGrid(ByVal FileName As String, ByVal SeqNo As String, ByVal CopyToGrid As DeliveryGrid)

        Try
            Dim rowToMove As C1.Win.C1FlexGrid.Row = FindRowWithFileName(FileName, SeqNo)
            If rowToMove Is Nothing Then
                GarreFenDlg.ShowError("The file's row could not be " & _
                    "found in the grid '" & Name & "' for filename '" & _
                    FileName & "' and seqno '" & SeqNo & "'")
                Exit Sub
            End If

            Dim dataRange As C1.Win.C1FlexGrid.CellRange = GetCellRange(rowToMove.Index, Cols.Fixed, rowToMove.Index, Cols.Count - 1)
            Dim clipText As String = dataRange.Clip

            Dim ntr As C1.Win.C1FlexGrid.Row = CopyToGrid.Rows.Add()
            CopyToGrid.Select(ntr.Index, CopyToGrid.Cols.Fixed, ntr.Index, CopyToGrid.Cols.Count - 1)
            CopyToGrid.Clip = clipText

            If Not CopyToGrid.sortColArgs Is Nothing Then
                CopyToGrid.Sort(CopyToGrid.sortColArgs.Order, CopyToGrid.sortColArgs.Col)
                CopyToGrid.ShowSortAt(CopyToGrid.sortColArgs.Order, CopyToGrid.sortColArgs.Col)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CopyRowToGrid.", ex)
        Finally
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Runs once per timer start: it stops the timer, then shows mOutPut if the last hit test is
    ''' still on a data cell and the menu is not popped up. DebuggerStepThrough keeps the debugger
    ''' from stepping into it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        Try
            mTimer.Stop()
            If mHitTest.Row >= Me.Rows.Fixed And mHitTest.Column >= Me.Cols.Fixed Then
                If Not ContextMenu.PoppedUp Then
                    tt.SetToolTip(Me, mOutPut)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeliveryGrid.mTimer_Tick.", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Moves this page's rows whose SentDate is on or before the cutoff (now minus tsArchive) to
    ''' DELETED in the database, clears DownLoaded, and removes the matching grid rows. The cutoff
    ''' is formatted yyyy-MM-dd and compared as a string, which orders like the dates because the
    ''' fields are zero-padded and largest first; a SentDate cell in any other form is compared
    ''' character by character.
    ''' </summary>
    Private Sub DeleteOldFiles()

        Try

            '***********************************************************************
            '                   DEPRECATED 10/10/2007
            '***********************************************************************
            'Now check for rows to remove from the screen.  The rows
            'that should be removed is any row that has a sentdate equals
            'to the sentdate minus the number of days as a registry value
            'that has a default of 30.  For example if it's 01/01/2006 and
            'the archive days is 30 then this routine should remove items
            'with a sentdate of 12/02/2005.
            Dim removeCtr As Integer
            Try
                removeCtr = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED' " & _
                                                                "Where dt.ClientLoc = '" & cUtils.CleanSqlString(Me.Text.ToUpper) & "' And " & _
                                                                "dt.SentDate <='" & Format(cUtils.GetDateTime.Subtract(tsArchive), "yyyy-MM-dd") & "' " & _
                                                                "AND Via='" & cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' and Acnt='" & cUtils.CleanSqlString(oConn.Company.ToUpper) & "'")
            Catch ex As Exception
                removeCtr = modMain.MdiMainFrm.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED' " & _
                                                                "Where dt.ClientLoc = '" & cUtils.CleanSqlString(Me.Text.ToUpper) & "' And " & _
                                                                "dt.SentDate <='" & Format(cUtils.GetDateTime.Subtract(tsArchive), "yyyy-MM-dd") & "' " & _
                                                                "AND Via='" & cUtils.CleanSqlString(oConn.UserID.ToUpper) & "' and Acnt='" & cUtils.CleanSqlString(oConn.Company.ToUpper) & "'")
            End Try

            If removeCtr = -1 Then
                Throw New Exception("There was an error moving the file to the Deleted page.")
            End If

            'this assures the files are redownloaded from the 800 server.
            DownLoaded = False

            Dim row As Integer
            'This routine handles old files.
            For row = Rows.Count - 1 To Rows.Fixed Step -1
                ' Bottom-up walk, so removals do not shift rows still to be checked.
                If Item(row, GetColumnNumber("SentDate")).ToString <= Format(cUtils.GetDateTime.Subtract(tsArchive), "yyyy-MM-dd") Then
                    Rows.Remove(row)
                End If
            Next

            Exit Try

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DeleteOldFiles.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every selected data row while the grid is hidden and, when it is hosted on an
    ''' outPage, while the page caption shows a wait message. Rows are removed from the bottom up so
    ''' the indexes still to check do not shift. Finally restores the original visibility, caption
    ''' and cursor, even after an error.
    ''' </summary>
    Public Sub RemoveSelectedRows()

        Dim oPage As outPage
        Dim bookmark As String

        ' Captured before hiding, so Finally restores the original state rather than forcing the
        ' grid visible.
        Dim visibility As Boolean = Visible

        Try

            ' Locking on the grid instance serializes callers that lock the same object.
            SyncLock Me

                Visible = False

                If TypeOf Parent Is outPage Then
                    oPage = CType(Parent, outPage)
                    bookmark = oPage.Text
                    oPage.Text = "Updating please wait..."
                End If

                Cursor = Cursors.WaitCursor

                Dim idx As Integer
                For idx = Rows.Count - 1 To Rows.Fixed Step -1
                    If Rows(idx).Selected Then
                        Rows.Remove(idx)
                    End If
                Next

                If idx > Rows.Count - 1 And idx >= Rows.Fixed Then
                    Rows(idx).Selected = True
                End If

            End SyncLock

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveSelectedRows.", ex)
        Finally
            Visible = visibility
            If Not oPage Is Nothing Then
                oPage.Text = bookmark
            End If
            Cursor = Cursors.Default
        End Try

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Any key press clears PoppedUp, so tooltips can appear again.
        ContextMenu.PoppedUp = False
    End Sub

    Protected Overrides Sub OnKeyDownEdit(ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs)
        MyBase.OnKeyDownEdit(e)
        ContextMenu.PoppedUp = False
    End Sub

    ''' <summary>
    ''' Calls the base first, which raises AfterSort and so updates sortColArgs, then selects the
    ''' first data row in the sorted column and scrolls it into view.
    ''' </summary>
    Protected Overrides Sub OnAfterSort(ByVal e As SortColEventArgs)
        MyBase.OnAfterSort(e)
        Me.Select(Me.Rows.Fixed, e.Col, True)
    End Sub

End Class
