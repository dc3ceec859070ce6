' Runs the MDI main window: it builds the toolbars and context menus, tracks window bounds and
' resizing, opens dropped files in built-in viewers or as shell processes, and syncs shared state
' when an MDI child becomes active. Activating a child updates the shared cUtils fields,
' mCrntClientForServerProcess, the menu highlight and which toolbar buttons are enabled. Each
' opened file is recorded as a FileProc in mFileProcs, so the WmShellProcDone and WmFileProcDone
' events, which carry only an item ID, can find it again. Window state changes come in pairs: the
' before-change handler hides the active child's panel, and the after-change handler shows it
' again and then deals with a pending session-ended message or a locked session.
Option Explicit On

Imports Draderex.Utils.cUtils
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports SoltaVel
Imports Draderex.Utils
Imports TelvaRen
Imports TelvaRen.TelvaRen
Imports IMainInterface
Imports IMainInterface.IMain
Imports FenvoZa.Messaging
Imports DalraNex.ClientForServerProcessCollection
Imports DalraNex.ClientForServerProcess
Imports SolvoVia.SolvoVia
Imports DalraNex.DalraNex
Imports DalreLix
Imports DevExpress.XtraEditors
Imports System.Linq
Imports DalraNex

Partial Public Class mdiMain
	Inherits DalreLix.DalreLix

#Region "UI Elements"

#Region "Page as Form"
#End Region

#End Region


