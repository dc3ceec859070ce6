Imports Draderex.Utils

Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Net.Mail
Imports System.Text.RegularExpressions

''' <summary>
''' Handles the loading of an Email object into a transport file, 
''' launching the external email sending process, and retrieving 
''' the results of the email send attempt when the send is complete. 
''' </summary>
Public Module MailSendManager

  Public Enum ExtendedMapiExceptionCodes As Integer
    MAPI_E_INTERFACE_NOT_SUPPORTED = 80004002
    MAPI_E_CALL_FAILED = 80004005
    MAPI_E_NO_SUPPORT = 80040102
    MAPI_E_BAD_CHARWIDTH = 80040103
    MAPI_E_STRING_TOO_LONG = 80040105
    MAPI_E_UNKNOWN_FLAGS = 80040106
    MAPI_E_INVALID_ENTRYID = 80040107
    MAPI_E_INVALID_OBJECT = 80040108
    MAPI_E_OBJECT_CHANGED = 80040109
    MAPI_E_OBJECT_DELETED = &H8004010A
    MAPI_E_BUSY = &H8004010B
    MAPI_E_NOT_ENOUGH_DISK = 8004010
    MAPI_E_NOT_ENOUGH_RESOURCES = &H8004010E
    MAPI_E_NOT_FOUND = &H8004010F
    MAPI_E_VERSION = 80040110
    MAPI_E_LOGON_FAILED = 80040111
    MAPI_E_SESSION_LIMIT = 80040112
    MAPI_E_USER_CANCEL = 80040113
    MAPI_E_UNABLE_TO_ABORT = 80040114
    MAPI_E_NETWORK_ERROR = 80040115
    MAPI_E_DISK_ERROR = 80040116
    MAPI_E_TOO_COMPLEX = 80040117
    MAPI_E_BAD_COLUMN = 80040118
    MAPI_E_EXTENDED_ERROR = 80040119
    MAPI_E_COMPUTED = &H8004011A
    MAPI_E_CORRUPT_DATA = &H8004011B
    MAPI_E_UNCONFIGURED = &H8004011C
    MAPI_E_FAILONEPROVIDER = 8004011
    MAPI_E_UNKNOWN_CPID = &H8004011E
    MAPI_E_UNKNOWN_LCID = &H8004011F
    MAPI_E_PASSWORD_CHANGE_REQUIRED = 80040120
    MAPI_E_PASSWORD_EXPIRED = 80040121
    MAPI_E_INVALID_WORKSTATION_ACCOUNT = 80040122
    MAPI_E_INVALID_ACCESS_TIME = 80040123
    MAPI_E_ACCOUNT_DISABLED = 80040124
    MAPI_E_END_OF_SESSION = 80040200
    MAPI_E_UNKNOWN_ENTRYID = 80040201
    MAPI_E_MISSING_REQUIRED_COLUMN = 80040202
    MAPI_E_BAD_VALUE = 80040301
    MAPI_E_INVALID_TYPE = 80040302
    MAPI_E_TYPE_NO_SUPPORT = 80040303
    MAPI_E_UNEXPECTED_TYPE = 80040304
    MAPI_E_TOO_BIG = 80040305
    MAPI_E_DECLINE_COPY = 80040306
    MAPI_E_UNEXPECTED_ID = 80040307
    MAPI_E_UNABLE_TO_COMPLETE = 80040400
    MAPI_E_TIMEOUT = 80040401
    MAPI_E_TABLE_EMPTY = 80040402
    MAPI_E_TABLE_TOO_BIG = 80040403
    MAPI_E_INVALID_BOOKMARK = 80040405
    MAPI_E_WAIT = 80040500
    MAPI_E_CANCEL = 80040501
    MAPI_E_NOT_ME = 80040502
    MAPI_E_CORRUPT_STORE = 80040600
    MAPI_E_NOT_IN_QUEUE = 80040601
    MAPI_E_NO_SUPPRESS = 80040602
    MAPI_E_COLLISION = 80040604
    MAPI_E_NOT_INITIALIZED = 80040605
    MAPI_E_NON_STANDARD = 80040606
    MAPI_E_NO_RECIPIENTS = 80040607
    MAPI_E_SUBMITTED = 80040608
    MAPI_E_HAS_FOLDERS = 80040609
    MAPI_E_HAS_MESSAGES = &H8004060A
    MAPI_E_FOLDER_CYCLE = &H8004060B
    MAPI_E_STORE_FULL = &H8004060C
    MAPI_E_AMBIGUOUS_RECIP = 80040700
    MAPI_E_INVALID_PARAMETER = 80070057
    MAPI_E_NOT_ENOUGH_MEMORY = &H8007000E
    MAPI_E_NO_ACCESS = 80070005
  End Enum

  Public Enum MailLogEntryType
    NotSet
    Status
    Stage
    Info
    Exception
  End Enum

  Public Delegate Sub SendMailCompleteCallback(ByVal sentEmail As Email)

  Public Enum SimpleMapiExceptionCodes As Integer
    SUCCESS_SUCCESS = 0
    MAPI_USER_ABORT = 1
    MAPI_E_FAILURE = 2
    MAPI_E_LOGIN_FAILURE = 3
    MAPI_E_DISK_FULL = 4
    MAPI_E_INSUFFICIENT_MEMORY = 5
    MAPI_E_ACCESS_DENIED = 6
    MAPI_E_TOO_MANY_SESSIONS = 8
    MAPI_E_TOO_MANY_FILES = 9
    MAPI_E_TOO_MANY_RECIPIENTS = 10
    MAPI_E_ATTACHMENT_NOT_FOUND = 11
    MAPI_E_ATTACHMENT_OPEN_FAILURE = 12
    MAPI_E_ATTACHMENT_WRITE_FAILURE = 13
    MAPI_E_UNKNOWN_RECIPIENT = 14
    MAPI_E_BAD_RECIPTYPE = 15
    MAPI_E_NO_MESSAGES = 16
    MAPI_E_INVALID_MESSAGE = 17
    MAPI_E_TEXT_TOO_LARGE = 18
    MAPI_E_INVALID_SESSION = 19
    MAPI_E_TYPE_NOT_SUPPORTED = 20
    MAPI_E_AMBIGUOUS_RECIPIENT = 21
    MAPI_E_MESSAGE_IN_USE = 22
    MAPI_E_NETWORK_FAILURE = 23
    MAPI_E_INVALID_EDITFIELDS = 24
    MAPI_E_INVALID_RECIPS = 25
    MAPI_E_NOT_SUPPORTED = 26
  End Enum

  Public Enum TargetComException As Integer
    ClassNotRegistered = &H80040154
    InterfaceNotRegistered = &H80040155
    CantLoadLibrary = &H80029C4A
    OutlookSecurityWarning = &H80004004
    MailClientUnresponsive = &H800706BE
    RpcServerUnavailable = &H800706BA
    OpenDialog = &H80004005
    ServerExecutionFailed = &H80080005
  End Enum

  Private _callbackDelegateInstance As SendMailCompleteCallback
  Private _runawayCheckList As New List(Of RunawayEmailItem)

  Private _mSyncLocker As New Object

  Private _runawayState As Boolean
  Private _busy As Boolean
  Private _email As Email
  Private _currentAssemblyFilePath As String
  Private _mapiInfo As New SystemMAPIInfo
  Private _mailSendProcess As Process
  Private _mailHandlerType As MailHandlerType
  Private _mailSendType As MailSendType

#Region " Public Properties "

  ''' <summary>
  ''' These limits are written into the transport file for the launcher. A value of 0 is left out.
  ''' </summary>
  Public Property MaxLoginWaitMilliseconds As Integer = 15000
  Public Property MaxDialogDisplayMilliseconds As Integer = 60000
  Public Property MaxTimeoutIterations As Integer = 5
  Public Property MaxModalSendWaitMilliseconds As Integer = 60000
  Public Property MaxUnattendedSendWaitMilliseconds As Integer = 10000

  Public ReadOnly Property RunawayState As Boolean
    Get
      SyncLock _mSyncLocker
        Return _runawayState
      End SyncLock
    End Get
  End Property
  Public ReadOnly Property Busy() As Boolean
    Get
      SyncLock _mSyncLocker
        Return _busy
      End SyncLock
    End Get
  End Property
  Public ReadOnly Property MAPIInfo As SystemMAPIInfo
    Get
      Return _mapiInfo
    End Get
  End Property


