Option Explicit On
Option Strict On

Imports Draderex.Utils
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports IMainInterface
Imports DalraNex
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Report
Imports SoltaVel
Imports TelvaRen
Imports PelteRel
Imports LanviBex
Imports lanviLio
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports DevExpress.XtraBars.Docking2010.Views

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Private Fields"
    Private mMaximizedBeforeFullScreen As New System.Collections.Generic.List(Of TelvaRenMDIChildForm)

#End Region

    ''' <summary>
    ''' The active child handles the change before the cached sizes and cUtils.ScreenBounds are
    ''' updated, so the child still sees the old values in those.
    ''' </summary>
    Public Sub DisplayChange() Handles Me.WmDisplayChange
        Try
            If ActiveMdiChild IsNot Nothing AndAlso TypeOf ActiveMdiChild Is TelvaRenMDIChildForm Then DirectCast(ActiveMdiChild, TelvaRenMDIChildForm).HandleDisplayChange()
            mScreenResWidth = Screen.PrimaryScreen.Bounds.Width
            mScreenResHeight = Screen.PrimaryScreen.Bounds.Height
            cUtils.ScreenBounds = Screen.PrimaryScreen.Bounds

            ' Update cEnvironment variables too.
            If oEnv IsNot Nothing Then
                oEnv.ScreenResHeight = mScreenResHeight
                oEnv.ScreenResWidth = mScreenResWidth
            End If
        Catch ex As System.Exception
            ShowError("An error occurred in mdiMain:eDisplayChange", ex)
        Finally
        End Try
    End Sub

    Private Sub mdiMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Every key is logged before any handling. mTypeAhead must already exist, or no
            ' shortcut below runs and the user sees an error dialog.
            ' KeyCode is the key's code, which is what KeyValue holds on .NET (on Mono KeyValue also
            ' carries the modifier keys).
            mTypeAhead.LogMessageToFile("mdiMain_KeyDown: " & Chr(e.KeyCode) & " " & CInt(e.KeyCode).ToString)
            If Me.ActiveControl Is LeftPaneTabControl Then
                ' If last key was navigation, go ahead and navigate.
                If Not e.Alt AndAlso Not e.Shift AndAlso Not e.Control Then
                    If e.KeyCode = Keys.Down Then
                        ' On the second tab, Down is left alone so it reaches the control there.
                        ' On any other tab, Down becomes Tab and Up becomes Shift+Tab to move
                        ' focus.
                        If DirectCast(Me.ActiveControl, TabControl).SelectedIndex = 1 Then
                            ' Don't Mess With the Search Box. go ahead and type
                        Else
                            SendKeys.Send("{TAB}")
                            e.Handled = True
                            Exit Sub
                        End If
                    ElseIf e.KeyCode = Keys.Up Then
                        SendKeys.Send("+{TAB}")
                        e.Handled = True
                        Exit Sub
                    End If
                End If
            End If
            ' Ctrl-only shortcuts. Ctrl+O has no Exit Sub, but the blocks below need Alt or no
            ' modifier, so nothing else runs for it.
            If e.Control AndAlso Not e.Shift AndAlso Not e.Alt Then
                Select Case e.KeyCode
                    Case Keys.K : ShowCommandLine()
                        e.Handled = True
                        Exit Sub
                    Case Keys.Q
                        LeftPaneTabControl.Visible = Not LeftPaneTabControl.Visible
                        e.Handled = True
                        Exit Sub
                    Case Keys.H
                        ' Ctrl+H toggles the menu search. If the box already has focus on the menu
                        ' tab, the pane is hidden. Otherwise the pane is shown, the menu tab is
                        ' selected and the search text is selected, so typing replaces it.
                        If LeftPaneTabControl.Visible AndAlso LeftPaneTabControl.SelectedTab Is tpMenu AndAlso txtTreeViewSearch.Focused Then
                            LeftPaneTabControl.Visible = False
                        Else
                            If Not LeftPaneTabControl.Visible Then
                                LeftPaneTabControl.Visible = True
                            End If
                            LeftPaneTabControl.SelectedTab = tpMenu
                            txtTreeViewSearch.Focus()
                            txtTreeViewSearch.SelectAll()
                        End If
                        e.Handled = True
                        Exit Sub
                    Case Keys.O
                        OpenFile()
                        e.Handled = True
                End Select
            End If
            ' Alt+K and Alt+J show their menu items only while keys are held. mdiMain_KeyUp hides
            ' both on any key release.
            If e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                If e.KeyCode = Keys.K Then
                    tsmiAltK.Visible = True
                ElseIf e.KeyCode = Keys.J Then
                    tsmiAltJ.Visible = True
                End If
            End If
            If Not e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                ' F11 toggles maximize whatever screen is active. The other function keys go to
                ' the current server process only when all its references are set.
                If e.KeyCode = Keys.F11 Then
                    ToggleMax()
                    e.Handled = True
                    Exit Sub
                ElseIf mCrntClientForServerProcess IsNot Nothing AndAlso mCrntClientForServerProcess.DraderexFormPropertyExtention IsNot Nothing AndAlso mCrntClientForServerProcess.DraderexFormPropertyExtention.Form IsNot Nothing Then
                    ' F-keys are forwarded only when the active child is an draderexFormBase and
                    ' the panel of the process form is enabled. That form must be an
                    ' TelvaRenMDIChildForm, or the cast throws and an error is shown.
                    If ActiveMdiChild IsNot Nothing AndAlso TypeOf ActiveMdiChild Is draderexFormBase AndAlso DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl.Enabled Then
                        Select Case e.KeyCode
                            Case Keys.F1
                                ' Legacy forms route F1 to F8 through the button named FKEY1 to
                                ' FKEY8, which must be an draderexButton. Other forms use
                                ' CheckAndProcess3DFKey, and only they handle F9 and F10.
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY1"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F1)
                                End If
                            Case Keys.F2
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY2"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F2)
                                End If
                            Case Keys.F3
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY3"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F3)
                                End If
                            Case Keys.F4
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY4"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F4)
                                End If
                            Case Keys.F5
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY5"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F5)
                                End If
                            Case Keys.F6
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY6"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F6)
                                End If
                            Case Keys.F7
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY7"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F7)
                                End If
                            Case Keys.F8
                                If DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcessFKey(DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName("FKEY8"), draderexButton))
                                Else
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F8)
                                End If
                            Case Keys.F9
                                If Not DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F9)
                                End If
                            Case Keys.F10
                                If Not DirectCast(mCrntClientForServerProcess.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy Then
                                    mCrntClientForServerProcess.CheckAndProcess3DFKey(draderexButton.FKey.F10)
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As System.Exception
            ShowError("Client Error in mdiMain:KeyDown", ex)
        End Try
    End Sub

    Private Sub mdiMain_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            ' Every key press counts as user activity.
            cUtils.UpdateLastUserActiveDateAndTime()
        Catch ex As System.Exception
            ShowError("An error occurred in mdiMain_KeyPress", ex)
        End Try
    End Sub

    Private Sub mdiMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Try
            tsmiAltK.Visible = False
            tsmiAltJ.Visible = False
        Catch ex As System.Exception
            ShowError("An error occurred in mdiMain_KeyUp", ex)
        End Try
    End Sub


    Public Sub eAppClosing() Handles Me.WmAppClosing


        ' While updates are being processed, the close request is ignored and the application
        ' stays open.
        If Not mProcessingUpdates Then
            ' *      Next we look for any windows that might have unsaved data in progress. We
            ' *      normally only come into this method when there isn't anything happening
            ' *      on the server side, and so, are the result of the user choosing to
            ' *      close the app inself (click App X at top right of main screen). Since
            ' *      it is not convenient/reasonable for the user to iterate through
            ' *      the currently open windows and wrap things up manually, we just make
            ' *      a best effort to discard the data entry pages that we know are just
            ' *      in data entry mode and can't be trusted. We normally close all of these
            ' *      so we don't attempt to figure out which of these windows has 
            ' *      changes or not. All this refers to standalone windows, not to child
            ' *      windows if the parent is still open. It is the parent's responsibility
            ' *      to know what to do with its created child windows.
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = Me.mPriorNonMinimizedWindowState
            End If

            If mShowCloseScreensMsg AndAlso Not mSessionLocked Then
                ' If the user answers No, FinalAppExit is not called and every window stays open.
                If Not UserWantsToAbandonAnyNonCloseReadyOpenWindows() Then
                    Exit Sub    'We return without closing the windows
                End If
            End If
            FinalAppExit()
        Else
        End If
    End Sub

    Private Function UserWantsToAbandonAnyNonCloseReadyOpenWindows() As Boolean
        ' Zero returns True with no prompt. A count of 3 gives "You have 3 windows that don't seem
        ' ready to close right now."
        Dim closeReadyChildWindows As Integer = GetNonClosableFormCount()
        Dim nonClosableMsg As String
        If closeReadyChildWindows = 0 Then
            Return True
        ElseIf closeReadyChildWindows = 1 Then
            nonClosableMsg = "You have one window that doesn't seem ready to close right now. "
        Else
            nonClosableMsg = ("You have " & closeReadyChildWindows) + " windows that don't seem ready to close right now. "
        End If
        ' The default button is Yes, so pressing Enter abandons the windows. The caption reads
        ' oConn.Company, so oConn must be set by this point.
        If DevExpress.XtraEditors.XtraMessageBox.Show(DirectCast(Me, IWin32Window), nonClosableMsg + "If any windows have unsaved changes you should choose NO and save your changes.", "Are you sure you want to log off of company " & (oConn).Company & "?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
            Return False
        Else
            GarreFenDlg.LogMessage("User is logging off with windows open that are not ready to close. Count=" & closeReadyChildWindows & ".")
            Return True
        End If
    End Function


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Try
            ' Allow override processing of HandleNotifyMsg
            SetStyle(ControlStyles.EnableNotifyMessage, True)
            ' The filter order is report, cube, image, text, then all files.
            mstrFileFilters(0) = ReportViewerForm.FileFilter
            mstrFileFilters(1) = "DRADEREX Cube (.yac)|*.yac"
            mstrFileFilters(2) = ImgViewer.FileFilter
            mstrFileFilters(3) = TextViewer.FileFilter
            mstrFileFilters(4) = "All Files (*.*)|*.*"

            ' These are class-level fields of TelvaRenMDIChildForm, so every child form drives
            ' this single set of main toolbar buttons.
            TelvaRenMDIChildForm.mtbbMainCopy = tsbCopy
            TelvaRenMDIChildForm.mtbbMainSave = tsbSave
            TelvaRenMDIChildForm.mtbbMainPrint = tsbPrint

        Catch ex As System.Exception
            ShowError("An error occurred in mdiMain:OnLoad", ex)
        End Try
    End Sub

    Protected Overrides Sub OnMdiChildActivate(ByVal e As System.EventArgs)
        Try
            MyBase.OnMdiChildActivate(e)
            ' Save, Copy and Print are enabled only for an TelvaRenMDIChildForm with a
            ' RebarBandChild. An active child of any other type leaves the buttons as they were.
            If ActiveMdiChild Is Nothing Then   ' If the last window was just closed
                With tsbSave
                    .Enabled = False
                    .ToolTipText = "Save (Ctrl-S)"
                End With
                tsbCopy.Enabled = False
                tsbPrint.Enabled = False
            ElseIf TypeOf ActiveMdiChild Is TelvaRenMDIChildForm Then
                Dim ActiveMdiChildDocument As TelvaRenMDIChildForm =
                  CType(ActiveMdiChild, TelvaRenMDIChildForm)
                If ActiveMdiChildDocument.RebarBandChild IsNot Nothing Then
                    With tsbSave
                        .Enabled = True
                        .ToolTipText = "Save (Ctrl-S)"
                    End With
                    tsbCopy.Enabled = True
                    tsbPrint.Enabled = True
                    ActiveMdiChildDocument.UpdateUI()
                Else
                    With tsbSave
                        .Enabled = False
                        .ToolTipText = "Save (Ctrl-S)"
                    End With
                    tsbCopy.Enabled = False
                    tsbPrint.Enabled = False
                End If
            ElseIf TypeOf ActiveMdiChild Is draderexFormBase Then
                With tsbSave
                    .Enabled = False
                    .ToolTipText = "Save (Ctrl-S)"
                End With
                tsbCopy.Enabled = False
                tsbPrint.Enabled = False
            End If
        Catch ex As Exception
            ' Activation during disposal can raise disposed-object errors. These are matched by
            ' message prefix and only logged, with no dialog.
            If ex.Message.StartsWith("Cannot access a disposed object") Then
                GarreFenDlg.LogMessage("An exception occurred in OnMdiChildActive. " & ex.Message & vbCrLf & ex.StackTrace)
            Else
                ShowError("An error occurred activating a child form.", ex)
            End If
        End Try
    End Sub

    Private Sub FullScreenTheForm(ByVal FormToFullScreen As TelvaRenMDIChildForm)
        Try
            GarreFenDlg.LogMessage("Mdi child window " & FormToFullScreen.Text & " going to full-screen mode")
            Dim LastActiveControl As Control = FormToFullScreen.ActiveControl
            Dim PanelWasDocked As Boolean
            ' The panel is hidden during the resize and shown again afterwards. Focus goes back to
            ' the last active control only if it is still visible.
            If FormToFullScreen.mPanelCtl IsNot Nothing AndAlso FormToFullScreen.mPanelCtl.Visible Then
                FormToFullScreen.mPanelCtl.Visible = False
                PanelWasDocked = True ' Will need to set it visible again
            End If
            Dim FoundFloatingForm As Boolean
            For Each doc As BaseDocument In TabView.Documents
                If doc.Control Is FormToFullScreen Then
                    ' The group is recorded before floating, so UnFullScreenTheForm can dock the
                    ' form back.
                    StoreDocsGroupInfo(DirectCast(doc, Tabbed.Document))
                    TabView.Controller.Float(doc)
                    FoundFloatingForm = True
                    Exit For
                End If
            Next
            Dim MdiParentForm As Form
            ' A docked form is measured against the main window. A form that was already floating
            ' is measured against itself.
            If FoundFloatingForm Then
                MdiParentForm = Me
                FormToFullScreen.WasDockedBeforeFullScreen = True
            Else
                MdiParentForm = FormToFullScreen
                FormToFullScreen.WasDockedBeforeFullScreen = False
            End If

            ' If form and its parent form are now floating, then we can treat like other MDI forms
            ' Save original state so we can restore
            If FormToFullScreen.WindowState = FormWindowState.Normal Then
                FormToFullScreen.BoundsBeforeFullScreen = FormToFullScreen.Bounds
                mMaximizedBeforeFullScreen.Remove(FormToFullScreen)
            Else
                FormToFullScreen.BoundsBeforeFullScreen = FormToFullScreen.RestoreBounds
                If FormToFullScreen.WindowState = FormWindowState.Maximized AndAlso Not mMaximizedBeforeFullScreen.Contains(FormToFullScreen) Then mMaximizedBeforeFullScreen.Add(FormToFullScreen)
            End If
            'Find the screen that most of the app window is displayed on (if spans multiple 
            'screens, though I don't think it can)
            Dim FormScreen As Screen = Screen.FromHandle(MdiParentForm.Handle)
            ' Set the target window location to the middle of the window's width and height.
            Dim adjustedLocation As New Point(CInt((MdiParentForm.Bounds.Right - MdiParentForm.Bounds.Left) / 2), CInt((MdiParentForm.Bounds.Bottom - MdiParentForm.Bounds.Top) / 2))
            Dim DesiredMdiParentLocation As Point = MdiParentForm.PointToScreen(adjustedLocation)

            FormToFullScreen.FormBorderStyle = FormBorderStyle.None
            ' The form is set to Normal before Bounds is assigned, because bounds set on a
            ' maximized form only change its restore size.
            FormToFullScreen.WindowState = FormWindowState.Normal
            ' If the Screens have different heights then the screen
            ' that is at the highest point vertically, will be the
            ' one with the lowest top edge. To show the maximized
            ' window with smooth animation, the form first is set to
            ' the top left corner of the screen at its lowest edge
            ' by using Screen.GetBounds, which will move the form
            ' into the next screen, if necessary. If the top edge
            ' is set, the animation will look a bit strange.
            ' Setting the bounds instead of only the location ensures
            ' that the form covers the whole screen.
            FormToFullScreen.Bounds = Screen.GetBounds(DesiredMdiParentLocation)
            FormToFullScreen.BringToFront()
            If PanelWasDocked Then FormToFullScreen.mPanelCtl.Visible = True
            If LastActiveControl IsNot Nothing AndAlso LastActiveControl.Visible Then LastActiveControl.Focus()

        Catch ex As System.Exception
            ShowError("Error in mdiMain:FullScreenTelvaRenMDIChildForm", ex)
        End Try
    End Sub


    Private Sub UnFullScreenTheForm(ByVal FormToUnFullScreen As TelvaRenMDIChildForm)
        Dim PanelWasDocked As Boolean
        Dim LastActiveControl As Control
        ' The panel and focus are restored in Finally, so they come back even if docking fails.
        ' Focus is restored only when the panel was visible on entry, since only then is the
        ' control recorded.
        Try
            GarreFenDlg.LogMessage("Mdi child window " & FormToUnFullScreen.Text & " exiting full-screen mode")
            If FormToUnFullScreen.mPanelCtl IsNot Nothing AndAlso FormToUnFullScreen.mPanelCtl.Visible Then
                ' The panelCtl is a container, but is not part of the tabindex stream and seems to play havoc if you set focus to 
                ' a control inside it when it's not the first control. Hide it here and show it again once the form is resized,
                ' then put focus back on the control that was active.
                LastActiveControl = FormToUnFullScreen.ActiveControl
                FormToUnFullScreen.mPanelCtl.Visible = False
                PanelWasDocked = True
            End If
            FormToUnFullScreen.FormBorderStyle = FormBorderStyle.Sizable
            FormToUnFullScreen.Bounds = FormToUnFullScreen.BoundsBeforeFullScreen
            If mMaximizedBeforeFullScreen.Remove(FormToUnFullScreen) AndAlso Not FormToUnFullScreen.WasDockedBeforeFullScreen Then FormToUnFullScreen.WindowState = FormWindowState.Maximized
            ' The form is redocked only if FullScreenTheForm floated it out of a tab.
            If FormToUnFullScreen.WasDockedBeforeFullScreen Then DockFloatingForm(FormToUnFullScreen)
        Catch ex As System.Exception
            ShowError("Error in mdiMain:UnFullScreenTheForm", ex)
        Finally
            If PanelWasDocked Then FormToUnFullScreen.mPanelCtl.Visible = True
            If LastActiveControl IsNot Nothing AndAlso LastActiveControl.Visible Then LastActiveControl.Focus()
        End Try
    End Sub
    Private Sub FloatTelvaRenMDIChildForm(ByVal FrmToFloat As Form)
        Try
            ' A form not found among the docked documents is left unchanged.
            For Each doc As BaseDocument In TabView.Documents
                If doc.Control Is FrmToFloat Then
                    StoreDocsGroupInfo(DirectCast(doc, Tabbed.Document))
                    TabView.Controller.Float(doc)
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            ShowError("Error in mdiMain:FloatTelvaRenMDIChildForm", ex)
        End Try
    End Sub

    Private Sub DockFloatingForm(ByVal FrmToDock As Form)
        Try
            For Each doc As BaseDocument In TabView.FloatDocuments
                If doc.Control Is FrmToDock Then
                    ' Docking is looked up only among floating documents, so a form already docked
                    ' is not affected.
                    mProgramaticDocing = True
                    TabView.Controller.Dock(doc)
                    mProgramaticDocing = False
                    If TypeOf FrmToDock Is TelvaRenMDIChildForm Then
                        RemoveTunnelErrorMsgFromForm(DirectCast(FrmToDock, TelvaRenMDIChildForm))
                    End If
                    Exit For
                End If
            Next
            Me.Focus()
            FrmToDock.Focus()
        Catch ex As System.Exception
            ShowError("Error in mdiMain:DockFloatingForm.", ex)
        End Try
    End Sub

    Private Sub TabView_DocumentAdded(sender As Object, e As DocumentEventArgs) Handles TabView.DocumentAdded
        ' This is a Static local, so its count persists across calls. SequenceNumbers start at 1
        ' and increase with each new document.
        Static l As Integer
        Try
            Dim doc As Tabbed.Document = DirectCast(e.Document, Tabbed.Document)
            If doc.Form IsNot Nothing AndAlso TypeOf doc.Form Is draderexFormBase Then
                doc.Tooltip = FindMenuOptionModDescription(doc.Caption)
            End If
            ' A document that already has a Tag keeps its draderexDocInfo and sequence number when
            ' it is added again.
            If doc.Tag Is Nothing Then
                l += 1
                Dim di As New draderexDocInfo With {.SeqNum = l}
                doc.Tag = di
            End If
        Catch ex As Exception
            ShowError("Error in mdiMain:TabView_DocumentAdded.", ex)
        End Try
    End Sub
    Private Sub TabView_BeginFloating(sender As Object, e As DocumentCancelEventArgs) Handles TabView.BeginFloating
        ' The document Tag must be the draderexDocInfo set in TabView_DocumentAdded, and nothing
        ' here catches an error from it.
        StoreDocsGroupInfo(DirectCast(e.Document, Tabbed.Document))
    End Sub
    Private Sub StoreDocsGroupInfo(Doc As Tabbed.Document)
        Dim i As Integer
        Dim di As draderexDocInfo = DirectCast(Doc.Tag, draderexDocInfo)
        di.Group = Doc.Parent
        ' GroupIndex is the zero-based position of the parent group, so the third group gives 2.
        ' If the parent is not found in DocumentGroups, GroupIndex keeps its previous value.
        For Each grp As Tabbed.DocumentGroup In TabView.DocumentGroups
            If grp Is di.Group Then
                di.GroupIndex = i
                Exit For
            End If
            i += 1
        Next
    End Sub

End Class 'mdiMain
