''' <summary>
''' How a mail goes out: in the mail client's compose window, where the user sends it (Modal), or
''' straight out without the user (Unattended). MailSendManager.SendMail sends unattended only when
''' Unattended is asked for and the mail has recipients, a subject and a body; any other value gives
''' a modal send. The launcher reads the name MailSendManager writes into the transport file. The
''' other names are those the callers use, each equal to the send it asks for: background sends
''' (Async, Asynchronous, KeepTrying on rows this client sent before) are unattended; sends the user
''' takes part in (Synchronous, UseDesignMode, AllowDuplicate, KeepOutlookOpened, UserRetry) are modal.
''' </summary>
Public Enum MailSendType
  Modal = 0
  Unattended = 1
  ModalSend = Modal
  UnattendedSend = Unattended
  SendInModalMode = Modal
  SendUnattended = Unattended
  Async = Unattended
  Asynchronous = Unattended
  KeepTrying = Unattended
  Synchronous = Modal
  UseDesignMode = Modal
  AllowDuplicate = Modal
  KeepOutlookOpened = Modal
  UserRetry = Modal
End Enum

''' <summary>
''' The handler the launcher sends through. None (written by MailSendManager as Automatic) lets the
''' launcher choose from the system's mail set-up.
''' </summary>
Public Enum MailHandlerType
  None = 0
  OutlookHandler = 1
  HybridRedemptionHandler = 2
  SimpleMAPIHandler = 3
  Automatic = None
End Enum

''' <summary>
''' The outcome the launcher writes as STATUS: into its log and MailSendManager puts on the Email.
''' NotSet until a send reports; InProgress while a handler works (a log that still holds it comes
''' from a handler that stopped part way); Succeeded when every stage finished; Fail when the launcher
''' gave up. The other names are those the handlers and callers use for the same outcomes.
''' </summary>
Public Enum EmailSendStatus
  NotSet = 0
  InProgress = 1
  Succeeded = 2
  Fail = 3
  NotInitialized = NotSet
  Pending = InProgress
  SendingMailInProgress = InProgress
  SendComplete = Succeeded
  SendMailSuccess = Succeeded
  SendSuccessful = Succeeded
  Failure = Fail
  Failed = Fail
  esSend = Fail
End Enum

''' <summary>
''' The stage a send had reached, written as STAGE: into the launcher's log: setting up the handler
''' (InitSetup; the launcher's OperationCancelled, its stage when it fails before or around the
''' handler), before the logon (Prelogin), logon (Login), sending (Send), logoff and closing the mail
''' client (Logout), done (Completed), or an exit with exception information (ExceptionExit).
''' MailSendManager words its warning by it and callers choose their retry prompt by it. The other
''' names are the handlers' and callers' names for the same stages.
''' </summary>
Public Enum EmailSendStage
  InitSetup = 0
  Prelogin = 1
  Login = 2
  Send = 3
  Logout = 4
  Completed = 5
  ExceptionExit = 6
  OperationCancelled = InitSetup
  EmailMessageLoaded = Prelogin
  Logon = Login
  LogonInProgress = Login
  StartOutlook = Login
  MailSend = Send
  SendEmail = Send
  SendingMailInProgress = Send
  Logoff = Logout
  LogoffInProgress = Logout
  EndOutlook = Logout
  MailClientClosed = Logout
  SendSuccessful = Logout
  Complete = Completed
End Enum

''' <summary>
''' Whether the mail client is a 32-bit or a 64-bit program; the launcher that sends through it must
''' match (MailSendManager starts FenvoZaLauncher32.exe for Bit32).
''' </summary>
Public Enum Bitness
  Bit32 = 32
  Bit64 = 64
End Enum
