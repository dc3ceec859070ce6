' Runs five file actions on the rows of one delivery grid: print, copy, move, export and delete.
' When a tunnel manager exists, the tunnel is checked first. The method then walks the grid's rows
' and finds each file by joining the inbox folder with the row's file name. It acts on each file
' through a printer, the file system, the database or another grid. A shared lock flag stays
' raised for the whole run, and the Finally always clears it and closes any progress form still
' open. Files printed from the inbox grid are queued during the print loop and moved to the
' Deleted grid once the Select is done.
Option Explicit On

Imports System.Windows.Forms
Imports Draderex.Utils.Acrobat
Imports System.Data
Imports Draderex.Utils
Imports System.IO
Imports System.IO.FileSystemWatcher
Imports System.Threading
Imports System.Collections
Imports DraderexAgent.TunnelAgent
Imports System.Drawing.Printing
Imports DRADEREXScreen.Core
Imports DRADEREXAgent
Imports DRADEREXAgent.Methods

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    ''' <summary>
    ''' Acts on the selected rows of grd according to FileFunc. PrinterName picks the printer to
    ''' print to; when it is Nothing, the reader or default-printer paths are used instead. Any
    ''' exception ends the whole batch and is reported through ShowError, including one rethrown
    ''' after a single file fails. Files after the failing one are left untouched.
    ''' </summary>
    Public Sub CopyMoveDeleteGridFile(ByVal grd As ZalsaVio.DeliveryGrid, ByVal FileFunc As ctxGridsDelivery.FileFunction, ByVal PrinterName As String)
        Dim PrintProgress As SoltaVel.Progress
        Dim arRemoves As New ArrayList
        Dim ErrLog As New Draderex.Utils.Win32
        ' Every branch finds a file on disk by joining this inbox path directly with the row's
        ' FileName, so the grid row and the folder must agree on the name.
        Dim sPath As String = oUtils.FixPath(oConn.InboxPath)
        Dim bGridVisible As Boolean
        Try
            Draderex.Utils.GarreFenDlg.LogMessage("CopyMoveDeleteGridFile")
            ' With no tunnel manager the method goes ahead. With one, a ping is sent first and the
            ' method returns at once unless the tunnel then reports the connected state. Returning
            ' here still runs the Finally, which clears the lock and resets the cursor.
            If TunnelMgr IsNot Nothing Then
                TestTunnelToSeeIfCanSendPing(True)
                If TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.ConnectedState Then Exit Sub
            End If

            ' Collects the names of skipped rows, one per line. It stays Nothing until a row is
            ' skipped, so the Nothing checks before each closing message mean every selected row
            ' was handled.
            Dim sFileNamesOpenThatWereNotCopiedMovedDeleted As String
            Dim sFullPath As String
            Dim iCurrRow As Integer
            Dim rar As RowFileInfo
            Dim iRowsAffected As Integer

            ' The starting visibility is saved so the grid can be shown again after moves and
            ' deletes hide it. If reading it fails, the flag stays False and every later restore
            ' leaves the grid hidden.
            Try
                bGridVisible = grd.Visible
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.LogMessage("CopyMoveDeleteGridFile Grid visible property bug!")
            End Try
            ' Raised for the whole operation; the Finally clears it on every exit path, including
            ' early returns and exceptions.
            mLockDeliveryGrid = True
            Select Case FileFunc
                Case ctxGridsDelivery.FileFunction.Print
                    Draderex.Utils.GarreFenDlg.LogMessage("Print - CopyMoveDeleteGridFile")
                    ' The bar's maximum is the full row count, fixed rows included, because the
                    ' loop below steps it once for every row it visits, printed or not.
                    PrintProgress = New SoltaVel.Progress
                    With PrintProgress
                        .Text = "Printing Files..."
                        .pb1.Minimum = 0
                        .pb1.Maximum = grd.Rows.Count
                        Me.AddOwnedForm(PrintProgress)
                        .Show()
                    End With
                    Me.Cursor = Cursors.WaitCursor
                    For Each r As C1.Win.C1FlexGrid.Row In grd.Rows
                        ' A row is printed when it is selected or, in the reprint mode, when it
                        ' carries the failed-to-print style. Or evaluates both sides, and the
                        ' AndAlso chain on the right keeps the Style lookup away from a row that
                        ' has no style.
                        If r.Selected = True Or (mPrintFailedToPrintFiles = True AndAlso r.Style IsNot Nothing AndAlso r.Style.Name = grd.csFailedToPrint.Name) Then
                            Dim fi As RowFileInfo = grd.GetFileInfo(r)
                            ' Rows still downloading are passed over silently but still advance
                            ' the progress bar.
                            If fi.Downloading = False Then
                                sFullPath = sPath & fi.FileName
                                PrintProgress.BringToFront()
                                PrintProgress.lblStatus.Text = "Printing " & fi.FileName
                                ' Cancel is only checked between files, after the status label
                                ' already names the next one, so a file already sent is not
                                ' interrupted.
                                If PrintProgress.Cancelled = True Then Exit For
                                ' Two near-identical sets of branches follow: this one targets the
                                ' named printer, and the Else uses defaults. In each, the file
                                ' type is chosen by a case-sensitive suffix test. So "a.pdf" in
                                ' lower case falls through to the raw-printer branch at the end.
                                If Not PrinterName Is Nothing Then
                                    If fi.FileName.EndsWith(".PDF") Then
                                        ' The PDF goes to the registered reader only when
                                        ' GetPDFPathName finds one and it is Acrobat or Acrobat
                                        ' Reader. The command line quotes the reader path, the
                                        ' file and the printer name. Shell is told not to wait, so
                                        ' print errors inside the reader never reach this method
                                        ' and the row keeps its style.
                                        Dim sOutPath As String = ShellInfo.GetPDFPathName(sFullPath)
                                        If sOutPath IsNot Nothing AndAlso ShellInfo.IsAcrobatOrAcroRd(sOutPath) Then
                                            Dim sOptions As String = " /s /t /h /n "
                                            Shell("""" & sOutPath & """" & sOptions & """" & sFullPath & """ """ & PrinterName & """", AppWinStyle.Hide, False, -1)
                                        Else
                                            ' Without a usable reader, the row is marked
                                            ' failed-to-print and Acrobat.GetAcrobatReader is
                                            ' called. The whole method then returns, so later
                                            ' selected rows are not printed; the Finally closes
                                            ' the progress form.
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Dim Acro As New Draderex.Utils.Acrobat
                                            Acro.GetAcrobatReader()
                                            Exit Sub
                                        End If

                                    ElseIf fi.FileName.EndsWith(".PCL") Then
                                        ' PCL data is sent unchanged: the file's bytes are read in
                                        ' one call and written to a raw print document opened on
                                        ' the chosen printer.
                                        Dim win32StartPrinter As New Draderex.Utils.Win32Printer
                                        Dim win32File As FileStream = Nothing
                                        Try
                                            With win32StartPrinter
                                                If PrinterName Is Nothing Then
                                                    .Open(Draderex.Utils.PrintingDocs.DefaultPrinterName)
                                                Else
                                                    .Open(PrinterName)
                                                End If
                                                .StartDoc(fi.FileName)
                                                .StartPage()
                                                win32File = New FileStream(sPath & fi.FileName, FileMode.Open, FileAccess.Read)
                                                Dim win32FileData(win32File.Length) As Byte
                                                win32File.Read(win32FileData, 0, win32File.Length)
                                                .Write(win32FileData, win32File.Length)
                                            End With
                                            ' A reprinted PCL file loses its failed-to-print mark.
                                            ' Every PCL file printed from the inbox grid is queued
                                            ' for removal, whatever the reprint mode, unlike the
                                            ' ARF and raw branches.
                                            If r.Style IsNot Nothing AndAlso r.Style.Name = grd.csFailedToPrint.Name Then
                                                grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csDownloaded)
                                            End If
                                            If grd.Name = "grdInBox" Then
                                                ' A clone is queued because the row itself is moved
                                                ' only after the print loop has finished with every
                                                ' row.
                                                rar = fi.Clone
                                                arRemoves.Add(rar)
                                            End If
                                        Catch ex As Exception
                                            ' The failure mark is set before rethrowing, so the
                                            ' row stays tagged for a later reprint pass even
                                            ' though the batch stops here.
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Throw New Exception("An exception occurred printing the PCL document '" & fi.FileName & "'.", ex)
                                        Finally
                                            ' Runs on success and failure alike, so the printer
                                            ' handle and the file stream are released before any
                                            ' exception leaves the branch.
                                            win32StartPrinter.Dispose()
                                            If win32File IsNot Nothing Then win32File.Close()
                                        End Try
                                    ElseIf fi.FileName.EndsWith(".ARF") Then
                                        ' Four slots: slot 0 is left unset, then come the file
                                        ' path, the /P switch and the printer name, in that order.
                                        ' The array is wrapped in a CommandLine that is passed to
                                        ' the report's Open. The default-printer branch below
                                        ' builds the same list without the printer.
                                        Dim InputArgs(3) As String
                                        Dim rpt As New TalmeLio.AMSReport(False)
                                        InputArgs(1) = sPath & fi.FileName
                                        InputArgs(2) = "/P"
                                        InputArgs(3) = PrinterName
                                        Dim cmdLine As New TalmeLio.CommandLine(InputArgs)
                                        Try
                                            rpt.Open(sPath & fi.FileName, cmdLine)
                                            rpt.Print()
                                        Catch ex As Exception
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Throw ex
                                        Finally
                                            rpt.Dispose()
                                        End Try
                                        If r.Style IsNot Nothing AndAlso r.Style.Name = grd.csFailedToPrint.Name Then
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csDownloaded)
                                        End If
                                        ' ARF files on the inbox grid are queued for removal only
                                        ' in the reprint mode; a first print leaves them where
                                        ' they are.
                                        If mPrintFailedToPrintFiles Then
                                            If grd.Name = "grdInBox" Then
                                                rar = fi.Clone
                                                arRemoves.Add(rar)
                                            End If
                                        End If
                                    Else
                                        ' Any other extension is treated like PCL and sent raw to
                                        ' the printer. It is queued only in the reprint mode, and
                                        ' a failed-to-print mark is not cleared when it succeeds.
                                        Dim win32StartPrinter As New Draderex.Utils.Win32Printer
                                        Dim win32File As FileStream = Nothing
                                        Try
                                            With win32StartPrinter
                                                If PrinterName Is Nothing Then
                                                    .Open(Draderex.Utils.PrintingDocs.DefaultPrinterName)
                                                Else
                                                    .Open(PrinterName)
                                                End If
                                                .StartDoc(fi.FileName)
                                                .StartPage()
                                                win32File = New FileStream(sPath & fi.FileName, FileMode.Open, FileAccess.Read)
                                                Dim win32FileData(win32File.Length) As Byte
                                                win32File.Read(win32FileData, 0, win32File.Length)
                                                .Write(win32FileData, win32File.Length)
                                            End With
                                            If mPrintFailedToPrintFiles Then
                                                If grd.Name = "grdInBox" Then
                                                    rar = fi.Clone
                                                    arRemoves.Add(rar)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Throw New Exception("An exception occurred printing the document '" & fi.FileName & "'.", ex)
                                        Finally
                                            win32StartPrinter.Dispose()
                                            If win32File IsNot Nothing Then win32File.Close()
                                        End Try
                                    End If
                                Else
                                    If fi.FileName.EndsWith(".PDF") Then
                                        Dim sOutPath As String = ShellInfo.GetPDFPathName(sFullPath)
                                        If sOutPath IsNot Nothing AndAlso ShellInfo.IsAcrobatOrAcroRd(sOutPath) Then
                                            ' Without a printer name, the reader is started
                                            ' visible and focused, with its own set of switches
                                            ' and no printer argument.
                                            Dim sOptions As String = " /s /p /n "
                                            Shell("""" & sOutPath & """" & sOptions & """" & sFullPath & """", AppWinStyle.NormalFocus, False, -1)
                                        Else
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Dim Acro As New Draderex.Utils.Acrobat
                                            Acro.GetAcrobatReader()
                                            Exit Sub
                                        End If

                                    ElseIf fi.FileName.EndsWith(".PCL") Then
                                        Dim win32StartPrinter As New Draderex.Utils.Win32Printer
                                        Dim win32File As FileStream = Nothing
                                        Try
                                            With win32StartPrinter
                                                If PrinterName Is Nothing Then
                                                    .Open(Draderex.Utils.PrintingDocs.DefaultPrinterName)
                                                Else
                                                    .Open(PrinterName)
                                                End If
                                                .StartDoc(fi.FileName)
                                                .StartPage()
                                                win32File = New FileStream(sPath & fi.FileName, FileMode.Open, FileAccess.Read)
                                                Dim win32FileData(win32File.Length) As Byte
                                                win32File.Read(win32FileData, 0, win32File.Length)
                                                .Write(win32FileData, win32File.Length)
                                            End With
                                            If r.Style IsNot Nothing AndAlso r.Style.Name = grd.csFailedToPrint.Name Then
                                                grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csDownloaded)
                                            End If
                                            If grd.Name = "grdInBox" Then
                                                rar = fi.Clone
                                                arRemoves.Add(rar)
                                            End If
                                        Catch ex As Exception
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csEmailFaxNotSent)
                                            Throw New Exception("An exception occurred printing the PCL document '" & fi.FileName & "'.", ex)
                                        Finally
                                            win32StartPrinter.Dispose()
                                            If win32File IsNot Nothing Then win32File.Close()
                                        End Try
                                    ElseIf fi.FileName.EndsWith(".ARF") Then
                                        ' Three slots here: slot 0 unset, then the path and /P. No
                                        ' printer is passed to the report.
                                        Dim InputArgs(2) As String
                                        Dim rpt As New TalmeLio.AMSReport(False)
                                        InputArgs(1) = sPath & fi.FileName
                                        InputArgs(2) = "/P"
                                        Dim cmdLine As New TalmeLio.CommandLine(InputArgs)
                                        Try
                                            rpt.Open(sPath & fi.FileName, cmdLine)
                                            rpt.Print()
                                        Catch ex As Exception
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Throw ex
                                        Finally
                                            rpt.Dispose()
                                        End Try
                                        If r.Style IsNot Nothing AndAlso r.Style.Name = grd.csFailedToPrint.Name Then
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csDownloaded)
                                        End If
                                        If mPrintFailedToPrintFiles Then
                                            If grd.Name = "grdInBox" Then
                                                rar = fi.Clone
                                                arRemoves.Add(rar)
                                            End If
                                        End If
                                    Else
                                        Dim win32StartPrinter As New Draderex.Utils.Win32Printer
                                        Dim win32File As FileStream = Nothing
                                        Try
                                            With win32StartPrinter
                                                If PrinterName Is Nothing Then
                                                    .Open(Draderex.Utils.PrintingDocs.DefaultPrinterName)
                                                Else
                                                    .Open(PrinterName)
                                                End If
                                                .StartDoc(fi.FileName)
                                                .StartPage()
                                                win32File = New FileStream(sPath & fi.FileName, FileMode.Open, FileAccess.Read)
                                                Dim win32FileData(win32File.Length) As Byte
                                                win32File.Read(win32FileData, 0, win32File.Length)
                                                .Write(win32FileData, win32File.Length)
                                            End With
                                            If mPrintFailedToPrintFiles Then
                                                If grd.Name = "grdInBox" Then
                                                    rar = fi.Clone
                                                    arRemoves.Add(rar)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            grd.ChangeRowStyle(fi.FileName, fi.SeqNo, grd.csFailedToPrint)
                                            Throw New Exception("An exception occurred printing the document '" & fi.FileName & "'.", ex)
                                        Finally
                                            win32StartPrinter.Dispose()
                                            If win32File IsNot Nothing Then win32File.Close()
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                        ' Stepped for every row, selected or not, so the bar ends at the row
                        ' count. On cancel the loop exits early and the bar stops short.
                        PrintProgress.pb1.Value += 1
                        PrintProgress.Refresh()
                    Next

                    ' On the normal path the progress form is removed here and set to Nothing, so
                    ' the Finally does not close it a second time.
                    Me.Cursor = Cursors.Default
                    Me.RemoveOwnedForm(PrintProgress)
                    PrintProgress.Close()
                    PrintProgress.Dispose()
                    PrintProgress = Nothing
                ' Copy and Move share the destination dialog and the page set-up. Only Move goes
                ' on to shift rows; for Copy, nothing further happens here once the pages exist.
                Case ctxGridsDelivery.FileFunction.Copy, ctxGridsDelivery.FileFunction.Move
                    Draderex.Utils.GarreFenDlg.LogMessage("Copy - CopyMoveDeleteGridFile")

                    Dim MaintFiles As New FileMaint
                    Dim Page As C1.Win.C1Command.C1OutPage

                    ' The destinations offered are all pages whose first control is a
                    ' DeliveryGrid, except the page holding grd itself, listed by their tab text.
                    For Each Page In AmsFiles.Pages
                        If TypeOf Page.Controls(0) Is DeliveryGrid Then
                            If Not grd Is CType(Page.Controls(0), DeliveryGrid) Then
                                MaintFiles.AmsListBox1.Items.Add(Page.Text)
                            End If
                        End If
                    Next
                    ' The first destination is preselected when there is one, so a plain OK still
                    ' returns a page.
                    If MaintFiles.AmsListBox1.Items.Count > 0 Then MaintFiles.AmsListBox1.SelectedIndex = 0
                    MaintFiles.StartPosition = FormStartPosition.CenterParent
                    MaintFiles.ShowDialog(Me)
                    If MaintFiles.DialogResult = DialogResult.OK Then
                        ' The dialog is hidden and the form repainted, with a 100 ms pause, before
                        ' the wait cursor and the busy loop take over the UI thread.
                        MaintFiles.Hide()
                        Me.Refresh()
                        System.Threading.Thread.Sleep(100)
                        Me.Cursor = Cursors.WaitCursor
                        ' PageName being Nothing means no destination was chosen, and nothing more
                        ' happens for either function.
                        If Not MaintFiles.PageName Is Nothing Then
                            If MaintFiles.newPages.Count > 0 Then
                                ' Each page name the dialog created is checked against the
                                ' existing tab texts. Only missing ones are added to the form and
                                ' recorded in the database.
                                For x As Integer = 0 To MaintFiles.newPages.Count - 1
                                    Dim bFound As Boolean = False
                                    For Each Page In AmsFiles.Pages
                                        If Page.Text = Convert.ToString(MaintFiles.newPages(x)) Then
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bFound Then
                                        Dim oNewPage(0) As Object
                                        oNewPage(0) = Convert.ToString(MaintFiles.newPages(x))
                                        Dim args() As Object = oNewPage
                                        ' The page is added through Invoke with the marshaler
                                        ' delegate, so the control is created on the form's UI
                                        ' thread.
                                        Me.Invoke(Me.AddOutPageMarshaler, args)

                                        ' When the search by Name finds the new page, Page is left
                                        ' on it, and its TabIndex becomes the stored OutPageIndex
                                        ' below.
                                        For Each Page In AmsFiles.Pages
                                            If Page.Name = Convert.ToString(MaintFiles.newPages(x)) Then
                                                bFound = True
                                                Exit For
                                            End If
                                        Next
                                        ' A row is inserted only when none exists for this user,
                                        ' page text and files tab, so adding one name twice stores
                                        ' it once. The user id is upper-cased with single quotes
                                        ' doubled, and a fresh GUID becomes the page id.
                                        If oAcntDb.ExecuteScaler("Select OutPageIndex from MuClientOutPages Where UserName='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and OutPageText='" & cUtils.CleanSqlString(Convert.ToString(MaintFiles.newPages(x))) & "' and TabPageIndex=" & FILES_TAB_INDEX) Is Nothing Then
                                            Dim sPageId As String = System.Guid.NewGuid.ToString()
                                            oAcntDb.ExecuteNonQuery("Insert into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  values(" & Page.TabIndex & ", '" & cUtils.CleanSqlString(Convert.ToString(MaintFiles.newPages(x))) & "'," & FILES_TAB_INDEX & ", '" & Replace(oConn.UserID.ToUpper, "'", "''") & "', '" & sPageId & "')")
                                        End If
                                    End If
                                Next
                            End If

                            If FileFunc = ctxGridsDelivery.FileFunction.Move Then
                                PrintProgress = New SoltaVel.Progress
                                With PrintProgress
                                    .Text = "Moving Files..."
                                    .pb1.Minimum = 0
                                    .pb1.Maximum = grd.Rows.Count
                                    Me.AddOwnedForm(PrintProgress)
                                    .Show()
                                End With
                                Me.Cursor = Cursors.WaitCursor
                                ' The source grid is hidden while rows leave it and is restored
                                ' from the saved flag afterwards.
                                grd.Visible = False
                                Dim grd2 As DeliveryGrid = GetFilesGridFromPageName(MaintFiles.PageName)
                                ' Rows are walked bottom up, from the last row down to the first
                                ' non-fixed one. MoveRowToGrid takes the row out of grd, and
                                ' walking forward would shift the indexes of the rows still to
                                ' come.
                                For iCurrRow = grd.Rows.Count - 1 To grd.Rows.Fixed Step -1
                                    If grd.Rows(iCurrRow).Selected Then
                                        rar = grd.GetFileInfo(iCurrRow)
                                        ' This reads as (Style.Name = "FileOpen") = False, so the
                                        ' branch runs for rows not marked as open. Open rows are
                                        ' listed and left in place.
                                        If grd.Rows(iCurrRow).Style.Name = "FileOpen" = False Then
                                            If rar.Downloading = False Then
                                                PrintProgress.BringToFront()

                                                PrintProgress.lblStatus.Text = "Moving " & rar.FileName
                                                If PrintProgress.Cancelled = True Then
                                                    Exit For
                                                Else
                                                    grd.MoveRowToGrid(rar.FileName, rar.SeqNo, grd2)

                                                End If
                                            End If
                                        Else
                                            sFileNamesOpenThatWereNotCopiedMovedDeleted = sFileNamesOpenThatWereNotCopiedMovedDeleted & rar.FileName & vbNewLine
                                        End If
                                    End If
                                    PrintProgress.pb1.Value += 1
                                    PrintProgress.Refresh()
                                Next

                                ' Columns are auto-sized only when the destination has at least
                                ' one data row and one scrollable column. The call covers all rows
                                ' and every scrollable column, with 5 as the extra size, and skips
                                ' hidden cells.
                                If grd2.Rows.Count > grd2.Rows.Fixed And grd2.Cols.Count > grd2.Cols.Fixed Then
                                    grd2.AutoSizeCols(0, grd2.Cols.Fixed, grd2.Rows.Count - 1, grd2.Cols.Count - 1, 5, C1.Win.C1FlexGrid.AutoSizeFlags.IgnoreHidden)
                                End If
                                grd.Visible = bGridVisible
                                Me.Cursor = Cursors.Default
                                Me.RemoveOwnedForm(PrintProgress)
                                PrintProgress.Close()
                                PrintProgress.Dispose()
                                PrintProgress = Nothing
                                ' After the progress form is gone, one message lists every open
                                ' file that was skipped.
                                If Not sFileNamesOpenThatWereNotCopiedMovedDeleted Is Nothing Then
                                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There were files open that were not moved: " & vbNewLine & sFileNamesOpenThatWereNotCopiedMovedDeleted, "Files not moved", MessageBoxButtons.OK, MessageBoxIcon.Information)

                                End If

                            End If
                        End If

                    End If
                    ' The maintenance dialog is closed and disposed whatever the user chose.
                    MaintFiles.Close()
                    MaintFiles.Dispose()
                Case ctxGridsDelivery.FileFunction.Export
                    'this builds an arraylist of the files to export, gets the directory from the user,
                    'exports the files to the directory. 
                    Draderex.Utils.GarreFenDlg.LogMessage("Export - CopyMoveDeleteGridFile")
                    Dim CopyToArray As New ArrayList

                    Dim ExportDlg As System.Windows.Forms.SaveFileDialog
                    ExportDlg = New System.Windows.Forms.SaveFileDialog()
                    ' The first pass only gathers rows that are selected, not open and not
                    ' downloading. Open rows are listed for the closing message; downloading rows
                    ' are dropped without mention.
                    For Each r As C1.Win.C1FlexGrid.Row In grd.Rows
                        If r.Selected = True Then
                            rar = grd.GetFileInfo(r)
                            If r.Style.Name <> "FileOpen" Then
                                If rar.Downloading = False Then
                                    CopyToArray.Add(rar)
                                End If
                            Else
                                sFileNamesOpenThatWereNotCopiedMovedDeleted = sFileNamesOpenThatWereNotCopiedMovedDeleted & rar.FileName & vbNewLine
                            End If
                        End If
                    Next

                    ' The second pass asks for a target for each gathered file in turn, starting
                    ' in My Documents. For "report.pdf" the extension is ".pdf", giving the filter
                    ' "*.pdf|*.pdf". A target that already exists is overwritten.
                    For iCurrRow = 0 To CopyToArray.Count - 1
                        rar = CType(CopyToArray.Item(iCurrRow), RowFileInfo)
                        Dim fi As New FileInfo(sPath & rar.FileName)
                        If fi.Exists Then

                            With ExportDlg
                                .InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) 'c:\documents and settings\username\my documents
                                .Title = "Choose where to Export File: " & rar.Title
                                .Filter = "*" & fi.Extension & "|*" & fi.Extension
                                ' FileName keeps the previous file's name after a cancel, so only
                                ' OK copies.
                                If .ShowDialog(Me) = DialogResult.OK Then
                                    fi.CopyTo(.FileName, True)
                                End If
                                .Dispose()
                            End With
                        Else
                            ' A gathered file missing from the inbox folder stops the export at
                            ' that point. Files before it have already been copied, and the
                            ' skipped-files message is not shown.
                            Throw New Exception("File could not be exported!")
                        End If
                    Next
                    If Not sFileNamesOpenThatWereNotCopiedMovedDeleted Is Nothing Then
                        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There were files open that could not be exported: " & vbNewLine & sFileNamesOpenThatWereNotCopiedMovedDeleted, "Files not exported", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Case ctxGridsDelivery.FileFunction.Delete
                    Draderex.Utils.GarreFenDlg.LogMessage("Delete - CopyMoveDeleteGridFile")
                    Dim DeleteItems As New ArrayList

                    ' Selected rows are gathered bottom up, so DeleteItems holds indexes in
                    ' descending order. With rows 3 and 7 selected it holds 7 then 3. Removing row
                    ' 7 first leaves row 3 where it was, which the removal loop below relies on.
                    For iCurrRow = grd.Rows.Count - 1 To grd.Rows.Fixed Step -1
                        If grd.Rows(iCurrRow).Selected = True Then
                            rar = grd.GetFileInfo(iCurrRow)
                            'Do nothing with the file if it is downloading
                            If grd.Rows(iCurrRow).Style.Name = "FileOpen" OrElse rar.Downloading = True Then
                                sFileNamesOpenThatWereNotCopiedMovedDeleted = sFileNamesOpenThatWereNotCopiedMovedDeleted & rar.FileName & vbNewLine
                            Else
                                DeleteItems.Add(iCurrRow)
                            End If
                        End If
                    Next

                    'if the grid is the Deleted grid, this code checks to see if the user is sure they want to delete the files
                    Dim sDeletedText As String
                    ' Rows already on the Deleted grid are removed for good after the user
                    ' confirms. On any other grid, they are marked deleted and moved to the
                    ' Deleted grid without asking.
                    If grd.Text = "Deleted" Then
                        Dim oMbox As New draderexMessageBox
                        ' The wording is plural for two or more rows; one row, or none, uses the
                        ' singular.
                        If DeleteItems.Count > 1 Then
                            sDeletedText = "files"
                        Else
                            sDeletedText = "file"
                        End If
                        Dim Btn As Integer
                        ' No is the default button, so pressing Enter keeps the files. Choosing No
                        ' ends the delete with nothing changed and no skipped-files message.
                        Btn = oMbox.MsgBox(0, "The selected " & sDeletedText & " and all references to it will be deleted. Do you want to Delete the " & sDeletedText & "?", "Confirm Delete", draderexMessageBox.mbFlags.TASKMODAL + vbQuestion + vbYesNo + vbDefaultButton2)
                        If Btn = vbYes Then
                            grd.IgnoreEnterKey = True

                            PrintProgress = New SoltaVel.Progress
                            With PrintProgress
                                .Text = "Deleting Files..."
                                .pb1.Minimum = 0
                                .pb1.Maximum = DeleteItems.Count
                                Me.AddOwnedForm(PrintProgress)
                                .Show()
                            End With
                            PrintProgress.Refresh()
                            Me.Cursor = Cursors.WaitCursor
                            grd.Visible = False
                            For Each CurrRow As Integer In DeleteItems
                                Dim rari As RowFileInfo = grd.GetFileInfo(CurrRow)
                                PrintProgress.BringToFront()
                                PrintProgress.lblStatus.Text = "Deleting " & rari.FileName
                                If PrintProgress.Cancelled = True Then Exit For
                                ' The inbox file is deleted when present. Then the database row
                                ' for this file, sequence number, user and company is marked with
                                ' the final location and the cUtils.GetDateTime date formatted as
                                ' yyyy-MM-dd. Last, the grid row is dropped.
                                Dim oFInfo As New FileInfo(sPath & rari.FileName)
                                If oFInfo.Exists Then oFInfo.Delete()
                                Dim iRet As Integer = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETEDDELETED', dt.DeleteDate = '" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' " & " Where dt.FileName= '" & Replace(rari.FileName.ToUpper, "'", "''") & "' AND SeqNo='" & Replace(rari.SeqNo, "'", "''") & "' AND Via='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                                ' A return of -1 from ExecuteNonQuery is taken as failure. The
                                ' exception ends the batch after this file has already been
                                ' removed from disk.
                                If iRet = -1 Then
                                    Me.Cursor = Cursors.Default
                                    Throw New Exception("There was an error moving the file.")
                                End If
                                ' Removing by index holds up because DeleteItems runs from the
                                ' highest index down.
                                grd.Rows.Remove(CurrRow)
                                PrintProgress.pb1.Value += 1
                                PrintProgress.Refresh()
                            Next
                            grd.Visible = bGridVisible
                            Me.Cursor = Cursors.Default
                            Me.RemoveOwnedForm(PrintProgress)
                            PrintProgress.Close()
                            PrintProgress.Dispose()
                            PrintProgress = Nothing

                            If Not sFileNamesOpenThatWereNotCopiedMovedDeleted Is Nothing Then
                                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "One or more files were open and could not be deleted:" & vbNewLine & sFileNamesOpenThatWereNotCopiedMovedDeleted, "Files not deleted", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            End If
                        End If
                    Else
                        PrintProgress = New SoltaVel.Progress
                        With PrintProgress
                            .Text = "Deleting Files..."
                            .pb1.Minimum = 0
                            .pb1.Maximum = DeleteItems.Count
                            Me.AddOwnedForm(PrintProgress)
                            .Show()
                        End With
                        PrintProgress.Refresh()
                        Me.Cursor = Cursors.WaitCursor
                        grd.Visible = False
                        ' The target is the grid on the page named Deleted. The file stays on
                        ' disk; only its database location and its grid row change.
                        Dim grd2 As DeliveryGrid = GetFilesGridFromPageName("Deleted")
                        For Each CurrRow As Integer In DeleteItems
                            Dim rari As RowFileInfo = grd.GetFileInfo(CurrRow)
                            PrintProgress.BringToFront()

                            PrintProgress.lblStatus.Text = "Deleting " & rari.FileName
                            ' Cancelling stops before the current file is marked, so earlier files
                            ' are already moved and later ones stay where they are.
                            If PrintProgress.Cancelled = True Then Exit For
                            Dim iRet As Integer = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', dt.DeleteDate = '" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' Where dt.FileName= '" & Replace(rari.FileName.ToUpper, "'", "''") & "' AND SeqNo='" & Replace(rari.SeqNo, "'", "''") & "' AND Via='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                            If iRet = -1 Then
                                Me.Cursor = Cursors.Default
                                Throw New Exception("There was an error moving the file to the Deleted page.")
                            End If
                            iRowsAffected = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', dt.DeleteDate = '" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' Where dt.FileName= '" & Replace(rari.FileName.ToUpper, "'", "''") & "' AND SeqNo='" & Replace(rari.SeqNo, "'", "''") & "' AND Via='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                            If iRowsAffected = -1 Then
                                Me.Cursor = Cursors.Default
                                Throw New Exception("There was an error moving the file to the Deleted page.")
                            Else
                                ' The row moves to the Deleted grid only after the update reports
                                ' success.
                                grd.MoveRowToGrid(rari.FileName, rari.SeqNo, grd2)
                                PrintProgress.pb1.Value += 1
                                PrintProgress.Refresh()
                            End If

                        Next
                        grd.Visible = bGridVisible
                        Me.Cursor = Cursors.Default
                        ' Once the moves are done, the Deleted grid's DownLoaded flag is cleared,
                        ' provided that page's grid is found.
                        Dim grid As DeliveryGrid = GetFilesGridFromPageName("Deleted")
                        If Not grid Is Nothing Then
                            grid.DownLoaded = False
                        End If
                        Me.RemoveOwnedForm(PrintProgress)
                        PrintProgress.Close()
                        PrintProgress.Dispose()
                        PrintProgress = Nothing

                        If Not sFileNamesOpenThatWereNotCopiedMovedDeleted Is Nothing Then
                            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "One or more files were open and could not be deleted:" & vbNewLine & sFileNamesOpenThatWereNotCopiedMovedDeleted, "Files not deleted", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        End If

                    End If
            End Select
            'Now handle the printfailedtoprint removals
            If arRemoves.Count > 0 Then
                ' Only the print branch fills arRemoves, so this runs only after printing from the
                ' inbox grid, and only if no exception ended the batch.
                For iFiles As Integer = 0 To arRemoves.Count - 1
                    Dim rfi As RowFileInfo = arRemoves(iFiles)
                    ' Bottom up, as MoveRowToGrid takes the row out of grd.
                    For iRows As Integer = grd.Rows.Count - 1 To grd.Rows.Fixed Step -1

                        Dim RowFile As RowFileInfo = New RowFileInfo
                        RowFile = grd.GetFileInfo(iRows)
                        If RowFile IsNot Nothing Then
                            ' Other rows that share the queued file's non-empty BodyFileName but
                            ' have a different FileName go to the Deleted grid along with it. The
                            ' queued file itself follows once the scan is done.
                            If RowFile.BodyFileName.Length > 0 And RowFile.BodyFileName = rfi.BodyFileName And RowFile.FileName <> rfi.FileName Then
                                grd.MoveRowToGrid(RowFile.FileName, RowFile.SeqNo, Me.grdDeleted)
                            End If
                        End If

                    Next
                    grd.MoveRowToGrid(rfi.FileName, rfi.SeqNo, Me.grdDeleted)

                Next


            End If

            ' The saved visibility is applied again on the normal path, including after Print,
            ' Copy and Export, which never hide the grid.
            If grd IsNot Nothing Then
                grd.Visible = bGridVisible
            End If

        Catch ex As System.Exception
            ' Every error lands here, including the rethrown print failures, and the arRemoves
            ' pass above is skipped for that run.
            ShowError("mdiMain:CopyMoveDeleteGridFile", ex)
        Finally
            mLockDeliveryGrid = False
            Draderex.Utils.GarreFenDlg.LogMessage("CopyMoveDeleteGridFile (Exit)")
            ' This is reached with a live form only when a branch left before its own cleanup,
            ' through an exception or an early Exit Sub; the grid it may have hidden is shown again.
            If Not PrintProgress Is Nothing Then '(cleans up dialog if exception occurs)
                Me.RemoveOwnedForm(PrintProgress)
                PrintProgress.Close()
                PrintProgress.Dispose()
                grd.Visible = bGridVisible
            End If
            ' The cursor is reset on every exit, since several branches set the wait cursor before
            ' steps that can throw.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
