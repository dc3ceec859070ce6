' Runs the main window's housekeeping and shutdown work: it applies inbox retention rules against
' the DeliverDtl table and the local inbox folder, tears down the database connections, channels
' and tunnel in a fixed order, prunes old data, runtime and log files, and drives the outlook bars
' that hold the delivery grids. Retention and the page-change handler share the mLockDeliveryGrid
' flag and each grid's DownLoaded flag. Retention marks a grid as not downloaded, and the
' page-change handler reloads it the next time its page is selected. Shutdown is guarded by
' mCommunicationsStarted, so only the first call does the work.
#Region " Imports "

Imports SoltaVel
Imports DalreLix
Imports MailMessages
Imports Draderex.Utils
Imports IMainInterface
Imports System.IO

#End Region

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region " Variables "

#Region " Form "

#End Region

#Region " Booleans "

#End Region

#Region " Timers "

#End Region

#Region " Tunnel "

#End Region

#Region " User defined Class "

#End Region

#Region " Shared Variables (Singletons) "

#End Region

#End Region

#Region " Properties "

#End Region

#Region " Methods "

#Region " Private shared methods "

    ''' <summary>
    ''' Applies the retention policy for the current user in stages. Inbox rows older than
    ''' RetentionRulesInbox days move to DELETED. DELETED rows older than RetentionRulesDeleted days
    ''' have their files recycled and become DELETEDDELETED. Any inbox-folder file that no remaining
    ''' row names is then recycled. For example, with RetentionRulesInbox = 30 the cutoff is the
    ''' current date minus 30 days as yyyy-MM-dd, so a row sent 31 days ago moves to DELETED.
    ''' </summary>
    Private Sub ProcessRetentionRules()

        Dim dt As DataTable
        Dim frmp As Progress
        Dim affectedRecords As Integer
        Dim deletedRecs As Integer

        Try
            ' With no tunnel or no program database the method leaves before showing progress, so
            ' no rows or files are touched.
            If Me.TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected OrElse
               Me.oPgmsDb Is Nothing OrElse Me.oPgmsDb.Conn Is Nothing Then
                Exit Sub
            End If


            ' Paired with the "(Exiting)" entry logged in the Finally block, so the log brackets
            ' the whole run.
            ErrorLogger("Process Retention Rules")

            'Hide Exiting Form (only if exists!)
            ' I have to handle it here, since the progress bar is added by me
            If Me.mFrmExiting IsNot Nothing Then mFrmExiting.Hide()

            ' The progress form is hosted as a non-top-level child control and centred in the
            ' client area. For example, an 800-wide client with a 300-wide form gives x = 250.
            ' Cancel is hidden because nothing checks for cancellation.
            frmp = New Progress
            With frmp
                .Text = "Processing Retention Rules"
                .lblStatus.Text = "Processing, Please Wait..."
                .cmdCancel.Visible = False
                .pb1.Minimum = 0
                .TopLevel = False
                Me.Controls.Add(frmp)
                .Location = New Point((Me.ClientRectangle.Width - frmp.Width) / 2, _
                                      (Me.ClientRectangle.Height - frmp.Height) / 2)
                .Show()
                .BringToFront()
            End With
            ' Forces the progress form to paint before the blocking database and file work starts
            ' on this thread.
            Me.Refresh()

            ' Collects every file name still referenced by a row that is not DELETEDDELETED; files
            ' missing from this list are recycled at the end.
            Dim e As New System.Collections.ArrayList
            Dim filesD() As String
            Dim fi As FileInfo

            filesD = Directory.GetFiles(Me.oConn.InboxPath)

            ' Select Case True works as a plain If here. On the named domain, or when the document
            ' cache is disabled, every inbox file is deleted outright rather than recycled.
            ' Failures are ignored, and the folder is listed again afterwards.
            Select Case True
                Case ((NetworkInformation.LocalComputer.DomainName = "ZALVALIN") Or UserSettingsSavedInDatabaseOnServer.UserSettings.DisableDocumentCache)

                    For i As Integer = 0 To filesD.Length - 1
                        Try
                            File.Delete(filesD(i))
                        Catch ex As Exception
                            'Maximize the chances the delete will succeed.
                        End Try
                    Next

                    filesD = Directory.GetFiles(Me.oConn.InboxPath)
            End Select

            ' The cutoff is passed as a yyyy-MM-dd string and compared against SentDate in the SQL
            ' below.
            Dim dtkeepInbox As Date = cUtils.GetDateTime.Subtract(New TimeSpan(oEnv.RetentionRulesInbox, 0, 0, 0))
            Dim strKeepInbox As String = Format(dtkeepInbox, "yyyy-MM-dd")

            ' Single quotes are doubled so the upper-cased user id can sit inside the SQL string
            ' literals.
            Dim userIdSql As String = Me.oConn.UserID.ToUpper.Replace("'", "''")

            ' Counted before the update so the code later knows whether the inbox grid must be
            ' refreshed. A missing table or no rows leaves affectedRecords at 0.
            Dim x As DataTable = oPgmsDb.GetDataTable(String.Concat("SELECT Count(FileName) as RecCount FROM DeliverDtl where ClientLoc = 'INBOX' AND via = '", userIdSql, "' and SentDate < '", strKeepInbox, "'"), False)
            If x IsNot Nothing AndAlso x.Rows.Count > 0 Then affectedRecords = Convert.ToInt32(x.Rows(0).Item("RecCount"))

            If affectedRecords > 0 Then
                oPgmsDb.ExecuteNonQuery(String.Concat("Update DeliverDtl Set ClientLoc = 'DELETED' where ClientLoc = 'INBOX' AND via = '", userIdSql, "' and SentDate < '", strKeepInbox, "'"))
            End If

            Dim dtkeepDeleted As Date = cUtils.GetDateTime.Subtract(New TimeSpan(oEnv.RetentionRulesDeleted, 0, 0, 0))
            Dim strkeepDeleted As String = Format(dtkeepDeleted, "yyyy-MM-dd")

            ' Rows moved to DELETED above are included here when they are also older than the
            ' deleted-retention cutoff.
            dt = oPgmsDb.GetDataTable(String.Concat("SELECT FileName FROM DeliverDtl where ClientLoc = 'DELETED' AND via = '", userIdSql, "' and SentDate < '", strkeepDeleted, "'"), False)

            Try
                If dt IsNot Nothing Then

                    ' Each row adds exactly one to the bar, so Value ends at Maximum.
                    frmp.pb1.Maximum = dt.Rows.Count


                    For Each row As DataRow In dt.Rows
                        For i As Integer = 0 To filesD.Length - 1

                            ' A row's file is recycled only if it still exists in the inbox
                            ' folder. deletedRecs counts rows either way.
                            If File.Exists(oUtils.FixPath(Me.oConn.InboxPath) & row.Item("FileName")) Then
                                oWin.Recycle(oUtils.FixPath(Me.oConn.InboxPath) & row.Item("FileName"))
                            End If
                        Next

                        deletedRecs += 1
                        frmp.pb1.Value += 1
                        frmp.Refresh()
                    Next
                End If
            Catch ex As Exception

                ' Adds the progress bar's range and position to the error, showing how many rows
                ' were processed before the failure.
                Throw New Exception("An exception occurred comparing datatable rows. Min, Max, Value: " & frmp.pb1.Minimum & ", " & frmp.pb1.Maximum & ", " & frmp.pb1.Value, ex)
            End Try


            ' Clearing DownLoaded makes the page-change handler reload the inbox grid when its
            ' page is next selected. The lock is held while unsent email and faxes are checked.
            If affectedRecords > 0 Then
                Me.grdInbox.DownLoaded = False
                Me.mLockDeliveryGrid = True
                CheckForUnsentEmailAndFaxes(Me.grdInbox)
                Me.mLockDeliveryGrid = False
            End If


            If deletedRecs > 0 Then
                Me.mLockDeliveryGrid = True
                ' DELETEDDELETED marks rows whose files have been recycled. Such rows drop out of
                ' the keep list built below.
                oPgmsDb.ExecuteNonQuery(String.Concat("Update DeliverDtl Set ClientLoc = 'DELETEDDELETED' where ClientLoc = 'DELETED' AND via = '", userIdSql, "' and SentDate < '", strkeepDeleted, "'"))
                Me.grdDeleted.DownLoaded = False
                Me.mLockDeliveryGrid = False
            End If

            dt = oPgmsDb.GetDataTable(String.Concat("SELECT FileName FROM DeliverDtl where ClientLoc <> 'DELETEDDELETED' AND via = '", userIdSql, "'"), False)

            If dt IsNot Nothing Then
                For Each row As DataRow In dt.Rows
                    e.Add(row.Item("FileName"))
                Next
            End If


            ' The folder is listed again because the recycling above changed its contents.
            filesD = Directory.GetFiles(Me.oConn.InboxPath)

            ' The bar is reused for the file pass, so it is reset and re-ranged to the new file
            ' count.
            frmp.pb1.Value = frmp.pb1.Minimum
            frmp.pb1.Maximum = filesD.Length

            Try
                For i As Integer = 0 To filesD.Length - 1
                    Dim delete As Boolean = False


                    fi = New FileInfo(filesD(i))

                    ' The four help and menu files are never recycled; their names are matched
                    ' case-insensitively through ToUpper. The keep-list lookup compares names
                    ' exactly.
                    If fi.Name.ToUpper <> "AMS HELP FILE.TXT" And fi.Name.ToUpper <> "USER HELP FILE.TXT" And fi.Name.ToUpper <> "COMPANY HELP FILE.TXT" And fi.Name.ToUpper <> "MENU.CSV" Then
                        If Not e.Contains(fi.Name) Then
                            oWin.Recycle(fi.FullName)
                        End If
                    End If

                    frmp.pb1.Value += 1
                    frmp.Refresh()
                Next
            Catch ex As Exception

                Throw New Exception("An exception occurred comparing files. Min, Max, Value: " & frmp.pb1.Minimum & ", " & frmp.pb1.Maximum & ", " & frmp.pb1.Value, ex)
            End Try

        Catch ex As Exception
            ' Any failure, including those rethrown above, ends up in an error dialog and is not
            ' propagated to the caller.
            GarreFenDlg.ShowError("An error occurred in ProcessRetentionRules.", ex)
        Finally
            ' The cleanup removes the progress form, shows the exiting form again and logs the
            ' exit. Its own errors are swallowed, so the Finally block cannot raise.
            Try
                If dt IsNot Nothing Then dt.Dispose()
                If frmp IsNot Nothing Then
                    Me.Controls.Remove(frmp)
                    frmp.Close()
                    frmp.Dispose()
                End If
                'Show Exiting Form again (only if exists!)
                ' I have to handle it here, since the progress bar is added by me
                If Me.mFrmExiting IsNot Nothing Then mFrmExiting.Show()
                ErrorLogger("Process Retention Rules (Exiting)")

                Me.Refresh() ' 06/21/2010 Force Redraw Due to MDI CHILD
            Catch ex As Exception
            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Shuts communications down in order. The SQL databases are disposed first, then the delivery
    ''' channel gets ExitRet and a disconnect, then the proxy is disposed and the menu channel gets
    ''' SignoffRet and a disconnect, and the tunnel is disconnected last. Each step waits up to 7
    ''' seconds for its disconnect.
    ''' </summary>
    Private Sub CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()

        Dim msg As Byte()
        Dim c As ByteConvOut = New ByteConvOut

        Try
            GarreFenDlg.LogMessage("CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel. mCommunicationsStarted=" & Me.mCommunicationsStarted.ToString)

            ' Both flags are changed immediately after this check, so a repeated or re-entrant
            ' call returns here and does nothing.
            If Me.mCommunicationsStarted = False Then Exit Sub

            Me.mTerminatingCurrentSession = True
            Me.mCommunicationsStarted = False

            GarreFenDlg.LogMessage(Me.mConnectionInfo.GetConnectionInfoAsString)

            Dim s As New Stopwatch
            TestTunnelToSeeIfCanSendPing(True)
            If Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected Then

                Me.TunnelMgr.StartingShutdown()

                'CloseSqlDatabase
                If Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected Then

                    ' Databases are disposed only while the tunnel is fully Connected, not while
                    ' it is still connecting or shutting down.
                    If Me.oAcntDb IsNot Nothing AndAlso Me.oAcntDb.Conn IsNot Nothing Then
                        Me.oAcntDb.Dispose()
                    End If
                    If Me.oPgmsDb IsNot Nothing AndAlso Me.oPgmsDb.Conn IsNot Nothing Then
                        Me.oPgmsDb.Dispose()
                    End If
                End If

                'Shutdown Delivery Channel
                If Me.DeliveryChannel IsNot Nothing AndAlso
                        (Me.DeliveryChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connected OrElse Me.DeliveryChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connecting) Then

                    ' The exit message is sent before the disconnect so the remote side is told
                    ' before the channel closes.
                    msg = c.ProcessBytes("ExitRet", "N")

                    Me.SendBytesToDeliveryComm(msg)

                    Me.DeliveryChannel.DisconnectFromRemoteHost()

                    s.Restart()
                    ' Polls every 50 ms, at most about 140 times (7000 / 50). It stops early when
                    ' the tunnel leaves Connected, the channel goes away, or the channel reports
                    ' Disconnected.
                    While s.ElapsedMilliseconds < 7000 AndAlso Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected AndAlso Me.DeliveryChannel IsNot Nothing AndAlso Me.DeliveryChannel.ChannelConnectionState <> SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Disconnected
                        System.Threading.Thread.Sleep(50)
                    End While
                    ' The wait loop blocks the UI thread, so queued window messages are pumped
                    ' once it ends.
                    System.Windows.Forms.Application.DoEvents()
                End If


                'Shutdown Menu Channel
                If Me.oAgentProxyServer IsNot Nothing Then
                    ' The proxy is disposed and cleared before the menu channel signs off, so it
                    ' is gone whether or not the channel is connected.
                    Me.oAgentProxyServer.Dispose()
                    Me.oAgentProxyServer = Nothing
                End If

                If Me.MenuChannel IsNot Nothing AndAlso
                        (Me.MenuChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connected OrElse Me.MenuChannel.ChannelConnectionState = SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Connecting) Then

                    msg = c.ProcessBytes("SignoffRet", "N")

                    Me.SendBytesToServer(msg)

                    Me.MenuChannel.DisconnectFromRemoteHost()

                    s.Restart()
                    While s.ElapsedMilliseconds < 7000 AndAlso Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Connected AndAlso Me.MenuChannel IsNot Nothing AndAlso Me.MenuChannel.ChannelConnectionState <> SolvoVia.SolvoVia.ClientChannelManager.ConnectionState.Disconnected
                        System.Threading.Thread.Sleep(50)
                    End While
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If

            If Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected Then

                ' The tunnel is disconnected only after both channels have had their wait windows.
                ' It is also attempted when the channel steps were skipped, as long as it is not
                ' already Disconnected.
                Me.TunnelMgr.BeginDisconnectFromServer()

                s.Restart() 'Restarts the timer that measures ElapsedTime
                While s.ElapsedMilliseconds < 7000 AndAlso Me.TunnelMgr IsNot Nothing AndAlso Me.TunnelMgr.TunnelConnectionState <> SolvoVia.SolvoVia.TunnelManager.ConnectionState.Disconnected 'loop until 7 seconds elapsed.
                    System.Threading.Thread.Sleep(50)
                End While
                System.Windows.Forms.Application.DoEvents()

            End If

            ' The remaining lines reset the UI: the connecting form is closed, byte-count updates
            ' stop, the status bar fill is cleared, and the cursor is restored.
            Me.CloseConnectingForm()

            mUpdateByteCountTimer.Enabled = False
            Me.StatusBarMdiMain1.pbl.FillValue = 0

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel.", ex)
        Finally
            GarreFenDlg.LogMessage("CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel exiting.")
        End Try
    End Sub

    ''' <summary>
    ''' Prunes files in three passes: superseded data-source files, runtime DLLs unused for over a
    ''' year, and inbox files old by calendar year. A missing environment or inbox path ends the
    ''' method before the passes that need it.
    ''' </summary>
    Private Sub CleanUpOldFiles()

        Try
            GarreFenDlg.LogMessage("In mdiMain:CleanUpOldFiles")

            If Me.oEnv Is Nothing Then Exit Sub

            ' 06/01/2010
            ' It Needed To Account For Different PAR FILES
            ' So That it could look for the Old Files Before 
            ' Deleting them
            Dim di As DirectoryInfo = New DirectoryInfo(Me.oEnv.DataSourcePath)
            If di.Exists Then
                Dim files As FileInfo() = di.GetFiles("*.*")
                Dim i As Integer
                Dim iDelete As Integer
                Dim sDelete As String
                Dim sDeleteToCompare As String
                For i = 0 To files.Length - 1
                    ' The name up to the position FindUnderScorePosition returns for 3 is the
                    ' group key; -1 means the file has no key and is skipped. Within a group, any
                    ' file last accessed earlier than another file in the same group is deleted.
                    iDelete = FindUnderScorePosition(files(i).Name, 3) 'this is the 3rd underscore
                    If iDelete > -1 Then
                        sDelete = files(i).Name.Substring(0, iDelete)

                        For j As Integer = 0 To files.Length - 1
                            iDelete = FindUnderScorePosition(files(j).Name, 3)
                            If iDelete > -1 Then
                                sDeleteToCompare = files(j).Name.Substring(0, iDelete)
                                If sDeleteToCompare = sDelete Then
                                    ' The strict comparison means a file never deletes itself, and
                                    ' files with equal access times are all kept.
                                    If files(i).LastAccessTime.Ticks > files(j).LastAccessTime.Ticks Then
                                        Try
                                            files(j).Delete()
                                        Catch ex As Exception
                                            'not important, will try again next time app started
                                        End Try
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            ' Goes Through And Deletes Old AMS Runtime *.dll, i.e., *V002*.dll, i.e. AMSCRV013_system_admin.dll
            di = New DirectoryInfo(Me.appsPath.Directory)
            ' The pattern matches two characters, then V, then a name with at least two
            ' underscores. Such a file is deleted when its last access is more than 365 days old.
            Dim runtimeDlls() As FileInfo = di.GetFiles("??V*_*_*.dll")
            For Each fi As FileInfo In runtimeDlls
                If cUtils.GetDateTime.Subtract(fi.LastAccessTime()).TotalDays > 365 Then
                    Try
                        File.Delete(fi.FullName)
                    Catch ex As Exception
                        'Maximize the chances the delete will succeed.
                    End Try
                End If
            Next

            ' Goes Through And Deletes the Old RCV & RCVT & RCVR of Your History

            If Me.oConn Is Nothing OrElse Me.oConn.InboxPath Is Nothing Then Exit Sub

            ' Files left in the inbox folder are removed by last-access age.
            di = New DirectoryInfo(Me.oConn.InboxPath)
            If di.Exists Then
                Dim files As FileInfo() = di.GetFiles("*.*")
                Dim i As Integer
                For i = 0 To files.Length - 1
                    ' DateDiff with Year counts calendar-year boundaries, not elapsed time. For
                    ' example, a file accessed in December is deleted from the January two years
                    ' later, about 13 months on. A failed delete here ends the pass in the outer
                    ' handler.
                    If DateDiff(DateInterval.Year, files(i).LastAccessTime, cUtils.GetDateTime) > 1 Then
                        files(i).Delete()
                    End If
                Next
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:CleanUpOldFiles", ex)
        Finally
            GarreFenDlg.LogMessage("Leave mdiMain:CleanUpOldFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes session logs whose names start with eight digits and contain an underscore once they
    ''' were created more than 6 days ago. DateDiff by Day counts midnight boundaries, so such a log
    ''' is removed once 7 or more day boundaries separate its creation from now.
    ''' </summary>
    Private Sub RemoveOldSessionLogs()

        Dim logFiles() As IO.FileInfo
        Dim di As IO.DirectoryInfo

        Try
            di = New DirectoryInfo(Me.appsPath.Directory)
            logFiles = di.GetFiles("*.log")

            For i As Integer = 0 To logFiles.Length - 1
                If logFiles(i).Name.Length > 9 AndAlso
                   IsNumeric(logFiles(i).Name.Substring(0, 8)) AndAlso
                   logFiles(i).Name.IndexOf("_") > -1 Then
                    If DateDiff(DateInterval.Day, logFiles(i).CreationTime, cUtils.GetDateTime) > 6 Then logFiles(i).Delete()
                End If
            Next

        Catch ex As Exception
            ShowError("Error removing old session logs.", ex)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Stops each timer that has been created and leaves a missing one alone. Any error goes to a
    ''' dialog.
    ''' </summary>
    Private Sub StopAllTimers()
        Try
            If Me.mSessionTimer IsNot Nothing Then Me.mSessionTimer.Stop()
            If Me.mShutDownClientTimer IsNot Nothing Then Me.mShutDownClientTimer.Stop()
            If Me.mUpdateByteCountTimer IsNot Nothing Then Me.mUpdateByteCountTimer.Stop()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StopAllTimers.", ex)
        End Try

    End Sub


    Private Sub AmsOutlookBarFiles_ControlAdded(ByVal sender As Object,
                        ByVal e As System.Windows.Forms.ControlEventArgs) Handles AmsFiles.ControlAdded
        ' Adding a page control changes the bar's content, so its height is recalculated.
        SetOutBarHeight(DirectCast(sender, C1.Win.C1Command.C1OutBar))

    End Sub

    Private Sub AmsOutlookBarFiles_MouseUp(ByVal sender As Object,
                       ByVal e As System.Windows.Forms.MouseEventArgs) Handles AmsFiles.MouseUp
        ' Any mouse release on the bar counts as user activity and refreshes the last-active
        ' timestamp.
        cUtils.UpdateLastUserActiveDateAndTime()
    End Sub

    ''' <summary>
    ''' Only the grid on the selected page stays enabled. A grid that has not downloaded is filled
    ''' on first view once the user is signed in, with mLockDeliveryGrid held during the load. The
    ''' inbox grid also gets an unsent email and fax check.
    ''' </summary>
    Private Sub AmsOutlookBarFiles_SelectedPageChanged(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles AmsFiles.SelectedPageChanged
        Try
            Me.Cursor = Cursors.WaitCursor

            For Each p As C1.Win.C1Command.C1OutPage In AmsFiles.Pages
                If AmsFiles.SelectedPage IsNot p Then
                    If p.Controls.Count > 0 Then
                        If TypeOf p.Controls(0) Is DeliveryGrid Then
                            p.Controls(0).Enabled = False
                        End If
                    End If
                End If
            Next

            If AmsFiles.SelectedPage.Controls.Count > 0 Then
                If TypeOf AmsFiles.SelectedPage.Controls(0) Is DeliveryGrid Then
                    Dim dg As DeliveryGrid = DirectCast(AmsFiles.SelectedPage.Controls(0), DeliveryGrid)
                    dg.Enabled = True
                    ' DownLoaded is cleared by ProcessRetentionRules, which is what makes this
                    ' reload happen after retention changes the rows.
                    If dg.DownLoaded = False AndAlso Me.mUserSignedIn Then
                        dg.MenuTreeNodes = Me.tvMenu.Nodes
                        Me.mLockDeliveryGrid = True
                        dg.UpdateGrid()
                        If dg Is Me.grdInbox Then CheckForUnsentEmailAndFaxes(dg)
                        Me.mLockDeliveryGrid = False
                    End If

                    dg.Focus()

                    Dim outBarSel As C1.Win.C1FlexGrid.CellRange = dg.Selection
                    ' With no valid selection, the cursor moves to the first non-fixed cell. For
                    ' example, with 1 fixed row and 5 rows, Row becomes 1. Empty grids are left
                    ' unchanged.
                    If Not outBarSel.IsValid Then
                        If dg.Rows.Count > dg.Rows.Fixed Then dg.Row = dg.Rows.Fixed
                        If dg.Cols.Count > dg.Cols.Fixed Then dg.Col = dg.Cols.Fixed
                    End If
                End If
            End If

        Catch ex As Exception
            ShowError("Error selecting Files page.", ex)
        Finally
            ' The cursor is restored even when loading fails.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub AmsOutlookBarFavorites_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles AmsFavorites.ControlAdded
        ' Handled the same way as the files bar: any added control triggers a height
        ' recalculation.
        SetOutBarHeight(DirectCast(sender, C1.Win.C1Command.C1OutBar))
    End Sub

#End Region

#End Region

End Class 'mdiMain