#End Region

#Region " Constructors "

  Sub New()
    ' The local path of the code base URI, so the folder is right wherever the path separators
    ' and URI form differ (trimming "file:\" off the URI's folder only gives it on Windows).
    Dim uri As String = New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath
    Dim assemblyDirectoryName As String = Path.GetDirectoryName(uri)
    _currentAssemblyFilePath = assemblyDirectoryName
    _mailHandlerType = MailHandlerType.Automatic
    _mailSendType = MailSendType.Modal
  End Sub

#End Region

#Region " Check for Runaway Send Condition "

  ''' <summary>
  ''' Records each accepted send and decides whether the module enters the runaway state. The
  ''' first five emails only fill the list. After that, an incoming email trips the state only
  ''' when it equals all five stored items and the first and last stored items are less than 3
  ''' seconds apart. The incoming email's own time is not part of that span. Example: stored items
  ''' at 0.0, 0.5, 1.0, 1.5 and 2.0 seconds give a span of 2.0, so a sixth identical email trips
  ''' the state. When any stored item differs, the oldest is dropped and the incoming one
  ''' appended, keeping the list at five. When all match but the span is 3 seconds or more, the
  ''' list is left unchanged.
  ''' </summary>
  Private Sub CheckForRunawayCondition(ByVal incomingEmail As Email)
    '-- Use this method to test in a means of either adding the incoming email to a list of flied
    ' mail (to be checked when the next email comes in), or alternatively to test the incoming
    ' email against a previous list of mail items (from previous fails), and then determining
    ' if the incoming mail is of the same type marked as "Failed" .. if so, and if it is within a time window,
    ' then the mail system on the whole should go down for the current sesion, and the user should required
    ' to restart activeams to re-enable the email system ........

    '-- So, if this does get triggered, it will run a check of email items, then set the state of the email
    ' system to "disabled" via the _runawayState  ...
    Dim findTestItem As RunawayEmailItem
    Dim candidateItem As RunawayEmailItem
    Dim runawayListPassed As Boolean = True

    '-- Let's look for 5 failed but consequetive attempts to send the same email within the timespan indicated ...
    Const expectedRunawayListCount As Integer = 5
    '-- 5 failed (but identical) emails within a 3 second span ...
    Const runawaySpanInSeconds As Integer = 3

    '-- If the _runawayCheckList doesn't equal the number of expected runaway list count, then add
    '   it to the list ... the next email may trip the criteria ...
    '-- Also, once the runaway state is activated, an alert will be displayed every time the user
    '   tries to to another send .
    If _runawayCheckList.Count < expectedRunawayListCount Then
      '-- Add to the current list ...
      _runawayCheckList.Add(New RunawayEmailItem(incomingEmail))
    Else
      '-- At this point, we do have enough items in the list, so let's see if the 
      ' current incoming email matches the rest of the items in the list, and if it
      ' is of the same type and within the allowed time span to trip the runaway switch.
      findTestItem = New RunawayEmailItem(incomingEmail)
      For Each candidateItem In _runawayCheckList
        If Not candidateItem.Equals(findTestItem) Then
          runawayListPassed = False
          Exit For
        End If
      Next
      '-- If the runawayListPassed value remains true, then it also means that we may have
      '  all the criteria in place by which to flip the switch. However we also
      '  should take into account the current time, and if this email send attempt is
      '  within the "runawaySpanInSeconds" criteria, then we should flip the switch.
      If runawayListPassed Then
        Dim comparisonSpan As TimeSpan
        Dim dateTimeOfLastEmail As DateTime = _runawayCheckList(_runawayCheckList.Count - 1).SendDate
        comparisonSpan = dateTimeOfLastEmail.Subtract(_runawayCheckList(0).SendDate)
        ' TotalSeconds is fractional, so a span of 2.99 seconds still counts as inside the
        ' window.
        If comparisonSpan.TotalSeconds < runawaySpanInSeconds Then
          _runawayState = True
        End If
      Else
        '-- Shift out the oldest email item, and shift in the newest, so
        ' we don't continually run this process again and again .....
        Dim rangeList As New List(Of RunawayEmailItem)
        ' Starts at 1 to drop item 0. Items are only ever appended at the end, so item 0 is
        ' always the oldest.
        For i As Integer = 1 To _runawayCheckList.Count - 1
          rangeList.Add(_runawayCheckList(i))
        Next
        rangeList.Add(findTestItem)
        '-- Clear and repopulate the check list
        _runawayCheckList.Clear()
        For Each itm As RunawayEmailItem In rangeList
          _runawayCheckList.Add(itm)
        Next
      End If
    End If
  End Sub

#End Region

#Region " Show MAPI Client Busy "

  Public Sub ShowBusyMessage()
    ' Retrieve the message display string.
    Dim msg As String = MAPIInfo.DefaultMailClient & " is busy servicing another Mail Send Request. The system will automatically attempt to send this mail again when your mail client is available."
    ' Display the message at the default vbOK style (0) with vbInformation value of (64) added.
    MsgBox(msg, vbOKOnly + vbInformation, "Mail System is Busy")
  End Sub

#End Region

#Region " Show Runaway Message "

  ''' <summary>
  ''' The runaway state is only ever set, never cleared, so this message shows on every attempt
  ''' until the application restarts.
  ''' </summary>
  Public Sub ShowRunawayMessage(ByVal stringMethodLocale As String)
    '-- Display User Alert ---
    Dim msg As String
    msg = "The FenvoZa System is in the Runaway Protection State. This means that " & _
        "previously in this session, multiple requests to send the same exact email " & _
        "were enountered within a very short period of time. Please restart Draderex to " & _
        "re-enable the Mail System."
    MsgBox(msg, vbOKOnly + vbInformation, "Mail System Runaway Protection State")
    '-- Log message to Draderex error log
    GarreFenDlg.LogMessage("(Email) - " & stringMethodLocale & _
    " The Email send request was denied because the Runaway State is in effect.")
  End Sub

#End Region

