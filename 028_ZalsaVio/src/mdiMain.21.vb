' Handles error commands that the server's menu processor sends to the main form, and commands
' that arrive from the server's delivery process. ProcessServersErrorCommand expects the error
' code at index 1 and the message at index 2 of the parameter array. The message may carry a menu
' row, which is used to find the pending menu request in mRequestedAndRunningMenuOpts and the
' matching client process in mcolClientForServerProcesss before the code picks its action.
' ReadDeliveryBytes drains the delivery channel's queue into oDeliveryByteConv. Replies are built
' with ByteConvOut and sent through SendBytesToServer.
#Region "Imports"

Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.XtraMessageBox


Imports Draderex.Utils
Imports DalraNex
Imports ManagedWifi

Imports Pervasive.Data.SqlClient

Imports ZalsaVio.FenvoZaClient
Imports ZalsaVio.FenvoZaProcessor

#End Region


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix



#Region "Process errors"

    ''' <summary>
    ''' Order of work: parse the parameters, find the menu request and client process, build the
    ''' error text, hide the progress bar, then act on the upper-cased code. Worked example:
    ''' parameter 2 is "PAYROLL", FIELD_SEP, "12", FIELD_SEP, "5001". Field 1 is numeric, so the
    ''' request is looked up by menu option and token 12. If field 1 were empty, it would be looked
    ''' up by port 5001 and menu option instead, with token -1. Many cases exit quietly when no menu
    ''' request could be resolved.
    ''' </summary>
    Public Sub ProcessServersErrorCommand(ByVal pCommandParams() As String)

        Dim lArr() As String
        Dim lErrCode As String = ""
        Dim lErrMessage As String = ""
        Dim lExtendedErrorMessage As String = ""
        Dim lErrCodeFromServer As String = ""
        ' Stays Nothing when no menu row was found. The MENUOPTABORT and ERROR cases check for
        ' that before using it.
        Dim lClientForServerProcess As ClientForServerProcess
        ' Either taken from mRequestedAndRunningMenuOpts or built fresh from the menu row. It
        ' stays Nothing when the row has fewer than three fields or neither field 1 nor field 2 is
        ' numeric.
        Dim lReqAndRunMenuOpts As RequestedAndRunningMenuOptsInfo


        Try
            GarreFenDlg.LogMessage("In mdiMain:ProcessServersErrorCommand")
            ' Runs before the shutdown check, so type-ahead is reset even when the error itself is
            ' ignored.
            ResetTypeAhead()
            ' While the session is being terminated or the application is closing, incoming errors
            ' are dropped without any message.
            If Not mTerminatingCurrentSession AndAlso Not mApplicationIsClosingDown Then
                lReqAndRunMenuOpts = Nothing
                ' At least three entries are required, because index 1 (code) and index 2
                ' (message) are both read. Index 0 is never used here.
                If pCommandParams.Length < 3 Then
                    XtraMessageBox.Show(Me, "There were missing arguments for the error handler. Error cannot be displayed." + vbCrLf + _
                    "Contact AMS Tech Support.", "Error Handler", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                lErrCode = pCommandParams(1)
                ' The message may carry a menu row joined by FIELD_SEP. When it has three or more
                ' fields, they are menu option, token and port number in that order.
                lArr = pCommandParams(2).Split(FIELD_SEP)
                If lArr.Length >= 3 Then
                    ' A non-empty numeric token in field 1 takes priority over the port in field 2
                    ' when choosing the lookup key.
                    If lArr(1).Length > 0 AndAlso IsNumeric(lArr(1)) Then
                        lReqAndRunMenuOpts = mRequestedAndRunningMenuOpts.Item(lArr(0), Convert.ToInt32(lArr(1)))
                        If IsNothing(lReqAndRunMenuOpts) Then
                            ' When the request is not already tracked, a new object is filled from
                            ' the row, so the later code still has a menu option, token and port
                            ' to work with.
                            lReqAndRunMenuOpts = New RequestedAndRunningMenuOptsInfo()
                        End If
                        With lReqAndRunMenuOpts
                            .MenuOption = lArr(0)
                            .Token = Convert.ToInt32(lArr(1))
                            .PortNumber = lArr(2)
                        End With
                    ElseIf IsNumeric(lArr(2)) Then
                        lReqAndRunMenuOpts = mRequestedAndRunningMenuOpts.Item(Convert.ToInt32(lArr(2)), lArr(0))
                        If IsNothing(lReqAndRunMenuOpts) Then
                            lReqAndRunMenuOpts = New RequestedAndRunningMenuOptsInfo()
                        End If
                        With lReqAndRunMenuOpts
                            .MenuOption = lArr(0)
                            ' A token of -1 means there is no token. This makes the
                            ' duplicate-token check below skip this request.
                            .Token = -1
                            .PortNumber = lArr(2)
                        End With
                    End If
                End If
                If Not lReqAndRunMenuOpts Is Nothing Then
                    ' An error whose token equals mLastClientForServerProcessErrorToken has
                    ' already been handled, so it is dropped. Requests with token -1 are never
                    ' dropped here.
                    If lReqAndRunMenuOpts.Token <> -1 AndAlso lReqAndRunMenuOpts.Token = mLastClientForServerProcessErrorToken Then
                        Exit Sub
                    End If
                End If
                If Not lReqAndRunMenuOpts Is Nothing Then
                    ' A non-empty port finds the client process by port number. Otherwise the
                    ' process is found by menu option and token.
                    If Not (lReqAndRunMenuOpts.PortNumber Is Nothing OrElse lReqAndRunMenuOpts.PortNumber.Length <= 0) Then
                        lClientForServerProcess = mcolClientForServerProcesss.Item(Convert.ToInt32(lReqAndRunMenuOpts.PortNumber))
                    Else
                        lClientForServerProcess = mcolClientForServerProcesss.Item(lReqAndRunMenuOpts.MenuOption, lReqAndRunMenuOpts.Token)
                    End If
                End If
                ' The full field is kept, including any FIELD_SEP menu row fields.
                lErrMessage = pCommandParams(2)
                ' Example: message "Disk full" and code "ERROR" give "Disk full", a line break,
                ' then "(ERROR)". This is the text the ERROR case shows.
                lExtendedErrorMessage = lErrMessage + vbCrLf + "(" + lErrCode + ")"
                If pCommandParams.Length > 3 AndAlso pCommandParams(3).Length > 0 Then
                    lErrCodeFromServer = pCommandParams(3)
                    ' The server's own error code is appended after a null character, kept apart
                    ' from the readable text.
                    lExtendedErrorMessage += Chr(&H0) + lErrCodeFromServer
                End If
                If pCommandParams.Length > 5 AndAlso pCommandParams(5).Length > 0 Then
                    lExtendedErrorMessage += Chr(&H0) + "Error Code: " + pCommandParams(5)
                End If
                ' Called before the dispatch, so every case below runs with the progress bar
                ' already updated. Some cases call it again after removing their request.
                HideProgressBarClientForServerProcessIfNotNeeded()
                GarreFenDlg.LogMessage("Server's menu processor sent an error. Error Code: " & lErrCode & ", Message: " & lErrMessage)
                ' Codes are compared in upper case, so the server's casing of the code does not
                ' matter.
                Select Case lErrCode.ToUpper
                    Case "SYYSIGN" '"Sign-on problem. (SyySign)
                        ' The SQL database, the delivery and menu channels and the tunnel are all
                        ' shut down before the stored credentials are changed.
                        CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                        If oConn IsNot Nothing AndAlso Not oConn.PasswordExpired Then
                            'Sign-on problem 
                            If lErrMessage = "New password cannot be the same as prior password." Then
                                oConn.PasswordExpired = True
                            Else
                                oConn.Password = ""
                            End If
                        End If
                        SetConnectedState(UserSignedIn)

                        ' The flag lets the sign-in message appear only once. Later failures skip
                        ' it until something else resets the flag.
                        If Connection.ConnectionFailedErrorShown = False Then
                            Connection.ConnectionFailedErrorShown = True

                            ShowDraderexMessageBox("Sign In", lErrMessage, "&Continue")
                        End If
                        ' BeginInvoke queues RetrySignOn on the form's thread, so it runs after
                        ' this handler has returned.
                        Me.BeginInvoke(New Action(AddressOf RetrySignOn))

                    Case "SYABORT" 'Authentication failed. 
                        ' The readable message and the server's error code are passed joined by a
                        ' null character, matching the layout of the extended message.
                        SyAbort(lErrMessage + Chr(0) + lErrCodeFromServer)
                    Case "MENUOPTSYSSTOP" 'App failure.
                        MenuOptionSysStop(pCommandParams)

                    Case "MENUOPTABORT" 'App Failure, Show invalid menu option when New(R) Folder is clicked.
                        ' Without a resolved menu request there is nothing to abort, so the error
                        ' is ignored.
                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()
                        ' A process the user has already cancelled is found in mCancelledProcs by
                        ' menu option and port. Its entry is removed and no error is shown.
                        If Not mCancelledProcs.Item(lReqAndRunMenuOpts.MenuOption, Convert.ToInt32(lReqAndRunMenuOpts.PortNumber)) Is Nothing Then
                            mCancelledProcs.Remove(lReqAndRunMenuOpts.MenuOption, Convert.ToInt32(lReqAndRunMenuOpts.PortNumber))
                            Exit Sub
                        End If
                        Select Case lReqAndRunMenuOpts.MenuOption.Trim().ToUpper()
                            Case "DELIVERY"
                                ' For the delivery option, the failure may already have been
                                ' reported. In that case this path stops without repeating the
                                ' message.
                                If mDeliverFailureShownToUser Then
                                    Exit Sub ' Already taken care of. See call to ReadDeliveryBytes in ProcessCommandFromDeliveryProcess.
                                End If
                        End Select
                        If Not lClientForServerProcess Is Nothing Then
                            ' The process is flagged as aborted and, if it was still loading,
                            ' pushed through MenuOptionFinishedLoading so loading state does not
                            ' stay open.
                            lClientForServerProcess.AbortedByServerProc = True
                            If Not lClientForServerProcess.FinishedLoading Then
                                MenuOptionFinishedLoading(lClientForServerProcess)
                            End If
                            ' The first fatal error for a process shows the message and shuts the
                            ' module down. Later errors for the same process only show the message
                            ' again.
                            If Not lClientForServerProcess.FatalErrorShown Then
                                lClientForServerProcess.FatalErrorShown = True
                                Select Case lReqAndRunMenuOpts.MenuOption.Trim().ToUpper()
                                    Case "DELIVERY"
                                        ShowError("The AMS Server program for delivery of reports to your Inbox has terminated because of a program error. " + _
                                                                       "Reports will not be delivered to you until the problem is resolved. Any reports that cannot be delivered " + _
                                                                       "at this time will be saved for you until the next time you sign on the system." + vbCrLf + _
                                                                       "You can try restarting the program by closing and then restarting the AMS Client." + vbCrLf + _
                                                                       "This error will be reported to AMS. Please click the Close-And-Send button.", Nothing)
                                    Case Else
                                        ShowError("The AMS Server reported an error while processing your selection " & _
                                                  lReqAndRunMenuOpts.MenuOption & "." + vbCrLf + "This error will be reported to AMS. Please click the Close-And-Send button.", Nothing)
                                End Select
                                ShutDownModule(lClientForServerProcess.MenuOption, True, lClientForServerProcess.PortNumber)
                            Else
                                Select Case lReqAndRunMenuOpts.MenuOption.Trim().ToUpper
                                    Case "DELIVERY"
                                        ShowError("The AMS Server program for delivery of reports to your Inbox has terminated because of a program error. " + _
                                                                       "Reports will not be delivered to you until the problem is resolved. Any reports that cannot be delivered " + _
                                                                       "at this time will be saved for you until the next time you sign on the system." + vbCrLf + _
                                                                       "You can try restarting the program by closing and then restarting the AMS Client." + vbCrLf + _
                                                                       "This error will be reported to AMS. Please click the Close-And-Send button.", Nothing)
                                    Case Else
                                        ShowError("The AMS Server reported an error while processing your selection " & _
                                                  lReqAndRunMenuOpts.MenuOption & "." + vbCrLf + "This error will be reported to AMS. Please click the Close-And-Send button.", Nothing)
                                End Select
                            End If
                        Else
                            ' No client process was found, so the message invites the user to try
                            ' the menu option again.
                            Select Case lReqAndRunMenuOpts.MenuOption.Trim().ToUpper
                                Case "DELIVERY"
                                    ShowError("The AMS Server program for delivery of reports to your Inbox has terminated because of a program error. " + _
                                                                  "Reports will not be delivered to you until the problem is resolved. Any reports that cannot be delivered " + _
                                                                  "at this time will be saved for you until the next time you sign on the system." + vbCrLf + _
                                                                  "You can try restarting the program by closing and then restarting the AMS Client." + vbCrLf + _
                                                                  " This error will be reported to AMS. Please click the Close-And-Send button.", Nothing)
                                Case Else
                                    ShowError("Your AMS server reported a fatal error for menu option '" + _
                                    lReqAndRunMenuOpts.MenuOption + ". The error will be reported to AMS. You can try the menu option again." + vbCrLf + _
                                    "If you were entering data into the system you should review your work because some data may have been discarded.", Nothing)
                            End Select
                        End If

                    Case "USERTIMEOUT" 'The server has logged the user off.
                        ' The timeout flag is set before KillSession runs, so that the flag is
                        ' already set when the session is torn down.
                        mUserTimeOut = True
                        KillSession()

                    Case "MENUSYSSTOP" 'The server has been shutdown.
                        MenuSysStop(pCommandParams)

                    Case "INVALIDPROC" 'Invalid Menu Option, shown when user clicks on a treenode.
                        ' The flag is set even when no menu request can be resolved and the case
                        ' exits early.
                        mInvalidMenuOption = True

                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()
                        If mRunFromCommandLine Then
                            If lClientForServerProcess IsNot Nothing AndAlso lClientForServerProcess.FatalErrorShown = False Then
                                lClientForServerProcess.FatalErrorShown = True
                            End If
                            ShowDraderexMessageBox("Bad Menu Procedure!", "The AMS Server did not recognize '" & lReqAndRunMenuOpts.MenuOption & _
                                              "'. Please try again.", "&Continue")
                        Else
                            If lClientForServerProcess IsNot Nothing AndAlso lClientForServerProcess.FatalErrorShown = False Then
                                lClientForServerProcess.FatalErrorShown = True
                            End If
                            ShowDraderexMessageBox("Bad Menu Procedure!", "The AMS Server did not recognize '" & lReqAndRunMenuOpts.MenuOption & _
                                              "'. Please try again.", "&Continue")
                        End If

                    Case "NOTALLOWED"
                        ' Same cleanup as INVALIDPROC, but with a permission message instead.
                        mInvalidMenuOption = True

                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()
                        ShowDraderexMessageBox("Menu Option Not Allowed!", "You do not have permission to use menu option '" & _
                                          lReqAndRunMenuOpts.MenuOption & "'.  If you believe this menu option should be available to you, please contact " & _
                                          "your supervisor or have your supervisor contact the AMS help desk.", "&Continue")

                    Case "NOTINSTALLED" 'Not loaded on server

                        ' Same cleanup again; the message lists licensing or temporary
                        ' unavailability as possible reasons.
                        mInvalidMenuOption = True

                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()
                        ShowDraderexMessageBox("Menu Option Not Installed", "The menu option '" & lReqAndRunMenuOpts.MenuOption & _
                                          "' is not installed on the server.  The reason for this could be:" + vbCrLf + "    1) The menu option is not licensed for use on the server" + _
                                          vbCrLf + "    2) The menu option is temporarily unavailable" + _
                                          vbCrLf + "If you believe this menu option should be available to you, please contact " & _
                                          "your supervisor or the AMS help desk.", "&Continue")


                    Case "SYSDOWN", "SYSSTOP" 'Show Server Is Not Running
                        ' The raw error code is used as the dialog title.
                        ShowDraderexMessageBox(lErrCode, "Your AMS server indicates that it is being shutdown. " + _
                            "No additional request can be made at this time.  You should log off.", "&Continue")
                    Case "WARNSYSDOWN", "WARNSYSUP"
                        ShowDraderexMessageBox(lErrCode, lErrMessage, "&Continue")
                    Case "RUNNING" 'This status comes back from server when the server is already processing PutRows or GetRows requests.

                        'No need to throw exception; just show message box.
                        ShowDraderexMessageBox(lErrCode, lErrMessage, "&Continue")

                    Case "FILENOTFOUND" 'Show File Not Found - Contact AMS Support
                        ShowDraderexMessageBox("File Not Found!", "The file '" + lErrMessage + _
                                          "' could not be found on the server. Please contact AMS Tech Support.", "&Continue")
                    Case "ERROR" 'Show Server Error!

                        ' Unlike the menu-specific cases, ERROR still shows its message and drops
                        ' the connected state when no menu request was resolved.
                        If Not lReqAndRunMenuOpts Is Nothing Then
                            mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                            HideProgressBarClientForServerProcessIfNotNeeded()
                        End If
                        If Not lClientForServerProcess Is Nothing Then
                            ' The process is marked aborted and its fatal-error flag is set, so a
                            ' later MENUOPTABORT for it takes the branch that does not shut the
                            ' module down again.
                            lClientForServerProcess.AbortedByServerProc = True
                            If Not lClientForServerProcess.FinishedLoading Then
                                MenuOptionFinishedLoading(lClientForServerProcess)
                            End If
                            lClientForServerProcess.FatalErrorShown = True
                        End If
                        ShowDraderexMessageBox("Server Error!", lExtendedErrorMessage, "&Continue")
                        ' Every server ERROR leaves the form in the disconnected state after the
                        ' message is closed.
                        SetConnectedState(False)
                    Case "NOPASSWORD"
                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()
                        'Remove the Client to Server process from the collection
                        lClientForServerProcess = mcolClientForServerProcesss.Item(lReqAndRunMenuOpts.MenuOption, lReqAndRunMenuOpts.Token, -1)
                        If Not lClientForServerProcess Is Nothing Then
                            mcolClientForServerProcesss.Remove(lClientForServerProcess)
                        End If
                    Case "REQCANCELED" 'User has canceled this command


                        If lReqAndRunMenuOpts Is Nothing Then
                            Exit Sub
                        End If
                        ' Same removal of the request and its client process as NOPASSWORD, with
                        ' no message shown, since the user started the cancel.
                        mRequestedAndRunningMenuOpts.Remove(lReqAndRunMenuOpts)
                        HideProgressBarClientForServerProcessIfNotNeeded()

                        'Remove the Client to Server process from the collection
                        Dim lClientForServerProcessToCancel As ClientForServerProcess = _
                            mcolClientForServerProcesss.Item(lReqAndRunMenuOpts.MenuOption, lReqAndRunMenuOpts.Token, -1)
                        If Not lClientForServerProcessToCancel Is Nothing Then
                            mcolClientForServerProcesss.Remove(lClientForServerProcessToCancel)
                        End If
                    Case "ALREADY"
                        ' The sign-on wait ends and the connection is torn down before the user is
                        ' asked, so either answer starts from a closed connection.
                        mWaitingForSignOn = False
                        CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()

                        Dim lRet As String = "You are attempting to sign into company '" + oConn.Company + "' with user name '" + _
                                             oConn.UserID + "'.  The server already has a session for '" + oConn.UserID + "' in company '" + _
                                             oConn.Company + "'." + vbCrLf + _
                                             "The cause for this could be:" + vbCrLf + _
                                             "    1) Your connection with the server was lost and you are not really signed on.  Click YES to establish a" + _
                                             " new session" + _
                                             " with the server." + vbCrLf + _
                                             "    2) You or someone else (using your name) are signed on to the server, perhaps at another workstation." + vbCrLf + _
                                             "       Click YES to terminate the other session so that your current request to sign on can continue," + vbCrLf + _
                                             "       OR click NO to cancel your current request to sign on." + vbCrLf + vbCrLf + _
                                             "Click YES to continue this sign on attempt.  Click NO to abandon this sign on attempt."
                        If XtraMessageBox.Show(Me, lRet, "Already Signed In!", MessageBoxButtons.YesNo, _
                                               MessageBoxIcon.Question) = DialogResult.Yes Then
                            GarreFenDlg.LogMessage("User wants the server to kill the prior session.")
                            ' "Y" is stored before SendPriorSessionInfoToTheServer is queued, so
                            ' that call runs with the user's answer already set.
                            mTerminatePriorSession = "Y"
                            Me.BeginInvoke(New Action(AddressOf SendPriorSessionInfoToTheServer))
                        Else
                            GarreFenDlg.LogMessage("User does not want the server to kill the prior session so this logon attempt is over.")
                            mTerminatePriorSession = "N"
                            ' Declining leaves "N" stored and reopens connection management, so
                            ' the user can pick another connection.
                            mnuConnectionsManage_Click(Me, Nothing)
                        End If
                    Case "EXPIRED"
                        mWaitingForSignOn = False
                        If oConn IsNot Nothing Then
                            oConn.PasswordExpired = True
                            ' The message text holds the server's password rules. It is stored
                            ' with the expired flag, and the change-password dialog is then
                            ' queued.
                            oConn.PasswordRules = lErrMessage
                        End If
                        CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                        Me.BeginInvoke(New Action(AddressOf AskUserIForANewPassword))

                    Case "EXPIREDWARNING"
                        mWaitingForSignOn = False
                        CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
                        'Pop a dialog
                        Dim lAmsWarnMessage As AmsMessage = New AmsMessage()
                        With lAmsWarnMessage
                            .amsButtonPositionOnForm = AmsMessage.ButtonPosition.bpLower
                            ' Two buttons are shown. Only Button1 ("Now") is given the OK result,
                            ' so any other way of closing the dialog counts as Later.
                            .amsNumButtonsToShow = 2
                            .Button1.Text = "&Now"
                            .Button2.Text = "&Later"
                            .Button1.DialogResult = System.Windows.Forms.DialogResult.OK
                            .AcceptButton = .Button1
                            .CancelButton = .Button2
                            .lblMessage.Text = "Your password is expiring and should be changed." + vbCrLf + vbCrLf + _
                                "If you don't change your password now you will have to change it the next time you connect to this company." _
                                + vbCrLf + vbCrLf + _
                                "Do you want to change your password Now or Later?"
                            .StartPosition = FormStartPosition.CenterParent
                            .ShowDialog(Me)
                            .Close()
                            .Dispose()
                            ' Choosing Now marks the password expired, so the sign-on queued below
                            ' takes the EXPIRED path and asks for a new password.
                            If .DialogResult = Windows.Forms.DialogResult.OK Then
                                oConn.PasswordExpired = True
                                oConn.PasswordRules = lErrMessage
                            End If
                        End With
                        Me.Refresh()
                        'Will put a request in the que to sign on and when the open connecion message comes in
                        ' after the current mnuConnectionsLogin_Click completes, the EXPIRED condition will fire
                        ' and put up the change-password dialog.
                        Me.BeginInvoke(New Action(AddressOf RequestSignOnIfNecessary))

                    Case "ABANDON"
                        mUserAbandonedSession = True
                        ' The session is killed only if the user has not already disconnected. The
                        ' abandon flag is set either way.
                        If Not mUserDisconnected Then
                            KillSession()
                        End If

                    Case "KEEPALIVE"
                        Dim lByteConv As New ByteConvOut
                        ' The server expects a keep-alive reply right away. The command name and a
                        ' label are joined by Chr(255) and the text ends with Chr(0).
                        Dim lKeepAliveRet() As Byte = lByteConv.ProcessBytes("KEEPALIVERET" + Chr(255) + "KeepAliveRet" + Chr(0), "N")
                        SendBytesToServer(lKeepAliveRet)
                    Case "WARNING"
                        ' Warnings are only written to the log. The user sees nothing.
                        GarreFenDlg.LogMessage("Server Warning - " + lExtendedErrorMessage)
                    Case Else
                        ' Unknown codes are reported with both the code and the raw message, so
                        ' new server codes show up during testing.
                        lExtendedErrorMessage = "Unknown Error! (HandleErrors)" + vbCrLf + lErrCode + vbCrLf + lErrMessage
                        ShowError(lExtendedErrorMessage, Nothing)

                End Select

            End If

        Catch lEx As Exception
            ' The menu row fields are added to the error report only when the message split into
            ' at least three fields.
            If lArr.Length >= 3 Then
                ShowError("Client Error in mdiMain:HandleErrors" + vbCrLf + _
 "ErrCode: " + lErrCode + vbCrLf + "ErrText: " + _
 lErrMessage + vbCrLf + "ExtendedErrText: " + lErrCodeFromServer + _
 ", MenuRowTable: " + lArr(0) + ", " + lArr(1) + ", " + lArr(2), lEx)
            Else
                ShowError("Client Error in mdiMain:HandleErrors" + vbCrLf + _
 "ErrCode: " + lErrCode + vbCrLf + "ErrText: " + _
 lErrMessage + vbCrLf + "ExtendedErrText: " + lErrCodeFromServer, lEx)
            End If
        Finally
            ' The entry log line near the top is written every time, but the leave line only when
            ' tracing is on.
            If traceApp Then
                GarreFenDlg.LogMessage("Leave mdiMain:HandleErrors")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends an "ErrorRet" record to the server's menu processor. Code, message and menu row are
    ''' joined by Chr(255) and the text ends with Chr(0). A send failure is shown to the user and is
    ''' not passed on to the caller.
    ''' </summary>
    Public Sub SendErrorToMenuProcessorOnServer(ByVal errCode As String, ByVal errMessage As String, ByVal menuRow As String)
        Try
            Dim lByteConv As ByteConvOut
            Dim lByteArray() As Byte
            Try
                lByteConv = New ByteConvOut
                lByteArray = lByteConv.ProcessBytes("ErrorRet" + Chr(255) + errCode + Chr(255) + errMessage + Chr(255) + menuRow + Chr(0), "N")
                SendBytesToServer(lByteArray)
            Catch ex As Exception
                ShowError("An error occurred sending error to server", ex)
            End Try
        Finally
        End Try

    End Sub

#End Region

#Region "Process delivery commands"


    ''' <summary>
    ''' Shows the error first, then ends the session unless the user has already disconnected, so
    ''' the session is not killed twice.
    ''' </summary>
    Private Sub SyAbort(ByVal errorText As String)
        Try
            ShowError(errorText, Nothing)
            If Not mUserDisconnected Then
                KillSession()
            End If
        Catch ex As Exception
            ShowError("An error occurred during the SyAbort process.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The server-going-down flag is set before KillSession, so session teardown already sees it.
    ''' </summary>
    Private Sub MenuSysStop(ByVal pCommands() As String)
        Try
            mDraderexServerIsGoingDown = True
            KillSession()
        Catch ex As Exception
            ShowError("Client Error in mdiMain:MenuSysStop", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Takes every queued delivery message in a loop. The first two bytes of each message are
    ''' dropped. Example: a 10-byte message gives an 8-byte array holding bytes 2 to 9, which is
    ''' passed to oDeliveryByteConv with its length.
    ''' </summary>
    Private Sub ReadDeliveryBytes()
        Dim bytesMessage() As Byte
        Dim bytesMessageSuccess As Boolean
        Dim lBytes() As Byte
        Try
            If traceApp Then
                GarreFenDlg.LogMessage("In mdiMain:ReadDeliveryBytes")
            End If
            If DeliveryChannel IsNot Nothing Then
                bytesMessage = DeliveryChannel.GetMessageFromQueue()
                While bytesMessage IsNot Nothing
                    ReDim lBytes(bytesMessage.Length - 3)
                    Array.Copy(bytesMessage, 2, lBytes, 0, bytesMessage.Length - 2)
                    bytesMessageSuccess = oDeliveryByteConv.ProcessBytes(lBytes, lBytes.Length)

                    ' Processing a message can clear DeliveryChannel, so it is checked again
                    ' before the next message is read.
                    If DeliveryChannel Is Nothing Then
                        bytesMessage = Nothing
                    Else
                        bytesMessage = DeliveryChannel.GetMessageFromQueue()
                    End If
                End While
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ReadDeliveryBytes", ex)
        Finally
            If traceApp Then
                GarreFenDlg.LogMessage("Leave mdiMain:ReadDeliveryBytes")
            End If
            ' This runs even after an error. A connected channel is armed again when reading
            ' ends, so the next message from the server raises DataAvailable.
            If DeliveryChannel IsNot Nothing AndAlso DeliveryChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connected Then
                DeliveryChannel.DataavailableNotificationOption = SolvoVia.SolvoVia.ClientChannelManager.DataavailableNotificationOptions.NoNotification
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Sends each delivery-process command to its handler by name. Names beginning with "Agent" go
    ''' to ProcessAgentCommands. This check is case-sensitive, unlike the upper-cased names below.
    ''' </summary>
    Private Sub ProcessCommandFromServersDeliveryProcess(ByVal commandParams() As String)
        Dim lOptions() As Object
        Dim lCmd As String
        Dim lJobLogMessage As String
        Dim lByteConv As ByteConvOut
        Dim lBytes() As Byte

        Try
            If traceApp Then
                GarreFenDlg.LogMessage("In mdiMain:ProcessCommandFromServersDeliveryProcess")
            End If

            ' The length test keeps Substring(0, 5) from throwing on command names shorter than
            ' five characters.
            If commandParams(0).Length > 4 AndAlso commandParams(0).Substring(0, 5) = "Agent" Then
                ProcessAgentCommands(commandParams)
                Exit Sub
            End If
            ReDim lOptions(0)
            lOptions(0) = commandParams
            lCmd = commandParams(0).ToUpper
            Select Case lCmd

                Case "LOADMENU"
                    ProcessServersLoadMenuCommand(commandParams)
                Case "PROGRESS"
                    ProgressBar(commandParams)
                Case "PUTROWS"
                    ' While the delivery grid is locked, PUTROWS commands are stored in
                    ' mDeliveryQue instead of being applied, and each enqueue is logged.
                    If mLockDeliveryGrid Then
                        mDeliveryQue.Enqueue(commandParams)
                        ErrorLogger("mDeliveryQue.Enqueue")
                    Else
                        ProcessServersDeliveryPutRowsCommand(commandParams)
                    End If
                Case "ERROR"
                    ' Parameter 1 is taken to be the document name that the server could not
                    ' deliver.
                    lJobLogMessage = "The server's document delivery system was unable to deliver the requested document named " & commandParams(1) & _
                        ". This implies a problem on the server: Database and file system do not agree on the document's existence. Contact AMS."
                    GarreFenDlg.LogMessage(lJobLogMessage)
                    XtraMessageBox.Show(Me, lJobLogMessage, "Document delivery server error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case "EXIT"
                    ' EXIT does nothing beyond leaving, but the trace line in Finally still runs.
                    Exit Sub
                Case Else
                    lJobLogMessage = "An unknown command " & commandParams(0) + " was found in mdiMain:ProcessCommandFromServersDeliveryProcess."
                    GarreFenDlg.LogMessage(lJobLogMessage)
                    lByteConv = New ByteConvOut
                    ' An unknown command is reported as a JobLog record and sent both to the
                    ' server and to the delivery connection.
                    lBytes = lByteConv.ProcessBytes("JobLog" & Chr(0) & lJobLogMessage, "N")
                    SendBytesToServer(lBytes)
                    SendBytesToDeliveryComm(lBytes)
            End Select

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ProcessCommandFromServersDeliveryProcess", ex)
        Finally
            If traceApp Then
                GarreFenDlg.LogMessage("Leave mdiMain:ProcessCommandFromServersDeliveryProcess")
            End If
        End Try

    End Sub
#End Region

End Class
