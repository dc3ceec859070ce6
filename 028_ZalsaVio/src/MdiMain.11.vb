' Resends undelivered faxes and builds and sends emails for rows of the main window's delivery
' grids. Faxes are sent one by one behind a progress dialog, and only the rows that sent without
' error are marked sent afterwards. For email, both SendMail overloads call a
' PrepareMailFromNewRequest overload, which reads each row's RowFileInfo and grid columns to build
' the subject, body and attachments and marks rows pending. The mail then goes to MailSendManager,
' whose completion callback is posted back to the UI context. A grid named GRDINBOX (any case) is
' treated differently: faxed rows move to the Deleted page, and mail may keep Outlook open.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security
Imports System.Security.Cryptography

Imports Draderex.Utils
Imports TelvaRen
Imports SoltaVel
Imports FenvoZa
Imports FenvoZa.Messaging

Imports C1.Win
Imports C1.Win.C1FlexGrid

Imports DevExpress.XtraBars
Imports DevComponents.DotNetBar


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix



    ''' <summary>
    ''' Sends every unsent fax row of the grid in order. The loop stops early if the progress dialog
    ''' is cancelled. A failure marks that row not-sent, shows an error and moves on to the next
    ''' row. Successful rows are confirmed only after the dialog closes, so rows left over after a
    ''' cancel stay unsent.
    ''' </summary>
    Private Sub SendUnsentFaxes(ByVal delivGrid As DeliveryGrid)

        '
        '   This Handles RESENDs of Unsent Faxes from Grid
        '

        Dim unsentRows As List(Of Row)
        Dim confirmList As List(Of Row)

        Dim inboxpath As String

        Dim rowInfo As RowFileInfo

        Dim delim As Char
        Dim faxToArray As String()

        Dim indx As Integer

        Dim faxRow As Row
        Dim f As Fax

        '
        '   Get list of FAXes not sent
        '
        unsentRows = GetUnsentServerRows(delivGrid, ServerSendType.Fax, False)
        ' Only rows whose send call returned without throwing are added here, so rows that failed
        ' or had no destination are never marked sent.
        confirmList = New List(Of Row)                  ' Holds faxes to confirm as sent

        inboxpath = oUtils.FixPath(oConn.InboxPath)

        Dim my_win As New Win32
        '
        '   Now lets send them thru to the server ..........
        '
        If unsentRows.Count > 0 Then

            Draderex.Utils.GarreFenDlg.LogMessage("Send Fax - SendUnsentFaxes")

            Dim dp As New SoltaVel.Progress
            With dp

                .Text = "Sending Files..."
                .pb1.Minimum = 0
                ' One step per row, including rows skipped for having no destination, so the bar
                ' reaches its maximum whenever the loop finishes.
                .pb1.Maximum = unsentRows.Count
                Me.AddOwnedForm(dp)
                .Show()

            End With
            dp.BringToFront()

            For Each faxRow In unsentRows

                rowInfo = delivGrid.GetFileInfo(faxRow)
                dp.lblStatus.Text = "Resending " & rowInfo.FileName

                ' Cancel is checked after the status label is updated but before sending, so the
                ' row named in the label when cancelled is not sent.
                If dp.Cancelled Then
                    Exit For
                End If

                ' Rows with no destination are not sent, confirmed or restyled.
                If rowInfo.DestName IsNot Nothing Then

                    Draderex.Utils.GarreFenDlg.LogMessage("Attempting to Send FAX - Sendto " & rowInfo.DestName & ", filename " & rowInfo.FileName & ", SeqNo " & rowInfo.SeqNo)

                    f = New Fax()
                    delim = CChar(" ")
                    ' DestName holds the fax number first and then optional recipient tokens, all
                    ' separated by spaces. For example, "5551234 A1 Smith" gives FaxNumber
                    ' "5551234", and "A1 " and "Smith " are appended to Recipient.
                    faxToArray = rowInfo.DestName.Split(delim)

                    f.FaxNumber = faxToArray(0)

                    f.ShortFileName = rowInfo.FileName
                    f.SeqNo = rowInfo.SeqNo
                    '
                    '   Add "Special" Names Control Codes (ie A1)
                    '
                    f.FileName = inboxpath & rowInfo.FileName
                    ' The loop starts at 1 because index 0 is the fax number. Each token is
                    ' appended with a trailing space.
                    For indx = 1 To faxToArray.Length - 1

                        f.Recipient = f.Recipient & faxToArray(indx) & " "

                    Next

                    Try
                        ' On Vista the late-bound fax path is used, and on every other OS FaxIt is
                        ' used.
                        If my_win.OperatingSystem = "Vista" Then
                            f.FaxLateBound(oConn, oPgmsDb)
                        Else
                            f.FaxIt(oConn, oPgmsDb)
                        End If

                        '
                        '   Accumulate rows for confirmation
                        '
                        confirmList.Add(faxRow)


                    Catch ex As Exception

                        ' Mark job as unsent
                        delivGrid.ChangeRowStyle(rowInfo.FileName, rowInfo.SeqNo, delivGrid.csEmailFaxNotSent)

                        ' The error dialog is modal, so the loop waits here until the user closes
                        ' it, then continues with the next row.
                        Me.Cursor = Cursors.Default
                        ShowError("An error occurred Faxing in DeliveryPutRows." & vbCrLf & "Recipient " & f.Recipient & ", FaxNumber " & f.FaxNumber + ", Filename " + f.FileName, ex)
                    End Try
                End If

                dp.pb1.Value += 1
                dp.Refresh()
            Next

            Me.Cursor = Cursors.Default
            Me.RemoveOwnedForm(dp)
            dp.Close()
            dp.Dispose()
            dp = Nothing


            '
            '   Update Faxes Sent
            '
            If confirmList.Count > 0 Then

                ' Each row is looked up again with GetFileInfo rather than using values kept from
                ' the send loop.
                For Each faxRow In confirmList

                    rowInfo = delivGrid.GetFileInfo(faxRow)

                    MarkDeliveryGridRowAsSent(delivGrid, rowInfo.FileName, rowInfo.SeqNo)

                    '
                    '   Move it from the main list to the deleted list
                    '
                    If delivGrid.Name.ToUpper() = "GRDINBOX" Then
                        ' Only the inbox grid moves confirmed faxes to the grid on the "Deleted"
                        ' page. Other grids leave the rows in place, marked sent.
                        delivGrid.MoveRowToGrid(rowInfo.FileName, rowInfo.SeqNo, GetFilesGridFromPageName("Deleted"))
                    End If

                Next faxRow

            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds one mail from the grid's selected rows. It sets the batchSend and attachCount fields
    ''' as it goes. It returns Nothing when no selected row is unsent user mail or when the user
    ''' cancels the prompt.
    ''' </summary>
    Private Function PrepareMailFromNewRequest(ByVal delivGrid As DeliveryGrid) As Messaging.Email
        Dim myMail As Messaging.Email = Nothing

        '
        ' Create a new outlook email request
        '
        Dim attachments As New List(Of Messaging.FileAttachment)
        ' attachCount is reset to 1 on each call, so a single selection always takes the one-row
        ' path below.
        Dim unsentCount As Integer = 0
        batchSend = False
        attachCount = 1


        ' First pass: counts the selected rows that pass IsUnsentUserMail and builds an attachment
        ' for each. Other selected rows are ignored here.
        For Each gridRow As Row In DirectCast(delivGrid.Rows, IEnumerable)
            If gridRow.Selected Then

                Dim selectedInfo As RowFileInfo = delivGrid.GetFileInfo(gridRow)

                If IsUnsentUserMail(delivGrid, gridRow, selectedInfo) Then
                    unsentCount = unsentCount + 1

                    Dim attachment As Messaging.FileAttachment = CreateFileAttachment(selectedInfo)
                    attachments.Add(attachment)
                End If
            End If
        Next

        If unsentCount >= 1 Then

            If (unsentCount > 1) Then
                Dim promptText As String = "You have selected more than one file to email. " & _
                                        "Would you like to send all the selected files in a single email?"
                ' OkCancel (1) Or AbortRetryIgnore (2) gives the value 3, which is YesNoCancel, so
                ' the box offers Yes, No and Cancel.
                Dim msgBoxButtons As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information
                Dim res As MsgBoxResult = MsgBox(promptText, msgBoxButtons, "Multi-Selection Email")

                ' Yes keeps batchSend False and makes one mail with every attachment. No sets
                ' batchSend so each file is handled on its own.
                If res = MsgBoxResult.No Then
                    batchSend = True
                ElseIf res = MsgBoxResult.Cancel Then
                    Return Nothing
                End If

                ' For example, three unsent selected rows answered with Yes give attachCount 3 and
                ' batchSend False, which takes the combined-mail branch.
                attachCount = unsentCount

            End If

            ' This branch is reached only when the user chose Yes for two or more files. It gives
            ' one mail carrying all the attachments.
            If (batchSend = False) And (attachCount > 1) Then

                myMail = Messaging.MailSendManager.CreateMail(attachments)
                myMail.DeliveryGridName = delivGrid.Name

            Else

                ' Reached for a single file, or when the user chose No. The first selected row
                ' that yields a mail from the single-file overload becomes the returned mail.
                ' Every later selected row is only restyled as pending here.
                For Each gridRow As Row In DirectCast(delivGrid.Rows, IEnumerable)
                    If gridRow.Selected Then

                        Dim rowInfo As RowFileInfo = delivGrid.GetFileInfo(gridRow)

                        If myMail Is Nothing Then
                            myMail = PrepareMailFromNewRequest(rowInfo.FileName, rowInfo.SeqNo, delivGrid)
                        Else
                            delivGrid.ChangeRowStyle(rowInfo.FileName, rowInfo.SeqNo, delivGrid.csEmailPending)
                        End If

                    End If

                Next

                myMail.DeliveryGridName = delivGrid.Name

            End If

        End If

        Return myMail

    End Function

    ''' <summary>
    ''' Builds a mail for one row found by file name and sequence number. It returns Nothing if the
    ''' row is not unsent user mail. The row is restyled as pending before the mail is returned.
    ''' </summary>
    Private Function PrepareMailFromNewRequest(ByVal fileName As String, ByVal fileSeqNo As String, ByVal delivGrid As DeliveryGrid) As Messaging.Email
        Dim attachment As Messaging.FileAttachment
        Dim attachments As List(Of Messaging.FileAttachment)
        Dim gridRow As Row = delivGrid.FindRowWithFileName(fileName, fileSeqNo)
        Dim rowInfo As RowFileInfo = delivGrid.GetFileInfo(gridRow)

        If Not IsUnsentUserMail(delivGrid, gridRow, rowInfo) Then
            Return Nothing
        Else

            Dim mailSubject As String = String.Empty
            Dim mailBody As String = String.Empty
            Dim bodySw As String
            Dim attachFlag As String
            Dim fileNameW As String = Path.Combine(oConn.InboxPath, rowInfo.FileName)
            Dim seqNo As String = rowInfo.SeqNo
            Dim pdfSw As String = rowInfo.PdfSw
            Dim mailTo As String
            bodySw = rowInfo.BodySw
            attachFlag = rowInfo.AttachFlag
            Dim JobName As String
            Dim SubjectHeader As String
            Dim JnOutQueDesc As String

            ' These three values come from the grid cells, not from RowFileInfo, and are trimmed
            ' before use in the subject.
            JobName = Convert.ToString(delivGrid(gridRow.Index, delivGrid.GetColumnNumber("JobName"))).Trim
            SubjectHeader = Convert.ToString(delivGrid(gridRow.Index, delivGrid.GetColumnNumber("JobDesc"))).Trim
            JnOutQueDesc = Convert.ToString(delivGrid(gridRow.Index, delivGrid.GetColumnNumber("RepTitle"))).Trim
            ' The subject is chosen in this order: a fixed text for job names starting with
            ' "OEK520", then RepTitle, then JobDesc, then a default text when both are empty.
            If JobName.Trim.Length >= 6 AndAlso JobName.Substring(0, 6) = "OEK520" Then
                mailSubject = "Order Confirmation..."
            Else
                mailSubject = JnOutQueDesc
                If mailSubject.Length = 0 Then
                    mailSubject = SubjectHeader
                    If mailSubject.Length = 0 Then mailSubject = "Please see attached file(s)"
                End If
            End If

            ' And/AndAlso bind tighter than Or, so this reads: bodySw is "N", or bodySw is "Y"
            ' with attachFlag "Y".
            If bodySw = "N" Or bodySw = "Y" AndAlso attachFlag = "Y" Then
                If pdfSw = "Y" Then
                    ' Generate the PDF then get the data
                    Shell(Me.mReportViewerExePath & " """ & fileNameW & """ /PDF", AppWinStyle.Hide, True, 10000)
                    ' The report viewer runs hidden, and the code waits up to 10000 ms for it. The
                    ' path is then switched to the PDF output. Replace is case-sensitive, so only
                    ' an exact ".ARF" is changed.
                    fileNameW = fileNameW.Replace(".ARF", ".PDF")
                End If
            End If

            ' if body requested then ...
            If bodySw = "Y" AndAlso attachFlag <> "S" Then
                ' read file into stream
                Dim fs As New FileStream(fileNameW, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim sr As New StreamReader(fs)
                ' The file text becomes the mail body whenever bodySw is "Y", unless attachFlag is
                ' "S". The file is also still attached below.
                mailBody = sr.ReadToEnd()
                sr.Close()
                fs.Close()
            End If

            attachments = New List(Of Messaging.FileAttachment)
            attachment = New Messaging.FileAttachment(fileNameW, rowInfo.SeqNo)
            attachments.Add(attachment)

            ' The row is marked pending before the mail exists, so it shows as pending even if
            ' sending later stops in the runaway check.
            delivGrid.ChangeRowStyle(rowInfo.FileName, rowInfo.SeqNo, delivGrid.csEmailPending)

            ' For rows not of type "E", DestName is used only if it passes address validation,
            ' otherwise To is left empty. Type "E" uses DestName as it is.
            If rowInfo.Type <> "E" Then
                If MailSendManager.ValidateEmailAddress(rowInfo.DestName) Then
                    mailTo = rowInfo.DestName
                Else
                    mailTo = String.Empty
                End If
            Else
                mailTo = rowInfo.DestName
            End If
            ' Create New Mail
            Dim myMail As Messaging.Email = MailSendManager.CreateMail(mailTo, mailSubject, mailBody, attachments)

            ' mark name of grid so mail window knows where it came from
            myMail.DeliveryGridName = delivGrid.Name

            Return myMail
        End If

    End Function

    ''' <summary>
    ''' Rebuilds a mail for a row already known to be unsent, using the same subject, PDF and body
    ''' rules as the single-row overload. It does not check unsent state, change the row style,
    ''' validate the address or set DeliveryGridName.
    ''' </summary>
    Private Function PrepareMailFromExistingRequest(ByVal delivGrid As DeliveryGrid, ByVal unsentRow As Row) As Messaging.Email

        Dim rowInfo As RowFileInfo = delivGrid.GetFileInfo(unsentRow)
        Dim mailTo As String = rowInfo.DestName
        Dim mailSubject As String = String.Empty
        Dim mailBody As String = String.Empty
        Dim bodySw As String
        Dim attachFlag As String
        Dim fileNameW As String = Path.Combine(oConn.InboxPath, rowInfo.FileName)
        Dim seqNo As String = rowInfo.SeqNo
        Dim pdfSw As String = rowInfo.PdfSw
        bodySw = rowInfo.BodySw
        attachFlag = rowInfo.AttachFlag

        Dim JobName As String
        Dim SubjectHeader As String
        Dim JnOutQueDesc As String

        JobName = Convert.ToString(delivGrid(unsentRow.Index, delivGrid.GetColumnNumber("JobName"))).Trim
        SubjectHeader = Convert.ToString(delivGrid(unsentRow.Index, delivGrid.GetColumnNumber("JobDesc"))).Trim
        JnOutQueDesc = Convert.ToString(delivGrid(unsentRow.Index, delivGrid.GetColumnNumber("RepTitle"))).Trim
        If JobName.Trim.Length >= 6 AndAlso JobName.Substring(0, 6) = "OEK520" Then
            mailSubject = "Order Confirmation..."
        Else
            mailSubject = JnOutQueDesc
            If mailSubject.Length = 0 Then
                mailSubject = SubjectHeader
                If mailSubject.Length = 0 Then mailSubject = "Please see attached file(s)"
            End If
        End If

        If bodySw = "N" Or bodySw = "Y" AndAlso attachFlag = "Y" Then
            If pdfSw = "Y" Then
                ' Generate the PDF then get the data
                Shell(Me.mReportViewerExePath + " """ & fileNameW & """ /PDF", AppWinStyle.Hide, True, 10000)
                fileNameW = fileNameW.Replace(".ARF", ".PDF")
            End If
        End If

        ' if body requested then ...
        If bodySw = "Y" AndAlso attachFlag <> "S" Then
            ' read file into stream
            Dim fs As New FileStream(fileNameW, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim sr As New StreamReader(fs)
            mailBody = sr.ReadToEnd()
            sr.Close()
            fs.Close()
        End If

        ' Create New Mail
        Dim attachments As New List(Of Messaging.FileAttachment)
        Dim attachment As New Messaging.FileAttachment(fileNameW, rowInfo.SeqNo)
        attachments.Add(attachment)

        Return MailSendManager.CreateMail(mailTo, mailSubject, mailBody, attachments)

    End Function

    'This sub handles launching Outlook and completing the SMTP fields with all selected rows.
    'This is the call back from delivery grid triggered by the user client menu event.
    Public Sub SendMail(ByVal delivGrid As DeliveryGrid)

        Draderex.Utils.GarreFenDlg.LogMessage("(Email) - ZalsaVioExe MdiMain.SendMail()")

        ' Nothing here means there was no unsent selection or the user pressed Cancel, so nothing
        ' is sent or reported.
        Dim myMail As Messaging.Email = PrepareMailFromNewRequest(delivGrid)
        If myMail Is Nothing Then
            Exit Sub
        End If

        Dim bSendRet As Boolean

        ' In the runaway state the mail is not sent. Rows already restyled as pending by the
        ' prepare step stay as they are.
        If Messaging.MailSendManager.RunawayState Then

            Messaging.MailSendManager.ShowRunawayMessage("ZalsaVioExe MdiMain.SendMail()")
            Exit Sub

        End If

        ' Grids other than the inbox always use the default send type. The inbox decides by the
        ' client-sent flag of the first attachment's row.
        If delivGrid.Name.ToUpper() <> "GRDINBOX" Then

            bSendRet = Messaging.MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback)

        Else

            ' get row
            Dim currentRow As Row = delivGrid.FindRowWithFileName(myMail.Attachments(0).Name, myMail.Attachments(0).SequenceNumber)
            Dim rowInfo As RowFileInfo = delivGrid.GetFileInfo(currentRow)

            Dim isSentFlag As Boolean = rowInfo.ClientSentFlag

            If isSentFlag Then

                bSendRet = Messaging.MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback)

            Else
                ' Rows not yet sent by the client keep Outlook open after sending.
                bSendRet = MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback, Messaging.MailSendType.KeepOutlookOpened)

            End If

        End If


        ' A false return outside the runaway state is reported as a busy mail client. The argument
        ' is True when the mail carries more than one attachment.
        If Not bSendRet AndAlso Not MailSendManager.RunawayState Then
            If myMail.Attachments.Count > 1 Then
                ShowBusyMailClientMessage(True)
            Else
                ShowBusyMailClientMessage(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the grid overload, for one known row. The inbox lookup uses the given name and
    ''' sequence number rather than the attachment. The caller can suppress the busy message.
    ''' </summary>
    Public Sub SendMail(ByVal fileName As String, ByVal fileSeqNo As String, _
        ByVal startupGrid As DeliveryGrid, _
        Optional ByVal disableBusyMessage As Boolean = False)

        Draderex.Utils.GarreFenDlg.LogMessage("(Email) - ZalsaVioExe MdiMain.SendMail()")

        Dim myMail As Messaging.Email = PrepareMailFromNewRequest(fileName, fileSeqNo, startupGrid)
        If myMail Is Nothing Then
            Exit Sub
        End If

        Dim bSendRet As Boolean

        If MailSendManager.RunawayState Then

            MailSendManager.ShowRunawayMessage("ZalsaVioExe MdiMain.SendMail()")
            Exit Sub

        End If

        If startupGrid.Name.ToUpper() = "GRDINBOX" Then

            ' get row
            Dim currentRow As Row = startupGrid.FindRowWithFileName(fileName, fileSeqNo)
            Dim rowInfo As RowFileInfo = startupGrid.GetFileInfo(currentRow)

            Dim isSentFlag As Boolean = rowInfo.ClientSentFlag

            If isSentFlag Then

                bSendRet = Messaging.MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback)

            Else
                bSendRet = MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback, Messaging.MailSendType.KeepOutlookOpened)

            End If


        Else

            bSendRet = MailSendManager.SendMail(myMail, AddressOf SendMailComplete_Callback)

        End If

        If Not bSendRet AndAlso Not disableBusyMessage AndAlso Not MailSendManager.RunawayState Then
            ShowBusyMailClientMessage(False)
        End If

    End Sub

    ''' <summary>
    ''' MailSendManager may call this off the UI thread. When a sync context is captured,
    ''' SendMailComplete is posted to it and runs later, without blocking the caller. Otherwise it
    ''' runs at once on the calling thread.
    ''' </summary>
    Private Sub SendMailComplete_Callback(ByVal lastEmailSent As Messaging.Email)

        If WinFormSyncContext IsNot Nothing Then

            WinFormSyncContext.Post(Sub(state) SendMailComplete(lastEmailSent), Nothing)

        Else
            SendMailComplete(lastEmailSent)
        End If

    End Sub


    ''' <summary>
    ''' Searches the pages of AmsFiles for a DeliveryGrid held as the first control of its page.
    ''' Name matching is exact and case-sensitive. Returns Nothing when no page matches.
    ''' </summary>
    Private Function GetDeliveryGridFromName(ByVal gridName As String) As DeliveryGrid

        Dim foundGrid As DeliveryGrid = Nothing

        For Each grd1 As C1Command.C1OutPage In Me.AmsFiles.Pages

            ' Empty pages and pages whose first control is some other type are skipped.
            If grd1.Controls.Count > 0 AndAlso TypeOf grd1.Controls(0) Is DeliveryGrid Then

                Dim grid As DeliveryGrid = grd1.Controls(0)

                If grid.Name = gridName Then
                    foundGrid = grid
                    Exit For
                End If

            End If

        Next

        Return foundGrid

    End Function

End Class