#Region " SendMail "
  ''' <summary>
  ''' Returning True only means the email was queued; the send result arrives through the
  ''' callback. Only one send can be in progress. A call made while busy is refused and logged,
  ''' not queued. A null email ends in the Catch and returns False.
  ''' </summary>
  Public Function SendMail(ByVal theEmail As Email, ByVal sendMailCompleteCallbackMethod As SendMailCompleteCallback,
                           Optional ByVal requestedSendType As MailSendType = MailSendType.Unattended) As Boolean
    '-- This method will attempt to start up a background thread to pass off the email data
    '  to the external process manager. If any exception occurs during identification of an available 
    '  thread, then return false, meaning that the email data was not delivered to the external process manager
    '  for execution. Of course, if all preliminary tasks were completed successfully, then return
    '  true, meaning that the email task was sent to the external background process manager for execution.

    Const stringMethodLocale As String = "(Email) - MailSendManager.SendMail()"
    Dim theEmailSendType As MailSendType

    ' Everything below runs under the lock, including dialogs from ShowError. Reads of Busy and
    ' RunawayState on other threads wait until those dialogs close.
    SyncLock _mSyncLocker


      Try

        ' Attachment names are logged before any check, so refused requests still appear in the
        ' log.
        If theEmail.Attachments.Count > 0 Then
          If theEmail.Attachments.Count = 1 Then
            GarreFenDlg.LogMessage(stringMethodLocale & " : Received a Request to send an email with file name '" & theEmail.Attachments(0).Name & "' through " & MAPIInfo.DefaultMailClient)
          Else
            Dim attachmentNamesList As New List(Of String)
            Dim fileNames As String = ""
            For i As Integer = 0 To theEmail.Attachments.Count - 1
              If i = 0 Then
                fileNames = "'" & theEmail.Attachments(i).Name & "'"
              Else
                fileNames = fileNames & ", '" & theEmail.Attachments(i).Name & "'"
              End If
            Next
            GarreFenDlg.LogMessage(stringMethodLocale & " : Received a Request to send an email with the following file name(s): " & fileNames & ", through " & MAPIInfo.DefaultMailClient)
          End If
        End If

        '-- First things first : let's see if the mapi info has an error message stored.
        If Not String.IsNullOrEmpty(_mapiInfo.ClientMessage) Then
          '-- Show an error message and exit.
          GarreFenDlg.ShowError(stringMethodLocale & " : " & _mapiInfo.ClientMessage)
          Return False
        End If

        '-- Don't let another send happen if the system is busy .....
        If _busy Then
          GarreFenDlg.LogMessage(stringMethodLocale & " : The Email send request was denied because the process was busy.")
          Return False
        End If

        '-- Don't let any more emails go out once the runaway state is on ....
        If _runawayState Then
          GarreFenDlg.LogMessage(stringMethodLocale & " : The Email send request was denied because the Runaway State is in effect.")
          Return False
        End If

        '-- Before sending, let's put in a little checking to see if this email is flying off the rails .....
        CheckForRunawayCondition(theEmail)

        '-- After checking for the runaway condition, let's make sure the route is clear ....
        If _runawayState Then
          Dim errMsg As String = "WARNING : Multiple attempts to send the same exact email within a very short period of time "
          errMsg &= "have just been made. For your protection, the Draderex Email System will be disabled in the current session, "
          errMsg &= "preventing further email sending. Please restart Draderex to re-enable the Email System."
          GarreFenDlg.LogMessage(stringMethodLocale & " : WARNING - The MailSendManager has entered the Runaway State. A client restart is required to re-enable mail sending.")
          GarreFenDlg.ShowError(errMsg)
          Return False
        End If

        ' Unattended is used only when it is requested and the email has a To address, a subject
        ' and a body. Otherwise the send is Modal.
        If requestedSendType = MailSendType.Unattended And emailSupportsUnattendedSend(theEmail) Then
          theEmailSendType = MailSendType.Unattended
        Else
          theEmailSendType = MailSendType.Modal
        End If
        theEmail.SendType = theEmailSendType

        '-- Preliminary checks out, now queue the background thread ....
        _busy = True   ' -- Flag the manager as busy
        ' Safe attachments made here are removed in Send's Finally block, after the log has been
        ' read.
        theEmail.CreateSafeAttachments()
        _callbackDelegateInstance = sendMailCompleteCallbackMethod
        _email = theEmail
        _mailSendType = theEmailSendType
        ThreadPool.QueueUserWorkItem(AddressOf Send)  '  Send for async execution

      Catch ex As Exception
        GarreFenDlg.ShowError(stringMethodLocale & " : An unexpected problem occurred while starting up the mail sending process.", ex)
        Return False
      End Try

      Return True

    End SyncLock

  End Function
#End Region

#Region " Send "
  Private Sub Send()
    '-- Note: This method is to serve as the starting point
    '  for a background thread. Since this thread is immune
    '  to user access, we do not wrap code in a Try.Catch, 
    '  since we have no control to present any error message to the user.
    '  If there is an error, just log it any way possible, but don't
    '  raise it.

    ' Dev Notes 08/09/2010 : With Global Scope added, this object is vulnerable to Outlook
    ' security pop up each time it is run, as this object uses Outlook Interop code.
    ' With COM CreateThread, infinate loop occurs when the exception is triggered. With
    ' end user input, the message box comes up and the hang is lifted temporarily, since it 
    ' is called from this unmanaged method, and also on the Sta thread.

    Const stringMethodLocale As String = "(Email) - MailSendManager.Send()"
    Dim temporaryEmailTransportFilePath As String
    Dim mailStartInfo As ProcessStartInfo

    Try

      temporaryEmailTransportFilePath = CreateEmailTransportFile(_currentAssemblyFilePath, _email)
      mailStartInfo = CreateMailSendProcessInfo(temporaryEmailTransportFilePath)
      ' The log file must exist before launch, since ProcessIncomingLogData raises an exception
      ' when it is missing. File.Create also empties an existing file, so lines from an earlier
      ' send are not read back.
      CreateMailLogFile()
      If _email.Attachments.Count > 0 Then
        GarreFenDlg.LogMessage(stringMethodLocale & " : Request accepted to send Email containing attachment file: '" & _email.Attachments(0).Name & "'. Waiting for external process to return.")
      Else
        GarreFenDlg.LogMessage(stringMethodLocale & " : Request accepted to send Email containing no attachment. Waiting for external process to return.")
      End If

      ' This is the key code that does both the launching of the email send process,
      ' holds a place for the response from the email launch handler, and also 
      ' waits for the exit signal from the external email launching process.
      _mailSendProcess = Process.Start(mailStartInfo)

      '-- Add this process to the list of processes for auto-kill in the event of manual shutdown of DraderexServer/ActiveDraderex
      SyncLock Draderex.Utils.cUtils.ProcsToKillIfNecessary
        ' Registered so the launcher can be killed if the host shuts down while it runs. It is
        ' removed once it exits so the list keeps no finished processes.
        Draderex.Utils.cUtils.ProcsToKillIfNecessary.Add(_mailSendProcess)
      End SyncLock
      ' No timeout here. The launcher is bounded only by the Max limits written into the
      ' transport file.
      _mailSendProcess.WaitForExit()

      SyncLock Draderex.Utils.cUtils.ProcsToKillIfNecessary
        Draderex.Utils.cUtils.ProcsToKillIfNecessary.Remove(_mailSendProcess)
      End SyncLock
      _mailSendProcess.Dispose()

    Catch execEx As Exception
      ' We don't have any interaction with the user at this level.
      GarreFenDlg.ShowError(stringMethodLocale & " : An Unexpected exception occurred in the email process.", execEx)
    Finally

      ' Reading the log comes before the safe attachments are removed and before the callback is
      ' queued, so the callback sees the status parsed from the log.
      Try
        ProcessIncomingLogData()
      Catch logEx As Exception
        GarreFenDlg.LogMessage(stringMethodLocale & " : Unable to read the mail send log. " & logEx.Message)
      End Try
      _email.RemoveSafeAttachments()
      If _email.Attachments.Count > 0 Then
        GarreFenDlg.LogMessage(stringMethodLocale & " : External Send Process Complete for Email containing attachment file: '" & _email.Attachments(0).Name)
      Else
        GarreFenDlg.LogMessage(stringMethodLocale & " : External Send Process Complete for Email containing no attachment.")
      End If

      ' Here we want to invoke a seperate thread to handle the
      ' callback method. This is to prevent the callback method from
      ' negatively impacting the Finally block in this method, thus
      ' providing for response to the email send callback without
      ' forcing the receiving object to wrap the code execution in a 
      ' separate Task.
      Dim completedEmail As Email = _email
      Dim completedCallback As SendMailCompleteCallback = _callbackDelegateInstance
      ThreadPool.QueueUserWorkItem(Sub() completedCallback(completedEmail))

      '-- Flag the mail sending task as no longer busy
      _busy = False

    End Try
  End Sub

#End Region

#Region " Process status information from log file returned from launched email process. "
  ''' <summary>
  ''' Status and stage are parsed before any text is built, because the warning and error text
  ''' depend on them. The log file is deleted last. A missing log file raises an exception here.
  ''' </summary>
  Private Sub ProcessIncomingLogData()
    Dim formattedEntry As StringBuilder
    Dim warningText As String
    Dim firstErrorMessage As String

    ' 1) Retrieve the information from the log file ...
    ' 2) Delete the log file from the temp directory ...
    ' 3) Update 'this' email status information

    '-- 1) Retrieve the information from the log file
    If File.Exists(_email.LogFilePathName) = False Then
      Throw New Exception("The expected Mail Send Log file does not exist!")
    End If

    ' Read to end is failing in some instances .... could be that the file has not yet relinquished its
    ' asynchronous hold on the data. Changing to Read All Lines ....
    Dim linesRead() As String
    linesRead = File.ReadAllLines(_email.LogFilePathName)

    '--  3) Update 'this' email status information
    ' At this point, this updates the email objects send status and send stage. It should
    ' be clean enough from here on to get all information out of the log ....
    '-- Each line will have tags at the beginning of each line, and also at the end of the line ...
    UpdateEmailStatusFromLog(linesRead)

    '-- The following formats the added information to the text log to be sent back to the server.
    formattedEntry = New StringBuilder
    ' With two lines or fewer, nothing is written to the error log and nothing goes to the
    ' server. The status and stage parsed above still apply.
    If linesRead.Count > 2 Then
      formattedEntry.Append("(Email)" & vbCrLf)
      formattedEntry.Append("***** Begin " & MAPIInfo.DefaultMailClient & " send mail return details *****" & vbCrLf)
      warningText = GetWarningText(linesRead)
      If Not String.IsNullOrEmpty(warningText) Then
        formattedEntry.Append(vbCrLf & warningText)
      End If
      formattedEntry.Append(GetAllMailLogEntries(linesRead))
      formattedEntry.Append(vbCrLf & vbCrLf & "***** End " & MAPIInfo.DefaultMailClient & " send mail return details *****")
      GarreFenDlg.LogMessage(formattedEntry.ToString)
      ' If we come to this section of code, then whether or not the email really failed,
      ' a problem occurred when interacting with the mail handler, so the user should
      ' be notified of this problem.
      If _email.SendStatus = EmailSendStatus.Fail Or _
          _email.SendStatus = EmailSendStatus.NotSet Then
        firstErrorMessage = GetFirstMailLogErrorMessage(linesRead)
        If Not String.IsNullOrEmpty(firstErrorMessage) Then
          GarreFenDlg.ErrorToServerOnly("(Email) - " & firstErrorMessage)
        End If
      End If
    End If

    '-- 2) Delete the log file from the temp directory
    File.Delete(_email.LogFilePathName)

  End Sub

  ''' <summary>
  ''' Tags are matched without regard to case because the line is upper-cased first, while the
  ''' value after the tag keeps its original case. A later STATUS or STAGE line overwrites an
  ''' earlier one, so the last of each in the log wins.
  ''' </summary>
  Private Sub UpdateEmailStatusFromLog(ByVal logDetails() As String)
    '-- What we really want to capture is the send and success of the operation of sending this mail item .....
    Dim statusValue As String
    Dim stageValue As String
    Dim parsedLogEntry As String
    For Each logEntry As String In logDetails
      '-- Let the parsing begin !!!
      parsedLogEntry = logEntry.ToUpper
      If parsedLogEntry.StartsWith("STATUS:") Then
        statusValue = TrimLogDescriptor("STATUS:", logEntry)
        ' Passing a property ByRef makes VB write the result back after the call. TryParse sets
        ' its result to the enum's default value when parsing fails, so an unrecognized value
        ' resets the status rather than leaving the previous one. This overload is
        ' case-sensitive.
        [Enum].TryParse(Of EmailSendStatus)(statusValue, _email.SendStatus)
      ElseIf parsedLogEntry.StartsWith("STAGE:") Then
        stageValue = TrimLogDescriptor("STAGE:", logEntry)
        [Enum].TryParse(Of EmailSendStage)(stageValue, _email.SendStage)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns a warning only when the status is Fail and the log holds at least one ERROR line.
  ''' Only the first ERROR line is considered, and its wording depends on the parsed stage. Stages
  ''' not listed give an empty string.
  ''' </summary>
  Private Function GetWarningText(ByVal logDetails As String()) As String
    '-- In the future, if the log message name is changed to an enumerated value, then this code will
    ' start to look more like what is effectively done in the IPcRequestHandler class .......

    Dim warningMsg As String = ""
    ' If the email was sent successfully, but there is an exception in the details,
    ' then inform the user of this so they can report the problem ....
    If _email.SendStatus = EmailSendStatus.Fail Then
      For Each logEntry As String In logDetails
        Dim parsedLogEntry As String = logEntry.ToUpper
        If parsedLogEntry.StartsWith("ERROR:") Then
          Select Case _email.SendStage
            Case EmailSendStage.InitSetup
              warningMsg = "WARNING : Email was not sent successfully. The process failed during Init/Setup of the MailHandler."
            Case EmailSendStage.Prelogin
              warningMsg = "WARNING : Email was not sent successfully. The process failed during PreLogin of the MailHandler."
            Case EmailSendStage.Login
              ' Turn this into a warning message and display it to the front end user ....
              warningMsg = "WARNING : Email was not sent successfully. The process failed during Login."
            Case EmailSendStage.Logout
              warningMsg = "WARNING : Email was sent successfully, but the process failed during Logout."
            Case EmailSendStage.Send
              warningMsg = "WARNING : Email may not have been sent successfully. The process failed during Sending."
            Case EmailSendStage.ExceptionExit
              warningMsg = "WARNING : Email was sent successfully, but the process returned exception information."
          End Select
          Exit For
        End If
      Next
    End If
    Return warningMsg
  End Function
  ''' <summary>
  ''' Builds the readable body of the log entry. STATUS and STAGE lines are dropped. Each
  ''' INFORMATION or ERROR entry starts on a new line without its tag. Untagged lines are appended
  ''' straight onto the current entry with no separator. Example: "INFORMATION:a", "b", "ERROR:c"
  ''' yield CRLF "ab" CRLF "c".
  ''' </summary>
  Private Function GetAllMailLogEntries(ByVal logDetails() As String) As String
    '-- What this needs to do is capture the log info each time it comes in.
    ' only filtering off the status and stage entries. So, when the info
    ' comes in, we need to capture that, but reformat the INFORMATION calls
    ' and also capture the error calls. When we grab the error call, we want
    ' to reformat the error call, then step backwards up the list of the added
    ' info messages and reverse them back into the return building text stream

    Dim allEntries As New StringBuilder
    Dim infoMessageHeader As New StringBuilder
    Dim impliedInfoText As String
    For Each logEntry As String In logDetails
      Dim parsedLogEntry As String = logEntry.ToUpper
      If parsedLogEntry.StartsWith("INFORMATION:") Or
          parsedLogEntry.StartsWith("ERROR:") Then
        '-- Capture all the errors now so they will appear in proper order ....
        If infoMessageHeader.Length > 0 Then
          allEntries.Append(infoMessageHeader.ToString())
          infoMessageHeader.Clear()
        End If
        If parsedLogEntry.StartsWith("INFORMATION:") Then
          impliedInfoText = TrimLogDescriptor("INFORMATION:", logEntry)
        Else
          impliedInfoText = TrimLogDescriptor("ERROR:", logEntry)
        End If
        infoMessageHeader.Append(vbCrLf & impliedInfoText)
      ElseIf Not parsedLogEntry.StartsWith("STATUS:") AndAlso _
        Not parsedLogEntry.StartsWith("STAGE:") Then
        infoMessageHeader.Append(logEntry)
      End If
    Next
    If infoMessageHeader.Length > 0 Then
      allEntries.Append(infoMessageHeader.ToString)
    End If
    Return allEntries.ToString
  End Function
  ''' <summary>
  ''' Untagged lines are added on their own lines. Once anything has been collected, the next
  ''' ERROR, STATUS, STAGE or INFORMATION line ends the scan. Example: "ERROR:x", "y",
  ''' "STATUS:Fail" give "x" CRLF "y".
  ''' </summary>
  Private Function GetFirstMailLogErrorMessage(ByVal logDetails As String()) As String
    '-- This will depend upon which component is being used for mail handling .....
    Dim errorMessage As New StringBuilder
    For Each logEntry As String In logDetails
      Dim parsedLogEntry As String = logEntry.ToUpper
      If parsedLogEntry.StartsWith("ERROR:") Then
        If errorMessage.Length = 0 Then
          errorMessage.Append(TrimLogDescriptor("ERROR:", logEntry))
        Else
          ' This means that the first message header has been added, so stop
          ' looking for else we may add extra messges
          Exit For
        End If
      ElseIf parsedLogEntry.StartsWith("STATUS:") OrElse _
        parsedLogEntry.StartsWith("STAGE:") OrElse _
        parsedLogEntry.StartsWith("INFORMATION:") _
        Then
        ' Ignore these entries, possibly capture the info entries if there is a failure,
        ' so the user is convinced ....
        If errorMessage.Length > 0 Then
          Exit For
        End If
      Else
        errorMessage.Append(vbCrLf & logEntry)
      End If
    Next
    Return errorMessage.ToString
  End Function
