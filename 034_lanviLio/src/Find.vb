Option Strict On
Public Class Find
    Private mTextViewerToSearch As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' The form only reads this box when Find is clicked; if it was never set, the click's Catch
    ''' block reports the error.
    ''' </summary>
    Public Property TextViewerToSearch() As System.Windows.Forms.RichTextBox
        Get
            Return mTextViewerToSearch
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            mTextViewerToSearch = Value
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnClose.Click
        ' TopMost is cleared before the form closes.
        Me.TopMost = False
        Me.Close()
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles btnFind.Click

        Try
            Dim StartSearchFrom, FoundIndex As Integer

            ' Down searches from a start point to the end of the text; Up searches from 0 back to
            ' the current selection start with Reverse, so it finds the nearest earlier hit.
            If rdbDown.Checked Then
                ' No caret movement and no selection means the search starts at the top of the
                ' text.
                If TextViewerToSearch.SelectionStart = 0 AndAlso TextViewerToSearch.SelectionLength = 0 Then
                    StartSearchFrom = 0
                ElseIf TextViewerToSearch.SelectionStart + txtFind.Text.Length > TextViewerToSearch.Text.Length Then
                    StartSearchFrom = TextViewerToSearch.SelectionStart
                Else
                    ' This branch skips past the current hit; for example, a selection at 10 with
                    ' a 4-character term starts at 14.
                    StartSearchFrom = TextViewerToSearch.SelectionStart + txtFind.Text.Length
                End If
                'Find(text to be found, start char   index, end char index, options)
                FoundIndex = Me.TextViewerToSearch.Find(txtFind.Text, StartSearchFrom, TextViewerToSearch.Text.Length, System.Windows.Forms.RichTextBoxFinds.None)
            Else
                'Find(text to be found, start char   index, end char index, options)
                FoundIndex = Me.TextViewerToSearch.Find(txtFind.Text, 0, TextViewerToSearch.SelectionStart, System.Windows.Forms.RichTextBoxFinds.Reverse)
            End If
            ' Mono's RichTextBox.Find returns the hit without selecting it, so the hit is selected
            ' here, as Find does on Windows; the next search starts from it.
            If FoundIndex <> -1 Then TextViewerToSearch.Select(FoundIndex, txtFind.Text.Length)


            ' Find returns -1 when there is no match in the range.
            If FoundIndex = -1 Then
                Dim DRADEREXMsgBox As New Draderex.Utils.draderexMessageBox
                DRADEREXMsgBox.MsgBox(Me.Handle.ToInt32, "No more occurrences could be found.", "Not Found!", Draderex.Utils.draderexMessageBox.mbFlags.TASKMODAL)
            End If
            ' The term is saved on TextViewer whether or not a match was found.
            TextViewer.mLastTextToFind = txtFind.Text
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in Find.btnFind_Click", ex)
        End Try

    End Sub


    Private Sub Find_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtFind.Focus()
    End Sub

    ''' <summary>
    ''' Both direction buttons return focus to the search box.
    ''' </summary>
    Private Sub rdbDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbDown.Click, rdbUp.Click
        txtFind.Focus()
    End Sub
End Class
