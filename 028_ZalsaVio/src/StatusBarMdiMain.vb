' Provides the status bar for the main MDI window. It has a start button that opens a start menu,
' an editable command combo whose choice is raised as an upper-case string through the Command
' event, and a row of status fields laid out from the right edge: keyboard icon, flashing status
' text, write-lock icon, insert mode, network bytes box, company, user, date and time. Every size
' is a multiple of the menu font's character cell, so nothing is laid out until the font-change
' handler supplies CharWidth. Four timers share the work: a one-second clock, a status-text
' flasher, a tooltip hider and a 100 ms timer that turns a dropdown pick into a command.
Imports DevExpress.XtraEditors
Imports Draderex.Utils
Imports ams.utils.Common

''' <summary>
''' The constructor builds the fields, and the properties, timers and combo handlers then update
''' them in place. ResizeStatusBar is the one routine that positions everything, and it runs again
''' whenever visibility, font or size changes.
''' </summary>
Public Class StatusBarMdiMain
    Inherits System.Windows.Forms.StatusBar

    'Command bar menu option item
    Public Class MenuOpt
        Private mMenuDescription As String = ""
        Private mMenuOption As String = ""
        Public Property MenuDescription As String
            Get
                Return mMenuDescription
            End Get
            Set(value As String)
                mMenuDescription = value
            End Set
        End Property
        Public Property MenuOption As String
            Get
                Return mMenuOption
            End Get
            Set(value As String)
                mMenuOption = value
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return mMenuDescription
        End Function
    End Class

#Region "Class scoped controls"
    Private mSM As StartMenuEx
#End Region

#Region "StatusBarMdiMain events surrounding tbCommandBar and cboCommandBar"
    Private WithEvents mUpdateDateAndTimeTimer As New Timer
    Private WithEvents mShowBytesToolTipTimerUntil As New Timer
    ''' <summary>
    ''' CharWidth and CharHeight are the layout unit for ResizeStatusBar. They stay zero until
    ''' cUtils_OnMenuFontIndexChange runs, and while they are zero all resizing is skipped.
    ''' </summary>
    Private CharWidth As Single, CharHeight As Single
    ''' <summary>
    ''' Set by KeyDown when it consumed Enter, so the following KeyPress for the same key is also
    ''' marked handled and the combo does not act on it again.
    ''' </summary>
    Private KeyEventHandled As Boolean
    Private WithEvents mLabelFlashTimer As New Timer
    ''' <summary>
    ''' Phase counter for the status flash cycle. StatusText sets it to 1, and mLabelFlashTimer_Tick
    ''' cycles it through 2, 3 and back to 0.
    ''' </summary>
    Private mLabelFlashTimerTickCounter As Integer
    Public Event Command(ByVal sCommand As String)
    Public Event CommandEnterKeyUp()
    Public Event BytesProgressBoxOnStatusLineClicked()
#End Region

#Region "Status field declarations"
    Friend WithEvents pbKeyboard As New SoltaVel.draderexKeyboardIcon
    ''' <summary>
    ''' Fixed tail of the bytes-box tooltip. BytesFieldNetworkPerformanceToolTipMessage always
    ''' appends it after any extra text.
    ''' </summary>
    Private mBasicBytesToolTipMessage As String = "Click at any time for detailed network performance information." & vbCrLf & vbCrLf & "Shows number of bytes sent to/from the server."
    Private mCurrentBytesToolTipMessage As String = mBasicBytesToolTipMessage
#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Try
            ' These setters call ResizeStatusBar. At this point CharWidth is still zero, so the
            ' call only records the flags and shows the labels; the real layout waits for the font
            ' handler.
            AmsShowDate = True
            AmsShowTime = True
            'Initialize the date and time timer
            mUpdateDateAndTimeTimer.Interval = 1000
            ' The clock runs only if the control is enabled at construction time. It ticks once a
            ' second.
            mUpdateDateAndTimeTimer.Enabled = Me.Enabled
            'Performance field ToolTip
            With ToolTip1
                .SetToolTip(pbWriteLock, "Indicates if screen is Locked while waiting for the server.")
                .SetToolTip(lblStatus, "Status message")
                .SetToolTip(pbl, mCurrentBytesToolTipMessage)
                .IsBalloon = True
            End With

            'Initialize command bar dropdown
            cboCommandBar.MaxDropDownItems = 18

            'Initialize Start Menu Properly
            cmdStart.GlowColor = Color.DeepSkyBlue
            Controls.Add(pbKeyboard)
            ' The keyboard icon is added in code rather than by the designer, and its visibility
            ' is decided once, here.
            pbKeyboard.Visible = cUtils.KeyboardIconShouldBeVisible
            ' The start menu is given this status bar and the start button. The MouseDown and
            ' Click handlers below rely on its CloseSw stopwatch and its ctxStartMenu.
            mSM = New StartMenuEx(Me)
            mSM.StartButton = cmdStart

            'Add the font changer handler to the font commands changed event.
            AddHandler cUtils.OnMenuFontIndexChange, AddressOf cUtils_OnMenuFontIndexChange

        Catch ex As Exception
            ' Any construction failure is reported in a message box instead of being thrown, so
            ' the control can still be created half-initialised.
            XtraMessageBox.Show(ex.Message & vbCrLf & ex.TargetSite.Name, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Properties"
    Public Property SM As StartMenuEx
        Get
            Return mSM
        End Get
        Set(ByVal Value As StartMenuEx)
            mSM = Value
        End Set
    End Property

    Private mShowDate As Boolean
    Public Property AmsShowDate As Boolean
        Get
            Return mShowDate
        End Get
        Set(value As Boolean)
            mShowDate = value
            If value Then
                lblDate.Visible = True
            Else
                lblDate.Visible = False
            End If
            ' A hidden date gets zero width in ResizeStatusBar, so the neighbouring fields close
            ' up.
            ResizeStatusBar()
        End Set
    End Property

    Private mShowTime As Boolean
    Public Property AmsShowTime As Boolean
        Get
            Return mShowTime
        End Get
        Set(value As Boolean)
            mShowTime = value
            If value Then
                lblTime.Visible = True
            Else
                lblTime.Visible = False
            End If
            ResizeStatusBar()
        End Set
    End Property

    Private mInsertOn As Boolean
    <System.ComponentModel.Browsable(False)>
    Public Property AmsInsertOn As Boolean
        Get
            Return mInsertOn
        End Get
        Set(value As Boolean)
            mInsertOn = value
            ' Only the label text changes here; nothing else in this class reads the insert flag.
            If mInsertOn Then
                lblInsert.Text = "INS"
            Else
                lblInsert.Text = "OVR"
            End If
        End Set
    End Property

    Private mCompany As String
    <System.ComponentModel.Browsable(False)>
    Public Property AmsCompany As String
        Get
            Return mCompany
        End Get
        Set(value As String)
            mCompany = value
            lblCompany.Text = value
        End Set
    End Property

    Private mUser As String
    <System.ComponentModel.Browsable(False)>
    Public Property AmsUser As String
        Get
            Return mUser
        End Get
        Set(value As String)
            mUser = value
            lblUser.Text = value
        End Set
    End Property

    Private mWriteLock As Boolean
    <System.ComponentModel.Browsable(False)>
    Public Property AmsWriteLock As Boolean
        Get
            Return mWriteLock
        End Get
        Set(value As Boolean)
            mWriteLock = value
            ' Turning the lock on shows whatever AmsWriteLockImage holds at that moment. Changing
            ' the image later does not refresh an icon that is already showing.
            If mWriteLock Then
                pbWriteLock.Image = mWriteLockImage
            Else
                pbWriteLock.Image = Nothing
            End If
        End Set
    End Property

    Private mWriteLockImage As Image
    Public Property AmsWriteLockImage As Image
        Get
            Return mWriteLockImage
        End Get
        Set(value As Image)
            mWriteLockImage = value
        End Set
    End Property
#End Region

#Region "Resizing the status bar"
    Private Sub StatusBarMdiMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ResizeStatusBar()
    End Sub

    Public Property StatusText As String
        Get
            Return lblStatus.Text
        End Get
        Set(value As String)
            ' An empty value stops the flashing and clears the label.
            If value.Length = 0 Then
                mLabelFlashTimer.Stop()
                lblStatus.Text = ""
                lblStatus.Refresh()
            Else
                ' Only new, different text restarts the flash. Setting the same text again leaves
                ' the current cycle running. The label starts black with the counter at 1, so it
                ' is visible for two 333 ms ticks and blank for one, a cycle of about one second
                ' that repeats until the text is cleared.
                If value <> lblStatus.Text Then
                    lblStatus.Text = value
                    mLabelFlashTimer.Interval = 333
                    mLabelFlashTimer.Start()
                    lblStatus.ForeColor = Color.Black
                    mLabelFlashTimerTickCounter = 1
                    lblStatus.Refresh()
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public WriteOnly Property BytesFieldNetworkPerformanceToolTipMessage As String
        Set(value As String)
            ' For example, "Latency high" becomes "Latency high", a blank line, then the basic
            ' message. An empty value falls back to the basic message alone.
            If value.Length = 0 Then mCurrentBytesToolTipMessage = mBasicBytesToolTipMessage Else mCurrentBytesToolTipMessage = value & vbCrLf & vbCrLf & mBasicBytesToolTipMessage
            ToolTip1.SetToolTip(pbl, mCurrentBytesToolTipMessage)
        End Set
    End Property

    Public Sub ShowBytesFieldToolTip(ByVal SecondsToShowFor As Integer)
        ' SecondsToShowFor must be at least 1, because a Windows Forms Timer rejects an interval
        ' of zero. The tick handler hides the tooltip once the interval passes.
        mShowBytesToolTipTimerUntil.Interval = SecondsToShowFor * 1000
        mShowBytesToolTipTimerUntil.Start()
        Dim ToolTipLocation As Drawing.Point
        ' The tooltip is anchored at the centre of the bytes box, in that box's client
        ' coordinates.
        ToolTipLocation.X = CInt(pbl.Width / 2)
        ToolTipLocation.Y = CInt(pbl.Height / 2)
        ToolTip1.Hide(pbl)
        ToolTip1.Show("", pbl, ToolTipLocation)
        ToolTip1.Show(mCurrentBytesToolTipMessage, pbl, ToolTipLocation)
    End Sub

    <DebuggerStepThrough()>
    Private Sub mShowBytesToolTipTimer_Tick(sender As Object, e As EventArgs) Handles mShowBytesToolTipTimerUntil.Tick
        mShowBytesToolTipTimerUntil.Stop()
        ToolTip1.Hide(pbl)
    End Sub

    Private Sub cUtils_OnMenuFontIndexChange()
        'Change font info and menu command recognizer
        Dim tFI As FontInfo = FontInfoList(cUtils.MenuFontIndex)
        Font = tFI.RegFontNL
        cmdStart.Font = tFI.BoldFontNL
        CharWidth = tFI.CharSizeL.Width
        CharHeight = tFI.CharSizeL.Height
        ResizeStatusBar()
    End Sub

    Private Sub ResizeStatusBar()
        ' Without a character size, every computed width would be zero, so the whole layout waits
        ' until the font handler has run.
        If CharWidth = 0 Then Exit Sub
        ' cbWidth is the room the combo must keep before optional fields are dropped. cboWidth is
        ' the most it may grow to.
        Dim cbWidth As Integer = CInt(CharWidth * 30)
        Dim cboWidth As Integer = CInt(CharWidth * 50)
        Try
            'Get the initial space used widths, this area comes before cbo, main area what is left,
            'Constants needed
            Dim pbKeyboardWidth As Integer = CInt(CharWidth * 7)
            Dim lblStatusWidth As Integer = CInt(CharWidth * 25)
            Dim pbWriteLockWidth As Integer = CInt(CharWidth * 2.5)
            Dim lblInsertWidth As Integer = CInt(CharWidth * 6)
            Dim pblWidth As Integer = CInt(CharWidth * 20)
            Dim lblCompanyWidth As Integer = CInt(CharWidth * 10)
            Dim lblUserWidth As Integer = CInt(CharWidth * 10)
            Dim lbDateWidth As Integer
            If mShowDate Then lbDateWidth = CInt(CharWidth * 10) Else lbDateWidth = 0
            Dim lbTimeWidth As Integer
            If mShowTime Then lbTimeWidth = CInt(CharWidth * 11) Else lbTimeWidth = 0
            ' Gap between neighbouring fields. At CharWidth 8 it is CInt(2.4) = 2 pixels.
            Dim DistodAfter As Integer = CInt(CharWidth * 0.3)
            'adjust start and AMS command buttons
            Height = cboCommandBar.Height + 2
            cmdStart.Top = 2
            cmdStart.Width = CInt(CharWidth * 9)
            cboCommandBar.Top = 1
            cboCommandBar.Left = cmdStart.Right + DistodAfter
            cmdStart.Height = cboCommandBar.Height
            Dim RightMargin As Integer
            ' A maximized parent gets no right margin, and a normal window leaves 12 pixels. With
            ' no parent the margin stays 0. The parent must be a Form, or the cast throws and the
            ' error dialog is shown.
            If Parent IsNot Nothing Then
                If DirectCast(Parent, Form).WindowState = FormWindowState.Maximized Then
                    RightMargin = 0
                Else
                    RightMargin = 12
                End If
            End If
            Dim RemainingWidth As Integer
            RemainingWidth = Width - cboCommandBar.Left
            'Now go thru the fields right to left for sizing
            'Hide fields when necessary to avoid conflicts with the cboCommandBar
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth + pbWriteLockWidth + lblInsertWidth + pblWidth + lblCompanyWidth + lblUserWidth + lbDateWidth + lbTimeWidth Then lblTime.Width = 0 Else lblTime.Width = lbTimeWidth
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth + pbWriteLockWidth + lblInsertWidth + pblWidth + lblCompanyWidth + lblUserWidth + lbDateWidth Then lblDate.Width = 0 Else lblDate.Width = lbDateWidth
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth + pbWriteLockWidth + lblInsertWidth + pblWidth + lblCompanyWidth + lblUserWidth Then lblUser.Width = 0 Else lblUser.Width = lblUserWidth
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth + pbWriteLockWidth + lblInsertWidth + pblWidth + lblCompanyWidth Then lblCompany.Width = 0 Else lblCompany.Width = lblCompanyWidth
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth + pbWriteLockWidth + lblInsertWidth + pblWidth Then pbl.Width = 0 Else pbl.Width = pblWidth
            ' The status test leaves out the write-lock, insert and bytes widths. The insert,
            ' write-lock and keyboard fields below are never shrunk to zero.
            If RemainingWidth <= cbWidth + pbKeyboardWidth + lblStatusWidth Then lblStatus.Width = 0 Else lblStatus.Width = lblStatusWidth
            lblInsert.Width = lblInsertWidth
            pbWriteLock.Width = pbWriteLockWidth
            pbKeyboard.Width = pbKeyboardWidth

            'Get positioning lefts for other pieces from the right hand side
            lblTime.Left = Width - (RightMargin + lblTime.Width + DistodAfter)
            lblDate.Left = lblTime.Left - (lblDate.Width + DistodAfter)
            lblUser.Left = lblDate.Left - (lblUser.Width + DistodAfter)
            lblCompany.Left = lblUser.Left - (lblCompany.Width + DistodAfter)
            pbl.Left = lblCompany.Left - (pbl.Width + DistodAfter)
            lblInsert.Left = pbl.Left - (lblInsert.Width + DistodAfter)
            pbWriteLock.Left = lblInsert.Left - (pbWriteLock.Width + DistodAfter)
            lblStatus.Left = pbWriteLock.Left - (lblStatus.Width + DistodAfter)
            pbKeyboard.Left = lblStatus.Left - (pbKeyboard.Width + DistodAfter)

            'Set the cboCommandBar size
            Dim TotalWidth As Integer = pbKeyboard.Left - DistodAfter - cboCommandBar.Left
            If TotalWidth < 0 Then
                TotalWidth = 0
            ElseIf TotalWidth > cboWidth Then
                TotalWidth = cboWidth
            End If
            cboCommandBar.Width = TotalWidth
            'Set all vertical locations, sizes of data controls
            'and set all controls at regular size if positive fixedheight and height
            For Each ct As Control In Controls
                ' Labels and picture boxes get one text line plus 2 pixels of height and are
                ' centred vertically. The bytes box is then stretched to almost the full bar
                ' height.
                If TypeOf (ct) Is Label OrElse TypeOf (ct) Is PictureBox Then
                    ct.Height = CInt(CharHeight + 2)
                    ct.Top = CInt((Height - ct.Height) / 2)
                End If
            Next ct
            pbl.Top = 1
            pbl.Height = Height - 2
            'Extra start and ams sizing 
            cmdStart.Left = 0
            cmdStart.Height = cboCommandBar.Height
            cmdStart.BringToFront()
            cboCommandBar.Left = cmdStart.Right + DistodAfter
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ResizeStatusBar.", ex)
        Finally
            ' The bytes box is repainted even when layout failed.
            pbl.Refresh()
        End Try
    End Sub
#End Region

#Region "Fields that are supposed to change, date and time and such"

    Private crntDateTime As DateTime
    <DebuggerStepThrough()>
    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mUpdateDateAndTimeTimer.Tick
        'Update the date/time information
        Try
            'A regular Windows Forms timer is used here so the labels are updated
            'on the UI thread; the time is taken from the global system time.
            crntDateTime = cUtils.GetDateTime()

            ' For example, 5 March 2024 at 14:07 shows as "03-05-24" and "2:07 PM".
            lblDate.Text = Format(crntDateTime, "MM-dd-yy")
            lblTime.Text = Format(crntDateTime, "h:mm tt")
            lblTime.Refresh()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StatusBarMdiMain.Timer1_Tick", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Short-lived timer that delays raising Command after a pick in the open dropdown. TextChanged
    ''' or Enter can cut it short.
    ''' </summary>
    Private WithEvents UserClickedASelection As New Timer

    Private Sub cboCommandBar_DropDown(sender As Object, e As EventArgs) Handles cboCommandBar.DropDown
        Try
            ' A new dropdown cancels any pick still waiting to be raised.
            UserClickedASelection.Stop()
            If cboCommandBar.Items.Count > -1 Then
                'BS 11432
                cboCommandBar.Text = ""
                cboCommandBar.SelectedItem = Nothing
                cboCommandBar.SelectedValue = Nothing
                'End of BS 11432
                cboCommandBar.SelectedIndex = cboCommandBar.Items.Count - 1
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StatusBarMdiMain.cboCommandBar_DropDown", ex)
        End Try
    End Sub

    Private Sub cboCommandBar_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboCommandBar.SelectionChangeCommitted
        ' Only picks made in the open list start the 100 ms delay. Keyboard changes while the list
        ' is closed go through KeyDown instead.
        If cboCommandBar.DroppedDown Then
            UserClickedASelection.Interval = 100
            UserClickedASelection.Start()
        End If
    End Sub

    Private Sub cboCommandBar_TextChanged(sender As Object, e As EventArgs) Handles cboCommandBar.TextChanged
        ' If the combo's text updates while a pick is pending, the command is raised at once and
        ' the timer is stopped, so the tick does not raise it a second time.
        If UserClickedASelection.Enabled Then
            UserClickedASelection.Stop()
            RaiseEvent Command(SelectedCommandString())
        End If
    End Sub

    ''' <summary>
    ''' Raises the pending pick if no text change arrived within 100 ms.
    ''' </summary>
    Private Sub UserClickedASelection_Tick(sender As Object, e As EventArgs) Handles UserClickedASelection.Tick
            UserClickedASelection.Stop()
            RaiseEvent Command(SelectedCommandString())

    End Sub

    Private Function SelectedCommandString() As String
        Dim MnuOpt As MenuOpt = TryCast(cboCommandBar.SelectedItem, MenuOpt)
        ' Typed text that matches no item is wrapped in a temporary MenuOpt, so typed and picked
        ' commands take the same path.
        If MnuOpt Is Nothing Then
            MnuOpt = New MenuOpt
            MnuOpt.MenuOption = cboCommandBar.Text
            MnuOpt.MenuDescription = MnuOpt.MenuOption
        End If
        ' An option such as "AP •Payables" has the bullet at index 3. Substring(0,
        ' 2) gives "AP", dropping the bullet and the character before it. A bullet
        ' at index 0 keeps the whole option. Listeners always receive the command in
        ' upper case.
        Dim NdxColon As Integer = MnuOpt.MenuOption.IndexOf("•")
        If NdxColon > 0 And MnuOpt.MenuDescription.Length > 1 Then
            Return MnuOpt.MenuOption.Substring(0, NdxColon - 1).ToUpper
        End If
        Return MnuOpt.MenuOption.ToUpper
    End Function

    Private Sub cboCommandBar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboCommandBar.KeyDown
        KeyEventHandled = False
        Try
            Select Case e.KeyCode
                ' Tab is listed but does nothing here, so the default handling applies.
                Case Keys.Tab
                Case Keys.Up, Keys.Down
                    ' Arrow keys on an empty combo jump to the last item, and the key is consumed
                    ' so the combo does not move the selection again.
                    If cboCommandBar.Text.Length = 0 Then
                        'BS 11432
                        cboCommandBar.Text = ""
                        cboCommandBar.SelectedItem = Nothing
                        cboCommandBar.SelectedValue = Nothing
                        'End of BS 11432
                        cboCommandBar.SelectedIndex = cboCommandBar.Items.Count - 1
                        e.Handled = True
                    End If
                Case Keys.Enter
                    'Stop a pending dropdown selection so the Enter key
                    'is handled only once.
                    UserClickedASelection.Stop()


                    If cboCommandBar.Text.Trim.Length > 0 Then

                        'Need to set this no matter what, since if we use
                        'dropdown select, we go into this stream AFTER the KeyDown event, also,
                        'and that KeyDown event handles the GPS keys, which reset the command
                        'line, and if that is set to false after that handling, we clear the
                        'command line text instead of what is selected, here
                        KeyEventHandled = True
                        e.Handled = True
                        RaiseEvent Command(SelectedCommandString())
                    Else
                        ' Enter on blank or whitespace-only text clears the box and beeps without
                        ' raising Command.
                        cboCommandBar.Text = ""
                        KeyEventHandled = True
                        e.Handled = True
                        Beep()
                    End If
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cboCommandbar:KeyDown", ex)
        End Try
    End Sub


    Private Sub cboCommandBar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboCommandBar.KeyPress
        If KeyEventHandled Then
            ' Consumes the character from an Enter that KeyDown has already handled.
            e.Handled = True
        End If
    End Sub


    Private Sub cboCommandBar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCommandBar.Enter
    End Sub

    Private Sub StatusBarMdiMain_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        ' Focus sent to the status bar is passed straight to the command combo.
        cboCommandBar.Focus()
    End Sub


    Private Sub cboCommandBar_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboCommandBar.KeyUp
        ' Send the enter key up event so the listener can react once the enter key is released
        If e.KeyCode = Keys.Enter Then
            ' Raised separately from Command, so listeners can act once Enter is released.
            RaiseEvent CommandEnterKeyUp()
        End If

    End Sub
