' Hosts a report viewer control (mViewer) and its toolbar inside an MDI child window, passing
' menu, toolbar, keyboard and drag-drop commands on to that control. OpenFile is the main entry
' point. It clears mReportHasError, then calls OpenReport, which records the file name, closes any
' report already open and opens the new one. The form is shown and resource counts are checked
' only if that flag is still False afterwards. UpdateMenus enables commands from the viewer's
' ReportOpen state, and two helper methods keep the page-scale and continuity menu checks in step
' with the viewer. Colour preferences are read from an INI file in the user profile, and the
' viewer's UpdatePreferences event is forwarded to a delegate supplied by the owner.
Imports System.IO
Imports System.Runtime.InteropServices
Imports TalmeLio
Imports TelvaRen
Imports Draderex.Utils


''' <summary>
''' Overrides the TelvaRenMDIChildForm hooks (OpenFile, SaveFile, PrintFile, CopyFile, UpdateUI,
''' HandleDisplayChange, GetPrintableRectangle, RebarBandChild), and each one is answered by
''' forwarding to mViewer or mViewerToolbar.
''' </summary>
Public Class ReportViewerForm
    Inherits TelvaRen.TelvaRenMDIChildForm
    ''' <summary>
    ''' Full path of the preferences INI file, resolved in OnLoad. OnLoad reads the file only when
    ''' this path is not an empty string.
    ''' </summary>
    Dim mstrUserProfilePathName As String
    Private mctlToobarParent As Control
    ''' <summary>
    ''' Set True by the printer-exception handler in OpenReport and by the handlers in OpenFile.
    ''' Callers reset it to False before calling OpenReport and read it afterwards to decide whether
    ''' to show the viewer or close the form.
    ''' </summary>
    Private mReportHasError As Boolean
    ''' <summary>
    ''' Invoked without arguments whenever mViewer raises UpdatePreferences. It is assigned through
    ''' the UpdateAllOpenReportPrefs property.
    ''' </summary>
    Private mUpdateAllOpenReportPrefs As UpdateAllOpenReportPrefsDelegate
    ''' <summary>
    ''' Assigned at the start of OpenReport, before the open is attempted, so it holds the requested
    ''' name even when opening then fails.
    ''' </summary>
    Private mReportFileName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The toolbar is docked to the top and sent to the back before the viewer fills the form.
        ' WinForms docks back-most controls first, so the toolbar claims its strip and the viewer
        ' takes only the remaining area.
        With mViewer
            .ViewerToolbar = mViewerToolbar
            ' Written through Viewer rather than through the With target mViewer. OnLoad sets the
            ' same value again.
            Viewer.RunningAsMdiChild = True
            .SetupContextMenus()
            mViewerToolbar.Dock = DockStyle.Top
            mViewerToolbar.SendToBack()
            .Dock = DockStyle.Fill
        End With

        ' Ties the toolbar's image size to the shared icon height, so later icon-height changes
        ' rescale the toolbar images.
        AddHandler Draderex.Utils.cUtils.OnIconHeightChange, AddressOf UpdateToolStripImages
        ' Runs after InitializeComponent because it reads the image lists that InitializeComponent
        ' creates.
        SetupMenuImages()
    End Sub

    ''' <summary>
    ''' OpenFile swallows every exception type except COMException, so this flag is how a caller
    ''' learns that the last open failed.
    ''' </summary>
    Public ReadOnly Property ReportHasError() As Boolean
        Get
            Return mReportHasError
        End Get
    End Property

    Property UpdateAllOpenReportPrefs As UpdateAllOpenReportPrefsDelegate
        Get
            Return mUpdateAllOpenReportPrefs
        End Get
        Set(ByVal objDelegate As UpdateAllOpenReportPrefsDelegate)
            mUpdateAllOpenReportPrefs = objDelegate
        End Set
    End Property

    Public Property ReportFileName() As String
        Get
            Return mReportFileName
        End Get
        Set(ByVal value As String)
            mReportFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Shared so that an open dialog can get the report filter without creating a form. SaveFile
    ''' adds an "All Files" entry to this same filter.
    ''' </summary>
    Public Shared ReadOnly Property FileFilter() As String
        Get
            Return Viewer.AMSReportFilter
        End Get
    End Property

    Private Sub UpdateToolStripImages()
        ' Uses a square size: with IconHeight 24, the images scale to 24 by 24.
        Me.mViewerToolbar.ImageScalingSize = New Drawing.Size(Draderex.Utils.cUtils.IconHeight, Draderex.Utils.cUtils.IconHeight)
    End Sub

    Public Overrides Function GetPrintableRectangle() As Rectangle
        Return mViewer.GetViewerRectangle
    End Function

    ''' <summary>
    ''' Returns quietly if the form is already disposed or has no viewer, so a late call does
    ''' nothing. The Save button's tooltip is reset to "Save As" on every call.
    ''' </summary>
    Public Overrides Sub UpdateUI()
        Try
            If Me.IsDisposed = True Then
                Exit Sub
            End If

            If mViewer Is Nothing Then
                Exit Sub
            End If

            UpdateMenus()
            mtbbMainSave.ToolTipText = "Save As"
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in UpdateUI.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The single ReportOpen flag drives every listed menu item and the three main toolbar buttons.
    ''' When no report is open they are all disabled, Close included. Preferences is not in the
    ''' list, so its state is never changed here.
    ''' </summary>
    Private Sub UpdateMenus()
        Try
            Dim blnReportOpen As Boolean = mViewer.ReportOpen

            mmiClose.Enabled = blnReportOpen
            mmiSaveAs.Enabled = blnReportOpen
            mmiSend.Enabled = blnReportOpen
            mmiProperties.Enabled = blnReportOpen
            mmiExport.Enabled = blnReportOpen
            mmiPageSetup.Enabled = blnReportOpen
            mmiPrint.Enabled = blnReportOpen
            mmiCopy.Enabled = blnReportOpen
            mmiSelectAll.Enabled = blnReportOpen
            mmiSelectCurrentPage.Enabled = blnReportOpen
            mmiFind.Enabled = blnReportOpen
            mmiFindNext.Enabled = blnReportOpen
            mmiFindPrevious.Enabled = blnReportOpen
            mmiZoomIn.Enabled = blnReportOpen
            mmiZoomOut.Enabled = blnReportOpen
            mmiZoomTo.Enabled = blnReportOpen
            mmiFitInWindow.Enabled = blnReportOpen
            mmiFitWidth.Enabled = blnReportOpen
            mmiSinglePage.Enabled = blnReportOpen
            mmiContinuous.Enabled = blnReportOpen
            mmiShowMargins.Enabled = blnReportOpen

            mtbbMainCopy.Enabled = blnReportOpen
            mtbbMainPrint.Enabled = blnReportOpen
            mtbbMainSave.Enabled = blnReportOpen
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.UpdateMenus", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rereads the same INI file that OnLoad reads, passing True as the second argument in the same
    ''' way, and then repaints mViewer with the new colours.
    ''' </summary>
    Public Sub UpdateReportPreferences()
        Try
            Dim strProfilePath As String

            Dim objDirectory As New AMSUserProfileDirectory
            strProfilePath = objDirectory.GetUserProfilePathName("AMSRVPreferences.INI")

            Viewer.AMSRVPreferences.ReadINIFile(strProfilePath, True)
            mViewer.UpdateColors()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateReportPreferences.", ex)
        Finally
        End Try
    End Sub

    Public Overrides Sub HandleDisplayChange()
        Try
            ' Calls HandleDisplayChange on Viewer itself, not on this form's mViewer instance.
            Viewer.HandleDisplayChange()

        Catch ex As Exception
            ShowError("An exception occurred in ReportViewerForm.HandleDisplayChange.", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' The base OnLoad runs first. The flag is then set, the toolbar and zoom control are shown,
    ''' and the menus are refreshed, which disables report commands until a report is open. The
    ''' viewer is laid out, and finally the colour preferences are applied.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Try
            Viewer.RunningAsMdiChild = True

            mViewerToolbar.Visible = True
            mViewerToolbar.ZoomVisible = True
            Me.WindowState = FormWindowState.Normal

            Me.SetStyle(ControlStyles.EnableNotifyMessage, True)

            UpdateMenus()

            ' Passes Nothing as the event arguments and relies on the OnResize override below to
            ' lay out the viewer panel.
            OnResize(Nothing)

            ' An empty path skips reading the preferences, so the viewer keeps its current
            ' colours.
            Dim objDirectory As New AMSUserProfileDirectory
            mstrUserProfilePathName = objDirectory.GetUserProfilePathName("AMSRVPreferences.INI")
            If Not mstrUserProfilePathName.Equals(String.Empty) Then
                Viewer.AMSRVPreferences.ReadINIFile(mstrUserProfilePathName, True)
                mViewer.UpdateColors()

                'Added so that Fonts on ReportPreferences class are updated immediately
                Viewer.AMSRVPreferences.AMSReportColors.LeftHeader = Viewer.AMSRVPreferences.AMSReportColors.LeftHeader
                Viewer.AMSRVPreferences.AMSReportColors.RightHeader = Viewer.AMSRVPreferences.AMSReportColors.RightHeader
                Viewer.AMSRVPreferences.AMSReportColors.Line = Viewer.AMSRVPreferences.AMSReportColors.Line

                ' Repaints a second time, after the header and line colours have been reassigned.
                mViewer.UpdateColors()
            End If
        Catch ex As Exception
            ShowError("An error occurred loading ReportViewerForm.", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Signature of the callback stored in mUpdateAllOpenReportPrefs: no arguments and no return
    ''' value.
    ''' </summary>
    Delegate Sub UpdateAllOpenReportPrefsDelegate()

    ''' <summary>
    ''' Opens strFileName in mViewer. Only Win32PrinterException is caught here; any other exception
    ''' goes back to the caller, either OpenFile, OnDragDrop or mViewer_OpenReportOnDragDrop. The cl
    ''' argument is not read.
    ''' </summary>
    Private Sub OpenReport(ByVal strFileName As String, Optional ByVal cl As TalmeLio.CommandLine = Nothing)
        Dim rvEx As TalmeLio.Win32Printer.Win32PrinterException
        Dim fiReport As FileInfo
        Try
            GarreFenDlg.LogMessage("ReportViewerForm.OpenReport")

            mReportFileName = strFileName

            fiReport = New FileInfo(mReportFileName)
            ' The caption is changed only when the file exists on disk; otherwise the title stays
            ' as it was.
            If fiReport.Exists Then
                Me.Text = "DRADEREX Report Viewer - " & fiReport.Name
            End If

            ' The file is validated only when a report is already open, before that report is
            ' closed. With no report open, the file goes straight to mViewer.OpenReport.
            If mViewer.ReportOpen = True Then

                GarreFenDlg.LogMessage("OpenReport - Closing Report before opening?")
                ' On an invalid file, the user is told and the method returns. The current report
                ' stays open and mReportHasError is not touched.
                If mViewer.ValidateReport(mReportFileName) = False Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("The file you are attempting to open is not in a valid DRADEREX Report format.", "Invalid file format", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                mViewer.CloseReport()

            End If

            mViewer.OpenReport(strFileName, Nothing)
            ' Refreshes the menus so they follow the new ReportOpen state.
            UpdateMenus()
        Catch ex As TalmeLio.Win32Printer.Win32PrinterException
            rvEx = ex
            ' Setting the flag here lets OpenFile and mViewer_OpenReportOnDragDrop see the failure
            ' even when this handler only shows a message and does not rethrow.
            mReportHasError = True
            ' It's feasible although unlikely that these rv handlers
            ' believe they have someone else's exception object when they 
            ' really have one of their own.  Thus the need to REthrow if 
            ' this one has happened.
            Dim rvEx2 As TalmeLio.Win32Printer.Win32PrinterException = rvEx
            ' Only printer errors whose message starts with this text are handled here: they
            ' are logged to the server and shown as information. Any other printer error is
            ' rethrown as a UIHelperException with AllowSendToDRADEREX set to False, and
            ' OpenFile's general handler then reports it. In both cases mReportHasError stays
            ' True, so OpenFile neither shows the form nor checks resources.
            If rvEx2.Message.StartsWith("The DRADEREX Report Viewer is unable") Then
                GarreFenDlg.ErrorToServerOnly(ex.ToString)
                DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Report Viewer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim uiEx As UIHelperException = New UIHelperException(rvEx2.Message, rvEx2.ErrorCode, rvEx2.Source)
                uiEx.AllowSendToDRADEREX = False
                Throw uiEx
            End If
            rvEx2 = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens a report for the host and shows the form only on success. A Nothing file name throws
    ''' inside the Try, so the method's own general handler catches it: the flag is set, the name
    ''' becomes "", the message matches neither known text, and ShowError reports it. A COMException
    ''' is the only kind that leaves this method.
    ''' </summary>
    Public Overrides Sub OpenFile(ByVal strFileName As String)
        Try
            If strFileName Is Nothing Then
                Throw New Exception("ReportViewer.OpenFile Filename is not valid!")
            End If
            ' Cleared before the open so that a failure left over from an earlier call cannot
            ' suppress showing the form.
            mReportHasError = False

            If Viewer.RunningAsMdiChild Then
                ' As an MDI child, the form keeps an explicit position instead of one chosen by
                ' the system.
                Me.StartPosition = FormStartPosition.Manual
            End If

            GarreFenDlg.LogMessage("ReportViewerForm.OpenFile entered: File name = " & strFileName)

            OpenReport(strFileName)

            ' A handled printer error leaves the flag True, so the form is neither shown nor
            ' checked for resources.
            If mReportHasError = False Then
                ShowForm(Nothing)

                mViewer.SetDefaultViewerFocus()
                CheckGDIAndUserResources()
            End If
            GarreFenDlg.LogMessage("ReportViewerForm.OpenFile exiting")
        Catch comEx As COMException
            mReportHasError = True
            ' Sets the flag before rethrowing, so ReportHasError is already True when the caller
            ' catches the exception.
            Throw comEx
        Catch ex As Exception
            mReportHasError = True

            If strFileName Is Nothing = True Then strFileName = ""

            ' The suffix check is case-insensitive because of ToUpper. For example, "cannot open
            ' (fmterr 001)" becomes "CANNOT OPEN (FMTERR 001)", which matches, so the file-in-use
            ' message is shown.
            If ex.Message.ToUpper.EndsWith("(FMTERR 001)") Then
                DevExpress.XtraEditors.XtraMessageBox.Show("The report is open by another process and cannot be opened at this time. Please close the report in the other process and try again.", "Report failed to open", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf ex.Message.StartsWith("Unknown Paper Size") Then
                DevExpress.XtraEditors.XtraMessageBox.Show("The printer's paper size is not supported. Supported paper sizes are Letter, Legal, CHECK, etc." & vbCrLf & _
                                                            "Try changing your paper size to a standard paper size or change your Default Printer to one that has standard paper sizes.", "Unknown Paper Size", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ShowError("An exception occurred in ReportViewerForm.OpenFile. File name: " & strFileName, ex, Me, False)
            End If
        End Try
    End Sub

    ' Routine to add a sanity check for GDI type and User type resources.
    Private Sub CheckGDIAndUserResources()
        Try
            Dim igdi As Integer
            Dim iuser As Integer

            igdi = Draderex.Utils.Win32.GetGDIObjects()
            iuser = Draderex.Utils.Win32.GetUserObjects()

            ' Counts of 8500 or below pass without collection or warning.
            If igdi > 8500 OrElse iuser > 8500 Then
                'Forcing garbage collection in attempt to reduce #'s below 10,000 threshold.
                'At 10,000 mark app seems to lock and get slow.
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()

                igdi = Draderex.Utils.Win32.GetGDIObjects()
                iuser = Draderex.Utils.Win32.GetUserObjects()
            End If

            If igdi > 8500 Then
                GarreFenDlg.ErrorToServerOnly("The DRADEREX Client has accumulated " & igdi & " GDI-objects.")
                DevExpress.XtraEditors.XtraMessageBox.Show("The DRADEREX Client has accumulated " & igdi & " GDI-objects and may run out of resources. You should close some screens to free up resources or perhaps restart the DRADEREX Client.", "GDI Resource Usage", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf iuser > 8500 Then
                GarreFenDlg.ErrorToServerOnly("The DRADEREX Client has accumulated " & iuser & " User-objects.")
                DevExpress.XtraEditors.XtraMessageBox.Show("The DRADEREX Client has accumulated " & iuser & " user-objects and may run out of resources. You should close some screens to free up resources or perhaps restart the DRADEREX Client.", "User Resources Usage", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckGDIAndUserResources.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Closes the form. Closing triggers OnClosed, which closes the open report.
    ''' </summary>
    Private Sub mmiClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiClose.Click
        Try
            UpdateMenus()
            Me.Close()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiClose_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSaveAs.Click
        SaveFile()

    End Sub

    ''' <summary>
    ''' Asks for a target path and saves the report there. ".arf" is appended when the name lacks
    ''' it, compared case-insensitively: "q1" becomes "q1.arf", "q1.ARF" is kept, and "q1.txt"
    ''' becomes "q1.txt.arf". Cancelling the dialog saves nothing. Any error is shown as a message
    ''' box holding the exception text, and the dialog is disposed in every case. Ctrl+S in
    ''' ReportViewerForm_KeyDown also calls this method.
    ''' </summary>
    Public Overrides Sub SaveFile()
        Dim dlgSaveFile As SaveFileDialog = Nothing
        Try
            dlgSaveFile = New SaveFileDialog
            With dlgSaveFile
                .Title = "Save DRADEREX Report File"
                .Filter() = Viewer.AMSReportFilter & "|All Files (*.*)|*.*"

                Dim dr As DialogResult = .ShowDialog()

                If dr = DialogResult.OK Then
                    If .FileName.EndsWith(".arf", StringComparison.CurrentCultureIgnoreCase) = False Then
                        .FileName &= ".arf"
                    End If
                    mViewer.SaveReportAs(.FileName)
                End If
            End With
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Save DRADEREX Report Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Finally
            If dlgSaveFile Is Nothing = False Then
                dlgSaveFile.Dispose()
            End If
        End Try
    End Sub

    Private Sub mmiExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiExport.Click
        Try
            mViewer.ExportReport()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiExport_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiProperties.Click
        Try

            mViewer.ShowReportProperties()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiProperties_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiPageSetup.Click
        Try
            mViewer.PageSetup()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiPageSetup_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiPrint.Click
        Try
            mViewer.Print()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiPrint_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the base class's print hook. It does the same as mmiPrint_Click.
    ''' </summary>
    Public Overrides Sub PrintFile()
        Try
            mViewer.Print()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.PrintFile", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSend.Click
        Try
            mViewer.SendReport()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiSend_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Close()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiExit_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiCopy.Click
        Try
            mViewer.CopyToClipboard()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiCopy_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the base class's copy hook. It does the same as mmiCopy_Click.
    ''' </summary>
    Public Overrides Sub CopyFile()
        Try
            mViewer.CopyToClipboard()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.CopyFile", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFind.Click
        Try
            mViewer.Find()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiFind_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiFindNext.Click
        Try
            mViewer.FindNext()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiFindNext_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiFindPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFindPrevious.Click
        Try
            mViewer.FindPrevious()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiFindPrevious_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mViewerToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mViewerToolbar.ItemClicked
        Try
            ' Dispatches on the clicked item's position in the toolbar, not on the item itself.
            ' Inserting or reordering toolbar items shifts these numbers, and every Case must then
            ' be updated. Positions with no Case, such as 1, 6, 8, 10, 13 and 19, do nothing.
            Select Case mViewerToolbar.Items.IndexOf(e.ClickedItem) 'int32
                Case 0 '("Find")
                    mViewer.Find()
                Case 2 '("First")
                    mViewer.GotoFirstPage()
                Case 3 '("Previous")
                    mViewer.GotoPreviousPage()
                Case 4 '("Next")
                    mViewer.GotoNextPage()
                Case 5 '("Last")
                    mViewer.GotoLastPage()
                Case 7 '("ZoomOut")
                    ' After each zoom or fit change, the menu check marks are updated to match,
                    ' just as the menu handlers do.
                    mViewer.ZoomOut()
                    SetPageScaleMenuItems(TalmeLio.Viewer.PageScaleType.Zoom)
                Case 9 '("ZoomIn")
                    mViewer.ZoomIn()
                    SetPageScaleMenuItems(TalmeLio.Viewer.PageScaleType.Zoom)
                Case 11  '("FitInWin")
                    mViewer.PageScale = Viewer.PageScaleType.FitInWindow
                    SetPageScaleMenuItems(Viewer.PageScaleType.FitInWindow)
                Case 12 ' ("FitWidth")
                    mViewer.PageScale = Viewer.PageScaleType.FitWidth
                    SetPageScaleMenuItems(Viewer.PageScaleType.FitWidth)
                Case 14  ' ("Select")
                    mViewer.Tool = Viewer.ToolType.HandTool
                Case 15  ' ("Marque")
                    mViewer.Tool = Viewer.ToolType.ZoomInTool
                Case 16 '("Link")
                    mViewer.Tool = Viewer.ToolType.ZoomOutTool
                Case 17 '("Hyperlink")
                    mViewer.Tool = Viewer.ToolType.TextSelectTool
                Case 18  ' ("Print Highlights")
                    mViewer.Tool = Viewer.ToolType.ColumnSelectTool
                Case 20  ' ("FullScreen")
                    ToggleFullScreenMode()
            End Select
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mViewerToolbar_ButtonClick", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' The base OnResize runs first. The viewer's panel resize handler is then called directly so
    ''' the page layout follows the form's new size. The guard covers calls made before mViewer
    ''' exists.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Try
            MyBase.OnResize(e)

            If mViewer Is Nothing Then
                Exit Sub
            End If
            mViewer.mpnlView_Resize(Me, Nothing)
        Catch ex As Exception
            ShowError("An error occurred resizing the ReportViewerForm.", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the viewer panel again each time this child becomes the active window.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        Try
            MyBase.OnActivated(e)
            If mViewer IsNot Nothing Then
                mViewer.mpnlView_Resize(Me, Nothing)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnActivated.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only file drops, shown with the copy cursor; any other dragged data is refused.
    ''' </summary>
    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Try
            If drgevent.Data.GetDataPresent(DataFormats.FileDrop) Then
                drgevent.Effect = DragDropEffects.Copy
            Else
                drgevent.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnDragEnter", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens only the first dropped file; any other files in the drop are ignored. It calls
    ''' OpenReport directly, so mReportHasError is not reset and the form is neither shown nor
    ''' checked for resources here. Dropped data that is not an array is ignored.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Try
            Dim objFiles As Object = drgevent.Data.GetData(DataFormats.FileDrop)

            Dim objArray As Array
            If TypeOf objFiles Is System.Array Then
                objArray = DirectCast(objFiles, Array)
                Dim strPath As String = DirectCast(objArray.GetValue(0), String)

                OpenReport(strPath)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnDragDrop", ex)
        End Try
    End Sub

    Private Sub mmiFitInWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFitInWindow.Click
        Try
            mViewer.PageScale = Viewer.PageScaleType.FitInWindow
            SetPageScaleMenuItems(TalmeLio.Viewer.PageScaleType.FitInWindow)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in mmiFitInWindow_Click", ex)
        End Try
    End Sub

    Private Sub mmiFitWidth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFitWidth.Click
        Try
            mViewer.PageScale = Viewer.PageScaleType.FitWidth
            SetPageScaleMenuItems(TalmeLio.Viewer.PageScaleType.FitWidth)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in mmiFitWidth_Click", ex)
        End Try
    End Sub

    Private Sub mmiSinglePage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSinglePage.Click
        Try
            mViewer.PageContinuity = Viewer.PageContinuityType.SinglePage
            SetPageContinuityMenuItems(TalmeLio.Viewer.PageContinuityType.SinglePage)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in mmiSinglePage_Click", ex)
        End Try
    End Sub

    Private Sub mmiContinuous_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiContinuous.Click
        Try
            mViewer.PageContinuity = Viewer.PageContinuityType.Continuous
            SetPageContinuityMenuItems(TalmeLio.Viewer.PageContinuityType.Continuous)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in mmiContinuous_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flips the menu check first, then pushes the new state to the viewer. Changes made on the
    ''' viewer's side come back through mViewer_ShowMarginsChanged.
    ''' </summary>
    Private Sub mmiShowMargins_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiShowMargins.Click
        Try
            mmiShowMargins.Checked = Not mmiShowMargins.Checked
            mViewer.ShowMargins = mmiShowMargins.Checked
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiShowMargins_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a file dropped onto the viewer itself. The flag is reset, the file is opened, and
    ''' the viewer is shown on success. If the printer error handler set the flag, the whole form is
    ''' closed instead.
    ''' </summary>
    Private Sub mViewer_OpenReportOnDragDrop(ByVal strFileName As String) Handles mViewer.OpenReportOnDragDrop
        Try
            mReportHasError = False
            OpenReport(strFileName)

            If mReportHasError = False Then
                mViewer.Show()
            Else
                Me.Close()
            End If
        Catch ex As RVException
            ' Requires an exact, case-sensitive match on the full message; any other RVException
            ' goes to ShowError.
            If ex.Message = "Report file has an unknown format. (FMTERR 004)" Then
                DevExpress.XtraEditors.XtraMessageBox.Show("The file you are attempting to open with the DRADEREX ReportViewer is not a valid file type. Valid types are .ARF, .CSV, .TXT.", "Invalid file type", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ShowError("An exception occurred in ReportViewerForm.mViewer.OpenReportOnDragDrop", ex, Me, False)
            End If
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mViewer_OpenReportOnDragDrop", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiZoomIn.Click
        Try
            mViewer.ZoomIn()
            SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiZoomIn_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiZoomOut.Click
        Try
            mViewer.ZoomOut()
            SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiZoomOut_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' The menu checks are set to Zoom after the dialog returns, whatever the user chose in it.
    ''' </summary>
    Private Sub mmiZoomTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiZoomTo.Click
        Try
            mViewer.ShowZoomToDialog()
            SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiZoomTo_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the toolbar's zoom control. ZoomTo is called with no arguments, and the menu
    ''' checks switch to Zoom.
    ''' </summary>
    Private Sub mViewerToolbar_ZoomChanged() Handles mViewerToolbar.ZoomChanged
        Try
            mViewer.ZoomTo()
            SetPageScaleMenuItems(Viewer.PageScaleType.Zoom)
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mViewerToolbar_ZoomChanged", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiSelectAll.Click
        Try
            mViewer.SelectAll()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiSelectAll_Click", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiSelectCurrentPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiSelectCurrentPage.Click
        Try
            mViewer.SelectCurrentPage()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiSelectCurrentPage_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the fit menu checks in step when the scale changes inside the viewer rather than
    ''' through this form's menus.
    ''' </summary>
    Private Sub mViewer_PageScaleChanged(ByVal ps As Viewer.PageScaleType) Handles mViewer.PageScaleChanged

        SetPageScaleMenuItems(ps)

    End Sub

    Private Sub mViewer_PageContinuityChanged(ByVal pc As Viewer.PageContinuityType) Handles mViewer.PageContinuityChanged

        SetPageContinuityMenuItems(pc)

    End Sub

    Private Sub mViewer_ShowMarginsChanged(ByVal blnShowMargins As Boolean) Handles mViewer.ShowMarginsChanged
        Try
            mmiShowMargins.Checked = blnShowMargins
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mViewer_ShowMarginsChanged", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses Indeterminate to mark the active mode and Unchecked for the other one. Any other
    ''' PageContinuityType value leaves both items unchanged.
    ''' </summary>
    Private Sub SetPageContinuityMenuItems(ByVal pc As Viewer.PageContinuityType)
        Try
            Select Case pc
                Case Viewer.PageContinuityType.SinglePage
                    mmiSinglePage.CheckState = CheckState.Indeterminate
                    mmiContinuous.CheckState = CheckState.Unchecked
                Case Viewer.PageContinuityType.Continuous
                    mmiSinglePage.CheckState = CheckState.Unchecked
                    mmiContinuous.CheckState = CheckState.Indeterminate
            End Select
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.SetPageContinuityMenuItems", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' FitInWindow and FitWidth each mark their own item as Indeterminate and clear the other. Zoom
    ''' clears both, because no fit mode is active. Any other value leaves both unchanged.
    ''' </summary>
    Private Sub SetPageScaleMenuItems(ByVal ps As Viewer.PageScaleType)
        Try
            Select Case ps
                Case Viewer.PageScaleType.FitInWindow
                    mmiFitInWindow.CheckState = CheckState.Indeterminate
                    mmiFitWidth.CheckState = CheckState.Unchecked
                Case Viewer.PageScaleType.FitWidth
                    mmiFitInWindow.CheckState = CheckState.Unchecked
                    mmiFitWidth.CheckState = CheckState.Indeterminate
                Case Viewer.PageScaleType.Zoom
                    mmiFitInWindow.CheckState = CheckState.Unchecked
                    mmiFitWidth.CheckState = CheckState.Unchecked
            End Select
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.SetPageScaleMenuItems", ex, Me, False)
        End Try
    End Sub

    Private Sub mmiPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mmiPreferences.Click
        Try

            mViewer.ShowPreferences()
        Catch ex As Exception
            ShowError("An error occurred in ReportViewerForm.mmiPreferences_Click", ex, Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the host the viewer toolbar as this form's band control.
    ''' </summary>
    Public Overrides ReadOnly Property RebarBandChild() As Control
        Get
            Try
                Return mViewerToolbar
            Catch ex As Exception
                ShowError("An error occurred in ReportViewerForm.RebarBandChild", ex, Me, False)
            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Closes any open report first. The base OnClosed runs in Finally inside its own Try, so it
    ''' runs even if closing the report fails, and each failure is reported separately.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            If mViewer IsNot Nothing AndAlso mViewer.ReportOpen Then
                mViewer.CloseReport()
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ReportViewerForm.OnClosed", ex)
        Finally
            Try
                MyBase.OnClosed(e)
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in ReportViewerForm.OnClosed.", ex)
            End Try
        End Try
    End Sub

    Private Sub ReportViewerForm_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.S
                    ' Ctrl+S saves through the same dialog as the Save As menu item. S without
                    ' Ctrl does nothing.
                    If e.Control Then SaveFile()

                Case Keys.O
                    If e.Control Then
                    End If

                Case Keys.Escape  'This will close the form
                    ' Escape closes the form, which then closes the report in OnClosed.
                    Me.Close()

            End Select

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ReportViewerForm_KeyDown.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' After the base handler, focus moves to the viewer's report panel on every visibility change,
    ''' hiding as well as showing.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            If mViewer IsNot Nothing Then
                mViewer.FocusToReportViewerPanel()
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in ReportViewerForm.OnVisibleChanged.", ex)
        End Try
    End Sub

    Private Sub mViewer_UpdatePreferences() Handles mViewer.UpdatePreferences
        ' Hands preference changes made in this viewer to the owner's delegate.
        mUpdateAllOpenReportPrefs.Invoke()
    End Sub

    Private Sub ReportViewerForm_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' Does nothing while the form is being disposed.
        If Me.Disposing Then Exit Sub

        ' The form's own main menu is shown only when the form has no MDI parent. SendToBack keeps
        ' it at the back of the z-order, as New does for the toolbar.
        mMainMenu.Visible = Me.MdiParent Is Nothing
        mMainMenu.SendToBack()
    End Sub

    'Routine created to add menu images
    Private Sub SetupMenuImages()
        Try
            mmiSaveAs.Image = mImageList.Images.Item(1)
            mmiCopy.Image = mImageList.Images.Item(2)
            mmiPrint.Image = mImageList.Images.Item(3)
            mmiSend.Image = mImageList.Images.Item(5)

            mmiFind.Image = milViewer.Images.Item(0)
            mmiZoomIn.Image = milViewer.Images.Item(8)
            mmiZoomOut.Image = milViewer.Images.Item(9)
            mmiFitInWindow.Image = milViewer.Images.Item(6)
            mmiFitWidth.Image = milViewer.Images.Item(7)

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SetupMenuImages.", ex)
        Finally
        End Try
    End Sub
End Class
