' Buffers keystrokes that reach a keyboard hook supplied by the LocalWindowsHook base so they can
' be replayed later through SendInput. StartQueue sets the Active flag. From then on, the
' HookInvoked handler turns each key-down into a KeyInfo, records which Shift/Ctrl/Alt combination
' was held, queues it, and marks the hook event consumed. StopQueue records the control that
' should receive input, pumps pending messages when something was consumed, and calls DeQueue,
' which replays the consumed entries with their modifiers pressed around them. The queue and the
' Active, Dequeuing and mNeedToDeque flags are shared between the hook callback and these calls,
' and ShutDownQueuing removes the hook and writes out any log.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Draderex.Utils
Imports System.IO

''' <summary>
''' Built with HookType.WH_KEYBOARD, and receives each keyboard hook call through the base class's
''' HookInvoked event; the handler asks for a keystroke to be suppressed by setting e.consumed.
''' </summary>
Public Class KeyBoardHook
    Inherits LocalWindowsHook

    ''' <summary>
    ''' Debug log lines kept in memory when logging is on; bounds 0 to 2000 give 2001 slots to
    ''' start, grown by LogToArray and written out by DumpArrayToFile.
    ''' </summary>
    Private mLogArray(2000) As String
    ''' <summary>
    ''' Next free slot in mLogArray, which is also the number of lines logged so far.
    ''' </summary>
    Private mLogArrayIdx As Integer

    'GetMessage and PeekMessage can have a value of zero instead of 3,
    'if not specifying zero, then pass one of the following constants
    'to the nCode parameter if HC_ACTION is passed to the nCode,
    'then wParam, and lParam MUST contain data
    Private Const HC_ACTION As Integer = 0
    ''' <summary>
    ''' Only hook calls carrying this code are decoded and queued by KeyBoardHook_HookInvoked; calls
    ''' with any other code, HC_ACTION included, are passed over there.
    ''' </summary>
    Private Const HC_NOREMOVE As Integer = 3

    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function GetActiveWindow Lib "user32" () As Integer
    Private Declare Function SetActiveWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' FIFO of KeyInfo objects filled by the hook handler and drained by DeQueue or ResetQueue. It
    ''' receives every decoded key-down, not only those consumed while queuing, so DeQueue replays
    ''' only entries whose Consumed flag is set.
    ''' </summary>
    Private mQue As New Queue()

    Public Event Dequeued(ByVal Character As Char)
    Public Event UnHooked()
    ''' <summary>
    ''' Set when the hook consumes a keystroke for later replay; StopQueue then pumps messages
    ''' first, and DeQueue clears it in its Finally block.
    ''' </summary>
    Private mNeedToDeque As Boolean
    ''' <summary>
    ''' Refreshed on every hook call, whatever the key or hook code.
    ''' </summary>
    Private mLastTimeKeyPressed As Date = Now
    ''' <summary>
    ''' Running total of keystrokes replayed by DeQueue across all calls; it only appears in log
    ''' messages.
    ''' </summary>
    Private mDeQueuedCount As Integer
    ''' <summary>
    ''' Set when DeQueue drops an Enter that is the first entry it takes from the queue.
    ''' </summary>
    Private mTossedFirstEnterKey As Boolean
    ''' <summary>
    ''' Character form of the last key replayed by the plain branch of DeQueue; chord entries, the
    ''' dropped leading Enter and entries that end the loop do not update it.
    ''' </summary>
    Private mLastCharDequeued As Char

    Private mhWnd As IntPtr
    ''' <summary>
    ''' Switches all file and array logging; mSW exists only when this is True, so every use of the
    ''' writer is guarded by this flag.
    ''' </summary>
    Private mLogToFile As Boolean

    Private Const WM_KEYDOWN As Integer = &H100

