' Handles connection events for the main MDI form and declares its delegates, enums and exception
' types. Tunnel errors are passed to the form's UI thread with Invoke, kept in
' mLastTunnelErrorMessage, shown in the status line and logged remotely. Tunnel state changes lock
' the MDI controls while the connection is down. They unlock the controls and fetch connection
' info again on reconnect, but only if the menu channel is also connected. If the server refuses a
' reconnect, the client either closes after a long idle or sleep, or logs the user off. The flags
' mCommunicationsStarted, mTerminatePriorSession, mTerminatingCurrentSession,
' mApplicationIsClosingDown and mUserSignedIn decide whether these logoff paths run at all.
Imports SoltaVel
Imports System.Threading.Thread
Imports TelvaRen
Imports Ams.ClientForServerProcessDefinitions
Imports DalreLix
Imports System.Drawing.Printing

Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Imports PelteRel


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Delegate routine calls asynchronously to the UI thread from the background threads"

#Region "Send to Server Delegate"
    ''' <summary>
    ''' Signature for a call carrying an error code, an error message and a menu row, each as a
    ''' string.
    ''' </summary>
    Public Delegate Sub SendToServerDelegate(errCode As String, errMsg As String, mnuRow As String)
#End Region

#Region "Notify User that the Tunnel Error Manager wrote a message to the ErrorLog"
    ''' <summary>
    ''' Invoke runs the body on the form's UI thread and blocks the calling thread until the status
    ''' update and remote log call have finished.
    ''' </summary>
    Private Sub TunnelErrorManager_ErrorLogged(ByVal pErrorMessage As String)
        'update the connection status message when a new tunnel error message arrives
        Me.Invoke(New System.Windows.Forms.MethodInvoker(
            Sub()
                mLastTunnelErrorMessage = pErrorMessage
                UpdateConnectingStatus("Tunnel Error: " & pErrorMessage)
                'send the error message to the remoteError Server
                Draderex.Utils.GarreFenDlg.LogMessage(pErrorMessage)
            End Sub)
        )
    End Sub
#End Region