#End Region

#Region "Flow action"
    ' Note you need to mousedown then mouseup; a click right after the start menu closed is ignored.
    Dim IgnoreClick As Boolean
    Private Sub cmdStart_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdStart.MouseDown
        ' CloseSw is the start menu's stopwatch. A mouse-down within 50 ms of it running is taken
        ' as the same press that just closed the menu, so the next click is skipped instead of
        ' reopening it. The stopwatch is reset, so the skip happens only once.
        If mSM.CloseSw.IsRunning AndAlso mSM.CloseSw.ElapsedMilliseconds < 50 Then
            mSM.CloseSw.Reset()
            IgnoreClick = True
        Else
            IgnoreClick = False
        End If
    End Sub

    Private Sub cmdStart_Click(sender As Object, e As System.EventArgs) Handles cmdStart.Click
        ' The flag is cleared on use, so only the one click after a close is skipped.
        If IgnoreClick Then
            IgnoreClick = False
        Else
            With mSM.ctxStartMenu
                Dim cmdPos As New Point()
                cmdPos = cmdStart.PointToScreen(cmdStart.Location)
                ' The menu is shown relative to the parent, one pixel from its left. It sits with
                ' its bottom at the button's screen Y, and Top is set again afterwards to keep it
                ' there.
                .Show(Me.Parent, New Point(1, cmdPos.Y - .Height))
                .Top = cmdPos.Y - .Height
            End With
        End If
    End Sub
#End Region

#Region "Timer for flashing lblStatus"
    'Timer modes for lblStatus
    <DebuggerStepThrough()>
    Private Sub mLabelFlashTimer_Tick(sender As Object, e As EventArgs) Handles mLabelFlashTimer.Tick
        mLabelFlashTimerTickCounter += 1
        ' Tick 2 changes nothing. Tick 3 paints the text in the back colour, which hides it, and
        ' resets the counter. The next tick returns to 1 and shows the text in black again.
        Select Case mLabelFlashTimerTickCounter
            Case 1
                lblStatus.ForeColor = Color.Black
                lblStatus.Refresh()
            Case 3
                lblStatus.ForeColor = lblStatus.BackColor
                lblStatus.Refresh()
                mLabelFlashTimerTickCounter = 0
        End Select
    End Sub
#End Region

#Region "commandbar handlers"
    Private Sub pbl_Click(sender As Object, e As EventArgs) Handles pbl.Click
        ' A click anywhere on the bytes box is only passed on to listeners, which decide what
        ' detail to show.
        RaiseEvent BytesProgressBoxOnStatusLineClicked()
    End Sub

#End Region

End Class