#Region " Shared Constructor/Destructor"
    ''' <summary>
    ''' Registers the hook type with the base class, then prepares logging: with logging on a
    ''' timestamped Dequeued_ file is opened, otherwise every Dequeued_*.txt left in the startup
    ''' folder is deleted.
    ''' </summary>
    Public Sub New()
        MyBase.New(HookType.WH_KEYBOARD)

        Try
            ' Fixed at False here, so the Else branch below is the one taken and no log writer is
            ' created.
            mLogToFile = False
            If mLogToFile = True Then
                mSW = New StreamWriter(Application.StartupPath & "\Dequeued_" & Format(Now, "MM-dd-yyyy_hh_mm_ss_ffff") & ".txt")
            Else
                Dim s As String = ""
                ' Dir with a pattern returns the first matching name, each later Dir() returns the
                ' next, and an empty string ends the loop; the folder is prefixed for File.Delete
                ' because Dir returns bare file names.
                s = Dir(Application.StartupPath & "\Dequeued_*.txt")
                Do While Not s = ""
                    File.Delete(Application.StartupPath & "\" & s)
                    s = Dir()
                Loop

            End If

        Catch ex As Exception
            ' Failures are shown to the user rather than rethrown, so the object is still
            ' constructed even if a file could not be deleted.
            MessageBox.Show("An exception occurred in KeyboardHook.New" + vbNewLine + ex.Message)
        End Try
    End Sub
#End Region

#Region " Properties"

    Private mActiveControl As Control
    ''' <summary>
    ''' Target control recorded by StopQueue; DeQueue checks whether its type is named draderexGrid
    ''' to decide how Up and Down arrows are replayed.
    ''' </summary>
    Public Property ActiveControl() As Control
        Get
            Return mActiveControl
        End Get
        Set(ByVal value As Control)
            mActiveControl = value
        End Set
    End Property

    Private mFormHasKeyableFields As Boolean
    ''' <summary>
    ''' Read with FormIsDraderexFormBase by the hook handler: when the form has no keyable fields
    ''' and is a DraderexFormBase form, arrow keys are swallowed and never replayed.
    ''' </summary>
    Public Property FormHasKeyableFields() As Boolean
        Get
            Return mFormHasKeyableFields
        End Get
        Set(ByVal value As Boolean)
            mFormHasKeyableFields = value
        End Set
    End Property

    Private mFormIsDraderexFormBase As Boolean
    Public Property FormIsDraderexFormBase() As Boolean
        Get
            Return mFormIsDraderexFormBase
        End Get
        Set(ByVal value As Boolean)
            mFormIsDraderexFormBase = value
        End Set
    End Property
    Private mKeyDequeued As Char
    ''' <summary>
    ''' Character form of the virtual key of the last consumed entry DeQueue handled. Letter
    ''' virtual-key codes are the uppercase codes, so a replayed 'a' (VK &amp;H41) reads as 'A' here
    ''' whatever the Shift state.
    ''' </summary>
    Public Property KeyDequeued() As Char
        Get
            Return mKeyDequeued
        End Get
        Set(ByVal Value As Char)
            mKeyDequeued = Value
        End Set
    End Property
    Private mSW As StreamWriter
    Private mUserPressedKey As Boolean
    Public Property UserPressedKey() As Boolean
        Get
            Return mUserPressedKey
        End Get
        Set(ByVal Value As Boolean)
            mUserPressedKey = Value
        End Set
    End Property
    Private mDequeuing As Boolean
    ''' <summary>
    ''' True while DeQueue runs; the hook consumes keystrokes while this or Active is set.
    ''' </summary>
    Public Property Dequeuing() As Boolean
        Get
            Return mDequeuing
        End Get
        Set(ByVal Value As Boolean)
            mDequeuing = Value
        End Set
    End Property
    Private mActive As Boolean
    ''' <summary>
    ''' Set by StartQueue and cleared by StopQueue after any replay; while True the hook consumes
    ''' each key-down and queues it for replay.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return mActive
        End Get
        Set(ByVal Value As Boolean)
            mActive = Value
        End Set
    End Property
    Private mScreenLocked As Boolean
    ''' <summary>
    ''' Cleared by StopQueue together with Active.
    ''' </summary>
    Public Property ScreenLocked() As Boolean
        Get
            Return mScreenLocked
        End Get
        Set(ByVal Value As Boolean)
            mScreenLocked = Value
        End Set
    End Property
#End Region

#Region " Start/Stop/Shutdown"
    ''' <summary>
    ''' Begins buffering by clearing Dequeuing and setting Active. The queue is not cleared here, so
    ''' entries left behind when DeQueue ended early are still there for the next replay.
    ''' </summary>
    Public Sub StartQueue()
        Try
            mDequeuing = False
            mActive = True
            If mLogToFile Then LogMessageToFile("StartQue, DeQueCount: " & mDeQueuedCount & ", QueCount: " & mQue.Count)

        Catch ex As Exception
            Throw New Exception("An exception occurred Starting the Queue.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Ends buffering and, when Deque is True, replays the queue. The order matters: pending
    ''' messages are pumped first, the target control is stored before DeQueue reads mActiveControl,
    ''' and Active stays True until replay has finished.
    ''' </summary>
    Public Sub StopQueue(ByVal Deque As Boolean, ByVal hWnd As IntPtr, Optional ByVal ActiveControl As Control = Nothing)
        Try
            ' DoEvents lets keystrokes still waiting in the message queue pass through the hook
            ' and be queued before replay starts; it is skipped when nothing has been consumed.
            If mNeedToDeque Then Application.DoEvents()
            If mLogToFile Then LogMessageToFile("StopQue - DeQueCount: " & mDeQueuedCount & ", Que Count: " & mQue.Count)
            mhWnd = hWnd
            mActiveControl = ActiveControl
            If Deque Then DeQueue()
            mActive = False
            mScreenLocked = False

        Catch ex As Exception
            Throw New Exception("An exception occurred Stopping the Queue.", ex)
        End Try
    End Sub
    Private Sub InstallHook()
        Me.Install()
    End Sub
    Private Sub UnInstallHook()
        Me.Uninstall()
    End Sub
    ''' <summary>
    ''' Removes the hook, closes the log writer if one was opened and writes the in-memory log; only
    ''' the inner message text is kept in the rethrown exception.
    ''' </summary>
    Public Sub ShutDownQueuing()
        Try
            Me.Uninstall()
            If Not mSW Is Nothing Then
                mSW.Close()
            End If

            DumpArrayToFile()
        Catch ex As Exception
            Throw New Exception("An exception occurred in ShutDownQueuing. " & ex.Message)
        End Try
    End Sub
