' Builds outgoing Email objects from recipients, attachments and optional text, and hands them to
' MailSendManager for sending. Each CreateMail overload fills in a fixed sender and, when subject
' or body is missing but attachments exist, a default report subject and body; on any exception it
' reports the error and returns Nothing. SendMail checks MailSendManager's client message, runaway
' and busy state, picks unattended or modal sending, and records the accepted email and mode. The
' last accepted email then feeds the log-string builders and the attachment cleanup, so those
' calls need a prior accepted send.
Imports FenvoZa.Messaging
Imports System.IO


Public Class MailCore

#Region "Properties"

    Private callbackDelegateInstance As MailSendManager.SendMailCompleteCallback

    Private mLastEmailSent As Email
    ''' <summary>
    ''' Set only inside SendMail after MailSendManager accepts a request, so it stays Nothing until
    ''' the first accepted send.
    ''' </summary>
    Public ReadOnly Property LastEmailSent() As Email
        Get
            Return mLastEmailSent
        End Get
    End Property

    Private mLastMailSendType As MailSendType
    ''' <summary>
    ''' The mode actually used, which can be modal even when unattended was requested.
    ''' </summary>
    Public ReadOnly Property LastMailSendType() As MailSendType
        Get
            Return mLastMailSendType
        End Get
    End Property


    ''' <summary>
    ''' This and the following limits read and write MailSendManager's type-level values rather than
    ''' fields of this instance, so every MailCore shares the same settings.
    ''' </summary>
    Public Property MaxLoginWaitMilliseconds As Integer
        Get
            Return MailSendManager.MaxLoginWaitMilliseconds
        End Get
        Set(value As Integer)
            MailSendManager.MaxLoginWaitMilliseconds = value
        End Set
    End Property

    Public Property MaxDialogDisplayMilliseconds As Integer
        Get
            Return MailSendManager.MaxDialogDisplayMilliseconds
        End Get
        Set(value As Integer)
            MailSendManager.MaxDialogDisplayMilliseconds = value
        End Set
    End Property

    Public Property MaxTimeoutIterations As Integer
        Get
            Return MailSendManager.MaxTimeoutIterations
        End Get
        Set(value As Integer)
            MailSendManager.MaxTimeoutIterations = value
        End Set
    End Property

    Public Property MaxModalSendWaitMilliseconds As Integer
        Get
            Return MailSendManager.MaxModalSendWaitMilliseconds
        End Get
        Set(value As Integer)
            MailSendManager.MaxModalSendWaitMilliseconds = value
        End Set
    End Property

    Public Property MaxUnattendedSendWaitMilliseconds As Integer
        Get
            Return MailSendManager.MaxUnattendedSendWaitMilliseconds
        End Get
        Set(value As Integer)
            MailSendManager.MaxUnattendedSendWaitMilliseconds = value
        End Set
    End Property


    ''' <summary>
    ''' Reflects MailSendManager's state at the moment of reading; SendMail checks it again rather
    ''' than relying on an earlier read.
    ''' </summary>
    Public ReadOnly Property Busy() As Boolean
        Get
            Return MailSendManager.Busy
        End Get
    End Property

    Public ReadOnly Property Runaway() As Boolean
        Get
            Return MailSendManager.RunawayState
        End Get
    End Property

#End Region

    Public Sub New()
        ' Because these setters write to MailSendManager, constructing any new MailCore resets
        ' limits that another instance may have changed.
        MaxLoginWaitMilliseconds = 10000
        MaxDialogDisplayMilliseconds = 60000
        MaxTimeoutIterations = 5
        MaxModalSendWaitMilliseconds = 60000
        MaxUnattendedSendWaitMilliseconds = 15000
    End Sub

#Region "Functions"

    ''' <summary>
    ''' A Nothing list in any parameter makes .Count throw; the catch reports the error and the
    ''' caller gets Nothing instead of a partial mail.
    ''' </summary>
    Public Function CreateMail(recipients As List(Of String), ccRecipients As List(Of String), bccRecipients As List(Of String), subject As String, body As String, attachmentFilePathNameList As List(Of String)) As Email
        Dim result As Email = New Email


        Try

            If recipients.Count > 0 Then
                For Each recipientAddress As String In recipients
                    result.To.Add(recipientAddress)
                Next
            End If


            If ccRecipients.Count > 0 Then
                For Each cCRecipientAddress As String In ccRecipients
                    result.CC.Add(cCRecipientAddress)
                Next
            End If


            If bccRecipients.Count > 0 Then
                For Each bCCRecipientAddress As String In bccRecipients
                    result.Bcc.Add(bCCRecipientAddress)
                Next
            End If

            If attachmentFilePathNameList.Count > 0 Then
                For Each attachmentFilePath As String In attachmentFilePathNameList
                    result.Attachments.Add(FileAttachment.Create(attachmentFilePath))
                Next
            End If

            ' A caller subject always wins; otherwise one attachment gives a subject naming it,
            ' several give the generic subject, and no attachments leave Subject unset.
            If Not String.IsNullOrEmpty(subject) Then
                result.Subject = subject
            ElseIf result.Attachments.Count > 0 Then
                If result.Attachments.Count = 1 Then
                    result.Subject = GenerateDefaultSubjectText(result.Attachments(0).Name)
                Else
                    result.Subject = GenerateDefaultSubjectText
                End If
            End If

            ' The default body is only added when there are attachments, so a mail with no body
            ' and no attachments keeps an empty Body.
            If Not String.IsNullOrEmpty(body) Then
                result.Body = body
            ElseIf result.Attachments.Count > 0 Then
                result.Body = GenerateDefaultBodyText
            End If

            ' The sender is fixed here for every mail this class builds, whatever the caller
            ' passes.
            result.From = New System.Net.Mail.MailAddress("support@vendor.example")


        Catch ex As Exception

            HandleError(ex)
            Return Nothing

        End Try

        Return result


    End Function


    ''' <summary>
    ''' An empty path yields a mail with only From set. The subject uses the text after the last
    ''' backslash, so "C:\Reports\A.pdf" gives "DRADEREX Report File - A.pdf".
    ''' </summary>
    Public Function CreateMail(attachmentFilePathName As String) As Email
        Dim result As Email = New Email


        Try

            ' With a path, the subject is built from the path text rather than from the
            ' attachment's own Name, unlike the list overloads.
            If Not String.IsNullOrEmpty(attachmentFilePathName) Then

                Dim attachmentFileName As String
                Dim attachmentAsFileAttachment As FileAttachment = FileAttachment.Create(attachmentFilePathName)

                attachmentFileName = Me.GetAttachmentFileName(attachmentFilePathName)

                result.Attachments.Add(attachmentAsFileAttachment)

                result.Subject = Me.GenerateDefaultSubjectText(attachmentFileName)
                result.Body = Me.GenerateDefaultBodyText

            End If

            result.From = New System.Net.Mail.MailAddress("support@vendor.example")

        Catch ex As Exception

            HandleError(ex)
            Return Nothing

        End Try

        Return result

    End Function


    ''' <summary>
    ''' Each path is turned into a FileAttachment and added in list order; an empty list leaves
    ''' Subject and Body unset.
    ''' </summary>
    Public Function CreateMail(attachmentFilePathNameList As List(Of String)) As Email
        Dim result As Email = New Email


        Try

            If attachmentFilePathNameList.Count > 0 Then

                Dim fileAttachmentList As New List(Of FileAttachment)
                Dim tempFileAttachment As FileAttachment

                For Each filePathName As String In attachmentFilePathNameList
                    tempFileAttachment = FileAttachment.Create(filePathName)
                    fileAttachmentList.Add(tempFileAttachment)

                    result.Attachments.Add(tempFileAttachment)
                Next

                ' For example, one path gives a subject with that attachment's Name appended,
                ' while two or more give the generic report subject.
                If fileAttachmentList.Count = 1 Then
                    result.Subject = GenerateDefaultSubjectText(fileAttachmentList(0).Name)
                Else
                    result.Subject = GenerateDefaultSubjectText()
                End If

                result.Body = GenerateDefaultBodyText()

            End If


            result.From = New System.Net.Mail.MailAddress("support@vendor.example")


        Catch ex As Exception

            HandleError(ex)
            Return Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' The given attachment objects are added as they are, so their SequenceNumber values set by
    ''' CreateFileAttachment carry through to the log strings.
    ''' </summary>
    Public Function CreateMail(attachmentList As List(Of FileAttachment)) As Email
        Dim result As Email = New Email

        Try

            If attachmentList.Count > 0 Then

                If attachmentList.Count = 1 Then
                    result.Subject = GenerateDefaultSubjectText(attachmentList(0).Name)
                Else
                    result.Subject = GenerateDefaultSubjectText()
                End If

                result.Body = GenerateDefaultBodyText()


                For Each tempAttachment As FileAttachment In attachmentList
                    result.Attachments.Add(tempAttachment)
                Next

            End If


            result.From = New System.Net.Mail.MailAddress("support@vendor.example")


        Catch ex As Exception

            HandleError(ex)
            Return Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Only this overload takes a single recipient; an empty or Nothing recipient adds no To entry,
    ''' which later forces modal sending.
    ''' </summary>
    Public Function CreateMail(emailRecipient As String, subject As String, emailBody As String, attachmentList As List(Of FileAttachment)) As Email
        Dim result As Email = New Email


        Try

            If Not String.IsNullOrEmpty(emailRecipient) Then
                result.To.Add(emailRecipient)
            End If

            ' The attachment list is walked before any count check, so a Nothing list throws here
            ' and the method returns Nothing.
            For Each fileAtt As FileAttachment In attachmentList
                result.Attachments.Add(fileAtt)
            Next

            If Not String.IsNullOrEmpty(subject) Then
                result.Subject = subject
            ElseIf attachmentList.Count > 0 Then
                If attachmentList.Count = 1 Then
                    result.Subject = GenerateDefaultSubjectText(attachmentList(0).Name)
                Else
                    result.Subject = GenerateDefaultSubjectText
                End If
            End If

            If Not String.IsNullOrEmpty(emailBody) Then
                result.Body = emailBody
            ElseIf attachmentList.Count > 0 Then
                result.Body = GenerateDefaultBodyText
            End If

            result.From = New System.Net.Mail.MailAddress("support@vendor.example")


        Catch ex As Exception

            HandleError(ex)
            Return Nothing

        End Try

        Return result

    End Function


    ''' <summary>
    ''' The outer catch wraps every exception, including the client message thrown below, in a new
    ''' exception, so callers must handle exceptions as well as a False result.
    ''' </summary>
    Public Function SendMail(theEmail As Email, sendMailCompleteCallbackMethod As MailSendManager.SendMailCompleteCallback, Optional requestedSendType As MailSendType = MailSendType.SendUnattended) As Boolean
        Dim logPrefix As String = "(Email) - MailCore.SendMail()"

        Try

            ' A non-empty client message from MailSendManager stops the send before anything is
            ' logged or checked.
            If Not String.IsNullOrEmpty(MailSendManager.MAPIInfo.ClientMessage) Then
                Throw New Exception(MailSendManager.MAPIInfo.ClientMessage)
            End If

            Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : Received a Request to send mail through " & MailSendManager.MAPIInfo.DefaultMailClient)

            '---[ELSE CASE 1]--- Runaway state logged. A runaway state indicates that the MSM has entered an unrecoverable state from which it cannot automatically self-correct.
            If MailSendManager.RunawayState Then
                Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : A Mail Send Request was received but it cannot be enacted because the Runaway State is in effect.")
                Draderex.Utils.GarreFenDlg.ShowError(logPrefix & " : The DRADEREX Mail System is currently disabled. A client restart is required to re-enable mail sending.")
                Return False
            End If

            '---[ELSE CASE 2]--- Busy state logged.
            If MailSendManager.Busy Then
                Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : Process was busy. Unable to fulfill Start Request at this time.")
                Return False
            End If


            '---[MARK]--- Determine send handling below.
            Dim resultSendType As MailSendType

            '---[MARK]--- Note that based on the user's request, maybe or maybe not we will send unattended. This hinges on whether or not the email supports unattended sending.
            If requestedSendType = MailSendType.SendUnattended And emailSupportsUnattendedSend(theEmail) Then
                resultSendType = MailSendType.SendUnattended
            Else
                resultSendType = MailSendType.SendInModalMode
            End If


            '---[MARK]---Delegate here.
            Dim result As Boolean = MailSendManager.SendMail(theEmail, sendMailCompleteCallbackMethod, resultSendType)

            '[ACCEPTED SEND REQUEST CASE] - Request was accepted, so the completion callback will eventually be called when the send is completed.
            If result Then

                ' Recording happens only on acceptance, so a refused request leaves the previous
                ' last email and mode in place for cleanup and logging.
                mLastEmailSent = theEmail
                mLastMailSendType = resultSendType
                Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : Request Accepted")

            Else

                '---[RUNAWAY STATE CASE] - Runaway state logged. A runaway state indicates that the MSM has entered an unrecoverable state from which it cannot automatically self-correct.
                If MailSendManager.RunawayState Then
                    Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : WARNING MailSendManager has entered the Runaway State! A client restart is required to re-enable mail sending.")
                    Draderex.Utils.GarreFenDlg.ShowError(logPrefix & " : WARNING - A problem has been detected in the Mail System in which multiple requests to send the most recent email were enountered. Consequentially, the DRADEREX Email System has been locked down and will not permit sending further Email in the current session. Please restart DRADEREX if you wish to send Email again.")
                    Return False

                    '[BUSY CASE] - Busy state logged.
                ElseIf MailSendManager.Busy Then

                    Draderex.Utils.GarreFenDlg.LogMessage(logPrefix & " : Request NOT Accepted because the MailSendManager Process was busy.")
                    Return False

                End If

            End If


            Return True

        Catch ex As Exception

            '[OUTER CATCH]
            Throw New Exception(logPrefix & " : An Unexpected Error occurred in the Mail Sending Process.", ex)

        End Try

    End Function

    ''' <summary>
    ''' Logs the full exception text and also shows it to the user, so every CreateMail failure is
    ''' visible rather than only logged.
    ''' </summary>
    Private Sub HandleError(ex As Exception)
        Draderex.Utils.GarreFenDlg.LogMessage("An error occurred in MailCore.SendMail: " & ex.ToString)

        Draderex.Utils.GarreFenDlg.ShowError(ex.ToString, ex)
    End Sub

    ''' <summary>
    ''' Used when exactly one attachment is present; the name is appended without any trimming.
    ''' </summary>
    Private Function GenerateDefaultSubjectText(attachmentFileName As String) As String

        Return "DRADEREX Report File - " & attachmentFileName

    End Function

    ''' <summary>
    ''' Used when several attachments are present, or when the path overload is given a list.
    ''' </summary>
    Private Function GenerateDefaultSubjectText() As String

        Return "DRADEREX Report file(s)"

    End Function

    Private Function GenerateDefaultBodyText() As String

        Return "Please see the attached DRADEREX report file(s)."

    End Function

    ''' <summary>
    ''' The sequence number defaults to an empty string, which then shows as an empty SeqNo in the
    ''' log strings.
    ''' </summary>
    Public Function CreateFileAttachment(fullFilePathName As String, Optional sequenceNum As String = "") As FileAttachment
        Dim result As FileAttachment = FileAttachment.Create(fullFilePathName)

        result.SequenceNumber = sequenceNum

        Return result

    End Function

    ''' <summary>
    ''' Unattended sending needs at least one To recipient plus a non-empty subject and body; CC or
    ''' BCC recipients alone do not count.
    ''' </summary>
    Private Function emailSupportsUnattendedSend(theEmail As Email) As Boolean

        Dim recipientsOK As Integer = If(theEmail.To.Count > 0, 1, 0)
        Dim subjectLineOK As Integer = If(Not String.IsNullOrEmpty(theEmail.Subject), 1, 0)
        Dim bodyTextOK As Integer = If(Not String.IsNullOrEmpty(theEmail.Body), 1, 0)

        ' Each flag is 0 or 1, so the bitwise And is 1 only when all three are 1, and the non-zero
        ' result converts to True below.
        Dim overallOK As Integer = recipientsOK And subjectLineOK And bodyTextOK

        If overallOK Then Return True Else Return False

    End Function

    Private Function GetAttachmentFileName(strPathName As String) As String

        ' With no backslash LastIndexOf gives -1, so the substring starts at 0 and the whole
        ' string is returned; forward slashes are not treated as separators.
        Dim backwardSlash As Integer = strPathName.LastIndexOf("\")
        Dim fName As String = strPathName.Substring(backwardSlash + 1, strPathName.Length - (backwardSlash + 1))

        Return fName

    End Function


    '---[NOTE]--- Remove ALL filesystem files which have been successfully emailed thus far by the DRADEREX client. This keeps the local user file system free of unnecessary garbage.
    Public Sub RemoveSafeAttachmentsFromLastEmailSent()
        Dim attachmentFullPath As String
        Dim attachmentDirectory As String

        For indx As Integer = 0 To mLastEmailSent.Attachments.Count - 1

            ' The disposition file name is treated as a full path so both the file and its folder
            ' can be located.
            attachmentFullPath = mLastEmailSent.Attachments(indx).ContentDisposition.FileName
            File.Delete(attachmentFullPath)

            ' The folder goes once it is empty, after the last attachment it holds.
            attachmentDirectory = Path.GetDirectoryName(attachmentFullPath)
            ' Directory.Delete without recursion only runs on an empty folder, so folders still
            ' holding other files are kept.
            If Directory.GetFileSystemEntries(attachmentDirectory).Length = 0 Then System.IO.Directory.Delete(attachmentDirectory)

        Next

        ' Clearing the list makes a second call do nothing, but it also drops attachments from the
        ' log builders, so log strings should be built before this cleanup.
        mLastEmailSent.Attachments.Clear()

    End Sub


    '---[NOTE]--- Build a string containing as much info as needed by the DRADEREX logging function to write as much succinct data as needed about the last email sent.
    Public Function CreateBasicLogMessageStringFromTheLastEmail() As String
        Dim result As String = String.Empty
        Dim recipients As String = String.Empty
        Dim attachments As String = String.Empty

        '---[MARK] - Recipients
        For Each recipientAddress As System.Net.Mail.MailAddress In mLastEmailSent.To
            ' The label is written only before the first entry, and later entries are joined with
            ' "; ".
            If String.IsNullOrEmpty(recipients) Then
                recipients = recipients & "Recipient(s) - " & recipientAddress.Address
            Else
                recipients = recipients & "; " & recipientAddress.Address
            End If
        Next

        '---[MARK] - Attachments
        For Each tempAttachment As FileAttachment In mLastEmailSent.Attachments
            If String.IsNullOrEmpty(attachments) Then
                attachments = attachments & "Attachment(s) : Filename - " & tempAttachment.Name & ", SeqNo - " & tempAttachment.SequenceNumber
            Else
                attachments = attachments & "; Filename - " & tempAttachment.Name & ", SeqNo - " & tempAttachment.SequenceNumber
            End If
        Next


        '---[MARK] - Generate result
        If Not String.IsNullOrEmpty(recipients) Then
            result = recipients
        End If

        If Not String.IsNullOrEmpty(attachments) Then
            If Not String.IsNullOrEmpty(result) Then
                result = result & vbNewLine & attachments
            Else
                result = attachments
            End If
        End If

        Return result

    End Function



    '---[NOTE]--- Build a string containing as much info as needed by the DRADEREX logging function to write as much succinct data as needed about the last email sent.
    Public Function CreateDetailedLogMessageStringFromTheLastEmail() As String
        Dim result As String = String.Empty
        Dim recipients As String = String.Empty
        Dim subject As String
        Dim body As String
        Dim attachments As String

        '---[MARK] - Recipients
        For Each recipientAddress As System.Net.Mail.MailAddress In mLastEmailSent.To
            If String.IsNullOrEmpty(recipients) Then
                recipients = recipients & "Recipient(s) - " & recipientAddress.Address
            Else
                recipients = recipients & "; " & recipientAddress.Address
            End If
        Next

        subject = String.Empty
        If Not String.IsNullOrEmpty(mLastEmailSent.Subject) Then
            subject = "Subject - " & mLastEmailSent.Subject
        End If

        body = String.Empty
        If Not String.IsNullOrEmpty(mLastEmailSent.Body) Then
            ' The whole body is included as it is, so a multi-line body spreads over several lines
            ' of the result.
            body = "Body - " & mLastEmailSent.Body
        End If

        '---[MARK] - Attachments
        attachments = String.Empty
        For Each tempAttachment As FileAttachment In mLastEmailSent.Attachments
            If String.IsNullOrEmpty(attachments) Then
                attachments = attachments & "Attachment(s) : Filename - " & tempAttachment.Name & ", SeqNo - " & tempAttachment.SequenceNumber
            Else
                attachments = attachments & "; Filename - " & tempAttachment.Name & ", SeqNo - " & tempAttachment.SequenceNumber
            End If
        Next


        '---[MARK] - Generate result
        If Not String.IsNullOrEmpty(recipients) Then
            result = recipients
        End If

        If Not String.IsNullOrEmpty(subject) Then
            If Not String.IsNullOrEmpty(result) Then
                result = result & vbNewLine & subject
            Else
                result = subject
            End If
        End If

        If Not String.IsNullOrEmpty(body) Then
            If Not String.IsNullOrEmpty(result) Then
                result = result & vbNewLine & body
            Else
                result = body
            End If
        End If

        ' If every section is empty, the result stays String.Empty.
        If Not String.IsNullOrEmpty(attachments) Then
            If Not String.IsNullOrEmpty(result) Then
                result = result & vbNewLine & attachments
            Else
                result = attachments
            End If
        End If

        Return result

    End Function

#End Region

End Class
