' Manages the Files pane of the main window: it asks a server for delivery files, deletes, renames
' and registers pages in the database, and connects grid context menus to the form's handlers.
' Before any request is sent it is recorded in mColRequestedFiles, which each request call clears
' first. A request goes out as a "GetDeliveryRet" message whose file name and sequence number are
' separated by Chr(255). Page deletion works through a grid's rows from last to first, then
' removes the page's database row and the page itself. Most database writes are attempted a second
' time when the first attempt throws.
Imports System.Threading
Imports Draderex.Utils
Imports TelvaRen.ams
Imports FenvoZa.Messaging
Imports DalraNex
Imports AMSMetaInfoXmlPreParser
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Management
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports ZalsaVio.ctxGridsDelivery
Imports Draderex.Utils.Extensions
Imports MileVan
Imports System.Data.SqlClient
Imports ZalsaVio.InteractiveGridForm
Imports DevExpress.Printing.Preview
Imports DevExpress.XtraPrinting
Imports ZalsaVio.ReportUnBillsParamsDlg
Imports ZalsaVio.frmStatementOfForwardDlg
Imports ZalsaVio.mdiMain.StatementParams
Imports ZalsaVio.ReportEnterpriseScanParams
Imports DevExpress.XtraEditors.Repository
Imports C1.C1Excel
Imports ZalsaVio.ReportOuterContainerBillingParams
Imports ZalsaVio.ReportConsolidatedStatementParams
Imports C1.C1Zip
Imports ZalsaVio.ctxDataGrid
Imports System.Data.OleDb
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevComponents.DotNetBar2
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports System.Xml.Linq
Imports System.Text.RegularExpressions.Regex
Imports System.Security
Imports System.Security.AccessControl
Imports System.DirectoryServices.AccountManagement
Imports System.Data.Common
Imports PelveLix
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevComponents
Imports LanviBex
Imports AmsAudioRecorder.Controls
Imports ZalsaVio.sdiAppForm
Imports DevExpress.Spreadsheet
Imports System.Data
Imports ManagedWifi
Imports System.Web
Imports System.Net.Mail
Imports DevExpress.Charts.Native
Imports AmsBulkEmail
Partial Public Class mdiMain
    Inherits DalreLix.DalreLix

    ''' <summary>
    ''' Outlook bar whose Pages are searched by name in GetFilesGridFromPageName; each files page is
    ''' expected to hold a DeliveryGrid as its first control.
    ''' </summary>
    Private WithEvents AmsFiles As SoltaVel.draderexOutlookBar

    ''' <summary>
    ''' Requests every selected, non-fixed row that has file info, passes the menu restriction and
    ''' has no copy in the inbox folder. Rows whose file is already local are skipped silently here,
    ''' whereas the single-row overload reopens them instead.
    ''' </summary>
    Private Sub RequestFileFromServer(ByVal grd As DeliveryGrid, ByVal OpenFile As Boolean)
        Dim abyData() As Byte
        Dim bytesend As Draderex.Utils.ByteConvOut
        Dim row As Integer
        Dim rfi As RowFileInfo
        Dim bNotInMenuTree As Boolean

        Try
            ' Only the files requested by this call stay tracked; entries from any earlier request
            ' are dropped.
            mColRequestedFiles.Clear()
            ' Starts at Rows.Fixed so that header rows are never treated as files.
            For row = grd.Rows.Fixed To grd.Rows.Count - 1
                If grd.Rows(row).Selected Then
                    rfi = grd.GetFileInfo(row)
                    If Not rfi Is Nothing Then
                        bNotInMenuTree = False
                        ' When mRestrictToMenu is set, a file whose menu option is missing from
                        ' the menu tree is neither requested nor reported.
                        If mRestrictToMenu Then
                            If IsMenuOptionInMenuTree(rfi.MenuOpt) = False Then
                                bNotInMenuTree = True
                            End If
                        End If
                        If bNotInMenuTree = False Then
                            ' The inbox path goes through FixPath before the file name is
                            ' appended, so this check and the delete in DeletePageFromDatabase
                            ' look at the same location.
                            If Not File.Exists(oUtils.FixPath(oConn.InboxPath) & rfi.FileName) Then
                                ' The text of the grid's parent page is stored with the request as
                                ' its origin; the single-row overload stores "Inbox" in its place.
                                mColRequestedFiles.Add(rfi.FileName, rfi.SeqNo, OpenFile, grd.Parent.Text)
                                bytesend = New Draderex.Utils.ByteConvOut
                                ' For example, file A.PDF with SeqNo 7 gives "GetDeliveryRet",
                                ' A.PDF and 7 joined by the Chr(255) separator.
                                abyData = bytesend.ProcessBytes("GetDeliveryRet" & Chr(255) & rfi.FileName & Chr(255) & rfi.SeqNo, "N")
                                SendBytesToDeliveryComm(abyData)
                                GarreFenDlg.LogMessage("Requesting file from server: " & rfi.FileName & ", SeqNo: " & rfi.SeqNo)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ShowError("Error requesting file(s) from server.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Handles a single row. A Nothing rfi does nothing, and a file that fails the menu restriction
    ''' is ignored.
    ''' </summary>
    Private Sub RequestFileFromServer(ByVal rfi As RowFileInfo, ByVal OpenFile As Boolean)
        Dim abyData() As Byte
        Dim bytesend As Draderex.Utils.ByteConvOut
        Dim grd As DeliveryGrid
        Dim bNotInMenuTree As Boolean

        Try
            mColRequestedFiles.Clear()
            If Not rfi Is Nothing Then
                If mRestrictToMenu Then
                    If IsMenuOptionInMenuTree(rfi.MenuOpt) = False Then
                        bNotInMenuTree = True
                    End If
                End If
                If bNotInMenuTree = False Then
                    If Not File.Exists(oUtils.FixPath(oConn.InboxPath) & rfi.FileName) Then
                        mColRequestedFiles.Add(rfi.FileName, rfi.SeqNo, OpenFile, "Inbox")
                        bytesend = New Draderex.Utils.ByteConvOut
                        abyData = bytesend.ProcessBytes("GetDeliveryRet" & Chr(255) & rfi.FileName & Chr(255) & rfi.SeqNo, "N")
                        SendBytesToDeliveryComm(abyData)
                        GarreFenDlg.LogMessage("Requesting file from server: " & rfi.FileName & ", SeqNo: " & rfi.SeqNo)
                    Else
                        grd = GetGridFromFileName(rfi.FileName, rfi.SeqNo)
                        ReOpenFileDelegate(rfi.FileName, rfi.SeqNo, grd)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError("Error requesting file(s) from server.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DeliveryGrid on the first page whose Text equals pageName. It returns Nothing
    ''' when no page matches, when the matching page has no controls or a different first control,
    ''' or when the search throws after the error has been shown.
    ''' </summary>
    Private Function GetFilesGridFromPageName(ByVal pageName As String) As DeliveryGrid
        Dim outpage As C1.Win.C1Command.C1OutPage

        Try
            For Each outpage In Me.AmsFiles.Pages
                If outpage.Text = pageName Then
                    If outpage.Controls.Count > 0 Then
                        If TypeOf (outpage.Controls(0)) Is DeliveryGrid Then

                            Return outpage.Controls(0)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ShowError("An error occurred getting files grid from page name", ex)

        End Try

        Return Nothing

    End Function