#Region "UI Events"

    ''' <summary>
    ''' Unhooks the PowerModeChanged handler when the form closes. SystemEvents is static, so a
    ''' handler left attached would keep this form referenced and could still be called after it
    ''' closes.
    ''' </summary>
    Private Sub mdiMain_FormClosed _
        (sender As Object, e As FormClosedEventArgs) _
        Handles Me.FormClosed

        RemoveHandler SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
    End Sub

#Region "Menu Option"
    ''' <summary>
    ''' Re-lays out the child forms when the main window is reactivated in auto-full-screen mode,
    ''' and records the active child as cUtils.CrntAmsForm.
    ''' </summary>
    Private Sub mdiMain_Activated _
        (sender As Object, e As System.EventArgs) _
        Handles Me.Activated
        If cUtils.AutoFullScreen _
            AndAlso mRequestedAndRunningMenuOpts.Count > 0 _
        Then
            ' The snap runs only when no menu option is still starting and the most recently
            ' started one has been running for over a second. Example: one started 0.5 s ago is
            ' skipped, and one started 2 s ago triggers the snap.
            If mRequestedAndRunningMenuOpts.StartingMenuOptCount() = 0 _
                AndAlso cUtils.GetDateTime.Subtract _
                    (mRequestedAndRunningMenuOpts.LastStarted.TimeBecameRunning).TotalSeconds > 1 Then ' format the forms in case the toolstrip height wasn't known.
                Dim oForm As Form = Me.ActiveMdiChild
                ' The active child is captured before snapping and selected again afterwards, so
                ' the user's form regains focus once the children have been rearranged.
                SnapInAllChildren()
                If oForm IsNot Nothing Then
                    oForm.Select()
                End If
            End If
        End If

        ' This is set on every activation, even when no snap happens; it becomes Nothing when
        ' there is no MDI child.
        cUtils.CrntAmsForm = Me.ActiveMdiChild
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Returns True once the toolbars are set up. If any step throws, the error is shown and the
    ''' function falls through to its default return of False.
    ''' </summary>
    Private Function InitializeToolbars() As Boolean

        Try
            ' Must run before the next line because LoadImageListIcons replaces imgListIcons with
            ' a new ImageList; assigning first would bind the toolbar to the old list.
            LoadImageListIcons()
            tsUserDefined.ImageList = imgListIcons
            ' The user-defined toolbar is shown only if it already has items, while the main
            ' toolbar is always shown.
            tsUserDefined.Visible = tsUserDefined.Items.Count > 0
            tsMain.Visible = True

            CreateUserDefinedCTXMenu()

            Return True

        Catch ex As Exception
            ShowError("Client Error in mdiMain:InitializeToolbars", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds the right-click menu for the user-defined toolbar. Both entries route to
    ''' ctxUserDefined_Click, and items are appended, not replaced, so each call adds another full
    ''' set.
    ''' </summary>
    Private Sub CreateUserDefinedCTXMenu()
        Try
            With ctxUserDefined
                .Items.Add _
                    ("Maintain User Defined Toolbar", Nothing, AddressOf ctxUserDefined_Click)
                .Items.Add(New ToolStripSeparator)
                .Items.Add _
                    ("Cancel", Nothing, AddressOf ctxUserDefined_Click)
            End With
            tsUserDefined.ContextMenuStrip = ctxUserDefined
            ' ctxUserDefined_Popup runs each time the menu opens, which lets the menu be adjusted
            ' just before it appears.
            AddHandler ctxUserDefined.Opening, AddressOf ctxUserDefined_Popup
        Catch ex As Exception
            ShowError("An error occurred in CreateUserDefinedCtxMenu", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the toolbar icons from amsicons.dll in the application directory into a new ImageList;
    ''' FixPath is applied to the directory before the file name is joined to it.
    ''' </summary>
    Private Sub LoadImageListIcons()

        Try

            ' Both fields get fresh objects on every call, so any control still holding the
            ' previous ImageList keeps the old icons.
            oResources = New Resources
            imgListIcons = New ImageList
            oResources.LoadImageListIcons _
                (imgListIcons, oUtils.FixPath(appsPath.Directory) & "amsicons.dll")
        Catch ex As Exception
            ShowError("Client Error in mdiMain:LoadImageListIcons", ex)

        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the tree menu's context menu from scratch. The items are Expand/Collapse, Search,
    ''' Add to toolbar or favorites, Run and Run as Multiple Instance, which all share
    ''' ctxMainMenu_Click, plus a Font Size submenu built from Common.GridFontList.
    ''' </summary>
    Private Sub CreateCtxMainMenu()

        Dim oCtxItem As System.Windows.Forms.ToolStripMenuItem
        Dim menuOpt As Common.GridFontInfo
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:CreateCtxMainMenu")

            With ctxMainMenu.Items
                ' Clearing first lets this method be called again without duplicating the items.
                .Clear()
                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Expand All"
                oCtxItem.Image = Me.ImageList1.Images(35)
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Collapse All"
                oCtxItem.Image = Me.ImageList1.Images(36)
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                .Add(New ToolStripSeparator)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Search Tree"
                oCtxItem.Image = Me.ImageList1.Images(39)
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Clear Search"
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                .Add(New ToolStripSeparator)


                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Add to Menu Toolbar"
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Add to Favorites"
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                .Add(New ToolStripSeparator)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Run"
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Run as Multiple Instance"
                AddHandler oCtxItem.Click, AddressOf ctxMainMenu_Click
                .Add(oCtxItem)

                .Add(New ToolStripSeparator)

                ' Font Size has no click handler of its own; it only serves as the parent of the
                ' per-size entries added below.
                oCtxItem = New ToolStripMenuItem
                oCtxItem.Text = "Font Size"
                oCtxItem.Image = Me.ImageList1.Images(41)
                .Add(oCtxItem)

                ' Walks GridFontList backwards, so the last font in the list appears first.
                ' Example: with three fonts, entries are added for indices 2, 1, 0 in that order.
                For i As Integer = Common.GridFontList.Count - 1 To 0 Step -1
                    menuOpt = Common.GridFontList(i)
                    ' The caption uses the "#.0" format, so a 9-point font shows as "9.0" and 10.5
                    ' shows as "10.5". Each entry is drawn in its own font as a preview.
                    Dim ctxFontSizeMenu As New ToolStripMenuItem(menuOpt.RegFont.Size.ToString("#.0"))
                    ctxFontSizeMenu.Font = menuOpt.RegFont
                    ' The Tag keeps the font's index in GridFontList, so ctxFontSize_Click can
                    ' tell which size was picked even though every entry shares that handler.
                    ctxFontSizeMenu.Tag = i
                    AddHandler ctxFontSizeMenu.Click, AddressOf ctxFontSize_Click
                    oCtxItem.DropDownItems.Add(ctxFontSizeMenu)
                Next

            End With


            ' attach this menu only to the tvMenu control
            tvMenu.ContextMenuStrip = ctxMainMenu
            ' ctxMainMenu_Popup runs as the menu opens, after the item list above has been built.
            AddHandler ctxMainMenu.Opening, AddressOf ctxMainMenu_Popup


        Catch ex As Exception
            ShowError("Client Error in mdiMain:CreateCtxMainMenu", ex)

        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:CreateCtxMainMenu")
        End Try

    End Sub

#Region "UI Events"


    ''' <summary>
    ''' Keeps the last Normal-state bounds and the last non-minimized client rectangle current as
    ''' the window is moved.
    ''' </summary>
    Private Sub mdiMain_Move _
        (sender As Object, e As EventArgs) Handles Me.Move

        If Me.WindowState = FormWindowState.Normal Then meNormalWindowStateBounds = Me.Bounds
        ' A minimized window's client area is not a usable size, so it is never stored as the
        ' working client rectangle.
        If Me.WindowState <> FormWindowState.Minimized Then meNonMinimizedWindowStateClientRect = Me.ClientRectangle

    End Sub

    ''' <summary>
    ''' Logs every state change. In Normal state it saves the bounds, and in any non-minimized state
    ''' it saves the client rectangle and repositions the tunnel error message form to match.
    ''' </summary>
    Private Sub mdiMain_SizeChanged _
        (sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        Select Case Me.WindowState
            Case FormWindowState.Normal
                meNormalWindowStateBounds = Me.Bounds
                GarreFenDlg.LogMessage("Mdi window resized to bounds=" & Me.Bounds.ToString)

            Case FormWindowState.Minimized
                GarreFenDlg.LogMessage("Mdi window minimized")

            Case FormWindowState.Maximized
                GarreFenDlg.LogMessage("Mdi window maximized to bounds=" & Me.Bounds.ToString)
        End Select

        If Me.WindowState <> FormWindowState.Minimized Then
            meNonMinimizedWindowStateClientRect = Me.ClientRectangle
            SetPositionOfTunnelErrorMsgFrm()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the left pane from taking up the whole window and remembers the last non-minimized
    ''' window state.
    ''' </summary>
    Private Sub mdiMain_Resize _
        (sender As Object, e As System.EventArgs) Handles Me.Resize
        Try


            ' Resize can fire before the left pane exists, for example during form construction,
            ' so nothing is done until it does.
            If LeftPaneTabControl Is Nothing Then Exit Sub

            Select Case True
                Case Me.WindowState <> FormWindowState.Minimized
                    mPriorNonMinimizedWindowState = Me.WindowState

                    ' Example: with the form 1000 px wide, a pane of 990 px plus a 17 px scroll
                    ' bar reaches 1007 ≥ 1000, so the pane is cut to 850 px.
                    If LeftPaneTabControl.Width + SystemInformation.VerticalScrollBarWidth >= Me.Width Then
                        ' the TreeView is as wide as the Form. This can happen when the
                        ' Form is forced to be larger than the screen. It is unusable.
                        ' So we will make the TreeView 85% of the width of the form to
                        ' prevent infinite growth of the form.
                        LeftPaneTabControl.Width = CInt(Me.Width * 0.85)
                    End If

            End Select


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mdiMain_Resize.", ex)

        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Accepts any dragged data; the drop handler below then acts only on file lists.
    ''' </summary>
    Private Sub mdiMain_DragEnter _
        (sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        e.Effect = DragDropEffects.All
    End Sub

    ''' <summary>
    ''' Opens each dropped file through OpenFile. Drops that are not a file list are ignored, and
    ''' more than 20 files are refused with a message.
    ''' </summary>
    Private Sub mdiMain_DragDrop _
        (sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        Dim oFileList As String()
        Dim sFileName As String


        Try

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                oFileList = CType(e.Data.GetData(DataFormats.FileDrop), String())
                ' When more than 20 files are dropped, none of them are opened.
                If oFileList Is Nothing Then
                    Exit Sub
                ElseIf oFileList.Length > 20 Then
                    ' 20 active file processes is too many.
                    XtraMessageBox.Show _
                        (Me, "You may not open more than 20 files at a time." _
                        , "Too many files", MessageBoxButtons.OK, MessageBoxIcon.Asterisk
                        )
                    Exit Sub
                End If

                ' Entries that are Nothing or do not exist as files are skipped; File.Exists is
                ' also False for directories, so dropped folders are ignored.
                For Each sFileName In oFileList
                    If sFileName IsNot Nothing _
                        AndAlso IO.File.Exists(sFileName) Then
                        OpenFile(sFileName)
                    End If
                Next

            End If


        Catch ex As Exception
            ShowError("An exception occurred in mdiMain_DragDrop", ex)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Chooses how to open a file by its extension: built-in viewers for reports, PDFs, images and
    ''' text; a shell FileProc for the other types; nothing for executables and scripts. Every file
    ''' that is handled is added to mFileProcs so its done event can find it.
    ''' </summary>
    Private Sub OpenFile(fileToOpen As String)

        Dim oFile As FileInfo
        Dim sExt As String
        Dim oFileProc As FileProc
        Try
            oFile = New FileInfo(fileToOpen)
            ErrorLogger(" In OpenFile - FileName: " & oFile.Name)

            ' Files with no extension, or only blanks after the dot, are silently ignored.
            If oFile.Extension IsNot Nothing AndAlso
                    oFile.Extension.Trim().Length > 0 Then
                oFileProc = New FileProc
                oFileProc.FileName = oFile.FullName
                oFileProc.ShortName = oFile.Name
                ' Every FileProc made here gets SequenceNo "-1".
                oFileProc.SequenceNo = "-1"
                ' Upper-casing the extension makes the match case-insensitive, so ".pdf" and
                ' ".Pdf" both match ".PDF".
                sExt = oFile.Extension.ToUpper
                Select Case sExt
                    Case ".ARF"
                        ' Reports open only if a printer is installed; otherwise nothing is added
                        ' or opened and no message is given.
                        If PrintersInstalled() Then
                            oFileProc.UIChildForm = New PelteRel.ReportViewerForm
                            AddHandler oFileProc.ProcDone, AddressOf ShellProcDone
                            CType(oFileProc.UIChildForm, PelteRel.ReportViewerForm) _
                                .ReportFileName = oFileProc.FileName
                            oFileProc.ShellProc = False
                            mFileProcs.Add(oFileProc)
                            LoadReport(oFileProc)
                        End If
                    ' Select Case takes the first match, so PDFs always go to this built-in viewer
                    ' and never reach the shell case below.
                    Case ".PDF"
                        oFileProc.UIChildForm = New PelveLix.PdfViewer
                        AddHandler oFileProc.ProcDone, AddressOf ShellProcDone
                        CType(oFileProc.UIChildForm, Form).Icon = Me.Icon
                        CType(oFileProc.UIChildForm, PelveLix.PdfViewer).FileName _
                            = oFile.FullName
                        oFileProc.ShellProc = False
                        mFileProcs.Add(oFileProc)
                        oFileProc.UIChildForm.OpenFile(oFile.FullName)
                    ' These types are handed off as shell processes; the main window's handle is
                    ' stored on the FileProc, and no viewer form is created.
                    Case ".XLS", ".XLSX", ".TAB", ".PDF", ".YAC"
                        oFileProc.ShellProc = True
                        oFileProc.MdiHandle = Me.Handle.ToInt32
                        mFileProcs.Add(oFileProc)
                    Case ".BMP", ".JPG", ".PNG", ".JPEG", ".GIF", ".PCX", ".ICO"
                        oFileProc.UIChildForm = New LanviBex.ImgViewer()
                        CType(oFileProc.UIChildForm, Form).Icon = Me.Icon
                        CType(oFileProc.UIChildForm, LanviBex.ImgViewer).FileName _
                            = oFile.FullName
                        AddHandler oFileProc.ProcDone, AddressOf ShellProcDone
                        oFileProc.ShellProc = False
                        mFileProcs.Add(oFileProc)
                        oFileProc.UIChildForm.OpenFile(oFile.FullName)
                    Case ".TXT", ".MSG", ".CSV", ".LOG"
                        oFileProc.UIChildForm = New lanviLio.TextViewer
                        CType(oFileProc.UIChildForm, Form).Icon = Me.Icon
                        CType(oFileProc.UIChildForm, lanviLio.TextViewer).FileName _
                            = oFile.FullName
                        AddHandler oFileProc.ProcDone, AddressOf ShellProcDone
                        oFileProc.ShellProc = False
                        mFileProcs.Add(oFileProc)
                        oFileProc.UIChildForm.OpenFile(oFile.FullName)
                    ' Executables, scripts, shortcuts and registry files are never opened; the
                    ' method returns before the unsupported-file message is checked.
                    Case ".EXE", ".COM", ".BAT", ".CMD", ".LNK", ".REG"
                        Exit Sub
                    ' Any other extension is handled like the shell types above.
                    Case Else
                        oFileProc.ShellProc = True
                        oFileProc.MdiHandle = Me.Handle.ToInt32
                        mFileProcs.Add(oFileProc)
                End Select
                ' Once the FileProc has been set up, a ShellFileError flag makes the user see a
                ' message saying the extension is not supported.
                If oFileProc.ShellFileError Then
                    XtraMessageBox.Show _
                        (Me, "The AMS Client can't open the file '" _
                        & oFileProc.ShortName & "'." & vbCrLf _
                        & "The file has an extension of '" _
                        & oFile.Extension & "' which is not supported by the AMS Client." _
                        , "Can't open file", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OpenFile.", ex)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Whenever the main window gets focus, focus is sent on to the command line.
    ''' </summary>
    Private Sub mdiMain_GotFocus _
        (sender As Object, e As System.EventArgs) Handles Me.GotFocus
        Try
            FocusToCommandLine()

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in mdiMain_GotFocus.", ex)

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Brings every visible owned form in front of the main window when it is entered, so owned
    ''' windows are not left hidden behind it.
    ''' </summary>
    Private Sub mdiMain_Enter _
        (sender As Object, e As System.EventArgs) Handles Me.Enter
        Dim i As Integer

        Try
            For i = 0 To Me.OwnedForms.Length - 1
                If Me.OwnedForms(i).Visible Then
                    Me.OwnedForms(i).BringToFront()
                End If
            Next
        Catch ex As Exception
            ShowError _
                ("An exception occurred in mdiMain_Enter.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the shared state to the newly active MDI child. It sets the current form fields, picks
    ''' up its ClientForServerProcess and write lock, highlights its menu option, and enables the
    ''' toolbar buttons that fit the form type.
    ''' </summary>
    Private Sub mdiMain_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.MdiChildActivate

        Try
            If traceApp Then GarreFenDlg.LogMessage _
                ("In mdiMain:mdiMain_MdiChildActivate")


            ' When no child is active, the keyboard icon follows the cUtils setting and the method
            ' returns early, so the toolbar buttons below keep their previous state.
            If Me.ActiveMdiChild Is Nothing Then
                StatusBarMdiMain1.pbKeyboard.Visible = cUtils.KeyboardIconShouldBeVisible
                Exit Sub
            End If
            StatusBarMdiMain1.pbKeyboard.Visible = False

            ' If the child window is one of our UIHelper derivatives, set 
            ' CurrentActiveForm for use by cUtils.CrntMenuOpt.
            If TypeOf Me.ActiveMdiChild _
                Is TelvaRen.TelvaRenMDIChildForm Then
                ' Only TelvaRen children are recorded here; other child types leave
                ' CurrentActiveForm and CrntAmsForm unchanged.
                TelvaRenMDIChildForm.CurrentActiveForm _
                    = Me.ActiveMdiChild
                cUtils.CrntAmsForm = Me.ActiveMdiChild
            End If

            ' This is reset on every activation and set back to True only once the amsFormBase
            ' checks below all pass.
            mTypeAhead.FormIsAmsFormBase = False

            If TypeOf Me.ActiveMdiChild Is amsFormBase Then
                Dim isAmsForm As Boolean = True
                Dim amsForm As amsFormBase = DirectCast(Me.ActiveMdiChild, amsFormBase)
                ' A form that is closing, or has no process, or whose process is closing, is not
                ' treated as active, so its state is not copied into cUtils.
                If amsForm Is Nothing OrElse amsForm.FormClosing Then isAmsForm = False
                If isAmsForm AndAlso amsForm.mClientForServerProcess Is Nothing Then isAmsForm = False
                ' This field is overwritten for every amsFormBase child, even one that failed the
                ' checks above, so it can end up Nothing.
                mCrntClientForServerProcess = CType(amsForm.mClientForServerProcess, ClientForServerProcess)
                If isAmsForm AndAlso mCrntClientForServerProcess Is Nothing Then isAmsForm = False
                If isAmsForm AndAlso mCrntClientForServerProcess.Closing Then isAmsForm = False
                If isAmsForm Then
                    ' An active amsFormBase with an empty process collection is treated as an
                    ' error; the exception is caught below and reported through ShowError.
                    If mcolClientForServerProcesss.Count = 0 Then
                        Throw New System.SystemException _
                            ("An amsFormBase form has become the active MDI child but " _
                                & "no ClientForServerProcess are in the collection.")
                    End If
                    mTypeAhead.FormIsAmsFormBase = True
                    If mCrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                        UpdateWriteLock _
                            (mCrntClientForServerProcess.DraderexFormPropertyExtention.ScreenIsLocked)
                        GarreFenDlg.LogMessage _
                            ("Mdi child window " _
                            & CType(mCrntClientForServerProcess.DraderexFormPropertyExtention. _
                                            Form, Form).Text & " now active")
                    End If
                    cUtils.CrntMenuOpt = mCrntClientForServerProcess.MenuOption
                    cUtils.CrntFormFileName = mCrntClientForServerProcess.CrntFormFileInfo.ModName
                    cUtils.CrntScreenName = mCrntClientForServerProcess.DraderexFormPropertyExtention.ScreenName
                    ' The tree menu and the flat menu are highlighted differently; in tree mode
                    ' the parent node is highlighted as well as the option.
                    If Not mFlatMenu Then
                        HighlightMenuOptNode(tvMenu.Nodes, mCrntClientForServerProcess.MenuOption)
                        HighlightParentNode()
                    Else
                        HighlightFlatMenuNodes(mCrntClientForServerProcess.MenuOption)
                    End If

                End If
            End If

            ' Prior and Next screen need at least two forms to switch between; GetFormCount
            ' decides this for both buttons.
            Me.tsMain.Items(Me.tsMain.GetButtonIndex("PriorScreen")).Enabled =
                GetFormCount() > 1
            Me.tsMain.Items(Me.tsMain.GetButtonIndex("NextScreen")).Enabled =
                GetFormCount() > 1

            ' Refresh and the two Clear buttons are enabled only when forms are open and the
            ' active child is an amsFormBase.
            If GetFormCount() > 0 Then
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("Refresh")).Enabled = TypeOf Me.ActiveMdiChild Is amsFormBase
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("ClearField")).Enabled = TypeOf Me.ActiveMdiChild Is amsFormBase
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("ClearAllFields")).Enabled = TypeOf Me.ActiveMdiChild Is amsFormBase
            Else
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("Refresh")).Enabled = False
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("ClearField")).Enabled = False
                Me.tsMain.Items(Me.tsMain.GetButtonIndex("ClearAllFields")).Enabled = False
            End If


        Catch ex As Exception

            ShowError("Client Error in mdiMain:MdiChildActivate", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:mdiMain_MdiChildActivate")
        End Try

    End Sub

#End Region

#Region "Events raised by other modules in ZalsaVio, communicated to here via BubbleEvents"

    ''' <summary>
    ''' Looks up the FileProc by the item ID carried in the event and passes it to ShellProcDone;
    ''' unknown IDs are ignored.
    ''' </summary>
    Public Sub eShellProcDone(ItemId As Int32) Handles Me.WmShellProcDone

        Dim oFileProc As FileProc

        oFileProc = mFileProcs.ItemByID(ItemId)
        If oFileProc IsNot Nothing Then ShellProcDone(oFileProc)

    End Sub


    ''' <summary>
    ''' Runs after a window state change. For the two listed state codes it shows the active child's
    ''' panel again (eWindowsBeforeStateChange hid it) and then shows any pending session-ended
    ''' message or relocks the session.
    ''' </summary>
    Public Sub eWindowStateChange(NewState As Integer) Handles Me.WmWindowStateChange

        Dim oForm As TelvaRenMDIChildForm

        ' Any other NewState value is ignored.
        Select Case NewState
            Case &HF030, &HF120

                If mCrntClientForServerProcess IsNot Nothing _
                   AndAlso mCrntClientForServerProcess.DraderexFormPropertyExtention IsNot Nothing _
                   AndAlso mCrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                    oForm = CType(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm)
                    ' The panel is shown and the form refreshed so it redraws at its new size.
                    oForm.PanelCtl.Visible = True
                    CType(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, Form).Refresh()
                End If

                Dim workingMinValue As Boolean = True

                ' workingMinValue is always True, so this branch runs only when the user is
                ' disconnected and a session-ended message is waiting.
                If workingMinValue = (mUserDisconnected _
                    AndAlso mSessionEndedMessage.Length > 0) Then

                    ShowDraderexMessageBox("Your session has ended", mSessionEndedMessage, "&Continue")
                    ' The message is cleared once it has been shown, so a later state change does
                    ' not show it again.
                    mSessionEndedMessage = ""
                    ' BeginInvoke queues ShowReconnect to run after this handler returns, instead
                    ' of inside it.
                    Me.BeginInvoke(New Action(AddressOf ShowReconnect))

                ElseIf workingMinValue = mSessionLocked Then
                    LockSession(True)

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Commits the user's choice for a finished file process, but only if the tunnel, when one
    ''' exists, is still connected after a fresh ping test.
    ''' </summary>
    Public Sub eFileProcDone(ItemId As Int32) Handles Me.WmFileProcDone

        Dim oFileProc As FileProc

        ' With no TunnelMgr the check is skipped and the choice is committed straight away.
        If TunnelMgr IsNot Nothing Then
            TestTunnelToSeeIfCanSendPing(True)
            If TunnelMgr.TunnelConnectionState <> TunnelManager.ConnectionState.Connected Then
                Exit Sub
            End If
        End If
        ' If the tunnel is not connected, the method has already returned and the commit for this
        ' ID is dropped, not retried.
        oFileProc = mFileProcs.ItemByID(ItemId)
        If oFileProc IsNot Nothing Then ShellProcCommitUsersChoice(oFileProc)

    End Sub

    ''' <summary>
    ''' Runs before a window state change for the same two codes as eWindowStateChange, and hides
    ''' the active child's panel before the resize.
    ''' </summary>
    Public Sub eWindowsBeforeStateChange(NewState As Integer) Handles Me.WmWindowBeforeStateChange

        Select Case NewState
            Case &HF030, &HF120
                If mCrntClientForServerProcess IsNot Nothing AndAlso
                            mCrntClientForServerProcess.DraderexFormPropertyExtention IsNot Nothing _
                                    AndAlso
                            mCrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                    Dim bform As TelvaRenMDIChildForm = CType(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm)
                    bform.PanelCtl.Visible = False
                    ' DoEvents processes pending messages so the panel is actually hidden before
                    ' the window changes state.
                    Application.DoEvents()
                End If
        End Select
    End Sub

#End Region

End Class
