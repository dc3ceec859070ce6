' Part of the main MDI form: it turns typed commands into menu option requests for the AMS server,
' switches the form and its child windows in and out of full screen, and looks for this session's
' run folder. ProcessPossibleMenuOptCommand resolves typed text against tvMenu through a chain of
' FindNode calls and passes each resolved option, with its arguments and any "+" prefix, to
' SendMenuOptRequestToServer. That method records the request in mRequestedAndRunningMenuOpts
' under a counter token and then sends it. Throughout, the code reads mFoundMenuOpt and then
' mCrntNode after each FindNode call, so the order of those calls matters. MaxOn keeps the window
' state and bounds in mNonMeMax* fields, and MaxOff restores them, so MaxOff depends on an earlier
' MaxOn.
#Region "Imports"

Imports System.Windows.Forms
Imports System.Resources
Imports System.Net.IPAddress
Imports Microsoft.VisualBasic.FileIO
Imports System.Net.Sockets
Imports System.Globalization.CultureInfo
Imports System.Data
Imports Draderex.Utils
Imports System.IO
Imports System.Math
Imports System.Environment
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop  'word
Imports Microsoft.Win32
Imports TelvaRen
Imports IMainInterface
Imports DalraNex.BelreLin
Imports SoltaVel
Imports System.Xml.Serialization
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Serialization
Imports System.Drawing.Imaging
Imports DevExpress.XtraBars
Imports C1.Win.C1Command
Imports C1.C1Excel
Imports SyyTunlc
Imports Syytunlc.AmsPlugin
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports System.Drawing
Imports System.Linq
Imports DevExpress.XtraEditors
Imports System.Drawing.Printing.PrintDocument

#End Region

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

#Region "Private member variables"


#End Region

#Region "Public member variables"

#End Region

#Region "Private Constants and Variables"


#End Region


