Imports System.Windows.Forms

''' <summary>
''' MDI Parent Form
''' </summary>
Public Class DalreLix : Inherits Form

    Public Delegate Sub WmShellProcDoneEventHandler(ByVal ItemId As Integer)

    Public Delegate Sub WmFileProcDoneEventHandler(ByVal ItemId As Integer)

    Public Delegate Sub WmWindowBeforeStateChangeEventHandler(ByVal NewState As Integer)

    Public Delegate Sub WmWindowStateChangeEventHandler(ByVal NewState As Integer)

    Public Delegate Sub WmDisplayChangeEventHandler()

    Public Delegate Sub WmAppClosingEventHandler()

    Public Delegate Sub WmQueryEndSessionEventHandler()

    ''' <summary>
    ''' Shell process has ended
    ''' </summary>
    Public Event WmShellProcDone As WmShellProcDoneEventHandler

    ''' <summary>
    ''' File process has ended
    ''' </summary>
    Public Event WmFileProcDone As WmFileProcDoneEventHandler

    ''' <summary>
    ''' The window's state has been changed but not yet performed
    ''' </summary>
    Public Event WmWindowBeforeStateChange As WmWindowBeforeStateChangeEventHandler

    ''' <summary>
    ''' A window's state has been successfully changed
    ''' </summary>
    Public Event WmWindowStateChange As WmWindowStateChangeEventHandler

    ''' <summary>
    ''' DisplaySettings have changed
    ''' </summary>
    Public Event WmDisplayChange As WmDisplayChangeEventHandler

    ''' <summary>
    ''' Closing the application
    ''' </summary>
    Public Event WmAppClosing As WmAppClosingEventHandler

    ''' <summary>
    ''' Query to end session
    ''' </summary>
    Public Event WmQueryEndSession As WmQueryEndSessionEventHandler

    ''' <summary>
    ''' MDI Parent Window MessageHandler
    ''' </summary>
    ''' <param name="m"></param>
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Const WS_DISABLED As UInt32 = &H8000000
        Const WM_APPCOMMAND As Int32 = &H319
        Const WM_WINDOWPOSCHANGED As Int32 = &H47
        Const WM_DISPLAYCHANGE As Int32 = &H7E
        Const WM_CLOSE As Int32 = &H10
        Const WM_QUERYENDSESSION As Int32 = &H11
        Const WM_SYSCOMMAND As Int32 = &H112
        Const WM_USER As Int32 = &H400
        ' &H40A (1034); WM_FILE is &H40B (1035). For both, WParam carries the item id.
        Const WM_SHELL As Int32 = (WM_USER + 10)
        Const WM_FILE As Int32 = (WM_USER + 11)
        Const SC_MINIMIZE As Int32 = &HF020
        Const SC_MAXIMIZE As Int32 = &HF030
        Const SC_RESTORE As Int32 = &HF120

        ' Stays False for every handled message except WM_QUERYENDSESSION, so WM_SHELL, WM_FILE,
        ' WM_CLOSE and WM_APPCOMMAND never reach the base handler and get no default
        ' processing.
        Dim bCallBaseWndProc As Boolean

        Try

            Select Case m.Msg

                Case WM_SHELL

                    RaiseEvent WmShellProcDone(m.WParam.ToInt32)

                Case WM_FILE

                    RaiseEvent WmFileProcDone(m.WParam.ToInt32)

                Case WM_SYSCOMMAND

                    ' The low four bits are used by the system, so they are masked off before
                    ' matching the command values.
                    Select Case (m.WParam.ToInt32 And &HFFF0)

                        Case SC_MINIMIZE

                            ' NewState is the SC_ command code, e.g. &HF020 (61472) for minimize,
                            ' not a FormWindowState.
                            RaiseEvent WmWindowBeforeStateChange(m.WParam.ToInt32 And &HFFF0)

                            ' The base call sits between the two events so handlers see the state
                            ' before and after it; the flag stays False so the base runs only
                            ' once.
                            MyBase.WndProc(m)

                            RaiseEvent WmWindowStateChange(m.WParam.ToInt32 And &HFFF0)

                        Case SC_MAXIMIZE

                            RaiseEvent WmWindowBeforeStateChange(m.WParam.ToInt32 And &HFFF0)

                            MyBase.WndProc(m)

                            RaiseEvent WmWindowStateChange(m.WParam.ToInt32 And &HFFF0)

                        Case SC_RESTORE

                            RaiseEvent WmWindowBeforeStateChange(m.WParam.ToInt32 And &HFFF0)

                            MyBase.WndProc(m)

                            RaiseEvent WmWindowStateChange(m.WParam.ToInt32 And &HFFF0)

                        Case Else

                            bCallBaseWndProc = True

                    End Select

                Case WM_CLOSE

                    RaiseEvent WmAppClosing()

                Case WM_QUERYENDSESSION

                    RaiseEvent WmQueryEndSession()

                    bCallBaseWndProc = True

                Case WM_APPCOMMAND

                    ' Only these two exact LParam values send keys; any other app command is
                    ' dropped.
                    If m.LParam = CType(-2147418112L, IntPtr) Then

                        System.Windows.Forms.SendKeys.Send("{ESCAPE}")

                    ElseIf m.LParam = CType(-2147352576L, IntPtr) Then

                        System.Windows.Forms.SendKeys.Send("{ENTER}")

                    End If

                Case Else

                    bCallBaseWndProc = True

            End Select

        Catch ex As Exception

            Throw

        Finally

            ' Exceptions from event handlers are passed on above, and the base call still runs
            ' here when flagged.
            Try

                If bCallBaseWndProc = True Then

                    MyBase.WndProc(m)

                End If

            Catch e As Exception
                Throw
            End Try

        End Try

    End Sub

    Protected Overrides Sub OnNotifyMessage(m As Message)

        MyBase.OnNotifyMessage(m)

        ' Called only when the EnableNotifyMessage style is set; 126 equals WM_DISPLAYCHANGE
        ' (&H7E).
        If (m.Msg = 126) Then

            RaiseEvent WmDisplayChange()

        End If

    End Sub

End Class
