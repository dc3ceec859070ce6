' Handles what happens after a user finishes with a file listed in a delivery grid, opens files
' from disk in viewer child forms, and shows the connection info window.
' ShellProcCommitUsersChoice takes a FileProc and removes it from mFileProcs. It then finds the
' file's grid row and acts on FileProcFunc: it deletes or moves the file by updating its
' DeliverDtl row's ClientLoc, exports or copies the local file, or only logs. OpenFile builds a
' filter from mstrFileFilters and passes the chosen path to OpenThisFile, which gets a viewer form
' by extension from AllocateTelvaRenMDIChildForm. The code shares mFileProcs, the oPgmsDb and
' oAcntDb database handles, and oConn for the user and company values in every query.
Option Strict Off
Option Explicit On

Imports Draderex.Utils
Imports Ams.Agent
Imports Ams.List
Imports System.Threading
Imports Draderex.Utils.cUsers
Imports System.Runtime.InteropServices
Imports TelvaRen
Imports Microsoft.Win32
Imports SoltaVel
Imports C1.Win.C1Command
Imports ChartFX.WinForms
Imports System.Management
Imports FenvoZa
Imports System.IO
Imports C1.C1Report
Imports DalraNex
Imports System.Security.Permissions
Imports System.Drawing
Imports System.Resources
Imports System.Data
Imports IMainInterface
Imports C1.Win.C1FlexGrid
Imports Pervasive.Data.SqlClient
Imports DevExpress.XtraEditors


