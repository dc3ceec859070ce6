' Handles the client side of the server conversation for the screens: it detaches control event
' handlers from a form, acts on function keys and field clearing, enables or disables the open
' forms, and moves bytes to and from the channel. Outgoing commands are turned into bytes by a
' ByteConvOut. They are either sent at once through SendBytesToChannel or gathered in mByteBuffer,
' whose fill level is mByteBufferPointer, and the gathered bytes reach the server only when
' FlushBufferToChannel runs. Incoming data and channel state changes arrive on another thread and
' are posted through WinFormSyncContext, so ReadCommBytes and ProcessChannelState run on the UI
' thread. A failure while sending stops oByteConv, disconnects the channel and terminates this
' process; a drop of a connected channel during an open session ends it the same way.
Option Explicit On
Imports SoltaVel
Imports MileVan.MileVan
Imports IMainInterface
Imports TelvaRen
Imports Draderex.Utils.Enums
Imports Draderex.Utils
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System.Threading
Imports DalraNex.Forms

Partial Public NotInheritable Class ClientForServerProcess

    '==================================================================================================================================
    ' This class contains the code to process the screens/menus on the client machine. It does not have all the dependencies that the
    ' original Amscomm ScreenProc has. It is dependent on the calling GUI that calls this class to pass events, klicks, user inputs etc
    ' to it. Than the calling GUI is reponsible to call a method in this class in response to events it gets.
    ' This class can be called by a winforms GUI Form or an Android GUI or even a browser page.
    '=================================================================================================================================

    '2165


    Private Sub RemoveFormControlEventHandlers(ByVal amsForm As draderexFormBase)
        '=============================================================================================
        'Remove the control handlers for the screen at the top of the stack so we don't get events when things change.
        '==============================================================================================
        Try
            If amsForm IsNot Nothing Then
                ' The cast throws when the form is not an TelvaRenMDIChildForm, and the Catch
                ' reports it. Only the direct children of PanelCtl are visited, not nested
                ' controls.
                If CType(amsForm, TelvaRen.TelvaRenMDIChildForm).PanelCtl IsNot Nothing Then
                    ' Each visited control can carry handlers from two groups: the type-specific
                    ' ones removed in the Select Case, and the ProcessControl handlers removed
                    ' after it for any control that implements iDraderexBufferControl.
                    For Each AmsCtl As Control In CType(CType(amsForm, TelvaRen.TelvaRenMDIChildForm).PanelCtl, Control).Controls
                        ' Select Case True runs only the first Case whose TypeOf test is true, so
                        ' the order of the Cases decides which set of handlers a control loses.
                        Select Case True
                            Case TypeOf AmsCtl Is SoltaVel.draderexTextBox
                                With CType(AmsCtl, SoltaVel.draderexTextBox)
                                    ' RemoveHandler matches on both the method and its target,
                                    ' which is Me here, so only the handlers this instance
                                    ' attached are detached from the control.
                                    RemoveHandler .KeyPress, AddressOf AMSFieldKeyPress
                                    RemoveHandler .Enter, AddressOf AMSFieldEnter
                                    RemoveHandler .Leave, AddressOf AmsFieldLeave
                                    RemoveHandler .KeyDown, AddressOf AMSFieldKeyDown
                                    RemoveHandler .KeyUp, AddressOf AmsFieldKeyUp
                                    RemoveHandler .MouseUp, AddressOf AmsFieldMouseUp
                                    RemoveHandler .MouseMove, AddressOf amsFieldMouseMove
                                    RemoveHandler .Click, AddressOf amsFieldClick
                                    ' AutoEnter, AutoTab and ClearFieldsFromThisField are events
                                    ' of draderexTextBox itself, detached together with the
                                    ' standard keyboard, focus and mouse events.
                                    RemoveHandler .AutoEnter, AddressOf AmsFieldAutoEnter
                                    RemoveHandler .AutoTab, AddressOf AmsFieldAutoTab
                                    RemoveHandler .ClearFieldsFromThisField, AddressOf ClearAllFieldsFromCurrent
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.draderexGrid
                                With CType(AmsCtl, SoltaVel.draderexGrid)
                                    RemoveHandler .BeforeSort, AddressOf draderexGridBeforeSort
                                    ' With GetRows detached, the grid no longer reaches
                                    ' RequestGridRowsFromServer on this instance when it asks for
                                    ' more rows.
                                    RemoveHandler .GetRows, AddressOf RequestGridRowsFromServer
                                    RemoveHandler .Enter, AddressOf draderexGridEnter
                                    RemoveHandler .OpenTextViewer, AddressOf OpenLanviLio
                                    RemoveHandler .Click, AddressOf HideKeyboardBecauseOfClick
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.DRADEREXChoice, _
                                 TypeOf AmsCtl Is SoltaVel.amsCheckbox, _
                                 TypeOf AmsCtl Is SoltaVel.draderexDropDown, _
                                 TypeOf AmsCtl Is SoltaVel.draderexTabEx
                                ' These four control types share one set of handlers, and With
                                ' AmsCtl uses the base Control events, so no cast is needed for
                                ' them.
                                With AmsCtl
                                    RemoveHandler .KeyDown, AddressOf AmsControlKeyDown
                                    RemoveHandler .Enter, AddressOf AmsControlEnter
                                    RemoveHandler .Leave, AddressOf AmsControlLeave
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.draderexDropDown
                                With CType(AmsCtl, SoltaVel.draderexDropDown)
                                    RemoveHandler .Enter, AddressOf AMSFieldEnter
                                    RemoveHandler .Leave, AddressOf AmsFieldLeave
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.amsBox
                                With AmsCtl
                                    RemoveHandler .Click, AddressOf HideKeyboardBecauseOfClick
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.draderexLabel
                                With AmsCtl
                                    RemoveHandler .Click, AddressOf HideKeyboardBecauseOfClick
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.draderexMessageLabel
                                With CType(AmsCtl, SoltaVel.draderexMessageLabel)
                                    ' The message label raises its own events for the left end
                                    ' icon, the keyboard icon and the message area, each wired to
                                    ' a different handler.
                                    RemoveHandler .LeftEndIconClicked, AddressOf ToggleFullScreenMode
                                    RemoveHandler .KeyBordClicked, AddressOf ToggleKeyboardVisibility
                                    RemoveHandler .MessageAreaClicked, AddressOf HideKeyboardBecauseOfClick
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.AMSImage
                                With CType(AmsCtl, SoltaVel.AMSImage)
                                    RemoveHandler .Click, AddressOf amsImageClick
                                End With
                            Case TypeOf AmsCtl Is SoltaVel.draderexLabel
                                With CType(AmsCtl, SoltaVel.draderexLabel)
                                    RemoveHandler .Click, AddressOf amsLabelClick
                                End With
                        End Select
                        ' This test sits outside the Select Case, so it applies in addition to
                        ' whichever type Case ran for the same control.
                        If TypeOf AmsCtl Is SoltaVel.iDraderexBufferControl Then
                            '1962 
                            With CType(AmsCtl, SoltaVel.iDraderexBufferControl)
                                ' Both ProcessControl handlers are removed, since either one may
                                ' be the one attached to the control.
                                RemoveHandler .ProcessControl, AddressOf BecauseOfUserAction_BuildMessageAndSendToServer
                                RemoveHandler .ProcessControl, AddressOf ProcessBuffControl
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' The loop sits inside the Try, so after a failure the remaining controls keep their
            ' handlers; the error is shown, not rethrown.
            GarreFenDlg.ShowError("An error occurred in RemoveFormControlHandlers.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a function key press to the server only when the button is visible and its
    ''' draderexControlState is not N; a Nothing button, a hidden one or one in state N only beeps.
    ''' </summary>
    Public Sub CheckAndProcessFKey(ByVal fKey As draderexButton)
        Try
            If fKey IsNot Nothing Then
                If Not fKey.draderexControlState = SoltaVel.iDraderexBufferControl.buffCtlState.N And fKey.Visible Then
                    ' The button itself is passed as the control that caused the send, with
                    ' UserAction.None as the action.
                    Me.BecauseOfUserAction_BuildMessageAndSendToServer(fKey, SoltaVel.iDraderexBufferControl.UserAction.None)
                Else
                    Beep()
                End If
            Else
                Beep()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckAndProcessFKey.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the snapped-out flag first, because SetCloseButtonState, called as an event handler
    ''' with Me as sender, sets the close button from the current state.
    ''' </summary>
    Public Sub SetFloatDockState(ByVal IsSnappedOutNow As Boolean)
        Me.mSnappedOut = IsSnappedOutNow
        SetCloseButtonState(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Asks the server for a refresh by sending an ErrorRet message whose code is Refresh, then
    ''' locks the form fields.
    ''' </summary>
    Public Sub RefreshLookupTables()
        Dim b() As Byte

        Dim BytesToSend As ByteConvOut
        Try
            If Me.mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:RefreshLookupTables")
            ' Nothing is sent while the process is closing; Exit Try still runs the trace line in
            ' Finally.
            If Me.Closing Then Exit Try
            BytesToSend = New ByteConvOut
            ' Fields are separated by Chr(255) and the message ends with a null char, the same
            ' layout SendErrorToServer builds; "N" is passed as the compression flag.
            b = BytesToSend.ProcessBytes("ErrorRet" & Chr(255) & "Refresh" & Chr(255) & "A Refresh is being requested!" & vbNullChar, "N")

            ' This goes straight to the channel, not through mByteBuffer, so bytes still waiting
            ' in that buffer go out after this message when they are flushed.
            SendBytesToChannel(b)

            ' Fields are locked only after the send; this method does not unlock them.
            LockOrUnlockFormsControls(LockScreen.LockTheFields)

        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error refreshing lookup tables", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error refreshing lookup tables", ex, MenuOption)
            End If
        Finally
            If Me.mTraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:RefreshLookupTables")
        End Try

    End Sub

    ''' <summary>
    ''' Enabled = True sets Enabled to False on the main form and on every visible tracked form, and
    ''' Enabled = False sets it back to True.
    ''' </summary>
    Public Sub EnableForms( _
        ByVal Enabled As Boolean)

        Try
            If Me.TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:EnableDisableForms")

            ' A hidden main form is left in whatever enabled state it already has.
            If MainForm IsNot Nothing AndAlso DirectCast(MainForm, Control).Visible Then
                '===================================================================
                'Disable the Main Form now.
                '====================================================================
                CType(MainForm, Control).Enabled = Not Enabled
            End If

            If Me.colFormFileInfos IsNot Nothing Then
                '===========================================================================
                'Set the state of the FormsStack Controls.
                '=============================================================================
                Dim FileInfo As DictionaryEntry
                Dim FormInfo As DictionaryEntry
                Dim afi As AmsFormFileDllInfo
                Dim afp As AmsFormPropertyExtention
                ' colFormFileInfos holds DictionaryEntry items whose Value is an
                ' AmsFormFileDllInfo, and each of those holds AmsFormPropertyExtention values in
                ' AmsFormInformation; entries whose Form is Nothing or hidden are skipped.
                For Each FileInfo In colFormFileInfos
                    afi = CType(FileInfo.Value, AmsFormFileDllInfo)
                    For Each FormInfo In afi.AmsFormInformation
                        afp = CType(FormInfo.Value, AmsFormPropertyExtention)
                        If afp.Form IsNot Nothing Then
                            If CType(afp.Form, Control).Visible Then
                                CType(afp.Form, Control).Enabled = Not Enabled
                            End If
                        End If
                    Next

                Next

            End If
        Catch ex As Exception
            If Me.DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error Enabling/Disabling Forms", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error Enabling/Disabling Forms", ex)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clears the active field of the current screen form or, when that form has no active buffer
    ''' control, the active field of the main form; a read-only field is left unchanged.
    ''' </summary>
    Public Sub ClearCurrentField()
        '============================================================================
        'Set the text of the current AMS Field to "".
        '==============================================================================
        Dim UpdField As iDraderexBufferControl = Nothing

        ' The form must derive from ContainerControl for DirectCast to succeed; each part is
        ' tested with AndAlso, so a missing extension, form or active control ends the test early.
        If Me.DraderexFormPropertyExtention IsNot Nothing AndAlso Me.DraderexFormPropertyExtention.Form IsNot Nothing AndAlso DirectCast(Me.DraderexFormPropertyExtention.Form, ContainerControl).ActiveControl IsNot Nothing Then
            If TypeOf DirectCast(Me.DraderexFormPropertyExtention.Form, ContainerControl).ActiveControl Is iDraderexBufferControl Then
                '==========================================================================================
                'Get the field that is currently active in the Form
                '============================================================================================
                UpdField = CType(DirectCast(Me.DraderexFormPropertyExtention.Form, ContainerControl).ActiveControl, iDraderexBufferControl)
            End If
        End If

        If UpdField Is Nothing Then
            If Me.MainForm IsNot Nothing AndAlso CType(Me.MainForm, ContainerControl).ActiveControl IsNot Nothing Then
                If TypeOf DirectCast(Me.MainForm, ContainerControl).ActiveControl Is iDraderexBufferControl Then
                    '==========================================================================================
                    'Get the field that is currently active in the Main Menu Form
                    '=============================================================================================
                    UpdField = CType(CType(Me.MainForm, ContainerControl).ActiveControl, iDraderexBufferControl)
                End If
            End If
        End If

        If UpdField IsNot Nothing AndAlso Not ReadonlyOf(UpdField) Then
            UpdField.draderexTextBuffer = ""
            ' The changed flag is set even when the buffer was already empty.
            UpdField.draderexFieldChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Walks the current screen's FieldAndGridsByPosition in order and empties every
    ''' draderexTextBox that is in the buffer and not read-only, marking each one as changed; grids
    ''' and other controls are skipped.
    ''' </summary>
    Public Sub ClearAllFields()

        Try
            Dim updField As iDraderexBufferControl


            ' If DraderexFormPropertyExtention is Nothing this line throws and the Catch shows the
            ' error; an empty list makes the loop run zero times.
            For I As Integer = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                If TypeOf Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(I) Is draderexTextBox Then
                    updField = CType(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(I), iDraderexBufferControl)
                    If updField IsNot Nothing Then
                        ' And evaluates both sides, so ReadonlyOf is called even when
                        ' draderexInBuffer is False.
                        If updField.draderexInBuffer And Not ReadonlyOf(updField) Then
                            updField.draderexTextBuffer = ""
                            updField.draderexFieldChanged = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ClearAllFields.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Post returns at once, so the channel thread is not held while the queue is read;
    ''' ReadCommBytes then drains every queued message in one pass.
    ''' </summary>
    Private Sub Channel_OnDataAvailable(ByVal BytesAvailable As Integer) Handles Channel.OnDataAvailable
        '=========================================================================================
        ' Data is available on the port. This is an event notification from clientchannelmanager. This is fired in a seperate thread not
        ' on the main thread. To avoid complicated state behaviors an entire synchronization context object was created which marshals
        ' all call backs onto the main UI thread. This ensures that no unforseen deadlock or parallel conditions occur.
        ' This is a basic producer consumer pattern. We are sacrificing slight performance for reliability. So this becomes a 
        ' one time consumer of information allowing round robin producer-consumer-producer-consumer.
        '  Note: Thanks to http://www.codeproject.com/Articles/31971/Understanding-SynchronizationContext-Part-II for providing insight
        '      into a very thorny area.
        '==========================================================================================
        Me.WinFormSyncContext.Post(
            Sub()
                Me.ReadCommBytes()
                ' The Finally in ReadCommBytes already sets this option; this sets it again
                ' through SetControlForThreadAccess, which runs the lambda directly when no Invoke
                ' is needed.
                SetControlForThreadAccess(Function()

                                              ' The option is set only when Channel is a
                                              ' ClientChannelManager whose state is
                                              ' con_established; the lambda returns Nothing
                                              ' because only this side effect matters.
                                              If TypeOf Channel Is SolvoVia.SolvoVia.ClientChannelManager _
                                               AndAlso Channel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.con_established Then
                                                  Channel.DataavailableNotificationOption = SolvoVia.SolvoVia.ClientChannelManager.DataavailableNotificationOptions.NotifyWhenBufferIsEmpty
                                              End If
                                              Return Nothing
                                          End Function)
            End Sub, Nothing)


    End Sub

    ''' <summary>
    ''' Drains the channel's message queue on the UI thread, handing each message to oByteConv
    ''' without its first two bytes, until GetMessageFromQueue returns Nothing or Channel becomes
    ''' Nothing.
    ''' </summary>
    Private Sub ReadCommBytes()
        Dim RecBytes() As Byte = Nothing
        Dim cnt As Integer
        Dim BytesToProcess() As Byte

        If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ReadCommBytes")
        Try
            If Not Channel Is Nothing Then

                RecBytes = Channel.GetMessageFromQueue
                '============================================================================
                'Get the next bytes in the Comm Port Receive buffer
                '=============================================================================
                Do Until RecBytes Is Nothing
                    ' Example: a 10-byte message gives ReDim BytesToProcess(7), which is 8
                    ' elements, and the copy takes bytes 2 through 9, so the two leading bytes of
                    ' each message are dropped.
                    ReDim BytesToProcess(RecBytes.Length - 3)

                    Array.Copy(RecBytes, 2, BytesToProcess, 0, RecBytes.Length - 2)
                    ' When oByteConv is Nothing, the message is still taken from the queue but is
                    ' not processed.
                    If oByteConv IsNot Nothing Then cnt = CInt(oByteConv.ProcessBytes(BytesToProcess, BytesToProcess.Length))

                    ' Channel is read again on each pass, so if it has become Nothing during
                    ' processing the loop stops instead of calling GetMessageFromQueue on Nothing.
                    If Channel Is Nothing Then
                        RecBytes = Nothing
                    Else
                        RecBytes = Channel.GetMessageFromQueue
                    End If
                Loop
            End If

        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred when reading comm bytes", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred when reading comm bytes", ex, MenuOption)
            End If
        Finally
            ' Because this is in Finally, the notification option is set again after every read,
            ' whether the loop ended normally or threw.
            If Channel IsNot Nothing AndAlso Channel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.con_established Then
                Channel.DataavailableNotificationOption = SolvoVia.SolvoVia.ClientChannelManager.DataavailableNotificationOptions.NotifyWhenBufferIsEmpty
            End If
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:ReadCommBytes")
        End Try
    End Sub

    ''' <summary>
    ''' Resetting the pointer is enough to empty the buffer: the array keeps its size, and the next
    ''' accumulate call overwrites the old bytes from position 0.
    ''' </summary>
    Private Sub ClearByteBuffer()
        '=======================================================================
        'Reset the byte buffer.
        '=======================================================================
        mByteBufferPointer = 0
    End Sub

    ''' <summary>
    ''' Converts a command string with mByteConvOut and appends the bytes to mByteBuffer at
    ''' mByteBufferPointer, flushing first when they would not fit; nothing is sent until
    ''' FlushBufferToChannel runs.
    ''' </summary>
    Private Sub ConvertCmdStringToBytesThenAccumulateBytesToSendLater( _
        ByVal pCommands As String, ByVal compressionFlag As String)

        Try
            '=================================================================================================================================
            'This stores the bytes in the send buffer so that multiple sends are avoided .
            '=================================================================================================================================
            Dim pBytes() As Byte = mByteConvOut.ProcessBytes(pCommands, compressionFlag)
            ' Example: a 100-byte buffer and a 150-byte message grow the array to 251 elements
            ' (upper bound 250), so one message always fits once the buffer has been emptied.
            If mByteBuffer.Length < pBytes.Length Then
                ReDim Preserve Me.mByteBuffer(mByteBuffer.Length + pBytes.Length)
            End If
            ' Example: with 251 bytes of room, 200 already queued and 80 new, 280 is more than
            ' 251, so the 200 queued bytes are sent and the new ones start at position 0.
            If mByteBufferPointer + pBytes.Length > Me.mByteBuffer.Length Then
                '=====================================================================================
                'The buffer would overflow. Write its contents
                '=========================================================================================
                FlushBufferToChannel()
            End If
            Array.Copy(pBytes, 0, mByteBuffer, mByteBufferPointer, pBytes.Length)
            ' The pointer now gives both the count of queued bytes and the position where the next
            ' message is copied.
            mByteBufferPointer += pBytes.Length
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error ocurred writing to the server", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error ocurred writing to the server", ex, MenuOption)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the filled part is sent: with the pointer at 120, a 120-byte array (upper bound 119) is
    ''' copied and sent, and a pointer of 0 sends nothing.
    ''' </summary>
    Private Sub FlushBufferToChannel()
        '==================================================================
        'Copy the contents of the buffer to a buffer of exact length, set the position to zero and
        'send the bytes
        '=========================================================================================
        If mByteBufferPointer > 0 Then
            Dim BytesToSend(mByteBufferPointer - 1) As Byte
            Array.Copy(mByteBuffer, BytesToSend, mByteBufferPointer)
            SendBytesToChannel(BytesToSend)
            ' SendBytesToChannel catches its own exceptions, so this reset is reached even when
            ' the send failed, and the queued bytes are then dropped.
            mByteBufferPointer = 0
        End If
    End Sub

    ''' <summary>
    ''' Sends a command string at once without using mByteBuffer, so bytes still queued there go out
    ''' after it unless they were flushed first.
    ''' </summary>
    Private Sub ConvertCmdStringToBytesThenSendBytesToChannel( _
    ByVal pCommands As String, ByVal compressionFlag As String)
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:UpdateModsFormsControls")

            ' A Nothing command becomes an exception so that the Catch shows the same write error
            ' dialog as a failed conversion.
            If pCommands Is Nothing Then Throw New Exception("There is nothng to send to the server!")

            SendBytesToChannel(mByteConvOut.ProcessBytes(pCommands, compressionFlag))
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error ocurred writing to the server", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error ocurred writing to the server", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:UpdateModsFormsControls")
        End Try

    End Sub

    ''' <summary>
    ''' Builds ErrorRet, the code, the message and the menu row into one message, with fields split
    ''' by Chr(255) and a closing null char, logs it with the port number and sends it straight to
    ''' the channel.
    ''' </summary>
    Private Sub SendErrorToServer( _
        ByVal errCode As String, ByVal errMessage As String, ByVal menuRow As String)

        Dim BytesToSend() As Byte
        Dim BytesOut As ByteConvOut

        Try
            GarreFenDlg.LogMessage("SentToServer: " & errMessage & " - Port " & mPortNumber)

            BytesOut = New ByteConvOut
            BytesToSend = BytesOut.ProcessBytes("ErrorRet" & Chr(255) & errCode & Chr(255) & errMessage & Chr(255) & menuRow & vbNullChar, "N")

            SendBytesToChannel(BytesToSend)


        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred sending error to server", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred sending error to server", ex, MenuOption)
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Sends a two-field message, the command and then the text, separated by Chr(255) and ended by
    ''' Chr(0), using a new ByteConvOut rather than mByteConvOut, with the flag "N".
    ''' </summary>
    Private Sub SendToServer(ByVal Command As String, ByVal StringToSend As String)

        Dim BytesToSend() As Byte
        Dim BytesOut As ByteConvOut

        Try
            BytesOut = New ByteConvOut
            BytesToSend = BytesOut.ProcessBytes(Command & Chr(255) & StringToSend & Chr(0), "N")
            SendBytesToChannel(BytesToSend)


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SendToServer.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Bytes are written only while the channel is con_established; in any other state they are
    ''' dropped without an error. Any exception from the write is logged rather than shown, and then
    ''' leads to shutdown.
    ''' </summary>
    Public Sub SendBytesToChannel( _
        ByVal pBytes() As Byte)
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:SendBytesToServer")
            If Channel IsNot Nothing AndAlso Channel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.con_established Then
                Channel.SendBytesToChannel(pBytes)
            End If

        Catch ex As Exception
            ' Logging instead of ShowError keeps this path free of a dialog before the channel is
            ' torn down.
            GarreFenDlg.LogMessage("An error occurred in ScreenProc:SendBytesToServer" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            If oByteConv IsNot Nothing Then
                oByteConv.StopProcessing = True
            End If
            If Channel IsNot Nothing AndAlso Channel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.con_established Then
                Channel.DisconnectFromRemoteHost()
            End If
            ' Termination runs even when the channel was not established at the time of the
            ' failure.
            TerminateThisClientForServerProcess()
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:SendBytesToServer")
        End Try

    End Sub

    ''' <summary>
    ''' Only posts the new state; the work happens later in ProcessChannelState on the UI thread,
    ''' and the lambda captures the parameter value, which shares its name with this method.
    ''' </summary>
    Private Sub NewChannelState(ByVal NewChannelState As SolvoVia.SolvoVia.ClientChannelManager.ConnectionState) Handles Channel.OnChannelStateChanged
        '=========================================================================================
        ' The channel state has changed. This is an event notification from clientchannelmanager. This is fired in a seperate thread not
        ' on the main thread. To avoid complicated state behaviors an entire synchronization context object was created which marshals
        ' all call backs onto the main UI thread. This ensures that no unforseen deadlock or parallel conditions occur.
        '  Note: Thanks to http://www.codeproject.com/Articles/31971/Understanding-SynchronizationContext-Part-II for providing insight
        '      into a very thorny area.
        '==========================================================================================
        Me.WinFormSyncContext.Post(Sub() Me.ProcessChannelState(NewChannelState), Nothing)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Connected marks the channel usable, so Dispose disconnects it and the
    ''' host sends ExitRet over it. Disconnected clears the mark; when the server drops a channel
    ''' that was connected while the session is still open, the session ends as on EXIT.
    ''' </summary>
    Private Sub ProcessChannelState(ByVal NewChannelState As SolvoVia.SolvoVia.ClientChannelManager.ConnectionState)
        Try
            ' Every state change is logged with the port, including the states the Select Case
            ' ignores.
            GarreFenDlg.LogMessage("Channel state " & NewChannelState.ToString & ", Port " & CStr(PortNumber))
            Select Case NewChannelState
                Case SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connected
                    ChannelConnected = True
                Case SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Disconnected
                    ' The old value is read before it is cleared, so a second Disconnected in a
                    ' row does not terminate again: wasConnected is False the second time.
                    Dim wasConnected As Boolean = ChannelConnected
                    ChannelConnected = False
                    ' All four conditions must hold; for example, a drop while mClosing is True
                    ' only clears ChannelConnected.
                    If wasConnected AndAlso Not mClosing AndAlso Not disposedValue AndAlso mShutDown IsNot Nothing Then
                        TerminateThisClientForServerProcess()
                    End If
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ProcessChannelState.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the given access to the screen's controls on the thread that owns them and returns its
    ''' result: directly when the caller is on that thread, else through the MDI parent's Invoke.
    ''' </summary>
    Private Function SetControlForThreadAccess(ByVal accessControls As Func(Of Object)) As Object
        ' When the MDI parent is Nothing or disposed, the function runs on the calling thread;
        ' otherwise Invoke blocks until the UI thread has run accessControls and passes back its
        ' result.
        If mMdiParentForm IsNot Nothing AndAlso Not mMdiParentForm.IsDisposed AndAlso mMdiParentForm.InvokeRequired Then
            Return mMdiParentForm.Invoke(accessControls)
        End If
        Return accessControls()
    End Function

End Class
