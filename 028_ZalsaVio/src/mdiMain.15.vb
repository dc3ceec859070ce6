' Manages the delivered-file pages of the main window and what happens when a delivered file is
' opened, printed or closed. Every file page holds a DeliveryGrid as its first control, and the
' lookup, clearing and reset routines all find grids that way. Grids whose DownLoaded flag is
' cleared are reloaded through UpdateGrid when a file is looked up by name and sequence. When a
' file process finishes, its ProcDone handler asks the user what to do with the file. It then
' posts WM_FileProcDone with the process ID so the main window carries out the choice later.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports SoltaVel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Report
Imports System.util
Imports System.util.StringHelpers
Imports System.Deployment.Application
Imports Draderex.Utils
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports DevComponents.DotNetBar
Imports ZalsaVio.ctxGridsDelivery.FileFunction
Imports ZalsaVio.ctxGridsUserDefined.FileFunction
Imports ZalsaVio.ctxGridsAdhoc.FileFunction
Imports System.Data.SqlClient
Imports ManagedWifi
Imports ManagedWifi.Wlan
Imports TunnelManagerEventArgs = SolvoVia.SolvoVia.TunnelManagerEventArgs
Imports System.ComponentModel
Imports System.Deployment
Imports IMainInterface
Imports DalreLix

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Clear the grids and then remove the pages themselves.
    ''' Leave the two reserved pages, InBox and Deleted, in place
    ''' but don't clear their datasource to avoid going to the database for heaven's sake.
    ''' </summary>
    Private Sub ClearFilePagesGrids()
        ' Pages to drop are gathered here first and removed after the loop, because removing pages
        ' from AmsFiles.Pages while it is being enumerated would break the For Each.
        Dim list As New ArrayList
        Try
            For Each oPage As C1.Win.C1Command.C1OutPage In AmsFiles.Pages
                ' InBox and Deleted are kept. Their grids are emptied and marked not downloaded,
                ' so the next lookup by filename and sequence calls UpdateGrid to refill them.
                If oPage.Text = "InBox" Or oPage.Text = "Deleted" Then
                    If oPage.Controls.Count > 0 Then
                        If TypeOf oPage.Controls(0) Is DeliveryGrid Then
                            Dim oGrid As DeliveryGrid = DirectCast(oPage.Controls(0), DeliveryGrid)
                            oGrid.oConn = oConn
                            oGrid.DownLoaded = False
                            oGrid.ClearGrid()
                        End If
                    End If
                Else
                    list.Add(oPage)
                End If
            Next
            For pageCount As Integer = 0 To list.Count - 1
                Me.AmsFiles.Pages.Remove(DirectCast(list(pageCount), C1OutPage))
            Next
        Catch ex As Exception
            ShowError("An error occurred clearing file pages grid", ex)
        Finally
        End Try
    End Sub
    Private Sub CheckForFailedPrintJobs()
        Dim failedPrintJobs As Boolean
        Try
            ' Picks rows for this user and company, uppercased with single quotes doubled, that
            ' are flagged to print and done, still in the inbox, and carry the 1800-01-01
            ' DeleteDate that the query treats as not deleted.
            Dim dtFailedPrintJobs As DataTable = Me.oPgmsDb.GetDataTable("Select FileName, SeqNo, DestName From DeliverDtl Where Via = '" & oConn.UserID.ToUpper.Replace("'", "''") & "' and Acnt = '" & oConn.Company.ToUpper.Replace("'", "''") & "' and PrintSw='Y' and DoneSw='Y' and ClientLoc='INBOX' and DeleteDate='1800-01-01'", False)
            If Not dtFailedPrintJobs Is Nothing Then
                Dim FailedJobRow As DataRow
                For Each FailedJobRow In dtFailedPrintJobs.Rows
                    Dim GridRow As C1.Win.C1FlexGrid.Row = grdInbox.FindRowWithFileName(CStr(FailedJobRow("FileName")), CStr(FailedJobRow("SeqNo")))
                    ' A row is only flagged if it is in the inbox grid and its file has been
                    ' downloaded. A row in the not-downloaded style has no local file to reprint.
                    If Not GridRow Is Nothing AndAlso GridRow.Style.Name <> grdInbox.csNotDownloaded.Name Then
                        ' Files already queued in mColFilesToBePrinted are still pending, so they
                        ' are not counted as failed and do not trigger the prompt.
                        If mColFilesToBePrinted(CStr(FailedJobRow("FileName")), CStr(FailedJobRow("SeqNo"))) Is Nothing Then
                            grdInbox.ChangeRowStyle(CStr(FailedJobRow("FileName")), CStr(FailedJobRow("SeqNo")), grdInbox.csFailedToPrint)
                            failedPrintJobs = True
                        End If
                    End If
                Next

                If failedPrintJobs Then

                    'Prompt user to print failed print jobs or delete them.
                    If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There are one or more files in your Inbox that failed to print." & vbNewLine & "These files are highlighted with a " & grdInbox.csFailedToPrint.BackColor.Name & " BackColor and a " & grdInbox.csFailedToPrint.ForeColor.Name & " ForeColor." & vbNewLine &
                        "If you choose 'No' you can print or move the files to the Deleted Files Grid by right-clicking" & vbNewLine &
                        "the mouse over the filename, to avoid seeing this message in the future for these files." & vbNewLine &
                        "Would you like to print them now?", "Print files that failed to print?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Every row selection is cleared before printing, so no earlier selection
                        ' in the inbox is carried into the print call.
                        For Row As Integer = 0 To grdInbox.Rows.Count - 1
                            If grdInbox.Rows(Row).Selected Then
                                grdInbox.Rows(Row).Selected = False
                            End If
                        Next
                        ' The flag is set only for the duration of this print call and cleared
                        ' once CopyMoveDeleteGridFile returns.
                        mPrintFailedToPrintFiles = True
                        CopyMoveDeleteGridFile(grdInbox, ctxGridsDelivery.FileFunction.Print, Nothing)

                        mPrintFailedToPrintFiles = False
                    End If
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckForFailedPrintJobs.", ex)
        End Try
    End Sub

    Public Sub LoadReport(ByVal fp As FileProc)
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:LoadReport")

            ' The status text is cleared in the Finally block, so it also resets when one of the
            ' Exit Sub paths below is taken.
            StatusBarMdiMain1.StatusText = "Loading Report..."
            ErrorLogger("Loading Report")
            ' With no child form attached, nothing is loaded and only the status text changes.
            If Not fp.UIChildForm Is Nothing Then
                Try
                    DirectCast(fp.UIChildForm, Form).Text = oUtils.StripPathFromFileName(fp.ShortName)
                    fp.UIChildForm.OpenFile(fp.FileName)
                    ' A report that opens without throwing but reports an error is closed at once,
                    ' and the preferences delegate below is never attached to it.
                    If DirectCast(fp.UIChildForm, PelteRel.ReportViewerForm).ReportHasError Then
                        fp.UIChildForm.Close()
                        ErrorLogger("Report failed to load")
                        Exit Sub
                    End If
                    ErrorLogger("Finished Loading Report")

                    ' Attached only after a successful load, so this viewer can call back into
                    ' UpdateAllOpenReportViewersPreferences to apply preference changes to every
                    ' open report viewer.
                    DirectCast(fp.UIChildForm, PelteRel.ReportViewerForm).UpdateAllOpenReportPrefs = New PelteRel.ReportViewerForm.UpdateAllOpenReportPrefsDelegate(AddressOf UpdateAllOpenReportViewersPreferences)
                Catch ex As Exception
                    fp.UIChildForm.Close()
                    ' A UIHelperException that has AllowSendToDRADEREX off is not shown; any other
                    ' exception always is.
                    If Not TypeOf ex Is TelvaRen.UIHelperException OrElse DirectCast(ex, TelvaRen.UIHelperException).AllowSendToDRADEREX Then
                        ShowError("An error occurred opening a report.", ex)
                    End If
                    Exit Sub
                End Try
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:LoadReport", ex)
        Finally
            StatusBarMdiMain1.StatusText = ""
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:LoadReport")
        End Try
    End Sub

#Region "Create Tabs"

    ''' <summary>
    ''' Returns True only when a valid default printer exists. If an exception is caught it is
    ''' logged and the function falls through, returning the Boolean default of False.
    ''' </summary>
    Private Function PrintersInstalled() As Boolean
        Try
            ' A new PrinterSettings describes the default printer, and IsValid is False when no
            ' usable printer is installed.
            Dim printerSettings As New Printing.PrinterSettings
            If printerSettings Is Nothing OrElse Not printerSettings.IsValid Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There are no installed printers. You must install a printer before you can view or print reports.", "No Printers Installed!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            'http://support.microsoft.com/kb/958503/en-us
            If printerSettings.PrinterName.ToUpper.Contains("DEFAULT PRINTER IS NOT SET") Then
                Dim msg As String = "Your workstation has printers defined but none is set as the default printer.  You can't view or print reports unless a default printer has been selected in Windows settings. This problem seems to occur with terminal server sessions. You may need help from your computer guy."
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, msg, "Please select a default printer in Windows settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            Return True
        Catch ex As Exception
            ErrorLogger("An error occurred in mdiMain:PrintersInstalled" + vbNewLine + ex.Message + vbNewLine + ex.StackTrace)
        End Try
    End Function
#End Region

#Region "New File procedures for versions > 9.4.1"
    ''' <summary>
    ''' Searches every page whose first control is a DeliveryGrid for a row matching the process's
    ''' ShortName, with trailing spaces trimmed, and its SequenceNo. The first match becomes the
    ''' current row, its file info is loaded, and that grid is returned. Nothing is returned if no
    ''' row matches or an error is shown.
    ''' </summary>
    Public Function GetGridFromFileName(ByVal fp As FileProc) As DeliveryGrid
        Dim fileNameIndex As Integer = -1
        Dim foundgrid As Boolean
        Dim seqNumIndex As Integer = -1
        Try
            For Each oPage As C1.Win.C1Command.C1OutPage In AmsFiles.Pages
                If oPage.Controls.Count > 0 Then
                    If TypeOf oPage.Controls(0) Is DeliveryGrid Then
                        Dim oGrid As DeliveryGrid = DirectCast(oPage.Controls(0), DeliveryGrid)
                        fileNameIndex = oGrid.GetColumnNumber("FileName")
                        seqNumIndex = oGrid.GetColumnNumber("SeqNo")
                        ' A grid missing either key column stops the whole search through the
                        ' catch below, even if a later page could have matched.
                        If fileNameIndex = -1 Or seqNumIndex = -1 Then
                            Throw New Exception("Filename column or Sequence column could not be found!")
                        End If
                        For Each row As C1.Win.C1FlexGrid.Row In oGrid.Rows
                            If CStr(oGrid.Item(row.Index, fileNameIndex)).TrimEnd() = fp.ShortName _
                              And CStr(oGrid.Item(row.Index, seqNumIndex)) = fp.SequenceNo Then
                                oGrid.Row = row.Index
                                oGrid.GetFileInfo(row.Index)
                                foundgrid = True
                                Return oGrid
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            ShowError("An error occurred getting grid from filename by FileProc.", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Works like the FileProc overload, but reloads any grid not yet downloaded before searching
    ''' it and starts at Rows.Fixed so header rows are skipped. For example, after
    ''' ClearFilePagesGrids the InBox grid is refilled here on the first lookup.
    ''' </summary>
    Public Function GetGridFromFileName(ByVal FileName As String, ByVal SequenceNo As String) As DeliveryGrid
        Try
            Dim fileNameIndex As Integer
            Dim foundgrid As Boolean
            Dim seqNumIndex As Integer
            For Each oPage As C1.Win.C1Command.C1OutPage In AmsFiles.Pages
                If oPage.Controls.Count > 0 Then
                    If TypeOf oPage.Controls(0) Is DeliveryGrid Then
                        Dim oGrid As DeliveryGrid = DirectCast(oPage.Controls(0), DeliveryGrid)
                        If Not oGrid.DownLoaded Then
                            oGrid.UpdateGrid()
                        End If

                        fileNameIndex = oGrid.GetColumnNumber("FileName")
                        seqNumIndex = oGrid.GetColumnNumber("SeqNo")
                        For row As Integer = oGrid.Rows.Fixed To oGrid.Rows.Count - 1
                            If CStr(oGrid.Item(row, fileNameIndex)).TrimEnd() = FileName _
                              And CStr(oGrid.Item(row, seqNumIndex)) = SequenceNo Then
                                oGrid.Row = row
                                oGrid.GetFileInfo(row)

                                foundgrid = True
                                Return oGrid
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            ShowError("An error occurred getting grid from filename by Filename and SeqNo.", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The page and its grid share pageName as Name and Text. The grid is the page's only control,
    ''' which is where the other methods look for it as Controls(0).
    ''' </summary>
    Private Sub AddOutPage(ByVal pageName As String)
        Try
            Dim op As New outPage
            op.Text = pageName
            op.Name = pageName

            Dim gridDelivery As New DeliveryGrid
            gridDelivery.Name = pageName
            gridDelivery.Text = pageName
            gridDelivery.DefineGrid(pageName)
            op.Controls.Add(gridDelivery)
            AmsFiles.Pages.Add(op)
            ' Runs after the page is added so the new grid is wired to the same handlers as the
            ' existing file grids.
            UpdateFilesGridsDelegates(gridDelivery)
        Catch ex As Exception
            ShowError("An error occurred adding a page.", ex)
        End Try
    End Sub

    Private Sub DeleteAllLocalDeliveryFiles()
        Try
            Me.Cursor = Cursors.WaitCursor
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "All AMS Report, Cube, and Extract files that have been delivered to your system over time will be deleted. These files can be re-requested from the server at any time." & vbNewLine &
                                        "Are you sure you want to Delete All Local AMS Files?", "Delete All Local AMS Files?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Nothing is deleted while any file process is still open. The user gets the open
                ' file names, one per line, and the method returns.
                If mFileProcs.Count > 0 Then
                    Dim s As String = ""
                    For i As Integer = 0 To mFileProcs.Count - 1
                        s &= mFileProcs(i).ShortName & vbNewLine
                    Next
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "There are files open that must be closed before they can be deleted. Close the following file(s) and try again." & vbNewLine & s, "Open Files!", MessageBoxButtons.OK)
                    Return
                End If
                Dim dirInboxPath As New DirectoryInfo(oConn.InboxPath)
                If dirInboxPath.Exists Then
                    Dim Files As FileInfo() = dirInboxPath.GetFiles
                    Dim i As Integer
                    Dim failedToDelete As New ArrayList
                    For i = 0 To Files.Length - 1
                        ' These four files are kept, and every other file in the inbox folder is
                        ' deleted.
                        If Files(i).Name <> "Menu.csv" And Files(i).Name <> "AMS Help File.txt" And Files(i).Name <> "Company Help File.txt" And Files(i).Name <> "User Help File.txt" Then
                            Try
                                Files(i).Delete()
                            Catch ex As Exception
                                ' A file that fails to delete is recorded with its error and the
                                ' loop continues, so one locked file does not stop the others.
                                failedToDelete.Add(Files(i).Name & " - " & ex.Message)
                            End Try
                        End If
                    Next
                    ' Every row on every grid is reset to not downloaded with DoneSw set to N,
                    ' including rows whose file was listed as failed to delete.
                    For Each oPage As outPage In Me.AmsFiles.Pages
                        If TypeOf oPage.Controls(0) Is DeliveryGrid Then
                            Dim oGrid As DeliveryGrid = DirectCast(oPage.Controls(0), DeliveryGrid)

                            For x As Integer = oGrid.Rows.Fixed To oGrid.Rows.Count - 1
                                oGrid.Rows(x).Style = oGrid.csNotDownloaded
                                oGrid.Item(x, oGrid.GetColumnNumber("DoneSw")) = "N"
                            Next
                        End If
                    Next
                    If failedToDelete.Count > 0 Then
                        Dim msg As String = "Files that failed to delete:" & vbNewLine
                        For i = 0 To failedToDelete.Count - 1
                            msg &= Convert.ToString(failedToDelete(i)) & vbNewLine
                        Next
                        Dim m As New amsMessageBox
                        m.MsgBox(Me.Handle.ToInt32, msg, "Failed to delete", draderexMessageBox.mbFlags.TASKMODAL)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError("Error deleting all local delivery files.", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ShellProcDone(ByVal fp As FileProc)
        Try
            ' Exits quietly when the session is gone or the application is closing, so a process
            ' that finishes late posts nothing.
            If Not mUserSignedIn OrElse mSessionLocked OrElse mSessionTimedOut OrElse cUtils.AppIsClosing Then
                'if the user has closed the mdiMain form while an Export, Print, View, or Delete was still in process, then drop out here without posting anymore stuff.
                Exit Sub
            End If
            'If the Client Tunnel is not connected then don't numerate this fileproc.
            If Not Me.TunnelMgr Is Nothing Then
                ' With a tunnel manager present, a ping test runs first. The file is only handled
                ' when both the tunnel and its watchdog are active, and otherwise it is left for
                ' later.
                TestTunnelToSeeIfCanSendPing(True)
                If Me.TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.TunnelAndWatchDogActive Then
                    Exit Sub
                End If

            End If

            Me.Cursor = Cursors.WaitCursor
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = mPriorNonMinimizedWindowState

            End If
            Me.Activate()

            GarreFenDlg.LogMessage("ShellProcDone - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)
            ' When more than one process is running the same file path, this one returns without
            ' prompting. The wait cursor is still reset by the Finally block.
            If mFileProcs.NumberOfRunning(fp.FileName) > 1 Then Return
            If mUserSignedIn AndAlso Not mOutLookPagesLoaded Then
                CreateEmptyFavoritesAndFilesTabPages()
            End If
            ' A sequence number of -1 skips the dialog and posts the done message directly with
            ' the Leave action.
            If fp.SequenceNo = "-1" Then
                'Skip this since it was an Export only since the user chose View in the Missing Server Guid dialog
                fp.FileProcFunc = FileProc.FileProcFunction.Leave
                FileProc.PostMessage(CInt(mdiMainHandle), FileProc.WM_FileProcDone, fp.ID, 0)
                GarreFenDlg.LogMessage("ShellProcDone (Exiting) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)
                Exit Sub
            End If

            Dim btnText As String
            Dim dlg As New FileClosingMaint
            With dlg
                .lblFileClosing.Text = fp.ShortName
                ' Shell processes cannot be left open, and Export is offered only for names ending
                ' in ARF, which is a case-sensitive check.
                .cmdDontClose.Enabled = Not fp.ShellProc
                .cmdExport.Enabled = fp.ShortName.EndsWith("ARF")
                .StartPosition = FormStartPosition.CenterParent
                .ShowDialog(Me)
                If Not .IsDisposed Then
                    btnText = .ButtonClickedText
                Else
                    Throw New Exception("The FormClosingMaint has already been disposed so cannot get the expected value.")
                End If
            End With
            ' Any answer other than DontClose ends this file's session. It clears the current-form
            ' references if they point at this form and unhooks this handler, so a later ProcDone
            ' from the same process does not reach here.
            If btnText <> "DontClose" Then 'will be DontClose if the user clicked the Don't Close Yet button
                If fp.UIChildForm Is cUtils.CrntAmsForm Then
                    cUtils.CrntAmsForm = Nothing
                    If TypeOf fp.UIChildForm Is TelvaRen.TelvaRenMDIChildForm Then
                        TelvaRen.TelvaRenMDIChildForm.CurrentActiveForm = Nothing
                    End If
                End If
                RemoveHandler fp.ProcDone, AddressOf ShellProcDone
            End If

            ' A button text not listed here leaves FileProcFunc as it was.
            Select Case btnText
                Case "Delete"
                    fp.FileProcFunc = FileProc.FileProcFunction.Delete
                Case "Move"
                    fp.FileProcFunc = FileProc.FileProcFunction.Move
                Case "Export"
                    fp.FileProcFunc = FileProc.FileProcFunction.Export
                Case "Leave"
                    fp.FileProcFunc = FileProc.FileProcFunction.Leave
                Case "SaveAs"
                    fp.FileProcFunc = FileProc.FileProcFunction.SaveAs
                Case "DontClose"
                    fp.FileProcFunc = FileProc.FileProcFunction.DontClose
            End Select
            ' PostMessage queues the request on the main window, so the chosen action runs after
            ' this handler returns. DontClose posts nothing and leaves the file open.
            If fp.FileProcFunc <> FileProc.FileProcFunction.DontClose Then
                FileProc.PostMessage(CInt(mdiMainHandle), FileProc.WM_FileProcDone, fp.ID, 0)
            End If
            If fp IsNot Nothing Then
                GarreFenDlg.LogMessage("ShellProcDone (Exiting) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)
            Else
                GarreFenDlg.LogMessage("ShellProcDone (Exiting) - Thread id " & Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            ShowError("Error saving, deleting or moving file.", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

End Class
