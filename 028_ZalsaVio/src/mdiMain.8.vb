Imports System.Reflection
Imports System.IO
Imports System.Net
Imports Draderex.Utils.Win32
Imports Draderex.Utils
Imports DalraNex
Imports SoltaVel
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports TelvaRen
Imports System.Management
Imports Draderex.Utils.Cryptography
Imports DevExpress.XtraEditors
Imports System.Data.SqlTypes
Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Imports DevExpress.LookAndFeel
Imports System.Text.RegularExpressions
Imports System.Drawing.Printing
Imports FenvoZa
Imports FenvoZa.Messaging
Imports FenvoZa.MailClientControls
Imports MileVan
Imports SoltaVel.TextBoxWithHistory


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix


#Region "Data Members"

#End Region

#Region "tabs"


    Private Sub TabView_Floating(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabView.Floating
        Try
            Dim form As TelvaRen.TelvaRenMDIChildForm = DirectCast(e.Document.Control, TelvaRen.TelvaRenMDIChildForm)
            GarreFenDlg.LogMessage("Mdi child window " & form.Text & " floated to bounds=" & form.Bounds.ToString)

            'DevExpress docks and undocks the form often whwn it floats a form so as to change it to its minimum size.
            'If the user resized the form it would be better not to set it to the minimum.
            'This was done for legacy forms so that when a form was docked (i.e., undocked) it would appear centered and would not be too big so it
            'could not be seen.
            'In thsi code, I change the form so that I can see at least part of it (and the part that the user wants to see.
            If form.draderexLegacy AndAlso Not form.PanelCtl Is Nothing Then 'if the PanelCtl is not visible, then the child screen is not being displayed.
                Dim dxSpace, dySpace As Integer

                dxSpace = form.ClientRectangle.Width - form.PanelCtl.Width 'this comes from DevExpress but will not do perfectly.
                dySpace = form.ClientRectangle.Height - form.PanelCtl.Height 'this comes from DevExpress but will not do perfectly.

                ' The larger spare margin is shrunk to match the smaller one. For example, a
                ' client area of 800x600 around a 700x550 panel gives 100 and 50, so the width
                ' drops by 50.
                If dxSpace > dySpace Then 'change the width of the child form
                    form.Width = form.Width - (dxSpace - dySpace)
                Else 'change the heigth of the child form
                    form.Height = form.Height - (dySpace - dxSpace)
                End If
            End If

            Dim sml As ClientForServerProcess
            For Each sml In mcolClientForServerProcesss
                If sml.MainForm Is form Then
                    sml.SetFloatDockState(e.Document.IsFloating)
                    Exit For
                End If
            Next
            form.Owner = Nothing
        Catch ex As Exception
            ShowError("Error in mdiMain:TabView_Floating.", ex)
        End Try
    End Sub
    Private Sub TabView_EndDocking(ByVal sender As Object, ByVal e As DocumentEventArgs) Handles TabView.EndDocking
        Try
            'e.Document starts out on the left of the TabView and not in a DocumentGroup.
            If MovingDocToTab Then Exit Sub
            Dim Doc As Document = CType(e.Document, Document)
            Dim child As TelvaRen.TelvaRenMDIChildForm = DirectCast(Doc.Control, TelvaRen.TelvaRenMDIChildForm)
            GarreFenDlg.LogMessage("Mdi child window " & child.Text & " docked.")

            Dim sml As ClientForServerProcess
            For Each sml In mcolClientForServerProcesss
                If sml.MainForm Is child Then
                    sml.SetFloatDockState(e.Document.IsFloating)
                    Exit For
                End If
            Next

            Dim amsDI As draderexDocInfo = CType(e.Document.Tag, draderexDocInfo)
            Dim blnMovedDoc As Boolean
            ' Regrouping happens only during programmatic docking, when there is more than one
            ' document and a recorded target group.
            If mProgramaticDocing AndAlso TabView.Documents.Count > 1 AndAlso Not amsDI.Group Is Nothing Then
                'We are building up the tabgroups by using programatic docking.
                Dim grp As DocumentGroup
                Dim intMoves As Integer, blnGroupExists As Boolean
                For Each grp In TabView.DocumentGroups
                    If Not grp Is amsDI.Group Then Continue For
                    blnGroupExists = True
                    Exit For
                Next
                If blnGroupExists Then
                    ' MovingDocToTab makes the EndDocking events raised by the moves below return
                    ' at once. It must be reset to False afterwards, or later docking is ignored.
                    MovingDocToTab = True
                    ' At most 3 moves are made, so the loop ends even if the document never
                    ' reaches its recorded group.
                    Do Until Doc.Parent Is amsDI.Group OrElse intMoves >= 3
                        TabView.Controller.MoveToDocumentGroup(Doc, True)
                        blnMovedDoc = True
                        intMoves += 1
                    Loop
                    MovingDocToTab = False
                Else
                    ' A GroupIndex past the last group means that group no longer exists. A new
                    ' group is made for the document, and resequencing is skipped.
                    If amsDI.GroupIndex > TabView.DocumentGroups.Count - 1 Then
                        'user closed the group. Create a new group
                        MovingDocToTab = True
                        TabView.Controller.CreateNewDocumentGroup(Doc)
                        blnMovedDoc = True
                        MovingDocToTab = False
                        Exit Sub
                    End If

                End If
            End If
            'Moving tabs around inside the same grous does not change the positions of the other tabs in the group so 
            'we have to resequence the tabs so that the screen number shown on the tab is the tab sequence in the group.
            Dim grpParent As DocumentGroup = Doc.Parent
            Dim intTabCnt As Integer

            ' A group with a single tab needs no resequencing.
            If grpParent.Items.Count > 1 Then
                Dim intOldDocSeq As Integer
                Dim arrDocSeqNos() As Integer
                intOldDocSeq = amsDI.SeqNum
                'If not at the end of the group, move the document before the first tab with a higher sequence number.

                'blnMovedDoc is only true is the group changed for this document. blnMovedDoc does not mean it moved to the end.
                If Not blnMovedDoc AndAlso mProgramaticDocing Then
                    intTabCnt = 0
                    For Each doct As Document In grpParent.Items
                        ' The document goes before the first tab with a higher SeqNum. It counts
                        ' itself because its own SeqNum equals intOldDocSeq. Tabs 1,3,2 with this
                        ' document at 2 give Move(Doc, 1), so the order becomes 1,2,3.
                        If DirectCast(doct.Tag, draderexDocInfo).SeqNum <= intOldDocSeq Then intTabCnt += 1 : Continue For
                        TabView.Controller.Move(Doc, intTabCnt)
                        Exit For

                    Next

                End If

                ' The group's existing numbers are sorted and handed out again in tab order, so no
                ' numbers are added or removed. Tabs numbered 3,1,2 become 1,2,3, and tabs
                ' numbered 2,5,4 become 2,4,5.
                ReDim arrDocSeqNos(grpParent.Items.Count - 1)
                'get the current tab sequence numbers and sort the array
                For intTabCnt = 0 To grpParent.Items.Count - 1
                    arrDocSeqNos(intTabCnt) = DirectCast(grpParent.Items(intTabCnt).Tag, draderexDocInfo).SeqNum
                Next
                Array.Sort(arrDocSeqNos)
                'assign new seq numbers to each tab so that they are sequential.
                For intTabCnt = 0 To grpParent.Items.Count - 1
                    DirectCast(grpParent.Items(intTabCnt).Tag, draderexDocInfo).SeqNum = arrDocSeqNos(intTabCnt)
                Next

            End If
        Catch ex As Exception
            ShowError("Error in mdiMain:TabView_EndDocking.", ex)
        End Try
    End Sub

    Private Sub TabView_DocumentActivated(sender As Object, e As DocumentEventArgs) Handles TabView.DocumentActivated
        Try
            Dim form As TelvaRen.TelvaRenMDIChildForm = DirectCast(e.Document.Control, TelvaRen.TelvaRenMDIChildForm)
            cUtils.CrntAmsForm = form
            Dim sml As ClientForServerProcess
            For Each sml In mcolClientForServerProcesss
                If sml.MainForm Is form Then
                    sml.SetFloatDockState(e.Document.IsFloating)
                    Exit For
                End If
            Next

        Catch ex As Exception
            ShowError("Error in mdiMain:TabView_DocumentActivated.", ex)
        End Try
    End Sub

    Private Sub TabView_DocumentClosed(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabView.DocumentClosed
        ' The Prior and Next screen buttons are enabled only while two or more documents remain.
        Dim intTabCnt As Object = TabView.Documents.Count 'If the nebumber of open child screens is 1 and > 1 then it buttons enabled otherwise not.
        tsMain.Items(tsMain.GetButtonIndex("PriorScreen")).Enabled = intTabCnt > 1
        tsMain.Items(tsMain.GetButtonIndex("NextScreen")).Enabled = intTabCnt > 1

    End Sub

    Private Sub SetTabsCloseButtonState(ByVal FormToSetTabFor As TelvaRen.TelvaRenMDIChildForm)
        'image: The close button image on the tab used to be visible all the time. The x being shown was confusing to users. 
        'The close button image on the tab is only now shodeisplayed if the user could close the child from an action other than clicking on the image.
        Try
            For Each tab As DevExpress.XtraBars.Docking2010.Views.BaseDocument In TabView.Documents
                If tab.Control Is FormToSetTabFor Then
                    ' VB's True is -1, so -(Not x) maps AllowSystemMenuClose True to 0
                    ' (DefaultBoolean.True) and False to 1 (DefaultBoolean.False). The tab's close
                    ' button shows only when the form may be closed from its system menu.
                    tab.Properties.AllowClose = CType(-(Not FormToSetTabFor.AllowSystemMenuClose), DevExpress.Utils.DefaultBoolean)
                    Exit Sub
                End If
            Next
            ' A floated document is searched for in FloatDocuments, not in Documents.
            For Each tab As DevExpress.XtraBars.Docking2010.Views.BaseDocument In TabView.FloatDocuments
                If tab.Control Is FormToSetTabFor Then
                    tab.Properties.AllowClose = CType(-(Not FormToSetTabFor.AllowSystemMenuClose), DevExpress.Utils.DefaultBoolean)
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ShowError("Error in mdiMain:SetTabsCloseButtonState.", ex)
        End Try

    End Sub

#End Region

#Region "Form Methods"
    Private Sub ProcessCommandLineArgs()
        Dim sErr As String = String.Empty
        Dim sMissingObjects, sArgs As String
        Try
            Dim CmdLine As String = Environment.CommandLine
            ' The raw command line is split on double quotes, so quoted and unquoted pieces
            ' alternate. Adjacent quotes give empty pieces, which is why blank entries are skipped
            ' below.
            Dim ArgArray() As String = CmdLine.Split(Convert.ToChar(""""))

            GarreFenDlg.LogMessage("ProcessCommandLineArgs")
            oConn.PromptForPassword = True
            ' These defaults hold unless a command-line option or connection file changes them.
            oConn.ConnectionTypeOriginal = Draderex.Utils.Connection.ConnectionTypes.Client
            If ArgArray.Length > 1 Then
                If ArgArray.Length > 2 Then sArgs = ArgArray(1) & ", "
                For i As Integer = 0 To ArgArray.Length - 1
                    ' Any piece ending in DraderexCNF (what the connection manager writes), AmsCNF
                    ' or AmsCF (case-sensitive, no dot needed) is taken as a connection file. It
                    ' wins over every other option, and the method returns once the connection
                    ' attempt is made.
                    If ArgArray(i).EndsWith(DRADEREX_FILE_EXT) OrElse ArgArray(i).EndsWith("AmsCNF") OrElse ArgArray(i).EndsWith("AmsCF") Then
                        'The EXE can also be started with a connection file in the command line.
                        GetArgsFromFile(ArgArray(i).Trim)
                        oConn.ConnectionType = Draderex.Utils.Connection.ConnectionTypes.DraderexCNF
                        GarreFenDlg.LogMessage("ProcessCommandLineArgs: Started with connection file .AMSCNF")
                        If Not ConnectToServer() Then UserCancelledSignOn()
                        Exit Sub
                    End If
                Next i
                If ArgArray.Length > 2 Then
                    For i As Integer = 2 To ArgArray.Length - 1
                        If ArgArray(i).Length > 0 Then 'the command line args come in pairs. Skips one pair if an argument has been left blank.
                            oConn.ConnectionType = Draderex.Utils.Connection.ConnectionTypes.CommandLine
                            If Not ArgArray(i).EndsWith(".exe") And (Not ArgArray(i).EndsWith(".AmsCF") Or Not ArgArray(i).EndsWith(".AmsCNF")) Then
                                ' Each piece is split on spaces into KEY=value tokens. For
                                ' example, "COMPANY=ACME USER=U1 PORT=5000" gives three tokens.
                                ' Keys are compared in upper case, but values keep their case.
                                Dim arrCmdLineOp() As String = ArgArray(i).Split(" "c)
                                Dim sKeyValue() As String, sProp As String, sValue As String
                                If arrCmdLineOp.Length > 0 Then oConn.ConnectionTypeOriginal = Draderex.Utils.Connection.ConnectionTypes.CommandLine
                                For j As Integer = 0 To arrCmdLineOp.Length - 1
                                    ' Every key except NPP reads sKeyValue(1), so it must be written
                                    ' with "=". Anything after a second "=" in a value is dropped.
                                    sKeyValue = arrCmdLineOp(j).Split(Convert.ToChar("="))
                                    sProp = sKeyValue(0).ToUpper
                                    If sProp = "PORT" Then
                                        ' CInt throws on a non-numeric value, and that error goes
                                        ' to the Catch block. A zero or negative port leaves
                                        ' oConn.Port unchanged.
                                        If CInt(sKeyValue(1)) > 0 Then oConn.Port = Convert.ToInt32(sKeyValue(1))
                                        sArgs = sArgs & "Port: " & oConn.Port & ", "
                                    ElseIf sProp = "IP" Then
                                        ' The IP text is kept in sErr so the Catch block can show
                                        ' the address that failed to parse.
                                        sErr = sKeyValue(1)
                                        oConn.IPAddress = IPAddress.Parse(sErr)
                                        If sErr.Length = 0 Then sMissingObjects &= "  IP"
                                        sArgs = sArgs & "IP Address: " & oConn.IPAddress.ToString & ", "
                                    ElseIf sProp = "COMPANY" Then
                                        oConn.Company = sKeyValue(1).TrimEnd()
                                        sArgs = sArgs & "Company: " & oConn.Company & ", "
                                        sValue = sKeyValue(1).Trim
                                        If sValue.Length = 0 Then
                                            sMissingObjects &= "  COMPANY, "
                                        Else
                                            ' The trimmed company is cut to 8 characters, so
                                            ' ABCDEFGHIJ becomes ABCDEFGH. USER is cut the same
                                            ' way but not trimmed.
                                            If sValue.Length > 8 Then
                                                oConn.Company = sValue.Substring(0, 8)
                                            Else
                                                oConn.Company = sValue
                                            End If
                                        End If
                                    ElseIf sProp = "USER" Then
                                        oConn.UserID = sKeyValue(1)
                                        sArgs = sArgs & "User: " & oConn.UserID & ", "
                                        sValue = sKeyValue(1)
                                        If sValue.Length = 0 Then
                                            sMissingObjects &= "  USER, "
                                        Else
                                            If sValue.Length > 8 Then
                                                oConn.UserID = sValue.Substring(0, 8)
                                            Else
                                                oConn.UserID = sValue
                                            End If
                                        End If
                                    ElseIf sProp = "PW" Then
                                        ' The password is never added to sArgs, which keeps it out
                                        ' of the log written below.
                                        oConn.Password = sKeyValue(1)
                                        If sKeyValue(1).Length = 0 Then sMissingObjects &= "  PW, "
                                    ElseIf sProp = "NPP" Then 'No Prompt for Password.
                                        oConn.PromptForPassword = False
                                    ElseIf sProp = "STARTEDFROMCLIENT" Then
                                        ' Only an upper-case Y sets this to True.
                                        mStartedFromClient = (sKeyValue(1) = "Y")
                                        sArgs = sArgs & "StartedFromClient: " & mStartedFromClient.ToString & ", "
                                    ElseIf sProp = "CONNECTIONTYPE" Then
                                        If sKeyValue(1) = "CommandLine" Then
                                            oConn.ConnectionTypeOriginal = Draderex.Utils.Connection.ConnectionTypes.CommandLine
                                        End If
                                        sArgs = sArgs & "ConnectionType: " & sKeyValue(1) & ", "
                                    ElseIf sProp = "CMD" OrElse sProp = "CMDS" OrElse sProp = "COMMAND" OrElse sProp = "COMMANDS" Then
                                        'Assign the menu command to be processed after connection is made but before login.
                                        mCmds = sKeyValue(1).Split(Convert.ToChar(";"))
                                    End If
                                Next
                            End If
                        End If
                    Next

                    If Not sMissingObjects Is Nothing Then
                        If sMissingObjects.Trim.EndsWith(",") Then
                            ' The trailing ", " is replaced with a period. "  COMPANY,   PW, "
                            ' becomes "  COMPANY,   PW."
                            sMissingObjects = sMissingObjects.Substring(0, sMissingObjects.Length - 2) & "."
                        ElseIf sMissingObjects.Length > 0 Then
                            sMissingObjects &= "."
                        Else
                            If oUtils.IsObjectValid(oConn.Company) And oUtils.IsObjectValid(oConn.UserID) And (Not oConn.IPAddress Is Nothing) Then
                                'Make sure that there is a password if the user is supposed to be prompted for the password.
                                If oConn.PromptForPassword And oUtils.IsObjectValid(oConn.Password) = False Then
                                    sMissingObjects = "missing password"
                                End If
                            Else
                                sMissingObjects = "missing company/userid/ipaddress"
                            End If
                        End If
                        'if the user was prompted for the missing credentials and then hit the Cancel button, then exit this proc. 
                        If Not PromptForMissingCredentials(sMissingObjects, False) Then Exit Sub
                    End If
                End If
            End If
            If Not sArgs Is Nothing Then
                ' The trailing separator is removed before logging.
                If sArgs.EndsWith(", ") Then sArgs = sArgs.Remove(sArgs.Length - 2, 2)
                ErrorLogger("ProcessCommandLineArgs " & sArgs)
            Else
                ErrorLogger("ProcessCommandLineArgs no args")
            End If
            Win32.User32.ForceForegroundWindow(Me.Handle.ToInt32)
            'You must use Me.Handle() method to get the handle of the form. MembersOfIImainInterface.hwnd is called from the Menu form so that the child form can get the handle of the menu which may not be the mdi main.
            'The cmd line provided enough info to get AMS connected or the user has to enter the info because the sMissingObjects.length <> 0
            If sMissingObjects Is Nothing And Not oConn.ValidateConnection() Then
                mFrmConnect.Connection = oConn
                mFrmConnect.MyParent = Me
                mFrmConnect.ActiveControl = mFrmConnect.cboConnections 'This sets the focus after the form is displayed. Setting focus before the form is displayed is not effective.
                mFrmConnect.ShowDialog(Me)
                If mFrmConnect.DialogResult = DialogResult.OK Then
                    'User entered the db connection info and clicked OK.
                    oConn.ConnectionType = Draderex.Utils.Connection.ConnectionTypes.Client 'The connection type does not need to be known to the client.
                    If Not mFrmConnect.Connection Is Nothing Then
                        oConn = DirectCast(mFrmConnect.Connection.Clone, Draderex.Utils.Connection)
                        'This connection is used to connect to the server.
                        If Not ConnectToServer() Then UserCancelledSignOn()
                    End If
                Else
                    ' Cancel leaves oConn as Nothing and does not call UserCancelledSignOn.
                    oConn = Nothing
                    Exit Sub
                End If
            Else
                If Not ConnectToServer() Then UserCancelledSignOn() 'To exit the app, cancel on realexit.
            End If
        Catch ex As Exception
            ' This is matched on the message text of the FormatException from IPAddress.Parse. Any
            ' other failure, such as a non-numeric PORT, goes to the generic error.
            If ex.Message.Contains("An invalid IP address was specified") Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The IP Address '" & sErr & "' for the connection is invalid. Fix the IP Address and try again.", "Bad IP Address", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ShowError("Client Error in mdiMain:ProcessCommandLineArgs - There was an error connecting to the server.", ex)
            End If
        Finally
            GarreFenDlg.LogMessage("Leaving ProcessCommandLineArgs.")
        End Try
    End Sub

    ''' <summary>
    ''' Errors here are shown and not rethrown, so the caller continues after a failed shutdown.
    ''' </summary>
    Private Sub UserCancelledSignOn()
        Try
            GarreFenDlg.LogMessage("UserCancelledSignOn")
            SetConnectedState(False) 'Disconnects from the sql db
            CloseSqlDb_ShutdownDeliveryAndMenuChannels_ThenShutdownTheTunnel()
        Catch ex As Exception
            ShowError("An error occurred cancelling user signon.", ex)
        End Try
    End Sub

#End Region
End Class
