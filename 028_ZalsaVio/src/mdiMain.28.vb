' Hosts part of the main MDI window: it saves the left pane's width for whichever tab is selected,
' relays socket-tunnel requests from a delivery agent, and manages the tabbed document view.
' Docked and floating documents are counted, refreshed and cycled together. Screen switching sorts
' them into one list by the sequence number stored in each document's Tag. Print-screen first
' moves the main window back onto a visible monitor, then captures either the active child's area
' or the whole window.
Imports C1.Win.C1Command
Imports Draderex.Utils
Imports DalraNex
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports MileVan
Imports System.Threading
Imports System.Reflection.Emit
Imports Pervasive.Data.SqlClient
Imports Microsoft.Win32
Imports System.Linq
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Collections.Generic
Imports System.Text
Imports PelteRel
Imports System.Management
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports DevExpress.XtraBars.Docking2010.Base
Imports DalreLix
Imports System.Drawing.Drawing2D

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    Private Sub tbcMenus_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles LeftPaneTabControl.Resize
        Try
            ' Widths are recorded only once the settings object exists, outside form setup
            ' (mSettingUpMdiForm), and while the pane is shown, so layout-time resizes do not
            ' overwrite saved values.
            If UserSettingsSavedInDb IsNot Nothing AndAlso mSettingUpMdiForm = False AndAlso LeftPaneTabControl.Visible Then
                ' Each tab keeps its own saved width. A selected index outside 0 to 2 saves
                ' nothing.
                Select Case LeftPaneTabControl.SelectedIndex
                    Case 0
                        UserSettingsSavedInDb.MenuTabWidth = LeftPaneTabControl.Width
                    Case 1
                        UserSettingsSavedInDb.FavoritesTabWidth = LeftPaneTabControl.Width
                    Case 2
                        UserSettingsSavedInDb.FilesTabWidth = LeftPaneTabControl.Width
                End Select
            End If
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:resize", ex)
        End Try
    End Sub

    Protected Overrides Sub OnMove(ByVal e As System.EventArgs)
        MyBase.OnMove(e)
    End Sub

    'Agent Proxy Code
    Private Sub ProcessAgentCommands(ByVal sCommandParams() As String)
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:ProcessAgentCommands")

            Dim encoding As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()

            Dim sCommand() As String
            ' The first parameter holds Chr(0)-separated fields. Field 1 is the caller's handle
            ' and field 2 is the port the server asked for; field 0 is not read. Fewer than three
            ' fields throws, and the general handler below reports the error.
            sCommand = sCommandParams(0).Split(Chr(0))
            Dim sHandleID As String = sCommand(1)

            ' A local socket channel is opened for the requested port. The port it actually
            ' listens on replaces field 2 before the command is forwarded. For example, with the
            ' fields x, abc and 5000 and a listener on 61234, the agent receives "abc" Chr(0)
            ' "61234".
            oDeliveryAgentSocketChannelManager = TunnelMgr.CreateSockChannel(CInt(sCommand(2)))
            Dim iPort As Integer = oDeliveryAgentSocketChannelManager.ListeningOnPort
            Dim sPort As String = iPort.ToString
            GarreFenDlg.LogMessage($"In mdiMain:ProcessAgentCommands. Server requested connect-to port {sCommand(2)}.  Local port is {sPort}")
            sCommand(2) = sPort

            Dim bCommand() As Byte
            bCommand = encoding.GetBytes(sCommand(1) & Chr(0) & sCommand(2))
            Dim oAgentMsg As New AgentMsg(EnumCmds.CMD_USER_COMMAND, bCommand)
            oAgentProxyServer.SendAgentCommand(oAgentMsg)
            ' The message is disposed right after sending, so it must not be reused.
            oAgentMsg.Dispose()

            'send message back to client telling them we are rdy to accept input
            Dim bytesOut As New Draderex.Utils.ByteConvOut
            ' The reply joins "AgentRet", the handle and status "S" with Chr(255) separators and
            ' is sent back through the delivery channel, telling the client that input can now be
            ' accepted.
            bCommand = bytesOut.ProcessBytes("AgentRet" & Chr(255) & sHandleID & Chr(255) & "S" & Chr(255) & "", "N") 'This means everything is ok
            SendBytesToDeliveryComm(bCommand)

        Catch ex As ThreadInterruptedException
            'do nothing
        Catch ex As Exception
            ShowError("Client Error in mdiMain:ProcessAgentCommands", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Exit mdiMain:ProcessAgentCommands")
        End Try
    End Sub

#Region "Form Layout Functions"
    ''' <summary>
    ''' Returns True only for draderexFormBase forms flagged as legacy. If the check throws, the
    ''' error is shown and the function falls through to VB's default return value of False.
    ''' </summary>
    Private Function CheckForLegacy(ByVal f As Form) As Boolean
        Try
            'Special case for Legacy forms

            If TypeOf f Is IMainInterface.draderexFormBase Then
                If DirectCast(f, IMainInterface.draderexFormBase).draderexLegacy Then Return True
            End If
            Return False
        Catch ex As Exception
            ShowError("An error occurred checking for legacy type form.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Report viewers may be docked tabs or floating windows, so both collections are walked to
    ''' refresh each viewer's preferences.
    ''' </summary>
    Private Sub UpdateAllOpenReportViewersPreferences()
        Try
            For Each dv As Tabbed.Document In TabView.Documents
                If TypeOf dv.Control Is ReportViewerForm Then
                    Dim rfv As ReportViewerForm = CType(dv.Control, ReportViewerForm)
                    rfv.UpdateReportPreferences()
                End If
            Next
            For Each dvf As Tabbed.Document In TabView.FloatDocuments
                If TypeOf dvf.Control Is ReportViewerForm Then
                    Dim rfv As ReportViewerForm = CType(dvf.Control, ReportViewerForm)
                    rfv.UpdateReportPreferences()
                End If

            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateAllOpenReportViewersPreferences.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Gives the total of docked and floating documents.
    ''' </summary>
    Private Function GetFormCount() As Integer
        Return TabView.Documents.Count + TabView.FloatDocuments.Count
    End Function

    ''' <summary>
    ''' Counts the documents in both collections whose AllowClose property is True. After an
    ''' exception, it returns the partial count reached so far.
    ''' </summary>
    Private Function GetNonClosableFormCount() As Integer
        Dim sum As Integer
        Try
            Dim v As BaseDocument
            For Each v In TabView.Documents
                If v.Properties.AllowClose = True Then sum += 1
            Next
            For Each v In TabView.FloatDocuments
                If v.Properties.AllowClose = True Then sum += 1
            Next
        Catch ex As Exception
            ShowError("Error in mdiMain:GetNonClosableFormCount.", ex)
        End Try
        Return sum
    End Function


    ''' <summary>
    ''' Only docked documents take part, and the order is the order of their tabs. Stepping back
    ''' from index 0 wraps to the last document; for example, with three tabs and index 0 active,
    ''' index 2 is activated.
    ''' </summary>
    Private Sub JumpToPriorScreen()

        If TabView.ActiveDocument IsNot Nothing AndAlso TabView.Documents.Count > 1 Then

            Dim i As Integer = 0
            ' The loop counter is changed inside the loop, which is harmless because Exit Sub
            ' follows right after the activation.
            For i = 0 To TabView.Documents.Count - 1
                If TabView.Documents(i) Is TabView.ActiveDocument() Then
                    ' this is the active Document in the TabbedView
                    i = i - 1

                    If i < 0 Then i = TabView.Documents.Count - 1

                    ' show the prior Document
                    TabView.ActivateDocument(TabView.Documents(i).Control)
                    Exit Sub
                End If
            Next i


        End If
    End Sub
    ''' <summary>
    ''' This mirrors JumpToPriorScreen. Stepping past the last docked tab wraps to index 0.
    ''' </summary>
    Private Sub JumpToNextScreen()

        If TabView.ActiveDocument IsNot Nothing AndAlso TabView.Documents.Count > 1 Then

            Dim i As Integer = 0
            For i = 0 To TabView.Documents.Count - 1
                If TabView.Documents(i) Is TabView.ActiveDocument() Then
                    ' this is the active Document in the TabbedView
                    i = i + 1

                    If i > TabView.Documents.Count - 1 Then i = 0

                    ' show the next Document
                    TabView.ActivateDocument(TabView.Documents(i).Control)
                    Exit Sub
                End If
            Next i


        End If
    End Sub
    Private Sub SwitchToPriorScreen() Handles mTypeAhead.ShiftControlTabHooked
        SwitchToScreen(True)
    End Sub

    Private Sub SwitchToNextScreen() Handles mTypeAhead.ControlTabHooked
        SwitchToScreen(False)
    End Sub

    ''' <summary>
    ''' Handles Ctrl+Tab and Ctrl+Shift+Tab across docked and floating documents together. Backward
    ''' selects the previous document.
    ''' </summary>
    Private Sub SwitchToScreen(ByVal Backward As Boolean)
        Try
            If TabView.Documents.Count = 0 AndAlso TabView.FloatDocuments.Count = 0 Then Exit Sub

            'issue - when all forrms are float and user clicks on task bar item to rsize the
            'form, the crntform is set to the mdimain. And ctl+tab wont work again because
            'crntform is no longer populated.

            Dim crntForm As Form = cUtils.CrntDraderexForm
            ' When no current draderex form is known, the fallback order is the active docked
            ' document, then the active floating document, then the active MDI child.
            If crntForm Is Nothing Then
                If TabView.ActiveDocument IsNot Nothing Then
                    crntForm = TabView.ActiveDocument.Control
                Else
                    If TabView.ActiveFloatDocument IsNot Nothing Then
                        crntForm = TabView.ActiveFloatDocument.Control

                    Else
                        If Me.ActiveMdiChild IsNot Nothing Then crntForm = Me.ActiveMdiChild

                    End If
                End If
            Else
                'currentform is there. Still need to check scenario wherer the crnt form is the mdi main and all forms are float forms
                If TabView.FloatDocuments.Count = 0 Then
                    ' With no floating documents, the active MDI child is treated as the current
                    ' form, whatever was reported.
                    If crntForm IsNot Me.ActiveMdiChild Then crntForm = Me.ActiveMdiChild
                End If
            End If

            Dim dv As BaseDocument
            Dim i As Integer

            'put the dock forms and the float forms into one list ordered by sequence number
            Dim sortedDocs As New List(Of BaseDocument)
            ' This is an insertion sort by SeqNum. A new item goes after every existing item with
            ' an equal or lower number, so ties keep their arrival order and docked documents come
            ' before floating ones. For example, sequence numbers 3, 1, 3 end up ordered 1, 3, 3.
            ' A Tag that is not a draderexDocInfo makes the cast throw.
            For Each dv In TabView.Documents
                Dim seqNum As Integer = CType(dv.Tag, draderexDocInfo).SeqNum
                Dim j As Integer = 0
                For Each existing In sortedDocs
                    If CType(existing.Tag, draderexDocInfo).SeqNum > seqNum Then Exit For
                    j += 1

                Next
                sortedDocs.Insert(j, dv)
            Next
            For Each dv In TabView.FloatDocuments
                Dim seqNum As Integer = CType(dv.Tag, draderexDocInfo).SeqNum
                Dim j As Integer = 0
                For Each existing In sortedDocs
                    If CType(existing.Tag, draderexDocInfo).SeqNum > seqNum Then Exit For
                    j += 1

                Next
                sortedDocs.Insert(j, dv)
            Next


            ' Switching needs at least two documents. The exception is when every document is
            ' floating (no MDI children), where one document is enough because the main window
            ' counts as an extra stop.
            If sortedDocs.Count > 1 OrElse (Me.MdiChildren.Length = 0 AndAlso sortedDocs.Count > 0) Then

                ' When all documents float and no current form is known, the cycle starts at the
                ' last document going backward or the first going forward.
                If Me.MdiChildren.Length = 0 AndAlso crntForm Is Nothing Then
                    If Backward Then
                        TabView.ActivateDocument(sortedDocs(sortedDocs.Count - 1).Control)
                    Else
                        TabView.ActivateDocument(sortedDocs(0).Control)
                    End If
                    Return
                End If

                ' If the current form is not in the list, no document matches and nothing is
                ' activated.
                For i = 0 To sortedDocs.Count - 1
                    If sortedDocs(i).Control Is crntForm Then
                        'this is the Active Form
                        If Backward Then
                            i = i - 1
                            If i < 0 Then
                                ' When every document floats, moving past either end brings the
                                ' main window forward instead of wrapping. With docked children
                                ' present, the index wraps around.
                                If Me.MdiChildren.Length = 0 Then
                                    Me.Show()
                                    Me.BringToFront()
                                    crntForm = Nothing
                                    Exit Sub
                                Else
                                    i = sortedDocs.Count - 1
                                End If

                            End If
                        Else
                            i = i + 1
                            If i > sortedDocs.Count - 1 Then
                                If Me.MdiChildren.Length = 0 Then
                                    Me.Show()
                                    Me.BringToFront()
                                    crntForm = Nothing
                                    Exit Sub
                                Else
                                    i = 0
                                End If

                            End If
                        End If

                        ' show the next Form
                        TabView.ActivateDocument(sortedDocs(i).Control)
                        ' BringToFront is needed so that a floating window rises above the others
                        ' once activated.
                        sortedDocs(i).Control.BringToFront()
                        Exit Sub
                    End If
                Next i
            End If
        Catch ex As Exception
            ShowError("Error in mdiMain:SwitchToScreen.", ex)
        End Try

    End Sub

    Private Sub PrintScreen()
        Try
            EnsureScreenIsVisable()
            ' The print dialog is created on first use and then kept in the field for reuse.
            If frmPrintScreen Is Nothing Then frmPrintScreen = New PrintScreen


            If Me.ActiveMdiChild Is Nothing Then
                'Use the mdimain bounds - but this may not print often
                frmPrintScreen.PrintRectangle = Me.Bounds
            Else
                ' TelvaRen child forms supply their own printable rectangle. Other children use
                ' their client area converted to screen coordinates, and without an active child
                ' the main window's bounds are used.
                If TypeOf Me.ActiveMdiChild Is TelvaRen.TelvaRenMDIChildForm Then
                    frmPrintScreen.PrintRectangle = DirectCast(Me.ActiveMdiChild, TelvaRen.TelvaRenMDIChildForm).GetPrintableRectangle
                Else  'non amsbase forms may or may not work properly
                    frmPrintScreen.PrintRectangle = Me.ActiveMdiChild.RectangleToScreen(Me.ActiveMdiChild.ClientRectangle)
                End If
            End If

            frmPrintScreen.StartPosition = FormStartPosition.CenterParent
            frmPrintScreen.ShowDialog(Me)
        Catch ex As Exception
            ShowError("An error occurred in PrintScreen", ex)
        End Try

    End Sub

    Private Sub EnsureScreenIsVisable()
        Try
            ' A maximized or borderless window is left as it is. A minimized one is restored to
            ' the state saved in mPriorNonMinimizedWindowState before its bounds are checked.
            If Me.WindowState = FormWindowState.Maximized Then Exit Sub
            If Me.FormBorderStyle = FormBorderStyle.None Then Exit Sub
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = mPriorNonMinimizedWindowState
            Me.BringToFront()

            ' Make Four Points To Test System.Drawing.Point ' topleft ' bottomrleft ' topright 'bottomright 

            Dim TopLeft As New System.Drawing.Point(Me.DesktopBounds.Location), BottomLeft As New System.Drawing.Point(Me.DesktopBounds.Left, Me.DesktopBounds.Bottom), TopRight As New System.Drawing.Point(Me.DesktopBounds.Right, Me.DesktopBounds.Top), BottomRight As New System.Drawing.Point(Me.DesktopBounds.Right, Me.DesktopBounds.Bottom)


            Dim topleftonscreen, bottomleftonscreen, toprightonscreen, bottomrightonscreen As Boolean ' Loop Through All Screens For Points 

            ' Each corner may lie on any monitor, so a window spanning two monitors still passes.
            ' Repositioning happens only when at least one corner lies on no screen.
            For Each screengrab As Screen In System.Windows.Forms.Screen.AllScreens
                If screengrab.Bounds.Contains(TopLeft) = True Then topleftonscreen = True
                If screengrab.Bounds.Contains(BottomLeft) = True Then bottomleftonscreen = True
                If screengrab.Bounds.Contains(TopRight) = True Then toprightonscreen = True
                If screengrab.Bounds.Contains(BottomRight) = True Then bottomrightonscreen = True
            Next ' If All Points Of The Form Are On Screen Then Exit Sub, else reposition 

            If topleftonscreen = True AndAlso bottomleftonscreen = True AndAlso toprightonscreen = True AndAlso bottomrightonscreen = True Then Exit Sub

            Dim formBounds As System.Drawing.Rectangle = Me.DesktopBounds
            ' Corrections use the working area of the monitor holding most of the form, which
            ' excludes the taskbar.
            Dim MyPrimaryScreen = System.Windows.Forms.Screen.FromControl(Me)
            Dim x As Integer = formBounds.Left
            ' The left and top edges are clamped first. Otherwise the form is shifted back by its
            ' overflow; for example, with Left 1500, Right 2100 and a working-area Right of 1920,
            ' x becomes 1500 - 180 = 1320. A form wider than the working area still overflows on
            ' the right.
            If formBounds.Left < MyPrimaryScreen.WorkingArea.Left Then
                x = MyPrimaryScreen.WorkingArea.Left
            Else
                If formBounds.Right > MyPrimaryScreen.WorkingArea.Right Then
                    x = formBounds.Left - (formBounds.Right - MyPrimaryScreen.WorkingArea.Right)
                End If
            End If
            Dim y As Integer = formBounds.Top
            If formBounds.Top < MyPrimaryScreen.WorkingArea.Top Then
                y = MyPrimaryScreen.WorkingArea.Top
            Else
                If formBounds.Bottom > MyPrimaryScreen.WorkingArea.Bottom Then
                    y = formBounds.Top - (formBounds.Bottom - MyPrimaryScreen.WorkingArea.Bottom)
                End If
            End If

            ' Only the location changes; the form keeps its size.
            Me.DesktopLocation = New System.Drawing.Point(x, y)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mdiMain:EnsureCenterOfScreenIsVisable.", ex)
        End Try
    End Sub

#End Region


End Class