#Region "Update status after getting connection info from the server for this connection thread"
    'added 2/27/2016
    Private Sub DoUpdateConnectionInfo(ByVal connectionMetric As SolvoVia.SolvoVia.TunnelManager.ConnectionMetric)
        ' Any exception raised while reading the metric or updating the property sheet is caught
        ' here and goes no further.
        Try
            ' Notifications that arrive while TunnelMgr is Nothing are ignored.
            If Not TunnelMgr Is Nothing Then
                Select Case connectionMetric.ReasonForNotification
                    Case SolvoVia.SolvoVia.TunnelManager.ConnectionMetric.ReasonsForNotification.latestConnectionMetrics
                        UpdateConnectionInfo(connectionMetric)
                    ' The counts are logged only while the tunnel is still Disconnected, but the
                    ' Disconnects property sheet item is updated with DisconnectCount in either
                    ' state.
                    Case SolvoVia.SolvoVia.TunnelManager.ConnectionMetric.ReasonsForNotification.ReconnectingAfterDisconnect
                        If TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected Then
                            Draderex.Utils.GarreFenDlg.LogMessage($"Disconnect count={connectionMetric.DisconnectCount}. Reconnect try={connectionMetric.ReconnectAttemptCount}")
                        End If
                        mConnectionInfo.SetPropertySheetItem(ConnectionInformation.PropertysheetItem.Disconnects, connectionMetric.DisconnectCount)
                    ' Other notification reasons change nothing.
                    Case Else
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "DoTunnelConnectionStateChangeUpdateConnectingStatus"
    ''' <summary>
    ''' Every state change is shown in the status line and logged remotely before the state-specific
    ''' handling below.
    ''' </summary>
    Private Sub DoTunnelConnectionStateChange(ByVal connectionState As SolvoVia.SolvoVia.TunnelManager.ConnectionState)
        Me.UpdateConnectingStatus("Tunnel state: " & StateName(connectionState))
        'send this message to the remoteError Server
        Draderex.Utils.GarreFenDlg.LogMessage("Tunnel connection state has changed to " & StateName(connectionState))
        ' The tunnel goes Reconnecting when it drops and Connected (Reconnected) when it is back;
        ' when the server refuses to continue the session it stays Disconnected with
        ' SessionRequestError set.
        Select Case connectionState
            Case SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected
                ' Only a reconnect the server refused gets here. The flags skip
                ' the case before communications have started, when a prior session is being
                ' ended, and when this session or the whole client is already shutting down.
                If TunnelMgr IsNot Nothing AndAlso TunnelMgr.SessionRequestError AndAlso mCommunicationsStarted = True AndAlso mTerminatePriorSession = "N" AndAlso mTerminatingCurrentSession = False AndAlso mApplicationIsClosingDown = False Then
                    ' Stays empty unless one of the long-idle conditions holds, and its length
                    ' later chooses between closing the client and logging the user off.
                    Dim SessionTerminated As String = ""
                    ' DateDiff with a Minute interval counts minute boundaries between the last
                    ' user activity and now, so ten idle hours gives 600 and meets the threshold.
                    Dim MinutesWithoutUserActivity As Integer = DateDiff(DateInterval.Minute, Draderex.Utils.cUtils.LastUserActivity, Draderex.Utils.cUtils.GetDateTime)
                    If MinutesWithoutUserActivity >= 600 Then
                        SessionTerminated = "Closing the client because the user was inactive for " & MinutesWithoutUserActivity & " minutes."
                    ElseIf mDateTimeComputerWokeFromSleep.Year <> 1 Then
                        Dim SecondsElapsedSinceTheMostRecentSleep As TimeSpan = Draderex.Utils.cUtils.GetDateTime.Subtract(mDateTimeComputerWokeFromSleep)
                        ' Counts as a sleep-caused rejection only when the wake was under 30
                        ' seconds ago and the sleep lasted 600 minutes or more. For example,
                        ' waking 12 seconds ago after a 700-minute sleep closes the client, while
                        ' waking 45 seconds ago leads to the logoff dialog.
                        If SecondsElapsedSinceTheMostRecentSleep.TotalSeconds < 30 AndAlso mDurrationOfLastSleepInMinutes >= 600 Then
                            SessionTerminated = "Closing the client because the computer was sleeping for " & mDurrationOfLastSleepInMinutes & " minutes."
                        End If
                    End If
                    ' Logged in both cases, and the appended reason is empty when the user is
                    ' logged off instead.
                    Draderex.Utils.GarreFenDlg.LogMessage("After being disconnected, the server rejected our session reconnect request. " & SessionTerminated)
                    If SessionTerminated.Length > 0 Then
                        'prevent our reconnect from bringing the session back up
                        FinalAppExit()
                    Else
                        ' Brings the window back from minimized before the modal message box,
                        ' restoring its last non-minimized state.
                        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = Me.mPriorNonMinimizedWindowState
                        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The interrupted connection to your AMS server was restored, however the server refused to continue your session." & vbCrLf & "Perhaps the server was rebooted, or it discontinued your session because of inactivity." & vbCrLf & "You are logged off now but can attempt to log in again.", "Session terminated by server", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Controls locked when the tunnel went down are re-enabled before the
                        ' session is ended.
                        ReEnableMdiControlsLockedWhenTunnelWentDown()
                        KillSession()
                    End If
                Else
                    ' Covers every other Disconnected case, including those the flags above
                    ' exclude, and locks the controls as for a dropped connection.
                    DisableMdiControlsbecauseConnectionIsDown()
                End If
            ' A requested disconnect leaves the controls as they are.
            Case SolvoVia.SolvoVia.TunnelManager.ConnectionState.DisconnectRequested
            Case SolvoVia.SolvoVia.TunnelManager.ConnectionState.Reconnecting
                ' Controls stay locked from here until a Reconnected state arrives with a
                ' connected menu channel.
                DisableMdiControlsbecauseConnectionIsDown()
            Case SolvoVia.SolvoVia.TunnelManager.ConnectionState.Reconnected
                ' If the menu channel is not Connected, the controls stay locked even though the
                ' tunnel is back.
                If Not MenuChannel Is Nothing AndAlso MenuChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connected Then
                    ReEnableMdiControlsLockedWhenTunnelWentDown()
                    Me.GetConnectionInfoForThisConnection()
                End If
        End Select
    End Sub
#End Region

