''' <summary>
''' Hosts a report view inside the Viewer and turns input into actions on it. The Viewer drives the
''' panel through UpdateView hints. OpenHint stores the report and creates a SinglePageView or
''' ContinuousView, chosen by PageContinuity; CloseHint clears both, and a continuity change
''' rebuilds the view from the previous one. Keyboard, mouse and wheel input become navigation,
''' zoom, drag scrolling and text or column selection, and selection coordinates are written to the
''' report's formatter. The panel's context menu can be merged into the parent's menu in MDI mode
''' and later reverted. Each method catches its own exceptions, and a shared counter lets only the
''' first three reach the user.
''' </summary>
Friend Class ReportViewPanel
	Inherits System.Windows.Forms.Panel

	' -- Constants and State Variables --
    Public Event FullScreenMode()
    ''' <summary>
    ''' Each value is handled by one branch of UpdateView. Some carry a payload in its obj argument:
    ''' OpenHint an AMSReport, PageNumberChangeHint and FindTextHint a boxed Integer page,
    ''' HScrollHint and VScrollHint a ScrollEventArgs, ShowMarginsHint a Boolean, and ToolChangeHint
    ''' a Viewer.ToolType.
    ''' </summary>
    Friend Enum UpdateHint
        NoHint
        OpenHint
        CloseHint
        PageScaleHint
        PageContinuityHint
        DisplayChangeHint
        PageSetupOrPrintDialogChangeHint
        PageNumberChangeHint
        GotoFirstPageHint
        GotoPreviousPageHint
        GotoNextPageHint
        GotoLastPageHint
        HScrollHint
        VScrollHint
        ShowMarginsHint
        SelectAllHint
        SelectCurrentPageHint
        ToolChangeHint
        FindTextHint
    End Enum
    ''' <summary>
    ''' Set in InitializeContextMenu's Finally block, so the menu is built at most once, even when
    ''' the first attempt failed.
    ''' </summary>
    Private mContextMenuInitialized As Boolean
    ''' <summary>
    ''' Set in MergeContextMenus' Finally block, so the merge is attempted once; RevertContextMenus
    ''' checks it before touching the parent menu.
    ''' </summary>
    Private mMergedContextMenus As Boolean
    ''' <summary>
    ''' Records the items moved into the parent's menu, so RevertContextMenus can remove and dispose
    ''' exactly those. It is set to Nothing after a revert.
    ''' </summary>
    Private mContextMenuItems As New List(Of ToolStripItem)
	' -- Private Fields --

	Private mViewer As Viewer
	''' <summary>
	''' Taken from the OpenHint payload and cleared on CloseHint; the selection code uses it to set
	''' the formatter's selection option.
	''' </summary>
	Private mReport As AMSReport
	''' <summary>
	''' The active view strategy. It is Nothing before OpenHint and after CloseHint, and most
	''' forwarding methods assume it is set.
	''' </summary>
	Private mReportView As ReportView
	''' <summary>
	''' Written only through ShowingFullScreen; Ctrl+L in PreProcessMessage acts only while it is
	''' True.
	''' </summary>
	Private mblnShowingFullScreen As Boolean = False
    ''' <summary>
    ''' Kept by OnGotFocus and OnLostFocus, so a click calls Focus only when the panel does not
    ''' already have focus.
    ''' </summary>
    Private mblnGotFocus As Boolean = False
	''' <summary>
	''' Anchor of a drag selection in page coordinates. It is written once per StartSelection and
	''' sent to the formatter only when UpdateSelection is called with False.
	''' </summary>
	Private mFirstPageSelection As ReportView.RelativePagePosition
    ''' <summary>
    ''' Moving end of the selection. ContinueSelection and the auto-scroll timer update it.
    ''' </summary>
    Private mLastPageSelection As ReportView.RelativePagePosition
    ''' <summary>
    ''' True when the selection began on a mouse down. The text or column option is then applied on
    ''' the first in-page move in ContinueSelection instead of at once.
    ''' </summary>
    Private mblnSetSelectionOption As Boolean = False
    ''' <summary>
    ''' True from a successful StartSelection until OnMouseUp. While it holds, mouse moves extend
    ''' the selection rather than start a new one.
    ''' </summary>
    Private mblnInSelection As Boolean = False
    ''' <summary>
    ''' Marks an existing selection. The next single click, Escape, or a switch to a select tool
    ''' clears it through DeselectAll.
    ''' </summary>
    Private mblnSelected As Boolean = False
	''' <summary>
	''' True while the hand tool is dragging. OnMouseMove then scrolls by the pointer's movement,
	''' and OnMouseUp ends the drag.
	''' </summary>
	Private mblnInDragScroll As Boolean = False
	''' <summary>
	''' Reference point for drag scrolling. The hand tool updates it on each move; during selection
	''' auto-scroll it is the point where the timer started.
	''' </summary>
	Private mptLastDragScroll As New Point
	''' <summary>
	''' Updated on every mouse move while a report is open. The timer and the zoom-toggle cursor
	''' refresh read it when no mouse event is at hand.
	''' </summary>
	Private mptLastMousePosition As New Point

	''' <summary>
	''' True while Ctrl is held with a zoom tool. It reverses the zoom direction of clicks and of
	''' the cursor, is set in PreProcessMessage's Case Else, and is cleared when OnNotifyMessage
	''' sees Ctrl released.
	''' </summary>
	Private mblnZoomToggle As Boolean = False

	' -- Declarations --
	Private mErrorCnt As Integer
    ''' <summary>
    ''' The obj passed with the most recent FindTextHint that was not Nothing, kept as a boxed page
    ''' number.
    ''' </summary>
    Private mLastPageTextFound As Object

    ''' <summary>
    ''' Returns Nothing until a FindTextHint with a non-Nothing payload has been handled.
    ''' </summary>
    Public ReadOnly Property LastPageTextFound() As Object
        Get
            Return mLastPageTextFound
        End Get
    End Property

	''' <summary>
	''' Sets the painting and message styles before the context menu is built; the Viewer property
	''' is not assigned yet at this point.
	''' </summary>
	Public Sub New()
        MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Without this style OnNotifyMessage receives no messages, so releasing Ctrl would never
		' clear the zoom toggle or restore the cursor.
		SetStyle(ControlStyles.EnableNotifyMessage, True)
		' Double buffering, with all painting done in WM_PAINT and by this control, keeps the
		' full-page redraws that UpdateSelection forces during a drag from flickering.
		SetStyle(ControlStyles.DoubleBuffer, True)
		SetStyle(ControlStyles.AllPaintingInWmPaint, True)
		SetStyle(ControlStyles.UserPaint, True)
		' Makes every resize repaint the whole client area instead of only the newly exposed part.
		SetStyle(ControlStyles.ResizeRedraw, True)

		' Add any initialization after the InitializeComponent() call.
		TabStop = True
		' Builds the panel's own menu now; MergeContextMenus may later move its items into the
		' parent's menu.
		InitializeContextMenu()
	End Sub

	''' <summary>
	''' The owning Viewer. Most handlers dereference mViewer, so it must be assigned before the
	''' panel receives input or hints.
	''' </summary>
	Public Property Viewer() As Viewer
		Get
			Viewer = mViewer
		End Get
		Set(ByVal Value As TalmeLio.Viewer)
			mViewer = Value
		End Set
	End Property

	''' <summary>
	''' Gives -1 for both pages when no view is open; otherwise the current view fills both ByRef
	''' arguments.
	''' </summary>
	Public Overloads Sub GetPagesInViewRange(ByRef intStartPage As Integer, ByRef intEndPage As Integer)
		Try
			If mReportView Is Nothing Then
				intStartPage = -1
				intEndPage = -1
			Else
				mReportView.GetPagesInViewRange(intStartPage, intEndPage)
			End If
		Catch ex As System.Exception
            ' The error counter is shared by all methods of the panel. Only the first three
            ' exceptions produce a dialog, and later ones are swallowed silently.
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                ' As an MDI child, errors go through GarreFenDlg.ShowError; standalone, an
                ' XtraMessageBox shows the message and the stack trace.
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.GetPagesInViewRange.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An exception occurred in ReportViewPanel.GetPagesInViewRange." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
	End Sub

	' -- ReportViewPanel Context Menu Click Callbacks --
	Public Sub Find(ByVal sender As Object, ByVal e As System.EventArgs)
		' The Find, FindNext and FindPrevious handlers are public, are wired to the context menu,
		' and pass straight to the Viewer.
		mViewer.Find()
	End Sub

	Public Sub FindNext(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.FindNext()
	End Sub

	Public Sub FindPrevious(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.FindPrevious()
	End Sub

	' -- Keyboard Support Methods --
	Private Sub OnEnterKey()
		' The key helpers forward to the current view without a Nothing check. PreProcessMessage
		' calls them only while mViewer.ReportOpen is True.
		mReportView.OnEnterKey()
	End Sub

	Private Sub OnPageUpKey()
		mReportView.OnPageUpKey()
	End Sub

	Private Sub OnPageDownKey()
		mReportView.OnPageDownKey()
	End Sub

	Private Sub OnLeftArrowKey()
		mReportView.OnLeftArrowKey()
	End Sub

	Private Sub OnRightArrowKey()
		mReportView.OnRightArrowKey()
	End Sub

	Private Sub OnUpArrowKey()
		mReportView.OnUpArrowKey()
	End Sub

	Private Sub OnDownArrowKey()
		mReportView.OnDownArrowKey()
	End Sub

	Private Sub OnHomeKey()
		mReportView.OnHomeKey()
	End Sub

	Private Sub OnEndKey()
		mReportView.OnEndKey()
	End Sub

	' (ReportViewPanel Content Menu Callbacks)

	Private Sub FirstPageSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		' Menu navigation is ignored when no view is open, unlike the UpdateView hints for the
		' same actions.
		If mReportView Is Nothing Then Return
		mReportView.GotoFirstPage()
	End Sub

	Private Sub PreviousPageSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		If mReportView Is Nothing Then Return
		mReportView.GotoPreviousPage()
	End Sub

	Private Sub NextPageSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		If mReportView Is Nothing Then Return
		mReportView.GotoNextPage()
	End Sub

	Private Sub LastPageSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		If mReportView Is Nothing Then Return
		mReportView.GotoLastPage()
	End Sub

	Private Sub FitInWindowSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		' The scale is changed through the Viewer's property rather than on the view, so the
		' Viewer stays the single owner of the setting.
		mViewer.PageScale = Viewer.PageScaleType.FitInWindow
	End Sub

	Private Sub FitWidthSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.PageScale = Viewer.PageScaleType.FitWidth
	End Sub

	''' <summary>
	''' Zoom steps are left to the Viewer; the same calls back the toolbar-free paths such as
	''' Ctrl+PageUp and Ctrl+wheel.
	''' </summary>
	Private Sub ZoomInSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.ZoomIn()
	End Sub

	Private Sub ZoomOutSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.ZoomOut()
	End Sub

	Private Sub ZoomToSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		mViewer.ShowZoomToDialog()
	End Sub

	Private Sub SinglePageSelect(ByVal sender As Object, ByVal e As System.EventArgs)
		' Continuity is set on the Viewer; the view itself is only rebuilt when UpdateView
		' receives PageContinuityHint.
		mViewer.PageContinuity = Viewer.PageContinuityType.SinglePage
	End Sub

	Private Sub ContinuousSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        mViewer.PageContinuity = Viewer.PageContinuityType.Continuous
    End Sub

    ''' <summary>
    ''' Fills a fixed array of 18 items, or 19 in MDI mode where a separator comes first. The offset
    ''' shifts every index by that separator: standalone puts First Page at 0 and Find Previous at
    ''' 17, MDI puts them at 1 and 18. The captions set here are the keys that
    ''' FindContextStripMenuItem and ContextMenu_Opening look up, so renaming one needs the matching
    ''' strings changed too.
    ''' </summary>
    Private Sub InitializeContextMenu()
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        If mContextMenuInitialized Then Return
        ' If anything fails part way, the Finally block still sets the initialized flag, so the
        ' menu is not rebuilt on a later call.
        Try
            Dim items As System.Windows.Forms.ToolStripItem()
            Dim offset As Integer
            ' In MDI mode the items are later inserted into the parent's menu, and the leading
            ' separator sets them apart from the parent's own entries.
            If Viewer.RunningAsMdiChild Then
                'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Array type is obvious.'
                items = New System.Windows.Forms.ToolStripItem() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
                items(0) = New ToolStripSeparator
                offset = 1
            Else
                items = New System.Windows.Forms.ToolStripItem() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
                offset = 0
            End If
            ' Each entry takes its icon from milViewer by a fixed index; entries without an Image
            ' line show text only.
            items(offset + 0) = New ToolStripMenuItem("First Page", Nothing, New System.EventHandler(AddressOf FirstPageSelect))
            items(offset + 0).Image = milViewer.Images.Item(1)
            items(offset + 1) = New ToolStripMenuItem("Previous Page", Nothing, New System.EventHandler(AddressOf PreviousPageSelect))
            items(offset + 1).Image = milViewer.Images.Item(2)
            items(offset + 2) = New ToolStripMenuItem("Next Page", Nothing, New System.EventHandler(AddressOf NextPageSelect))
            items(offset + 2).Image = milViewer.Images.Item(3)
            items(offset + 3) = New ToolStripMenuItem("Last Page", Nothing, New System.EventHandler(AddressOf LastPageSelect))
            items(offset + 3).Image = milViewer.Images.Item(4)
            items(offset + 4) = New ToolStripSeparator
            items(offset + 5) = New ToolStripMenuItem("Fit In Window", Nothing, New System.EventHandler(AddressOf FitInWindowSelect))
            items(offset + 5).Image = milViewer.Images.Item(6)
            items(offset + 6) = New ToolStripMenuItem("Fit Width", Nothing, New System.EventHandler(AddressOf FitWidthSelect))
            items(offset + 6).Image = milViewer.Images.Item(7)
            items(offset + 7) = New ToolStripSeparator
            items(offset + 8) = New ToolStripMenuItem("Single Page", Nothing, New System.EventHandler(AddressOf SinglePageSelect))
            items(offset + 9) = New ToolStripMenuItem("Continuous", Nothing, New System.EventHandler(AddressOf ContinuousSelect))
            items(offset + 9).Image = milViewer.Images.Item(5)
            items(offset + 10) = New ToolStripSeparator
            items(offset + 11) = New ToolStripMenuItem("Zoom In", Nothing, New System.EventHandler(AddressOf ZoomInSelect))
            items(offset + 11).Image = milViewer.Images.Item(8)
            items(offset + 12) = New ToolStripMenuItem("Zoom Out", Nothing, New System.EventHandler(AddressOf ZoomOutSelect))
            items(offset + 12).Image = milViewer.Images.Item(9)
            items(offset + 13) = New ToolStripMenuItem("Zoom To...", Nothing, New System.EventHandler(AddressOf ZoomToSelect))
            items(offset + 14) = New ToolStripSeparator
            items(offset + 15) = New ToolStripMenuItem("Find...", Nothing, New System.EventHandler(AddressOf Find))
            items(offset + 15).Image = milViewer.Images.Item(0)
            items(offset + 16) = New ToolStripMenuItem("Find Next", Nothing, New System.EventHandler(AddressOf FindNext))
            items(offset + 17) = New ToolStripMenuItem("Find Previous", Nothing, New System.EventHandler(AddressOf FindPrevious))

            Dim cmsPanel As ContextMenuStrip
            'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'new type is obvious on right side.'
            cmsPanel = New ContextMenuStrip
            'Microsoft.CodeAnalysis.VisualBasic.Analyzer.CategoryNamingAnalyzer: 'Replace with a more meaningful name'
            With cmsPanel
                ' Keeps the strip's default font family at size 10, with the style of the panel's
                ' font.
                .Font = New System.Drawing.Font(.Font.FontFamily, 10, Me.Font.Style)
                .Items.AddRange(items)
            End With
            ' The check marks are recomputed from the Viewer each time the menu opens, so they
            ' need no update when the scale or continuity changes elsewhere.
            AddHandler cmsPanel.Opening, AddressOf ContextMenu_Opening
            Me.ContextMenuStrip = cmsPanel
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.InitializeContextMenu.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.InitializeContextMenu." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Finally
            mContextMenuInitialized = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs only in MDI mode and only once. Each panel item is given MergeIndex 101 plus its index
    ''' and MergeAction.Insert, so in MDI mode the leading separator goes to 101 and First Page to
    ''' 102. ToolStripManager.Merge then places the items in the parent's strip, and that strip
    ''' becomes the panel's ContextMenuStrip, so later lookups by caption search the parent's menu.
    ''' In standalone mode it only makes sure the menu exists and sets the merged flag.
    ''' </summary>
    Public Sub MergeContextMenus()
        Try
            ' Merging needs the panel's items, so the menu is built first if the constructor's
            ' attempt has not run.
            InitializeContextMenu()
            If Viewer.RunningAsMdiChild Then
                ' This return still passes through the Finally block, which leaves the flag True.
                If mMergedContextMenus Then Return
                Dim rpcm As ContextMenuStrip = mViewer.Parent.ContextMenuStrip
                If Not IsNothing(rpcm) Then
                    ' The items are recorded before Merge moves them out of the panel's strip,
                    ' because they can no longer be reached through it afterwards.
                    For idx = 0 To Me.ContextMenuStrip.Items.Count - 1
                        mContextMenuItems.Add(Me.ContextMenuStrip.Items.Item(idx))
                        With Me.ContextMenuStrip.Items.Item(idx)
                            .Visible = True
                            ' Numbering from 101 places all the panel's entries after parent
                            ' entries with lower merge indexes, and keeps them in their original
                            ' order.
                            .MergeIndex = 101 + idx
                            .MergeAction = MergeAction.Insert
                        End With
                    Next
                    ToolStripManager.Merge(Me.ContextMenuStrip, rpcm)
                    ' Without this handler the check marks would not refresh when the merged menu
                    ' opens from the parent's strip.
                    AddHandler rpcm.Opening, AddressOf ContextMenu_Opening
                    Me.ContextMenuStrip = rpcm
                End If
            End If
        Catch ex As Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in MergeContextMenus.", ex)
            End If
        Finally
            mMergedContextMenus = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes and disposes the recorded items and detaches the Opening handler. Setting the list
    ''' to Nothing makes any later call skip this work. Unlike the other handlers, its Catch block
    ''' reports every error and does not use the counter.
    ''' </summary>
    Public Sub RevertContextMenus()
        Try
            If Viewer.RunningAsMdiChild AndAlso mMergedContextMenus Then
                Dim rpcm As ContextMenuStrip = mViewer.Parent.ContextMenuStrip
                If rpcm IsNot Nothing AndAlso mContextMenuItems IsNot Nothing Then
                    RemoveHandler rpcm.Opening, AddressOf ContextMenu_Opening
                    ' Always working on index 0 empties the list in the order the items were
                    ' recorded.
                    Do While mContextMenuItems.Count > 0
                        rpcm.Items.Remove(mContextMenuItems.Item(0))
                        mContextMenuItems.Item(0).Dispose()
                        mContextMenuItems.RemoveAt(0)
                    Loop
                    mContextMenuItems = Nothing
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in RevertContextMenus.", ex)
        End Try
    End Sub

    Private Sub ContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            ' Indeterminate is the "active" marker for the current mode. Zoom scale clears both
            ' fit items. Any other value leaves the previous states in place.
            Select Case mViewer.PageScale
                Case Viewer.PageScaleType.FitInWindow
                    FindContextStripMenuItem("Fit In Window").CheckState = CheckState.Indeterminate
                    FindContextStripMenuItem("Fit Width").CheckState = CheckState.Unchecked
                Case Viewer.PageScaleType.FitWidth
                    FindContextStripMenuItem("Fit In Window").CheckState = CheckState.Unchecked
                    FindContextStripMenuItem("Fit Width").CheckState = CheckState.Indeterminate
                Case Viewer.PageScaleType.Zoom
                    FindContextStripMenuItem("Fit In Window").CheckState = CheckState.Unchecked
                    FindContextStripMenuItem("Fit Width").CheckState = CheckState.Unchecked
            End Select
            ' Continuity uses the same marking scheme as the scale: Indeterminate on the active
            ' mode and Unchecked on the other.
            Select Case mViewer.PageContinuity
                Case Viewer.PageContinuityType.SinglePage
                    FindContextStripMenuItem("Single Page").CheckState = CheckState.Indeterminate
                    FindContextStripMenuItem("Continuous").CheckState = CheckState.Unchecked
                Case Viewer.PageContinuityType.Continuous
                    FindContextStripMenuItem("Single Page").CheckState = CheckState.Unchecked
                    FindContextStripMenuItem("Continuous").CheckState = CheckState.Indeterminate
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ContextMenu_Opening.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in ContextMenu_Opening." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the top-level items of the current ContextMenuStrip, which is the parent's
    ''' strip after a merge. Separators are skipped by the type test, and the first
    ''' ToolStripMenuItem whose Text equals the caption is returned. It returns Nothing when no item
    ''' matches or when the search throws.
    ''' </summary>
    Private Function FindContextStripMenuItem(ByVal Text As String) As ToolStripMenuItem
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            For Each item As ToolStripItem In Me.ContextMenuStrip.Items
                If TypeOf (item) Is ToolStripMenuItem Then
                    If item.Text = Text Then
                        Return DirectCast(item, ToolStripMenuItem)
                    End If
                End If
            Next
            Return Nothing
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindContextStripMenuItem.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in FindContextStripMenuItem." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Central entry point the Viewer uses to drive the panel. DisplayChangeHint is the only branch
    ''' that checks mReportView for Nothing; OpenHint creates the view, and every other hint needs
    ''' one to be open. An exception from any branch, including those rethrown by the inner blocks,
    ''' reaches the shared handler at the end.
    ''' </summary>
    Public Sub UpdateView(ByVal hint As UpdateHint, Optional ByVal obj As Object = Nothing)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            Select Case hint
                Case UpdateHint.NoHint
                    mReportView.OnNoHint()

                Case UpdateHint.OpenHint
                    ' The report is stored before OpenView runs, so the new view and the selection
                    ' code can use it once Open is called.
                    mReport = CType(obj, AMSReport)
                    OpenView()
                    mReportView.Open()

                Case UpdateHint.CloseHint
                    ' The inner Finally clears the view and the report even when Close throws, so
                    ' the panel always ends up in the closed state; the exception still goes on to
                    ' the outer handler.
                    Try
                        mReportView.Close()
                        Invalidate()
                    Finally
                        mReportView = Nothing
                        mReport = Nothing
                    End Try

                Case UpdateHint.PageScaleHint
                    mReportView.OnPageScaleChange()

                Case UpdateHint.PageContinuityHint
                    ' A continuity change replaces the view object rather than updating it.
                    ChangeView()

                Case UpdateHint.DisplayChangeHint
                    If Not mReportView Is Nothing Then
                        mReportView.OnDisplayChange()
                    End If

                Case UpdateHint.PageSetupOrPrintDialogChangeHint
                    mReportView.OnPageSetupOrPrintDialogChange()

                Case UpdateHint.PageNumberChangeHint
                    ' The payload must be a boxed Integer page number.
                    mReportView.OnPageNumberChange(DirectCast(obj, Integer))

                Case UpdateHint.GotoFirstPageHint
                    mReportView.GotoFirstPage()

                Case UpdateHint.GotoPreviousPageHint
                    mReportView.GotoPreviousPage()

                Case UpdateHint.GotoNextPageHint
                    mReportView.GotoNextPage()

                Case UpdateHint.GotoLastPageHint
                    mReportView.GotoLastPage()

                Case UpdateHint.HScrollHint
                    mReportView.OnHScroll(CType(obj, ScrollEventArgs))

                Case UpdateHint.VScrollHint
                    mReportView.OnVScroll(CType(obj, ScrollEventArgs))

                Case UpdateHint.ShowMarginsHint
                    mReportView.ShowMargins(DirectCast(obj, Boolean))

                Case UpdateHint.SelectAllHint
                    ' mblnSelected is set only after SelectAll returns, so a failure leaves the
                    ' flag unchanged and the exception goes on to the outer handler.
                    Try
                        mReportView.SelectAll()
                        mblnSelected = True
                    Catch ex As System.Exception
                        Throw ex
                    End Try

                Case UpdateHint.SelectCurrentPageHint
                    Try
                        mReportView.SelectCurrentPage()
                        mblnSelected = True
                    Catch ex As System.Exception
                        Throw ex
                    End Try

                ' Switching to the text or column select tool clears any existing selection first.
                ' Other tools keep it, and in every case the cursor is refreshed for the new tool.
                Case UpdateHint.ToolChangeHint
                    Select Case DirectCast(obj, Viewer.ToolType)
                        Case Viewer.ToolType.TextSelectTool, Viewer.ToolType.ColumnSelectTool
                            If mblnSelected Then
                                mReportView.DeselectAll()
                                mblnSelected = False
                            End If
                    End Select
                    SetMouseCursor()

                Case UpdateHint.FindTextHint
                    ' The payload is the page number to search; it is also kept as
                    ' LastPageTextFound.
                    mReportView.FindText(DirectCast(obj, Integer))
                    If Not obj Is Nothing Then mLastPageTextFound = obj
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.UpdateView.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.UpdateView." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the view class that matches the Viewer's current continuity, passing this panel to
    ''' it. For any other continuity value mReportView is left as it was, and the following Open
    ''' call in UpdateView then works on that value.
    ''' </summary>
    Private Sub OpenView()
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            Select Case mViewer.PageContinuity
                Case Viewer.PageContinuityType.SinglePage
                    mReportView = New SinglePageView(Me)
                Case Viewer.PageContinuityType.Continuous
                    mReportView = New ContinuousView(Me)
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OpenView.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OpenView." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The current view is closed first and then passed to the constructor of the replacement,
    ''' which takes it as its only argument. When neither continuity case matches, the closed view
    ''' stays in mReportView.
    ''' </summary>
    Private Sub ChangeView()
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            mReportView.Close()
            Select Case mViewer.PageContinuity
                Case Viewer.PageContinuityType.SinglePage
                    mReportView = New SinglePageView(mReportView)
                Case Viewer.PageContinuityType.Continuous
                    mReportView = New ContinuousView(mReportView)
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.ChangeView.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.ChangeView." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' With no report loaded, both scrollbars are collapsed to the range 1 to 1 and disabled, so
    ''' they show nothing to scroll.
    ''' </summary>
    Private Sub SetupVirtualView()
        Try
            mViewer.mHScrollBar.Minimum = 1
            mViewer.mHScrollBar.Maximum = 1
            mViewer.mVScrollBar.Minimum = 1
            mViewer.mVScrollBar.Maximum = 1

            mViewer.mHScrollBar.Enabled = False
            mViewer.mVScrollBar.Enabled = False
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.SetupVirtualView.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.SetupVirtualView." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

	' -- Selection Coordination --
    Private Sub StartSelection(ByVal e As MouseEventArgs, Optional ByVal blnInitialMouseDown As Boolean = False)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
		Try
			' Page number 0 means the point lies on no page. The method then returns before
			' mblnInSelection is set, so the next left-button move tries again.
			mFirstPageSelection = mReportView.TranslateMousePositionToPagePosition(e.X, e.Y, False)
			If mFirstPageSelection.intPageNumber = 0 Then Return
			' Normalize pt.X
			If mFirstPageSelection.pt.X < 0 Then
				' X is clamped into the page, while Y is not. For a page 612 units wide, X of -5
				' becomes 0 and X of 700 becomes 611.
				mFirstPageSelection.pt.X = 0
			ElseIf mFirstPageSelection.pt.X >= mFirstPageSelection.intPageWidth Then
				mFirstPageSelection.pt.X = mFirstPageSelection.intPageWidth - 1
			End If
            mLastPageSelection = mFirstPageSelection
            ' A mouse-down start postpones the selection option to ContinueSelection. A start from
            ' OnMouseMove, where a drag is already under way, sets the option at once from the
            ' current tool.
            If blnInitialMouseDown Then
                mblnSetSelectionOption = True
            Else
                If mViewer.Tool = Viewer.ToolType.TextSelectTool Then
                    mReport.ReportFormatterObject.SetSelectionOption(ReportFormatter.SelectionOption.SO_TEXT)
                Else
                    mReport.ReportFormatterObject.SetSelectionOption(ReportFormatter.SelectionOption.SO_COLUMN)
                End If
            End If
            ' False sends the anchor as well as the end to the formatter, since both have just
            ' been set to the same point.
            UpdateSelection(False)
            mblnInSelection = True
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.StartSelection.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.StartSelection." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Private Sub ContinueSelection(ByVal e As MouseEventArgs)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            ' Uses the same hit test and X clamp as StartSelection, then moves only the end point.
            Dim rppPos As ReportView.RelativePagePosition = mReportView.TranslateMousePositionToPagePosition(e.X, e.Y, False)
            If rppPos.intPageNumber <> 0 Then
                ' Normalize pt.X
                If rppPos.pt.X < 0 Then
                    rppPos.pt.X = 0
                ElseIf rppPos.pt.X >= rppPos.intPageWidth Then
                    rppPos.pt.X = rppPos.intPageWidth - 1
                End If
                ' The option postponed by a mouse-down start is applied here, once, on the first
                ' move that lands on a page.
                If mblnSetSelectionOption Then
                    mblnSetSelectionOption = False
                    If mViewer.Tool = Viewer.ToolType.TextSelectTool Then
                        mReport.ReportFormatterObject.SetSelectionOption(ReportFormatter.SelectionOption.SO_TEXT)
                    Else
                        mReport.ReportFormatterObject.SetSelectionOption(ReportFormatter.SelectionOption.SO_COLUMN)
                    End If
                End If
                mLastPageSelection = rppPos
                UpdateSelection()
            Else
                ' Below or beside the pages the end point keeps its previous value. Only a point
                ' above the view changes it, and the raw X is used there without clamping.
                If e.Y < 0 Then
                    ' The point is above the first page of view.
                    ' Select the top of page 1.
                    rppPos.intPageNumber = 1
                    rppPos.pt.X = e.X
                    rppPos.pt.Y = 0
                    mLastPageSelection = rppPos
                    UpdateSelection()
                End If

                System.Diagnostics.Debug.WriteLine("Modified rpp: (" & rppPos.pt.X & ", " & rppPos.pt.Y & "): Page#=" & rppPos.intPageNumber)
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.ContinueSelection.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.ContinueSelection." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the selection into the formatter of mViewer.Report, not of mReport. With the default
    ''' True only the end point is sent, which is enough while dragging because the anchor does not
    ''' move.
    ''' </summary>
    Private Sub UpdateSelection(Optional ByVal blnLastSelectionOnly As Boolean = True)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            With mViewer.Report.ReportFormatterObject
                If Not blnLastSelectionOnly Then
                    .SetFirstSelectedPage(mFirstPageSelection.intPageNumber)
                    .SetFirstSelectedX(mFirstPageSelection.pt.X)
                    .SetFirstSelectedY(mFirstPageSelection.pt.Y)
                End If
                .SetLastSelectedPage(mLastPageSelection.intPageNumber)
                .SetLastSelectedX(mLastPageSelection.pt.X)
                .SetLastSelectedY(mLastPageSelection.pt.Y)
                ' Invalidate followed by Update repaints at once, inside this call, so the
                ' highlight keeps up with the pointer during a drag instead of waiting for the
                ' message queue.
                Invalidate()
                Update()
            End With
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.UpdateSelection.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.UpdateSelection." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ' -- Drawing --
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Drawing is skipped while the Viewer reports a report error. A failing Draw sets that
        ' flag, so later repaints do not fail again in the same way, and the panel shows only its
        ' background.
        MyBase.OnPaint(e)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If Not mViewer Is Nothing AndAlso Not mViewer.mReportHasError Then
                If Not mReportView Is Nothing Then
                    mReportView.Draw(e.Graphics)
                End If
            End If
        Catch ex As System.Exception
            If Not mViewer Is Nothing Then mViewer.mReportHasError = True
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                ' OnPaint can run before the Viewer is assigned, so this handler checks mViewer
                ' before reading RunningAsMdiChild.
                If Not Me.Viewer Is Nothing AndAlso Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnPaint.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnPaint." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills only the clip rectangle with BackColor. The brush is created for each paint and
    ''' disposed in the Finally block, even when filling fails.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Dim brshBackground As SolidBrush = Nothing
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            brshBackground = New SolidBrush(BackColor)
            With pevent
                .Graphics.FillRectangle(brshBackground, .ClipRectangle)
            End With
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnPaintBackground.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnPaintBackground." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Finally
            If Not brshBackground Is Nothing Then brshBackground.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The base handler runs first. Nothing happens without a Viewer; without a view the scrollbars
    ''' are reset and the empty panel repainted, and otherwise the view handles the new size.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If mViewer Is Nothing Then Return
            If mReportView Is Nothing Then
                ' View not loaded.
                SetupVirtualView()
                Invalidate()
            Else
                mReportView.OnResize()
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnResize.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnResize." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ' -- Event Handlers --
    Public Overrides Function PreProcessMessage(ByRef msg As Message) As Boolean
        ' Handles WM_KEYDOWN before normal key processing, and only while a report is open.
        ' Returning True marks a key as handled, so it is not processed further and OnKeyDown does
        ' not see it. Other messages go to the base class. With no Viewer or no open report it
        ' returns False without calling the base class.
        Dim blnEventProcessed As Boolean = False
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If Not mViewer Is Nothing Then
                If mViewer.ReportOpen Then
                    If msg.Msg <> &H100 Then ' WM_KEYDOWN
                        Return MyBase.PreProcessMessage(msg)
                    End If
                    ' WParam holds the virtual key code alone, so modifiers are read separately
                    ' from Control.ModifierKeys.
                    Dim nKey As Integer = msg.WParam.ToInt32
                    Select Case nKey
                        Case System.Windows.Forms.Keys.Enter
                            OnEnterKey()
                            blnEventProcessed = True
                        ' With Ctrl held, PageUp and Up zoom in, and PageDown and Down zoom out,
                        ' instead of paging or moving.
                        Case System.Windows.Forms.Keys.PageUp
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ZoomIn()
                            Else
                                OnPageUpKey()
                            End If
                            blnEventProcessed = True
                        Case System.Windows.Forms.Keys.PageDown
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ZoomOut()
                            Else
                                OnPageDownKey()
                            End If
                            blnEventProcessed = True
                        ' With Shift held, Left and Right scroll the view sideways instead of
                        ' acting as arrow keys.
                        Case System.Windows.Forms.Keys.Left
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift Then
                                mReportView.OnScrollLeft()
                            Else
                                OnLeftArrowKey()
                            End If
                            blnEventProcessed = True    ' Prevent scroll.
                        Case System.Windows.Forms.Keys.Right
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift Then
                                mReportView.OnScrollRight()
                            Else
                                OnRightArrowKey()
                            End If
                            blnEventProcessed = True    ' Prevent scroll.
                        Case System.Windows.Forms.Keys.Up
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ZoomIn()
                            Else
                                OnUpArrowKey()
                            End If
                            blnEventProcessed = True    ' Prevent scroll.
                        Case System.Windows.Forms.Keys.Down
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ZoomOut()
                            Else
                                OnDownArrowKey()
                            End If
                            blnEventProcessed = True    ' Prevent scroll.
                        Case System.Windows.Forms.Keys.Home
                            OnHomeKey()
                            blnEventProcessed = True    ' Prevent scroll.
                        Case System.Windows.Forms.Keys.End
                            OnEndKey()
                            blnEventProcessed = True    ' Prevent scroll.
                        ' Escape is marked handled only when a selection was actually cleared;
                        ' otherwise it goes on for normal processing.
                        Case System.Windows.Forms.Keys.Escape   'Deselect
                            If mblnSelected Then
                                mReportView.DeselectAll()
                                mblnSelected = False
                                blnEventProcessed = True
                            End If
                        ' Ctrl+L closes the full-screen form only for a standalone Viewer that is
                        ' currently in full-screen mode.
                        Case System.Windows.Forms.Keys.L
                            If Not Viewer.RunningAsMdiChild AndAlso (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control And mblnShowingFullScreen Then
                                mViewer.FullScreenFormObject.Close()
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.M
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ShowMargins = Not mViewer.ShowMargins
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.I
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.PageScale = Viewer.PageScaleType.FitInWindow
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.W
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.PageScale = Viewer.PageScaleType.FitWidth
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.E
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.PageContinuity = Viewer.PageContinuityType.SinglePage
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.T
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.PageContinuity = Viewer.PageContinuityType.Continuous
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.Z   ' IDM_AMS_ZOOM1 - AMS Zoom To
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ShowZoomToDialog()
                                blnEventProcessed = True
                            End If
                        Case System.Windows.Forms.Keys.R
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                '++29424
                                mViewer.ShowPreferences()
                                blnEventProcessed = True
                            End If
                        ' The keys listed here are deliberately empty cases. They are not handled
                        ' here and are kept out of the Case Else branch, so holding Ctrl with them
                        ' does not turn on the zoom toggle; Ctrl+G therefore still reaches
                        ' OnKeyDown.
                        Case 15, System.Windows.Forms.Keys.IMENonconvert, System.Windows.Forms.Keys.Print, System.Windows.Forms.Keys.G, System.Windows.Forms.Keys.O
                        Case Else
                            ' Any other key pressed with Ctrl, including the Ctrl key's own
                            ' key-down, turns on the zoom toggle when a zoom tool is active. The
                            ' cursor at the last mouse position is refreshed, and the key is not
                            ' marked handled. With ZoomInTool, holding Ctrl shows the zoom-out
                            ' cursor until OnNotifyMessage sees Ctrl released.
                            If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                                Select Case mViewer.Tool
                                    Case Viewer.ToolType.ZoomInTool, Viewer.ToolType.ZoomOutTool
                                        mblnZoomToggle = True
                                        SetMouseCursor(mptLastMousePosition)
                                End Select
                            End If
                    End Select
                End If
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.PreProcessMessage.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.PreProcessMessage." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
        Return blnEventProcessed
    End Function

    ''' <summary>
    ''' Works with the Case Else branch of PreProcessMessage: when the Ctrl key itself is released,
    ''' the zoom toggle is cleared and the cursor refreshed. Releasing other keys has no effect.
    ''' </summary>
    Protected Overrides Sub OnNotifyMessage(ByVal m As System.Windows.Forms.Message)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If m.Msg = &H101 Then ' WM_KEYUP
                Dim nKey As Integer = m.WParam.ToInt32
                If nKey = System.Windows.Forms.Keys.ControlKey Then
                    If mblnZoomToggle Then
                        mblnZoomToggle = False
                        SetMouseCursor(mptLastMousePosition)
                    End If
                End If
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnNotifyMessage.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnNotifyMessage." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Set from outside; it only gates the Ctrl+L shortcut in PreProcessMessage.
    ''' </summary>
    Friend WriteOnly Property ShowingFullScreen() As Boolean
        Set(ByVal Value As Boolean)
            mblnShowingFullScreen = Value
        End Set
    End Property

    ''' <summary>
    ''' A Viewer running as an MDI child refuses all drops; otherwise only file drops are accepted,
    ''' as a copy.
    ''' </summary>
    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Try
            If Not mViewer Is Nothing AndAlso Viewer.RunningAsMdiChild Then
                drgevent.Effect = DragDropEffects.None
            ElseIf drgevent.Data.GetDataPresent(DataFormats.FileDrop) Then
                drgevent.Effect = DragDropEffects.Copy
            Else
                drgevent.Effect = DragDropEffects.None
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnDragEnter.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnDragEnter." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Try
            ' FileDrop data is an array of paths. Only the first path is passed to the Viewer, and
            ' any others are ignored.
            Dim obj As Object = drgevent.Data.GetData(DataFormats.FileDrop)
            If TypeOf obj Is System.Array Then
                Dim oArray As System.Array = CType(obj, Array)
                Dim szFilename As String
                szFilename = DirectCast(oArray.GetValue(0), String)
                mViewer.OnReportViewPanelDragDrop(szFilename)
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnDragDrop.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnDragDrop." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' Only tracks focus for ProcessSingleClick; OnLostFocus clears the flag again.
        mblnGotFocus = True
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        mblnGotFocus = False
    End Sub

    ' -- Mouse Handling --
    Private Sub ProcessSingleClick(ByVal e As MouseEventArgs)
        ' When a selection exists, the click only clears it and returns, so a zoom click on a page
        ' with text selected deselects without zooming. Only the left button then triggers the
        ' tool: the hand tool starts drag scrolling if the view can scroll, the zoom tools zoom in
        ' the opposite direction while Ctrl is held, and both select tools start a selection with
        ' the option postponed.
        Try
            If mViewer Is Nothing Or mReportView Is Nothing Then Return
            ' Focusing on click lets the keyboard shortcuts in PreProcessMessage and OnKeyDown
            ' reach this panel.
            If Not mblnGotFocus Then Focus()
            If mblnSelected Then
                mReportView.DeselectAll()
                mblnSelected = False
                Return
            End If
            If e.Button = MouseButtons.Left Then
                Select Case mViewer.Tool
                    Case Viewer.ToolType.HandTool
                        If mReportView.CanScroll() Then
                            mblnInDragScroll = True
                            mptLastDragScroll.X = e.X
                            mptLastDragScroll.Y = e.Y
                            Cursor = Viewer.mcurHandMove
                        End If
                    Case Viewer.ToolType.ZoomInTool
                        If mblnZoomToggle Then
                            mViewer.ZoomOut()
                        Else
                            mViewer.ZoomIn()
                        End If
                    Case Viewer.ToolType.ZoomOutTool
                        If mblnZoomToggle Then
                            mViewer.ZoomIn()
                        Else
                            mViewer.ZoomOut()
                        End If
                    Case Viewer.ToolType.TextSelectTool
                        StartSelection(e, True)
                    Case Viewer.ToolType.ColumnSelectTool
                        StartSelection(e, True)
                End Select
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.ProcessSingleClick.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.ProcessSingleClick." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)
        Dim seaScroll As ScrollEventArgs
        Try
            ' Ctrl with the wheel zooms even when no view is open; without Ctrl the wheel scrolls
            ' only an open view.
            If My.Computer.Keyboard.CtrlKeyDown Then
                If e.Delta > 0 Then
                    Me.Viewer.ZoomIn()
                Else
                    Me.Viewer.ZoomOut()
                End If
            Else
                If mReportView Is Nothing Then Return
                ' Each wheel event moves one SmallChange, whatever the size of Delta. With Value
                ' 100 and SmallChange 20, a wheel turn upward sends SmallDecrement with 80, and a
                ' downward or zero Delta sends SmallIncrement with 120. The event is given to the
                ' view directly, not to the scrollbar.
                If e.Delta > 0 Then
                    With mViewer.mVScrollBar
                        seaScroll = New ScrollEventArgs(ScrollEventType.SmallDecrement, .Value - .SmallChange)
                    End With
                Else
                    With mViewer.mVScrollBar
                        seaScroll = New ScrollEventArgs(ScrollEventType.SmallIncrement, .Value + .SmallChange)
                    End With
                End If
                mReportView.OnVScroll(seaScroll)
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnMouseWheel.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnMouseWheel." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim rctClient As Rectangle
        Try
            ' Reads mViewer without a Nothing check, so the Viewer must be assigned; no cursor or
            ' drag work happens while no report is open.
            If Not mViewer.ReportOpen Then Return
            SaveMousePosition(e.X, e.Y)
            If e.Button = MouseButtons.Left Then
                If mblnInSelection Then
                    If mViewer.Tool = Viewer.ToolType.TextSelectTool Or mViewer.Tool = Viewer.ToolType.ColumnSelectTool Then
                        ' While selecting inside the client area, the auto-scroll timer is stopped
                        ' and the selection follows the pointer. Outside it, the timer is started
                        ' once and the pointer's position is stored as its drag reference; further
                        ' moves outside return early without changing the cursor.
                        rctClient = New Rectangle(0, 0, Width, Height)
                        If rctClient.Contains(e.X, e.Y) Then
                            mTimer.Enabled = False
                            ContinueSelection(e)
                            Return
                        End If
                        If mTimer.Enabled Then Return
                        mTimer.Enabled = True
                        mptLastDragScroll.X = e.X
                        mptLastDragScroll.Y = e.Y
                    End If
                Else
                    ' A left-button drag that arrives without a selection under way, for example
                    ' because the mouse-down missed every page, starts the selection here with the
                    ' option applied at once.
                    If mViewer.Tool = Viewer.ToolType.TextSelectTool Or mViewer.Tool = Viewer.ToolType.ColumnSelectTool Then
                        StartSelection(e, False)
                        Return
                    End If
                    If mblnInDragScroll Then
                        ' Scrolls by the pointer's movement since the last move. With the
                        ' reference at (100,200) and the pointer now at (90,230), DragScroll gets
                        ' (10,-30); the reference then moves to the pointer.
                        mReportView.DragScroll(mptLastDragScroll.X - e.X, mptLastDragScroll.Y - e.Y)
                        mptLastDragScroll.X = e.X
                        mptLastDragScroll.Y = e.Y
                    End If
                End If
            End If
            SetMouseCursor(e.X, e.Y)
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnMouseMove.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnMouseMove." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            MyBase.OnMouseDown(e)
            ' Only the first press is processed; the second press of a double-click, with Clicks
            ' of 2, is ignored.
            If e.Clicks = 1 Then
                ProcessSingleClick(e)
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnMouseDown.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnMouseDown." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            MyBase.OnMouseUp(e)
            ' Releasing the button ends the selection and marks it as existing. The postponed
            ' option flag is cleared and the auto-scroll timer stopped. Otherwise, a hand-tool
            ' drag ends and its cursor is restored.
            If mblnInSelection Then
                mblnInSelection = False
                mblnSelected = True
                mblnSetSelectionOption = False
                mTimer.Enabled = False
            ElseIf mViewer.Tool = Viewer.ToolType.HandTool Then
                If mblnInDragScroll Then
                    mblnInDragScroll = False
                    Cursor = Viewer.mcurHandTool
                End If
            End If
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnMouseUp.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnMouseUp." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scrolls the view on each tick while a selection drag is outside the panel. On each axis a
    ''' pointer past the far edge gives plus SmallChange and one before 0 gives minus SmallChange;
    ''' within range, the offset from the drag reference stored when the timer started is used. With
    ''' Width 500, SmallChange 10, pointer at (520,100) and reference at (505,90), the call is
    ''' DragScroll(10,10). Because the reference does not change, an in-range offset repeats on
    ''' every tick. The debugger steps over this method.
    ''' </summary>
    <DebuggerStepThrough()> Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        Dim ptLast As Point = mptLastMousePosition
        Dim xDist, yDist As Integer
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If ptLast.X > Width Then
                xDist = mViewer.mHScrollBar.SmallChange
            ElseIf ptLast.X < 0 Then
                xDist = -mViewer.mHScrollBar.SmallChange
            Else
                xDist = mptLastMousePosition.X - mptLastDragScroll.X
            End If
            If ptLast.Y > Height Then
                yDist = mViewer.mVScrollBar.SmallChange
            ElseIf ptLast.Y < 0 Then
                yDist = -mViewer.mVScrollBar.SmallChange
            Else
                yDist = mptLastMousePosition.Y - mptLastDragScroll.Y
            End If
            System.Diagnostics.Debug.Write("mTimer_Tick: " _
            & "LastMousePosition(" & ptLast.X & ", " & ptLast.Y & ")")
            System.Diagnostics.Debug.WriteLine("; DragScroll(" & xDist & ", " & yDist & ")")
            mReportView.DragScroll(xDist, yDist)
            ' A synthetic left-button event at the last pointer position plus the scroll offset
            ' lets ContinueSelection move the selection end along with the content that just
            ' scrolled.
            Dim meaDragScroll As New MouseEventArgs(MouseButtons.Left, 0, mptLastMousePosition.X + xDist, mptLastMousePosition.Y + yDist, 0)
            System.Diagnostics.Debug.WriteLine("mTimer_Tick: ContinueSelection(" & mptLastMousePosition.X + xDist & ", " & mptLastMousePosition.Y + yDist & ")")
            ContinueSelection(meaDragScroll)
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.mTimer_Tick.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.mTimer_Tick." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Receives only keys that PreProcessMessage did not mark as handled: F3 for next match and
    ''' Shift+F3 for previous, and Ctrl with A, C, F, G or P for select all, copy, find, select page
    ''' and print. The base handler runs first, and e.Handled is not set.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            MyBase.OnKeyDown(e)
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.F3
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift Then
                        mViewer.FindPrevious()
                    Else
                        mViewer.FindNext()
                    End If
                Case System.Windows.Forms.Keys.A
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        mViewer.SelectAll()
                    End If
                Case System.Windows.Forms.Keys.C
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        mViewer.CopyToClipboard()
                    End If
                Case System.Windows.Forms.Keys.F
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        mViewer.Find()
                    End If
                Case System.Windows.Forms.Keys.G
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        mViewer.SelectCurrentPage()
                    End If
                Case System.Windows.Forms.Keys.P
                    If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        mViewer.Print()
                    End If
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnKeyDown.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnKeyDown." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            ' Only wraps the base handler so that creation errors go through the same capped
            ' reporting.
            MyBase.OnCreateControl()
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.OnCreateControl.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.OnCreateControl." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ' -- Mouse Cursor --
    Private Sub SaveMousePosition(ByVal intX As Integer, ByVal intY As Integer)
        ' Feeds mptLastMousePosition, which the timer and the zoom-toggle cursor refresh read
        ' between mouse events.
        mptLastMousePosition.X = intX
        mptLastMousePosition.Y = intY
    End Sub

    ''' <summary>
    ''' Chooses the cursor from the current tool alone, with no hit test. UpdateView uses it after a
    ''' tool change; it does nothing while no report is open.
    ''' </summary>
    Private Sub SetMouseCursor()
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If Not mViewer.ReportOpen Then Return
            Select Case mViewer.Tool
                Case Viewer.ToolType.HandTool
                    Cursor = Viewer.mcurHandTool
                Case Viewer.ToolType.ZoomInTool
                    ' While Ctrl is held, each zoom tool shows the opposite tool's cursor,
                    ' matching the reversed action in ProcessSingleClick.
                    If mblnZoomToggle Then
                        Cursor = Viewer.mcurActiveZoomOutTool
                    Else
                        Cursor = Viewer.mcurActiveZoomInTool
                    End If
                Case Viewer.ToolType.ZoomOutTool
                    If mblnZoomToggle Then
                        Cursor = Viewer.mcurActiveZoomInTool
                    Else
                        Cursor = Viewer.mcurActiveZoomOutTool
                    End If
                Case Viewer.ToolType.TextSelectTool
                    Cursor = Windows.Forms.Cursors.IBeam
                Case Viewer.ToolType.ColumnSelectTool
                    Cursor = Viewer.mcurActiveColumnSelectTool
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.SetMouseCursor.", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.SetMouseCursor." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overload for callers that hold a Point, such as the stored mouse position; it passes the
    ''' coordinates to the integer overload.
    ''' </summary>
    Public Sub SetMouseCursor(ByVal pt As Point)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            SetMouseCursor(pt.X, pt.Y)
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.SetMouseCursor(pt as Point).", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.SetMouseCursor(pt as Point)." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Hit tests the point first. Off any page, every tool except the hand gets the default arrow
    ''' and the hand keeps its current cursor. On a page, the same tool mapping applies as in the
    ''' overload without arguments. Unlike that overload it needs an open view, which its callers
    ''' ensure by checking ReportOpen first.
    ''' </summary>
    Public Sub SetMouseCursor(ByVal intX As Integer, ByVal intY As Integer)
        'Microsoft.CodeAnalysis.VisualBasic.Analyzer.SuppressByFiletypeDescription: 'Continue on error'
        Try
            If mReportView.TranslateMousePositionToPagePosition(intX, intY, True).intPageNumber = 0 Then
                If mViewer.Tool <> Viewer.ToolType.HandTool Then Cursor = Windows.Forms.Cursors.Default
                Return
            End If
            Select Case mViewer.Tool
                Case Viewer.ToolType.HandTool
                    Cursor = Viewer.mcurHandTool
                Case Viewer.ToolType.ZoomInTool
                    If mblnZoomToggle Then
                        Cursor = Viewer.mcurActiveZoomOutTool
                    Else
                        Cursor = Viewer.mcurActiveZoomInTool
                    End If
                Case Viewer.ToolType.ZoomOutTool
                    If mblnZoomToggle Then
                        Cursor = Viewer.mcurActiveZoomInTool
                    Else
                        Cursor = Viewer.mcurActiveZoomOutTool
                    End If
                Case Viewer.ToolType.TextSelectTool
                    Cursor = Windows.Forms.Cursors.IBeam
                Case Viewer.ToolType.ColumnSelectTool
                    Cursor = Viewer.mcurActiveColumnSelectTool
            End Select
        Catch ex As System.Exception
            If mErrorCnt < 3 Then
                mErrorCnt += 1
                If Viewer.RunningAsMdiChild Then
                    Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ReportViewPanel.SetMouseCursor(intX as integer, intY as integer).", ex)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("An error has occurred in ReportViewPanel.SetMouseCursor(intX as integer, intY as integer)." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End Try
    End Sub

End Class
