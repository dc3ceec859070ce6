' Lets the user pick a page name from a list box or add a new one, and hands the result back
' through PageName. Selecting an item clears FileName and records the item text as PageName, and a
' double-click sets the dialog result to OK. The new-page button prompts for a name and runs three
' checks: 1 to 32 characters, no INBOX or DELETED prefix, and no case-insensitive duplicate. A
' name that passes is appended to both newPages and the list, then selected. Errors are reported
' through GarreFenDlg.ShowError rather than thrown.
Imports Draderex.Utils

''' <summary>
''' Page picker dialog. The caller reads PageName after it closes, and newPages gets each name that
''' passes the length, reserved-name and duplicate checks.
''' </summary>
Public Class FileMaint
    ''' <summary>
    ''' This class only ever sets mFileName to Nothing, on each selection change, and FileName
    ''' exposes it read-only.
    ''' </summary>
    Private mFileName As String
    Private mPageName As String
    Private mGridSelectedFileName As String
    Public newPages As New ArrayList

    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get

    End Property
    Public ReadOnly Property PageName() As String
        Get
            Return mPageName
        End Get

    End Property

    Public Property GridSelectedFileName() As String
        Get
            Return mGridSelectedFileName
        End Get
        Set(ByVal value As String)
            mGridSelectedFileName = value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()

    End Sub

    Private Sub AmsListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AmsListBox1.SelectedIndexChanged
        Try
            mFileName = Nothing
            ' Convert.ToString turns a Nothing SelectedItem into an empty string, so a cleared
            ' selection leaves PageName as "" rather than Nothing.
            mPageName = Convert.ToString(AmsListBox1.SelectedItem)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileMaint.AmsListBox1_SelectedIndexChanged", ex)
        End Try

    End Sub

    Private Sub cmdNewPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewPage.Click
        Try
            ' TrimEnd removes only trailing whitespace, so leading spaces stay and count toward
            ' the length; an empty reply gives length 0 and no action.
            Dim newPageName As String = InputBox("Enter a Name for the new page.", "New Page", "My New Page", -1, -1).TrimEnd
            ' Accepts 1 to 32 characters; a 33-character name goes to the too-long branch, while
            ' an empty one falls through with no message.
            If newPageName.Length > 0 AndAlso newPageName.Length < 33 Then
                ' This is a prefix test after upper-casing, so "Inbox2" or "deleted items" are
                ' rejected as well.
                If newPageName.ToUpper.StartsWith("INBOX") Or _
                   newPageName.ToUpper.StartsWith("DELETED") Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Page names 'INBOX' and 'DELETED' are reserved for the AMS Client. Please choose a different name.", "Name in use!", MessageBoxButtons.OK)
                Else
                    For i As Integer = 0 To AmsListBox1.Items.Count - 1
                        ' The comparison is case-insensitive, so "my page" counts as a duplicate
                        ' of "My Page".
                        If Convert.ToString(AmsListBox1.Items(i)).ToUpper = newPageName.ToUpper Then
                            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The Page Name '" & newPageName & "' has already been added to the list. Choose a different name.", "Item Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    Next

                    newPages.Add(newPageName)
                    AmsListBox1.Items.Add(newPageName)
                    ' Selecting the appended last item makes the new name the current choice.
                    AmsListBox1.SelectedIndex = AmsListBox1.Items.Count - 1
                End If
            ElseIf newPageName.Length > 32 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The Page Name '" & newPageName & "' is too long. The limit is 32 characters.", "Name too long", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileMaint.cmdNewPage_Click", ex)
        End Try

    End Sub

    Private Sub AmsListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AmsListBox1.DoubleClick
        ' When the form is shown modally, setting DialogResult closes it so the caller can read
        ' PageName.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
