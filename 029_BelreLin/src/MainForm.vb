' Hosts a report viewer control, mViewer, in a main window and sends menu items, toolbar buttons,
' drops and key presses to it or to window actions such as full screen. Every report load in this
' form, whether from the command line at load, the open dialog, a drop on the form or a drop the
' viewer passes up, goes through OpenReport, and after each attempt UpdateMenus sets commands from
' the viewer's ReportOpen flag. The viewer's own toolbar is joined to the main tool strip on the
' first good open and removed on close or failure, with mblnToolbarAppended recording which is
' current. Preferences are read from a profile INI path in OnLoad and written back to that same
' path in OnClosed.
Imports TalmeLio
Imports System.IO

Public Class MainForm
#Region "Form Variables"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Form Variables
    '''''''''''''''''''''''''''''''''''''''''''
    Private mblnToolbarAppended As Boolean = False
    ''' <summary>
    ''' Only read in OnLoad, so a value set through the CommandLine property after the form has
    ''' loaded opens nothing.
    ''' </summary>
    Private mCommandLine As CommandLine
    ''' <summary>
    ''' Path of the preferences INI file. An empty string skips both the read in OnLoad and the
    ''' write in OnClosed.
    ''' </summary>
    Private mstrUserProfilePathName As String

#End Region
#Region "Constructors and Destructors"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Constructors and Destructors
    '''''''''''''''''''''''''''''''''''''''''''
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Application.EnableVisualStyles()

        ' Images are picked by position: indexes 0 to 5 of mImageList go to these six items, so
        ' reordering that list changes which icon each item shows.
        mmiOpen.Image = mImageList.Images.Item(0)
        mmiSaveAs.Image = mImageList.Images.Item(1)
        mmiCopy.Image = mImageList.Images.Item(2)
        mmiPrint.Image = mImageList.Images.Item(3)
        mmiAbout.Image = mImageList.Images.Item(4)
        mmiSend.Image = mImageList.Images.Item(5)

        ' The Find and View items take icons from milViewer, and the indexes are not in menu
        ' order: Continuous uses 5, the fit items 6 and 7, and zoom 8 and 9.
        mmiFind.Image = milViewer.Images.Item(0)
        mmiFitInWindow.Image = milViewer.Images.Item(6)
        mmiFitWidth.Image = milViewer.Images.Item(7)
        mmiContinuous.Image = milViewer.Images.Item(5)
        mmiZoomIn.Image = milViewer.Images.Item(8)
        mmiZoomOut.Image = milViewer.Images.Item(9)
    End Sub

#End Region
#Region "Public Methods and Properties"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Public Methods and Properties
    '''''''''''''''''''''''''''''''''''''''''''
    Public WriteOnly Property CommandLine() As CommandLine
        Set(ByVal Value As CommandLine)
            mCommandLine = Value
        End Set
    End Property