#End Region

#Region " Create Mail Send Process Info "

  Private Function CreateMailSendProcessInfo(ByVal emailTransportFilePath As String) As ProcessStartInfo

    Dim processStartInfo As ProcessStartInfo
    Dim executableFilePath As String = String.Empty

    ' The launcher build must match the mail client's bitness, because MAPI is loaded
    ' in-process. Any value other than Bit32 selects the 64-bit launcher.
    ' The path is joined with the system's separator: the runtime takes the launcher's
    ' application folder (where it finds its DLLs) from it.
    If _mapiInfo.MailClientBitness = Bitness.Bit32 Then
      executableFilePath = Path.Combine(_currentAssemblyFilePath, "FenvoZaLauncher32.exe")
    Else
      executableFilePath = Path.Combine(_currentAssemblyFilePath, "FenvoZaLauncher64.exe")
    End If

    '-- Build the start process object ....
    processStartInfo = New ProcessStartInfo
    processStartInfo.CreateNoWindow = True
    processStartInfo.WindowStyle = ProcessWindowStyle.Hidden
    ' CreateNoWindow only takes effect when UseShellExecute is False.
    processStartInfo.UseShellExecute = False
    processStartInfo.RedirectStandardOutput = False
    processStartInfo.RedirectStandardError = False
    processStartInfo.FileName = executableFilePath
    processStartInfo.Arguments = emailTransportFilePath

    Return processStartInfo

  End Function

