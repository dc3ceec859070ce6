' Sends one email described by a transport file whose path is the first command-line argument.
' Main first scans the file for send settings (timeouts, send type, handler type, log path) and
' stores them in shared fields and MailSendManager. It then reads the file again to build an
' Email, deletes the file and validates unattended sends. Finally it hands the message to a
' MailHandler subclass, chosen either from the handler type or from the installed MAPI setup.
' Failures are logged through MailLogWriter once a log path is known; otherwise their message is
' shown in a message box.
Option Explicit On
Option Strict On

Imports FenvoZa.Messaging
Imports System.IO
Imports System.Reflection

Namespace FenvoZa.Launcher64
Class Launcher
    ''' <summary>
    ''' Set from the MailSendType: line of the transport file; keeps the enum's zero value if the
    ''' file has no such line.
    ''' </summary>
    Private Shared myMailSendType As MailSendType
    ''' <summary>
    ''' Set from the MailHandlerType: line; when it equals MailHandlerType.None, CreateMailHandler
    ''' picks a handler from myMapiInfo instead.
    ''' </summary>
    Private Shared myMailHandlerType As MailHandlerType
    ''' <summary>
    ''' Passed to every handler constructor; its ExtendedMapiPath drives the automatic handler
    ''' choice in GetMailHandlerType.
    ''' </summary>
    Private Shared myMapiInfo As New SystemMAPIInfo
    Private Const myAppName As String = "FenvoZaLauncher 64"
    ''' <summary>
    ''' Empty until a LogFilePath: line is read; Main's error path can only write a log once this is
    ''' set.
    ''' </summary>
    Private Shared myLogFilePath As String

    Public Shared Sub Main(args As String())
        Dim emailFilePath As String = String.Empty
        Dim logger As MailLogWriter = Nothing
        Dim theEmail As Email = Nothing

        Try

            ' Only args(0) is used; any further arguments are ignored.
            If args.Length < 1 Then
                Throw New System.Exception(myAppName & " - Send Mail Failed due to missing email transport file information - FenvoZaLauncher 64: " & Environment.NewLine & "Parameter Information:" & Environment.NewLine & "Email Transport File Path: " & String.Empty)
            End If

            emailFilePath = args(0)

            If (Not File.Exists(emailFilePath)) Then
                Throw New Exception(myAppName & " - Send Mail Failed due to missing email transport file. " & Environment.NewLine & "File: " & emailFilePath & " is specified, but does not exist.")
            End If

            ' Must run before the message is built, because it fills myMailSendType,
            ' myMailHandlerType, myLogFilePath and the MailSendManager timeouts that the later
            ' steps and the error path read.
            GetMailSendDetailsFromFileContents(emailFilePath)

            ' Recipient, CC, BCC and attachment lines hold several values joined by this
            ' character; CChar takes its first character as the split separator.
            Dim theSeparationDelimiter As String = "•"

            theEmail = CreateMailMessageFromFileContents(emailFilePath, theSeparationDelimiter, myMailHandlerType, myMailSendType)

            ' Preset to a cancelled failure so that, if anything below throws, the catch block
            ' logs this state from theEmail.
            theEmail.SendStatus = EmailSendStatus.Failure
            theEmail.SendStage = EmailSendStage.OperationCancelled
            ' The transport file is removed once parsed and before validation, so it is gone even
            ' when the unattended check below throws.
            File.Delete(emailFilePath)

            ' Only unattended sends require recipients, a subject and a body; other send types
            ' pass through with any of them empty.
            If (myMailSendType = MailSendType.UnattendedSend) Then
                If theEmail.To.Count <= 0 OrElse String.IsNullOrEmpty(theEmail.Subject) OrElse String.IsNullOrEmpty(theEmail.Body) Then
                    Throw New System.Exception(myAppName & " - Send Mail Failed due to insufficient parameters being passed into the email. Email that is sent in Unattended mode requires recipients, a subject and a body. " _
                                               & Environment.NewLine & "Parameter Information:" _
                                               & Environment.NewLine & "Recipient Count: " & theEmail.To.Count.ToString _
                                               & Environment.NewLine & "Subject: " & theEmail.Subject _
                                               & Environment.NewLine & "Message Body: " & theEmail.Body)
                End If

            End If

            Dim message As String = String.Empty
            ' The logger is created only after parsing and validation succeed; earlier failures
            ' build one in the catch block from myLogFilePath.
            logger = New MailLogWriter(myLogFilePath)

            Dim theMailHandler As MailHandler = CreateMailHandler(theEmail, logger)
            theMailHandler.SendMail(myMailSendType)

        Catch actException As Exception
            ' If no log path was parsed, the wrapped exception is thrown into the inner Catch and
            ' shown in a message box instead of being logged.
            Try

                If logger Is Nothing Then

                    If String.IsNullOrEmpty(myLogFilePath) Then
                        Throw New System.Exception("An unexpected error occurred in FenvoZa Launcher.", actException)
                    Else
                        logger = New MailLogWriter(myLogFilePath)
                    End If
                End If

                Dim theEmailSendStatus As EmailSendStatus = EmailSendStatus.Failure
                Dim theEmailSendStage As EmailSendStage = EmailSendStage.OperationCancelled

                ' theEmail is Nothing when building the message failed, so the preset
                ' failure/cancelled values are logged; otherwise the email's current status and
                ' stage are used.
                If (Not theEmail Is Nothing) Then
                    theEmailSendStatus = theEmail.SendStatus
                    theEmailSendStage = theEmail.SendStage
                End If

                logger.AddException(New System.Exception("An unexpected error occurred in FenvoZa Launcher." & Environment.NewLine, actException))
                logger.WriteLog(theEmailSendStatus, theEmailSendStage)

            Catch ex As System.Exception
                ' Last resort when no log path exists or writing the log itself throws.
                MessageBox.Show(ex.Message)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Writes a sample transport file in the key:value format parsed below into the given folder,
    ''' joining folder and file name with a backslash. It adds an Attachments line only when an
    ''' attachment path is given, and returns the full file path.
    ''' </summary>
    Private Shared Function GenerateTestEmailTransportFile(pathToEmailFile As String, pathToAttachmentFile As String) As String
        Dim fileName As String = "email_transport_test.txt"
        Dim emailFilePath As String = pathToEmailFile & "\" & fileName

        Dim theStringBuilder = New System.Text.StringBuilder()

        theStringBuilder.Append("From:helpdesk@vendor.example" & Environment.NewLine)
        theStringBuilder.Append("Recipients:recipient@vendor.example" & Environment.NewLine)

        theStringBuilder.Append("fccRecip:tester@mail.example" & Environment.NewLine)

        theStringBuilder.Append("Subject:64 Bit Email Testing " & DateTime.Now.ToShortTimeString() & Environment.NewLine)

        If Not String.IsNullOrEmpty(pathToAttachmentFile) Then
            theStringBuilder.Append(String.Format("Attachments:{0}", pathToAttachmentFile) & Environment.NewLine)
        End If

        theStringBuilder.Append("Body:This is the body of the email. The current time is: " & DateTime.Now.ToShortTimeString())

        File.WriteAllText(emailFilePath, theStringBuilder.ToString())

        Return emailFilePath
    End Function

    ''' <summary>
    ''' Writes a one-line sample attachment file into the given folder and returns its path.
    ''' </summary>
    Private Shared Function GenerateTestAttachment(pathToAttachmentFile As String) As String

        Dim fileName As String = "email_attachment_test.txt"

        Dim attachmentFilePath As String = pathToAttachmentFile & "\" & fileName

        Dim theStringBuilder = New System.Text.StringBuilder()

        theStringBuilder.Append("This simulates an email attachment. This is only a test. The current time is: " & DateTime.Now.ToShortTimeString())

        File.WriteAllText(attachmentFilePath, theStringBuilder.ToString())

        Return attachmentFilePath
    End Function

    ''' <summary>
    ''' Drops the first descriptor.Length characters of content without checking what they are;
    ''' callers test the lowercased line first, so the key's case may differ while the value keeps
    ''' its case. Example: "subject:" (8 characters) on "Subject:Hello" gives "Hello". Content
    ''' shorter than the descriptor gives a negative length, and Substring throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Shared Function TrimDescriptor(descriptor As String, content As String) As String
        Dim descriptorLength As Integer = descriptor.Length

        Return content.Substring(descriptorLength, content.Length - descriptorLength)
    End Function

    ''' <summary>
    ''' CodeBase is a file URI; the directory derived from it has its first six characters, the
    ''' length of "file:\", removed by TrimDescriptor.
    ''' </summary>
    Private Shared Function GetCurrentExecutingAssemblyPath() As String
        Dim exePath As String = Assembly.GetExecutingAssembly().CodeBase
        Dim basePath As String = Path.GetDirectoryName(exePath)
        Return TrimDescriptor("file:\", basePath)
    End Function

    ''' <summary>
    ''' Automatic choice used when no handler type was given: with an Extended MAPI path present,
    ''' modal sends get OutlookHandler and every other send type gets HybridRedemptionHandler; with
    ''' no path, SimpleMAPIHandler.
    ''' </summary>
    Private Shared Function GetMailHandlerType() As MailHandlerType
        If Not String.IsNullOrEmpty(myMapiInfo.ExtendedMapiPath) Then

            If myMailSendType = MailSendType.ModalSend Then
                Return MailHandlerType.OutlookHandler
            End If

            Return MailHandlerType.HybridRedemptionHandler
        End If

        Return MailHandlerType.SimpleMAPIHandler
    End Function

    Private Shared Function CreateMailHandler(theMailMessage As Email, logWriter As MailLogWriter) As MailHandler

        Dim handlerType As MailHandlerType

        ' An explicit handler type from the transport file takes precedence over the automatic
        ' choice.
        If Not myMailHandlerType = MailHandlerType.None Then
            handlerType = myMailHandlerType
        Else
            handlerType = GetMailHandlerType()
        End If

        Dim mailHandler As MailHandler

        Select Case handlerType
            Case MailHandlerType.OutlookHandler
                mailHandler = New OutlookMailHandler(theMailMessage, myMapiInfo, logWriter)

            Case MailHandlerType.HybridRedemptionHandler
                mailHandler = New HybridRedemptionMailHandler(theMailMessage, myMapiInfo, logWriter)

            Case MailHandlerType.SimpleMAPIHandler
                mailHandler = New SimpleMapiMailHandler(theMailMessage, myMapiInfo, logWriter)

            ' Any other value falls back to Simple MAPI, the same handler as the explicit
            ' SimpleMAPIHandler case.
            Case Else
                mailHandler = New SimpleMapiMailHandler(theMailMessage, myMapiInfo, logWriter)
        End Select

        ' Timeouts come from MailSendManager's shared values, which
        ' GetMailSendDetailsFromFileContents may have overwritten from the transport file.
        mailHandler.MaxLoginWaitMilliseconds = MailSendManager.MaxLoginWaitMilliseconds
        mailHandler.MaxDialogDisplayMilliseconds = MailSendManager.MaxDialogDisplayMilliseconds
        mailHandler.MaxTimeoutIterations = MailSendManager.MaxTimeoutIterations
        mailHandler.MaxModalSendWaitMilliseconds = MailSendManager.MaxModalSendWaitMilliseconds
        mailHandler.MaxUnattendedSendWaitMilliseconds = MailSendManager.MaxUnattendedSendWaitMilliseconds

        Return mailHandler
    End Function

    ''' <summary>
    ''' Reads every line and applies each recognised setting; keys match case-insensitively, and a
    ''' later line for the same key overwrites an earlier one. Lines matching no key, such as the
    ''' message fields, are ignored. A non-numeric timeout makes Convert.ToInt32 throw; an unknown
    ''' enum name or an empty log path throws with a descriptive message.
    ''' </summary>
    Public Shared Sub GetMailSendDetailsFromFileContents(emailFilePath As String)
        Dim headerFromTextFileLines() As String = File.ReadAllLines(emailFilePath)

        For Each line As String In headerFromTextFileLines
            Dim theValue As String = line
            Dim lowerCaseValue As String = theValue.ToLower()


            If lowerCaseValue.StartsWith("maxloginwaitmilliseconds:") Then
                MailSendManager.MaxLoginWaitMilliseconds = Convert.ToInt32(TrimDescriptor("MaxLoginWaitMilliseconds:", theValue))
            End If

            If lowerCaseValue.StartsWith("maxdialogdisplaymilliseconds:") Then
                MailSendManager.MaxDialogDisplayMilliseconds = Convert.ToInt32(TrimDescriptor("MaxDialogDisplayMilliseconds:", theValue))
            End If

            If lowerCaseValue.StartsWith("maxtimeoutiterations:") Then
                MailSendManager.MaxTimeoutIterations = Convert.ToInt32(TrimDescriptor("MaxTimeoutIterations:", theValue))
            End If

            If lowerCaseValue.StartsWith("maxmodalsendwaitmilliseconds:") Then
                MailSendManager.MaxModalSendWaitMilliseconds = Convert.ToInt32(TrimDescriptor("MaxModalSendWaitMilliseconds:", theValue))
            End If

            If lowerCaseValue.StartsWith("maxunattendedsendwaitmilliseconds:") Then
                MailSendManager.MaxUnattendedSendWaitMilliseconds = Convert.ToInt32(TrimDescriptor("MaxUnattendedSendWaitMilliseconds:", theValue))
            End If

            If lowerCaseValue.StartsWith("mailsendtype:") Then
                Dim sendTypeValue As String = TrimDescriptor("MailSendType:", theValue)
                ' Enum.TryParse here is case-sensitive and also accepts numeric strings, so "0"
                ' parses while "unattendedsend" does not.
                If Not System.Enum.TryParse(Of MailSendType)(sendTypeValue, myMailSendType) Then
                    Throw New Exception(myAppName & " - Send Mail Failed due to an invalid MailSendType. " & Environment.NewLine & "Provided Value: " & sendTypeValue)
                End If
            End If

            If lowerCaseValue.StartsWith("mailhandlertype:") Then
                Dim handlerTypeValue As String = TrimDescriptor("MailHandlerType:", theValue)
                If Not System.Enum.TryParse(Of MailHandlerType)(handlerTypeValue, myMailHandlerType) Then
                    Throw New Exception(myAppName & " - Send Mail Failed due to an invalid MailHandlerType. " & Environment.NewLine & "Provided Value: " & handlerTypeValue)
                End If
            End If

            If lowerCaseValue.StartsWith("logfilepath:") Then
                myLogFilePath = TrimDescriptor("LogFilePath:", theValue)

                If String.IsNullOrEmpty(myLogFilePath) Then
                    Throw New Exception(myAppName & " - Send Mail Failed due to an invalid Log File Path. " & Environment.NewLine & "Provided Value: " & myLogFilePath)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Second pass over the transport file that builds the Email from the From, Recipients,
    ''' bccRecip, fccRecip, Subject, Attachments and Body lines. The handler and send type arguments
    ''' appear only in the wrapping error message. Each field takes the rest of its single line,
    ''' with the last occurrence winning, so a body cannot span several lines.
    ''' </summary>
    Public Shared Function CreateMailMessageFromFileContents(emailFilePath As String, sepDelim As String, theMailHandlerType As MailHandlerType, theMailSendType As MailSendType) As Email
        ' FileShare.ReadWrite allows the open even while another process holds the file for
        ' writing.
        Dim theFileStream As FileStream = New IO.FileStream(emailFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

        ' Code page 0 selects the platform's default encoding, so the file is not necessarily
        ' decoded as UTF-8.
        Dim theFileStreamReader As StreamReader = New StreamReader(theFileStream, System.Text.Encoding.GetEncoding(0))
        Dim values As New List(Of String)

        'Read line by line
        Do While Not theFileStreamReader.EndOfStream
            values.Add(theFileStreamReader.ReadLine())
        Loop

        theFileStreamReader.Close()
        theFileStream.Close()

        Dim fromRecip As String = String.Empty
        Dim standardRecip As String = String.Empty
        Dim bccRecip As String = String.Empty
        Dim fccRecip As String = String.Empty
        Dim subject As String = String.Empty
        Dim bodyText As String = String.Empty
        Dim attachmentList As String = String.Empty

        Try

            ' An empty file is reported here, then rewrapped by the Catch below together with the
            ' send and handler types.
            If values.Count <= 0 Then
                Throw New Exception(String.Format("The specified file at: {0}{1}{0} does not contain valid email details. FenvoZa Controller requires the email file to contain [Recipients:], [Subject:], [Body:] and an optional [Attachments:]", """", emailFilePath))
            End If

            For Each dataValue As String In values
                Dim lowerCaseValue As String = dataValue.ToLower()

                If lowerCaseValue.StartsWith("from:") Then
                    fromRecip = TrimDescriptor("from:", dataValue)
                End If

                If lowerCaseValue.StartsWith("recipients:") Then
                    standardRecip = TrimDescriptor("recipients:", dataValue)
                End If

                If lowerCaseValue.StartsWith("bccrecip:") Then
                    bccRecip = TrimDescriptor("bccRecip:", dataValue)
                End If

                If lowerCaseValue.StartsWith("fccrecip:") Then
                    fccRecip = TrimDescriptor("fccRecip:", dataValue)
                End If

                If lowerCaseValue.StartsWith("subject:") Then
                    subject = TrimDescriptor("subject:", dataValue)
                End If

                If lowerCaseValue.StartsWith("attachments:") Then
                    attachmentList = TrimDescriptor("attachments:", dataValue)
                End If

                If lowerCaseValue.StartsWith("body:") Then
                    bodyText = TrimDescriptor("body:", dataValue)
                End If

            Next dataValue

            Dim theEmail As Email = New Email()

            ' Without a From line a fixed default sender is used; MailAddress throws
            ' FormatException for a malformed address, which the Catch wraps.
            If String.IsNullOrEmpty(fromRecip) Then
                theEmail.From = New System.Net.Mail.MailAddress("support@vendor.example")
            Else
                theEmail.From = New System.Net.Mail.MailAddress(fromRecip)
            End If

            If Not String.IsNullOrEmpty(standardRecip) Then
                Dim toList As New List(Of String)
                ' Split keeps empty entries: "a•b•" yields three values, the last one empty, and
                ' each is passed to Add.
                toList = standardRecip.Split(New Char() {CChar(sepDelim)}).ToList()

                For Each recipient As String In toList
                    theEmail.To.Add(recipient)
                Next
            End If

            ' Values from the fccRecip line go into the CC list.
            If Not String.IsNullOrEmpty(fccRecip) Then
                Dim fccList As New List(Of String)
                fccList = fccRecip.Split(New Char() {CChar(sepDelim)}).ToList()

                For Each recipient As String In fccList
                    theEmail.CC.Add(recipient)
                Next
            End If

            If Not String.IsNullOrEmpty(bccRecip) Then

                Dim bccList As New List(Of String)
                bccList = bccRecip.Split(New Char() {CChar(sepDelim)}).ToList()

                For Each recipient As String In bccList
                    theEmail.Bcc.Add(recipient)
                Next
            End If

            If Not String.IsNullOrEmpty(subject) Then
                theEmail.Subject = subject
            End If

            If Not String.IsNullOrEmpty(bodyText) Then

                theEmail.Body = bodyText
            End If


            ' Every attachment path must exist when the message is built; the first missing one
            ' aborts the whole message.
            If Not String.IsNullOrEmpty(attachmentList) Then
                Dim theAttachmentList As New List(Of String)
                theAttachmentList = attachmentList.Split(New Char() {CChar(sepDelim)}).ToList()

                For Each attachment As String In theAttachmentList
                    Dim theAttachment As FileAttachment

                    If Not File.Exists(attachment) Then
                        Throw New Exception($"The attachment file: [{attachment}] could not be found or opened.")
                    End If

                    theAttachment = New FileAttachment(attachment)
                    theEmail.Attachments.Add(theAttachment)
                Next
            End If

            Return theEmail
        Catch ex As Exception
            Throw New Exception("An exception was thrown while trying to create the mail message from the email transport file in FenvoZaLauncher 64." & Environment.NewLine & "Email Transport File Path - " & emailFilePath & Environment.NewLine & "Send Type - " & theMailSendType.ToString() & Environment.NewLine & "Handler Type - " & theMailHandlerType.ToString(), ex)
        End Try
    End Function

End Class
End Namespace