#Region "Function(s)"

    ''' <summary>
    ''' Returns the full path of the first subfolder of the run folder whose name matches this user,
    ''' this company and the session start time. If the run folder exists but no subfolder matches,
    ''' the run folder path itself is returned. If neither candidate run folder exists, the result
    ''' is Nothing.
    ''' </summary>
    Private Function TryToFindSessionFolderOnServer() As String
        ' The T: path is tried first and the C: path second.
        TryToFindSessionFolderOnServer = "T:\AmsServer\V1\Q\Run"

        If Not Directory.Exists(TryToFindSessionFolderOnServer) Then
            TryToFindSessionFolderOnServer = "C:\AmsServer\V1\Q\Run"
            If Not Directory.Exists(TryToFindSessionFolderOnServer) Then TryToFindSessionFolderOnServer = Nothing
        End If

        ' Only the folder that was found is scanned, and only its direct subfolders.
        If TryToFindSessionFolderOnServer IsNot Nothing Then
            Dim oDir As New IO.DirectoryInfo(TryToFindSessionFolderOnServer)
            Dim subDirs() As IO.DirectoryInfo = oDir.GetDirectories

            For Each sessDir As IO.DirectoryInfo In subDirs
                ' A matching name has five "_" parts: an S prefix, the user, the company, a
                ' six-digit date part and a six-digit time part. Each of the last two parts must
                ' be at least six characters long, or Substring throws.
                Dim DirNameSplit() As String = sessDir.Name.Split("_"c)

                If DirNameSplit.Length = 5 Then
                    If DirNameSplit(0).StartsWith("S") Then
                        ' The user and company are compared with their uppercased values, so these
                        ' parts of the folder name must be in upper case to match.
                        If DirNameSplit(1) = oConn.UserID.ToUpper Then
                            If DirNameSplit(2) = oConn.Company.ToUpper Then
                                Dim SessionDate As Date
                                ' The date part is rearranged as chars 2-3 / 4-5 / 0-1, and the
                                ' time part as 0-1 : 2-3 : 4-5. For example, "240315" and "143005"
                                ' become "03/15/24 14:30:05". That string is then converted to
                                ' Date using the current culture.
                                SessionDate = DirNameSplit(3).Substring(2, 2) & "/" & DirNameSplit(3).Substring(4, 2) & "/" & DirNameSplit(3).Substring(0, 2) & " " & DirNameSplit(4).Substring(0, 2) & ":" & DirNameSplit(4).Substring(2, 2) & ":" & DirNameSplit(4).Substring(4, 2)

                                Dim DiffTimeSpan As TimeSpan = SessionDate.Subtract(mSessionStartDateTime)

                                ' Abs lets the folder time fall up to 15 seconds before or after
                                ' mSessionStartDateTime. The first match in GetDirectories order
                                ' wins.
                                If Abs(DiffTimeSpan.TotalSeconds) < 15 Then
                                    TryToFindSessionFolderOnServer = sessDir.FullName
                                    Exit Function
                                End If
                            End If
                        End If

                    End If
                End If
            Next
        End If
    End Function


    Private Sub ProcessPossibleMenuOptCommand(ByVal CommandLine As String, ByVal Command As String, ByVal args As String)
        '*******************************************************************************
        ' Name         :  Sub - ProcessPossibleMenuOptCommand
        '
        ' Inputs       :  CommandLine, Command, args
        '
        ' Outputs      :  None
        '
        ' Purpose      :  Checks the passed argument to see if it is a menu option
        '                 and if it is should attempt to start it.
        '
        '--------------------------------------
        ' Modification history:
        '
        ' Date       By      Reason
        ' 02/17/13       Corrected logic that check for + runs the additional instance.
        ' 11/17/14          modify find node to go down under the current node and first
        '*******************************************************************************

        Dim RunAdditionalInstance As Boolean
        ' Starts empty, and holds the resolved option plus args just before each send.
        Dim MenuOptPlusArgs As String = ""
        Dim CmdParts() As String
        Dim FindMenuOpt As String
        Dim PlusStr As String
        Dim MenuOptCount As Integer

        ' A bare "+" has no option to duplicate, so the user is told what to type and nothing is
        ' sent.
        If Command.Trim = "+" Then
            XtraMessageBox.Show(Me, "Follow the + with a menu option you wish to run an additional instance of.")
            Exit Sub
        End If

        PlusStr = ""

        ' The "+" is stripped for the lookups and kept in PlusStr, which is put back in front of
        ' every send so SendMenuOptRequestToServer still opens a new instance.
        If Command.StartsWith("+") Then
            RunAdditionalInstance = True
            PlusStr = "+"
            Command = Command.Substring(1)
        End If

        ' Command is split at periods. Input with more than one period, such as "A.B.C", is
        ' rejected below, so at most two parts go on.
        CmdParts = Command.Split("."c)

        If CmdParts.Length > 2 Then
            XtraMessageBox.Show(Me, Command & " is not a valid command or menu option because it contains more than one period.", "Not a valid command", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        ElseIf Not RunAdditionalInstance AndAlso IsMenuOptionLoaded_BringItForward(Command) Then
            ' Without "+", an option that is already loaded is brought forward instead, and the
            ' pending type-ahead is cleared.
            ResetTypeAhead()  'Don't start a 2nd instance (or beep)
            Exit Sub
        End If

        ' The description is cleared before the lookup starts.
        mMenuOptDescription = Nothing

        ' Highlighting is reset in the tree view or the flat menu, whichever is in use, before the
        ' search.
        If Not mFlatMenu Then
            'reset the highlighting on all nodes
            ' Set Colors back to how they were when returning from being inactive.
            HighlightMenuOptNode(tvMenu.Nodes, Nothing)  ' Reset TreeView Node colors because inactive.
            HighlightParentNode()
        Else  'mFlatMenu is true
            HighlightFlatMenuNodes(Nothing)
        End If

        'Verify that this is a valid Menu Option by looking it up in Tree!
        'Note: the following reverses the order of looking for the menu option just in case the user included a < period>
        '      and then the program name rather than vice versa. Also to see if the name without the period can also be 
        '      found.
        If mFlatMenu Then
            ' In the flat menu, the first top-level node whose text starts with the first part is
            ' taken, and the MenuOption stored in its tag is sent.
            For MenuOptCount = 0 To tvMenu.Nodes.Count - 1
                If tvMenu.Nodes(MenuOptCount).Text.StartsWith(CmdParts(0)) Then
                    'found it

                    MenuOptPlusArgs = CType(tvMenu.Nodes(MenuOptCount).Tag, TreeNodeTag).MenuOption
                    SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                    Exit Sub

                End If
            Next  ' Check next menu opt
        End If

        ' The tree search begins at the currently selected node. The other branch searches from
        ' the roots.
        If mCrntNode IsNot Nothing And Not mFlatMenu Then
            Dim RequestedCurrentMenuOptTreeNodeTag As TreeNodeTag = CType(mCrntNode.Tag, TreeNodeTag)

            mFoundMenuOpt = False
            ' If the selected node is a leaf whose option contains a period, that option is
            ' runnable on its own, and it is sent with args whatever was typed. For example, with
            ' leaf "AB.CD" selected, typing "X" sends "AB.CD" plus args.
            If mCrntNode.GetNodeCount(True) = 0 And RequestedCurrentMenuOptTreeNodeTag.MenuOption.LastIndexOf(".") > -1 Then
                CmdParts(0) = RequestedCurrentMenuOptTreeNodeTag.MenuOption
                MenuOptPlusArgs = CmdParts(0) & args
                SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                Exit Sub
            Else
                ' Find starting at the currently selected node and searching down the path
                FindNode(CmdParts(0), mCrntNode.Nodes)
            End If

            ' After a match, mCrntNode is the matched node, so the second part is searched under
            ' it.
            If mFoundMenuOpt Then  'found node CmdParse(0)
                If CmdParts.Length > 1 Then
                    ' found node CmdParse(0) but there is another part command to find
                    mFoundMenuOpt = False
                    FindNode(CmdParts(1), mCrntNode.Nodes)
                    If mFoundMenuOpt Then  'we are at the end
                        If CmdParts.Length > 2 Then
                            ' found node CmdParse(1) but there is another part command to find
                            mFoundMenuOpt = False
                            FindNode(CmdParts(2), mCrntNode.Nodes)
                        End If
                    End If
                End If
            Else  'did not fined node CmdParse(0)
                ' For two parts, such as typed "CD.AB", the lookup order is: "ABCD" under the
                ' current node, "CDAB" in the whole tree, "ABCD" in the whole tree, then "CD.AB"
                ' and finally "AB.CD" in the whole tree. Only the two dotted forms send a request
                ' from here.
                If CmdParts.Length > 1 Then
                    FindMenuOpt = CmdParts(1) & CmdParts(0)
                    FindNode(FindMenuOpt, mCrntNode.Nodes)
                    If Not mFoundMenuOpt Then
                        'did not find CmdParts(1) & CmdParts(0) within the current node tree???????????????????????????????????
                        ' Try without the the current path.
                        FindNode(CmdParts(0) & CmdParts(1), tvMenu.Nodes)
                        If Not mFoundMenuOpt Then
                            'if not found try with .
                            FindNode(FindMenuOpt, tvMenu.Nodes)
                            If Not mFoundMenuOpt Then
                                FindMenuOpt = CmdParts(0) & "." & CmdParts(1)
                                FindNode(FindMenuOpt, tvMenu.Nodes)
                                If mFoundMenuOpt Then
                                    ' After FindNode succeeds, mCrntNode is the matched node, so
                                    ' its tag decides whether the option is disabled.
                                    If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                        XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Else
                                        MenuOptPlusArgs = FindMenuOpt & args
                                        SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                    End If
                                Else  'Give up but try the reverse?
                                    FindMenuOpt = CmdParts(1) & "." & CmdParts(0)
                                    FindNode(FindMenuOpt, tvMenu.Nodes)
                                    If mFoundMenuOpt Then
                                        If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                            XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Else
                                            MenuOptPlusArgs = FindMenuOpt & args
                                            SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' For one part, the selected node's option is used as a prefix. With option
                    ' "AB" and typed "CD", the lookup tries "ABCD" and then "AB.CD" under the
                    ' current node, then "CD" and then "AB.CD" in the whole tree.
                    FindNode(RequestedCurrentMenuOptTreeNodeTag.MenuOption & CmdParts(0), mCrntNode.Nodes)
                    If Not mFoundMenuOpt Then
                        FindNode(RequestedCurrentMenuOptTreeNodeTag.MenuOption & "." & CmdParts(0), mCrntNode.Nodes)
                        If mFoundMenuOpt Then
                            ' The loaded check at the top used only the typed text, so it is
                            ' repeated here with the full dotted name before a new instance is
                            ' started.
                            CommandLine = RequestedCurrentMenuOptTreeNodeTag.MenuOption & "." & CmdParts(0)
                            'maybe running another copy
                            If RunAdditionalInstance OrElse Not IsMenuOptionLoaded_BringItForward(CommandLine) Then
                                If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                    XtraMessageBox.Show(Me, "This Menu Option '" & CommandLine & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Else
                                    MenuOptPlusArgs = CommandLine & args
                                    SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                End If
                            End If
                        Else
                            ' Nothing matched under the current node, so the search moves to the
                            ' whole tree.
                            FindNode(CmdParts(0), tvMenu.Nodes)
                            If Not mFoundMenuOpt Then
                                FindNode(RequestedCurrentMenuOptTreeNodeTag.MenuOption & "." & CmdParts(0), tvMenu.Nodes)
                                If mFoundMenuOpt Then
                                    CommandLine = RequestedCurrentMenuOptTreeNodeTag.MenuOption & "." & CmdParts(0)
                                    If RunAdditionalInstance OrElse Not IsMenuOptionLoaded_BringItForward(CommandLine) Then
                                        If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                            XtraMessageBox.Show(Me, "This Menu Option '" & CommandLine & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Else
                                            MenuOptPlusArgs = CommandLine & args
                                            SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' With no current node, or when the flat menu found no match, the first part has to be
            ' a root-level prefix.
            mFoundMenuOpt = False
            FindNode(CmdParts(0), tvMenu.Nodes)  '###CHG changed from mCrntNode.Nodes.  Should find base nodes and only base nodes!
            If mFoundMenuOpt Then 'prefix

                If CmdParts.Length > 1 Then
                    mFoundMenuOpt = False
                    ' After the prefix matched, mCrntNode is the prefix node, so the second part
                    ' is searched among its children.
                    FindNode(CmdParts(1), mCrntNode.Nodes)

                    If mFoundMenuOpt Then
                        'cmd opt
                        If CmdParts.Length > 2 Then
                            mFoundMenuOpt = False
                            FindNode(CmdParts(2), mCrntNode.Nodes)
                        End If
                    Else
                        ' If the second part is not a child of the prefix, "AB.CD" and then "ABCD"
                        ' are tried across the whole tree.
                        FindMenuOpt = CmdParts(0) & "." & CmdParts(1)
                        FindNode(FindMenuOpt, tvMenu.Nodes)
                        If mFoundMenuOpt Then
                            If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                MenuOptPlusArgs = FindMenuOpt & args
                                SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                            End If
                        Else
                            FindMenuOpt = CmdParts(0) & CmdParts(1)
                            FindNode(FindMenuOpt, tvMenu.Nodes)
                            If mFoundMenuOpt Then
                                If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                    XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Else
                                    MenuOptPlusArgs = FindMenuOpt & args
                                    SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                End If
                            End If
                        End If
                    End If
                    'CmdParts(0) : prefix found
                End If
            Else
                ' The prefix was not found. For "CD.AB", the lookup tries "ABCD", then "CD.AB",
                ' then "AB.CD", and only the dotted forms send a request.
                If CmdParts.Length > 1 Then
                    FindMenuOpt = CmdParts(1) & CmdParts(0)
                    FindNode(FindMenuOpt, tvMenu.Nodes)
                    If Not mFoundMenuOpt Then
                        FindMenuOpt = CmdParts(0) & "." & CmdParts(1)
                        FindNode(FindMenuOpt, tvMenu.Nodes)
                        If mFoundMenuOpt Then
                            If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                MenuOptPlusArgs = FindMenuOpt & args
                                SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                            End If
                        Else
                            FindMenuOpt = CmdParts(1) & "." & CmdParts(0)
                            FindNode(FindMenuOpt, tvMenu.Nodes)
                            If mFoundMenuOpt Then
                                If CType(mCrntNode.Tag, TreeNodeTag).NodeDisabled Then
                                    XtraMessageBox.Show(Me, "This Menu Option '" & FindMenuOpt & "' is currently unavailable.", "Disabled Menu Option", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Else
                                    MenuOptPlusArgs = FindMenuOpt & args
                                    SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Text that no lookup resolved is sent as typed, with "+" restored and args appended, and
        ' the server handles it.
        If Not mFoundMenuOpt Then
            'If this is not a menu option, treat the rest of the line as arguments to a menu option
            MenuOptPlusArgs = Command & args
            SendMenuOptRequestToServer(PlusStr & MenuOptPlusArgs)  'SendMenuOpt to Server
        End If

        ' This flag is set on every path that reaches here, whether or not a request was sent.
        mRunFromCommandLine = True
    End Sub

#End Region

#Region "Subroutine(s)"

    ''' <summary>
    ''' The current setting is read from cUtils.AutoFullScreen and then switched to the other state.
    ''' </summary>
    Private Sub ToggleAutoFullScreen()
        If cUtils.AutoFullScreen Then
            AutoFullScreenOff()
        Else
            AutoFullScreenOn()
        End If
    End Sub

    Private Sub AutoFullScreenOn()
        Try
            ' Floating children are snapped back in first, so at most the active child ends up
            ' full screen.
            AutoFullScreenOff()

            If Me.ActiveMdiChild IsNot Nothing Then
                ' The cast throws if the active child is not an TelvaRenMDIChildForm. The
                ' exception is caught below and shown, and AutoFullScreen is then left False.
                FullScreenTheForm(CType(Me.ActiveMdiChild, TelvaRenMDIChildForm))
            End If
            cUtils.AutoFullScreen = True

        Catch ex As Exception
            ShowError("Client Error in mdiMain:AutoFullScreenOn", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Children are snapped in before the flag is cleared.
    ''' </summary>
    Private Sub AutoFullScreenOff()
        SnapInAllChildren()
        cUtils.AutoFullScreen = False
    End Sub

    Private Sub SnapInAllChildren()
        Try
            ' Forms are gathered from both the docked and the floating TabView documents into a
            ' separate list, and the un-full-screen step runs over that list rather than over the
            ' TabView collections.
            Dim childriten As New List(Of MdiChildModalForm)
            Dim frm As MdiChildModalForm

            For Each item As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document In Me.TabView.Documents
                If TypeOf item.Control Is MdiChildModalForm Then
                    frm = CType(item.Control, MdiChildModalForm)
                    childriten.Add(frm)
                End If
            Next

            For Each item As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document In Me.TabView.FloatDocuments
                If TypeOf item.Control Is MdiChildModalForm Then
                    frm = CType(item.Control, MdiChildModalForm)
                    childriten.Add(frm)
                End If
            Next

            For Each child As MdiChildModalForm In childriten
                ' Only children with no MdiParent are treated as full-screened and restored.
                If child.MdiParent Is Nothing Then
                    UnFullScreenTheForm(child)
                End If
            Next

        Catch ex As Exception
            ShowError("Client Error in mdiMain:SnapInAllChildren", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A border style of None is treated as meaning the main form is in full screen.
    ''' </summary>
    Private Sub ToggleMax()
        If FormBorderStyle = FormBorderStyle.None Then  'assume we are full screen?
            MaxOff()
        Else
            MaxOn()
        End If
    End Sub


    Private Sub MaxOn()
        Try
            ' The guard stops a second MaxOn from overwriting the saved state with full-screen
            ' values.
            If FormBorderStyle <> FormBorderStyle.None Then

                ' The window state is saved before it is forced to Normal, so MaxOff can maximize
                ' the form again.
                mNonMeMaxWindowState = Me.WindowState
                ' The form stays hidden while its border and bounds change, and is shown again at
                ' the end.
                Visible = False

                ' Test for different/unknown FormBorderStyles here and set accordingly 
                If Me.WindowState() = System.Windows.Forms.FormWindowState.Maximized Then
                    Me.WindowState() = System.Windows.Forms.FormWindowState.Normal
                End If

                ' Saved after leaving Maximized, so these are the normal bounds that MaxOff puts
                ' back.
                mNonMeMaxBounds = Me.Bounds

                ' Save the current screen
                Me.FormBorderStyle() = Windows.Forms.FormBorderStyle.None

                ' Half of the width and height, taken as a client point, gives roughly the form's
                ' centre on screen. For a 1200x800 form that point is (600,400), and
                ' Screen.GetBounds picks the monitor that contains it.
                Dim fSize As Point
                Dim bRect As Rectangle = Me.Bounds
                fSize.X = CInt((bRect.Right - bRect.Left) / 2)
                fSize.Y = CInt((bRect.Bottom - bRect.Top) / 2)

                Dim sLoc As Point = Me.PointToScreen(fSize)

                Dim currScreen As Rectangle
                currScreen = Screen.GetBounds(sLoc)

                ' GetBounds gives the whole monitor area, not the working area.
                Me.Bounds = currScreen

                ' The toolbar button and the View menu item are switched to their exit state. The
                ' spaces in the menu text line up the F11 hint.
                tsbFullScreen.Image = Draderex.Utils.My.Resources.Icons.un_full_screen
                tsbFullScreen.Checked = True
                tsbFullScreen.Text = "Exit full Screen"

                tsmiViewFullScreen.Image = Draderex.Utils.My.Resources.Icons.un_full_screen
                tsmiViewFullScreen.Text = "Exit full Screen                                 F11"

                Visible = True
            End If
        Catch ex As Exception
            ShowError("Client Error in mdiMain:MaxOn", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The sizable border goes back first, then the saved bounds, then the saved window state. A
    ''' saved Maximized state is therefore applied on top of the restored normal bounds.
    ''' </summary>
    Private Sub MaxOff()
        Try
            If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None Then
                Visible = False

                Me.FormBorderStyle() = System.Windows.Forms.FormBorderStyle.Sizable

                Me.Bounds = mNonMeMaxBounds

                Me.WindowState = mNonMeMaxWindowState
                tsbFullScreen.Image = Draderex.Utils.My.Resources.Icons.fullscreen
                tsbFullScreen.Checked = False
                tsbFullScreen.Text = "Full Screen"

                tsmiViewFullScreen.Image = Draderex.Utils.My.Resources.Icons.fullscreen
                tsmiViewFullScreen.Text = "Full Screen                                      F11"

                Visible = True
            End If

        Catch ex As Exception
            ShowError("Client Error in mdiMain:MaxOff", ex)
        End Try

    End Sub

    ''' <summary>
    ''' MsgStr starts as Nothing, and VB concatenation treats it as empty. The box appears only if
    ''' there is at least one MDI child or owned form.
    ''' </summary>
    Private Sub ShowMdiChildrenInfo()
        Try
            Dim MsgStr As String
            Dim child As Form

            For Each child In Me.MdiChildren
                MsgStr += "MDI Child=" & child.Text & ", Left: " & child.Left & ", Top: " & child.Top & ", Width: " & child.Width & ", Height: " & child.Height & ", Visible: " & child.Visible & vbNewLine
            Next

            For Each child In Me.OwnedForms
                MsgStr += "Owned=" & child.Text & ", Left: " & child.Left & ", Top: " & child.Top & ", Width: " & child.Width & ", Height: " & child.Height & ", Visible: " & child.Visible & vbNewLine
            Next

            If MsgStr IsNot Nothing Then
                XtraMessageBox.Show(Me, MsgStr, "MdiChildren Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ShowMdiChildrenCoords.", ex)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Every path that starts an option ends here. The request is sent only after all of these
    ''' checks pass: non-blank text, the resource check, menu restriction, connection, and no
    ''' duplicate unless "+" is used.
    ''' </summary>
    Private Sub SendMenuOptRequestToServer(ByVal menuOption As String)
        '*******************************************************************************
        ' Name         :  Sub - SendMenuOptRequestToServer
        '
        ' Inputs       :  MenuOption - The Menu Option to find and start.
        '                 
        ' Outputs      :  None
        '
        ' Purpose      :  Start a new instance of the specified Menu Option.
        '
        '*******************************************************************************
        Dim menuOptionToSendToServer As String
        Dim MenuOptPlusArgs() As String
        Dim RunAdditionalInstance As Boolean
        Dim ByteConvOut As ByteConvOut
        Dim ctr As Integer
        Dim requestedAndRunningMenuOptsInfo As RequestedAndRunningMenuOptsInfo
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:SendMenuOptRequestToServer")

            ' Blank or whitespace-only text is ignored without a message.
            If menuOption.Trim.Length = 0 Then
                Exit Sub
            End If

            Call HideKeyboard()

            ' A True result from the resource check stops the request.
            If CheckGDIAndUserResources() Then
                Exit Sub
            End If

            ' The text is split on spaces: the first token is the option and the rest are
            ' arguments. For example, "+AB.CD X Y" becomes "+AB.CD", "X", "Y".
            MenuOptPlusArgs = menuOption.Split(" "c)

            ' In restricted mode, the option without its "+" must exist in tvMenu, or access is
            ' refused.
            If mRestrictToMenu Then

                mFoundMenuOpt = False
                FindNode(If(MenuOptPlusArgs(0).StartsWith("+"), MenuOptPlusArgs(0).Substring(1), MenuOptPlusArgs(0)), tvMenu.Nodes)
                If mFoundMenuOpt = False Then
                    XtraMessageBox.Show(Me, "You are not currently authorized to run the Menu Option '" & MenuOptPlusArgs(0) & "'.", "Menu Option Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If

            ' A disconnected client shows a task-modal box and sends nothing.
            If mUserDisconnected Then
                Dim oMsgBox As New amsMessageBox
                oMsgBox.MsgBox(Me.Handle.ToInt32, "You are not currently connected to the AMS Server. Please connect and try again.", "Not Connected!", draderexMessageBox.mbFlags.TASKMODAL)

                Exit Sub
            End If

            ByteConvOut = New Draderex.Utils.ByteConvOut
            requestedAndRunningMenuOptsInfo = New RequestedAndRunningMenuOptsInfo

            ByteConvOut.TraceEnabled = traceApp

            ' A leading space makes the first token empty, and the request is then dropped.
            If MenuOptPlusArgs.Length = 0 OrElse _
               MenuOptPlusArgs(0).Length = 0 Then

                Exit Sub
            End If

            ' Both branches fill the record in the same way. They differ only in whether the "+"
            ' is stripped and additional-instance mode is set.
            If MenuOptPlusArgs(0).Substring(0, 1) = "+" Then
                RunAdditionalInstance = True
                MenuOptPlusArgs(0) = MenuOptPlusArgs(0).Substring(1)

                With requestedAndRunningMenuOptsInfo
                    .MenuOption = MenuOptPlusArgs(0)
                    .Token = mCrntClientForServerProcessCounter
                    .PortNumber = ""
                End With
            Else
                RunAdditionalInstance = False
                With requestedAndRunningMenuOptsInfo
                    .MenuOption = MenuOptPlusArgs(0)
                    .Token = mCrntClientForServerProcessCounter
                    .PortNumber = ""
                End With
            End If

            ' Without "+", a matching entry in the requested-and-running list is logged and the
            ' request is dropped.
            If RunAdditionalInstance = False Then

                For Each MenuOptInfo As RequestedAndRunningMenuOptsInfo In mRequestedAndRunningMenuOpts
                    If MenuOptInfo.MenuOption = menuOption Then
                        GarreFenDlg.LogMessage("In SendMenuOptRequestToServer for " & requestedAndRunningMenuOptsInfo.MenuOption & " but that menu option is already running or starting.")

                        Exit Sub
                    End If
                Next
            End If

            ' The start time and a timed event name are recorded with the request.
            requestedAndRunningMenuOptsInfo.TimeStarted = cUtils.GetDateTime
            requestedAndRunningMenuOptsInfo.TimedEvent.StartTime = requestedAndRunningMenuOptsInfo.TimeStarted
            requestedAndRunningMenuOptsInfo.TimedEvent.EventName = "Started " & requestedAndRunningMenuOptsInfo.MenuOption

            ' The request is listed before it is sent, so a repeat request arriving while it
            ' starts is caught by the duplicate check above.
            mRequestedAndRunningMenuOpts.Add(requestedAndRunningMenuOptsInfo)

            ' The counter is wrapped in FIELD_SEP separators and put after the option name. It
            ' carries the same number stored in Token above. For counter 7 and "AB.CD X Y" the
            ' first token becomes "AB.CD" & FIELD_SEP & "7" & FIELD_SEP.
            MenuOptPlusArgs(0) &= FIELD_SEP & CStr(mCrntClientForServerProcessCounter) & FIELD_SEP
            ' The counter is raised after use, so each request carries a token no other request
            ' has.
            mCrntClientForServerProcessCounter += 1
            ' The last request is kept with its separators and token attached.
            mLastMenuOptRequested = MenuOptPlusArgs(0)

            ' Tokens are joined with Chr(0), with none after the last. For example, "AB.CD" &
            ' FIELD_SEP & "7" & FIELD_SEP & Chr(0) & "X" & Chr(0) & "Y".
            For ctr = 0 To MenuOptPlusArgs.Length - 1
                If ctr = MenuOptPlusArgs.Length - 1 Then
                    menuOptionToSendToServer &= MenuOptPlusArgs(ctr)
                Else
                    menuOptionToSendToServer &= MenuOptPlusArgs(ctr) & Chr(0)
                End If
            Next

            GarreFenDlg.LogMessage("***MenuRet - " & menuOptionToSendToServer)
            ' The message is "MenuRet", then Chr(255), then the joined tokens, converted by
            ' ProcessBytes before SendBytesToServer.
            SendBytesToServer(ByteConvOut.ProcessBytes("MenuRet" & Chr(255) & menuOptionToSendToServer, "N"))

            ByteConvOut = Nothing

            ' The type-ahead queue starts only after the request has gone out.
            mTypeAhead.StartQueue()

            ShowPleaseWaitFormForStartingClientForServerProcessIfNeeded()
        Catch ex As Exception
            ShowError("Client Error in mdiMain:SendMenuOptRequestToServer", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:SendMenuOptRequestToServer")
        End Try
    End Sub

#End Region

End Class
