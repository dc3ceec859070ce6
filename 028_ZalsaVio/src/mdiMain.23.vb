Option Strict Off
Option Explicit On


Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Report
Imports System.Net.Mail
Imports System.Threading
Imports System.Data.OleDb
Imports System.Management
Imports System.IO
Imports DevComponents.DotNetBar
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports FenvoZa.Messaging

Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    'a private flag or enumeration to share the state of progress bar visisble or
    'invisible, also the % complete or bytes downloaded could be stored if needed as well

    ''' <summary>
    ''' Adds one module node to the menu tree, using the level of the previous node to choose its
    ''' parent. lastLevel and lastNodeAdded carry state between calls, so tags must arrive in tree
    ''' order, each parent before its children.
    ''' </summary>
    Private Sub LoadTreeNode(ByVal oTagStuff As Draderex.Utils.TreeNodeTag, ByVal tv As TreeView, ByRef lastLevel As Integer, ByRef lastNodeAdded As TreeNode)

        'This method adds tree node's utilizing the new TreeNodeTag class
        'to the Modules Treeview

        Dim MenuText As String
        Dim tvn As TreeNode
        Dim tvnParent As TreeNode
        Dim n As Integer
        ' A period at index 0 or 1 is not a child separator. For "A1.Print", pos is 2 and the text
        ' becomes "Print". For ".Print", the whole option is kept.
        Dim pos As Integer = oTagStuff.MenuOption.IndexOf(".")
        'First, check if this node is a child, if so set the menutext to what follows
        'the period
        If pos > 1 Then
            MenuText = oTagStuff.MenuOption.Substring(pos + 1)
        Else
            MenuText = oTagStuff.MenuOption
        End If
        tvn = New TreeNode 'define a new tvn node

        With tvn
            ' Chr(149) is the bullet shown between the menu text and the module description.
            .Text = MenuText & " " & Chr(149) & " " & oTagStuff.ModDescription 'Set the Menu Text and ModDescription
            .Tag = oTagStuff 'set the tag of the node to the TreeNodeTag class
            If oTagStuff.NodeDisabled Then
                .ForeColor = SystemColors.GrayText
            End If
            If tv.Nodes.Count > 0 Then 'if greater than zero nodes exist
                ' A level deeper by any amount, such as 1 to 3, still attaches only one level
                ' down, under the last node added.
                If oTagStuff.LevelID > lastLevel Then    'and the current tag level is greater than the lastLevel processed then
                    lastNodeAdded.Nodes.Add(tvn) 'add a child tree node of the previously defined tvn node
                ElseIf oTagStuff.LevelID < lastLevel Then 'if the current level is less than the last level processed then
                    tvnParent = lastNodeAdded
                    ' The loop climbs lastLevel - LevelID + 1 parents. With lastLevel 3 and
                    ' LevelID 1, it climbs from the level-3 node three times. The node then goes
                    ' under the node found there, or at the top when the climb ends on Nothing.
                    For n = lastLevel To oTagStuff.LevelID Step -1 'find the correct parent node
                        tvnParent = tvnParent.Parent
                    Next
                    If tvnParent Is Nothing Then 'add this node to the last parent tree node of the top level node in the tree
                        tv.Nodes.Add(tvn)
                    Else
                        tvnParent.Nodes.Add(tvn)
                    End If
                ElseIf oTagStuff.LevelID = lastLevel Then 'if the current level is equal to the last level processed then
                    If Not lastNodeAdded.Parent Is Nothing Then
                        lastNodeAdded.Parent.Nodes.Add(tvn) 'add a new node to the lastNode's parent
                    Else
                        tv.Nodes.Add(tvn) 'add a new node as the last parent
                    End If
                End If
            Else 'otherwise, no nodes exist in the treeview yet
                tv.Nodes.Add(tvn) 'so add the first parent tree node
            End If
            lastNodeAdded = tvn 'now set the previously added node to the newly added node
            ' Any level change after the first call clears mFlatMenu. The lastLevel > -1 test lets
            ' a caller pass -1 on the first call so the first node never counts.
            If lastLevel > -1 And lastLevel <> oTagStuff.LevelID Then modMain.mFlatMenu = False

            lastLevel = oTagStuff.LevelID
        End With

        tvn = Nothing
        oTagStuff = Nothing


    End Sub

    ''' <summary>
    ''' Returns Nothing when the option has no hash entry. It also returns Nothing after showing the
    ''' error dialog, for example when mMenuHash is Nothing.
    ''' </summary>
    Public Function FindMenuOptionModDescription(ByVal MenuOption As String) As String
        Try
            'does the hash table contain this menu option
            If mMenuHash.ContainsKey(MenuOption) = True Then
                FindMenuOptionModDescription = mMenuHash.Item(MenuOption).ToString
            Else
                'there is no hash key for this menu option
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindMenuOptionModDescription.", ex)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Params arrive as strings: (1) total size, (2) bytes so far, (3) status. Non-numeric sizes
    ''' throw and end up in the catch below.
    ''' </summary>
    Private Sub ProgressBar(ByVal Params() As String)

        Try
            Dim lngPercentage As Integer
            Dim lngFileSize As Integer
            Dim strStatus As String
            'params(0)=TotalFileBytes(if passed by the virus scanning dll.. which it isn't right now..
            'params(1)=total file size
            'params(2)=BytesSoFar
            'params(3)=status
            'For 0, an as-complete without knowing the total size.. maybe a continuously rotating bar graph
            Dim BC As Draderex.Utils.ByteConvOut
            ' With fewer than 4 params, lngFileSize stays 0 and the bar is reset with Maximum 0.
            ' mProgressBytesSoFar is set back to 0.
            If Params.Length >= 4 Then
                lngFileSize = Convert.ToInt32(Params(1))
                mProgressBytesSoFar = Convert.ToInt32(Params(2))
                strStatus = Params(3) 'Right now you can't get statuses from the packaged file
            Else
                mProgressBytesSoFar = 0
            End If

            If Not mFrmConnecting.ProgressBar.Visible Then
                'Progress bar hasn't been displayed yet, initialize it
                UpdateConnectingStatus("Receiving AMS Client software updates from server.")
                mFrmConnecting.ProgressBar.Visible = True
            End If

            With mFrmConnecting.ProgressBar
                .Minimum = 0
                .Maximum = lngFileSize
                .Value = mProgressBytesSoFar
                .Refresh()
                ' The 100 ms pause keeps the full bar on screen briefly before it is reset and
                ' hidden for the next file.
                If .Value = .Maximum Then
                    System.Threading.Thread.Sleep(100)
                    .Value = 0
                    .Hide()
                Else
                    .Show()
                End If
            End With

            ' On cancel, "Cancel" is sent on both the channel and the delivery comm before the
            ' session is ended.
            If mFrmConnecting.Cancelled Then
                'send abort transmission data back through line
                BC = New Draderex.Utils.ByteConvOut
                BC.TraceEnabled = traceApp
                Dim serverBytes() As Byte = BC.ProcessBytes("Cancel", "N")
                Me.DeliveryChannel.SendBytesToChannel(serverBytes)
                SendBytesToDeliveryComm(serverBytes)
                KillSession()
            End If
        Catch ex As Exception
            ShowError("An error occurred updating a progress bar.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' cmdParams: (2) "Y" if the client asked to open the item, (3) total length, (4) bytes so far,
    ''' (5) packet size, and (6) one leading character followed by a number. (7) holds records
    ''' ending in Chr(&amp;H1E), each made of fields ending in Chr(&amp;H1C).
    ''' </summary>
    Private Sub ProcessServersDeliveryPutRowsCommand(ByVal cmdParams() As String)

        Dim lTimeStart As Long

        Dim incomingFileName As String = ""

        Dim isOpenFile As Boolean 'is this delivery from the server being auto opened because the client originally requested it
        Dim inboxGrid As DeliveryGrid
        Dim grid As DeliveryGrid
        Dim gridRowUpdated As Boolean
        Dim ndx As Integer = -1
        Dim ln() As String
        Dim rowstring As String = ""
        Dim rowFieldParts() As String
        Dim strType As String = ""
        Dim strFileName As String = ""
        Dim strViewSw As String = "N"
        Dim strPrintSw As String = "N"
        Dim strMenuOption As String = ""
        Dim strDownloadSw As String = ""
        Dim strFrom As String = ""
        Dim strEmailAddrSendTo As String = ""
        Dim strFaxNumber As String = ""
        Dim strFaxRecipient As String = ""
        Dim strSeqNo As String = "0001"
        Dim strEmailRowText As String = ""
        Dim strServerReceiveTime As String = ""

        Dim W As New Draderex.Utils.Win32
        Try
            ' While disconnected, the whole command is dropped. None of its rows reach any grid
            ' here.
            If mUserDisconnected Then
                'mUserDisconnected is used so that a user can only disconnect one
                'time only. While disconnected, we get all the unhandled messages that
                'are waiting to be delivered to the user's inbox. Put these messages on
                'hold, so that the user doesn't get popped with (a ton of) message popups
                'when they log back onto AMS.
                Exit Sub
            End If
            inboxGrid = Me.grdInbox 'track delivered row in inbox grid

            ' The "Y" comparison ignores case, so "y" also counts.
            If cmdParams(2).ToUpper = "Y" Then
                isOpenFile = True
            Else
                isOpenFile = False
            End If

            Dim totalFileLength As Integer = Convert.ToInt32(cmdParams(3)) 'command line characters
            'can be skipped
            'this sets the progress bar maximum
            Dim tnBytesSoFar As Integer = Convert.ToInt32(cmdParams(4))
            Dim tnPacketSize As Integer = Convert.ToInt32(cmdParams(5))
            ' If (6) is shorter than 2 characters, ndx stays -1 and strFaxNumber stays empty.
            If cmdParams(6).Length >= 2 Then
                strFaxNumber = cmdParams(6).Substring(0, 1)
                ndx = Convert.ToInt32(cmdParams(6).Substring(1))
            End If

            ' Only the trailing separator is removed before the split. For "r1" & Chr(&H1E) & "r2"
            ' & Chr(&H1E), this yields two records, not an empty third.
            If cmdParams(7).EndsWith(Chr(&H1E)) Then
                ln = cmdParams(7).Substring(0, cmdParams(7).Length - 1).Split(Chr(&H1E)) 'split the line back out to records
            End If

            ' A zero total length ends processing after parsing, without touching any grid or
            ' collection.
            If totalFileLength = 0 Then
                Exit Sub
            End If

            Dim i As Integer
            For i = 0 To ln.Length - 1 'for each record in the line
                If ln(i).EndsWith(Chr(&H1C)) Then
                    rowFieldParts = ln(i).Substring(0, ln(i).Length - 1).Split(Chr(&H1C))
                End If
                rowstring = "" 'initialize the variable
                For pos As Integer = 0 To rowFieldParts.Length - 1 'for each field
                    rowstring = rowstring & Chr(34) & rowFieldParts(pos).Trim & Chr(34) & "," 'add a quoted, comma delimeted
                    Select Case pos
                        ' The field variables live outside the record loop. A record with fewer
                        ' fields keeps the previous record's values for the positions it lacks,
                        ' and strSeqNo keeps "0001" until a record supplies field 17.
                        Case 0 : strType = rowFieldParts(pos) 'row record
                        Case 1 : incomingFileName = rowFieldParts(pos)
                        Case 2 : strViewSw = rowFieldParts(pos)
                        Case 3 : strPrintSw = rowFieldParts(pos)
                        Case 4 : strDownloadSw = rowFieldParts(pos)
                        Case 5
                        Case 6

                        Case 7

                        Case 8

                        Case 9

                        Case 10

                        Case 11
                            strMenuOption = rowFieldParts(pos)
                        Case 12
                            strFrom = rowFieldParts(pos)
                        Case 13
                            strEmailAddrSendTo = rowFieldParts(pos)
                        Case 14

                        Case 15
                            strEmailRowText = rowFieldParts(pos)
                        Case 16
                            strServerReceiveTime = rowFieldParts(pos)
                        ' The sequence number is padded with spaces, not zeros, then cut to 4
                        ' characters: "7" becomes "7   " and "12345" becomes "1234". Collection
                        ' lookups below use this padded form.
                        Case 17
                            'Inbox and Outbox seq number's are now written as 4 digit characters.
                            strSeqNo = (rowFieldParts(pos) & "    ").Substring(0, 4)
                        Case 18
                            strFaxRecipient = rowFieldParts(pos)
                    End Select

                Next 'next field

                ErrorLogger("DeliveryPutRows - FileName: " & incomingFileName & ", SeqNo: " & strSeqNo & ", Type: " & strType & ", ViewSw: " & strViewSw & ", PrintSw: " & strPrintSw & ", DownloadSw: " & strDownloadSw & ", MenuOption: " & strMenuOption)

                ' A "Y" download means the file now sits on this workstation. Requested files
                ' update the grid of their page, and everything else updates the inbox. grid is
                ' set only on this path, and the E and F branches below rely on that.
                If strDownloadSw = "Y" Then
                    StatusBarMdiMain1.StatusText = ""
                    'does this row match a file we just requested from the server?
                    If Not mColRequestedFiles.Item(incomingFileName, strSeqNo) Is Nothing Then
                        'find the right grid by using the page name - P x 'Projects', L x 'Logs', C x 'CmCodes' and then update the grid with the file that was just received
                        grid = GetFilesGridFromPageName(mColRequestedFiles.Item(incomingFileName, strSeqNo).GridPageName)
                        If Not grid Is Nothing Then
                            gridRowUpdated = grid.UpdateGridRow(incomingFileName, strSeqNo, mColRequestedFiles) 'the row was delivered to the inbox
                        Else
                            gridRowUpdated = Me.grdInbox.UpdateGridRow(incomingFileName, strSeqNo, mColRequestedFiles) 'the row was delivered to the inbox
                            grid = Me.grdInbox
                        End If


                        ' The popup appears only when this is the single outstanding request and
                        ' it was not meant to auto-open. With several requests it stays silent.
                        If mColRequestedFiles.Count = 1 And mColRequestedFiles.Item(incomingFileName, strSeqNo).OpenFile = False Then
                            'Notify user that their request has been delivered but only if one file was requested
                            '(multiple files requested might spur endless popups if delivered in exact order)
                            XtraMessageBox.Show(Me, "Requested File(s) from the AMS Server have been delivered.", "Requested Files Delivered!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' The flag is set before the check so the timer's next pass performs a
                            ' full scan.
                            mSystemFirstCheckForUnsent = True 'perform a full check at the end of the system timer
                            CheckForUnsentEmailAndFaxes(grid)
                        End If
                    Else
                        'just update the inbox grid, this is file is not being requested from the server
                        gridRowUpdated = Me.grdInbox.UpdateGridRow(incomingFileName, strSeqNo, mColRequestedFiles) 'the row was delivered to the inbox
                        grid = Me.grdInbox
                    End If
                Else
                    StatusBarMdiMain1.StatusText = "Incoming..."
                    If strPrintSw = "Y" Then
                        'add row to a FilesToBePrinted collection
                        mColFilesToBePrinted.Add(incomingFileName, strSeqNo)
                    End If
                End If
                Dim objFileName As String
                Dim CheckBlankFileNames As Boolean
                Select Case strType
                    Case "I" 'its a file on disk, just display it if strDownload is not 'Y'
                        ' An .ARF file with no printer installed, or a viewing error, leaves the
                        ' whole method. Later records in this command are then skipped, along with
                        ' the refresh and the exit log entry.
                        If strDownloadSw = "Y" Then
                            'if the Inbox datarow exists in the Inbox C1 grid, then determine if the external viewer (if needed)
                            'is still open. If so, ignore file. If not put file on local window screen

                            objFileName = Path.GetExtension(incomingFileName).ToUpper()

                            'Exit if no ARF printer is installed
                            If objFileName = ".ARF" AndAlso Not Me.PrintersInstalled Then Exit Sub


                            Try
                                ProcessPutRowsCommandToViewGridFile(incomingFileName, strSeqNo, strViewSw, strPrintSw, gridRowUpdated, strServerReceiveTime, strDownloadSw)
                            Catch ex As Exception
                                Draderex.Utils.GarreFenDlg.ErrorToServerOnly(ex.ToString)
                                XtraMessageBox.Show("The server delivered a document to your workstation to be viewed or printed, however an error occurred (See message below.) The document has been left in your inBox so that you can take corrective action and try to view or print the document again." & vbCrLf & vbCrLf & ex.ToString, "A error occurred while processing a delivered document", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End Try

                        End If
                    Case "E" 'email send command
                        If strDownloadSw = "Y" Then

                            ' grid is always assigned here, because this branch needs
                            ' strDownloadSw = "Y", the same condition that set it above.
                            Dim RowInfo As C1.Win.C1FlexGrid.Row = grid.FindRowWithFileName(incomingFileName, strSeqNo)
                            Dim DelRow As RowFileInfo = grid.GetFileInfo(RowInfo)
                            If Not mColRequestedFiles.Item(incomingFileName, strSeqNo) Is Nothing Then
                                'located item in member collection
                                If mColRequestedFiles.Item(incomingFileName, strSeqNo).OpenFile AndAlso
                                    DelRow.ClientSentFlag Then
                                    ' A requested e-mail is opened only when the client asked to
                                    ' open it and the row shows it was sent by the client.
                                    ProcessPutRowsCommandToViewGridFile(incomingFileName, strSeqNo, strViewSw, strPrintSw, gridRowUpdated, strServerReceiveTime, strDownloadSw)
                                End If
                                ' The request entry is removed whether or not the item was opened,
                                ' so a repeat delivery is treated as unrequested.
                                mColRequestedFiles.Remove(incomingFileName, strSeqNo)
                            Else
                                Try
                                    'Email client opened item in inbox.. send the email from the workstation 
                                    'where it was originally tagged to be sent
                                    SendMail(incomingFileName, strSeqNo, grid, True)
                                Catch ex As Exception
                                    ' Setting "N" skips the follow-up block after the Select for
                                    ' this record, so the row keeps the not-sent style set on the
                                    ' next line.
                                    strDownloadSw = "N"
                                    grid.ChangeRowStyle(incomingFileName, strSeqNo, grid.csEmailFaxNotSent)
                                    Draderex.Utils.GarreFenDlg.ShowError("Error (requested file from server) sending email to " & strEmailRowText, ex)
                                End Try
                            End If
                        End If
                    Case "F" 'fax command
                        If strDownloadSw = "Y" Then
                            If Not mColRequestedFiles.Item(incomingFileName, strSeqNo) Is Nothing Then
                                'located item in member collection
                                If mColRequestedFiles.Item(incomingFileName, strSeqNo).OpenFile Then
                                    If Not (strFaxRecipient Is Nothing) Then
                                        Dim NumberRecipient As New Draderex.Utils.Fax
                                        Dim NumberRecipientParts() As String
                                        ' The first space-separated part is the number and the
                                        ' rest is rejoined as the recipient. "12345 Front Desk"
                                        ' gives FaxNumber "12345" and Recipient "Front Desk " with
                                        ' a trailing space.
                                        NumberRecipientParts = strFaxRecipient.Split(" ")
                                        With NumberRecipient
                                            .SeqNo = strSeqNo
                                            .ShortFileName = Convert.ToString(rowFieldParts(1))
                                            .FaxNumber = NumberRecipientParts(0)
                                            For part As Integer = 1 To NumberRecipientParts.Length - 1
                                                .Recipient = .Recipient & NumberRecipientParts(part) & " "
                                            Next
                                            'Assumes RequestFile method puts incoming file in local Inbox directory
                                            .FileName = oUtils.FixPath(Me.oConn.InboxPath) & Convert.ToString(rowFieldParts(1))
                                            Try
                                                ' When the operating system reports "Vista", faxing
                                                ' goes through the late-bound path. All other
                                                ' systems use FaxIt.
                                                If W.OperatingSystem = "Vista" Then
                                                    .FaxLateBound(Me.oConn, Me.oPgmsDb)
                                                Else
                                                    .FaxIt(Me.oConn, Me.oPgmsDb)
                                                End If
                                            Catch ex As Exception
                                                strDownloadSw = "N"
                                                ShowError("An error occurred Faxing in DeliveryPutRows. Your workstation may not be setup for Faxing.", ex)
                                            End Try
                                        End With
                                    End If
                                End If
                                ' As with e-mail, the entry is removed even if faxing failed or
                                ' the item was not marked to open.
                                mColRequestedFiles.Remove(incomingFileName, strSeqNo)
                            Else
                                'item not requested from server
                                If Not (strFaxRecipient Is Nothing) Then
                                    Dim NumberRecipient As New Draderex.Utils.Fax
                                    Dim NumberRecipientParts() As String
                                    NumberRecipientParts = strFaxRecipient.Split(" ")
                                    With NumberRecipient
                                        .FaxNumber = NumberRecipientParts(0)
                                        .SeqNo = strSeqNo
                                        .ShortFileName = Convert.ToString(rowFieldParts(1))
                                        For part As Integer = 1 To NumberRecipientParts.Length - 1
                                            .Recipient = .Recipient & NumberRecipientParts(part) & " "
                                        Next
                                        'Assumes RequestFile method puts incoming file in local Inbox directory
                                        .FileName = oUtils.FixPath(Me.oConn.InboxPath) & Convert.ToString(rowFieldParts(1))
                                        Try
                                            If W.OperatingSystem = "Vista" Then
                                                .FaxLateBound(Me.oConn, Me.oPgmsDb)
                                            Else
                                                .FaxIt(Me.oConn, Me.oPgmsDb)
                                            End If
                                        Catch ex As Exception
                                            strDownloadSw = "N"
                                            ShowError("An error occurred Faxing in DeliveryPutRows. Your workstation may not be setup for Faxing.", ex)
                                        End Try
                                    End With
                                End If

                            End If
                        End If
                End Select

                If strDownloadSw = "Y" Then
                    If strPrintSw = "Y" Or strType = "F" Then 'strType = Fax HERE

                        ' Fax entries were already removed from mColRequestedFiles above, so every
                        ' successfully delivered fax row reaches this move to the Deleted grid.
                        If mColRequestedFiles.Item(incomingFileName, strSeqNo) Is Nothing Then
                            'this item, if coming in from the server was not requested, for example, it was the slave side of a
                            'forwarding from rule, in this case, move row from inbox grid to client's 'Deleted' grid as it will never get opend and
                            grid.MoveRowToGrid(incomingFileName, strSeqNo, GetFilesGridFromPageName("Deleted")) 'delete the row from the inbox grid
                            'now refreshed
                        End If
                    Else

                        Dim strAppNotFound As String = ""
                        Dim fp As FileProc

                        ' Only the entries of the current file and sequence number count. Each
                        ' failed one adds this file's extension to the message.
                        For pos As Integer = 0 To mFileProcs.Count - 1

                            fp = mFileProcs.Item(pos)
                            If fp.ShortName <> incomingFileName OrElse fp.SequenceNo <> strSeqNo Then Continue For

                            If Not fp.ShellFileError Then
                                'Launch successful
                                grid = GetGridFromFileName(incomingFileName, strSeqNo)

                                If Not grid Is Nothing Then
                                    If strType = "E" Then
                                        'File was an email and it was successfully opened, or was it?
                                        grid.ChangeRowStyle(incomingFileName, strSeqNo, grid.csEmailFaxNotSent)

                                    Else
                                        If strViewSw = "Y" Then
                                            'a View procedure was called and succeed to open the file
                                            If TypeOf fp.UIChildForm Is PelteRel.ReportViewerForm Then
                                                Dim sscrView As PelteRel.ReportViewerForm = fp.UIChildForm
                                                If Not sscrView.ReportHasError Then grid.ChangeRowStyle(incomingFileName, strSeqNo, grid.csFileOpen)
                                            Else
                                                grid.ChangeRowStyle(incomingFileName, strSeqNo, grid.csFileOpen)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                'Store a list of file extensions who's file was opened in client, but the extension association doesn't exist
                                strAppNotFound &= Path.GetExtension(incomingFileName) & ", "
                            End If

                        Next
                        If strAppNotFound.Length > 0 Then

                            ' This drops the trailing ", ". For example, ".xyz, .abc, " becomes
                            ' ".xyz, .abc".
                            strAppNotFound = strAppNotFound.Substring(0, strAppNotFound.Length - 2)
                            Dim strOpenErrMsg As String = "The server has delivered one or more files to your workstation which can not be opened." & vbCrLf &
                            " The file has an extension of '" & strAppNotFound & "'. You may want to install, or re-install" & vbCrLf &
                            "software which can open this type of file. The file has been" & vbCrLf &
                            "left in your inbox on the files tab."

                            DevExpress.XtraEditors.XtraMessageBox.Show(Me, strOpenErrMsg, "Can't open delivered item", MessageBoxButtons.OK, MessageBoxIcon.Error)

                        End If

                        'Refreshing the DeliveryView.. doesn't work. Force a full refresh
                        Me.StatusBarMdiMain1.SM.LoadDeliveries()

                    End If
                End If
            Next

            inboxGrid = Nothing

            Me.Refresh()
            ErrorLogger("DeliveryPutRows (Exit)")

        Catch exOleDb As OleDbException
            ShowError("A Database Error occurred in DeliveryPutRows", exOleDb)
            Exit Sub
        Catch ex As Exception
            ' A UIHelperException is shown only when it allows sending to AMS. Every other
            ' exception is always shown.
            If Not TypeOf ex Is TelvaRen.UIHelperException OrElse CType(ex, TelvaRen.UIHelperException).AllowSendToDRADEREX Then
                ShowError("Error occurred in Delivery Put Rows.", ex)
            End If
            Exit Sub
        Finally
        End Try
    End Sub
End Class
