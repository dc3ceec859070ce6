' Shapes the text caret to show insert versus overwrite mode by reading the Insert key through the
' Win32 user32 API. SetDynamicStatusBoxes is the entry point. When gUseInsertKey is set, it saves
' gInsertMode, refreshes it through CheckInsertKey, and calls BuildCaret on the form's active
' TextBox only if the mode changed. BuildCaret reads the shared gInsertMode to choose a thin or
' wide caret. Errors are shown through GarreFenDlg.ShowError instead of being thrown, and entry
' and exit are logged when cEnvironment.gTraceEnabled is set.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors

Module modGlobals
    
    ''' <summary>
    ''' Shared state: CheckInsertKey writes it and BuildCaret reads it. It stays at its default
    ''' False until CheckInsertKey first runs.
    ''' </summary>
    Public gInsertMode As Boolean
    ''' <summary>
    ''' When this is False, SetDynamicStatusBoxes does nothing, so gInsertMode is never refreshed
    ''' and the caret is never rebuilt.
    ''' </summary>
    Public gUseInsertKey As Boolean
    Public gSelectText As Boolean
    Public gMaxCharTab As Boolean
    Public gArrowTab As Boolean
    Public gColorNewColor As Integer

    ' API constants for getkeystate
    Public Const VK_CAPITAL As Short = &H14s     ' CAPS LOCK key
    Public Const VK_INSERT As Short = &H2Ds      ' INS LOCK key
    Public Const MAX_COMPUTERNAME_LENGTH As Short = 15

    ' API constants for getsyscolor
    Public Const COLOR_SCROLLBAR As Short = &H0s
    Public Const COLOR_BACKGROUND As Short = &H1s
    Public Const COLOR_ACTIVECAPTION As Short = &H2s
    Public Const COLOR_INACTIVECAPTION As Short = &H3s
    Public Const COLOR_MENU As Short = &H4s
    Public Const COLOR_WINDOW As Short = &H5s
    Public Const COLOR_WINDOWFRAME As Short = &H6s
    Public Const COLOR_MENUTEXT As Short = &H7s
    Public Const COLOR_WINDOWTEXT As Short = &H8s
    Public Const COLOR_CAPTIONTEXT As Short = &H9s
    Public Const COLOR_ACTIVEBORDER As Short = &HAs
    Public Const COLOR_INACTIVEBORDER As Short = &HBs
    Public Const COLOR_APPWORKSPACE As Short = &HCs
    Public Const COLOR_HIGHLIGHT As Short = &HDs
    Public Const COLOR_HIGHLIGHTTEXT As Short = &HEs
    Public Const COLOR_BTNFACE As Short = &HFs
    Public Const COLOR_BTNSHADOW As Short = &H10s
    Public Const COLOR_GRAYTEXT As Short = &H11s
    Public Const COLOR_BTNTEXT As Short = &H12s
    Public Const COLOR_INACTIVECAPTIONTEXT As Short = &H13s
    Public Const COLOR_BTNHIGHLIGHT As Short = &H14s
    Public Const COLOR_3DDKSHADOW As Short = &H15s
    Public Const COLOR_3DLIGHT As Short = &H16s
    Public Const COLOR_INFOTEXT As Short = &H17s
    Public Const COLOR_INFOBK As Short = &H18s

    ' API functions for getkeystates
    Public Declare Function CreateCaret Lib "user32" (ByVal hWnd As Integer, ByVal hBitmap As Integer, _
                                                      ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Public Declare Function ShowCaret Lib "user32" (ByVal hWnd As Integer) As Integer

    ''' <summary>
    ''' In the Short this returns, the low-order bit shows the toggle state and the high-order bit
    ''' shows whether the key is down.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short
    Public Declare Function GetSysColor Lib "user32" (ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' A new caret replaces the current one for the control's thread. A new caret starts hidden, so
    ''' ShowCaret is called in both branches.
    ''' </summary>
    Public Sub BuildCaret(ByVal crntField As TextBox)
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In modGlobals:BuildCaret")

            Dim lngTextHeight As Integer
            lngTextHeight = crntField.Height
            ' In insert mode the caret is 1 pixel wide. Otherwise it is half the control's height,
            ' and CShort rounds half to even: a height of 20 gives width 10, 21 gives 10 (from
            ' 10.5), and 23 gives 12 (from 11.5).
            If gInsertMode = True Then
                ' Set a thin caret
                CreateCaret(crntField.Handle.ToInt32, 0, 1, lngTextHeight)
                ShowCaret(crntField.Handle.ToInt32)
            Else
                ' Set a solid caret
                CreateCaret(crntField.Handle.ToInt32, 0, CShort(lngTextHeight / 2), lngTextHeight)
                ShowCaret(crntField.Handle.ToInt32)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Globals.BuildCaret.", ex)

        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave modGlobals:BuildCaret")
        End Try

    End Sub

    ''' <summary>
    ''' frm is declared As Object, so ActiveControl is resolved at run time. A form without that
    ''' member raises an exception, which the Catch block shows.
    ''' </summary>
    Public Sub SetDynamicStatusBoxes(ByVal frm As Object)
        Try
            Dim blnInsertMode As Boolean
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In modGlobals:SetDynamicStatusBoxes")
            If gUseInsertKey Then
                ' Remember insertmode
                blnInsertMode = gInsertMode
                'Get insert key- mode (on/off)
                CheckInsertKey()
                ' Test if insertmode has changed
                If gInsertMode <> blnInsertMode Then
                    ' The caret is rebuilt only when the mode changed and the focused control is a
                    ' TextBox, so other controls keep their current caret.
                    If TypeOf (frm.ActiveControl) Is TextBox Then
                        BuildCaret(DirectCast(frm.ActiveControl, TextBox))
                    End If
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Globals.SetDynamicStatusBoxes.", ex)

        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave modGlobals:SetDynamicStatusBoxes")
        End Try

    End Sub

    ''' <summary>
    ''' This runs only from SetDynamicStatusBoxes, which relies on it to update gInsertMode before
    ''' the comparison.
    ''' </summary>
    Private Sub CheckInsertKey()
        Try
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("In modGlobals:CheckInsertKey")
            'Get insert key- mode (on/off)
            If GetKeyState(VK_INSERT) = 0 Then
                gInsertMode = True
            Else
                gInsertMode = False
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.Globals.CheckInsertKey.", ex)

        Finally
            If cEnvironment.gTraceEnabled Then GarreFenDlg.LogMessage("Leave modGlobals:CheckInsertKey")
        End Try

    End Sub

End Module
