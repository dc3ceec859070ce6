Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors


''' <summary>
''' Swallows key-downs while Active or while replaying, keeps them in order in mQue, and replays
''' them with SendInput when StopQueue is called with Deque True. Ctrl+Tab, Shift+Ctrl+Tab,
''' VK_PACKET and some arrow keys are handled here in every state.
''' </summary>
Public Class KeyBoardHook
    Inherits LocalWindowsHook
    ''' <summary>
    ''' Holds 2001 entries (indices 0–2000); LogToArray grows it as needed.
    ''' </summary>
    Private mLogArray() As String = New String(2000) {}
    Private mLogArrayIdx As Integer
    Const HC_ACTION As Integer = 0
    Const HC_NOREMOVE As Integer = 3

    Private mQue As New Queue
    Private mNeedToDeque As Boolean
    ''' <summary>
    ''' Updated on every hook call, HC_ACTION calls included.
    ''' </summary>
    Private mLastTimeKeyPressed As Date = cUtils.GetDateTime


    Private mDeQueuedCount As Integer

    Private mTossedFirstEnterKey As Boolean
    Private mLastCharDequeued As Char
    Private mhWnd As IntPtr
    Private mLogToFile As Boolean

    Const WM_KEYDOWN As Integer = 256


    Public Event Dequeued As DequeuedEventHandler



    Public Event UnHooked As UnHookedEventHandler
    Public Event ControlTabHooked As ControlTabHookedEventHandler
    Public Event ShiftControlTabHooked As ShiftControlTabHookedEventHandler


    ''' <summary>
    ''' Registers for WH_KEYBOARD through LocalWindowsHook. A failure opening the log file is shown,
    ''' not thrown, so construction completes either way.
    ''' </summary>
    Public Sub New()
        MyBase.New(LocalWindowsHook.HookType.WH_KEYBOARD)
        Try
            If cUtils.RunningUnderDebug Then
                mLogToFile = True
            Else
                mLogToFile = False
            End If
            If mLogToFile Then
                ' One log file per hook instance, named by its creation time.
                mSW = New System.IO.StreamWriter(Application.StartupPath & "\TypeAheadLog_" & Format(cUtils.GetDateTime, "MM-dd-yyyy_hh_mm_ss_ffff") & ".txt")
            End If
        Catch ex As Exception
            XtraMessageBox.Show("An exception occurred in KeyboardHook.New" & vbCrLf & ex.Message)
        End Try

    End Sub

    Private mActiveControl As Control
    Public Property ActiveControl As Control
        Get
            Return mActiveControl
        End Get
        Set(ByVal value As Control)
            mActiveControl = value
        End Set
    End Property
    Private mFormHasKeyableFields As Boolean

    Public Property FormHasKeyableFields As Boolean
        Get
            Return mFormHasKeyableFields
        End Get
        Set(ByVal value As Boolean)
            mFormHasKeyableFields = value
        End Set
    End Property

    Private mFormIsDraderexFormBase As Boolean

    Public Property FormIsDraderexFormBase As Boolean
        Get
            Return mFormIsDraderexFormBase
        End Get
        Set(ByVal value As Boolean)
            mFormIsDraderexFormBase = value
        End Set
    End Property

    ''' <summary>
    ''' The old name of FormIsDraderexFormBase.
    ''' </summary>
    Public Property FormIsAmsFormBase As Boolean
        Get
            Return mFormIsDraderexFormBase
        End Get
        Set(ByVal value As Boolean)
            mFormIsDraderexFormBase = value
        End Set
    End Property

    ''' <summary>
    ''' From here every key-down reaching the hook is swallowed and marked for replay. The queue is
    ''' not cleared, so older entries stay and count in DeQueue's index.
    ''' </summary>
    Public Sub StartQueue()
        Try

            mDequeuing = False
            mActive = True

            If mLogToFile Then
                LogMessageToFile("StartQue, DeQueCount: " & mDeQueuedCount & ", QueCount: " & mQue.Count)
            End If
        Catch ex As Exception
            Throw New Exception("An exception occurred Starting the Queue.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' DoEvents runs first so pending keyboard messages pass through the hook and join the queue
    ''' before it is drained. mhWnd and mActiveControl are set before DeQueue, which checks the
    ''' control for grid arrow handling. Omitting ActiveControl sets it to Nothing. mActive is
    ''' cleared only after DeQueue, so keys typed during the replay are still swallowed. With Deque
    ''' False the queue, consumed keys included, is kept for a later StopQueue.
    ''' </summary>
    Public Sub StopQueue(ByVal Deque As Boolean, ByVal hWnd As IntPtr, ByVal Optional ActiveControl As Control = Nothing)
        Try
            If mNeedToDeque Then
                Application.DoEvents()
            End If
            If mLogToFile Then
                LogMessageToFile("StopQue - DeQueCount: " & mDeQueuedCount & ", Que Count: " & mQue.Count)
            End If
            mhWnd = hWnd
            mActiveControl = ActiveControl
            If Deque Then
                DeQueue()
            End If

            mActive = False

            mScreenLocked = False

        Catch ex As Exception
            Throw New Exception("An exception occurred Stopping the Queue.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Uninstall comes first so no hook call can write to mSW after it is closed. The rethrown
    ''' exception carries only the message text, not the inner exception.
    ''' </summary>
    Public Sub ShutDownQueuing()
        Try
            Me.Uninstall()
            If mSW IsNot Nothing Then
                mSW.Close()
            End If
            DumpArrayToFile()
        Catch ex As Exception
            Throw New Exception("An exception occurred in ShutDownQueuing. " & ex.Message)
        End Try
    End Sub

    Private Sub KeyBoardHook_HookInvoked(ByVal sender As Object, ByVal e As HookEventArgs) Handles MyBase.HookInvoked

        Dim KeysGettingDown As Integer
        Dim KeyInfo As New KeyInfo
        Dim KeyFlags As Integer
        Dim iScanCode As Integer
        Dim bKeyBits As BitArray
        Dim keyboardHookMessage As KeyInfo.HookWindowsMessage
        Dim iLoop As Integer

        Try
            '
            ' here we allocate the message object, you can hold on to the object 
            ' beyond the call for processing if you wish. The message object is
            ' based on an array allocated from a shared pool of objects so if you 
            ' hang on to it forever the pool will not replenish itself.
            '
            keyboardHookMessage = New KeyInfo.HookWindowsMessage(e)
            KeyInfo.HookWindowMessage = keyboardHookMessage.AllocateHookMessage(e)

            If mLogToFile Then
                LogToArray("HookInvoked: Code " & e.hHookCode & ", wParam " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32) & _
                                           ", VKey (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32) & ", lParam " & KeyInfo.HookWindowMessage.LParam.ToInt32)
                LogMessageToFile("HookInvoked: Code " & e.hHookCode & ", wParam " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32) & _
                                           ", VKey (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32) & ", lParam " & KeyInfo.HookWindowMessage.LParam.ToInt32)
            End If
            '
            ' the Hook info comes thru as an intPtr but this is 32 bits that contain several
            ' bits of information. we are interested in the 
            ' first 16 bytes which is the key scan code (0 - 265)
            '
            mLastTimeKeyPressed = cUtils.GetDateTime           'Reset the last time a key was hit.

            bKeyBits = New BitArray(8)
            ' Only hook calls with code HC_NOREMOVE (3) are examined; calls with HC_ACTION (0) are
            ' neither queued nor swallowed here.
            If e.hHookCode = HC_NOREMOVE Then


                With KeyInfo.HookWindowMessage
                    '
                    ' lparam is a pointer to the 32 bit bit field and we get several pieces of information from it
                    ' the Hook info comes thru as an intPtr but this is 32 bits that contain several
                    ' bits of information. we are interested in the 
                    ' first 16 bytes which is the key scan code (0 - 265)
                    '

                    KeyFlags = .LParam.ToInt32 And &HFFFF           'This part of the flag is not used.

                    '
                    ' the first 16 bits of the lParam are the scan code (bits 0 - 15)
                    ' the next 8 bits (bit 16 - 23) are the system scan bits. we use these to 
                    ' determine the scan code up the keyboard and ensure we have the correct 
                    ' character are being returned
                    '
                    ' so we need to test each bit to see if it is on and accumulate the decimal
                    ' value that corresponds to each bit now. An unsigned long is 4 bytes or 32
                    ' bits. We will walk thru the bits we are only interested in bits (16 - 23)
                    ' out of the 32 total bits, so we loop thru them inclusive.
                    '

                    '
                    ' first load up the integer we will return with the non-extended VKey
                    '
                    bKeyBits(0) = (.LParam.ToInt32 And &H10000) <> 0
                    bKeyBits(1) = (.LParam.ToInt32 And &H20000) <> 0
                    bKeyBits(2) = (.LParam.ToInt32 And &H40000) <> 0
                    bKeyBits(3) = (.LParam.ToInt32 And &H80000) <> 0
                    bKeyBits(4) = (.LParam.ToInt32 And &H100000) <> 0
                    bKeyBits(5) = (.LParam.ToInt32 And &H200000) <> 0
                    bKeyBits(6) = (.LParam.ToInt32 And &H400000) <> 0
                    bKeyBits(7) = (.LParam.ToInt32 And &H800000) <> 0

                    ' Rebuilds bits 16–23 as a number from 0 to 255. For lParam &H001E0001 those
                    ' bits hold &H1E, and the loop gives 2+4+8+16 = 30.
                    For iLoop = 0 To bKeyBits.Length - 1
                        If bKeyBits(iLoop) Then
                            iScanCode += 2 ^ iLoop
                        End If
                    Next

                    KeyInfo.ScanCode = iScanCode
                    '
                    ' a key combination exists when a control or alt key is pressed on or at the same time as a key
                    ' we accept ctrl and alt key combinations as the essentially perform a function key
                    ' all other combinations pass thru to the control in focus.
                    '
                    If (.LParam.ToInt32 And &H40000000) = 0 Then
                        KeyInfo.PreviouseKeyState = KeyInfo.PreviousKeyStateEnum.UP
                    Else
                        KeyInfo.PreviouseKeyState = KeyInfo.PreviousKeyStateEnum.Down
                    End If

                    ' Bit 24 is the extended-key flag, set for keys such as the right-hand Ctrl
                    ' and Alt and the separate arrow and navigation keys.
                    If (.LParam.ToInt32 And &H1000000) = 0 Then
                        KeyInfo.ExtenedKey = False

                    Else
                        KeyInfo.ExtenedKey = True
                    End If

                    '
                    ' if the most significant bit is OFF then the key is being Pressed Down
                    ' if the most significant bit is ON then the key is being Released
                    '
                    If (.LParam.ToInt32 And &H80000000) = 0 Then
                        ' Escape or Numpad0 with Control down is neither queued nor swallowed, so
                        ' it reaches its target at once even while the queue is active.
                        If .WParam = KeyBoardHookMessages.VK_ESCAPE And GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) Then
                            '   ' THIS KEY IS SENT fROM THE CANCEL BUTTON FROM 'Alt_m Control_m' KEY COMBINATION WE CANNOT TOSS IT until 
                            '   ' we shutdown the extension.

                        ElseIf .WParam = KeyBoardHookMessages.VK_NUMPAD0 And GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) Then

                        Else

                            KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.None
                            ' With Caps Lock on, keys 32–128 are flagged CapsLock and given the
                            ' ShiftKey chord. DeQueue's Shift branch skips CapsLock entries, so
                            ' these replay as plain keys with no synthetic Shift, unless a later
                            ' test below replaces the chord or, for a real Shift held alone,
                            ' clears CapsLock so the entry replays with Shift.
                            If Keyboard.GetCapsState() Then
                                If .WParam.ToInt32 >= 32 And .WParam.ToInt32 <= 128 Then
                                    KeyInfo.CapsLock = True
                                    KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey
                                    If mLogToFile Then
                                        LogMessageToFile("Shifted")
                                    End If
                                End If
                            End If

                            ' Modifiers are sampled with GetAsyncKeyState, so they reflect the
                            ' keys held when the hook runs. Each test excludes the other
                            ' modifiers, so at most one matches. Shift+Alt without Control matches
                            ' none, and the chord stays None, or ShiftKey from the Caps Lock test.
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque Shift Key is Down: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32))
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey
                                KeyInfo.CapsLock = False
                            End If
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque Control Key is Down")
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ControlKey
                            End If
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque ALT Key is Down")
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.AltKey
                            End If
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) And GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque Shift + Control is down")
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKey
                            End If
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) And GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) And Not GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque Control + Alt is down")
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ControlKeyAndAltKey
                            End If
                            If GetAsyncKeyState(KeyBoardHookMessages.VK_SHIFT) And GetAsyncKeyState(KeyBoardHookMessages.VK_CONTROL) And GetAsyncKeyState(KeyBoardHookMessages.VK_MENU) Then
                                If mLogToFile Then
                                    LogMessageToFile("Enque Shift + Control + Alt is down")
                                End If
                                KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKeyAndAltKey
                            End If

                            ' Every key-down that gets here is queued, even while the queue is
                            ' inactive. Only keys swallowed while active or dequeuing are marked
                            ' Consumed and replayed. The rest already reached their control and
                            ' are only drained by the next DeQueue.
                            mQue.Enqueue(KeyInfo)
                            If mActive Or mDequeuing Then
                                e.consumed = True
                                KeyInfo.Consumed = True
                                mNeedToDeque = True
                            End If

                            If Not mFormHasKeyableFields And TypeOf cUtils.MdiMainForm.ActiveControl Is Form And _
                            mFormIsDraderexFormBase Then
                                If .WParam.ToInt32 = Keys.Down Or .WParam.ToInt32 = Keys.Up Or .WParam.ToInt32 = Keys.Right Or .WParam.ToInt32 = Keys.Left Then
                                    ' Down-Arrow, Up-Arrow, Right-Arrow, Left-Arrow

                                    If mLogToFile Then
                                        LogMessageToFile("Enque Arrow Key: " & .WParam.ToInt32)
                                    End If
                                    ' These arrows are swallowed whether or not the queue is
                                    ' active. Consumed is forced False so DeQueue drops them
                                    ' instead of replaying them.
                                    e.consumed = True
                                    KeyInfo.Consumed = False

                                End If
                            End If
                            ' VK_PACKET is the virtual key Windows reports for Unicode characters
                            ' injected with KEYEVENTF_UNICODE. It is swallowed in every state and
                            ' never replayed.
                            If .WParam = KeyBoardHookMessages.VK_PACKET Then
                                e.consumed = True                 'We always toss this key
                                KeyInfo.Consumed = False
                            End If

                            ' Ctrl+Tab and Shift+Ctrl+Tab are swallowed in every state and only
                            ' reported through events, whose handlers run inside the hook
                            ' callback. KeyChords must match exactly, so Ctrl+Alt+Tab falls
                            ' through to normal queuing.
                            If .WParam = KeyBoardHookMessages.VK_TAB Then
                                'Customized handling of tab keys.

                                If KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ControlKey Then
                                    e.consumed = True
                                    KeyInfo.Consumed = False
                                    RaiseEvent ControlTabHooked()
                                Else
                                    ' shift-ctrl-tab is handled the same way as ctrl-tab
                                    If KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKey Then
                                        e.consumed = True
                                        KeyInfo.Consumed = False
                                        RaiseEvent ShiftControlTabHooked()
                                    End If
                                End If
                            End If
                            If mLogToFile Then
                                LogToArray("Enque(KeyDown) " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32) & ", VKey (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32) & _
                                           ", Consumed: " & KeyInfo.Consumed)
                                LogMessageToFile("Enque: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32) & ", VKey (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32) & _
                                           ", Consumed: " & KeyInfo.Consumed)
                            End If

                            KeysGettingDown += 1 'inc the count

                        End If
                    Else
                        If .WParam = KeyBoardHookMessages.VK_CAPITAL Then
                            If mActive Or mDequeuing Then
                                e.consumed = True
                            End If
                            If mLogToFile Then
                                LogMessageToFile("OnHookInvoked - CAPSLOCK")
                            End If
                        Else
                            If mActive Or mDequeuing Then
                                e.consumed = True

                            End If
                        End If

                    End If

                End With

            End If
            If mLogToFile Then
                mSW.Flush()
            End If

        Catch ex As Exception
            ' Exceptions are shown instead of rethrown, so none leaves the hook callback; whatever
            ' was already set on e stays as it is.
            XtraMessageBox.Show("an error occurred - " & ex.Message & vbCrLf & ex.StackTrace)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the key's physical state at the moment of the call; bit &amp;H8000 is set while the
    ''' key is down. The low bit, which reports presses since the last call, is ignored.
    ''' </summary>
    Private Function GetAsyncKeyState(ByVal VirtualKey As Integer) As Boolean
        Try

            '
            ' Key states like shift, control and alt return a 16 bit integer where the high order bit 
            ' 0x8000 is used to determine if the key is down or up. There is just one Bit flag serving
            ' two masks. Go figure. If the HOB is 0 the key is up, if it is 1 it is down. If we AND the HOB
            ' flag against the 16 bit return value and the result > 0 then the key state is down. We need 
            ' to AND otherwise we will get an overflow exception because the other bit states can cause a result
            ' greater than the maxInt32 value.
            '
            Return (Win32.GetAsyncKeyState(VirtualKey) And &H8000) <> 0

        Catch ex As Exception
            Throw New Exception("An Exception occurred in GetAsyncKeyState", ex)

        End Try

    End Function

    Private mSW As System.IO.StreamWriter

    ''' <summary>
    ''' Writes only when logging is on, which the constructor enables only under the debugger. vbCr
    ''' and vbTab appear as [ENTER] and [TAB].
    ''' </summary>
    Public Sub LogMessageToFile(ByVal Message As String)
        If mLogToFile Then
            mSW.WriteLine(Format(cUtils.GetDateTime, "hh:mm:ss:ffff > ") & Message.Replace(vbCr, "[ENTER]").Replace(vbTab, "[TAB]"))
        End If
    End Sub
    ''' <summary>
    ''' The array starts with 2001 slots (0–2000) and grows by 2001 when full. At index 2001 the
    ''' upper bound becomes 4001.
    ''' </summary>
    Private Sub LogToArray(ByVal Message As String)
        If mLogToFile Then
            If mLogArrayIdx = mLogArray.GetLength(0) Then
                ReDim Preserve mLogArray(mLogArrayIdx + 2000)
            End If
            mLogArray(mLogArrayIdx) = (Format(cUtils.GetDateTime, "hh:mm:ss:ffff > ") & Message)
            mLogArrayIdx += 1
        End If
    End Sub
    ''' <summary>
    ''' Writes to a fixed file name in the startup folder, replacing any earlier file of that name.
    ''' Only the first mLogArrayIdx slots are written.
    ''' </summary>
    Private Sub DumpArrayToFile()
        Try
            If mLogToFile Then
                Dim sw As New System.IO.StreamWriter(Application.StartupPath & "\LogFromArray.txt")
                For i As Integer = 0 To mLogArrayIdx - 1
                    If mLogArray(i).Length > 0 Then
                        sw.WriteLine(mLogArray(i))
                    End If
                Next
                sw.Close()
            End If
        Catch ex As Exception
            XtraMessageBox.Show("an exception occurred in DumpArrayToFile " & ex.Message)
        End Try

    End Sub

    Private mDequeuing As Boolean
    Private mActive As Boolean

    ''' <summary>
    ''' Replays each consumed entry in order: modifiers down, key down, key up, then modifiers up in
    ''' reverse order, so the target sees the chord held around the key. Enter after the first
    ''' entry, F1–F12, and Up or Down on an draderexGrid are replayed and then end the replay.
    ''' </summary>
    Private Sub DeQueue()
        Dim KeyInfo As KeyInfo
        Dim Flag As Boolean
        Dim i As Integer
        Try

            mDequeuing = True
            ' The upper bound is read once, so keys queued while this loop runs wait for the next
            ' DeQueue. The hook still swallows those keys because mDequeuing is True. After an
            ' Exit For the unread entries also stay queued, and mNeedToDeque is still cleared in
            ' Finally.
            For i = 0 To mQue.Count - 1
                KeyInfo = mQue.Dequeue

                ' Unconsumed entries are dequeued and dropped without being sent.
                If KeyInfo.Consumed Then
                    Flag = True
                    If KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey And Not KeyInfo.CapsLock Then
                        If mLogToFile Then
                            LogMessageToFile("Deque Shift key Down")
                        End If

                        ' go back to passing shift down with the following characters because with new Macs and new versions of Windows
                        ' the incorrect character is being displayed after 'e.reentered = True', for example '-' instead of '_', etc. It may be from 
                        ' cycling the keyboard hook on for a special window that doesn't want intercepting.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        If mLogToFile Then
                            LogMessageToFile("Deque Key: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32))
                        End If
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Shift key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1

                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ControlKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)

                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Control key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1

                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.AltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)

                        If mLogToFile Then
                            LogMessageToFile("Deque Alt key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1

                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Shift and Control key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1
                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Shift and Alt key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1

                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Shift and Control and Alt key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1

                    ElseIf KeyInfo.KeyChords = KeyInfo.KeyChordsEnum.ControlKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)

                        If mLogToFile Then
                            LogMessageToFile("Deque Control and Alt key Up")
                        End If
                        Flag = False
                        mDeQueuedCount += 1
                    ElseIf i = 0 And KeyInfo.HookWindowMessage.WParam = KeyBoardHookMessages.VK_RETURN Then
                        'Toss the first out the window if it is the return key that was used to initiate the inventory
                        Flag = False
                        If mLogToFile Then
                            LogMessageToFile("Tossing Enter Key")
                        End If

                        mTossedFirstEnterKey = True

                    ElseIf i > 0 And KeyInfo.HookWindowMessage.WParam = KeyBoardHookMessages.VK_RETURN Then

                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        'We are done, this is the trigger to exit the fastkey lookups.
                        If mLogToFile Then
                            LogMessageToFile("Dequeued - Exiting on Enter key")
                        End If
                        mDeQueuedCount += 1

                        ' exit this function, we have entered the trigger Function key to end the process.

                        Exit For

                    ElseIf KeyInfo.HookWindowMessage.WParam.ToInt32 >= KeyBoardHookMessages.VK_F1 And KeyInfo.HookWindowMessage.WParam.ToInt32 <= KeyBoardHookMessages.VK_F12 Then

                        'We are done, this is the trigger to exit the fastkey lookups.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        If mLogToFile Then
                            LogMessageToFile("Dequeued - Exiting on Fkey: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32))
                        End If
                        mDeQueuedCount += 1
                        Exit For

                    ElseIf KeyInfo.HookWindowMessage.WParam.ToInt32 = Keys.Down AndAlso mActiveControl IsNot Nothing AndAlso mActiveControl.GetType.Name = "draderexGrid" Then
                        '
                        ' we have down arrow key, this means that we are in a grid we need
                        ' to exit the search and return  the active row
                        '
                        SendKeyboardKey(NativeInput.KEYEVENTF.EXTENDEDKEY, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))

                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        If mLogToFile Then
                            LogMessageToFile("Dequeued - Exiting on Down Arrow: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32))
                        End If
                        mDeQueuedCount += 1
                        ' exit this function, we have entered the trigger Function key to end the process.
                        Exit For
                    ElseIf KeyInfo.HookWindowMessage.WParam.ToInt32 = Keys.Up AndAlso mActiveControl IsNot Nothing AndAlso mActiveControl.GetType.Name = "draderexGrid" Then
                        '
                        ' we have up arrow key, this means that we are in a grid we need
                        ' to exit the search and return  the active row
                        '
                        SendKeyboardKey(NativeInput.KEYEVENTF.EXTENDEDKEY, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))

                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        If mLogToFile Then
                            LogMessageToFile("Dequeued - Exiting on Up Arrow: " & Chr(KeyInfo.HookWindowMessage.WParam.ToInt32))
                        End If
                        mDeQueuedCount += 1
                        ' exit this function, we have entered the trigger Function key to end the process.
                        Exit For
                    Else
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, CType(CInt(KeyInfo.HookWindowMessage.WParam), Keys))
                        mDeQueuedCount += 1
                    End If

                    ' Flag is still True here only for plain keys from the last Else. Chords and a
                    ' tossed Enter clear it, and keys that end the replay leave the loop before
                    ' this point.
                    If Flag Then
                        ' This is Chr of the virtual-key code, not of the typed character: letters
                        ' give their upper-case form whatever the Shift state, so VK &H41 gives
                        ' "A".
                        mLastCharDequeued = Chr(CInt(KeyInfo.HookWindowMessage.WParam))
                        If mLogToFile Then
                            LogToArray("Dequeued: " & Chr(CInt(KeyInfo.HookWindowMessage.WParam)) & ", Virtual Key (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32))
                            LogMessageToFile("Dequeued: " & Chr(CInt(KeyInfo.HookWindowMessage.WParam)) & ", Virtual Key (hex): " & Hex(KeyInfo.HookWindowMessage.WParam.ToInt32))
                        End If
                    End If
                    ' Set for every consumed entry that does not end the loop, chords and a tossed
                    ' Enter included.
                    mKeyDequeued = Chr(KeyInfo.HookWindowMessage.WParam.ToInt32)
                End If


            Next
            If mLogToFile Then
                mSW.Flush()
            End If


        Catch ex As Exception
            ' On failure the remaining keys are discarded, not retried. Finally resets the flags
            ' so mDequeuing no longer keeps the hook swallowing keys.
            mQue.Clear()
            GarreFenDlg.ShowError("Exception occurred in DeQueue", ex)
        Finally
            mDequeuing = False
            mNeedToDeque = False
        End Try
    End Sub

    ''' <summary>
    ''' Sends one INPUT per call with wScan always 0. Only Keys values up to 255 go into wVk; larger
    ''' values, such as the modifier flag Keys.Alt (&amp;H40000), leave wVk at 0.
    ''' </summary>
    Private Sub SendKeyboardKey(ByVal flags As NativeInput.KEYEVENTF, ByVal key As Keys)

        Try
            Dim x As Integer
            Dim myinput As NativeInput.INPUT = New NativeInput.INPUT()
            Dim mykbin As NativeInput.KEYBDINPUT = New NativeInput.KEYBDINPUT()
            myinput.dwType = NativeInput.InputType.Keyboard
            myinput.ki = mykbin
            Try
                If Not (CInt(key) > 255) Then
                    myinput.ki.wVk = Convert.ToInt16(CInt(key))
                End If

            Catch ex As Exception
                Throw New Exception("Can't convert to Int16 Key: " & CInt(key))
            End Try

            myinput.ki.wScan = 0
            myinput.ki.time = 0

            myinput.ki.dwFlags = flags
            myinput.ki.dwExtraInfo = IntPtr.Zero

            'Passes an INPUT Structure to the Win32 API and ultimately fires the key state machine
            Dim size As Integer = Marshal.SizeOf(GetType(NativeInput.INPUT))
            ' The size argument must equal Marshal.SizeOf of the INPUT layout; SendInput rejects a
            ' mismatched size and inserts nothing.
            x = NativeInput.SendInput(1, myinput, size)
        Catch ex As Exception
            Throw New Exception("An exception occurred in SendKeyboardKey.", ex)
        End Try
    End Sub

#Region "Globals"

    Private mScreenLocked As Boolean
    Public Property ScreenLocked As Boolean
        Get
            Return mScreenLocked
        End Get
        Set(ByVal value As Boolean)
            mScreenLocked = value
        End Set
    End Property
#End Region

#Region "API and Utility Functions"

    Private Declare Ansi Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Declare Ansi Function GetActiveWindow Lib "user32" () As Integer

    Private Declare Ansi Function SetActiveWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer

#End Region
    Private mKeyDequeued As Char
    Public Delegate Sub DequeuedEventHandler(ByVal Character As Char)
    Public Delegate Sub UnHookedEventHandler()
    Public Delegate Sub ControlTabHookedEventHandler()
    Public Delegate Sub ShiftControlTabHookedEventHandler()

    ''' <summary>
    ''' Setting Active directly skips StartQueue's reset of mDequeuing and its log line.
    ''' </summary>
    Public Property Active As Boolean
        Get
            Return mActive
        End Get
        Set(ByVal value As Boolean)
            mActive = value
        End Set
    End Property

End Class
