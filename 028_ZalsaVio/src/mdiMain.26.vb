Imports DalraNex
Imports TelvaRen
Imports System.Text
Imports MileVan
Imports SoltaVel
Imports Draderex.Utils
Imports SolvoVia.SolvoVia


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    '26346 Remember the the state if the form isn't minimized so if we have to restore later we restore to same state.
    'The form (if any) prompting for the user's password after which they have to re-enter their password.
    'This collection keeps track of the menu options that the client has requested of the server
    '(or that the server has told it that it wants to run).
    'Settings saved to database by the server
    'A flag so we know when the application is shutting down, so we don't try to do things like send notificiations to the user
    'TypeAhead for MDI form that checks text input.
    'Environmental settings. 
    'The tunnel manager manages sending/receiving messages to/from the server
    'Channels (arbitrary EndPointIds) that exchange messages with the server
    'The below two are used by this form

    Public Function GetButtonIndex(ByVal buttonTag As String) As Integer
        Try
            For i As Integer = 0 To tsMain.Items.Count - 1
                If tsMain.Items(i).Tag IsNot Nothing Then
                    If tsMain.Items(i).Tag.ToString().ToUpper() = buttonTag.ToUpper() Then
                        Return i
                    End If
                End If
            Next
            ' Tags are compared without regard to case. -1 means no button carries that tag.
            Return -1
        Catch ex As Exception
            ShowError("Client Error in mdiMain:GetButtonIndex", ex)
        Finally
        End Try
    End Function

    Private Sub SaveUserDefinedToolbar()
        Try
            Dim CurrentUserId As String
            Dim sql As StringBuilder
            Dim crntSqlStatement As String


            ' Without an open account database the toolbar is not saved, and no message is shown.
            If oAcntDb Is Nothing OrElse oAcntDb.Conn Is Nothing Then
                Exit Sub
            End If

            If Not UserSignedIn Then Exit Sub
            ' This cast requires oConn to be a Login. The id is uppercased, so rows are keyed the
            ' same way whatever case the user typed.
            CurrentUserId = oConn.UserID.ToUpper()

            ' 05/06/13 use a string builder and insert a bunch of rows in one go
            ' to save server 
            Dim I As Integer

            sql = New StringBuilder()
            ' The delete is placed at the start of the first batch, so it always runs before any
            ' insert. With an empty user toolbar only the delete runs, which clears the user's
            ' saved buttons.
            sql.Append("Delete From MuClientUDFToolbarID Where UserName= '" & Replace(CurrentUserId, "'", "''") & "' ; ")
            ' Every item must be a ToolStripButton whose Tag is a TreeNodeTag. Any other item
            ' makes the cast throw, and the error handler shows the error. Batches that already
            ' ran stay in the database.
            For Each b As ToolStripButton In tsUserDefined.Items
                crntSqlStatement = "Insert into MuClientUDFToolbarID" & _
                        "(ButtonText, ButtonTag, ButtonToolTipText, ButtonImageName, UserName, ButtonIdx) " & _
                        "Values('" & cUtils.CleanSqlStringAndRemoveSemicolon(CType(b.Tag, Draderex.Utils.TreeNodeTag).ButtonText) & _
                        "', '" & Replace(CType(b.Tag, Draderex.Utils.TreeNodeTag).MenuOption, "'", "''") & _
                        "', '" & cUtils.CleanSqlStringAndRemoveSemicolon(b.ToolTipText) & _
                        "', '" & Replace(CType(b.Tag, Draderex.Utils.TreeNodeTag).ImageName, "'", "''") & _
                        "', '" & Replace(CurrentUserId, "'", "''") & _
                        "', " & I & _
                        ") ; "

                ' Flush if it is large
                If sql.Length + crntSqlStatement.Length > 9900 Then
                    oAcntDb.ExecuteNonQuery(sql.ToString())
                    sql.Clear()
                End If
                
                sql.Append(crntSqlStatement)
                ' ButtonIdx stores each button's position on tsUserDefined, so the saved order
                ' matches the order on screen.
                I += 1

            Next b

            ' Run the query
            oAcntDb.ExecuteNonQuery(sql.ToString())


        Catch ex As Exception
            ShowError("Error saving User Defined Toolbar", ex)
        End Try

    End Sub

    Private Sub SetOutBarHeight(ByVal OutLookBar As C1.Win.C1Command.C1OutBar)

        Dim ItemHeight As Integer
        Dim viewThreshold As Integer = 150

        Try
            ' Resizing is skipped during shutdown, when the controls may already be going away.
            If mApplicationIsClosingDown Then Exit Sub

            If OutLookBar.Pages.Count > 0 Then
                'get the height of the first button on the page
                ItemHeight = OutLookBar.Pages(0).CaptionBounds.Height
            Else
                OutLookBar.Height = OutLookBar.Parent.ClientSize.Height - 5
                ' The parent must be a TabPage, or this cast throws.
                CType(OutLookBar.Parent, TabPage).AutoScroll = False
                Exit Sub
            End If

            ' Example: 4 pages with 25-pixel captions need 4 * 25 + 150 = 250 pixels. In a
            ' 400-pixel parent the bar fills the parent less 5 and does not scroll. In a 200-pixel
            ' parent the bar is 250 high and the tab page scrolls.
            If ((OutLookBar.Pages.Count * ItemHeight) + viewThreshold) < OutLookBar.Parent.ClientSize.Height Then
                OutLookBar.Height = OutLookBar.Parent.ClientSize.Height - 5
                CType(OutLookBar.Parent, TabPage).AutoScroll = False
            Else
                OutLookBar.Height = (OutLookBar.Pages.Count * ItemHeight) + viewThreshold
                CType(OutLookBar.Parent, TabPage).AutoScroll = True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SetOutBarHeight.", ex)
        End Try
    End Sub

    Private Sub tsMain_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsMain.ItemClicked

        Dim subButton As ToolStripButton
        Dim mdichild As TelvaRenMDIChildForm

        Try
            'the HideKeyboard method will hide the keyboard IF IT IS VISIBLE
            'if the keyboard isn't visible then it will do nothing
            HideKeyboard()
            ' With no active child this yields Nothing. A child of any other form type makes CType
            ' throw, so the catch ends the handler before any command runs.
            mdichild = CType(Me.ActiveMdiChild, TelvaRenMDIChildForm)
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:tsMain_ButtonClick")
            GarreFenDlg.LogMessage("Toolbar Main button clicked: " & Convert.ToString(e.ClickedItem.Tag))

            ' User activity is recorded for every click, including items that are not buttons.
            Draderex.Utils.cUtils.UpdateLastUserActiveDateAndTime()
            If Not (TypeOf e.ClickedItem Is ToolStripButton) Then Exit Sub

            subButton = CType(e.ClickedItem, ToolStripButton)

            Select Case e.ClickedItem.Tag

                Case "Open"
                    OpenFile()

                Case "Save"
                    If mdichild IsNot Nothing Then mdichild.SaveFile()

                Case "Copy"
                    ' 14193 Added copy selection to toolbar
                    If TypeOf Me.ActiveMdiChild Is TelvaRenMDIChildForm Then
                        mdichild = CType(Me.ActiveMdiChild, TelvaRenMDIChildForm)
                        mdichild.CopyFile()
                    End If

                Case "Print"
                    If mdichild IsNot Nothing Then mdichild.PrintFile()

                Case "UserDefinedToolbar"
                    mnuOptionsMaintainUserToolbar_Click(sender, Nothing)

                Case "ManageConnections"
                    mnuConnectionsManage_Click(sender, Nothing)

                Case "Connect"
                    ' The button does both jobs. A tooltip of "Connect" means the client is not
                    ' connected, so the button opens connection management; otherwise it
                    ' disconnects.
                    If e.ClickedItem.ToolTipText = "Connect" Then
                        mnuConnectionsManage_Click(sender, Nothing)
                    Else
                        MnuConnectionsDisconnect_Click(sender, Nothing)
                    End If

                Case "TreeView"
                    LeftPaneTabControl.Visible = Not LeftPaneTabControl.Visible

                Case "Refresh"
                    RefreshLookupTables()

                Case "PriorScreen"
                    JumpToPriorScreen()

                Case "NextScreen"
                    JumpToNextScreen()

                Case "PrintScreen"
                    Me.PrintScreen()

                Case "LockSession"
                    LockSession(False)  '54858 one more place to call LockSession so it is working outside an mdi child

                Case "ClearField"
                    ' Fields are cleared only when the active form is a server form and its
                    ' process is not closing.
                    If TypeOf TelvaRenMDIChildForm.CurrentActiveForm Is IMainInterface.draderexFormBase Then
                        If mCrntClientForServerProcess IsNot Nothing AndAlso _
                                                    Not mCrntClientForServerProcess.Closing Then
                            mCrntClientForServerProcess.ClearCurrentField()
                        End If
                    End If

                Case "ClearAllFields"
                    If TypeOf TelvaRenMDIChildForm.CurrentActiveForm Is IMainInterface.draderexFormBase Then
                        If mCrntClientForServerProcess IsNot Nothing AndAlso _
                                                    Not mCrntClientForServerProcess.Closing Then
                            mCrntClientForServerProcess.ClearAllFields()
                        End If
                    End If

                Case "Size"
                    ' Tab index 4 of the settings dialog.
                    ShowEnvForm(4)

                Case "FullScreen"
                    ' A borderless main form means full screen is on, so the click turns it off.
                    If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None Then
                        MaxOff()
                    Else
                        MaxOn()
                    End If

            End Select


        Catch ex As Exception
            ShowError("Client Error in mdiMain:tsMain:ButtonClick", ex)

        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:tsMain_ButtonClick")


        End Try
    End Sub

    Private Sub ShowEnvForm(Optional ByVal TabToShow As Integer = 0)

        Me.Cursor = Cursors.WaitCursor
        Try
            With oEnv
                ' form toolbar and status bar like the screen
                ' 07/13/2015 Move mainscreen settings (title bar, status bar, toolbar, tree width) from device to user. 
                .ShowToolbar = tsmiViewToolbar.Checked
                .ShowStatusBar = tsmiViewStatusbar.Checked
                .ShowMenuTree = tsmiViewMenus.Checked
                ' This is stored as a fraction of the form width. For example, a 300-pixel pane on
                ' a 1,200-pixel form gives 0.25.
                .TreeViewWidth = LeftPaneTabControl.Width / Me.Width
            End With

            ShowSettingsForm(Me, LeftPaneTabControl, tvMenu, AmsFavorites, TabToShow)

        Catch ex As Exception
            ShowError("Client Error in mdiMain:ShowEnvForm", ex)
        Finally
            ' The wait cursor is reset even if the dialog fails.
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Public Sub ShowSettingsForm(ByVal pParent As Form, ByVal LeftPaneTabControl As amsTab, ByVal TreeViewControl As draderexTreeViewCtl, ByVal FavoritesControl As SoltaVel.draderexOutlookBar, Optional ByVal TabToShow As Integer = 0)
        Try
            Dim f As New frmZalsaVioSettings
            f.EnvParent = oEnv
            ' Let Treeview control be set by parent
            f.LeftPaneTabControl = LeftPaneTabControl
            f.TreeViewControl = TreeViewControl
            f.FavoritesControl = FavoritesControl
            f.chkShowCommandBar.Checked = oEnv.ShowStatusBar
            f.chkShowToolBar.Checked = oEnv.ShowToolbar
            f.chkUseSelectWizard.Checked = oEnv.UseSelectWizard
            f.DS = oEnv.DS
            ' TabToShow must be a valid tab index of SSTab1.
            f.SSTab1.SelectedIndex = TabToShow
            ' In 14.43, show a message if Retention Rules tab is selected
            If TabToShow = 3 Then
                Dim draderexMsg As New draderexMessageBox
                draderexMsg.MsgBox(pParent.Handle.ToInt32, _
                              "Retention Rules have not yet been setup for your system. The Retention Rules dialog will now be shown so you can complete this step. Once Retention Rules have been setup for your system you will no longer see this message.", _
                              "Setup Retention Rules", _
                              System.Windows.Forms.MessageBoxButtons.OK Or draderexMessageBox.mbFlags.TASKMODAL)
            End If
            f.StartPosition = FormStartPosition.CenterParent
            f.ShowDialog(pParent)
            f.Dispose()

            ' 21739 
            ' 21653
            If oEnv.StartInAutoFullScreenMode Then
                If Not Draderex.Utils.cUtils.AutoFullScreen Then
                    AutoFullScreenOn()
                End If
            Else
                ' CleanUp
                If Draderex.Utils.cUtils.AutoFullScreen Then
                    AutoFullScreenOff()
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Environment.cEnvironment.ShowForm.", ex)
        End Try
    End Sub

    Private Sub ResetTypeAhead()
        Try
            mTypeAhead.StopQueue(False, IntPtr.Zero, Nothing)
        Catch ex As Exception
            ShowError("An error occurred resetting type ahead", ex)
        Finally
        End Try

    End Sub
    Private Sub RefreshLookupTables()
        Try
            If mCrntClientForServerProcess IsNot Nothing AndAlso _
                        Not mCrntClientForServerProcess.Closing Then
                mCrntClientForServerProcess.RefreshLookupTables()
            End If
        Catch ex As Exception
            ShowError("An error occurred refreshing lookup tables", ex)
        Finally
        End Try

    End Sub

    Private Sub SendBytesToServer(ByVal pBytes() As Byte)
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:SendBytesToServer")
            'Send message via the menu channel.
            If MenuChannel IsNot Nothing AndAlso _
                    MenuChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected Then
                ' If the channel is not connected, the message is dropped and only logged. It is
                ' not queued or retried.
                MenuChannel.SendBytesToChannel(pBytes)
            Else
                GarreFenDlg.LogMessage("Trying to send to server however menu channel is not available. In mdiMain:SendBytesToServer")
            End If
        Catch et As Threading.ThreadInterruptedException
            'For debugging
        Catch ex As Exception
            ShowError("Client Error in mdiMain:SendBytesToServer", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:SendBytesToServer")
        End Try
    End Sub

    Friend Sub SendBytesToDeliveryComm(ByVal pbytes() As Byte)
        Try
            'Send message via the delivery channel.
            If DeliveryChannel IsNot Nothing AndAlso _
                    DeliveryChannel.ChannelConnectionState = ClientChannelManager.ConnectionState.Connected Then
                DeliveryChannel.SendBytesToChannel(pbytes)
            Else
                GarreFenDlg.LogMessage("Trying to send to delivery channel however the channel is not available.")
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:SendBytesToDeliveryComm", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The parameter shadows the oEnv field, so this method uses only the instance passed in.
    ''' </summary>
    Private Sub oEnv_UpdateMainAppSettings(ByVal oEnv As Draderex.Utils.cEnvironment) Handles oEnv.UpdateMainAppSettings
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:oEnv_UpdateMainAppSettings")
            If oEnv Is Nothing Then Throw New mdiMainExceptions.EnvironmentNotSet()
            '++ Removed some commands that hid command not associated with a forms(viewsalaryupdate)
            LeftPaneTabControl.Visible = oEnv.ShowMenuTree
            ' Favorites must be the third tab page, so at least three tabs are needed.
            LeftPaneTabControl.TabPages(2).Visible = oEnv.ShowFavorites  'Favorites

            ' Left Pane tool strip
            Dim button As ToolStripButton = CType(tsMain.Items(GetButtonIndex("TreeView")), ToolStripButton)
            If LeftPaneTabControl.Visible = True Then
                button.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_close
                button.ToolTipText = "Hide left pane (Ctrl-Q)"
            Else
                button.Image = Draderex.Utils.My.Resources.Icons.menu_tree_opt3_open
                button.ToolTipText = "Show left pane (Ctrl-Q)"
            End If

            tsmiViewMenus.Checked = oEnv.ShowMenuTree   'View/Menu
            CType(tsMain.Items(tsMain.GetButtonIndex("TreeView")), ToolStripButton).Checked = oEnv.ShowMenuTree  ' Tool Strip Main
            ToolStripPanel1.Visible = oEnv.ShowToolbar   'View/ToolBar     
            tsmiViewToolbar.Checked = oEnv.ShowToolbar   'View/ToolBar  
            Dim statusMdiMain As StatusBarMdiMain = Me.StatusBarMdiMain1

            statusMdiMain.Visible = oEnv.ShowStatusBar  'View/Status Bar
            statusMdiMain.AmsShowTime = oEnv.ShowTime      'Sets Time,Date, Insert fields vissibility,  and regini.ini updetes 35330
            statusMdiMain.AmsShowDate = oEnv.ShowDate      'Sets Time,Date, Insert fields vissibility,  and regini.ini updetes 35330
            statusMdiMain.AmsInsertOn = oEnv.InsertStartUpMode    'Insert start up mode
            statusMdiMain.SM.MaxItemsToShow = oEnv.MaximumItemsToShow
            statusMdiMain.SM.MinItemsToShow = oEnv.MinimumItemsToShow


            tsmiViewStatusbar.Checked = oEnv.ShowStatusBar 'View/Status Bar

            If mCrntClientForServerProcess IsNot Nothing Then
                mCrntClientForServerProcess.Environ = oEnv
            End If

            tvMenu.BackColor = oEnv.TreeBackColor
            tvMenu.ForeColor = oEnv.TreeForeColor

            cUtils.KeyboardIconShouldBeVisible = oEnv.ShowKeyboardIcon

            cUtils.ShowKeyboardWhenFieldTouched = oEnv.ShowKeyboardOnFieldTouch

            'check for nothing
            If mcolClientForServerProcesss IsNot Nothing Then
                For Each cfs As ClientForServerProcess In mcolClientForServerProcesss
                    If cfs IsNot Nothing Then
                        cfs.Environ = oEnv
                    Else
                        ' A null entry in the collection throws. Processes after it, and the
                        ' recent, history and item counts below, are then left unchanged.
                        Throw New mdiMainExceptions.ClientForServerProcessNotSet()
                    End If

                Next

            End If

            'If the recent deliveries value read from the device/user is different from the current
            'value in UserSettingsSavedInDb then reload UserSettingsSavedInDb and reload the Recent
            'Deliveries listview.
            If oEnv.RecentDeliveriesToShow > 0 AndAlso _
               UserSettingsSavedInDb.RecentDeliveriesToShow <> oEnv.RecentDeliveriesToShow Then
                UserSettingsSavedInDb.RecentDeliveriesToShow = oEnv.RecentDeliveriesToShow
                StatusBarMdiMain1.SM.LoadDeliveries()
            End If

            'If the history items to show value read from the device/user is different from the current
            'value in UserSettingsSavedInDb then reload UserSettingsSavedInDb and reload the History
            'listview.
            If oEnv.HistoryItemsToShow > 0 AndAlso _
           UserSettingsSavedInDb.HistoryItemsToShow <> oEnv.HistoryItemsToShow Then
                UserSettingsSavedInDb.HistoryItemsToShow = oEnv.HistoryItemsToShow
                StatusBarMdiMain1.SM.LoadHistory()
            End If

            'If the RecentItemsToShow value read from the device/user is different from the current
            'value in UserSettingsSavedInDb then reload UserSettingsSavedInDb and reload the RecentItems
            'listview.
            If oEnv.RecentItemsToShow > 0 AndAlso _
                UserSettingsSavedInDb.RecentItemsToShow <> oEnv.RecentItemsToShow Then
                UserSettingsSavedInDb.RecentItemsToShow = oEnv.RecentItemsToShow
                StatusBarMdiMain1.SM.LoadRecentItems()
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:oEnv:UpdateMainAppSettings", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:oEnv_UpdateMainAppSettings")
        End Try
    End Sub

    Private Sub ShowDraderexMessageBox(ByVal CaptionText As String, ByVal Message As String, ByVal ButtonText As String)
        Try
            ' The form is restored to its last non-minimized state so the message can be seen.
            If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                Me.WindowState = mPriorNonMinimizedWindowState
            End If

            Win32.User32.ForceForegroundWindow(Me.Handle.ToInt32())

            Dim DraderexMessage As New DraderexMessage
            With DraderexMessage
                .draderexNumButtonsToShow = 1
                .Button1.Text = ButtonText
                .draderexButtonPositionOnForm = DraderexMessage.ButtonPosition.Horizontal
                .lblMessage.Text = Message
                .Text = CaptionText
                ' The form is owned by the main window while it is shown, so it stays above it,
                ' and released once ShowDialog returns.
                Me.AddOwnedForm(DraderexMessage)          '39057 add owned form
                .StartPosition = FormStartPosition.CenterParent
                .ShowDialog(Me)
                Me.RemoveOwnedForm(DraderexMessage)        '39057  remove owned form
                DraderexMessage.Close()
                DraderexMessage.Dispose()
            End With
        Catch ex As Exception
            ShowError("An error occurred in ShowDraderexMessageBox.", ex)
        Finally
        End Try

    End Sub

    '32863 Update settings in DRADEREX Start Menu Outlook Bar
    Private Sub UpdateDraderexStartMenuSettings()
        Try
            ' This copies the stored counts into oEnv, the reverse of the change check in
            ' oEnv_UpdateMainAppSettings. Once both hold the same values, that handler does not
            ' reload the lists.
            oEnv.RecentDeliveriesToShow = UserSettingsSavedInDb.RecentDeliveriesToShow
            oEnv.RecentItemsToShow = UserSettingsSavedInDb.RecentItemsToShow    ' 23865
            oEnv.HistoryItemsToShow = UserSettingsSavedInDb.HistoryItemsToShow
        Catch ex As Exception
            ShowError("An exception occurred in UpdateDraderexStartMenuSettings.", ex)
        End Try
    End Sub

    'Show the "Please wait" form while the server is building a menu option's form.
    Private Sub ShowPleaseWaitFormForStartingClientForServerProcessIfNeeded()

        Try
            ' The spinner is shown only over an authenticated tunnel and while at least one menu
            ' option is starting.
            If TunnelMgr Is Nothing OrElse _
                    TunnelMgr.TunnelConnectionState <> TunnelManager.ConnectionState.Authenticated Then
                Exit Sub
            End If
            If mRequestedAndRunningMenuOpts.StartingMenuOptCount() = 0 Then
                Exit Sub
            End If

            Me.StatusBarMdiMain1.StatusText = "Loading Module..."
            ' The status text is always set. The spinner is held back while a password prompt is
            ' open, so it does not cover the prompt.
            If mPasswordPromptFormForMenuOptsThatRequireAPassword Is Nothing Then
                PleaseWaitSpinner.PleaseWaitSpinner.Show(Me)
            End If


        Catch ex As Exception
            ShowError("An error occurred updating the progress bar while loading a menu option.", ex)

        Finally
        End Try
    End Sub

End Class