#End Region

#Region " Create Email Transport File "

  ''' <summary>
  ''' Drops the first descriptor.Length characters without checking that they match the
  ''' descriptor. The content must be at least that long.
  ''' </summary>
  Private Function TrimPathDescriptor(ByVal descriptor As String, ByVal content As String) As String
    Dim descriptorLength As Integer = descriptor.Length
    Dim remainingLength As Integer = content.Length - descriptorLength
    Return content.Substring(descriptorLength, remainingLength)
  End Function
  ''' <summary>
  ''' Writes settings and message fields as "Key:value" lines in a fixed order. The key names,
  ''' including fccRecip and bccRecip, must match what the launcher expects. The file goes in the
  ''' assembly directory under a GUID name, so concurrent or leftover files do not collide. This
  ''' method does not delete it.
  ''' </summary>
  Private Function CreateEmailTransportFile(ByVal pathToEmailFile As String, ByVal theEmail As Email) As String

    Dim uniqueTransportFileName As String = "email_transport_" & Guid.NewGuid().ToString() & ".txt"
    Dim pathAndTransportFileName As String = pathToEmailFile & "\" & uniqueTransportFileName

    ' This is bullet = [.95]
    Dim multiItemToken As String = "•"

    '-- Here we find the string values (if any) for the recipients, cc and blind cc field objects
    Dim strRecipientData As String
    Dim strRecipientDataCC As String
    Dim strRecipientDataBCC As String

    ' First lets set up the timeout and send type information (if flagged). This way, the minimum default
    ' values are already set up in the Launcher .....
    Dim transportContent As New StringBuilder
    ' An Integer compared to Nothing is compared to 0, so a limit set to 0 is left out of the
    ' file and the launcher keeps its own default.
    If Not MaxLoginWaitMilliseconds = Nothing Then
      transportContent.Append("MaxLoginWaitMilliseconds:" & MaxLoginWaitMilliseconds.ToString() & Environment.NewLine)
    End If
    If Not MaxDialogDisplayMilliseconds = Nothing Then
      transportContent.Append("MaxDialogDisplayMilliseconds:" & MaxDialogDisplayMilliseconds.ToString() & Environment.NewLine)
    End If
    If Not MaxTimeoutIterations = Nothing Then
      transportContent.Append("MaxTimeoutIterations:" & MaxTimeoutIterations.ToString() & Environment.NewLine)
    End If
    If Not MaxModalSendWaitMilliseconds = Nothing Then
      transportContent.Append("MaxModalSendWaitMilliseconds:" & MaxModalSendWaitMilliseconds.ToString() & Environment.NewLine)
    End If
    If Not MaxUnattendedSendWaitMilliseconds = Nothing Then
      transportContent.Append("MaxUnattendedSendWaitMilliseconds:" & MaxUnattendedSendWaitMilliseconds.ToString() & Environment.NewLine)
    End If

    ' The next item to place would be the send type. The reason for placing this data first is so we can 
    ' abort quickly out of the file parser in the launcher ....
    transportContent.Append("MailSendType:" & _mailSendType.ToString() & Environment.NewLine)
    transportContent.Append("MailHandlerType:" & _mailHandlerType.ToString() & Environment.NewLine)
    transportContent.Append("LogFilePath:" & theEmail.LogFilePathName & Environment.NewLine)

    ' If the sender is not defined, then set the default sender ....
    If theEmail.From Is Nothing Then
      theEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    End If
    '-- Add the new mail preferences for a new interface.
    transportContent.Append("From:" & theEmail.From.Address & Environment.NewLine)

    '-- Let's get the info from the to, cc, and bcc fields and turn it into flat strings for the
    '  file handler ....
    strRecipientData = String.Empty
    If theEmail.To.Count > 0 Then
      For j As Integer = 0 To theEmail.To.Count - 1
        If (j = theEmail.To.Count - 1) Then
          strRecipientData = strRecipientData & theEmail.To(j).Address.ToLower
        Else
          strRecipientData = strRecipientData & theEmail.To(j).Address.ToLower & multiItemToken
        End If
      Next
      transportContent.Append("Recipients:" & strRecipientData & Environment.NewLine)
    End If
    strRecipientDataCC = String.Empty
    If theEmail.CC.Count > 0 Then
      For j As Integer = 0 To theEmail.CC.Count - 1
        If (j = theEmail.CC.Count - 1) Then
          strRecipientDataCC = strRecipientDataCC & theEmail.CC(j).Address.ToLower
        Else
          strRecipientDataCC = strRecipientDataCC & theEmail.CC(j).Address.ToLower & multiItemToken
        End If
      Next
      transportContent.Append("fccRecip:" & strRecipientDataCC & Environment.NewLine)
    End If
    strRecipientDataBCC = String.Empty
    If theEmail.Bcc.Count > 0 Then
      For j As Integer = 0 To theEmail.Bcc.Count - 1
        If (j = theEmail.Bcc.Count - 1) Then
          strRecipientDataBCC = strRecipientDataBCC & theEmail.Bcc(j).Address.ToLower
        Else
          strRecipientDataBCC = strRecipientDataBCC & theEmail.Bcc(j).Address.ToLower & multiItemToken
        End If
      Next
      transportContent.Append("bccRecip:" & strRecipientDataBCC & Environment.NewLine)
    End If

    '-- Let's set up the subject line and if there is one entered, set it ....
    If Not String.IsNullOrEmpty(theEmail.Subject) Then
      transportContent.Append("Subject:" & theEmail.Subject & Environment.NewLine)
    End If

    '-- The Text body of the mail message must not be empty. If it is, it will be the
    '  animal that stops the whole thing from working.
    If Not String.IsNullOrEmpty(theEmail.Body) Then
      transportContent.Append("Body:" & theEmail.Body & Environment.NewLine)
    End If

    Dim strAttachmentFiles As String = String.Empty
    If theEmail.Attachments.Count > 0 Then
      For i = 0 To theEmail.Attachments.Count - 1
        If (i = theEmail.Attachments.Count - 1) Then
          strAttachmentFiles &= theEmail.Attachments(i).FilePathName
        Else
          strAttachmentFiles &= theEmail.Attachments(i).FilePathName & multiItemToken
        End If
      Next
      transportContent.Append("Attachments:" & strAttachmentFiles & Environment.NewLine)
    End If

    '-- Writing the transfer file ....
    Dim serverEmailFile As FileStream = New FileStream(pathAndTransportFileName, FileMode.Create, FileAccess.Write, FileShare.None)
    ' GetEncoding(0) is the system's default ANSI code page. The launcher must read with the
    ' same code page for the bullet separator and non-ASCII text to survive. Characters outside
    ' that code page are replaced when written.
    Dim asciiOutFileStream As StreamWriter = New StreamWriter(serverEmailFile, System.Text.Encoding.GetEncoding(0))
    asciiOutFileStream.Write(transportContent.ToString)
    asciiOutFileStream.Flush()
    asciiOutFileStream.Close()
    serverEmailFile.Close()

    ' Quoted so a path with spaces stays one command-line argument. C:\My
    ' App\email_transport_x.txt becomes "C:\My App\email_transport_x.txt".
    pathAndTransportFileName = String.Format("""{0}""", pathAndTransportFileName)
    Return pathAndTransportFileName

  End Function

  Private Sub CreateMailLogFile()
    If Not _email Is Nothing Then
      If Not String.IsNullOrEmpty(_email.LogFilePathName) Then
        Dim createdFile As FileStream
        ' This line of code created a data file for loading the SMTP values
        ' into the temp directory for loading into the External Mail Reader
        ' executable.
        createdFile = File.Create(_email.LogFilePathName)
        createdFile.Close()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Drops the tag by length alone. Callers pass only lines already known to start with the tag,
  ''' and the rest keeps its original case.
  ''' </summary>
  Private Function TrimLogDescriptor(ByVal descriptor As String, ByVal content As String) As String
    Dim descriptorLength As Integer = descriptor.Length
    Dim remainingLength As Integer = content.Length - descriptorLength
    Return content.Substring(descriptorLength, remainingLength)
  End Function