#End Region

#Region " Que functions"
    ''' <summary>
    ''' Drops every queued entry, consumed or not, without replaying it.
    ''' </summary>
    Public Sub ResetQueue()
        Try
            mQue.Clear()
        Catch ex As Exception
            Throw New Exception("An exception occurred in ResetQueue", ex)
        End Try
    End Sub
    Public Function QueueCount() As Integer
        Try
            Return mQue.Count
        Catch ex As Exception
            Throw New Exception("An exception occurred in Count", ex)
        End Try
    End Function
#End Region


#Region " HookInvoked "
    ''' <summary>
    ''' Called for each keyboard hook notification. A key-down becomes a KeyInfo holding scan code,
    ''' previous key state, extended flag and held modifiers; it is queued, and consumed when Active
    ''' or Dequeuing is set. Key-ups are never queued but are consumed under the same condition.
    ''' </summary>
    Private Sub KeyBoardHook_HookInvoked(ByVal sender As Object, ByVal e As HookEventArgs) Handles MyBase.HookInvoked
        Dim iKeysQueued As Integer
        Dim ki As New KeyInfo
        Try
            'Get the Hook message
            Dim hkm As New KeyInfo.HookWindowsMessage(e)
            ' From here on WParam is read as the virtual-key code and LParam as the keystroke flag
            ' word.
            ki.HookWindowMessage = hkm.AllocateHookMessage(e)
            If mLogToFile Then
                LogToArray("HookInvoked: Code " & e.hHookCode & ", wParam " & Chr(ki.HookWindowMessage.WParam.ToInt32) & _
                           ", VKey (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32) & ", lParam " & ki.HookWindowMessage.LParam.ToInt32)
                LogMessageToFile("HookInvoked: Code " & e.hHookCode & ", wParam " & Chr(ki.HookWindowMessage.WParam.ToInt32) & _
                ", VKey (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32) & ", lParam " & ki.HookWindowMessage.LParam.ToInt32)
            End If

            mLastTimeKeyPressed = Now
            Dim bitArray As New BitArray(8)

            Dim i As Integer
            Dim j As Integer
            ' Only calls whose hook code equals HC_NOREMOVE are decoded below; any other code
            ' skips to the flush, so nothing is queued or consumed for it.
            Dim ScanCode As Integer
            'GetMessage and PeekMessage can have a value of zero instead of 3, 
            'if not specifying zero, then pass one of the following constants 
            'to the nCode parameter if HC_ACTION is passed to the nCode, 
            'then wParam, and lParam MUST contain data 

            If e.hHookCode = HC_NOREMOVE Then
                With ki.HookWindowMessage
                    'The scan code, we just mask and append in the wParm, 
                    'but this is just a restriction applied qby user32.dll
                    ScanCode = .LParam.ToInt32 And &HFFFF ' 00000000000000001111111111111111

                    'We are just setting bitArray, from bit [0] to bit [7]
                    'by Bit masking [ie"And"] the lParam with the corresponding Bits
                    'last [16-23]
                    'Extended Key Flag is bit [24]
                    'Reserved [25-28]
                    'Context Code bit[29]
                    'Previous Key State, bit [30]
                    'Transition States, bit[31]
                    bitArray(0) = (.LParam.ToInt32 And &H10000) <> 0
                    bitArray(1) = (.LParam.ToInt32 And &H20000) <> 0
                    bitArray(2) = (.LParam.ToInt32 And &H40000) <> 0
                    bitArray(3) = (.LParam.ToInt32 And &H80000) <> 0
                    bitArray(4) = (.LParam.ToInt32 And &H100000) <> 0
                    bitArray(5) = (.LParam.ToInt32 And &H200000) <> 0
                    bitArray(6) = (.LParam.ToInt32 And &H400000) <> 0
                    bitArray(7) = (.LParam.ToInt32 And &H800000) <> 0

                    ' Rebuilds lParam bits 16 to 23 as a number from 0 to 255, each set bit i
                    ' adding 2^i. For example, &H1E in those bits sets bitArray(1) to bitArray(4),
                    ' giving 2 + 4 + 8 + 16 = 30.
                    j = 0
                    For i = 0 To bitArray.Length - 1 'if TRUE then sume it to j
                        If bitArray(i) Then
                            j += 2 ^ i
                        End If
                    Next
                    ki.ScanCode = j

                    'Mask the lParam by the corresponding bit[30] and perform
                    '"And" to see if it is TRUE else FALSE
                    If ((.LParam.ToInt32 And &H40000000) = 0) Then
                        ' Bit 30 clear means the key was up before this message; set means it was
                        ' already down, as on auto-repeat.
                        ki.PreviouseKeyState = KeyInfo.PreviousKeyStateEnum.UP
                    Else
                        ki.PreviouseKeyState = KeyInfo.PreviousKeyStateEnum.Down
                    End If

                    'Mask the lParam by the corresponding bit[24] and perform 
                    '"And" to see if it is TRUE else FALSE
                    If ((.LParam.ToInt32 And &H1000000) = 0) Then
                        ki.ExtenedKey = False
                    Else
                        ki.ExtenedKey = True
                    End If

                    'Mask the lParam by the corresponding bit[31] and perform 
                    '"And" to see if the Key is in Down or Up state
                    If ((.LParam.ToInt32 And &H80000000) = 0) Then
                        'Need to see if they pressed Ctrl + Esc or Ctrl+ Section key to bring up the start menu
                        If .WParam = Keys.Escape And GetAsyncKeyState(Keys.ControlKey) Then
                        ' Ctrl+NumPad0, like Ctrl+Esc above, falls into an empty branch: it is
                        ' neither queued nor consumed and reaches the application at once.
                        ElseIf .WParam = Keys.NumPad0 And GetAsyncKeyState(Keys.ControlKey) Then
                        Else
                            ' Start with no chord. Caps Lock on with a key code from 32 to 128
                            ' records ShiftKey with CapsLock True, which DeQueue's Shift branch
                            ' skips; e.g. 'a' (VK 65) typed with Caps Lock on is later replayed
                            ' with no synthetic Shift.
                            ki.KeyChords = KeyInfo.KeyChordsEnum.None
                            If Keyboard.GetCapsState Then
                                If .WParam.ToInt32 >= 32 And .WParam.ToInt32 <= 128 Then
                                    ki.CapsLock = True
                                    ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey
                                    If mLogToFile Then LogMessageToFile("Shifted")
                                End If
                            End If
                            ' Each combination test below can overwrite the chord set above it;
                            ' the last matching test wins. An entry with a real Shift held alone has
                            ' CapsLock cleared, so it replays with Shift.
                            If GetAsyncKeyState(Keys.ShiftKey) And Not GetAsyncKeyState(Keys.ControlKey) And Not GetAsyncKeyState(Keys.Menu) Then
                                If mLogToFile Then LogMessageToFile("Enque Shift Key is Down: " & Chr(ki.HookWindowMessage.WParam.ToInt32))
                                ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey
                                ki.CapsLock = False
                            End If
                            ' The chord tests read the live key state through GetAsyncKeyState at
                            ' hook time, and each single-modifier test requires the other two
                            ' modifiers to be up.
                            If GetAsyncKeyState(Keys.ControlKey) And Not GetAsyncKeyState(Keys.ShiftKey) And Not GetAsyncKeyState(Keys.Menu) Then
                                If mLogToFile Then LogMessageToFile("Enque Control Key is Down")
                                ki.KeyChords = KeyInfo.KeyChordsEnum.ControlKey
                            End If
                            If GetAsyncKeyState(Keys.Menu) And Not GetAsyncKeyState(Keys.ShiftKey) And Not GetAsyncKeyState(Keys.ControlKey) Then
                                If mLogToFile Then LogMessageToFile("Enque ALT Key is Down")
                                ki.KeyChords = KeyInfo.KeyChordsEnum.AltKey
                            End If
                            ' Shift and Ctrl held without Alt: the Shift-only and Ctrl-only tests
                            ' above both fail because each needs the other key up, so this one
                            ' alone sets the chord.
                            If GetAsyncKeyState(Keys.ShiftKey) And GetAsyncKeyState(Keys.ControlKey) And Not GetAsyncKeyState(Keys.Menu) Then
                                If mLogToFile Then LogMessageToFile("Enque Shift + Control is down")
                                ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKey
                            End If

                            If GetAsyncKeyState(Keys.ControlKey) And GetAsyncKeyState(Keys.Menu) And Not GetAsyncKeyState(Keys.ShiftKey) Then
                                If mLogToFile Then LogMessageToFile("Enque Control + Alt is down")
                                ki.KeyChords = KeyInfo.KeyChordsEnum.ControlKeyAndAltKey
                            End If
                            ' All three modifiers held: every earlier test fails because each
                            ' needs at least one key up, so only this one applies.
                            If GetAsyncKeyState(Keys.ShiftKey) And GetAsyncKeyState(Keys.ControlKey) And GetAsyncKeyState(Keys.Menu) Then
                                If mLogToFile Then LogMessageToFile("Enque Shift + Control + Alt is down")
                                ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKeyAndAltKey
                            End If

                            ' Every key-down that reaches here is queued, even when not buffering;
                            ' such entries keep Consumed False and DeQueue discards them.
                            mQue.Enqueue(ki) 'Enqueue this event
                            'Eat the current message if queueing
                            If mActive Or mDequeuing Then
                                ' A consumed keystroke is held back from the application;
                                ' ki.Consumed marks it for replay, and mNeedToDeque makes
                                ' StopQueue pump messages before replaying.
                                e.consumed = True
                                ki.Consumed = True
                                mNeedToDeque = True
                            End If

                            'Active a bug here... when someone pressed an "ARROW" key in an open point dialog combo box then dequeued when they enter the list of months for example
                            'it pressed the down/up arrow key twice.. that would not occur on a regular form, so we have decided to BLOCK any Arrow keys
                            'entered by the user on forms with no editable fields
                            If Not mFormHasKeyableFields And TypeOf cUtils.MdiMainForm.ActiveControl Is Form And mFormIsDraderexFormBase Then
                                ' On a DraderexFormBase form with no keyable fields, while the MDI
                                ' main form's active control is itself a Form, arrow keys are
                                ' consumed but marked not Consumed, so they are neither delivered
                                ' now nor replayed by DeQueue.
                                If .WParam.ToInt32 = Keys.Down Or .WParam.ToInt32 = Keys.Up Or (.WParam.ToInt32) = Keys.Right Or .WParam.ToInt32 = Keys.Left Then
                                    If mLogToFile Then LogMessageToFile("Enque Arrow Key: " & .WParam.ToInt32)
                                    e.consumed = True
                                    ki.Consumed = False
                                End If
                            End If

                            ' This key code gets the same treatment: swallowed by the hook and
                            ' flagged so DeQueue never replays it.
                            If .WParam = 231 Then
                                e.consumed = True
                                ki.Consumed = False
                            End If
                            If mLogToFile Then
                                LogToArray("Enque(KeyDown) " & Chr(ki.HookWindowMessage.WParam.ToInt32) & ", VKey (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32) & ", Consumed: " & ki.Consumed)
                                LogMessageToFile("Enque: " & Chr(ki.HookWindowMessage.WParam.ToInt32) & ", VKey (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32) & ", Consumed: " & ki.Consumed)
                            End If
                            iKeysQueued += 1
                        End If

                    Else
                        'See if its the CAPS LOCK KEY
                        If (.WParam = Keys.CapsLock) Then
                            'Don't allow the CAPSLOCK KEY to be entered
                            If mActive Or mDequeuing Then
                                ' Key-up events are never queued. While Active or Dequeuing they
                                ' are consumed whichever key it is, so the Caps Lock test only
                                ' changes what is logged.
                                e.consumed = True
                            End If
                            If mLogToFile Then LogMessageToFile("OnHookInvoked - CAPSLOCK")
                        Else
                            If mActive Or mDequeuing Then
                                e.consumed = True
                            End If
                        End If
                    End If
                End With
            End If
            ' The writer exists only when logging is on, so the flush is guarded.
            If mLogToFile Then mSW.Flush()
        Catch ex As Exception
            ' Errors are reported in a message box rather than rethrown, so they do not leave the
            ' hook callback.
            MessageBox.Show("an error occurred - " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    'This function accepts the integer parameters(the virtual key) 
    'and passes it to the API function named GetAsyncKeyState. The 
    'GetAsyncKeyState returns a 16 bit integer value, its sign bit is 
    'Zero if the Key is not pressed, otherwise, its set to 1. 
    'So to determine if the Key is pressed, we simply mask the returned 
    'value with the hexadecimal value of &H8000 ([0] 1000000000000000), 
    'That is what we have done in the function below. 
    Private Function GetAsyncKeyState(ByVal VirtualKey As Integer) As Boolean

        Try
            ' Called with Keys.ShiftKey, Keys.ControlKey and Keys.Menu (Alt); it reports the
            ' physical state when the hook runs, not the state stored with the message.
            Return (Win32.GetAsyncKeyState(VirtualKey) And &H8000) <> 0

        Catch ex As Exception
            Throw New Exception("An Exception occurred in GetAsyncKeyState", ex)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Appends a timestamped line to the Dequeued_ log; it does nothing unless logging is on, which
    ''' keeps it away from the writer when none was opened.
    ''' </summary>
    Public Sub LogMessageToFile(ByVal Message As String)
        If mLogToFile Then
            mSW.WriteLine(Format(Now(), "hh:mm:ss:ffff > ") & Message)
        End If
    End Sub
    Public Sub LogToArray(ByVal Message As String)
        If mLogToFile Then
            ' When every slot is filled the array grows by 2000: with 2001 slots full,
            ' mLogArrayIdx is 2001, and ReDim Preserve to bound 4001 gives 4002 slots, keeping the
            ' old lines.
            If mLogArrayIdx = mLogArray.GetLength(0) Then
                ReDim Preserve mLogArray(mLogArrayIdx + 2000)
            End If
            mLogArray(mLogArrayIdx) = Format(Now(), "hh:mm:ss:ffff > ") & Message
            mLogArrayIdx += 1
        End If

    End Sub
    ''' <summary>
    ''' Writes the in-memory log lines to LogFromArray.txt, replacing any earlier copy and skipping
    ''' empty entries; only slots below mLogArrayIdx are read, and LogToArray filled all of them.
    ''' </summary>
    Public Sub DumpArrayToFile()
        Dim sw As StreamWriter
        Dim i As Integer
        Try
            If mLogToFile Then
                sw = New StreamWriter(Application.StartupPath & "\LogFromArray.txt")
                For i = 0 To mLogArrayIdx - 1
                    If mLogArray(i).Length > 0 Then
                        sw.WriteLine(mLogArray(i))
                    End If
                Next
                sw.Close()
            End If
        Catch ex As Exception
            MessageBox.Show("an exception occurred in DumpArrayToFile " & ex.Message)
        End Try

    End Sub

#Region " DeQueue"
    ''' <summary>
    ''' Replays queued keystrokes through SendKeyboardKey in queue order. Entries not marked
    ''' Consumed were delivered when typed and are discarded; consumed ones are sent with any
    ''' recorded modifiers pressed before the key and released after it in reverse order. Replay
    ''' stops early after an Enter that is not first, after an F1 to F12 key, or after an Up or Down
    ''' arrow aimed at a draderexGrid, leaving later entries queued.
    ''' </summary>
    Private Sub DeQueue()
        Try
            ' Keeps the hook consuming keystrokes while replay runs; it is reset in Finally.
            mDequeuing = True
            Dim bTossKey As Boolean
            Dim i As Integer
            Dim ki As KeyInfo
            ' The upper bound is fixed from the count at entry and each pass dequeues exactly one
            ' entry, so the loop handles only what was queued before it started.
            For i = 0 To mQue.Count - 1
                ki = CType(mQue.Dequeue, KeyInfo)
                If ki.Consumed Then
                    ' bTossKey stays True only for entries that reach the final plain Else branch:
                    ' every chord branch and the leading Enter clear it, and the early-exit
                    ' branches leave the loop before the check below.
                    bTossKey = True
                    ' Shift chords recorded only because Caps Lock was on carry CapsLock True and
                    ' skip this branch; they match no later chord test either, so they are sent as
                    ' plain keys.
                    If ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKey And Not ki.CapsLock Then
                        If mLogToFile Then LogMessageToFile("Deque Shift key Down")
                        ' The modifier goes down first, then the key is sent down (UNICODE flag)
                        ' and up (KEYUP flag), then the modifier is released, so the target sees a
                        ' complete Shift+key stroke.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)

                        If mLogToFile Then LogMessageToFile("Deque Key: " & Chr(ki.HookWindowMessage.WParam.ToInt32))
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)
                        If mLogToFile Then LogMessageToFile("Deque Shift key Up")
                        bTossKey = False
                        mDeQueuedCount += 1
                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.ControlKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        If mLogToFile Then LogMessageToFile("Deque Control key Up")
                        bTossKey = False
                        mDeQueuedCount += 1
                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.AltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        If mLogToFile Then LogMessageToFile("Deque Alt key Up")
                        bTossKey = False
                        mDeQueuedCount += 1

                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKey Then
                        ' Two modifiers are pressed in the order Shift then Ctrl, and released in
                        ' reverse after the key.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)
                        If mLogToFile Then LogMessageToFile("Deque Shift and Control key Up")
                        bTossKey = False
                        mDeQueuedCount += 1

                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)
                        If mLogToFile Then LogMessageToFile("Deque Shift and Alt key Up")
                        bTossKey = False
                        mDeQueuedCount += 1

                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.ShiftKeyAndControlKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ShiftKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ShiftKey)
                        If mLogToFile Then LogMessageToFile("Deque Shift and Control and Alt key Up")
                        bTossKey = False
                        mDeQueuedCount += 1

                    ElseIf ki.KeyChords = KeyInfo.KeyChordsEnum.ControlKeyAndAltKey Then
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.ControlKey)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.Menu)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, Keys.ControlKey)
                        If mLogToFile Then LogMessageToFile("Deque Control and Alt key Up")
                        bTossKey = False
                        mDeQueuedCount += 1

                    ElseIf i = 0 And ki.HookWindowMessage.WParam = 13 Then
                        ' An Enter that is the first entry taken (i = 0, counting unconsumed
                        ' entries too) is dropped rather than sent, and the loop goes on with the
                        ' next entry.
                        bTossKey = False
                        If mLogToFile Then LogMessageToFile("Tossing Enter Key")
                        mTossedFirstEnterKey = True
                    ElseIf i > 0 And ki.HookWindowMessage.WParam = 13 Then
                        ' A later Enter is replayed and ends the loop; the entries behind it stay
                        ' in mQue for a later DeQueue or ResetQueue.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        If mLogToFile Then LogMessageToFile("Dequeued - Exiting on Enter key")
                        mDeQueuedCount += 1
                        Exit For
                    ElseIf ki.HookWindowMessage.WParam.ToInt32 >= Keys.F1 And ki.HookWindowMessage.WParam.ToInt32 <= Keys.F12 Then 'This condition must be before the next one, if they 
                        'pressed a FKey like F2, F4, or F5, etc, then we want them to appear on the other form
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        ' F1 to F12 are replayed and end the loop the same way; this test comes
                        ' before the arrow tests and the plain branch, so an F-key is never sent
                        ' as an ordinary key with replay carrying on past it.
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        If mLogToFile Then LogMessageToFile("Dequeued - Exiting on Fkey: " & Chr(ki.HookWindowMessage.WParam.ToInt32))
                        mDeQueuedCount += 1
                        Exit For
                    ElseIf ki.HookWindowMessage.WParam.ToInt32 = Keys.Down AndAlso
                        Not mActiveControl Is Nothing AndAlso
                        mActiveControl.GetType.Name = "draderexGrid" Then ' An Arrow Key, see if we are in a grid, the grid expects an extended key
                        ' A Down arrow aimed at a control whose type name is exactly draderexGrid
                        ' is sent with the EXTENDEDKEY flag instead of UNICODE, and the loop ends.
                        ' In any other control it reaches the plain branch and replay continues.
                        SendKeyboardKey(NativeInput.KEYEVENTF.EXTENDEDKEY, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        If mLogToFile Then LogMessageToFile("Dequeued - Exiting on Down Arrow: " & Chr(ki.HookWindowMessage.WParam.ToInt32))
                        mDeQueuedCount += 1
                        Exit For
                    ElseIf ki.HookWindowMessage.WParam.ToInt32 = Keys.Up AndAlso
                        Not mActiveControl Is Nothing AndAlso
                        mActiveControl.GetType.Name = "draderexGrid" Then ' An Arrow Key, see if we are in a grid, the grid expects an extended key
                        ' Up arrow, handled the same way as Down above.
                        SendKeyboardKey(NativeInput.KEYEVENTF.EXTENDEDKEY, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        If mLogToFile Then LogMessageToFile("Dequeued - Exiting on Up Arrow: " & Chr(ki.HookWindowMessage.WParam.ToInt32))
                        mDeQueuedCount += 1
                        Exit For
                    Else
                        ' Any other consumed key: press and release with no modifiers, and the
                        ' loop continues.
                        SendKeyboardKey(NativeInput.KEYEVENTF.UNICODE, ki.HookWindowMessage.WParam)
                        SendKeyboardKey(NativeInput.KEYEVENTF.KEYUP, ki.HookWindowMessage.WParam)
                        mDeQueuedCount += 1
                    End If

                    If bTossKey Then
                        mLastCharDequeued = Chr(ki.HookWindowMessage.WParam)
                        If mLogToFile Then
                            LogToArray("Dequeued: " & Chr(ki.HookWindowMessage.WParam) & ", Virtual Key (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32))
                            LogMessageToFile("Dequeued: " & Chr(ki.HookWindowMessage.WParam) & ", Virtual Key (hex): " & Hex(ki.HookWindowMessage.WParam.ToInt32))
                        End If
                    End If
                    ' Updated for every consumed entry that does not end the loop, the dropped
                    ' leading Enter included.
                    mKeyDequeued = Chr(ki.HookWindowMessage.WParam.ToInt32)
                End If
            Next
            If mLogToFile Then mSW.Flush()
        Catch ex As Exception
            ' A failure mid-replay drops everything still queued so none of it is replayed later,
            ' and the error is reported instead of rethrown.
            mQue.Clear()
            GarreFen.GarreFenDlg.ShowError("Exception occurred in DeQueue", ex)
        Finally
            ' Runs on success, exception or Exit For, so the hook stops consuming on behalf of
            ' replay, and StopQueue skips its message pump until a new key is consumed.
            mDequeuing = False
            mNeedToDeque = False

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sends one keyboard event through SendInput with the given flags for the given virtual key;
    ''' DeQueue always pairs a down event with a KEYUP event for the same key.
    ''' </summary>
    Public Sub SendKeyboardKey(ByVal flags As NativeInput.KEYEVENTF, ByVal key As Keys)
        Try
            Dim size As Integer
            Dim input As New NativeInput.INPUT
            Dim ki As New NativeInput.KEYBDINPUT

            input.dwType = NativeInput.InputType.Keyboard
            input.ki = ki

            Try
                ' wVk is set only for key codes up to 255, which fit in Int16; a larger Keys
                ' value, such as one carrying modifier bits like Keys.Shift, leaves wVk at 0.
                If key <= 255 Then
                    input.ki.wVk = Convert.ToInt16(CInt(key))
                End If
            Catch ex As Exception
                Throw New Exception("Can't convert to Int16 Key: " & key)
            End Try

            ' Scan code, time and extra info are zeroed; only wVk and dwFlags carry data for this
            ' event.
            input.ki.wScan = 0
            input.ki.time = 0
            input.ki.dwFlags = flags
            input.ki.dwExtraInfo = IntPtr.Zero

            ' SendInput's size argument must be the marshalled size of one INPUT structure.
            size = Marshal.SizeOf(GetType(NativeInput.INPUT))

            Dim result As Integer
            result = NativeInput.SendInput(1, input, size)
        Catch ex As Exception
            Throw New Exception("An exception occurred in SendKeyboardKey.", ex)
        End Try

    End Sub

End Class
