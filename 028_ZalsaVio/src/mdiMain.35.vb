Imports System.Threading
Imports Microsoft.Win32
Imports C1.Win.C1Command
Imports Draderex.Utils
Imports TelvaRen

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Left pane tabs"
    ''' <summary>The left pane's tabs by index (MENU_TAB_INDEX, FAVORITES_TAB_INDEX, FILES_TAB_INDEX).</summary>
    Private Enum TabType
        Menu = 0
        Favorites = 1
        Files = 2
    End Enum
#End Region

#Region "Load"
    ''' <summary>
    ''' Sets up what the pieces of this form expect before the first connection: the UI thread's
    ''' synchronization context (channel and tunnel events are posted to it), the connection
    ''' object, the server command dispatchers of both channels, the timers, the mail lock, the
    ''' tabbed MDI area, the toolbars and outlook bars, the starting menu font, the power events and
    ''' the child forms' full-screen, float and dock calls.
    ''' </summary>
    Private Sub mdiMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            GarreFenDlg.LogMessage("In mdiMain:mdiMain_Load")
            mSettingUpMdiForm = True
            mClientStartedDateTime = cUtils.GetDateTime
            mdiMinimumSize = Me.MinimumSize

            ' Channel and tunnel events arrive on their own threads and are posted here.
            WinFormSyncContext = SynchronizationContext.Current
            If WinFormSyncContext Is Nothing Then WinFormSyncContext = New WindowsFormsSynchronizationContext
            _mailSyncLocker = New Object

            If oConn Is Nothing Then
                oConn = New Draderex.Utils.Connection
                With oConn
                    .DefaultPort = DefaultPort
                    .Port = DefaultPort
                End With
            End If

            ' Each record the menu processor or the delivery process sends is dispatched by command.
            AddHandler oByteConv.ProcessCommands, AddressOf ProcessCommandFromServersMenuProcess
            AddHandler oDeliveryByteConv.ProcessCommands, AddressOf ProcessCommandFromServersDeliveryProcess

            ' The session timer counts seconds (60 ticks a minute), the shut-down timer checks the
            ' idle hours of a signed-out client each minute, the byte count refreshes each second.
            mSessionTimer.Interval = 1000
            mShutDownClientTimer.Interval = 60000
            mUpdateByteCountTimer = New System.Windows.Forms.Timer With {.Interval = 1000}

            ' The screens open as tabs of this window.
            TabViewMgr.MdiParent = Me
            TabViewMgr.View = TabView

            TelvaRenMDIChildForm.mToggleMdiParentFullScreen = AddressOf ToggleMax
            TelvaRenMDIChildForm.mFullScreenTheForm = AddressOf FullScreenTheForm
            TelvaRenMDIChildForm.mUnFullScreenTheForm = AddressOf UnFullScreenTheForm
            TelvaRenMDIChildForm.mFloatTelvaRenMDIChildForm = AddressOf FloatTelvaRenMDIChildForm
            TelvaRenMDIChildForm.mDockFloatingForm = AddressOf DockFloatingForm

            AddOutlookBarControls()
            InitializeToolbars()
            FavoritesPage.FavoritesContainer = AmsFavorites
            ' The menus, tabs and status bar start in the font nearest the standard grid font's share
            ' of the screen; a size the user has saved replaces it at sign-on (LoadSchemes).
            cUtils.MenuFontIndex = Common.GetFontIndexBasedOnPercentScreenHeight(Common.StdGridCharPctOfScreen)

            AddHandler SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

            Me.Text = DRADEREX_NOT_CONNECTED
            SetConnectedState(False)
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:mdiMain_Load", ex)
        Finally
            mSettingUpMdiForm = False
        End Try
    End Sub

    ''' <summary>
    ''' Once the window shows, the arguments (or a connection file) are read and the client
    ''' connects; missing values bring the Login dialog or the connection manager.
    ''' </summary>
    Private Sub mdiMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ProcessCommandLineArgs()
    End Sub
#End Region