#End Region

#Region " Support Methods "

  ''' <summary>
  ''' CC or BCC recipients alone do not count. The To list, subject and body must all be
  ''' non-empty.
  ''' </summary>
  Private Function emailSupportsUnattendedSend(ByVal theEmail As Email) As Boolean
    ' If the email has a recipient that is a CDO complient, then
    ' it does support easy sending. Otherwise, it will require some 
    ' user interaction to resolve the address portion ....
    If theEmail.To.Count > 0 AndAlso _
      Not String.IsNullOrEmpty(theEmail.Subject) AndAlso _
      Not String.IsNullOrEmpty(theEmail.Body) Then
      Return True
    Else
      Return False
    End If
  End Function

#End Region

#Region " Create Mail "

  ''' <summary>
  ''' Default subject and body are set only when there are attachments. With an empty list, the
  ''' email carries only a sender. The list must not be Nothing.
  ''' </summary>
  Public Function CreateMail(attachmentFilePathNameList As List(Of String)) As Email
    Dim anEmail As New Email
    If attachmentFilePathNameList.Count > 0 Then
      Dim attachments As New List(Of FileAttachment)
      For Each entry As String In attachmentFilePathNameList
        Dim att As FileAttachment = New FileAttachment(entry)
        attachments.Add(att)
        anEmail.Attachments.Add(att)
      Next
      If attachments.Count = 1 Then
        ' This subject is most likely to be sent to the customer ....
        anEmail.Subject = GenerateDefaultSubjectText(attachments(0).Name)
      Else
        ' More than one attachment, so have a better send description ....
        anEmail.Subject = GenerateDefaultSubjectText()
      End If
      anEmail.Body = GenerateDefaultBodyText()
    End If
    '-- This email address will be filled in at a later date ....

    '-- Let's set the default sender of this email
    anEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    Return anEmail
  End Function

  Public Function CreateMail(attachmentList As List(Of FileAttachment)) As Email
    Dim anEmail As New Email

    If attachmentList.Count > 0 Then
      If attachmentList.Count = 1 Then
        anEmail.Subject = GenerateDefaultSubjectText(attachmentList(0).Name)
      Else
        anEmail.Subject = GenerateDefaultSubjectText()
      End If
      anEmail.Body = GenerateDefaultBodyText()
      For Each entry As FileAttachment In attachmentList
        anEmail.Attachments.Add(entry)
      Next
    End If
    
    '-- Let's set the default sender of this email
    anEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    Return anEmail
  End Function

  Public Function CreateMail(emailRecipient As String, ByVal subject As String, ByVal emailBody As String, ByVal attachmentList As List(Of FileAttachment)) As Email
    Dim theEmail As New Email

    '-- Address ....
    Dim cleanAddress As String = CleanMailAddress(emailRecipient)
    If Not String.IsNullOrEmpty(cleanAddress) Then
      '-- Some form of an address ....
      theEmail.[To].Add(cleanAddress)
    End If

    '-- Attachment List ....
    For Each attachmentEntry As FileAttachment In attachmentList
      theEmail.Attachments.Add(attachmentEntry)
    Next

    If Not String.IsNullOrEmpty(subject) Then
      theEmail.Subject = subject
    ElseIf attachmentList.Count > 0 Then
      If attachmentList.Count = 1 Then
        theEmail.Subject = GenerateDefaultSubjectText(attachmentList(0).Name)
      Else
        theEmail.Subject = GenerateDefaultSubjectText()
      End If
    End If

    If Not String.IsNullOrEmpty(emailBody) Then
      theEmail.Body = emailBody
    ElseIf attachmentList.Count > 0 Then
      theEmail.Body = GenerateDefaultBodyText()
    End If

    '-- Let's set the default sender of this email
    theEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    Return theEmail
  End Function
  Public Function CreateMail(recipients As List(Of String), ccRecipients As List(Of String), bccRecipients As List(Of String), ByVal subject As String, ByVal body As String, ByVal attachmentFilePathNameList As List(Of String)) As Email
    Dim theEmail As New Email


    ' -= To Field Recipient(s) =-
    ' Test all addresses to be placed in the To field.
    ' Pass any invalid addresses to the helper method
    ' for clean up.
    Dim cleanAddressList As List(Of String) = CleanMailAddressList(recipients)
    If cleanAddressList.Count > 0 Then
      For Each cleanAddress As String In cleanAddressList
        theEmail.To.Add(cleanAddress)
      Next
    End If

    ' -= CC Field Recipient(s) =-
    ' Test all addresses to be placed in the CC field.
    ' Pass any invalid addresses to the helper method
    ' for clean up.
    Dim cleanCCAddressList As List(Of String) = CleanMailAddressList(ccRecipients)
    If cleanCCAddressList.Count > 0 Then
      For Each cleanAddress As String In cleanCCAddressList
        theEmail.CC.Add(cleanAddress)
      Next
    End If

    ' -= BCC Field Recipient(s) =-
    ' Test all addresses to be placed in the Bcc field.
    ' Pass any invalid addresses to the helper method
    ' for clean up.
    Dim cleanBccAddressList As List(Of String) = CleanMailAddressList(If(bccRecipients, New List(Of String)))
    If cleanBccAddressList.Count > 0 Then
      For Each cleanAddress As String In cleanBccAddressList
        theEmail.Bcc.Add(cleanAddress)
      Next
    End If

    '-- Attachment List ....
    ' Note: separate processing will be carried out later, so we won't test the 'Length' property
    ' of the file here ...
    If attachmentFilePathNameList.Count > 0 Then
      For Each attachmentEntry As String In attachmentFilePathNameList
        theEmail.Attachments.Add(New FileAttachment(attachmentEntry))
      Next
    End If

    If Not String.IsNullOrEmpty(subject) Then
      theEmail.Subject = subject
    ElseIf theEmail.Attachments.Count > 0 Then
      If theEmail.Attachments.Count = 1 Then
        theEmail.Subject = GenerateDefaultSubjectText(theEmail.Attachments(0).Name)
      Else
        theEmail.Subject = GenerateDefaultSubjectText()
      End If
    End If

    If Not String.IsNullOrEmpty(body) Then
      theEmail.Body = body
    ElseIf theEmail.Attachments.Count > 0 Then
      theEmail.Body = GenerateDefaultBodyText()
    End If

    '-- Let's set the default sender of this email
    theEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    Return theEmail
  End Function
  Public Function CreateMail(ByVal attachmentFilePathName As String) As Email
    Dim anEmail As New Email
    If Not String.IsNullOrEmpty(attachmentFilePathName) Then
      Dim attachment As New FileAttachment(attachmentFilePathName)
      Dim justFileName As String = GetAttachmentFileName(attachmentFilePathName)
      anEmail.Attachments.Add(attachment)
      anEmail.Subject = GenerateDefaultSubjectText(justFileName)
      anEmail.Body = GenerateDefaultBodyText()
    End If
    '-- This email address will be filled in at a later date ....

    '-- Let's set the default sender of this email
    anEmail.From = New System.Net.Mail.MailAddress("sender@mailer.example")
    Return anEmail
  End Function

