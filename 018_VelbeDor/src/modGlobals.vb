''' <summary>
''' Holds program-wide constants and flags, and switches the text caret between insert and overtype
''' shapes through user32 calls. SetDynamicStatusBoxes is the entry point: when gUseInsertKey is on,
''' it polls the Insert key through CheckInsertKey, which rewrites the shared gInsertMode, and only
''' if that flag changed does it rebuild the caret on the form's active TextBox through BuildCaret.
''' Each routine logs entry and exit when cEnvironment.gTraceEnabled is set and reports exceptions
''' through GarreFenDlg.ShowError instead of rethrowing.
''' </summary>
Module modGlobals

    'Advanced Environment Constants
    Public Const DRADEREXKey As String = "DRADEREX"
    Public Const VK_CAPITAL As Short = &H14      'CAPS LOCK key
    Public Const VK_INSERT As Short = &H2D       'INS key
    Public Const MAX_COMPUTERNAME_LENGTH As Short = 15

    ''' <summary>
    ''' Indexes for GetSysColor in the Windows system-colour numbering; the list is not in value
    ''' order, with COLOR_INFOTEXT at 23 and COLOR_INFOBK at 24.
    ''' </summary>
    Public Const COLOR_SCROLLBAR As Short = 0
    Public Const COLOR_BACKGROUND As Short = 1
    Public Const COLOR_ACTIVECAPTION As Short = 2
    Public Const COLOR_INACTIVECAPTION As Short = 3
    Public Const COLOR_MENU As Short = 4
    Public Const COLOR_WINDOW As Short = 5
    Public Const COLOR_WINDOWFRAME As Short = 6
    Public Const COLOR_MENUTEXT As Short = 7
    Public Const COLOR_WINDOWTEXT As Short = 8
    Public Const COLOR_CAPTIONTEXT As Short = 9
    Public Const COLOR_ACTIVEBORDER As Short = 10
    Public Const COLOR_INACTIVEBORDER As Short = 11
    Public Const COLOR_APPWORKSPACE As Short = 12
    Public Const COLOR_HIGHLIGHT As Short = 13
    Public Const COLOR_HIGHLIGHTTEXT As Short = 14
    Public Const COLOR_BTNFACE As Short = 15
    Public Const COLOR_BTNSHADOW As Short = 16
    Public Const COLOR_GRAYTEXT As Short = 17
    Public Const COLOR_BTNTEXT As Short = 18
    Public Const COLOR_INACTIVECAPTIONTEXT As Short = 19
    Public Const COLOR_BTNHIGHLIGHT As Short = 20
    Public Const COLOR_3DDKSHADOW As Short = 21
    Public Const COLOR_3DLIGHT As Short = 22
    Public Const COLOR_INFOBK As Short = 24
    Public Const COLOR_INFOTEXT As Short = 23

    Public gColorNewColor As Integer
    ''' <summary>
    ''' Within this module it is written only by CheckInsertKey and read by BuildCaret to choose the
    ''' caret width.
    ''' </summary>
    Public gInsertMode As Boolean
    ''' <summary>
    ''' When False, SetDynamicStatusBoxes skips the key check entirely and leaves gInsertMode as it
    ''' was.
    ''' </summary>
    Public gUseInsertKey As Boolean

    Public gSelectText As Boolean   'Select all text in a field when you focus on it.
    Public gMaxCharTab As Boolean   'Automatically tab to next field after max chars are entered.
    Public gArrowTab As Boolean 'Allow the user to use the arrow (up and down) keys to navigate between components.

    ''' <summary>
    ''' These declarations take window handles as Integer, so callers pass Handle.ToInt32().
    ''' </summary>
    Public Declare Function CreateCaret Lib "user32" _
                    (ByVal hWnd As Integer, ByVal hBitmap As Integer, _
                        ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    Public Declare Function ShowCaret Lib "user32" (ByVal hWnd As Integer) As Integer

    ''' <summary>
    ''' Returns a Short whose low bit shows a toggle key's on state and whose high bit, making the
    ''' value negative, shows the key held down.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    Public Declare Function GetSysColor Lib "user32" (ByVal nIndex As Integer) As Integer

    'Create and display block cursor
    'SET THE INTERVAL EQUAL TO THE HEIGHT OF A MEDIUM CHARACTER OF THE
    'FIELD'S FONT
    Public Sub BuildCaret(ByVal crntField As System.Windows.Forms.TextBox)

        Dim textHeight As Integer

        Try

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("In modGlobals:BuildCaret")

            ' Uses the control's full Height rather than any font measurement, so the caret spans
            ' the whole box.
            textHeight = crntField.Height

            If gInsertMode Then
                ' hBitmap 0 gives a solid caret; in insert mode it is a one-pixel-wide line at
                ' full height.
                CreateCaret(crntField.Handle.ToInt32(), 0, 1, textHeight)
                ' CreateCaret replaces the window's previous caret and leaves the new one hidden,
                ' so ShowCaret has to follow each creation.
                ShowCaret(crntField.Handle.ToInt32())
            Else
                ' Overtype shows a block half as wide as it is tall; / yields a Double that CShort
                ' rounds to even, so Height 20 gives width 10, 21 gives 10, and 23 gives 12.
                CreateCaret(crntField.Handle.ToInt32(), 0, CShort(textHeight / 2), textHeight)
                ShowCaret(crntField.Handle.ToInt32())
            End If

        Catch ex As Exception

            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Environment.Globals.BuildCaret.", ex)

        Finally

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("Leave modGlobals:BuildCaret")

        End Try

    End Sub


    'Retrieve and display the insert key value
    Public Sub SetDynamicStatusBoxes(ByVal frm As Object)

        ' frm is Object, so ActiveControl below is resolved at run time; an argument lacking that
        ' member raises an exception that the Catch reports.
        Dim prevInsertSetting As Boolean

        Try

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("In modGlobals:SetDynamicStatusBoxes")

            If gUseInsertKey Then

                ' Snapshot taken before polling so the caret is rebuilt only on an actual change,
                ' not on every call.
                prevInsertSetting = gInsertMode
                CheckInsertKey()

                If gInsertMode <> prevInsertSetting Then

                    ' With any other active control the caret is left alone, though gInsertMode
                    ' has already been updated.
                    If TypeOf frm.ActiveControl Is System.Windows.Forms.TextBox Then
                        BuildCaret(CType(frm.ActiveControl, System.Windows.Forms.TextBox))
                    End If

                End If

            End If

        Catch ex As Exception

            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Environment.Globals.SetDynamicStatusBoxes.", ex)

        Finally

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("Leave modGlobals:SetDynamicStatusBoxes")

        End Try

    End Sub

    ' If the insert key is on will set gInsertmode equal to False.
    Private Sub CheckInsertKey()

        Try

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("In modGlobals:CheckInsertKey")

            ' GetKeyState gives 0 only when Insert is neither toggled on nor held, and that counts
            ' as insert mode; a toggled key returns 1 and a held key a negative value, both
            ' selecting overtype.
            If GetKeyState(VK_INSERT) = 0 Then
                gInsertMode = True
            Else
                gInsertMode = False
            End If

        Catch ex As Exception

            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Environment.Globals.CheckInsertKey.", ex)

        Finally

            If (cEnvironment.gTraceEnabled = True) Then Draderex.Utils.GarreFenDlg.LogMessage("Leave modGlobals:CheckInsertKey")

        End Try

    End Sub


End Module