#Region "DoMenuChannelConnectionStateChange"
    ''' <summary>
    ''' Only logs; the menu channel's state is read directly when the tunnel reconnects.
    ''' </summary>
    Private Sub DoMenuChannelConnectionStateChange(ByVal channelConnectionState As SolvoVia.SolvoVia.ClientChannelManager.ConnectionState)
        'send this message to the remoteError Server
        Draderex.Utils.GarreFenDlg.LogMessage("Menu channel connection state has changed to " & StateName(channelConnectionState))
    End Sub
#End Region

#Region "DoDeliveryChannelConnectionStateChange"
    Private Sub DoDeliveryChannelReceiverStateChange(ByVal channelConnectionState As SolvoVia.SolvoVia.ClientChannelManager.ConnectionState)
        'send this message to the remoteError Server
        Draderex.Utils.GarreFenDlg.LogMessage("Delivery channel connection state has changed to " & StateName(channelConnectionState))
        'Extra code for if the channel is to be used for more than long running server processes sending RDC data. It handles exceptions like channel failure and reconnect.
        Select Case channelConnectionState
            ' Other delivery channel states are only logged.
            Case SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Disconnected 'Delivery channel status only changes in the Tunnel disconnected state. 
                'When the above collection receiver process terminated abnormally in the Ams Client 
                'it has just been restarted successfully by the Ams Server. Log off the user because the prior delivery session is lost.
                If mUserSignedIn = True AndAlso mTerminatingCurrentSession = False Then
                    ' Both fields are set before KillSession runs, so they already hold this
                    ' failure when the session is torn down.
                    mDeliverFailureShownToUser = True
                    Dim Message As String = "The server program that delivers documents to your workstation terminated unexpectedly. You have been logged off. You may attempt to logon again."
                    mSessionEndedMessage = Message
                    'send this message to the remoteError Server
                    Draderex.Utils.GarreFenDlg.ErrorToServerOnly(Message)
                    KillSession()
                End If
            Case Else
        End Select
    End Sub
#End Region

#Region "Update UI after email send thread is done"
    ''' <summary>
    ''' Forwards the finished email straight to SendMailComplete.
    ''' </summary>
    Private Sub SendMailCompleteCallback(MailInfo As FenvoZa.Messaging.Email)
        Me.SendMailComplete(MailInfo)
    End Sub
#End Region

#End Region

#Region "Navigate Add Out Hx Page DELEGATE"
    ''' <summary>
    ''' Signature for a call that receives a page name.
    ''' </summary>
    Public Delegate Sub AddOutPageDelegate(pageName As String)
#End Region

#Region "ClientForServerProcessFinishedLoading  DELEGATE"
    ''' <summary>
    ''' Signature for a call that receives the ClientForServerProcess that finished loading.
    ''' </summary>
    Public Delegate Sub ClientForServerProcessFinishedLoading(ClientForServerProcess As DalraNex.ClientForServerProcess)
#End Region

#Region "ReadDeliveryCommBytes Delegate"
    ''' <summary>
    ''' Signature for a call with no arguments.
    ''' </summary>
    Public Delegate Sub ReadDeliveryCommBytesDelegate()
#End Region

#Region "File filter and history definitions"
    ''' <summary>
    ''' Values start at 1, the base that FileDialog.FilterIndex uses.
    ''' </summary>
    Friend Enum FileFilterIndex
        FFI_REPORTVIEWER = 1
        FFI_CUBE = 2
        FFI_IMAGE = 3
        FFI_TEXT = 4
        FFI_ALL_FILES = 5
    End Enum

    ''' <summary>
    ''' Besides the single field T, every member is a string constant shared through the type, not
    ''' stored per instance.
    ''' </summary>
    Public Structure HISTORY
        Public T As String
        Public Const Delivery As String = "DELIVERY"
        Public Const OpenFile As String = "OPEN_FILE"
        Public Const RunFile As String = "RUN_FILE"
        Public Const View As String = "VIEW"
        Public Const DefaultPrinter As String = "DEFAULT_PRINTER"
    End Structure
#End Region