#End Region
#Region "Private Methods and Properties"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Private Methods and Properties
    '''''''''''''''''''''''''''''''''''''''''''

    ' Update menu enabled and checked states
    ' to match current model state.
    ''' <exclude />
    Private Sub UpdateMenus()
        ' Read once so every item below gets the same value. With no report open, each listed
        ' File, Edit, View and toolbar command is disabled. Open, Exit, About, Toolbar and
        ' Preferences are not set here.
        Dim blnReportOpen As Boolean = mViewer.ReportOpen

        ' File Menu
        mmiClose.Enabled = blnReportOpen
        mmiSaveAs.Enabled = blnReportOpen
        mmiSend.Enabled = blnReportOpen
        mmiProperties.Enabled = blnReportOpen
        mmiExport.Enabled = blnReportOpen
        mmiPageSetup.Enabled = blnReportOpen
        mmiPrint.Enabled = blnReportOpen

        ' Edit Menu
        mmiCopy.Enabled = blnReportOpen
        mmiSelectAll.Enabled = blnReportOpen
        mmiSelectCurrentPage.Enabled = blnReportOpen
        mmiFind.Enabled = blnReportOpen
        mmiFindNext.Enabled = blnReportOpen
        mmiFindPrevious.Enabled = blnReportOpen

        ' View Menu
        mmiFullScreen.Enabled = blnReportOpen
        mmiZoomIn.Enabled = blnReportOpen
        mmiZoomOut.Enabled = blnReportOpen
        mmiZoomTo.Enabled = blnReportOpen
        mmiFitInWindow.Enabled = blnReportOpen
        mmiFitWidth.Enabled = blnReportOpen
        mmiSinglePage.Enabled = blnReportOpen
        mmiContinuous.Enabled = blnReportOpen
        mmiShowMargins.Enabled = blnReportOpen

        ' Toolbar
        mtbbCopy.Enabled = blnReportOpen
        mtbbPrint.Enabled = blnReportOpen
        mtbbSave.Enabled = blnReportOpen
    End Sub

    ' Toggle menu item state and associated Control's Visible state
    Private Sub ToggleCheckedMenuItem(ByVal mi As ToolStripMenuItem, ByVal c As Control)
        ' Flips the item and the control together, so the check mark matches the control's
        ' visibility as long as both start in agreement.
        If mi.Checked = True Then
            mi.Checked = False
            c.Visible = False
        Else
            mi.Checked = True
            c.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Only called because OnLoad turns on ControlStyles.EnableNotifyMessage. Without that style
    ''' this override gets no messages.
    ''' </summary>
    Protected Overrides Sub OnNotifyMessage(ByVal m As System.Windows.Forms.Message)
        MyBase.OnNotifyMessage(m)
        Select Case m.Msg

            ' The handler is the shared Viewer.HandleDisplayChange, not a method of the mViewer
            ' instance.
            Case &H7E   ' WM_DISPLAYCHANGE
                Viewer.HandleDisplayChange()
        End Select

    End Sub

    ''' <summary>
    ''' Order matters here. The toolbar is handed to the viewer and its click handler attached
    ''' before any report can open, menus are disabled before anything loads, and preferences are
    ''' read before the command-line report is opened.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' Set up the ViewerToolbar.
        mViewer.ViewerToolbar = mViewerToolbar

        ' Mark the 'Toolbar' menu item as selected.
        mmiToolbar.Checked = True

        ' Attached with AddHandler rather than Handles, so attaching it a second time would run
        ' each click twice.
        AddHandler mViewerToolbar.ItemClicked, AddressOf mViewerToolbar_ItemClicked

        ' Make sure the form receives notification
        ' of Windows' system messages.
        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)

        ' Update the menus.
        UpdateMenus()

        ' Read the user's preferences
        Dim oUserProfile As New TalmeLio.AMSUserProfileDirectory()
        ' Equals is called on this result below, so the call must not return Nothing.
        mstrUserProfilePathName = oUserProfile.GetUserProfilePathName("AMSRVPreferences.INI")

        If Not mstrUserProfilePathName.Equals(String.Empty) Then
            ' Preferences go into the shared Viewer.AMSRVPreferences, so they are loaded before
            ' any report is opened below.
            Viewer.AMSRVPreferences.ReadINIFile(mstrUserProfilePathName, True)
        End If

        ' The command-line path may be quoted. Trim drops only leading and trailing double-quote
        ' characters, so a path written with quotes around a b.rpt becomes a b.rpt and inner
        ' spaces are kept.
        If mCommandLine IsNot Nothing Then
            ' Open the specified report
            OpenReport(mCommandLine.ReportPathName.Trim(""""c), mCommandLine)
        End If

        ' Display the Form with size = 80% of primary screen area in the center of the display.
        Dim rc As Rectangle
        ' Worked example: a 1920 by 1040 working area gives X 192, Width 1536, Y 104 and Height
        ' 832, which leaves a 10% margin on each side.
        rc.X = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.1)
        rc.Width = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.8)
        rc.Y = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.1)
        rc.Height = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.8)
        Me.Bounds = rc

        ' Forces the normal state so that the rectangle set above is the one shown.
        Me.WindowState = FormWindowState.Normal

        ' Called by hand so the viewer lays out its view panel for the new bounds. Passing Nothing
        ' is acceptable because the override only hands e to the base.
        OnResize(Nothing)
    End Sub

    ''' <summary>
    ''' Any earlier report is closed first, so at most one is open. cl is Nothing for dialog and
    ''' drop opens and carries options only from OnLoad. On any exception the title, menus and
    ''' toolbar go back to the no-report state, even though CloseReport may already have run.
    ''' </summary>
    Private Sub OpenReport(ByVal strFileName As String, Optional ByVal cl As CommandLine = Nothing)
        Try
            If mViewer.ReportOpen Then mViewer.CloseReport()

            mViewer.OpenReport(strFileName, cl)
            ' The title shows the path as given, with quotes already trimmed for command-line
            ' opens.
            Me.Text = "DRADEREX Report Viewer - " & strFileName

            ' Update the menus to account for the new state.
            UpdateMenus()

            ' Make sure we're front and center
            mViewer.BringToFront()

            ' Lays out the new report at the current size, the same call that OnResize makes.
            mViewer.mpnlView_Resize(Me, Nothing)
            ' The flag stops the viewer toolbar from being joined a second time when one report
            ' replaces another.
            If mblnToolbarAppended = False Then
                mViewerToolbar.Visible = True
                ' Places the viewer toolbar on the same row as mToolBar, directly to its right.
                ' The toolbar takes that place first: Mono's Join ignores the location, and the
                ' toolbar's window, made as it joins, would keep its designer place (0, 30), below
                ' the panel's one row.
                mViewerToolbar.Location = New Point(mToolBar.Right, mToolBar.Top)
                Me.tspMain.Join(mViewerToolbar, mToolBar.Right, mToolBar.Top)
                mblnToolbarAppended = True
            End If

        Catch eAny As Exception
            ' Display the error
            MessageBox.Show(eAny.Message, _
                    "Open DRADEREX Report Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)

            ' Resets the title to the one used when no report is open.
            Me.Text = "DRADEREX Report Viewer"
            ' ReportOpen is read again, so the menus follow whatever state the failed open left
            ' the viewer in.
            UpdateMenus()

            ' Removing the toolbar from tspMain undoes the Join, and clearing the flag lets the
            ' next good open join it again.
            If mblnToolbarAppended = True Then
                If tspMain.Controls.Contains(mViewerToolbar) Then tspMain.Controls.Remove(mViewerToolbar)
                mblnToolbarAppended = False
            End If

        End Try
    End Sub

#End Region
#Region "File Menu"

    '''''''''''''''''''''''''''''''''''''''''''
    ' File Menu Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Private Sub mmiOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiOpen.Click
        ' Using disposes the dialog even when ShowDialog or OpenReport throws.
        Using ofd As New OpenFileDialog()

            Try
                Dim dr As DialogResult

                ' Specify the dialog's behaviour and defaults.
                With ofd
                    .Title = "Open DRADEREX Report File"
                    ' A filter is a chain of description|pattern pairs, so AMSReportFilter
                    ' must itself hold whole pairs for the appended pair to line up.
                    .Filter = TalmeLio.Viewer.AMSReportFilter & "|All Files (*.*)|*.*"
                End With

                ' Display the dialog.
                dr = ofd.ShowDialog()

                ' If a file was chosen, open it.
                If dr = DialogResult.OK Then
                    ' OpenReport catches its own exceptions, so this Catch mainly covers errors
                    ' from the dialog itself.
                    OpenReport(ofd.FileName)
                End If


            Catch eAny As Exception
                ' Display the error
                MessageBox.Show(eAny.Message, _
                        "Open DRADEREX Report Error", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation, _
                        MessageBoxDefaultButton.Button1)
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' Any exception is swallowed. If CloseReport throws, the title, toolbar and menus are left as
    ''' they were.
    ''' </summary>
    Private Sub mmiClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiClose.Click
        Try
            mViewer.CloseReport()
            Me.Text = "DRADEREX Report Viewer"

            ' Remove the toolbar from the main window toobar strip
            If tspMain.Controls.Contains(mViewerToolbar) Then tspMain.Controls.Remove(mViewerToolbar)
            mblnToolbarAppended = False

            ' Update the menus
            UpdateMenus()

        Catch eAny As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is shown again until the user cancels or picks a file outside the application's
    ''' startup folder and the folders below it.
    ''' </summary>
    Private Sub mmiSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSaveAs.Click
        Using sfd As New SaveFileDialog()

            ' Starts as OK so that the loop body runs at least once.
            Dim dr As DialogResult = DialogResult.OK

            Try

                Dim blnOK As Boolean
                ' Specify the dialog's behaviour and defaults.
                With sfd
                    blnOK = False
                    Do While Not blnOK AndAlso dr = DialogResult.OK
                        .Title = "Save DRADEREX Report File"
                        .Filter = TalmeLio.Viewer.AMSReportFilter & "|All Files (*.*)|*.*"

                        ' Display the dialog.
                        dr = .ShowDialog()

                        If dr = DialogResult.OK Then
                            ' This is a case-insensitive prefix test on the full path. With a
                            ' startup path of C:\App, the path C:\APP\Sub\r.rpt is refused.
                            If sfd.FileName.StartsWith(System.Windows.Forms.Application.StartupPath, StringComparison.OrdinalIgnoreCase) Then
                                MsgBox("You may not save the file in folder " & Path.GetDirectoryName(.FileName) & ". Please pick a different folder.", _
                                        MsgBoxStyle.Exclamation, _
                                        "Please pick a different folder")
                            Else
                                blnOK = True
                            End If
                        End If
                    Loop
                End With


                ' If a file was chosen, save the report to it.
                If dr = DialogResult.OK Then
                    ' Reached only on OK, which after the loop also means the path passed the
                    ' folder check.
                    mViewer.SaveReportAs(sfd.FileName)
                End If

            Catch eAny As Exception
                ' Display the error
                MessageBox.Show(eAny.Message, _
                        "Save DRADEREX Report Error", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation, _
                        MessageBoxDefaultButton.Button1)
            End Try

        End Using
    End Sub

    ''' <summary>
    ''' These File commands go straight to the viewer with no Try, and UpdateMenus enables them only
    ''' while a report is open.
    ''' </summary>
    Private Sub mmiExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiExport.Click
        mViewer.ExportReport()
    End Sub

    Private Sub mmiProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiProperties.Click
        mViewer.ShowReportProperties()
    End Sub

    Private Sub mmiPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiPageSetup.Click
        mViewer.PageSetup()
    End Sub

    Private Sub mmiPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiPrint.Click
        mViewer.Print()
    End Sub

    Private Sub mmiSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSend.Click
        mViewer.SendReport()
    End Sub

    Private Sub mmiExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiExit.Click
        ' Closing the form leads to OnClosed, where preferences are written.
        Me.Close()
    End Sub

#End Region
#Region "Edit Menu"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Edit Menu Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Private Sub mmiCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiCopy.Click
        ' The toolbar's Copy button also routes here. Find can also be reached directly from the
        ' viewer toolbar.
        mViewer.CopyToClipboard()
    End Sub

    Private Sub mmiFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFind.Click
        mViewer.Find()
    End Sub

    Private Sub mmiFindNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFindNext.Click
        mViewer.FindNext()
    End Sub

    Private Sub mmiFindPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFindPrevious.Click
        mViewer.FindPrevious()
    End Sub
    Private Sub mmiToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiToolbar.Click
        ' Hides or shows the whole main tool strip, including the viewer toolbar once joined, then
        ' lays out the viewer again for the changed client area.
        ToggleCheckedMenuItem(mmiToolbar, tspMain)
        OnResize(Nothing)
    End Sub

#End Region
#Region "Help Menu"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Help Menu Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Private Sub mmiAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiAbout.Click
        Using af As New AboutForm()

            ' Owner is set so the About box belongs to this window. Using disposes it after the
            ' modal call returns.
            af.Owner = Me
            af.ShowDialog()
        End Using
    End Sub

#End Region
#Region "ToolBar Methods"

    '''''''''''''''''''''''''''''''''''''''''''
    ' ToolBar Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Private Sub mToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mToolBar.ItemClicked
        ' Items are matched by position, not by name. Only indexes 0, 1, 3, 5 and 7 act, and other
        ' items fall through. Inserting an item shifts these indexes and rewires the buttons.
        Select Case mToolBar.Items.IndexOf(e.ClickedItem)
            Case 0
                mmiOpen_Click(sender, e)
            Case 1
                mmiSaveAs_Click(sender, e)
            Case 3
                mmiCopy_Click(sender, e)
            Case 5
                mmiPrint_Click(sender, e)
            Case 7
                mmiAbout_Click(sender, e)
        End Select
    End Sub

    Private Sub mViewerToolbar_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        ' Items that are not a ToolStripButton are ignored. Button positions are hard-coded, as in
        ' mToolBar_ButtonClick, so the bar's item order must not change.
        If TypeOf e.ClickedItem Is ToolStripButton Then
            Select Case mViewerToolbar.Items.IndexOf(e.ClickedItem)
                Case 0 ' Find
                    mViewer.Find()
                Case 2 ' First Page
                    mViewer.GotoFirstPage()
                Case 3 ' Previous Page
                    mViewer.GotoPreviousPage()
                Case 4 ' Next Page
                    mViewer.GotoNextPage()
                Case 5 ' Last Page
                    mViewer.GotoLastPage()
                Case 7 ' Zoom Out
                    mViewer.ZoomOut()
                    ' Any zoom step leaves the page scale at Zoom, which clears both fit marks.
                    SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
                Case 9 ' Zoom In
                    mViewer.ZoomIn()
                    SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
                Case 11 ' Fit In Window
                    ' Sets the scale and then the View menu marks, because this button does not go
                    ' through the menu handler.
                    mViewer.PageScale = Viewer.PageScaleType.FitInWindow
                    SetPageScaleMenuItems(Viewer.PageScaleType.FitInWindow)
                Case 12 ' Fit Width
                    mViewer.PageScale = Viewer.PageScaleType.FitWidth
                    SetPageScaleMenuItems(Viewer.PageScaleType.FitWidth)
                Case 14 ' Pan Tool
                    ' Changes only the viewer's mouse mode. No menu item mirrors the tool choice.
                    mViewer.Tool = Viewer.ToolType.HandTool
                Case 15 ' Zoom In Tool
                    mViewer.Tool = Viewer.ToolType.ZoomInTool
                Case 16 ' Zoom Out Tool
                    mViewer.Tool = Viewer.ToolType.ZoomOutTool
                Case 17 ' Rectangle Selection Tool
                    mViewer.Tool = Viewer.ToolType.TextSelectTool
                Case 18 ' Text Selection Tool
                    mViewer.Tool = Viewer.ToolType.ColumnSelectTool
                Case 20 ' Full Screen
                    ' The same toggle as F11, Ctrl+L and the View menu item.
                    ToggleFullScreen()
            End Select
        End If
    End Sub

#End Region
#Region "Resizing Methods"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Resizing Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' mViewer may not be create yet.
        If mViewer Is Nothing Then Exit Sub

        ' Calls the viewer's panel resize handler directly with Me and Nothing, the same call
        ' OpenReport makes after an open.
        mViewer.mpnlView_Resize(Me, Nothing)
    End Sub
#End Region
#Region "Drop Methods"

    '''''''''''''''''''''''''''''''''''''''''''
    ' Drag and Drop Event Handlers
    '''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' Check for data to drop.
        If drgevent.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Copy is the only effect offered, and only for file drops. Any other data shows the
            ' no-drop cursor.
            drgevent.Effect = DragDropEffects.Copy
        Else
            drgevent.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped path is used when several files are dropped. It goes straight to
    ''' OpenReport, whose Catch shows an error for any file that fails to open.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' Open the first dropped file as a report.

        Dim oDataObject As Object = drgevent.Data.GetData(DataFormats.FileDrop)

        ' FileDrop data arrives as a string array. Anything else is ignored.
        If TypeOf oDataObject Is Array Then
            Dim oArray As Array = DirectCast(oDataObject, Array)

            Dim strFileName As String = DirectCast(oArray.GetValue(0), String)
            OpenReport(strFileName)
        End If

    End Sub
#End Region
#Region "Full Screen Methods"
    ''' <summary>
    ''' Saved on entering full screen and used to restore on leaving. For a maximized window the
    ''' restore bounds are stored, not the bounds that fill the screen.
    ''' </summary>
    Dim BoundsBeforeFullScreen As Rectangle
    Dim WindowStateBeforeFullScreen As FormWindowState

    Private Sub mmiFullScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFullScreen.Click
        ToggleFullScreen()
    End Sub

    ''' <summary>
    ''' Escape closes the whole form, not only full screen. Ctrl+Shift+L does nothing, because
    ''' Modifiers must equal Control exactly.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
                e.Handled = True
            Case Keys.F11
                ToggleFullScreen()
                e.Handled = True
            Case Keys.L
                If e.Modifiers = Keys.Control Then
                    ToggleFullScreen()
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A border style of None is what marks full screen, so the toggle keeps no separate flag.
    ''' </summary>
    Private Sub ToggleFullScreen()
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None Then
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            ' A saved Maximized or Minimized state gets its bounds while Normal first, so they
            ' become the restore rectangle before the saved state is applied.
            If WindowStateBeforeFullScreen <> FormWindowState.Normal Then
                Me.WindowState = FormWindowState.Normal
                Me.Bounds = BoundsBeforeFullScreen
            End If
            Me.WindowState = WindowStateBeforeFullScreen
            ' A window that was Normal gets its bounds back after the state change, since setting
            ' WindowState alone keeps the full-screen size.
            If WindowStateBeforeFullScreen = FormWindowState.Normal Then
                Me.Bounds = BoundsBeforeFullScreen
            End If
        Else
            WindowStateBeforeFullScreen = Me.WindowState

            ' If the window was Minimized, neither case matches and BoundsBeforeFullScreen keeps
            ' its previous value.
            Select Case Me.WindowState
                Case FormWindowState.Normal
                    BoundsBeforeFullScreen = Me.Bounds
                Case FormWindowState.Maximized
                    BoundsBeforeFullScreen = Me.RestoreBounds
            End Select

            Dim pClientOffset As Point
            Dim oWindowScreen As Screen = Screen.FromHandle(Me.Handle)
            ' Half the window's size; for example, 1000 by 600 gives (500, 300). PointToScreen
            ' treats it as a client point, so the result sits near the window's middle, shifted by
            ' the frame, and selects the screen that contains it.
            pClientOffset.X = CInt((Me.Bounds.Right - Me.Bounds.Left) / 2)
            pClientOffset.Y = CInt((Me.Bounds.Bottom - Me.Bounds.Top) / 2)
            Dim pInitialPoint As Point = Me.PointToScreen(pClientOffset)

            ' The border is removed first, so the screen rectangle set below is the whole window
            ' with no frame. A maximized window is made Normal so that the new Bounds take effect.
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.WindowState = FormWindowState.Normal


            ' Screen.GetBounds covers the full monitor, unlike the WorkingArea used in OnLoad.
            Me.Bounds = Screen.GetBounds(pInitialPoint)
            Me.BringToFront()
        End If
    End Sub


#End Region
#Region "Zoom Methods"

    ''''''''''''''''''''''''''''''''''''''
    ' View Menu Event Methods
    ''''''''''''''''''''''''''''''''''''''
    Private Sub mmiFitInWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFitInWindow.Click
        ' The fit and continuity commands catch errors and show them, while the zoom commands
        ' below do not catch.
        Try
            mViewer.PageScale = Viewer.PageScaleType.FitInWindow
            SetPageScaleMenuItems(Viewer.PageScaleType.FitInWindow)
        Catch eAny As Exception
            ' Let the user know
            MessageBox.Show(eAny.Message, _
                    "Page Fit Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub mmiFitWidth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFitWidth.Click
        Try
            mViewer.PageScale = Viewer.PageScaleType.FitWidth
            SetPageScaleMenuItems(Viewer.PageScaleType.FitWidth)
        Catch eAny As Exception
            ' Let the user know
            MessageBox.Show(eAny.Message, _
                    "Page Fit Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub mmiSinglePage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSinglePage.Click
        Try
            mViewer.PageContinuity = Viewer.PageContinuityType.SinglePage
            SetPageContinuityMenuItems(Viewer.PageContinuityType.SinglePage)
        Catch eAny As Exception
            ' Let the user know
            MessageBox.Show(eAny.Message, _
                    "Page Continuity Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub mmiContinuous_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiContinuous.Click
        Try
            mViewer.PageContinuity = Viewer.PageContinuityType.Continuous
            SetPageContinuityMenuItems(Viewer.PageContinuityType.Continuous)
        Catch eAny As Exception
            ' Let the user know
            MessageBox.Show(eAny.Message, _
                    "Page Continuity Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub mmiShowMargins_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiShowMargins.Click
        ' The menu check flips first and the viewer then takes its value.
        mmiShowMargins.Checked = Not mmiShowMargins.Checked
        mViewer.ShowMargins = mmiShowMargins.Checked
    End Sub


    Private Sub mViewer_OpenReportOnDragDrop(ByVal strFileName As String) Handles mViewer.OpenReportOnDragDrop
        ' Raised when a file is dropped on the viewer rather than on the form. Both routes end in
        ' OpenReport.
        OpenReport(strFileName)
    End Sub

    Private Sub mmiZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiZoomIn.Click
        mViewer.ZoomIn()
        SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
    End Sub

    Private Sub mmiZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiZoomOut.Click
        mViewer.ZoomOut()
        SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
    End Sub

    Private Sub mmiZoomTo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiZoomTo.Click
        mViewer.ShowZoomToDialog()
        ' The marks are set to Zoom after the dialog returns, whatever its result.
        SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
    End Sub

    ''' <summary>
    ''' Raised by the viewer toolbar's zoom control. Any zoom chosen there counts as Zoom scale.
    ''' </summary>
    Private Sub mViewerToolbar_ZoomChanged() Handles mViewerToolbar.ZoomChanged
        mViewer.ZoomTo()
        SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
    End Sub

    Private Sub mmiSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSelectAll.Click
        mViewer.SelectAll()
    End Sub

    Private Sub mmiSelectCurrentPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSelectCurrentPage.Click
        mViewer.SelectCurrentPage()
    End Sub

    Private Sub mViewer_PageScaleChanged(ByVal ps As Viewer.PageScaleType) Handles mViewer.PageScaleChanged
        ' Keeps the marks in step with changes the viewer reports. The menu and toolbar handlers
        ' also set them directly, so one change may set them twice.
        SetPageScaleMenuItems(ps)
    End Sub

    Private Sub mViewer_PageContinuityChanged(ByVal pc As Viewer.PageContinuityType) Handles mViewer.PageContinuityChanged
        SetPageContinuityMenuItems(pc)
    End Sub

    Private Sub mViewer_ShowMarginsChanged(ByVal blnShowMargins As Boolean) Handles mViewer.ShowMarginsChanged
        mmiShowMargins.Checked = blnShowMargins
    End Sub

    Private Sub SetPageContinuityMenuItems(ByVal pc As Viewer.PageContinuityType)
        ' Only one menu item can be marked at a time.
        Select Case pc
            Case Viewer.PageContinuityType.SinglePage
                ' Indeterminate is the marked state here, as for the scale items. A value outside
                ' these two cases leaves both items unchanged.
                mmiSinglePage.CheckState = CheckState.Indeterminate
                mmiContinuous.CheckState = CheckState.Unchecked

            Case Viewer.PageContinuityType.Continuous
                mmiSinglePage.CheckState = CheckState.Unchecked
                mmiContinuous.CheckState = CheckState.Indeterminate
        End Select
    End Sub

    ''' <summary>
    ''' Indeterminate is the marked state. Zoom clears both items. The designer starts both
    ''' Checked, so both show as marked until the first call.
    ''' </summary>
    Private Sub SetPageScaleMenuItems(ByVal ps As Viewer.PageScaleType)
        ' Only one menu item can be marked at a time.
        Select Case ps
            Case Viewer.PageScaleType.FitInWindow
                mmiFitInWindow.CheckState = CheckState.Indeterminate
                mmiFitWidth.CheckState = CheckState.Unchecked
            Case Viewer.PageScaleType.FitWidth
                mmiFitInWindow.CheckState = CheckState.Unchecked
                mmiFitWidth.CheckState = CheckState.Indeterminate
            ' Any other PageScaleType value matches no case and leaves both marks as they were.
            Case Viewer.PageScaleType.Zoom
                mmiFitInWindow.CheckState = CheckState.Unchecked
                mmiFitWidth.CheckState = CheckState.Unchecked
        End Select
    End Sub

    Private Sub mmiPreferences_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiPreferences.Click
        mViewer.ShowPreferences()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' Save the user's preferences
        If Not mstrUserProfilePathName.Equals(String.Empty) Then
            ' Writes the same shared Viewer.AMSRVPreferences read in OnLoad back to the same path.
            Viewer.AMSRVPreferences.WriteINIFile(mstrUserProfilePathName)
        End If
    End Sub

#End Region

End Class
