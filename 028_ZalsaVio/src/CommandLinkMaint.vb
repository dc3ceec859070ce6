' A dialog that lists page names and lets the user add new ones through an input box. Each new
' name is trimmed at the end, held to 32 characters and checked case-insensitively against the
' list before being added to both the list box and mNewPages. PageName exposes the last name
' typed. Double-clicking an entry closes the dialog with an OK result.
Imports DevExpress.XtraEditors
Imports Draderex.Utils

Public Class CommandLinkMaint
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects each name accepted by cmdNewPage_Click, in entry order.
    ''' </summary>
    Public mNewPages As New ArrayList
    Private mReturnKeyClicked As Boolean
    Private mPageName As String

    ''' <summary>
    ''' Holds the last input, set before validation, so it may be a rejected or empty name.
    ''' </summary>
    ReadOnly Property PageName() As String
        Get
            Return mPageName
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub AmsListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AmsListBox1.DoubleClick
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdNewPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewPage.Click
        Try
            'Ask the user for a name for a new web page
            mPageName = InputBox("Enter a Name for the new page.", "New Page", "My New Page").TrimEnd()
            'Keeps the dialog open
            DialogResult = Windows.Forms.DialogResult.None
            ' Only trailing spaces are trimmed, so leading ones count; a 40-character name reports
            ' 8 too long.
            If mPageName.Length > 32 Then
                XtraMessageBox.Show(Me, "The Page Name '" & mPageName & "' is " & (mPageName.Length - 32) & " too long. " & 32 & " characters is the limit.", "Item Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf mPageName.Length > 0 Then
                For i As Integer = 0 To Me.AmsListBox1.Items.Count - 1
                    ' Upper-casing both sides makes "Home" match "HOME".
                    If Convert.ToString(AmsListBox1.Items(i)).ToUpper = mPageName.ToUpper Then
                        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The Page Name '" & mPageName & "' has already been added to the list. Choose a different name.", "Item Exists", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Next
                mNewPages.Add(mPageName)
                With AmsListBox1
                    .Items.Add(mPageName)
                    .SelectedIndex = .Items.Count - 1
                End With
            End If
            ' Also reached when the input is empty, as when the input box is cancelled.
            ActiveControl = cmdOK
        Catch ex As System.Exception
            GarreFenDlg.ShowError("An error occurred in AmsMain.CommandLinkMaint.cmdNewPage_Click", ex)
        End Try
    End Sub

End Class