#Region "Sign-on again"
    ''' <summary>After the server refused the sign-on (SYYSIGN): connect again; the cleared
    ''' password brings the Login dialog.</summary>
    Private Sub RetrySignOn()
        SignOnAgain()
    End Sub

    ''' <summary>After ALREADY, when the user chose to end the other session: connect again and sign
    ''' on asking the server to terminate the prior session (mTerminatePriorSession is "Y").</summary>
    Private Sub SendPriorSessionInfoToTheServer()
        SignOnAgain()
    End Sub

    ''' <summary>After EXPIRED: connect again; the expired password brings the Login dialog with the
    ''' new password fields, and SignonRet carries the new password.</summary>
    Private Sub AskUserIForANewPassword()
        SignOnAgain()
    End Sub

    ''' <summary>After EXPIREDWARNING: connect again unless signed in already.</summary>
    Private Sub RequestSignOnIfNecessary()
        SignOnAgain()
    End Sub

    Private Sub SignOnAgain()
        Try
            If mUserSignedIn OrElse mApplicationIsClosingDown Then Exit Sub

            If Not ConnectToServer() Then UserCancelledSignOn()
        Catch ex As Exception
            ShowError("An error occurred signing on again.", ex)
        End Try
    End Sub
#End Region

#Region "Favorites and Files pages"
    ''' <summary>
    ''' Creates the user's Favorites and Files pages from MuClientOutPages, empty: a page's
    ''' favorites or documents are loaded when it is first shown. The built-in pages (My
    ''' Favorites, InBox, Deleted) are kept; My Favorites gets its stored page id, or a new one
    ''' that is stored.
    ''' </summary>
    Private Sub CreateEmptyFavoritesAndFilesTabPages()
        Try
            mOutLookPagesLoaded = True
            Using da As New Pervasive.Data.SqlClient.PsqlDataAdapter("Select OutPageID, OutPageIndex, OutPageText, TabPageIndex From MuClientOutPages Where UserName=? Order By TabPageIndex, OutPageIndex", oAcntDb.Conn), dt As New DataTable
                da.SelectCommand.Parameters.Add(New Pervasive.Data.SqlClient.PsqlParameter("UserName", oConn.UserID.ToUpper))
                da.Fill(dt)
                For Each dr As DataRow In dt.Rows
                    Dim pageText As String = Convert.ToString(dr("OutPageText")).TrimEnd
                    Dim pageGuid As String = Convert.ToString(dr("OutPageID")).TrimEnd
                    Select Case Convert.ToInt32(dr("TabPageIndex"))
                        Case FAVORITES_TAB_INDEX
                            If pageText = C1OutPageFavorites.Text Then
                                C1OutPageFavorites.OutPageGuid = pageGuid
                            ElseIf FindOutPage(AmsFavorites, pageText) Is Nothing Then
                                Dim opg As New outPage With {.Text = pageText, .Name = pageText, .TabStop = True, .OutPageGuid = pageGuid}
                                opg.TabIndex = FAVORITES_TAB_INDEX
                                Dim grd As New FavoritesPage
                                grd.BackColor = FavoritesBackColor
                                grd.ButtonLookEnforceVert = True
                                grd.ButtonLookVert = ButtonLookFlags.Text
                                grd.Dock = DockStyle.Fill
                                grd.Horizontal = False
                                grd.Movable = False
                                grd.CtxToolbarMenu.FindInMenuTree = AddressOf FindinMenuTree
                                grd.CtxToolbarMenu.AddOutPageFavorites = AddressOf AddOutPageFavorites
                                grd.Command1 = C1Command1
                                grd.TabStop = True
                                opg.Controls.Add(grd)
                                AmsFavorites.Pages.Add(opg)
                            End If
                        Case FILES_TAB_INDEX
                            If FindOutPage(AmsFiles, pageText) Is Nothing Then
                                AddOutPage(pageText)
                                Dim added As outPage = TryCast(FindOutPage(AmsFiles, pageText), outPage)
                                If added IsNot Nothing Then added.OutPageGuid = pageGuid
                            End If
                    End Select
                Next
            End Using
            If String.IsNullOrEmpty(C1OutPageFavorites.OutPageGuid) Then
                C1OutPageFavorites.OutPageGuid = System.Guid.NewGuid.ToString
                AddPageToDatabase(C1OutPageFavorites)
            End If
        Catch ex As Exception
            ShowError("An error occurred creating the Favorites and Files pages.", ex)
        End Try
    End Sub

    Private Shared Function FindOutPage(ByVal bar As C1OutBar, ByVal pageText As String) As C1OutPage
        For Each page As C1OutPage In bar.Pages
            If String.Equals(page.Text, pageText, StringComparison.OrdinalIgnoreCase) Then Return page
        Next
        Return Nothing
    End Function
#End Region

#Region "State names"
    ''' <summary>
    ''' The name of a tunnel or channel state as the log and the Connecting window show it. The
    ''' state enums give other names to the same values; the first declared (real) name is used.
    ''' </summary>
    Private Shared Function StateName(ByVal state As [Enum]) As String
        For Each field As System.Reflection.FieldInfo In state.GetType.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
            If field.GetValue(Nothing).Equals(state) Then Return field.Name
        Next
        Return state.ToString
    End Function
#End Region

End Class
