' Handles the end of a mail send and several delivery-grid actions for the main MDI window.
' SendMailComplete finds the delivery grid the email belongs to on the outlook pages. On failure
' it shows a prompt and can resend through MailSendManager. On success it logs the attachments,
' sets ClientSentFlag in DeliverDtl, restyles or moves the rows, and then calls
' SendNextUnsentMail. Helper routines build inbox file attachments from grid rows, switch row
' styles between pending, normal and open, and collect selected rows. The public routines send a
' job request to the server, reopen an inbox file in a viewer or as a shell process, and show a
' property sheet for the current row, all assuming each page holds its DeliveryGrid as its first
' control.
Imports Draderex.Utils
Imports DalraNex
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports SoltaVel
Imports MileVan.c_WinSock
Imports FenvoZa.Messaging
Imports Ams.Desktop
Imports Ams.Core
Imports LanviBex
Imports lanviLio
Imports System.Collections.Generic
Imports DevExpress.XtraEditors

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    'hold the connection and Db access object

#Region "Properties"


#End Region

#Region "Mail Send Methods"

    ''' <summary>
    ''' Runs once a send attempt has finished, with the Email that was sent. A resend from here
    ''' registers SendMailComplete_Callback with MailSendManager.SendMail as the completion handler
    ''' for the next attempt.
    ''' </summary>
    Private Sub SendMailComplete(ByVal lastEmailSent As Email)
        ' Prefix used in the success log entries so they can be traced to this routine.
        Dim errSource As String = "(Email) - ZalsaVioExe MdiMain.SendMailComplete()"

        ' Only the first control on each outlook page is checked, and the grid is matched by
        ' the name carried on the email. If no grid matches, the grid is found later from the
        ' first attachment's file name.
        Dim targetGrid As DeliveryGrid = Nothing
        For Each page As C1.Win.C1Command.C1OutPage In Me.AmsFiles.Pages
            If page.Controls.Count > 0 Then
                If TypeOf (page.Controls(0)) Is DeliveryGrid Then
                    Dim delivGrid As DeliveryGrid = CType(page.Controls(0), DeliveryGrid)
                    If delivGrid.Name = lastEmailSent.DeliveryGridName Then
                        targetGrid = delivGrid
                        Exit For
                    End If
                End If
            End If
        Next

        ' Stays None unless an attachment row of type "E" or "I" is processed; when there are
        ' several attachments, the last processed one decides the value passed to
        ' SendNextUnsentMail.
        Dim sentMailType As MailType = MailType.None

        '///////////////////////////////////////////////////////
        'Handle Send Problem
        '///////////////////////////////////////////////////////
        Dim sendProblems As Boolean = False
        ' A Failed status is split by stage: MailClientClosed only sets this flag, and the email
        ' is then handled like a success. Any other failed stage sets sendProblems, for example
        ' Failed at Login.
        Dim sendDriftered As Boolean = False
        If lastEmailSent.SendStatus = EmailSendStatus.Failed Then
            If lastEmailSent.SendStage = EmailSendStage.MailClientClosed Then
                sendDriftered = True
            Else
                sendProblems = True
            End If
        End If

        If sendProblems = True Then
            Dim strMsg As String = MailSendManager.CreateDetailedLogMessageStringFromEmail(lastEmailSent)
            Dim logMsg As Boolean = False

            'Create and Display the Prompt Message
            Dim showRetryMsg As Boolean = False
            Dim promptMsg As String = String.Empty
            ' Only Login and MailSend failures offer a retry; every other failed stage shows an
            ' OK-only notice and nothing is resent.
            Select Case lastEmailSent.SendStage
                Case EmailSendStage.Login
                    promptMsg = MailSendManager.MAPIInfo.DefaultMailClient & " reported problems with the Login Process, and was unable to send the last email. " & vbCrLf & vbCrLf &
                                "Would you like to try again?"
                    ' The DialogResult is compared with MsgBoxResult.Yes; both enums give Yes the
                    ' value 6, so the test matches a Yes click.
                    Dim result As MsgBoxResult = XtraMessageBox.Show(Me, promptMsg, "Mail Send Retry", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = MsgBoxResult.Yes Then
                        showRetryMsg = True
                    End If
                Case EmailSendStage.MailSend
                    promptMsg = MailSendManager.MAPIInfo.DefaultMailClient & " reported problems sending the last email, and we cannot confirm if it actually got sent or not. " &
                                "You may want to check your drafts/outbox folders to be verify." & vbCrLf & vbCrLf &
                                "Would you like to try again?"
                    Dim result As MsgBoxResult = XtraMessageBox.Show(Me, promptMsg, "Mail Send Retry", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = MsgBoxResult.Yes Then
                        showRetryMsg = True
                    End If
                Case Else
                    promptMsg = MailSendManager.MAPIInfo.DefaultMailClient & " was unable to send your email. Please try again later."
                    XtraMessageBox.Show(Me, promptMsg, "Mail Send", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select

            ' Set only when the user answered Yes to a retry prompt; it triggers a resend rather
            ' than another message.
            If showRetryMsg = True Then
                'Send the Email Again
                'Check if we are in Runaway State
                If MailSendManager.RunawayState = True Then
                    'Don't Send Mail, just show message
                    MailSendManager.ShowRunawayMessage("ZalsaVioExe MdiMain.SendMailComplete()")
                Else
                    'Send Mail Again...
                    MailSendManager.SendMail(lastEmailSent, AddressOf SendMailComplete_Callback, lastEmailSent.SendType)
                End If
            End If

        Else
            ' A client that closed badly after sending still counts as a send, so the user is told
            ' and the rows below are still marked.
            If sendDriftered = True Then
                Dim promptMsg As String = "Please note that " & MailSendManager.MAPIInfo.DefaultMailClient & " did not correctly shut down after sending your last email."
                XtraMessageBox.Show(Me, promptMsg, "Mail Send", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' One attachment is logged by its name alone; several are joined as a quoted list,
            ' e.g. a.txt and b.txt give 'a.txt', 'b.txt'.
            If lastEmailSent.Attachments.Count > 0 Then
                If lastEmailSent.Attachments.Count = 1 Then
                    GarreFenDlg.LogMessage(errSource & " : Send successful for Email with file name '" & lastEmailSent.Attachments(0).Name & "' through " & MailSendManager.MAPIInfo.DefaultMailClient)
                Else
                    Dim fileNames As String = ""
                    For i As Integer = 0 To lastEmailSent.Attachments.Count - 1
                        If i = 0 Then
                            fileNames = "'" & lastEmailSent.Attachments(i).Name & "'"
                        Else
                            fileNames = fileNames & ", '" & lastEmailSent.Attachments(i).Name & "'"
                        End If
                    Next
                    GarreFenDlg.LogMessage(errSource & " : Send successful for Email with file names " & fileNames & " through " & MailSendManager.MAPIInfo.DefaultMailClient)
                End If
            End If

            ' When no page grid matched DeliveryGridName, the grid is resolved from the first
            ' attachment's name and sequence number, and every attachment is then looked up in
            ' that one grid.
            If targetGrid Is Nothing AndAlso lastEmailSent.Attachments.Count > 0 Then
                targetGrid = GetGridFromFileName(lastEmailSent.Attachments(0).Name, lastEmailSent.Attachments(0).SequenceNumber)
            End If
            For Each attach As FileAttachment In lastEmailSent.Attachments
                ' Each attachment is expected to have a row in targetGrid, found by file name plus
                ' sequence number.
                Dim gridRow As Row = targetGrid.FindRowWithFileName(attach.Name, attach.SequenceNumber)
                Dim rowInfo As RowFileInfo = targetGrid.GetFileInfo(gridRow.Index)
                ' Type "E" with ClientSentFlag false is a server email not yet sent by the client,
                ' the same test as IsServerMailResend. It is flagged in the database and restyled
                ' Normal, and Inbox rows are also moved to the Deleted grid.
                If rowInfo.Type = "E" Then
                    If Not rowInfo.ClientSentFlag Then
                        MarkDeliveryGridRowAsSent(targetGrid, attach.Name, attach.SequenceNumber)
                        If targetGrid.Name.ToUpper = "GRDINBOX" Then
                            targetGrid.MoveRowToGrid(attach.Name, attach.SequenceNumber, GetFilesGridFromPageName("Deleted"))
                            ' If the row is still present after the move, the failure is logged
                            ' and the routine returns at once, skipping the remaining attachments
                            ' and SendNextUnsentMail.
                            If Not GridRowWasRemoved(targetGrid, attach) Then
                                GarreFenDlg.LogMessage("(Email) - ZalsaVioExe MdiMain.SendMailComplete() - delivGrid.MoveRowToGrid() method FAILED! - (FileName: " & attach.Name & ", Sequence Number: " & attach.SequenceNumber & "). Gridrow was not moved.")
                                Return
                            End If
                        End If
                        sentMailType = MailType.Server
                    Else
                        targetGrid.ChangeRowStyle(attach.Name, attach.SequenceNumber, targetGrid.Styles.Normal)
                        sentMailType = MailType.User
                    End If
                ElseIf rowInfo.Type = "I" Then
                    targetGrid.ChangeRowStyle(attach.Name, attach.SequenceNumber, targetGrid.Styles.Normal)
                    sentMailType = MailType.User
                End If
            Next

            ' Called once after all attachments are handled, so the next unsent mail is chosen
            ' using the last attachment's mail type and the same grid.
            SendNextUnsentMail(sentMailType, targetGrid)
        End If
    End Sub

    ''' <summary>
    ''' Removal is checked by searching the grid again; getting no row back for the name and
    ''' sequence number means the row is gone.
    ''' </summary>
    Private Function GridRowWasRemoved(ByVal delivGrid As DeliveryGrid, ByVal attach As FileAttachment) As Boolean
        If delivGrid.FindRowWithFileName(attach.Name, attach.SequenceNumber) IsNot Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The style is compared by reference with the grid's Normal style object, so a separate style
    ''' that looks the same still returns False.
    ''' </summary>
    Private Function GridRowStyleIsNormal(ByVal delivGrid As DeliveryGrid, attach As FileAttachment) As Boolean

        'Add a reference to the grid's row
        Dim gridRow As Row = delivGrid.FindRowWithFileName(attach.Name, attach.SequenceNumber)
        If gridRow.Style Is delivGrid.Styles.Normal = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The grouped variant asks the user to retry by hand; the single-mail variant says the system
    ''' will retry automatically when the client is free.
    ''' </summary>
    Private Sub ShowBusyMailClientMessage(Optional ByVal groupSendMailRequest As Boolean = False)

        Dim promptMsg As String
        If groupSendMailRequest = True Then
            promptMsg = MailSendManager.MAPIInfo.DefaultMailClient & " is busy servicing another Mail Send Request. Please try your grouped mail send request again later."
        Else
            promptMsg = MailSendManager.MAPIInfo.DefaultMailClient & " is busy servicing another Mail Send Request. The system will automatically attempt to send this mail again when your mail client is available."
        End If

        XtraMessageBox.Show(Me, promptMsg, "Send Mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' A non-empty message replaces the default Inbox wording; the result is True only for a Yes
    ''' answer.
    ''' </summary>
    Private Function PromptUserToSendRemainingUnsentServerMail(Optional ByVal message As String = "") As Boolean
        Dim promptMsg As String = ""
        If String.IsNullOrEmpty(message) = True Then
            promptMsg = "Unsent Emails and/or Faxes were found in your Inbox. Do you want to send them now?"
        Else
            promptMsg = message
        End If

        Dim result As MsgBoxResult = XtraMessageBox.Show(Me, promptMsg, "Unsent Items", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = MsgBoxResult.Yes Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both overloads build the attachment path as InboxPath plus the row's file name, and keep the
    ''' row's sequence number so the row can be found again later. This overload reads the row info
    ''' from a grid row first.
    ''' </summary>
    Private Function CreateFileAttachment(ByVal delivGrid As DeliveryGrid, ByVal delivGridRow As C1.Win.C1FlexGrid.Row) As FileAttachment
        Dim gridRowInfo As RowFileInfo = delivGrid.GetFileInfo(delivGridRow)

        Dim filePath As String = Path.Combine(oConn.InboxPath, gridRowInfo.FileName)
        Dim attachment As New FileAttachment(filePath, gridRowInfo.SeqNo)
        Return attachment
    End Function

    Private Function CreateFileAttachment(ByVal rfInfo As RowFileInfo) As FileAttachment
        Dim filePath As String = Path.Combine(oConn.InboxPath, rfInfo.FileName)
        Dim attachment As New FileAttachment(filePath, rfInfo.SeqNo)
        Return attachment
    End Function

    ''' <summary>
    ''' Every selected row in the grid's Rows collection gets the csEmailPending style; only the
    ''' style changes, and the database is not touched.
    ''' </summary>
    Private Sub MarkSelectedDeliveryGridRowsAsUnsent(ByVal delivGrid As DeliveryGrid)
        For Each gridRow As C1.Win.C1FlexGrid.Row In delivGrid.Rows

            If gridRow.Selected = True Then
                'Mark file as unsent
                Dim fileInfo As RowFileInfo = delivGrid.GetFileInfo(gridRow)
                delivGrid.ChangeRowStyle(fileInfo.FileName, fileInfo.SeqNo, delivGrid.csEmailPending)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The grid is found from the file name and sequence number, so the caller does not need to
    ''' know which page holds the row.
    ''' </summary>
    Private Sub MarkDeliveryGridRowWithFileAsUnsent(ByVal fileName As String, ByVal fileSeqNo As String)
        'Determine which grid to work with
        Dim fileGrid As DeliveryGrid = GetGridFromFileName(fileName, fileSeqNo)

        'Mark file as unsent
        fileGrid.ChangeRowStyle(fileName, fileSeqNo, fileGrid.csEmailPending)
    End Sub

    Private Sub MarkDeliveryGridRowAsSent(ByVal delivGrid As DeliveryGrid, ByVal fileName As String, ByVal fileSeqNo As String)
        ' The statement is built from five pieces. Single quotes in the file name and sequence
        ' number are doubled so they stay inside the SQL literals, e.g. O'Neil.txt is written as
        ' 'O''Neil.txt'.
        Dim sqlStatement As String() = New String(4) {"Update DeliverDtl Set ClientSentFlag = 'Y' Where FileName = '", Replace(fileName, "'", "''"), "' and SeqNo= '", Replace(fileSeqNo, "'", "''"), "'"}
        Dim retVal As Integer = oPgmsDb.ExecuteNonQuery(String.Concat(sqlStatement))
        ' A return of -1 is treated as failure. The exception then repeats the statement with the
        ' raw values, and the log entry and row restyle below are skipped.
        If retVal = -1 Then
            sqlStatement = New String() {"Database update failed in MarkRowAsUnsent(). SQL Statement: " & vbCrLf & "Update DeliverDtl Set ClientSentFlag = 'Y' Where FileName = '", fileName, "' and SeqNo= '", fileSeqNo, "'"}
            Throw New Exception(String.Concat(sqlStatement))
        End If

        'Mark file as sent
        GarreFenDlg.LogMessage(String.Concat(New String() {"ZalsaVioExe : MdiMain.MarkDeliveryGridRowAsSent() : Update Database to Set ClientSentFlag to Y and Changing Row Style for (FileName: ", fileName, ", Sequence Number: ", fileSeqNo, ")."}))
        ' The row turns Normal only after the database update has returned something other than
        ' -1.
        delivGrid.ChangeRowStyle(fileName, fileSeqNo, delivGrid.Styles.Normal)
    End Sub

    ''' <summary>
    ''' True only for an "E" row whose ClientSentFlag is false, the case SendMailComplete handles by
    ''' updating the database and moving Inbox rows.
    ''' </summary>
    Private Function IsServerMailResend(ByVal rfi As RowFileInfo) As Boolean
        Dim serverMailResend As Boolean = False
        If rfi.Type = "E" And Not rfi.ClientSentFlag Then
            serverMailResend = True
        End If

        Return serverMailResend
    End Function

    ''' <summary>
    ''' Returns the selected rows in grid order; an empty list means nothing is selected.
    ''' </summary>
    Private Function GetSelectedDeliveryGridRows(ByVal delivGrid As DeliveryGrid) As List(Of C1.Win.C1FlexGrid.Row)
        Dim selectedRows As New List(Of C1.Win.C1FlexGrid.Row)
        For Each gridRow As C1.Win.C1FlexGrid.Row In delivGrid.Rows
            If gridRow.Selected = True Then
                selectedRows.Add(gridRow)
            End If
        Next
        Return selectedRows
    End Function

#End Region

    ''' <summary>
    ''' DirectCast requires the selected page's first control to be a DeliveryGrid; any other
    ''' control raises InvalidCastException.
    ''' </summary>
    Public Function GetActiveDeliveryGrid() As DeliveryGrid
        Return DirectCast(Me.AmsFiles.SelectedPage.Controls(0), DeliveryGrid)
    End Function

    ''' <summary>
    ''' Uses the top row of the current selection. Yes sends "&lt;MenuOpt&gt; &lt;JobLibDateTime&gt;
    ''' Y &lt;JobLibName&gt;" to the server and No sends the same with N. Cancel sends nothing, and
    ''' no request is sent when the row has no file info.
    ''' </summary>
    Public Sub RunJobDelegate(ByVal grd As DeliveryGrid)

        Try

            Dim mbox As New Draderex.Utils.amsMessageBox
            Dim jobFile As RowFileInfo = grd.GetFileInfo(grd.Selection.r1)
            If jobFile IsNot Nothing Then
                ' IntPtr.Zero is passed as the owner handle to amsMessageBox.
                Dim reply = mbox.MsgBox(IntPtr.Zero.ToInt32, "You can run the job as it was run last time, or show the job screen to make changes. Do you want to show the job sceen?", "Show Job Screen?", Draderex.Utils.amsMessageBox.mbFlags.YESNOCANCEL)
                If reply = vbYes Then
                    Dim cmd = jobFile.MenuOpt & " " & jobFile.JobLibDateTime & " Y " & jobFile.JobLibName
                    SendMenuOptRequestToServer(cmd)
                ElseIf reply = vbNo Then
                    Dim cmd = jobFile.MenuOpt & " " & jobFile.JobLibDateTime & " N " & jobFile.JobLibName
                    SendMenuOptRequestToServer(cmd)
                End If

            End If
        Catch ex As Exception
            ShowError("An error occurred running job delegate", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The path is InboxPath plus a backslash and the file name. A missing file throws, and the
    ''' catch below reports it through ShowError.
    ''' </summary>
    Public Sub ReOpenFileDelegate(ByVal filename As String, ByVal seqNo As String, ByVal grd As DeliveryGrid)
        Try
            Dim fi As New FileInfo(oConn.InboxPath & "\" & filename)
            If fi.Exists = False Then
                Throw New Exception("mdiMain:ReOpenFileDelegate - File not found '" & fi.FullName & "'")
            End If
            If fi.Extension IsNot Nothing Then
                Dim fproc As New FileProc
                fproc.FileName = fi.FullName
                fproc.ShortName = fi.Name
                fproc.SequenceNo = seqNo
                ErrorLogger("ReOpenFilesDelegate - Grid:" & grd.Name & ", FileName: " & fi.Name & ", SequenceNo: " & seqNo)
                ' The extension is upper-cased, so .pdf and .PDF match alike; a file without an
                ' extension has an empty Extension and falls to Case Else.
                Select Case fi.Extension.ToUpper
                    ' Reports open only when PrintersInstalled is true. Otherwise no form is
                    ' created and the proc is not added, so the style check below leaves the row
                    ' unchanged.
                    Case ".ARF"
                        ' SHOW IN REPORTVIEWER

                        If PrintersInstalled() Then
                            fproc.UIChildForm = New PelteRel.ReportViewerForm
                            AddHandler fproc.ProcDone, AddressOf ShellProcDone
                            CType(fproc.UIChildForm, PelteRel.ReportViewerForm).ReportFileName = fproc.FileName
                            fproc.ShellProc = False
                            ' The proc is added to mFileProcs before LoadReport runs, with
                            ' ShellProcDone wired to its ProcDone event.
                            mFileProcs.Add(fproc)
                            LoadReport(fproc)
                        End If
                    ' Spreadsheet, tab, PDF and YAC files get no form here. They are flagged as
                    ' shell procs carrying the MDI window handle and added to mFileProcs.
                    Case ".XLS", ".XLSX", ".TAB"

                        fproc.ShellProc = True
                        fproc.MdiHandle = Me.Handle.ToInt32
                        mFileProcs.Add(fproc)
                    Case ".PDF", ".YAC"

                        fproc.ShellProc = True
                        fproc.MdiHandle = Me.Handle.ToInt32
                        mFileProcs.Add(fproc)
                    Case Else
                        ' Any other extension opens in a TextViewer child form that uses this
                        ' window's icon, with ShellProcDone handling ProcDone.
                        fproc.UIChildForm = New lanviLio.TextViewer
                        CType(fproc.UIChildForm, Form).Icon = Me.Icon
                        CType(fproc.UIChildForm, lanviLio.TextViewer).FileName = fi.FullName
                        AddHandler fproc.ProcDone, AddressOf ShellProcDone
                        fproc.ShellProc = False
                        mFileProcs.Add(fproc)
                        fproc.UIChildForm.OpenFile(fi.FullName)
                End Select
                ' ShellFileError is read after the Select. The row turns csFileOpen for a report
                ' only when ReportHasError is false, and otherwise when the proc is a shell proc
                ' or has a form.
                If Not fproc.ShellFileError Then
                    If grd IsNot Nothing Then
                        If TypeOf (fproc.UIChildForm) Is PelteRel.ReportViewerForm Then
                            If Not CType(fproc.UIChildForm, PelteRel.ReportViewerForm).ReportHasError Then
                                grd.ChangeRowStyle(fproc.ShortName, fproc.SequenceNo, grd.csFileOpen)
                            End If
                        ElseIf fproc.ShellProc OrElse fproc.UIChildForm IsNot Nothing Then
                            grd.ChangeRowStyle(fproc.ShortName, fproc.SequenceNo, grd.csFileOpen)
                        End If
                    End If
                Else
                    ' Shown when the file cannot be opened, naming its extension so the user knows
                    ' which program type is missing.
                    Dim msg As String = "The file " & fproc.ShortName & " can not be opened." & vbCrLf & " The file has an extension of '" & fi.Extension & "'." & _
                                                     vbCrLf & "You may want to install, or re-install" & vbCrLf & "software which can open this type of file."
                    XtraMessageBox.Show(Me, msg, "Can't open this type of file", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
            End If
        Catch ex As Exception
            ShowError("An error occurred re-opening file delegate", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-column name/value sheet from the current row of grd, skipping the Via, Acnt and
    ''' Server columns, and shows it modally.
    ''' </summary>
    Public Sub ShowGridRowProperties(ByVal grd As DeliveryGrid)

        Dim propertyForm As PropertySheet = Nothing
        Try
            Dim sValue As String
            Dim sTitle As String
            Dim zValue As Char()
            Dim code As String
            Dim sz As System.Drawing.Size
            Dim t, s As String
            propertyForm = New PropertySheet
            ' On the first pass lastRow takes the index of grd's first scrollable column, then
            ' rises by one per shown column; it is the property-grid row written to.
            Dim lastRow As Integer = -1
            ' Removes every row from index 1 on, leaving only row 0 before new rows are appended.
            propertyForm.C1FlexGrid1.Rows.RemoveRange(1, propertyForm.C1FlexGrid1.Rows.Count - propertyForm.C1FlexGrid1.Rows.Fixed)
            For col As Integer = grd.Cols.Fixed To grd.Cols.Count - 1
                sTitle = grd.Cols(col).Name

                If lastRow = -1 Then
                    lastRow = col
                End If
                If sTitle <> "Via" And sTitle <> "Acnt" And sTitle <> "Server" Then
                    propertyForm.C1FlexGrid1.Rows.InsertRange(propertyForm.C1FlexGrid1.Rows.Count, 1)
                    ' Collects the digits from the second character of FileName up to the first
                    ' non-digit, e.g. R12345.ARF gives 12345. This value is shown later as
                    ' JobNumber, so FileName must come before JobNumber in grd.
                    If sTitle = "FileName" Then
                        t = CStr(grd.Item(grd.Row, col))
                        zValue = t.ToCharArray
                        Dim i As Integer = 1
                        Do While i < zValue.Length AndAlso IsNumeric(zValue(i))
                            sValue = sValue & CStr(zValue(i))
                            i += 1
                        Loop
                    End If
                    propertyForm.C1FlexGrid1.Item(lastRow, 0) = sTitle
                    If sTitle = "JobNumber" Then
                        propertyForm.C1FlexGrid1.Item(lastRow, 1) = sValue
                    Else
                        ' Shows only the text before the first space, e.g. A B gives A. A value
                        ' with no space makes Substring fail, and the catch reports it.
                        If sTitle = "JobLibDate" Then
                            s = System.Convert.ToString(grd.Item(grd.Row, col))
                            propertyForm.C1FlexGrid1.Item(lastRow, 1) = s.Substring(0, s.IndexOf(CChar(" ")))

                        Else
                            If sTitle = "RepTitle" Then
                                propertyForm.C1FlexGrid1.Item(lastRow, 1) = System.Convert.ToString(grd.Item(grd.Row, col)).Trim
                            Else
                                ' The Type column is labelled Function and its code expanded, e.g.
                                ' E becomes E - Email. Any code other than I, E or F leaves the
                                ' value cell blank.
                                If sTitle = "Type" Then
                                    propertyForm.C1FlexGrid1.Item(lastRow, 0) = "Function"
                                    code = System.Convert.ToString(grd.Item(grd.Row, col)).Trim
                                    Select Case code
                                        Case "I"
                                            propertyForm.C1FlexGrid1.Item(lastRow, 1) = "I - Inbox"
                                        Case "E"
                                            propertyForm.C1FlexGrid1.Item(lastRow, 1) = "E - Email"
                                        Case "F"
                                            propertyForm.C1FlexGrid1.Item(lastRow, 1) = "F - Fax"
                                    End Select
                                Else
                                    propertyForm.C1FlexGrid1.Item(lastRow, 1) = grd.Item(grd.Row, col)
                                End If
                            End If
                        End If
                    End If
                    lastRow += 1

                End If
            Next col
            propertyForm.StartPosition = FormStartPosition.CenterParent
            propertyForm.C1FlexGrid1.AutoSizeCols()
            ' The form is sized to the last column's right edge and last row's bottom plus 5
            ' pixels, after AutoSizeCols has set the widths.
            sz = New Size(propertyForm.C1FlexGrid1.Cols(propertyForm.C1FlexGrid1.Cols.Count - 1).Right + 5, propertyForm.C1FlexGrid1.Rows(propertyForm.C1FlexGrid1.Rows.Count - 1).Bottom + 5)
            propertyForm.ClientSize = sz
            propertyForm.ShowDialog(Me)
            propertyForm.Close()
            propertyForm.Dispose()
        Catch ex As Exception
            ShowError("An error occurred showing grid properties", ex)
        Finally
            ' Disposes the form also when an exception is raised before the dialog closes.
            If propertyForm IsNot Nothing Then
                propertyForm.Dispose()
            End If

        End Try
    End Sub


End Class