#Region " Files Menu"
    ''' <summary>
    ''' A files page has its grid rows deleted one by one before the page goes. A page whose first
    ''' control is a C1ToolBar has its command rows deleted instead. Any other first control throws,
    ''' and the error is shown to the user.
    ''' </summary>
    Private Sub DeletePageFromDatabase(ByVal page As outPage)
        Dim grd As DeliveryGrid
        Dim i As Integer
        Dim saveVisible As Boolean
        Dim pbframe As SoltaVel.Progress
        Dim rowsAffected As Integer
        Dim rfi As RowFileInfo
        Dim mbox As amsMessageBox
        Dim fi As System.IO.FileInfo
        Dim sFilesOpen As String
        Dim tb As C1ToolBar


        Try
            ' With a tunnel manager present, the connection is pinged first; unless it reports
            ' Listening, the method returns without asking the user or changing anything.
            If Not TunnelMgr Is Nothing Then
                TestTunnelToSeeIfCanSendPing(True)
                If Not TunnelMgr.TunnelConnectionState = SolvoVia.SolvoVia.TunnelManager.ConnectionState.Listening Then
                    Exit Sub
                End If
            End If
            If TypeOf (page.Controls(0)) Is DeliveryGrid Then
                grd = CType(page.Controls(0), ZalsaVio.DeliveryGrid)
            ElseIf TypeOf (page.Controls(0)) Is C1ToolBar Then
                tb = CType(page.Controls(0), C1ToolBar)
            Else
                Throw New Exception("The requested object could not be found in DeletePageFromDatabase, page name '" & page.Text & "'")
            End If

            Me.Cursor = Cursors.WaitCursor
            mbox = New amsMessageBox
            ' The confirmation defaults to No, so nothing is deleted unless Yes is chosen
            ' explicitly.
            If mbox.MsgBox(0, "The selected page '" & page.Text & "' and files, and all references to it will be deleted. Do you want to Delete the page and files?", "Confirm Delete", amsMessageBox.mbButtonFlags.MB_YESNO Or amsMessageBox.mbButtonFlags.MB_ICONQUESTION Or amsMessageBox.mbButtonFlags.MB_DEFBUTTON2 Or amsMessageBox.mbButtonFlags.MB_TASKMODAL) = amsMessageBox.mbRetFlags.IDYES Then

                If Not grd Is Nothing Then
                    ' The grid is hidden while its rows are removed; its previous visibility is
                    ' restored after the loop, or in Finally if the loop throws.
                    grd.IgnoreEnterKey = True
                    saveVisible = grd.Visible
                    grd.Visible = False
                    pbframe = New SoltaVel.Progress
                    With pbframe
                        .Text = "Deleting Files..."
                        .pb1.Minimum = 0
                        If Not grd Is Nothing Then
                            .pb1.Maximum = grd.Rows.Count
                        Else
                            .pb1.Maximum = tb.CommandLinks.Count
                        End If
                        Me.AddOwnedForm(pbframe)
                        .Show()
                    End With

                    ' Walks from the last row down to Rows.Fixed so that removing a row does not
                    ' shift rows still to be visited. With Fixed = 1 and Count = 4, rows 3, 2 and
                    ' 1 are visited, and removing row 3 leaves rows 1 and 2 at their indices.
                    For i = grd.Rows.Count - 1 To grd.Rows.Fixed Step -1
                        rfi = grd.GetFileInfo(i)

                        ' Rows styled "FileOpen" are kept and collected in sFilesOpen, which later
                        ' stops the page itself from being deleted.
                        If grd.Rows(i).Style.Name <> "FileOpen" Then

                            ' Rows still downloading are left in the grid and are not added to the
                            ' open-files list.
                            If Not rfi.Downloading Then
                                pbframe.BringToFront()
                                pbframe.lblStatus.Text = "Deleting " & rfi.FileName
                                ' Cancelling stops the loop, but files and rows already deleted
                                ' stay deleted.
                                If pbframe.Cancelled Then
                                    Exit For
                                End If

                                ' The local inbox copy is removed before the database row is
                                ' marked, so a later database failure can leave the file gone
                                ' while its row remains.
                                fi = New System.IO.FileInfo(oUtils.FixPath(oConn.InboxPath) & rfi.FileName)
                                If fi.Exists Then
                                    fi.Delete()
                                End If

                                Try
                                    ' The detail row is marked DELETED with today's date instead
                                    ' of being removed. It is matched on the uppercased file name,
                                    ' the sequence number, the user and the company, and quotes
                                    ' are doubled in each value.
                                    rowsAffected = Me.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', dt.DeleteDate = '" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "'  Where dt.FileName= '" & rfi.FileName.ToUpper.Replace("'", "''") & "' AND SeqNo='" & (rfi.SeqNo & "").Replace("'", "''") _
                                        & "' AND Via='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and Acnt='" & oConn.Company.ToUpper.Replace("'", "''") & "'")
                                Catch ex As Exception
                                    rowsAffected = Me.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', dt.DeleteDate = '" & Format(cUtils.GetDateTime, "yyyy-MM-dd") & "'  Where dt.FileName= '" & rfi.FileName.ToUpper.Replace("'", "''") & "' AND SeqNo='" & (rfi.SeqNo & "").Replace("'", "''") _
                                        & "' AND Via='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and Acnt='" & oConn.Company.ToUpper.Replace("'", "''") & "'")
                                End Try

                                ' A result of -1 counts as a failed update and aborts the whole
                                ' deletion; rows processed before it stay deleted.
                                If rowsAffected = -1 Then
                                    Me.Cursor = Cursors.Default
                                    Throw New Exception("There was an error moving the file.")
                                End If

                                grd.Rows.Remove(i)
                            End If
                        Else
                            sFilesOpen = sFilesOpen & rfi.Title & ", " & rfi.FileName & vbCrLf
                        End If
                        ' Advances once for every visited row, whether that row was deleted, kept
                        ' open or skipped.
                        pbframe.pb1.Value += 1
                        pbframe.Refresh()
                        ' Pauses 100 ms per row, so a 50-row page takes at least five seconds to
                        ' clear.
                        Thread.Sleep(100)
                    Next
                    grd.Visible = saveVisible
                    Me.RemoveOwnedForm(pbframe)
                    pbframe.Close()
                    pbframe.Dispose()
                    pbframe = Nothing

                ElseIf Not tb Is Nothing Then

                    ' Toolbar pages keep their commands under the page's OutPageID on the
                    ' favorites tab, and these are removed as a group. If the retry also fails,
                    ' the first error is wrapped together with the SQL text.
                    Try
                        rowsAffected = Me.oAcntDb.ExecuteNonQuery("Delete from MuClientOutPageCmnds where OutPageID = '" & page.OutPageGuid & "' and TabPageIndex=" & FAVORITES_TAB_INDEX)
                    Catch ex As Exception
                        Try
                            rowsAffected = Me.oAcntDb.ExecuteNonQuery("Delete from MuClientOutPageCmnds where OutPageID = '" & page.OutPageGuid & "' and TabPageIndex=" & FAVORITES_TAB_INDEX)
                        Catch ex2 As Exception
                            Throw New Exception("Data access error. SQL - Delete from MuClientOutPageCmnds where OutPageID = '" & page.OutPageGuid & "' and TabPageIndex=" & FAVORITES_TAB_INDEX, ex)
                        End Try

                    End Try

                End If
                ' sFilesOpen stays Nothing only when no row was styled "FileOpen", or when the
                ' page is a toolbar page. Only then are the page's database row and the page
                ' itself removed.
                If sFilesOpen Is Nothing Then
                    Try
                        ' Deletes the page row for the current user on the tab that is currently
                        ' selected in the left pane.
                        Me.oAcntDb.ExecuteNonQuery("Delete From MuClientOutPages Where OutPageID='" & page.OutPageGuid & "' and UserName = '" & oConn.UserID.ToUpper.Replace("'", "''") & "' and TabPageIndex = " & Me.LeftPaneTabControl.SelectedIndex)
                    Catch ex As Exception
                        Try
                            Me.oAcntDb.ExecuteNonQuery("Delete From MuClientOutPages Where OutPageID='" & page.OutPageGuid & "' and UserName = '" & oConn.UserID.ToUpper.Replace("'", "''") & "' and TabPageIndex = " & Me.LeftPaneTabControl.SelectedIndex)
                        Catch ex2 As Exception
                            Throw New Exception("Data access error. SQL - Delete From MuClientOutPages Where OutPageID='" & page.OutPageGuid & "' and UserName = '" & oConn.UserID.ToUpper & "' and TabPageIndex = " & Me.LeftPaneTabControl.SelectedIndex, ex)
                        End Try
                    End Try
                    If rowsAffected = -1 Then

                        Throw New Exception("There was an error deleting the page.")
                    End If

                    ' The page is removed from its outlook bar only after the database delete has
                    ' succeeded.
                    CType(page.Parent, SoltaVel.draderexOutlookBar).Pages.Remove(page)

                Else
                    ' Deleted rows are not restored here; the page remains, holding only the open
                    ' and downloading rows.
                    mbox.MsgBox(0, "The following files were open and therefore the Page could not be deleted. Close the files and try again." & vbCrLf & sFilesOpen, "Page could not be Deleted", amsMessageBox.mbButtonFlags.MB_OK Or amsMessageBox.mbButtonFlags.MB_TASKMODAL)
                End If

            End If

        Catch ex As Exception
            ShowError("Error occurred deleting page.", ex)

        Finally
            ' pbframe is still set only when the row loop failed, so its form and the hidden grid
            ' are cleaned up here.
            If Not pbframe Is Nothing Then
                Me.RemoveOwnedForm(pbframe)
                pbframe.Close()
                pbframe.Dispose()
                grd.Visible = saveVisible
            End If
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Makes two separate writes, so a failure in the second leaves the first in place. Detail rows
    ''' are matched on uppercased names, while the page row keeps newName's original case.
    ''' </summary>
    Private Sub RenamePageInDatabase(ByVal oldName As String, ByVal newName As String)
        Dim rowsAffected As Integer

        Try

            Try
                ' Only detail rows for files whose header belongs to the current user and company
                ' are moved to the new location name.
                rowsAffected = Me.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='" & cUtils.CleanSqlString(newName.ToUpper) & "' Where dt.ClientLoc ='" & cUtils.CleanSqlString(oldName.ToUpper) & "' and dt.FileName In(Select FileName from DeliverHdr where UserName='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and Acnt='" & oConn.Company.ToUpper.Replace("'", "''") & "')")
            Catch ex As Exception
                rowsAffected = Me.oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='" & cUtils.CleanSqlString(newName.ToUpper) & "' Where dt.ClientLoc ='" & cUtils.CleanSqlString(oldName.ToUpper) & "' and dt.FileName In(Select FileName from DeliverHdr where UserName='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and Acnt='" & oConn.Company.ToUpper.Replace("'", "''") & "')")
            End Try
            ' -1 is treated as failure; the thrown error is caught below and shown, and the page
            ' rename is not attempted.
            If rowsAffected = -1 Then
                Throw New Exception("There was an error updating the file location.")
            End If
            Try
                ' The rename is limited to pages of the current user on the currently selected
                ' left-pane tab.
                rowsAffected = Me.oAcntDb.ExecuteNonQuery("Update MuClientOutPages Set OutPageText='" & cUtils.CleanSqlString(newName) & "' Where UserName='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and OutPageText = '" & cUtils.CleanSqlString(oldName) & "' and TabPageIndex = " & Me.LeftPaneTabControl.SelectedIndex)

            Catch ex As Exception
                rowsAffected = Me.oAcntDb.ExecuteNonQuery("Update MuClientOutPages Set OutPageText='" & cUtils.CleanSqlString(newName) & "' Where UserName='" & oConn.UserID.ToUpper.Replace("'", "''") & "' and OutPageText = '" & cUtils.CleanSqlString(oldName) & "' and TabPageIndex = " & Me.LeftPaneTabControl.SelectedIndex)
            End Try
            If rowsAffected = -1 Then

                Throw New Exception("There was an error updating the page name.")
            End If

        Catch ex As Exception
            ShowError("Error occurred renaming a page.", ex)

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The page's tab is stored as FILES_TAB_INDEX when its parent is named "AmsOutlookBarFiles",
    ''' and as FAVORITES_TAB_INDEX otherwise. The page's TabIndex is saved as OutPageIndex and its
    ''' OutPageGuid as OutPageID, which DeletePageFromDatabase later uses to find the row.
    ''' </summary>
    Private Sub AddPageToDatabase(ByVal page As outPage)
        Dim rowsAffected As Integer

        Try
            If page.Parent.Name = "AmsOutlookBarFiles" Then
                Try
                    rowsAffected = Me.oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  Values(" _
                        & page.TabIndex & ", '" & cUtils.CleanSqlString(page.Text) & "'," & FILES_TAB_INDEX & ", '" & oConn.UserID.ToUpper.Replace("'", "''") & "','" & page.OutPageGuid & "')")
                Catch ex As Exception
                    rowsAffected = Me.oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  Values(" _
                        & page.TabIndex & ", '" & cUtils.CleanSqlString(page.Text) & "'," & FILES_TAB_INDEX & ", '" & oConn.UserID.ToUpper.Replace("'", "''") & "','" & page.OutPageGuid & "')")
                End Try
            Else
                Try
                    rowsAffected = Me.oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  Values(" _
                        & page.TabIndex & ", '" & cUtils.CleanSqlString(page.Text) & "'," & FAVORITES_TAB_INDEX & ", '" & oConn.UserID.ToUpper.Replace("'", "''") & "','" & page.OutPageGuid & "')")
                Catch ex As Exception
                    rowsAffected = Me.oAcntDb.ExecuteNonQuery("Insert Into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  Values(" _
                        & page.TabIndex & ", '" & cUtils.CleanSqlString(page.Text) & "'," & FAVORITES_TAB_INDEX & ", '" & oConn.UserID.ToUpper.Replace("'", "''") & "','" & page.OutPageGuid & "')")
                End Try

            End If


        Catch ex As Exception
            ShowError("An error occurred adding a page to the database.", ex)

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Points the grid's context-menu actions at this form's handlers; both send and resend mail
    ''' use SendMail.
    ''' </summary>
    Sub UpdateFilesGridsDelegates(ByVal grd As DeliveryGrid)

        Try
            With grd.ContextMenu 'sets context menu options 
                .RunJob = AddressOf RunJobDelegate
                .ReOpenFile = AddressOf ReOpenFileDelegate
                .CopyMoveDelteFile = AddressOf CopyMoveDeleteGridFile
                .SendMailAction = AddressOf SendMail
                .ResendMailAction = AddressOf SendMail
                .ResendFaxAction = AddressOf SendUnsentFaxes
                .FindInMenuTree = AddressOf FindinMenuTree
                .ShowProperties = AddressOf ShowGridRowProperties
                ' RequestFileFromServer has two overloads, and the compiler binds whichever one
                ' matches the signature of the context menu's delegate.
                .RequestFileFromServer = AddressOf RequestFileFromServer
                .DeletAllLocalFiles = AddressOf DeleteAllLocalDeliveryFiles
                .IsInMenuTree = AddressOf IsMenuOptionInMenuTree
            End With
        Catch ex As Exception
            ShowError("Error updating Files Grids Delegates.", ex)
        End Try

    End Sub

#End Region
End Class