#Region "Determine if the Grid has Been Filled with Messages not processed on the Server"

    ''' <summary>
    ''' Values are fixed explicitly, so their integer forms stay stable.
    ''' </summary>
    Private Enum ServerSendType
        Mail = 0
        Fax = 1
    End Enum

    ''' <summary>
    ''' None is zero, so a MailType left at its default value reads as None.
    ''' </summary>
    Private Enum MailType
        None = 0
        Server = 1
        User = 2
    End Enum

#End Region

#Region "Session Lock variables"
    ''' <summary>
    ''' The countdown appears both with and without the lock, as LockedAndCountingDownToLogoff and
    ''' CountingDownToLogoff, so a countdown can run either way.
    ''' </summary>
    Private Enum SessionLockStates
        NotLocked = 0
        Locked = 1
        LockedAndCountingDownToLogoff = 2
        LoggingOff = 3
        CountingDownToLogoff = 4
    End Enum
#End Region

#Region "Declare screen modes enum"
    ''' <summary>
    ''' Normal is the first member and so the default value.
    ''' </summary>
    Public Enum amsScreenMode
        Normal
        FullScreen
    End Enum
#End Region

#Region "Manual Processing Screen"
    Partial Private Class amsDocInfo
        ''' <summary>
        ''' Holds a group index and a sequence number for one document.
        ''' </summary>
        Property GroupIndex As Integer
        Property SeqNum As Integer
    End Class
#End Region

End Class

#Region "Define Exceptions"
''' <summary>
''' The first three nested exceptions return fixed text from Message. The delivery-grid and
''' delivery-table exceptions build their text from stored file details.
''' </summary>
Public Class mdiMainExceptions
    Public Class EnvironmentNotSet : Inherits ApplicationException
        Public Overrides ReadOnly Property Message As String
            Get
                Return "The Environment is not set!"
            End Get
        End Property
    End Class
    Public Class ClientForServerProcessNotSet : Inherits ApplicationException
        Public Overrides ReadOnly Property Message As String
            Get
                Return "ClientForServerProcess is not set!"
            End Get
        End Property
    End Class
    Public Class ScreenHandlerNotSet : Inherits ApplicationException
        Public Overrides ReadOnly Property Message As String
            Get
                Return "ScreenHandler is not set!"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The parameterless constructor leaves mFileName as Nothing, which selects the generic
    ''' message.
    ''' </summary>
    Public Class FileNotFoundInDeliveryGrids : Inherits ApplicationException
#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal FileName As String, ByVal SequenceNo As String)
            MyBase.New()
            mFileName = FileName
            mSequenceNo = SequenceNo
        End Sub
#End Region

#Region "Fields to identify the File Name that could not be located and closed"
        Dim mFileName As String
        Dim mSequenceNo As String
#End Region

#Region "Create Error Message Overriden Message Property"
        Public Overrides ReadOnly Property Message As String
            Get
                ' Only mFileName is tested. If a file name is set but mSequenceNo is Nothing, the
                ' detailed form is still used, because concatenating Nothing gives an empty
                ' string.
                If mFileName Is Nothing = False Then
                    Return "The file '" & mFileName & " - " & mSequenceNo & "' being closed could not be located in the Delivery Grids."
                Else
                    Return "The file being closed could not be located in the Delivery Grids."
                End If
            End Get
        End Property
#End Region
    End Class
    ''' <summary>
    ''' Follows the same pattern as FileNotFoundInDeliveryGrids: a missing file name gives the
    ''' generic text.
    ''' </summary>
    Public Class RowNotFoundInDeliveryTables : Inherits ApplicationException
#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal FileName As String, ByVal SequenceNo As String)
            MyBase.New()
            mFileName = FileName
            mSequenceNo = SequenceNo
        End Sub
#End Region

#Region "Fields to identify the File Name that could not be located and closed"
        Dim mFileName As String
        Dim mSequenceNo As String
#End Region

#Region "Create Error Message Overriden Message Property"
        Public Overrides ReadOnly Property Message As String
            Get
                ' As in the grid exception, only the file name decides which message is returned.
                If mFileName Is Nothing = False Then
                    Return "The Row containing '" & mFileName & " - " & mSequenceNo & "' could not be found in the Delivery Tables and therefore will not be added to the Delivery Grid."
                Else
                    Return "The Row could not be found in the Delivery Tables and therefore will not be added to the Delivery Grid."
                End If
            End Get
        End Property
#End Region
    End Class
End Class
#End Region