#End Region

#Region " Create Mail Support Methods "

  Private Function GetAttachmentFileName(ByVal strPathName As String) As String
    Dim justFileName As String
    ' With no folder separator (a backslash on Windows), LastIndexOf returns -1 and the whole
    ' string is kept. "C:\Reports\q1.arf" gives "q1.arf".
    Dim fileNameIndex As Integer = strPathName.LastIndexOf(IO.Path.DirectorySeparatorChar)
    justFileName = strPathName.Substring(fileNameIndex + 1, strPathName.Length - (fileNameIndex + 1))
    Return justFileName
  End Function

  Private Function GenerateDefaultSubjectText(ByVal attachmentFileName As String) As String
    ' The extension match ignores case. "q1.arf" gives "DRADEREX Report File - q1.arf", and any
    ' other extension gets the Data File wording.
    If attachmentFileName.ToUpper.EndsWith(".ARF") Then
      Return "DRADEREX Report File - " & attachmentFileName
    Else
      Return "DRADEREX Data File - " & attachmentFileName
    End If
  End Function

  Private Function GenerateDefaultSubjectText() As String
    Return "DRADEREX Report file(s)"
  End Function

  Private Function GenerateDefaultBodyText() As String
    Return "Please see the attached DRADEREX report file(s)."
  End Function

#End Region

