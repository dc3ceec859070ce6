' Builds and runs a pop-up start menu with fixed top entries (menu tree, favorites, recent
' deliveries, recent history, search, show/hide tabs) and a changing block of recent items
' inserted above them. Content comes from a comma-separated menu file (LoadMenus) and from
' database tables (favorites, history, deliveries, recent items). Each Load method clears its
' strip and rebuilds it, and every entry carries its data in UserData as a TreeNodeTag or
' RowFileInfo. Item clicks hide the menu and raise StartMenuOption, OpenDeliveryItem or
' ShowHideMenu for the owner to act on. The Show More/Less entries step counts in the user
' settings by ten between MinItemsToShow and MaxItemsToShow, raise UpdateEnvironmentSettings and
' reload the list. Two renderer classes draw the highlight; the one on deliveries reports the
' focused item so a thumbnail of an .ARF file can open beside it while AutoClose and focus are
' adjusted.
Imports System.ComponentModel
Imports SoltaVel
Imports Draderex.Utils
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>
''' Fills nothing by itself: the owner calls LoadMenus, LoadFavorites, LoadDeliveries, LoadHistory
''' and LoadRecentItems to populate the strips, and handles the events to act on choices.
''' </summary>
Public Class StartMenuEx
    Inherits Object
#Region "Declarations"
    ''' <summary>
    ''' Set to True in LoadFavorites' Finally block, so it reads True after the first attempt even
    ''' when that attempt failed; exposed through FavoritesLoaded.
    ''' </summary>
    Private mFavoritesLoaded As Boolean
    ''' <summary>
    ''' Set in LoadDeliveries' Finally block, so DeliveriesLoaded is True after any attempt, failed
    ''' ones included.
    ''' </summary>
    Private mDeliveriesLoaded As Boolean
    ''' <summary>
    ''' Holds the SearchMenus results: a bold header, a separator, then one entry per match. It is
    ''' shown on its own rather than as any item's drop-down, so SetMenuFont never reaches it.
    ''' </summary>
    Private ctxSearch As amsContextMenuStrip = New amsContextMenuStrip()
    ''' <summary>
    ''' Guards the one-time insertion of the separator and the "Show More/Less Recent Items" entry
    ''' in AddRecentItem. Nothing resets it, and RemoveRecentItems leaves those two entries in
    ''' place, so they survive reloads.
    ''' </summary>
    Private mAddedRecentItemsShowMoreLess As Boolean
    ''' <summary>
    ''' Delivery item last reported by the deliveries renderer. DeliveryItemChanged compares against
    ''' it to ignore repeat reports for the same item, and the thumbnail handlers reselect it after
    ''' the preview closes.
    ''' </summary>
    Private mLastToolStripMenuItem As amsToolStripMenuItem
    ''' <summary>
    ''' True while LoadHistory replays stored rows through AddToHistory; it keeps AddToHistory from
    ''' restamping and reinserting those rows and makes SaveHistory return at once.
    ''' </summary>
    Private mLoadingHistory As Boolean
    ''' <summary>
    ''' Fixed top-level entries built in New. mTsmiMenu gets its drop-down in LoadMenus, while
    ''' Favorites, Recent Deliveries and Recent History own ctxFavs, ctxDelivs and ctxHistory, so
    ''' clearing either side clears the same list.
    ''' </summary>
    Private mTsmiMenu As amsToolStripMenuItem
    Private mTsmiFavorites As amsToolStripMenuItem
    Private mTsmiRecentDelivs As amsToolStripMenuItem
    Private mTsmiRecentHistory As amsToolStripMenuItem
    Private mTsmiShowHideMenuTabs As amsToolStripMenuItem
    Private mTsmiSearch As amsToolStripMenuItem
    ''' <summary>
    ''' Result of the schema check in LoadHistory and LoadRecentItems: True only when the catalog
    ''' lists a DateTimeRun field for MuClientHistory. AddToHistory and SaveHistory write rows only
    ''' while it is True.
    ''' </summary>
    Private mCanLoadSaveHistory As Boolean
    ''' <summary>
    ''' Raised with the chosen node's tag by menu-tree, recent-item, search-result, favorite and
    ''' history clicks; the owner decides what to run.
    ''' </summary>
    Public Event StartMenuOption(ByVal ts As TreeNodeTag)
    Public Event ShowHideMenu(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' DeliveriesClick is the only place here that raises this, and it passes True for OpenFile.
    ''' </summary>
    Public Event OpenDeliveryItem(ByVal rfi As RowFileInfo, ByVal OpenFile As Boolean)
    ''' <summary>
    ''' Raised after a Show More/Less click changes a count in UserSettings, before the affected
    ''' list is reloaded.
    ''' </summary>
    Public Event UpdateEnvironmentSettings()
    ''' <summary>
    ''' Thumbnail preview form for the focused .ARF delivery; DeliveryItemChanged closes the current
    ''' one before it opens another.
    ''' </summary>
    Private mRvtn As ReportViewerThumbnail
    ''' <summary>
    ''' True only while Thumbnail_KeyDown runs; Thumbnail_LostFocus reads it.
    ''' </summary>
    Private mKeyDown As Boolean
    ''' <summary>
    ''' Set by the owner through StartButton. Arrow-key handling is skipped while it is Nothing;
    ''' SearchMenus also reads it and its Parent.Parent to place the input box and the results.
    ''' </summary>
    Private mStartButton As Button


    ''' <summary>
    ''' Renderer for every plain sub-menu built here. ItemFocused is raised from painting, so it
    ''' fires each time a highlighted item repaints rather than once per selection change; listeners
    ''' must tolerate repeats, as DeliveryItemChanged does with mLastToolStripMenuItem. Only the
    ''' instance on ctxDelivs has a listener.
    ''' </summary>
    Public Class AmsContextMenuRenderer
        Inherits ToolStripProfessionalRenderer

        Public Event ItemFocused(ByVal tsi As amsToolStripMenuItem)

        ''' <summary>
        ''' Draws the default background first, then for a selected or pressed item fills it inset
        ''' by one pixel with the color table's MenuItemSelected color and outlines it in the item's
        ''' ForeColor. The cast in the event expects every highlighted item to be an
        ''' amsToolStripMenuItem.
        ''' </summary>
        Protected Overloads Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderMenuItemBackground(e)
            If e.Item.Selected Or e.Item.Pressed Then
                Dim b As New SolidBrush(Me.ColorTable.MenuItemSelected)
                e.Graphics.FillRectangle(b, 1, 1, e.Item.Bounds.Width - 2, e.Item.Bounds.Height - 2)
                e.Graphics.DrawRectangle(New Pen(e.Item.ForeColor), 2, 0, e.Item.Bounds.Width - 4, e.Item.Bounds.Height - 1)
                b.Dispose()

                RaiseEvent ItemFocused(CType(e.Item, amsToolStripMenuItem))
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Renderer for the start menu itself: it writes " AMS" vertically in the image margin and
    ''' shifts item highlights to the right of that margin.
    ''' </summary>
    Public Class AmsMainContextMenuRenderer
        Inherits ToolStripProfessionalRenderer

        ''' <summary>
        ''' Width of the image margin from the last OnRenderImageMargin call; zero until the margin
        ''' has been drawn once, and used to offset the highlight in OnRenderMenuItemBackground.
        ''' </summary>
        Private mImageMarginWidth As Integer

        Public Event ItemFocused(ByVal tsi As amsToolStripMenuItem)
        ''' <summary>
        ''' Keeps the base margin background, then draws the caption over it.
        ''' </summary>
        Protected Overloads Overrides Sub OnRenderImageMargin(ByVal e As ToolStripRenderEventArgs)
            MyBase.OnRenderImageMargin(e)
            Dim txt As String = " AMS"
            Dim sf As New StringFormat(StringFormatFlags.DirectionVertical)
            Dim fnt As New Font("Arial", 12.0F, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Dim p As New Point(e.AffectedBounds.Left, e.AffectedBounds.Top)
            Dim s As SizeF = e.Graphics.MeasureString(txt, fnt, p,
                sf)

            Me.mImageMarginWidth = e.AffectedBounds.Width
            ' Moving the origin to the margin's bottom-right corner and turning 180 degrees flips
            ' the vertical text drawn from the new origin, so the caption runs up from the bottom
            ' of the margin.
            e.Graphics.TranslateTransform(e.AffectedBounds.Width, e.AffectedBounds.Height)
            e.Graphics.RotateTransform(180)
            e.Graphics.DrawString(txt, fnt, New SolidBrush(Me.ColorTable.MenuBorder),
                0, 0, sf)
        End Sub

        ''' <summary>
        ''' Unlike the plain renderer, the base background is not drawn; a selected or pressed item
        ''' gets a fill and black outline that start one pixel past the image margin, leaving the
        ''' caption strip untouched.
        ''' </summary>
        Protected Overloads Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
            If e.Item.Selected Or e.Item.Pressed Then
                Dim b As New SolidBrush(Me.ColorTable.MenuItemSelected)
                e.Graphics.FillRectangle(b, Me.mImageMarginWidth + 1, 1, e.Item.Bounds.Width - 2, e.Item.Bounds.Height - 2)
                e.Graphics.DrawRectangle(Pens.Black, Me.mImageMarginWidth + 1, 0, e.Item.Bounds.Width - Me.mImageMarginWidth - 3, e.Item.Bounds.Height - 3)
                b.Dispose()

                RaiseEvent ItemFocused(CType(e.Item, amsToolStripMenuItem))
            End If
        End Sub

    End Class
    Public Property StartButton() As Button
        Get
            Return mStartButton
        End Get
        Set(ByVal value As Button)
            mStartButton = value
        End Set
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow it: assigning a new strip through
    ''' ctxStartMenu moves those three handlers to it, while the PreviewKeyDown handler and the
    ''' items added in New stay with the old strip.
    ''' </summary>
    Private WithEvents mctxStartMenu As amsContextMenuStrip = New amsContextMenuStrip()
    Public Property ctxStartMenu() As amsContextMenuStrip
        Get
            Return mctxStartMenu
        End Get
        Set(ByVal value As amsContextMenuStrip)
            mctxStartMenu = value
        End Set
    End Property
    ''' <summary>
    ''' Restarted when the start menu closes and reset when it opens, so while closed it reads the
    ''' time since the last close and while open it reads zero.
    ''' </summary>
    Public Property CloseSw() As Stopwatch
        Get
            Return mCloseSw
        End Get
        Set(ByVal value As Stopwatch)
            mCloseSw = value
        End Set
    End Property
    ''' <summary>
    ''' MaxItemsToShow and MinItemsToShow bound every Show More/Less step and decide when those
    ''' entries are enabled. Both start at zero, so the owner sets them before the steps give useful
    ''' counts.
    ''' </summary>
    Public Property MaxItemsToShow() As Integer
        Get
            Return mMaxItemsToShow
        End Get
        Set(ByVal value As Integer)
            mMaxItemsToShow = value
        End Set
    End Property
    Public Property MinItemsToShow() As Integer
        Get
            Return mMinItemsToShow
        End Get
        Set(ByVal value As Integer)
            mMinItemsToShow = value
        End Set
    End Property
    Public ReadOnly Property FavoritesLoaded() As Boolean
        Get
            Return mFavoritesLoaded
        End Get
    End Property
    Public ReadOnly Property DeliveriesLoaded() As Boolean
        Get
            Return mDeliveriesLoaded
        End Get
    End Property
#End Region

#Region "Menu Vars"
    Private mCloseSw As Stopwatch = New Stopwatch()
    Private mMaxItemsToShow As Integer
    Private mMinItemsToShow As Integer
    ''' <summary>
    ''' Strips for menu levels one to four. LoadMenus replaces levels two to four with a new strip
    ''' each time a parent gets its first child, so each field holds the most recently started strip
    ''' at its level, not the whole level.
    ''' </summary>
    Private ctxMenuLevel1 As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxMenuLevel2 As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxMenuLevel3 As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxMenuLevel4 As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxFavs As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxDelivs As amsContextMenuStrip = New amsContextMenuStrip()
    Private ctxHistory As amsContextMenuStrip = New amsContextMenuStrip()
    ''' <summary>
    ''' Number of recent-item entries currently at the top of ctxStartMenu; AddRecentItem and
    ''' RemoveRecentItems keep it in step, and MoreLessRecentItemsOpening compares it with the
    ''' bounds.
    ''' </summary>
    Private mRecentItemsCount As Integer
    ''' <summary>
    ''' Source of the font applied to the whole menu tree when the start menu opens.
    ''' </summary>
    Private myParent As StatusBarMdiMain

#End Region

    ''' <summary>
    ''' Builds the fixed start-menu skeleton. A failing step is shown through GarreFenDlg.ShowError
    ''' rather than thrown, so the caller gets a partly built object.
    ''' </summary>
    Public Sub New(ByVal Parent As StatusBarMdiMain)

        Try


            Me.myParent = Parent

            ctxSearch.ShowImageMargin = False
            ctxSearch.Renderer = New AmsContextMenuRenderer()
            Dim FavsRenderer As New AmsContextMenuRenderer()
            Me.ctxFavs.Renderer = FavsRenderer
            Me.ctxFavs.ShowImageMargin = False
            Me.ctxFavs.OwnerItem = Me.mTsmiFavorites
            Me.ctxFavs.ShowItemToolTips = True
            ' ctx_PreviewKeyDown is attached to favorites, deliveries, history and the start menu,
            ' but not to ctxSearch or the menu-tree strips.
            AddHandler Me.ctxFavs.PreviewKeyDown, AddressOf ctx_PreviewKeyDown
            Dim DelivsRenderer As New AmsContextMenuRenderer()
            ' Only the deliveries renderer is wired to DeliveryItemChanged, so thumbnail previews
            ' appear for delivery items alone.
            AddHandler DelivsRenderer.ItemFocused, AddressOf DeliveryItemChanged
            Me.ctxDelivs.Renderer = DelivsRenderer
            ' When the deliveries list closes, focus goes back to the start menu so keyboard
            ' navigation continues there.
            AddHandler Me.ctxDelivs.Closing, AddressOf ctxDelivs_Closing
            Me.ctxDelivs.ShowImageMargin = False
            Me.ctxDelivs.OwnerItem = Me.mTsmiRecentDelivs
            Me.ctxDelivs.ShowItemToolTips = True
            AddHandler Me.ctxDelivs.PreviewKeyDown, AddressOf ctx_PreviewKeyDown
            Dim HistoryRenderer As New AmsContextMenuRenderer()
            Me.ctxHistory.Renderer = HistoryRenderer
            Me.ctxHistory.ShowImageMargin = False
            Me.ctxHistory.OwnerItem = Me.mTsmiRecentHistory
            Me.ctxHistory.ShowItemToolTips = True
            AddHandler Me.ctxHistory.PreviewKeyDown, AddressOf ctx_PreviewKeyDown
            AddHandler Me.ctxStartMenu.PreviewKeyDown, AddressOf ctx_PreviewKeyDown
            With Me.ctxStartMenu
                .Renderer = New AmsMainContextMenuRenderer()
                .ShowItemToolTips = True
                .ShowImageMargin = True
                ' Entries are added in a fixed order; AddRecentItem later inserts recent items and
                ' their More/Less entry at index 0, above all of these.
                Me.mTsmiMenu = New amsToolStripMenuItem()
                Me.mTsmiMenu.Text = "Menu"
                .Items.Add(Me.mTsmiMenu)
                Me.mTsmiFavorites = New amsToolStripMenuItem()
                Me.mTsmiFavorites.Text = "Favorites"
                Me.mTsmiFavorites.DropDown = ctxFavs
                .Items.Add(Me.mTsmiFavorites)
                Me.mTsmiRecentDelivs = New amsToolStripMenuItem()
                Me.mTsmiRecentDelivs.Text = "Recent Deliveries"
                Me.mTsmiRecentDelivs.DropDown = Me.ctxDelivs
                .Items.Add(Me.mTsmiRecentDelivs)
                Me.mTsmiRecentHistory = New amsToolStripMenuItem()
                Me.mTsmiRecentHistory.Text = "Recent History"
                Me.mTsmiRecentHistory.DropDown = Me.ctxHistory
                .Items.Add(Me.mTsmiRecentHistory)

                Me.mTsmiSearch = New amsToolStripMenuItem()
                Me.mTsmiSearch.Text = "Search Menus"
                AddHandler Me.mTsmiSearch.Click, AddressOf SearchMenus
                .Items.Add(Me.mTsmiSearch)

                Me.mTsmiShowHideMenuTabs = New amsToolStripMenuItem()
                Me.mTsmiShowHideMenuTabs.Text = "Show/Hide Menu Tabs"
                AddHandler Me.mTsmiShowHideMenuTabs.Click, AddressOf ShowHideMenuTabsClick
                .Items.Add(Me.mTsmiShowHideMenuTabs)
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_New.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the favorites drop-down in two passes: first one entry per favorites page of the
    ''' current user, each with an empty sub-strip and its page ID in UserData, then for each page
    ''' its command rows, each carrying a TreeNodeTag and FavoritesClick.
    ''' </summary>
    Public Sub LoadFavorites()

        Dim dTbl As DataTable
        Try
            Me.ctxFavs.Items.Clear()
            Me.ctxFavs.ShowItemToolTips = True

            ' Pages are matched on the upper-cased user ID and the favorites tab index, ordered by
            ' OutPageIndex, so menu order follows the stored index.
            dTbl = MdiMainFrm.oAcntDb.GetDataTable("SELECT OutPageID, OutPageIndex, OutPageText, TabPageIndex FROM MuClientOutPages " &
                                                  "Where UserName = '" & cUtils.CleanSqlString(DirectCast(cUtils.Connection, Draderex.Utils.Login).UserID.ToUpper) & "' and TabPageIndex = " & MdiMainFrm.FAVORITES_TAB_INDEX & " Order by OutPageIndex", False)
            If Not (dTbl Is Nothing) Then
                For Each rw As DataRow In dTbl.Rows
                    Dim ts As New amsToolStripMenuItem
                    ts.Text = rw("OutPageText").ToString.TrimEnd
                    ts.ToolTipText = ts.Text
                    ts.UserData = rw("OutPageID")
                    Dim ctx = New amsContextMenuStrip
                    ctx.ShowImageMargin = False
                    ctx.Renderer = New AmsContextMenuRenderer
                    ts.DropDown = ctx
                    Me.ctxFavs.Items.Add(ts)
                Next
                dTbl = Nothing
                ' mTsmiFavorites.DropDownItems is the same collection as ctxFavs.Items, because
                ' New made ctxFavs its drop-down.
                For Each ats As amsToolStripMenuItem In Me.mTsmiFavorites.DropDownItems
                    ' One query per page, keyed on the page ID saved in UserData; a page with no
                    ' command rows keeps an empty sub-strip.
                    dTbl = MdiMainFrm.oAcntDb.GetDataTable("Select CommandText, MenuOption, ModDescription From MuClientOutPageCmnds Where OutPageID='" & cUtils.CleanSqlString(ats.UserData.ToString) & "' Order By OutPageIndex Asc", False)
                    If Not (dTbl Is Nothing) Then
                        For Each rw As DataRow In dTbl.Rows
                            Dim ts As New amsToolStripMenuItem
                            ts.Text = Convert.ToString(rw("CommandText")).TrimEnd
                            Dim tnt As New TreeNodeTag
                            tnt.MenuOption = Convert.ToString(rw("MenuOption")).TrimEnd
                            tnt.ModDescription = rw("modDescription").ToString.TrimEnd
                            ts.ToolTipText = "MenuOption: " + tnt.MenuOption
                            ts.UserData = tnt
                            AddHandler ts.Click, AddressOf FavoritesClick
                            ats.DropDownItems.Add(ts)
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_LoadFavorites.", ex)
        Finally
            If Not (dTbl Is Nothing) Then dTbl.Dispose()
            Me.mFavoritesLoaded = True
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the Recent History list from MuClientHistory. The Show More or Less entry is added
    ''' first and every history entry is inserted at index 0, so that entry ends up last.
    ''' </summary>
    Public Sub LoadHistory()


        Dim lTags As New List(Of TreeNodeTag)
        Try
            Me.mLoadingHistory = True
            Dim dTbl As DataTable
            Me.ctxHistory.Items.Clear()
            ' ctxHistory is mTsmiRecentHistory's drop-down, so this clears the same list again.
            Me.mTsmiRecentHistory.DropDownItems.Clear()
            Dim ctxShowHideHist As New amsContextMenuStrip
            ctxShowHideHist.ShowImageMargin = False
            ctxShowHideHist.Renderer = New AmsContextMenuRenderer
            Dim tsmi As New amsToolStripMenuItem
            ' Show More must stay at index 0 and Show Less at index 1; MoreLessHistoryOpening
            ' enables them by position.
            AddHandler tsmi.Click, AddressOf ShowMoreHistoryItemsClick
            tsmi.Text = "Show More"
            tsmi.ToolTipText = "Show More items in the list."
            ctxShowHideHist.Items.Add(tsmi)
            tsmi = New amsToolStripMenuItem
            AddHandler tsmi.Click, AddressOf ShowLessHistoryItemsClick
            tsmi.Text = "Show Less"
            tsmi.ToolTipText = "Show Less items in the list."
            ctxShowHideHist.Items.Add(tsmi)
            AddHandler ctxShowHideHist.Opening, AddressOf MoreLessHistoryOpening
            Dim tsmiHistShowHide As New amsToolStripMenuItem
            tsmiHistShowHide.DropDown = ctxShowHideHist
            tsmiHistShowHide.Text = "Show More or Less"
            Me.ctxHistory.Items.Add(tsmiHistShowHide)
            Try
                mCanLoadSaveHistory = True
                ' Looks in the x$Field and X$File catalog tables for a DateTimeRun field on
                ' MuClientHistory. If none is returned or the query throws, history is neither
                ' loaded nor saved and the list keeps only the More/Less entry; Exit Sub still
                ' runs the Finally block.
                If MdiMainFrm.oAcntDb.ExecuteScaler("Select * from x$Field Where Xe$File in (Select Xf$Id from X$File Where Xf$Name='MuClientHistory') and Xe$Name='DateTimeRun'") Is Nothing Then
                    mCanLoadSaveHistory = False
                    Exit Sub
                End If
            Catch ex_Trap As Pervasive.Data.SqlClient.PsqlException
                mCanLoadSaveHistory = False
                Exit Sub
            End Try


            ' Reads at most HistoryItemsToShow rows for the upper-cased user, newest first;
            ' DateTimeRun comes back as text and is kept in ButtonText for the tooltip.
            dTbl = MdiMainFrm.oAcntDb.GetDataTable("SELECT  TOP " & UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow &
                                                   " MenuOption, Description, convert(DateTimeRun, SQL_CHAR) as DateTimeRun " &
                                                   "FROM MuClientHistory Where UserName = '" & cUtils.CleanSqlString(DirectCast(cUtils.Connection, Draderex.Utils.Login).UserID.ToUpper) & "' Order by DateTimeRun Desc", False)

            If Not (dTbl Is Nothing) Then

                For Each rw As DataRow In dTbl.Rows
                    Dim ts As New TreeNodeTag
                    ts.MenuOption = rw("MenuOption").ToString.TrimEnd
                    ts.ModDescription = rw("Description").ToString.TrimEnd
                    ts.ButtonText = rw("DateTimeRun").ToString
                    lTags.Add(ts)
                Next
                ' Replays oldest first because AddToHistory inserts at the top: rows T3, T2, T1
                ' (newest first) are added as T1, T2, T3 and end up shown as T3, T2, T1.
                For i As Integer = lTags.Count - 1 To 0 Step -1
                    Me.AddToHistory(lTags(i))
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_LoadHistory.", ex)
        Finally
            ' Reset in Finally so AddToHistory and SaveHistory return to normal after a failure or
            ' an early exit.
            Me.mLoadingHistory = False
        End Try

    End Sub

    ''' <summary>
    ''' Adds one entry to the top of the history list. Outside LoadHistory it also stamps the
    ''' current time into ts.ButtonText and, when saving is possible, writes the row at once. The
    ''' passed tag is changed in place.
    ''' </summary>
    Public Sub AddToHistory(ByVal ts As TreeNodeTag)
        Try

            Dim tsmi As New amsToolStripMenuItem
            ' The label falls back to MenuOption when there is no description; AddRecentItem and
            ' its lookup use the same rule.
            If ts.ModDescription Is Nothing OrElse ts.ModDescription.Length = 0 Then
                tsmi.Text = ts.MenuOption
            Else
                tsmi.Text = ts.ModDescription
            End If
            tsmi.UserData = ts
            If Not Me.mLoadingHistory Then
                ' LevelID 1000 marks an entry not yet in the database; SaveHistory writes entries
                ' still carrying it and resets them to 0. It stays 1000 while mCanLoadSaveHistory
                ' is False.
                ts.LevelID = 1000

                ' Same pattern AddRecentItem uses for a tag without a ButtonText.
                ts.ButtonText = Format(cUtils.GetDateTime, "yyyy-MM-dd HH:mm:ss")
                If mCanLoadSaveHistory Then
                    ' Inserts user, MenuOption, ModDescription and the timestamp, each passed
                    ' through cUtils.CleanSqlString. If this raises, the steps after it are
                    ' skipped, so the entry is not added to the menu either.
                    MdiMainFrm.oAcntDb.ExecuteNonQueryReturnException("Insert Into MuClientHistory VALUES('" & cUtils.CleanSqlString(DirectCast(cUtils.Connection, Draderex.Utils.Login).UserID.ToUpper) & "','" & cUtils.CleanSqlString(ts.MenuOption) & "','" & cUtils.CleanSqlString(ts.ModDescription) & "','" & cUtils.CleanSqlString(ts.ButtonText) & "')")
                    ts.LevelID = 0
                End If
            End If
            tsmi.ToolTipText = "Menu Option: " & ts.MenuOption & vbCrLf & "Date/Time Run: " & ts.ButtonText
            AddHandler tsmi.Click, AddressOf HistoryClick
            ctxHistory.Items.Insert(0, tsmi)

        Catch ex As Exception
            ' A duplicate-key failure, recognised by the inner exception's message text, is
            ' dropped without a message; any other error is shown.
            If ex.InnerException IsNot Nothing Then
                If ex.InnerException.Message.Contains("The record has a key field containing a duplicate value") Then
                Else
                    GarreFenDlg.ShowError("An exception occurred in StartMenu_AddToHistory.", ex)
                End If
            Else
                GarreFenDlg.ShowError("An exception occurred in StartMenu_AddToHistory.", ex)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Writes every history entry still marked LevelID 1000 and clears the mark, so entries added
    ''' while saving was unavailable can be stored later.
    ''' </summary>
    Public Sub SaveHistory()
        Try
            ' Not binds tighter than Or, so this reads (Not mCanLoadSaveHistory) Or
            ' mLoadingHistory.
            If Not mCanLoadSaveHistory Or mLoadingHistory Then
                Exit Sub
            End If

            ' The Try surrounds the whole loop, so the first exception, a suppressed duplicate key
            ' included, ends the pass and later entries stay marked for the next call.
            For Each tsmi As amsToolStripMenuItem In Me.mTsmiRecentHistory.DropDownItems
                If TypeOf (tsmi.UserData) Is TreeNodeTag Then
                    Dim ts As TreeNodeTag = tsmi.UserData
                    If ts.LevelID = 1000 Then
                        MdiMainFrm.oAcntDb.ExecuteNonQueryReturnException("Insert Into MuClientHistory VALUES('" & cUtils.CleanSqlString(DirectCast(cUtils.Connection, Draderex.Utils.Login).UserID.ToUpper) & "','" & cUtils.CleanSqlString(ts.MenuOption) & "','" & cUtils.CleanSqlString(ts.ModDescription) & "','" & cUtils.CleanSqlString(ts.ButtonText) & "')")
                        ts.LevelID = 0
                    End If
                End If
            Next
        Catch ex As Exception
            If ex.InnerException IsNot Nothing Then
                If ex.InnerException.Message.Contains("The record has a key field containing a duplicate value") Then
                Else
                    GarreFenDlg.ShowError("An exception occurred in StartMenu.SaveHistory.", ex)
                End If
            Else
                GarreFenDlg.ShowError("An exception occurred in StartMenu.SaveHistory.", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the menu tree under the Menu entry from a comma-separated file. Each line holds
    ''' level, description, menu option and an optional BROKEN flag; lines must appear in tree
    ''' order, each parent before its children.
    ''' </summary>
    Public Sub LoadMenus(ByVal MenuFile As String)

        Try
            Dim sreader As System.IO.FileStream = Nothing
            Dim ctr As Integer = 0
            ' Retries the open up to 30 times, 100 ms apart, about three seconds in all;
            ' FileShare.ReadWrite lets the read proceed while another process has the file open
            ' for writing.
            Do While sreader Is Nothing And ctr < 30
                Try
                    sreader = New System.IO.FileStream(MenuFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Catch ex As Exception
                    ctr += 1
                    System.Threading.Thread.Sleep(100)
                End Try
            Loop
            If sreader Is Nothing Then
                Throw New Exception("In LoadMenus: Cant open Menu.CSV to populate menu tree.")
            End If

            Dim Fstream As System.IO.StreamReader = New System.IO.StreamReader(sreader)
            Dim carr(1) As Char
            carr(0) = ","c
            Dim sline As String
            Dim ss() As String
            Dim oNode As TreeNodeTag
            Dim tsi1 As amsToolStripMenuItem
            Dim tsi2 As amsToolStripMenuItem
            Dim ntsi2 As amsToolStripMenuItem
            Dim tsi3 As amsToolStripMenuItem
            Dim ntsi3 As amsToolStripMenuItem
            Dim tsi4 As amsToolStripMenuItem
            Dim ntsi4 As amsToolStripMenuItem

            Dim prts As ToolStripRenderer = New AmsContextMenuRenderer
            Dim iPrevLevel As Integer
            Dim isi2 As Integer
            Dim isi3 As Integer
            Dim isi4 As Integer
            Dim isi5 As Integer

            ' All four level strips use one shared renderer instance, and strips created later for
            ' new parents reuse it.
            Me.ctxMenuLevel1.Items.Clear()
            Me.ctxMenuLevel1.Renderer = prts
            Me.ctxMenuLevel1.ShowImageMargin = False

            Me.ctxMenuLevel2.Items.Clear()
            Me.ctxMenuLevel2.Renderer = prts
            Me.ctxMenuLevel2.ShowImageMargin = False
            Me.ctxMenuLevel3.Items.Clear()
            Me.ctxMenuLevel3.Renderer = prts
            Me.ctxMenuLevel3.ShowImageMargin = False

            Me.ctxMenuLevel4.Items.Clear()
            Me.ctxMenuLevel4.Renderer = prts
            Me.ctxMenuLevel4.ShowImageMargin = False

            Do While Fstream.Peek <> -1
                sline = Fstream.ReadLine()
                ss = sline.Split(carr)
                oNode = New TreeNodeTag
                ' An empty level field stops the load with a message; entries added from earlier
                ' lines stay in the menu. A non-numeric level makes CInt throw, which the outer
                ' Catch reports.
                If ss(0).Length = 0 Then
                    XtraMessageBox.Show("Menu Item Number is missing in the Menu.txt file!", "Missing Menu Item Number(s)", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Fstream.Close()
                    Exit Sub
                End If
                ' Split returns at least one element, so the first test holds; missing later
                ' fields default to empty strings.
                If ss.Length >= 1 Then oNode.LevelID = CInt(ss(0)) Else oNode.LevelID = 0
                If ss.Length >= 2 Then oNode.ModDescription = ss(1).Trim() Else oNode.ModDescription = ""
                If ss.Length >= 3 Then oNode.MenuOption = ss(2).Trim() Else oNode.MenuOption = ""
                ' A BROKEN fourth field, in any letter case, disables the entry; the disabled
                ' state then also keeps the click handler off.
                If ss.Length >= 4 AndAlso ss(3).ToUpper() = "BROKEN" Then oNode.NodeDisabled = True

                ' In debug builds only, halts when a line's description is exactly "Field
                ' Addition".
                Debug.Assert(oNode.ModDescription <> "Field Addition")

                ' Levels outside 1 to 4 match no Case and add nothing, but still become iPrevLevel
                ' below.
                Select Case oNode.LevelID
                    ' Each level repeats three item styles: an option without a dot gets the text
                    ' option, Chr(149), description and no click handler; an option with a dot
                    ' shows only the description and, if enabled, runs StartMenuOptionClick; an
                    ' empty option becomes a bold, centered, disabled heading framed by Chr(151).
                    Case 1 'Root Node
                        tsi1 = New amsToolStripMenuItem
                        tsi1.ToolTipText = "MenuOption: " + oNode.MenuOption
                        tsi1.UserData = oNode
                        tsi1.Enabled = Not oNode.NodeDisabled
                        If oNode.MenuOption.Length > 0 Then
                            If Not oNode.MenuOption.Contains(".") Then
                                tsi1.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                            Else
                                tsi1.Text = oNode.ModDescription
                                If tsi1.Enabled Then
                                    ' RemoveHandler before AddHandler keeps exactly one
                                    ' subscription even if this code is reached again for the same
                                    ' item.
                                    RemoveHandler tsi1.Click, AddressOf StartMenuOptionClick
                                    AddHandler tsi1.Click, AddressOf StartMenuOptionClick
                                End If
                            End If
                        Else
                            tsi1.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                            tsi1.Font = New Font(tsi1.Font, FontStyle.Bold)
                            tsi1.TextAlign = ContentAlignment.MiddleCenter
                            tsi1.Enabled = False
                        End If
                        ' isi2 keeps the index of the last level-1 item so the next level-2 line
                        ' can find its parent; isi3 and isi4 do the same for levels 2 and 3.
                        isi2 = Me.ctxMenuLevel1.Items.Add(tsi1)
                        ' Reassigned on every level-1 line; it points at ctxMenuLevel1 each time.
                        mTsmiMenu.DropDown = Me.ctxMenuLevel1

                    Case 2  'Level 2 Node
                        ' iPrevLevel is the previous line's level. A level-2 line right after a level-1
                        ' line starts a new strip under that parent, unless the parent already has
                        ' one. Later siblings (iPrevLevel = 2 or deeper) append to the current
                        ' ctxMenuLevel2. Levels 3 and 4 follow the same pattern.
                        If iPrevLevel = 1 Then
                            ' Trace for lines "1,Sales,S", "2,Orders,SO", "3,Entry,SO.1",
                            ' "2,Reports,SR": Sales lands at isi2 = 0; Orders follows a level-1
                            ' line whose item has no children, so a new level-2 strip is made,
                            ' Orders becomes its item 0 and the strip is attached to Sales; Entry
                            ' likewise starts a level-3 strip under Orders; Reports follows a
                            ' level-3 line and is appended to that same level-2 strip as item 1.
                            If Not DirectCast(Me.ctxMenuLevel1.Items(isi2), amsToolStripMenuItem).HasDropDownItems Then
                                Me.ctxMenuLevel2 = New amsContextMenuStrip
                                Me.ctxMenuLevel2.ShowImageMargin = False
                                Me.ctxMenuLevel2.Renderer = prts
                                ntsi2 = New amsToolStripMenuItem
                                ntsi2.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi2.UserData = oNode
                                ntsi2.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi2.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                    Else
                                        ntsi2.Text = oNode.ModDescription
                                        If ntsi2.Enabled Then
                                            RemoveHandler ntsi2.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi2.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi2.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi2.Font = New Font(ntsi2.Font, FontStyle.Bold)
                                    ntsi2.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi2.Enabled = False
                                End If
                                isi3 = Me.ctxMenuLevel2.Items.Add(ntsi2)
                                DirectCast(Me.ctxMenuLevel1.Items(isi2), amsToolStripMenuItem).DropDown = Me.ctxMenuLevel2
                            Else
                                ntsi2 = New amsToolStripMenuItem
                                ntsi2.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi2.UserData = oNode
                                ntsi2.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi2.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                    Else
                                        ntsi2.Text = oNode.ModDescription
                                        If ntsi2.Enabled Then
                                            RemoveHandler ntsi2.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi2.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi2.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi2.Font = New Font(ntsi2.Font, FontStyle.Bold)
                                    ntsi2.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi2.Enabled = False
                                End If
                                isi3 = Me.ctxMenuLevel2.Items.Add(ntsi2)
                            End If
                        Else
                            tsi2 = New amsToolStripMenuItem
                            tsi2.ToolTipText = "MenuOption: " + oNode.MenuOption
                            tsi2.UserData = oNode
                            tsi2.Enabled = Not oNode.NodeDisabled
                            If oNode.MenuOption.Length > 0 Then
                                If Not oNode.MenuOption.Contains(".") Then
                                    tsi2.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                Else
                                    tsi2.Text = oNode.ModDescription
                                    If tsi2.Enabled Then
                                        RemoveHandler tsi2.Click, AddressOf StartMenuOptionClick
                                        AddHandler tsi2.Click, AddressOf StartMenuOptionClick
                                    End If
                                End If
                            Else
                                tsi2.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                tsi2.Font = New Font(tsi2.Font, FontStyle.Bold)
                                tsi2.TextAlign = ContentAlignment.MiddleCenter
                                tsi2.Enabled = False
                            End If
                            isi3 = Me.ctxMenuLevel2.Items.Add(tsi2)
                        End If
                    Case 3  'Level 3 Node
                        If iPrevLevel = 2 Then
                            If Not DirectCast(Me.ctxMenuLevel2.Items(isi3), amsToolStripMenuItem).HasDropDownItems Then
                                Me.ctxMenuLevel3 = New amsContextMenuStrip
                                Me.ctxMenuLevel3.ShowImageMargin = False
                                Me.ctxMenuLevel3.Renderer = prts
                                ntsi3 = New amsToolStripMenuItem
                                ntsi3.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi3.UserData = oNode
                                ntsi3.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi3.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                    Else
                                        ntsi3.Text = oNode.ModDescription
                                        If ntsi3.Enabled Then
                                            RemoveHandler ntsi3.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi3.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi3.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi3.Font = New Font(ntsi3.Font, FontStyle.Bold)
                                    ntsi3.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi3.Enabled = False
                                End If
                                isi4 = Me.ctxMenuLevel3.Items.Add(ntsi3)
                                DirectCast(Me.ctxMenuLevel2.Items(isi3), amsToolStripMenuItem).DropDown = Me.ctxMenuLevel3
                            Else
                                ntsi3 = New amsToolStripMenuItem
                                ntsi3.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi3.UserData = oNode
                                ntsi3.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi3.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                    Else
                                        ntsi3.Text = oNode.ModDescription
                                        If ntsi3.Enabled Then
                                            RemoveHandler ntsi3.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi3.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi3.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi3.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi3.Font = New Font(ntsi3.Font, FontStyle.Bold)
                                    ntsi3.Enabled = False
                                End If
                                isi4 = Me.ctxMenuLevel3.Items.Add(ntsi3)
                            End If
                        Else
                            ' A line that skips a level, such as level 3 right after level 1,
                            ' lands in the strip that level used last, under an earlier parent.
                            tsi3 = New amsToolStripMenuItem
                            tsi3.ToolTipText = "MenuOption: " + oNode.MenuOption
                            tsi3.UserData = oNode
                            tsi3.Enabled = Not oNode.NodeDisabled
                            If oNode.MenuOption.Length > 0 Then
                                If Not oNode.MenuOption.Contains(".") Then
                                    tsi3.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                Else
                                    tsi3.Text = oNode.ModDescription
                                    If tsi3.Enabled Then
                                        RemoveHandler tsi3.Click, AddressOf StartMenuOptionClick
                                        AddHandler tsi3.Click, AddressOf StartMenuOptionClick
                                    End If
                                End If
                            Else
                                tsi3.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                tsi3.TextAlign = ContentAlignment.MiddleCenter
                                tsi3.Font = New Font(tsi3.Font, FontStyle.Bold)
                                tsi3.Enabled = False
                            End If
                            isi4 = Me.ctxMenuLevel3.Items.Add(tsi3)
                        End If
                    Case 4 'Level 4 Node
                        If iPrevLevel = 3 Then
                            If Not DirectCast(Me.ctxMenuLevel3.Items(isi4), amsToolStripMenuItem).HasDropDownItems Then
                                Me.ctxMenuLevel4 = New amsContextMenuStrip
                                Me.ctxMenuLevel4.ShowImageMargin = False
                                Me.ctxMenuLevel4.Renderer = prts
                                ntsi4 = New amsToolStripMenuItem
                                ntsi4.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi4.UserData = oNode
                                ntsi4.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi4.Text = oNode.MenuOption + " " + Chr(149) + " " + oNode.ModDescription
                                    Else
                                        ntsi4.Text = oNode.ModDescription
                                        If ntsi4.Enabled Then
                                            RemoveHandler ntsi4.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi4.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi4.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi4.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi4.Font = New Font(ntsi4.Font, FontStyle.Bold)
                                    ntsi4.Enabled = False
                                End If
                                isi5 = Me.ctxMenuLevel4.Items.Add(ntsi4)
                                DirectCast(Me.ctxMenuLevel3.Items(isi4), amsToolStripMenuItem).DropDown = Me.ctxMenuLevel4
                            Else
                                ntsi4 = New amsToolStripMenuItem
                                ntsi4.ToolTipText = "MenuOption: " + oNode.MenuOption
                                ntsi4.UserData = oNode
                                ntsi4.Enabled = Not oNode.NodeDisabled
                                If oNode.MenuOption.Length > 0 Then
                                    If Not oNode.MenuOption.Contains(".") Then
                                        ntsi4.Text = oNode.ModDescription
                                    Else
                                        ntsi4.Text = oNode.ModDescription
                                        If ntsi4.Enabled Then
                                            RemoveHandler ntsi4.Click, AddressOf StartMenuOptionClick
                                            AddHandler ntsi4.Click, AddressOf StartMenuOptionClick
                                        End If
                                    End If
                                Else
                                    ntsi4.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                    ntsi4.TextAlign = ContentAlignment.MiddleCenter
                                    ntsi4.Font = New Font(ntsi4.Font, FontStyle.Bold)
                                    ntsi4.Enabled = False
                                End If
                                isi5 = Me.ctxMenuLevel4.Items.Add(ntsi4)
                            End If
                        Else
                            tsi4 = New amsToolStripMenuItem
                            tsi4.ToolTipText = "MenuOption: " + oNode.MenuOption
                            tsi4.UserData = oNode
                            tsi4.Enabled = Not oNode.NodeDisabled
                            If oNode.MenuOption.Length > 0 Then
                                If Not oNode.MenuOption.Contains(".") Then
                                    tsi4.Text = oNode.ModDescription
                                Else
                                    tsi4.Text = oNode.ModDescription
                                    If tsi4.Enabled Then
                                        RemoveHandler tsi4.Click, AddressOf StartMenuOptionClick
                                        AddHandler tsi4.Click, AddressOf StartMenuOptionClick
                                    End If
                                End If
                            Else
                                tsi4.Text = Chr(151) + " " + oNode.ModDescription + " " + Chr(151)
                                tsi4.TextAlign = ContentAlignment.MiddleCenter
                                tsi4.Font = New Font(tsi4.Font, FontStyle.Bold)
                                tsi4.Enabled = False
                            End If
                            isi5 = Me.ctxMenuLevel4.Items.Add(tsi4)
                        End If
                End Select
                ' Recorded after every line, including ones no Case handled, because the next
                ' line's branch choice depends on it.
                iPrevLevel = oNode.LevelID
            Loop
            If Not Fstream Is Nothing Then Fstream.Close()
            If Not sreader Is Nothing Then sreader.Close()

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_LoadMenus.", ex)
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds Recent Deliveries from DeliverDtl joined to DeliverHdr on FileName, limited to
    ''' RecentDeliveriesToShow rows sent via the upper-cased user, newest SentDate first. Each entry
    ''' carries a RowFileInfo and opens the delivery through DeliveriesClick; a Show More or Less
    ''' entry is appended last.
    ''' </summary>
    Public Sub LoadDeliveries()
        Dim dTbl As DataTable
        Try
            ' Clears ctxDelivs, which is this entry's drop-down.
            Me.mTsmiRecentDelivs.DropDownItems.Clear()
            dTbl = modMain.MdiMainFrm.oPgmsDb.GetDataTable("Select TOP " & UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow & " d.*, h.* from DeliverDtl d, DeliverHdr h Where d.Via= '" & cUtils.CleanSqlString(DirectCast(modMain.MdiMainFrm.oConn, Draderex.Utils.Login).UserID.ToUpper) & "' and d.FileName = h.FileName order by d.SentDate Desc", False)
            If Not (dTbl Is Nothing) Then
                For Each rwFile As DataRow In dTbl.Rows
                    Dim rfi As RowFileInfo = New RowFileInfo
                    rfi.FileName = rwFile("FileName")
                    rfi.SeqNo = rwFile("SeqNo")
                    rfi.MenuOpt = rwFile("MenuOpt")
                    rfi.Title = rwFile("RepTitle").trim()
                    rfi.Type = CStr(rwFile("Type"))

                    Dim ts As New amsToolStripMenuItem
                    ' The label falls back in order: report title, job description, menu option,
                    ' then file name.
                    If rfi.Title.Trim.Length > 0 Then
                        ts.Text = rfi.Title
                    ElseIf rwFile("JobDesc").ToString.Trim.Length > 0 Then
                        ts.Text = rwFile("JobDesc").ToString.Trim
                    ElseIf rfi.MenuOpt.Trim.Length > 0 Then
                        ts.Text = rfi.MenuOpt
                    Else
                        ts.Text = rfi.FileName
                    End If
                    ts.UserData = rfi
                    ' Keeps the text before the first space of SentDate's string form. Without a
                    ' space IndexOf gives -1, Substring throws, and the outer Catch ends the load
                    ' with the entries added so far.
                    Dim sDate As String = rwFile("SentDate").ToString.Substring(0, rwFile("SentDate").ToString.IndexOf(" "c))
                    ts.ToolTipText = "MenuOption: " & rfi.MenuOpt & vbCrLf & "File Name: " & rfi.FileName & vbCrLf & "Sent Date: " & sDate & vbCrLf & "Sent Time: " & rwFile("SentTime").ToString.Trim & vbCrLf & "Type: " & rfi.Type & " (E=Email, I=Inbox, F=Fax)" & vbCrLf & "View: " & rwFile("ViewSw").ToString.Trim & vbCrLf & "Print: " & rwFile("PrintSw").ToString.Trim
                    AddHandler ts.Click, AddressOf DeliveriesClick
                    Me.ctxDelivs.Items.Add(ts)
                Next
            End If

            ' Show More at index 0 and Show Less at index 1; MoreLessDelivsOpening relies on that
            ' order.
            Dim ctx As New amsContextMenuStrip
            ctx.ShowImageMargin = False
            ctx.Renderer = New AmsContextMenuRenderer()
            Dim tsmi As New amsToolStripMenuItem
            AddHandler tsmi.Click, AddressOf ShowMoreDeliveriesClick
            tsmi.Text = "Show More"
            tsmi.ToolTipText = "Show More items in the list."
            ctx.Items.Add(tsmi)
            tsmi = New amsToolStripMenuItem
            AddHandler tsmi.Click, AddressOf ShowLessDeliveriesClick
            tsmi.Text = "Show Less"
            tsmi.ToolTipText = "Show Less items in the list."
            ctx.Items.Add(tsmi)
            AddHandler ctx.Opening, AddressOf MoreLessDelivsOpening
            Dim tsmiShowHide As New amsToolStripMenuItem
            tsmiShowHide.Text = "Show More or Less"
            tsmiShowHide.DropDown = ctx
            Me.ctxDelivs.Items.Add(tsmiShowHide)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_LoadDeliveries.", ex)
        Finally
            If Not (dTbl Is Nothing) Then dTbl.Dispose()
            Me.mDeliveriesLoaded = True
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the recent-item block at the top of the start menu with up to RecentItemsToShow
    ''' distinct menu options whose DateTimeRun is later than the database's Now() - 30. Returns the
    ''' tags shown, or Nothing when the history table lacks DateTimeRun or the query returns no
    ''' table.
    ''' </summary>
    Public Function LoadRecentItems() As List(Of TreeNodeTag)
        Dim lTags As List(Of TreeNodeTag)
        Dim dTbl As DataTable
        Dim BtnText As String = ""
        Dim CurTags As New List(Of TreeNodeTag)
        Try
            Try
                mCanLoadSaveHistory = True
                If MdiMainFrm.oAcntDb.ExecuteScaler("Select * from x$Field Where Xe$File in (Select Xf$Id from X$File Where Xf$Name='MuClientHistory') and Xe$Name='DateTimeRun'") Is Nothing Then
                    mCanLoadSaveHistory = False
                    ' lTags is still unassigned here, so the caller receives Nothing; the current
                    ' recent items stay because RemoveRecentItems has not run yet.
                    Return lTags
                End If
            Catch ex_Trap As Pervasive.Data.SqlClient.PsqlException
                mCanLoadSaveHistory = False
                Return lTags
            End Try

            Me.RemoveRecentItems()

            dTbl = MdiMainFrm.oAcntDb.GetDataTable("Select MenuOption, Description, convert(DateTimeRun, SQL_CHAR) as DateTimeRun From MuClientHistory " &
                                                   "Where UserName= '" & cUtils.CleanSqlString(DirectCast(modMain.MdiMainFrm.oConn, Draderex.Utils.Login).UserID.ToUpper) & _
                                                   "' and DateTimeRun > Now() -30 Order by DateTimeRun Desc", False)
            If Not (dTbl Is Nothing) Then
                Dim iCtr As Integer
                For Each rw As DataRow In dTbl.Rows
                    Dim z As New TreeNodeTag
                    z.MenuOption = rw("MenuOption").ToString.Trim
                    z.ModDescription = rw("Description").ToString.Trim
                    z.ButtonText = rw("DateTimeRun").ToString.Trim
                    If z.ModDescription Is Nothing OrElse z.ModDescription.Length = 0 Then
                        BtnText = z.MenuOption
                    Else
                        BtnText = z.ModDescription
                    End If
                    ' Rows arrive newest first, so keeping only the first tag per MenuOption keeps
                    ' each option's latest run. With RecentItemsToShow = 2 and rows A, B, A, C: A
                    ' and B are kept, the counter reaches 2 after B and the loop stops before C.
                    Dim AlreadyAdded As Boolean = False
                    For i As Integer = 0 To CurTags.Count - 1
                        If CurTags(i).MenuOption = z.MenuOption Then
                            AlreadyAdded = True
                            Exit For
                        End If
                    Next
                    If Not AlreadyAdded Then
                        CurTags.Add(z)
                        iCtr += 1
                    End If
                    If iCtr = UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow Then
                        Exit For
                    End If
                Next
                lTags = CurTags
            End If
            ' Added oldest first because AddRecentItem inserts at index 0, leaving the newest at
            ' the top.
            For i As Integer = CurTags.Count - 1 To 0 Step -1
                Me.AddRecentItem(CurTags(i))
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_LoadRecentItems.", ex)
        Finally
            If Not dTbl Is Nothing Then dTbl.Dispose()
        End Try
        Return lTags
    End Function
    ''' <summary>
    ''' Puts one item at the top of the start menu. The first item after an empty block also creates
    ''' the separator and More/Less entry, once; later items first remove an entry with the same
    ''' label, then insert and trim the block to RecentItemsToShow.
    ''' </summary>
    Public Sub AddRecentItem(ts As TreeNodeTag)
        Try
            ' Tags loaded from history already carry their run time; only a tag without one gets
            ' the current time.
            If ts.ButtonText Is Nothing Then
                ts.ButtonText = Format(cUtils.GetDateTime, "yyyy-MM-dd HH:mm:ss")
            End If
            If Me.mRecentItemsCount = 0 Then
                If Not Me.mAddedRecentItemsShowMoreLess Then
                    Dim tssSep As New ToolStripSeparator
                    tssSep.ForeColor = Color.Blue
                    ' The separator and the More/Less entry are both inserted at 0, so the
                    ' More/Less entry ends up above the separator, and the item inserted next
                    ' lands above both.
                    Me.ctxStartMenu.Items.Insert(0, tssSep)
                    Dim ctx As New amsContextMenuStrip
                    ctx.ShowImageMargin = False
                    ctx.Renderer = New AmsContextMenuRenderer()
                    Dim tsm As amsToolStripMenuItem = New amsToolStripMenuItem
                    AddHandler tsm.Click, AddressOf ShowMoreRecentItemsClick
                    tsm.Text = "Show More"
                    tsm.ToolTipText = "Show More items in the list."
                    ctx.Items.Add(tsm)
                    tsm = New amsToolStripMenuItem
                    AddHandler tsm.Click, AddressOf ShowLessRecentItemsClick
                    tsm.Text = "Show Less"
                    tsm.ToolTipText = "Show Less items in the list."
                    ctx.Items.Add(tsm)
                    AddHandler ctx.Opening, AddressOf MoreLessRecentItemsOpening

                    Dim tsmiMoreLess As New ToolStripMenuItem
                    tsmiMoreLess = New amsToolStripMenuItem
                    tsmiMoreLess.DropDown = ctx
                    tsmiMoreLess.Text = "Show More/Less Recent Items"
                    Me.ctxStartMenu.Items.Insert(0, tsmiMoreLess)
                    Me.mAddedRecentItemsShowMoreLess = True
                End If
                Dim tsmi As New amsToolStripMenuItem
                If ts.ModDescription Is Nothing OrElse ts.ModDescription.Length = 0 Then
                    tsmi.Text = ts.MenuOption
                Else
                    tsmi.Text = ts.ModDescription
                End If
                tsmi.UserData = ts

                tsmi.ToolTipText = "Menu Option: " & ts.MenuOption & vbCrLf & "Date/Time Run: " & ts.ButtonText
                AddHandler tsmi.Click, AddressOf StartMenuOptionClick
                Me.ctxStartMenu.Items.Insert(0, tsmi)
                Me.mRecentItemsCount += 1
            Else

                Dim sLookForMenuOption As String = ""
                If ts.ModDescription Is Nothing OrElse ts.ModDescription.Length = 0 Then
                    sLookForMenuOption = ts.MenuOption
                Else
                    sLookForMenuOption = ts.ModDescription
                End If

                For i As Integer = 0 To Me.ctxStartMenu.Items.Count - 1
                    ' Matching is by label, the description or else the menu option, so running an
                    ' option already listed moves it to the top instead of adding a second copy.
                    ' The scan covers every start-menu entry and stops at the first match from the
                    ' top.
                    If Me.ctxStartMenu.Items.Item(i).Text = sLookForMenuOption Then
                        Me.ctxStartMenu.Items.RemoveAt(i)
                        Me.mRecentItemsCount -= 1
                        Exit For
                    End If
                Next

                Dim tsmi As New amsToolStripMenuItem
                If ts.ModDescription Is Nothing OrElse ts.ModDescription.Length = 0 Then
                    tsmi.Text = ts.MenuOption
                Else
                    tsmi.Text = ts.ModDescription
                End If

                tsmi.UserData = ts
                tsmi.ToolTipText = "Menu Option: " & ts.MenuOption & vbCrLf & "Date/Time Run: " & ts.ButtonText
                AddHandler tsmi.Click, AddressOf StartMenuOptionClick
                Me.ctxStartMenu.Items.Insert(0, tsmi)
                Me.mRecentItemsCount += 1
                ' Trims the oldest recent item. With RecentItemsToShow = 3 and block R1, R2, R3
                ' above the More/Less entry, inserting N gives N, R1, R2, R3 and a count of 4, so
                ' index 3 (R3) is removed and the count returns to 3. If index 3 holds the
                ' More/Less entry, nothing is removed.
                If Me.mRecentItemsCount > UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow Then
                    If Me.ctxStartMenu.Items.Item(UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow).Text <> "Show More/Less Recent Items" Then
                        Me.ctxStartMenu.Items.RemoveAt(UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow)
                        Me.mRecentItemsCount -= 1
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_AddRecentItem.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Removes every ams item whose UserData is a TreeNodeTag, walking backwards so removals don't
    ''' shift entries not yet visited. The separator and the More/Less entry stay, as neither is
    ''' given a tag, and the fixed entries from New are given no UserData.
    ''' </summary>
    Private Sub RemoveRecentItems()

        Try
            ' When the counter is already zero nothing is scanned, so the entries and the counter
            ' have to stay in step.
            If Me.mRecentItemsCount > 0 Then
                For i As Integer = Me.ctxStartMenu.Items.Count - 1 To 0 Step -1
                    If TypeOf (Me.ctxStartMenu.Items(i)) Is amsToolStripMenuItem Then
                        Dim spacer As amsToolStripMenuItem = CType(Me.ctxStartMenu.Items(i), amsToolStripMenuItem)
                        If TypeOf (spacer.UserData) Is TreeNodeTag Then
                            Me.ctxStartMenu.Items.Remove(spacer)
                        End If
                    End If
                Next
                Me.mRecentItemsCount = 0
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_RemoveRecentItems.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a "yyyy-MM-dd HH:mm:ss" string by padding month, day, hour, minute and second to two
    ''' digits, so month 3 becomes "03". On an exception it shows the error and returns Nothing.
    ''' </summary>
    Private Function zzConvertDateTime(ByVal datetime As Date) As String
        Try
            Dim yr As String = Format(datetime.Year, "####")
            Dim mon As String = Format(datetime.Month, "0#")
            Dim day As String = Format(datetime.Day, "0#")
            Dim hr As String = Format(datetime.Hour, "0#")
            Dim min As String = Format(datetime.Minute, "0#")
            Dim sec As String = Format(datetime.Second, "0#")
            Return yr & "-" & mon & "-" & day & " " & hr & ":" & min & ":" & sec
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu_ConvertDateTime.", ex)
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Hides the start menu before raising ShowHideMenu, which is raised with Nothing as its
    ''' EventArgs.
    ''' </summary>
    Private Sub ShowHideMenuTabsClick(ByVal sender As Object, ByVal e As System.EventArgs)

        mctxStartMenu.Hide()
        RaiseEvent ShowHideMenu(sender, Nothing)

    End Sub
    ''' <summary>
    ''' Shared click handler for menu-tree items, recent items and search results. Tags whose
    ''' MenuOption contains Chr(149) are ignored; otherwise the start menu closes before
    ''' StartMenuOption is raised.
    ''' </summary>
    Private Sub StartMenuOptionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim tsmi As amsToolStripMenuItem = CType(sender, amsToolStripMenuItem)
            If TypeOf tsmi.UserData Is TreeNodeTag Then
                Dim ts As TreeNodeTag = CType(tsmi.UserData, TreeNodeTag)
                If Not ts.MenuOption.Contains(Chr(149)) Then
                    Me.mctxStartMenu.Hide()
                    RaiseEvent StartMenuOption(ts)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenuOptionClick.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the favorites list, then raises StartMenuOption with the command's tag; a sender
    ''' without a TreeNodeTag raises nothing.
    ''' </summary>
    Private Sub FavoritesClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.ctxFavs.Hide()

            Dim tstn As New TreeNodeTag
            If TypeOf (sender) Is amsToolStripMenuItem Then
                Dim tsmi As amsToolStripMenuItem = CType(sender, amsToolStripMenuItem)
                If TypeOf tsmi.UserData Is TreeNodeTag Then
                    tstn = DirectCast(tsmi.UserData, TreeNodeTag)
                    RaiseEvent StartMenuOption(tstn)
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in FavoritesClick.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes any thumbnail preview and the deliveries list first, then asks the owner to open the
    ''' file.
    ''' </summary>
    Private Sub DeliveriesClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not (mRvtn Is Nothing) Then
                mRvtn.Hide()
            End If
            Me.ctxDelivs.Hide()
            Dim tsmi As amsToolStripMenuItem = CType(sender, amsToolStripMenuItem)
            If TypeOf (tsmi.UserData) Is RowFileInfo Then
                Dim rfi As RowFileInfo = tsmi.UserData
                RaiseEvent OpenDeliveryItem(rfi, True)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.DeliveriesClick.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Raises StartMenuOption with the history entry's own tag, so its ButtonText still holds the
    ''' stored run time.
    ''' </summary>
    Private Sub HistoryClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.ctxHistory.Hide()

            Dim tte As New TreeNodeTag
            Dim tsmi As amsToolStripMenuItem = CType(sender, amsToolStripMenuItem)
            If TypeOf (tsmi.UserData) Is TreeNodeTag Then
                tte = tsmi.UserData
                RaiseEvent StartMenuOption(tte)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.HistoryClick.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds ten to RecentDeliveriesToShow, or sets it to MaxItemsToShow when fewer than ten are
    ''' left. With a maximum of 50, 20 becomes 30 and 45 becomes 50. The owner hears of it through
    ''' UpdateEnvironmentSettings before the list is reloaded.
    ''' </summary>
    Private Sub ShowMoreDeliveriesClick(ByVal Sender As Object, ByVal e As System.EventArgs)
        Try

            Dim iCanShow As Integer = Me.mMaxItemsToShow - UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow += 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow = Me.mMaxItemsToShow
            End If

            RaiseEvent UpdateEnvironmentSettings()
            Me.LoadDeliveries()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowMoreDeliveriesClick.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Mirror of ShowMoreDeliveriesClick: subtracts ten, or drops to MinItemsToShow when fewer than
    ''' ten are left above it. With a minimum of 5, 30 becomes 20 and 12 becomes 5.
    ''' </summary>
    Private Sub ShowLessDeliveriesClick(ByVal Sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iCanShow As Integer = UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow - Me.mMinItemsToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow -= 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentDeliveriesToShow = Me.mMinItemsToShow
            End If

            RaiseEvent UpdateEnvironmentSettings()
            Me.LoadDeliveries()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowLessDeliveriesClick.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same step rule for RecentItemsToShow; the new count takes effect through LoadRecentItems,
    ''' which rebuilds the block.
    ''' </summary>
    Private Sub ShowLessRecentItemsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iCanShow As Integer = UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow - Me.mMinItemsToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow -= 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow = Me.mMinItemsToShow
            End If
            RaiseEvent UpdateEnvironmentSettings()
            Me.LoadRecentItems()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowLessRecentItemsClick.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Raises the recent-item count by ten up to MaxItemsToShow; a value already above the maximum
    ''' is pulled back to it, since iCanShow is then negative.
    ''' </summary>
    Private Sub ShowMoreRecentItemsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iCanShow As Integer = Me.mMaxItemsToShow - UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow += 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.RecentItemsToShow = Me.mMaxItemsToShow
            End If
            RaiseEvent UpdateEnvironmentSettings()
            Me.LoadRecentItems()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowMoreRecentItemsClick.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Same stepping applied to HistoryItemsToShow, followed by a full LoadHistory that rereads
    ''' that many rows.
    ''' </summary>
    Private Sub ShowLessHistoryItemsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iCanShow As Integer = UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow - Me.mMinItemsToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow -= 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow = Me.mMinItemsToShow
            End If
            RaiseEvent UpdateEnvironmentSettings()
            LoadHistory()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowLessHistoryItemsClick.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Raises HistoryItemsToShow by ten, capped at MaxItemsToShow, then rebuilds the history list.
    ''' </summary>
    Private Sub ShowMoreHistoryItemsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iCanShow As Integer = Me.mMaxItemsToShow - UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow
            If iCanShow >= 10 Then
                UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow += 10
            Else
                UserSettingsSavedInDatabaseOnServer.UserSettings.HistoryItemsToShow = Me.mMaxItemsToShow
            End If
            RaiseEvent UpdateEnvironmentSettings()

            LoadHistory()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in StartMenu.ShowMoreHistoryItemsClick.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Runs from the deliveries renderer whenever a highlighted delivery item is painted. For an
    ''' .ARF delivery whose file exists in the inbox path it shows a thumbnail preview to the right
    ''' of the list; for anything else it closes the preview and hands focus back to the list.
    ''' </summary>
    Private Sub DeliveryItemChanged(ByVal tsi As amsToolStripMenuItem)


        Try
            ' AutoClose is switched on for both menus at the start of each call and turned off
            ' only when a preview is about to be shown.
            Me.ctxDelivs.AutoClose = True
            Me.mctxStartMenu.AutoClose = True
            ' Repeat paints of the same item stop here, so the preview is not rebuilt on every
            ' repaint.
            If tsi Is Me.mLastToolStripMenuItem Then
                Exit Sub
            End If
            Me.mLastToolStripMenuItem = tsi
            ' The old preview is closed and dropped before a new one is considered.
            If Not (Me.mRvtn Is Nothing) AndAlso Not (Me.mRvtn.Disposing) Then
                Me.mRvtn.Close()
                Me.mRvtn = Nothing
            End If

            If TypeOf (tsi.UserData) Is RowFileInfo Then
                Dim rfi As RowFileInfo = DirectCast(tsi.UserData, RowFileInfo)
                ' Only file names ending in .ARF, compared upper-cased, get a preview.
                If rfi.FileName.ToUpper.EndsWith(".ARF") Then
                    If System.IO.File.Exists(MdiMainFrm.oConn.InboxPath & "\" & rfi.FileName) Then
                        ' With AutoClose off, the preview form taking focus does not close the
                        ' start menu and the deliveries list.
                        Me.mctxStartMenu.AutoClose = False
                        Me.ctxDelivs.AutoClose = False
                        If (Me.mRvtn Is Nothing) OrElse (Me.mRvtn.IsDisposed) Then
                            Me.mRvtn = New ReportViewerThumbnail

                            ' Remove before Add keeps one subscription per handler on the preview
                            ' form.
                            RemoveHandler mRvtn.LostFocus, AddressOf Thumbnail_LostFocus
                            AddHandler mRvtn.LostFocus, AddressOf Thumbnail_LostFocus
                            RemoveHandler mRvtn.KeyDown, AddressOf Thumbnail_KeyDown
                            AddHandler mRvtn.KeyDown, AddressOf Thumbnail_KeyDown
                            mRvtn.ShowInTaskbar = False
                        End If
                        Me.mRvtn.LoadThumbnail(MdiMainFrm.oConn.InboxPath & "\" & rfi.FileName)
                        Me.mRvtn.StartPosition = FormStartPosition.Manual
                        ' Top lines up with the item: the owning strip's screen top plus the
                        ' item's offset inside it; Left is the strip's right edge.
                        Me.mRvtn.Top = tsi.Owner.Bounds.Top + tsi.Bounds.Top
                        Me.mRvtn.Left = tsi.Owner.Bounds.Right
                        ' Owned by ctxDelivs, so the preview stays in front of the list.
                        Me.mRvtn.Show(Me.ctxDelivs)
                    Else
                        ' Closing the preview also restores AutoClose and returns focus to the
                        ' list so keyboard navigation continues there.
                        If Not mRvtn Is Nothing Then
                            Me.mRvtn.Close()
                            Me.ctxDelivs.AutoClose = True
                            Me.mctxStartMenu.AutoClose = True
                            Me.ctxDelivs.Focus()
                        End If
                    End If
                Else
                    If Not Me.mRvtn Is Nothing Then
                        Me.mRvtn.Close()
                        Me.ctxDelivs.AutoClose = True
                        Me.mctxStartMenu.AutoClose = True
                        Me.ctxDelivs.Focus()
                    End If
                End If
            Else
                If Not Me.mRvtn Is Nothing Then
                    Me.mRvtn.Close()
                    Me.ctxDelivs.AutoClose = True
                    Me.mctxStartMenu.AutoClose = True
                    Me.ctxDelivs.Focus()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DeliveryItemChanged.", ex)
            Exit Try
        End Try

    End Sub
    Private Sub ctxDelivs_Closing(ByVal sender As Object, ByVal e As ToolStripDropDownClosingEventArgs)
        Try
            Me.mctxStartMenu.Focus()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ctxDelivs_Closing.", ex)
        End Try
    End Sub
    Private Sub Thumbnail_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' mKeyDown is true while Thumbnail_KeyDown runs. Focus lost during that handler's own
            ' Close is then left to KeyDown, so the restore steps don't run twice.
            ' A preview already closing (its Close takes the focus from it) is left to that Close.
            If Not Me.ctxDelivs.Focused And Not mKeyDown And Not Me.mRvtn.Disposing Then
                ' Closes the preview, restores AutoClose on both menus, focuses the start menu and
                ' then the deliveries list, and reselects the last item so the highlight returns
                ' where it was.
                Me.mRvtn.Close()
                Me.ctxDelivs.AutoClose = True
                Me.ctxStartMenu.AutoClose = True
                Me.ctxStartMenu.Focus()
                Me.ctxDelivs.Focus()
                If Not Me.mLastToolStripMenuItem Is Nothing Then
                    Me.mLastToolStripMenuItem.Select()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Thumbnail_LostFocus.", ex)

        End Try
    End Sub
    ''' <summary>
    ''' Escape, Left and Right close the preview and put focus and selection back on the deliveries
    ''' list; other keys are left alone.
    ''' </summary>
    Private Sub Thumbnail_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            mKeyDown = True
            Select Case e.KeyCode
                Case Keys.Escape, Keys.Left, Keys.Right
                    Me.mRvtn.Close()
                    Me.ctxDelivs.Focus()
                    If Not Me.mLastToolStripMenuItem Is Nothing Then
                        Me.mLastToolStripMenuItem.Select()
                    End If
            End Select
            mKeyDown = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Thumbnail_KeyDown.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Runs for key presses in the start menu, favorites, deliveries and history lists; only the
    ''' four arrow keys act, and only once StartButton has been set.
    ''' </summary>
    Private Sub ctx_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        Try
            If Me.mStartButton IsNot Nothing Then
                Select Case e.KeyCode
                    Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                        'MOVE CURSOR BACK OVER START BUTTON
                        Dim p As Point = Me.mStartButton.PointToScreen(Me.mStartButton.Location)
                        Win32.User32.SetCursorPos(p.X, p.Y)
                End Select
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ctx_PreviewKeyDown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Counts exclude the More/Less entry itself, hence Items.Count - 1. Show More is enabled below
    ''' MaxItemsToShow and Show Less above MinItemsToShow; at either bound the matching entry is
    ''' greyed out.
    ''' </summary>
    Private Sub MoreLessDelivsOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            CType(sender, amsContextMenuStrip).Items(0).Enabled = (Me.ctxDelivs.Items.Count - 1 < mMaxItemsToShow)
            CType(sender, amsContextMenuStrip).Items(1).Enabled = (Me.ctxDelivs.Items.Count - 1 > mMinItemsToShow)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in MoreLessDelivsOpening.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same test for the history list, whose last entry is the More/Less item.
    ''' </summary>
    Private Sub MoreLessHistoryOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            CType(sender, amsContextMenuStrip).Items(0).Enabled = (Me.ctxHistory.Items.Count - 1 < mMaxItemsToShow)
            CType(sender, amsContextMenuStrip).Items(1).Enabled = (Me.ctxHistory.Items.Count - 1 > mMinItemsToShow)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in MoreLessHistoryOpening.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses mRecentItemsCount because the start menu also holds the fixed entries, the separator
    ''' and the More/Less entry.
    ''' </summary>
    Private Sub MoreLessRecentItemsOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            CType(sender, amsContextMenuStrip).Items(0).Enabled = (Me.mRecentItemsCount < mMaxItemsToShow)
            CType(sender, amsContextMenuStrip).Items(1).Enabled = (Me.mRecentItemsCount > mMinItemsToShow)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in MoreLessRecentItemsOpening.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for a search text, lists every menu-tree option whose description or option contains
    ''' it, and pops the results up above the start button. An empty answer does nothing; no match
    ''' shows a message instead.
    ''' </summary>
    Private Sub SearchMenus(ByVal sender As Object, ByVal e As EventArgs)
        Dim sFind As String = ""
        Dim rect As Rectangle = New Rectangle()
        Dim ai As amsInputBox = New amsInputBox()
        Try
            ' The input box is centered on the bounds of the start button's grandparent control.
            rect = mStartButton.Parent.Parent.Bounds
            sFind = ai.InputBox("Enter Menu item to find." & vbCrLf & "Type at least 3 characters.", "Search Menu Items", "", rect.Left + ((rect.Width - ai.Width) / 2), rect.Top + ((rect.Height - ai.Height) / 2), 3)
            If sFind.Length > 0 Then
                Me.ctxSearch.Items.Clear()
                Dim tsi As amsToolStripMenuItem = New amsToolStripMenuItem()
                tsi.Text = "Search Results: " & sFind
                tsi.Font = New Font(tsi.Font, FontStyle.Bold)
                Me.ctxSearch.Items.Add(tsi)
                Dim tss As ToolStripSeparator = New ToolStripSeparator()
                Me.ctxSearch.Items.Add(tss)
                Me.FindMenuOptions(sFind, Me.mTsmiMenu.DropDownItems)
                ' The header and separator make two entries, so more than two means at least one
                ' match.
                If Me.ctxSearch.Items.Count > 2 Then
                    Dim p As Point = New Point()
                    p = mStartButton.PointToScreen(mStartButton.Location)
                    ' Shown at x = 1 in the grandparent, just above the button; Top is set again
                    ' from the height the shown strip reports, and the cursor then goes to the
                    ' middle of the list, 15 pixels below its top.
                    Me.ctxSearch.Show(mStartButton.Parent.Parent, New Point(1, p.Y - Me.ctxSearch.Height))
                    Me.ctxSearch.Top = p.Y - Me.ctxSearch.Height

                    Win32.User32.SetCursorPos(CInt((CDbl(p.X) + CDbl(Me.ctxSearch.Width) / 2)), p.Y - Me.ctxSearch.Height + 15)
                Else
                    XtraMessageBox.Show("Search didn't find any matching items.", "Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in SearchMenus.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Walks the menu tree depth first, adding a copy of each matching item to ctxSearch. Items
    ''' without a TreeNodeTag or with an empty MenuOption, such as headings, are skipped together
    ''' with their children.
    ''' </summary>
    Private Sub FindMenuOptions(ByVal textToFind As String, ByVal tsic As ToolStripItemCollection)
        Try

            For Each tsi As amsToolStripMenuItem In tsic
                If TypeOf (tsi.UserData) Is TreeNodeTag Then
                    Dim t As TreeNodeTag = DirectCast(tsi.UserData, TreeNodeTag)
                    If t.MenuOption.Length > 0 Then
                        ' Case-insensitive under the current culture, on either the description or
                        ' the option.
                        If t.ModDescription.IndexOf(textToFind, StringComparison.CurrentCultureIgnoreCase) > -1 OrElse t.MenuOption.IndexOf(textToFind, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            Dim tsc As amsToolStripMenuItem = New amsToolStripMenuItem()
                            ' The copy shares the original's tag and Enabled state, is labelled
                            ' "option - text", and takes the tooltip of a history entry with the
                            ' same label when one exists, so it shows the last run time.
                            tsc.Text = DirectCast(tsi.UserData, TreeNodeTag).MenuOption + " - " + tsi.Text
                            Dim tsmiHist As amsToolStripMenuItem = Me.SearchHistory(tsi)
                            If tsmiHist IsNot Nothing Then
                                tsc.ToolTipText = tsmiHist.ToolTipText
                            Else
                                tsc.ToolTipText = tsi.ToolTipText
                            End If
                            tsc.Enabled = tsi.Enabled
                            tsc.UserData = tsi.UserData
                            AddHandler tsc.Click, AddressOf StartMenuOptionClick
                            Me.ctxSearch.Items.Add(tsc)
                        End If
                        ' Children are searched whether or not their parent matched.
                        If tsi.DropDownItems.Count > 0 Then
                            Me.FindMenuOptions(textToFind, tsi.DropDownItems)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindMenuOptions.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the first history entry whose label equals the item's text, or Nothing when none
    ''' does or an error is shown.
    ''' </summary>
    Private Function SearchHistory(ByVal tsmi As amsToolStripMenuItem) As amsToolStripMenuItem
        Try
            For i As Integer = 0 To Me.ctxHistory.Items.Count - 1
                If Me.ctxHistory.Items.Item(i).Text = tsmi.Text Then
                    Return CType(Me.ctxHistory.Items.Item(i), amsToolStripMenuItem)
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SearchHistory.", ex)
        End Try
    End Function
    Private Sub mctxStartMenu_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles mctxStartMenu.Closed
        mCloseSw.Restart()
    End Sub
    Private Sub mctxStartMenu_Opened(sender As Object, e As EventArgs) Handles mctxStartMenu.Opened
        mCloseSw.Reset()
    End Sub
    ''' <summary>
    ''' Compares Font references: the font walk runs before the menu shows whenever the start menu
    ''' and the parent report different Font objects.
    ''' </summary>
    Private Sub mctxStartMenu_Opening(sender As Object, e As CancelEventArgs) Handles mctxStartMenu.Opening

        If mctxStartMenu.Font IsNot Me.myParent.Font Then
            Me.SetMenuFont(Me.mctxStartMenu, Me.myParent.Font)
        End If
    End Sub

    ''' <summary>
    ''' Sets the font on the strip and recurses into each item's drop-down that is an
    ''' amsContextMenuStrip, reaching the menu tree, favorites, deliveries, history and More/Less
    ''' sub-menus; ctxSearch is no item's drop-down and keeps its own font.
    ''' </summary>
    Private Sub SetMenuFont(ByVal Menu As amsContextMenuStrip, ByVal FontToUse As Font)
        Try
            Menu.Font = FontToUse
            For Each tsi As ToolStripItem In Menu.Items
                If TypeOf (tsi) Is amsToolStripMenuItem Then
                    Dim amsTsi As amsToolStripMenuItem = CType(tsi, amsToolStripMenuItem)
                    If TypeOf (amsTsi.DropDown) Is amsContextMenuStrip Then
                        Me.SetMenuFont(CType(amsTsi.DropDown, amsContextMenuStrip), FontToUse)
                    End If
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SetMenuFont.", ex)
        End Try
    End Sub
End Class