Partial Public Class mdiMain
    Inherits DalreLix.DalreLix


    ''' <summary>
    ''' Applies the user's choice for one FileProc. Database changes and grid row removals happen
    ''' first, and local file cleanup comes after. When SequenceNo is "-1", no grid lookup is done
    ''' and curGrid stays Nothing for the rest of the method.
    ''' </summary>
    Private Sub ShellProcCommitUsersChoice(ByVal fp As FileProc)
        Dim frm As FileMaint
        Dim curGrid As DeliveryGrid
        Dim curGridDest As DeliveryGrid
        Dim outPg As C1OutPage

        ' Caps the grid lookup loop below at three attempts.
        Dim counter As Integer = 0
        Dim i As Integer
        Dim PageExists As Boolean
        Dim params() As Object
        Dim strSeq As String
        Try
            ' Closed entries are purged, and then this entry is removed, before any grid work, so
            ' mFileProcs no longer holds fp even if a later step throws.
            mFileProcs.RemoveClosedFileProcs()
            mFileProcs.Remove(fp)
            ' A file that never got a grid row is only logged; no grid, database or file work is
            ' done.
            If fp.NotAddedToGrid Then

                GarreFenDlg.LogMessage("ShellProcCommitUsersChoice - File not found: " & fp.ShortName & ", Seqno: " & fp.SequenceNo)
                Exit Sub
            End If
            If fp.SequenceNo <> "-1" Then
                ' Calls GetGridFromFileName up to three times. For example, if the second call
                ' finds the grid, counter is 2 and the loop stops.
                Do
                    curGrid = GetGridFromFileName(fp)
                    counter += 1
                Loop Until (curGrid IsNot Nothing) Or counter = 3
                ' After three misses, one more lookup is tried. If it fails too,
                ' FileNotFoundInDeliveryGrids is thrown and the outer Catch shows it.
                If curGrid Is Nothing Then
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice - (FileNotFoundInDelivGrid) Looking again. fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)
                    curGrid = GetGridFromFileName(fp)
                    If curGrid Is Nothing Then
                        Throw New mdiMainExceptions.FileNotFoundInDeliveryGrids(fp.ShortName, fp.SequenceNo)
                    End If
                End If
                ' Restores the row's normal style once the grid is known.
                curGrid.ChangeRowStyle(fp.ShortName, fp.SequenceNo, curGrid.Styles.Normal)
            End If
            Select Case fp.FileProcFunc
                Case FileProc.FileProcFunction.Delete
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Delete File) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)
                    ' A delete on the grid named "grdDeleted" is a second delete. It asks for
                    ' confirmation with No as the default button, writes a different ClientLoc
                    ' marker, removes the row, and refreshes no other grid.
                    If curGrid IsNot Nothing AndAlso curGrid.Name = "grdDeleted" Then

                        If (XtraMessageBox.Show(Me, "The selected file(s) and all references to it will be deleted. Do you want to Delete the file(s)?", "Confirm Delete", _
                                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then

                            ' Quotes in each value are doubled by Replace, and file name, user and
                            ' company are uppercased before matching. An ExecuteNonQuery result of
                            ' -1 is treated as failure; any other count is accepted.
                            i = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETEDDELETED', dt.DeleteDate = '" & _
                                Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' Where dt.FileName='" & _
                                Replace(fp.ShortName.ToUpper, "'", "''") & "' And SeqNo='" & Replace(fp.SequenceNo, "'", "''") & "' AND Via='" & _
                                Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                            If i = -1 Then
                                Throw New Exception("There was an error moving the file to the Deleted page.")
                            Else
                                curGrid.Rows.Remove(curGrid.FindRowWithFileName(fp.ShortName, fp.SequenceNo).Index)
                            End If
                        End If
                    Else
                        ' A first delete moves the file to the Deleted page by setting ClientLoc
                        ' to DELETED, with today's date as DeleteDate.
                        i = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='DELETED', dt.DeleteDate = '" & _
                            Format(cUtils.GetDateTime, "yyyy-MM-dd") & "' Where dt.FileName='" & _
                            Replace(fp.ShortName.ToUpper, "'", "''") & "' And SeqNo='" & Replace(fp.SequenceNo, "'", "''") & "' AND Via='" & _
                            Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                        If i = -1 Then
                            Throw New Exception("There was an error moving the file to the Deleted page.")
                        Else
                            If curGrid IsNot Nothing Then curGrid.Rows.Remove(curGrid.FindRowWithFileName(fp.ShortName, fp.SequenceNo).Index)
                            ' Clears DownLoaded on the Deleted page's grid. If that grid can't be
                            ' found, the method throws after the row is already removed.
                            curGridDest = GetFilesGridFromPageName("Deleted")
                            If (Not curGridDest Is Nothing) Then
                                curGridDest.DownLoaded = False
                            Else
                                Throw New Exception("Destination Grid could not be found (GetFilesGridFromPageName)")
                            End If
                        End If
                    End If


                Case FileProc.FileProcFunction.Move
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Move File) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)

                    ' Fills the move dialog with every page that holds a DeliveryGrid, except the
                    ' grid the file is in now.
                    frm = New FileMaint

                    For Each outPg In AmsFiles.Pages
                        If TypeOf outPg.Controls(0) Is DeliveryGrid Then
                            ' The current grid is excluded by comparing control names, not page
                            ' text.
                            If DirectCast(outPg.Controls(0), DeliveryGrid).Name <> curGrid.Name Then frm.AmsListBox1.Items.Add(outPg.Text)
                        End If
                    Next

                    ' Preselects the first target when there is at least one.
                    If frm.AmsListBox1.Items.Count > 0 Then frm.AmsListBox1.SelectedIndex = 0

                    frm.StartPosition = FormStartPosition.CenterParent

                    frm.GridSelectedFileName = fp.ShortName
                    frm.ShowDialog(Me)

                    If (frm.DialogResult = Windows.Forms.DialogResult.OK) Then

                        If (Not frm.PageName Is Nothing) Then

                            ' Pages the user created in the dialog are added here if no page has
                            ' that text yet. Each one is also recorded in MuClientOutPages unless
                            ' a row already exists for this user, page text and FILES_TAB_INDEX.
                            If frm.newPages.Count > 0 Then
                                For i = 0 To frm.newPages.Count - 1
                                    PageExists = False

                                    ' Existing pages are matched by their Text.
                                    For Each outPg In AmsFiles.Pages
                                        If outPg.Text = Convert.ToString(frm.newPages(i)) Then
                                            PageExists = True
                                            Exit For
                                        End If
                                    Next

                                    If PageExists = False Then
                                        params = New Object() {Convert.ToString(frm.newPages(i))}
                                        ' Invoke runs AddOutPageMarshaler on the form's UI thread
                                        ' with the page text as its only argument.
                                        Invoke(AddOutPageMarshaler, params)

                                        ' The second scan matches by Name, so outPg points at the
                                        ' new page and its TabIndex is what the insert stores as
                                        ' OutPageIndex.
                                        For Each outPg In AmsFiles.Pages
                                            If ((outPg.Name = Convert.ToString(frm.newPages(i)))) Then
                                                PageExists = True
                                                Exit For
                                            End If
                                        Next

                                        If (oAcntDb.ExecuteScaler("Select OutPageIndex from MuClientOutPages Where UserName='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and OutPageText='" & cUtils.CleanSqlString(Convert.ToString(frm.newPages(i))) & "' and TabPageIndex=" & FILES_TAB_INDEX) Is Nothing) Then
                                            ' A fresh Guid string becomes the OutPageID of the new
                                            ' page row.
                                            Dim pageGuid As Guid = Guid.NewGuid()
                                            strSeq = pageGuid.ToString
                                            If oAcntDb.ExecuteNonQuery("Insert into MuClientOutPages(OutPageIndex, OutPageText, TabPageIndex, UserName, OutPageID)  values(" & outPg.TabIndex & ", '" & cUtils.CleanSqlString(Convert.ToString(frm.newPages(i))) & "'," & FILES_TAB_INDEX & ", '" & Replace(oConn.UserID.ToUpper, "'", "''") & "', '" & strSeq & "')") = -1 Then
                                                Throw New Exception("Couldn't Insert Page " & Convert.ToString(frm.newPages(i)))
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' Moves the file by setting ClientLoc to the chosen page name in upper
                            ' case. Row removal and the destination grid refresh follow only when
                            ' the update does not return -1.
                            i = oPgmsDb.ExecuteNonQuery("Update DeliverDtl dt Set dt.ClientLoc='" & cUtils.CleanSqlString(frm.PageName.ToUpper) & "' Where dt.FileName= '" & Replace(fp.ShortName.ToUpper, "'", "''") & "' And SeqNo='" & Replace(fp.SequenceNo, "'", "''") & "' AND Via='" & Replace(oConn.UserID.ToUpper, "'", "''") & "' and Acnt='" & Replace(oConn.Company.ToUpper, "'", "''") & "'")
                            If i = -1 Then
                                Throw New Exception("There was an error moving the file to the Deleted page.")
                            Else
                                curGrid.Rows.Remove(curGrid.FindRowWithFileName(fp.ShortName, fp.SequenceNo).Index)
                                curGridDest = GetFilesGridFromPageName(frm.PageName)
                                If (Not curGridDest Is Nothing) Then
                                    curGridDest.DownLoaded = False
                                Else
                                    Throw New Exception("Couldn't find Destination Grid (GetFileGridFromPageName)")
                                End If
                            End If
                        ElseIf Not frm.FileName Is Nothing Then
                            ' When the dialog returned a file path instead of a page, the local
                            ' file is copied there and the source stays. CopyTo without overwrite
                            ' raises an IOException if the target exists, and that is shown as a
                            ' message, not as an error.
                            Dim fi As New System.IO.FileInfo(fp.FileName)
                            If fi.Exists Then
                                Try
                                    fi.CopyTo(frm.FileName)
                                Catch ex As IOException
                                    XtraMessageBox.Show(Me, ex.Message, "Move File IO Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End Try
                            Else
                                Throw New Exception("Could not move file!")
                            End If
                        End If
                    End If
                    ' The dialog is closed and cleared here, so the Finally block skips closing it
                    ' again.
                    If Not frm Is Nothing Then
                        frm.Close()
                        frm = Nothing
                    End If
                Case FileProc.FileProcFunction.Export
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Export File) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)

                    Dim fi As New System.IO.FileInfo(fp.FileName)

                    If fi.Exists Then

                        Dim sfd As New SaveFileDialog

                        With sfd
                            .Title = "Choose where to Export the PDF File"
                            .Filter = "(*.PDF)|*.PDF"
                            .InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                            .ShowDialog(Me)

                            ' An empty FileName is taken as cancel, since the ShowDialog result is
                            ' not checked.
                            If .FileName <> String.Empty Then

                                ' Runs the report viewer hidden on the quoted source path with
                                ' /PDF. Because Wait is True, the call blocks until that process
                                ' exits, and only then is the PDF looked for.
                                Shell(mReportViewerExePath & " " & Chr(34) & fp.FileName & Chr(34) & " /PDF", AppWinStyle.Hide, True)

                                ' The PDF is expected next to the source with the same base name.
                                ' For example, C:\x\rep.ARF has length 12 and extension length 4,
                                ' which gives C:\x\rep plus .PDF.
                                Dim fn As String = fp.FileName.Substring(0, fp.FileName.Length - fi.Extension.Length) & ".PDF"

                                Dim fiPdf As New IO.FileInfo(fn)
                                If fiPdf.Exists Then
                                    ' The check is case-insensitive, so "out.pdf" is kept and
                                    ' "out" becomes "out.PDF".
                                    If sfd.FileName.ToUpper.EndsWith(".PDF") = False Then
                                        sfd.FileName += ".PDF"
                                    End If
                                    Try
                                        ' Overwrites the chosen target, then deletes the
                                        ' intermediate PDF beside the source.
                                        fiPdf.CopyTo(sfd.FileName, True)
                                        fiPdf.Delete()
                                    Catch ex As IOException
                                        XtraMessageBox.Show(Me, ex.Message, "Export File IO Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End Try
                                Else
                                    Throw New Exception("PDF could not be found. Pdf: " & fiPdf.FullName & ", copying to: " & sfd.FileName)
                                End If
                            End If
                        End With
                        If Not sfd Is Nothing Then sfd.Dispose()
                    Else
                        Throw New Exception("File could not be exported!")
                    End If


                Case FileProc.FileProcFunction.SaveAs
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Save As) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)

                    Dim fi As New System.IO.FileInfo(fp.FileName)
                    If fi.Exists Then
                        Dim saveFrm As New SaveFileDialog
                        With saveFrm
                            .Title = "Choose where to Save the File"
                            ' The first filter entry uses the source's own extension. For example,
                            ' ".TXT" gives "(*.TXT)|*.TXT|(*.*)|*.*".
                            .Filter = "(*" & fi.Extension & ")|*" & fi.Extension & "|(*.*)|*.*"
                            .InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                            .ShowDialog(Me)
                            Try
                                ' Copies with overwrite; the dialog's own prompt is the only guard
                                ' for an existing file.
                                If .FileName <> String.Empty Then fi.CopyTo(saveFrm.FileName, True)

                            Catch ex As IOException
                                XtraMessageBox.Show(Me, ex.Message, "Save As IO Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End Try
                        End With
                        If Not saveFrm Is Nothing Then saveFrm.Dispose()
                    Else
                        Throw New Exception("File could not be saved!")
                    End If
                ' Leave only logs; the shared cleanup below still runs.
                Case FileProc.FileProcFunction.Leave
                    GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Leave File) - fileNoPath " & fp.ShortName & ", SeqNo " & fp.SequenceNo)

            End Select
            ' Unless the choice is DontClose, the local copy is deleted when DisableDocumentCache
            ' is set. The row is shown as not downloaded only when no destination grid was set,
            ' and any error in this step is ignored.
            If fp.FileProcFunc <> FileProc.FileProcFunction.DontClose Then
                If UserSettingsSavedInDatabaseOnServer.UserSettings.DisableDocumentCache Then
                    Try
                        File.Delete(fp.FileName)
                        If curGridDest Is Nothing Then curGrid.ChangeRowStyle(fp.ShortName, fp.SequenceNo, curGrid.csNotDownloaded)
                    Catch ex As Exception

                    End Try
                End If
            End If
            fp = Nothing
            ' Purges closed entries again after this one is finished.
            mFileProcs.RemoveClosedFileProcs()
            ' Focus goes back to the command line only when no MDI child is still open.
            If Me.MdiChildren.Length = 0 Then
                FocusToCommandLine()
            End If
        Catch ex As Exception
            ' Every failure above ends here and is shown to the user. Database updates and row
            ' removals already made stay in place.
            GarreFenDlg.ShowError("An error occurred in ShellProcCommitUsersChoice.", ex)
        Finally
            GarreFenDlg.LogMessage("ShellProcCommitUsersChoice (Exit) - Thread id " + System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            If Not frm Is Nothing Then
                frm.Close()
                frm = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user choose a file and opens it through OpenThisFile. Cancel exits early, and the
    ''' Finally block disposes the dialog on every path.
    ''' </summary>
    Protected Sub OpenFile()
        Dim dlg As OpenFileDialog
        Dim result As DialogResult
        Dim i As Integer
        Dim filter As String
        Try
            dlg = New OpenFileDialog

            With dlg
                .Title = "Open AMS File"

                filter = String.Empty
                ' Joins the non-Nothing filter entries with "|". For example, entries A, Nothing,
                ' B give "A|B", and no entries give an empty filter.
                For i = 0 To mstrFileFilters.Length - 1
                    If (Not mstrFileFilters(i) Is Nothing) Then
                        If filter.Length > 0 Then
                            filter = filter & "|" & mstrFileFilters(i)
                        Else
                            filter = filter & mstrFileFilters(i)
                        End If
                    End If
                Next

                .Filter = filter

                result = .ShowDialog
                If (result <> Windows.Forms.DialogResult.OK) Then
                    Exit Sub
                End If
            End With

            OpenThisFile(dlg.FileName)

            dlg.Dispose()
        Catch ex As Exception
            ShowError("An error occurred in mdiMain:OpenFile", ex)
        Finally
            If (Not dlg Is Nothing) Then
                dlg.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens a path in a viewer child form chosen by its extension. Paths with no matching viewer
    ''' go to OpenFile(String) instead.
    ''' </summary>
    Private Sub OpenThisFile(ByVal strFileName As String)
        Dim CurCursor As Cursor
        Dim frm As TelvaRen.TelvaRenMDIChildForm
        Try
            ' The current cursor is saved so the Finally block can restore it after the wait
            ' cursor.
            CurCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            frm = AllocateTelvaRenMDIChildForm(strFileName)
            If (Not frm Is Nothing) Then
                frm.Initialize()
                ' Closed is handled by CloseTelvaRenChildForm, and the handler is attached before
                ' the file is loaded.
                AddHandler frm.Closed, AddressOf CloseTelvaRenChildForm

                frm.OpenFile(strFileName)

                ' Report files get extra handling. A report that loaded with an error is closed at
                ' once; otherwise the form gets a delegate for updating the preferences of every
                ' open report viewer.
                If strFileName.ToUpper.EndsWith(".ARF") Then
                    If CType(frm, PelteRel.ReportViewerForm).ReportHasError Then
                        frm.Close()
                        Exit Sub
                    End If
                    CType(frm, PelteRel.ReportViewerForm).UpdateAllOpenReportPrefs = AddressOf UpdateAllOpenReportViewersPreferences
                End If
            Else
                OpenFile(strFileName)
            End If

        Catch ex As Exception
            ' On failure, a form that was already allocated is disposed before the error is
            ' considered.
            If (Not frm Is Nothing) Then
                frm.Dispose()
            End If
            ' A UIHelperException is shown only when AllowSendToDRADEREX is set; every other exception
            ' is always shown.
            If (TypeOf (ex) IsNot TelvaRen.UIHelperException OrElse CType(ex, TelvaRen.UIHelperException).AllowSendToDRADEREX) Then
                ShowError("An error occurred in mdiMain:OpenMdiChild", ex)
            End If
        Finally
            Me.Cursor = CurCursor
        End Try
    End Sub

    ''' <summary>
    ''' Maps the uppercased extension to a new viewer form, so ".jpg" and ".JPG" both give an image
    ''' viewer. Unknown extensions and paths without one return Nothing, which sends OpenThisFile to
    ''' its other path.
    ''' </summary>
    Private Function AllocateTelvaRenMDIChildForm(ByVal strFileName As String) As TelvaRen.TelvaRenMDIChildForm
        Dim strExt As String = Path.GetExtension(strFileName).ToUpper
        Try
            Select Case strExt
                Case ".ARF"
                    Return New PelteRel.ReportViewerForm()
                Case ".JPG", ".PNG", ".ICO", ".PCX", ".GIF", ".BMP"
                    Return New LanviBex.ImgViewer
                Case ".TXT", ".LOG", ".CSV", ".TAB"
                    Return New lanviLio.TextViewer
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            ShowError("An error occurred AllocatingUIHelperChildForm", ex)
        End Try
    End Function

    ''' <summary>
    ''' Opens a file in a text viewer wrapped in a new FileProc marked as not a shell process. The
    ''' form gets the main window's icon and the file name before OpenFile runs.
    ''' </summary>
    Private Sub OpenTextViewer(ByVal FileName As String)

        Dim fp As New FileProc
        Try
            fp.UIChildForm = New lanviLio.TextViewer
            fp.UIChildForm.Icon = Me.Icon
            CType(fp.UIChildForm, lanviLio.TextViewer).FileName = FileName
            fp.ShellProc = False
            fp.UIChildForm.OpenFile(FileName)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OpenTextViewer.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Clicking the bytes progress box on the status bar hides the on-screen keyboard and shows
    ''' connection info.
    ''' </summary>
    Private Sub StatusBarMdiMain1_BytesProgressBoxOnStatusLineClicked() Handles StatusBarMdiMain1.BytesProgressBoxOnStatusLineClicked
        HideKeyboard()
        ShowConnectionInfo()
    End Sub
    Private Sub HideKeyboard()
        StatusBarMdiMain1.pbKeyboard.HideKeyboard()
    End Sub
    ''' <summary>
    ''' Records user activity and shows the connection info window owned by this form. The window is
    ''' centered when it fits and is never shown twice.
    ''' </summary>
    Private Sub ShowConnectionInfo()

        HideKeyboard()
        cUtils.UpdateLastUserActiveDateAndTime()

        ' When the main window is smaller than the info window in either dimension, the info
        ' window is placed 50 pixels right of and below the main window's top-left corner.
        If (Me.Width < mConnectionInfo.Width OrElse Me.Height < mConnectionInfo.Height) Then

            mConnectionInfo.Location = New Point(Me.Location.X + 50, Me.Location.Y + 50)
        Else
            ' Centers over the main window. For example, a 1000x800 window at (100,100) and a
            ' 400x300 info window give (400,350).
            mConnectionInfo.Location = New Point(Me.Left + (Me.Width - mConnectionInfo.Width) / 2, Me.Top + (Me.Height - mConnectionInfo.Height) / 2)
        End If

        If Not mConnectionInfo.Visible Then
            mConnectionInfo.Show(Me)
        End If
    End Sub

End Class