#Region " CreateBasicMailLogMessageStringFromEmail "
  ''' <summary>
  ''' Creates a string of all recipients and attachment file names for inclusion
  ''' in an error log. This method is especially useful when logging initial 
  ''' send data in a timed process
  ''' </summary>
  Public Function CreateBasicLogMessageStringFromEmail(ByVal theEmail As Email) As String
    ' Sections are joined with CRLF and empty ones are left out. An email with no recipients and
    ' no attachments gives an empty string.
    Dim fileSpecList As String = String.Empty
    Dim recipientList As String = String.Empty

    ' Start with recipients ....
    For Each itm As MailAddress In theEmail.To
      If String.IsNullOrEmpty(recipientList) Then
        recipientList = recipientList & "Recipient(s) - " & itm.Address
      Else
        recipientList = recipientList & "; " & itm.Address
      End If
    Next

    ' Look for specific file items ....
    fileSpecList = String.Empty
    For Each itm As FileAttachment In theEmail.Attachments
      If String.IsNullOrEmpty(fileSpecList) Then
        fileSpecList = fileSpecList & "Attachment(s) : Filename - " & itm.Name & ", SeqNo - " & itm.SequenceNumber
      Else
        fileSpecList = fileSpecList & "; Filename - " & itm.Name & ", SeqNo - " & itm.SequenceNumber
      End If
    Next

    Dim eMailErrorMessage As String = String.Empty
    If Not String.IsNullOrEmpty(recipientList) Then
      eMailErrorMessage = recipientList
    End If
    If Not String.IsNullOrEmpty(fileSpecList) Then
      If Not String.IsNullOrEmpty(eMailErrorMessage) Then
        eMailErrorMessage = eMailErrorMessage & vbCrLf & fileSpecList
      Else
        eMailErrorMessage = fileSpecList
      End If
    End If
    Return eMailErrorMessage
  End Function
#End Region

#Region " CreateDetailedLogMessageStringFromEmail "
  ''' <summary>
  ''' Creates a detailed string that includes, the Address list, subject, body, and
  ''' file name list of attachments, for inclusion in an error log. 
  ''' </summary>
  Public Function CreateDetailedLogMessageStringFromEmail(ByVal theEmail As Email) As String
    ' Sections appear in the order recipients, subject, body, attachments. Empty ones are left
    ' out, so no blank lines appear.
    Dim fileSpecList As String = String.Empty
    Dim recipientList As String = String.Empty

    ' Start with recipients ....
    For Each itm As MailAddress In theEmail.To
      If String.IsNullOrEmpty(recipientList) Then
        recipientList = recipientList & "Recipient(s) - " & itm.Address
      Else
        recipientList = recipientList & "; " & itm.Address
      End If
    Next

    Dim subjectText As String = String.Empty
    If Not String.IsNullOrEmpty(theEmail.Subject) Then
      subjectText = "Subject - " & theEmail.Subject
    End If

    Dim bodyText As String = String.Empty
    If Not String.IsNullOrEmpty(theEmail.Body) Then
      bodyText = "Body - " & theEmail.Body
    End If

    ' Look for specific file items ....
    fileSpecList = String.Empty
    For Each itm As FileAttachment In theEmail.Attachments
      If String.IsNullOrEmpty(fileSpecList) Then
        fileSpecList = fileSpecList & "Attachment(s) : Filename - " & itm.Name & ", SeqNo - " & itm.SequenceNumber
      Else
        fileSpecList = fileSpecList & "; Filename - " & itm.Name & ", SeqNo - " & itm.SequenceNumber
      End If
    Next

    Dim eMailErrorMessage As String = String.Empty
    If Not String.IsNullOrEmpty(recipientList) Then
      eMailErrorMessage = recipientList
    End If
    If Not String.IsNullOrEmpty(subjectText) Then
      If Not String.IsNullOrEmpty(eMailErrorMessage) Then
        eMailErrorMessage = eMailErrorMessage & vbCrLf & subjectText
      Else
        eMailErrorMessage = subjectText
      End If
    End If
    If Not String.IsNullOrEmpty(bodyText) Then
      If Not String.IsNullOrEmpty(eMailErrorMessage) Then
        eMailErrorMessage = eMailErrorMessage & vbCrLf & bodyText
      Else
        eMailErrorMessage = bodyText
      End If
    End If
    If Not String.IsNullOrEmpty(fileSpecList) Then
      If Not String.IsNullOrEmpty(eMailErrorMessage) Then
        eMailErrorMessage = eMailErrorMessage & vbCrLf & fileSpecList
      Else
        eMailErrorMessage = fileSpecList
      End If
    End If
    Return eMailErrorMessage
  End Function
#End Region

#Region " Address Validation "

  ''' <summary>
  ''' Evaluates incoming object for a valid email address.
  ''' If it is valid, then return the address in string form.
  ''' Otherwise, return a zero length string.
  ''' </summary>
  Public Function CleanMailAddress(ByVal mailAddress As Object) As String
    ' Note: although mailAddress is passed in as an object, if the value
    ' is not a string type, it will convert to a string and compare with
    ' an empty string If validateEmailAddress() returns false, then
    ' return an empty string. Otherwise, if mailAddress is returned as its
    ' original value

    Dim testAddress As String = Trim(mailAddress)

    ' Null or blank input skips validation and is returned unchanged.
    If Not String.IsNullOrEmpty(testAddress) Then
      ' If the ValidateEmmailAddress returns false, that means that the testAddress is 
      ' not a valid mail address, so return a zero length string, else, fall through 
      ' and return the original testAddress.
      If Not IsMailAddressValid(testAddress) Then
        ' Only an invalid address is replaced. A valid one is returned as passed in, without the
        ' trim.
        mailAddress = String.Empty
      End If
    End If

    ' Ensure a string type is returned
    Return CType(mailAddress, String)

  End Function

  Public Function ValidateEmailAddress(ByVal address As String) As Boolean

    Const EMAIL_VALIDATION_STRING As String = "^[\w-\.]+@([\w-]+\.)+[\w-]{2,}$"
    Static _constEmailValidationExpression As Regex = New Regex(EMAIL_VALIDATION_STRING, RegexOptions.IgnoreCase)

    If Not _constEmailValidationExpression.IsMatch(address) Then
      Return False
    End If

    Return True

  End Function

  ''' <summary>
  ''' Uses the same pattern as ValidateEmailAddress but shows a modal dialog on failure, so it
  ''' must run on the UI thread. The Static Regex is built on the first call and reused.
  ''' </summary>
  Private Function IsMailAddressValid(ByVal address As String) As Boolean

    Const EMAIL_VALIDATION_STRING As String = "^[\w-\.]+@([\w-]+\.)+[\w-]{2,}$"
    Static _emailValidationExpression As Regex = New Regex(EMAIL_VALIDATION_STRING, RegexOptions.IgnoreCase)

    If Not _emailValidationExpression.IsMatch(address) Then
      Dim uiMessage As New DraderexMessage()
      Dim msg As String = "The recipient email address: '" & address & "' assigned to this file is not valid. To send this file you will need to correct the address in the Compose window that will be launched by " & MAPIInfo.DefaultMailClient & "." & _
                vbCrLf & vbCrLf & "To permanently fix this problem you will need to correct the source location where the address is initially assigned to this report, otherwise this will keep happening."
      With uiMessage
        .draderexNumButtonsToShow = 1
        .StartPosition = FormStartPosition.CenterParent
        .Button1.Text = "&Ok"
        .Text = "Invalid Email Address Detected"
        .lblMessage.Text = msg
        .ShowDialog()
      End With
      Return False
    End If

    Return True

  End Function

  Private Sub DisplayInvalidAddressMessage(ByVal badAddresses As String)

    Dim uiMessage As New DraderexMessage()
    Dim msg As String = "The following email addres(es) assigned to this file are not valid: " & badAddresses & ". To send this file you will need to correct the address values in the " & MAPIInfo.DefaultMailClient & " Mail Window." & _
              vbCrLf & vbCrLf & "To permanently fix this problem you will need to correct the source location where the address is initially assigned to this report, otherwise this will keep happening."
    With uiMessage
      .draderexNumButtonsToShow = 1
      .StartPosition = FormStartPosition.CenterParent
      .Button1.Text = "&Ok"
      .Text = "Invalid Email Address Detected"
      .lblMessage.Text = msg
      .ShowDialog()
    End With

  End Sub

  ''' <summary>
  ''' Removes invalid entries from the list it is given and returns that same list, so the
  ''' caller's list is changed. All invalid addresses are gathered into one dialog rather than one
  ''' per address.
  ''' </summary>
  Private Function CleanMailAddressList(ByVal addressList As List(Of String)) As List(Of String)
    Dim badAddressList As New List(Of String)
    Dim invalidAddressTally As String = ""
    For i As Integer = 0 To addressList.Count - 1
      Dim cleanAddress As String = Trim(addressList(i))
      If Not ValidateEmailAddress(cleanAddress) Then
        If invalidAddressTally.Length = 0 Then
          invalidAddressTally = "'" & cleanAddress & "'"
        Else
          invalidAddressTally = invalidAddressTally & ", '" & cleanAddress & "'"
        End If
        badAddressList.Add(addressList(i))
      End If
    Next
    If badAddressList.Count > 0 Then
      For Each entry As String In badAddressList
        addressList.Remove(entry)
      Next
      DisplayInvalidAddressMessage(invalidAddressTally)
    End If
    Return addressList
  End Function

#End Region

#Region " Runaway Email Check Class and Subclass "

  Private Class RunawayEmailItem

#Region " AttachmentItem Subclass "

    Public Class AttachmentItem
      Private ReadOnly _fileName As String
      Private ReadOnly _sequenceNumber As String

      Public ReadOnly Property FileName As String
        Get
          Return _fileName
        End Get
      End Property
      Public ReadOnly Property SequenceNumber As String
        Get
          Return _sequenceNumber
        End Get
      End Property
      Public Sub New(ByVal attachment As FileAttachment)
        _fileName = attachment.Name
        _sequenceNumber = attachment.SequenceNumber
      End Sub

    End Class

#End Region

#Region " Private Members "

    Private ReadOnly _sendDate As DateTime
    Private ReadOnly _recipients As List(Of String)
    Private _subject As String
    Private _body As String
    Private _attachmentItems As New List(Of AttachmentItem)

#End Region

#Region " Public Properties "

    Public ReadOnly Property SendDate As DateTime
      Get
        Return _sendDate
      End Get
    End Property
    Public ReadOnly Property Recipients As List(Of String)
      Get
        Return _recipients
      End Get
    End Property
    Public ReadOnly Property Subject As String
      Get
        Return _subject
      End Get
    End Property
    Public ReadOnly Property Body As String
      Get
        Return _body
      End Get
    End Property
    Public ReadOnly Property AttachmentItems As List(Of AttachmentItem)
      Get
        Return _attachmentItems
      End Get
    End Property



#End Region

#Region " Constructor "

    ''' <summary>
    ''' Snapshots every field Equals compares when the item is built, so later edits to the Email
    ''' do not change the stored item.
    ''' </summary>
    Public Sub New(ByVal incomingEmail As Email)
      _recipients = New List(Of String)
      _sendDate = cUtils.GetDateTime
      For Each itm As MailAddress In incomingEmail.To
        _recipients.Add(itm.Address)
      Next
      _subject = incomingEmail.Subject
      _body = incomingEmail.Body
      For Each itm As FileAttachment In incomingEmail.Attachments
        _attachmentItems.Add(New AttachmentItem(itm))
      Next
    End Sub

#End Region

#Region " Equals Override "

    ''' <summary>
    ''' Two items are equal only when recipients and attachments match position by position. The
    ''' same addresses in a different order count as a different email. The send date takes no
    ''' part here. In VB a Nothing string compares equal to an empty one, so an email with no
    ''' subject matches one with an empty subject.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

      ' Step 1 : Start with the primary condition, the recipient(s) ....

      Dim runawayTestItem As RunawayEmailItem = CType(obj, RunawayEmailItem)

      If _recipients.Count <> runawayTestItem.Recipients.Count Then Return False
      For i As Integer = 0 To _recipients.Count - 1
        If _recipients(i) <> runawayTestItem.Recipients(i) Then Return False
      Next

      ' Step 2 : Continue with the subject, body and attachment file specifications ....
      If Subject <> runawayTestItem.Subject Then Return False
      If Body <> runawayTestItem.Body Then Return False
      If _attachmentItems.Count <> runawayTestItem.AttachmentItems.Count Then Return False
      For i As Integer = 0 To _attachmentItems.Count - 1
        If _attachmentItems(i).FileName <> runawayTestItem.AttachmentItems(i).FileName Then Return False
        If _attachmentItems(i).SequenceNumber <> runawayTestItem.AttachmentItems(i).SequenceNumber Then Return False
      Next

      ' If it gets to this step, then all the email items are listed in the same order and are 
      ' the same as the mail item being tested.
      Return True

    End Function

#End Region

  End Class

#End Region

End Module
