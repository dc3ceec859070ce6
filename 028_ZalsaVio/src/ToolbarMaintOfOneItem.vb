' Lets the user set one toolbar item to either an icon or a short text, and enables OK only when
' the chosen mode has a value. The radio-button handlers switch which input is active, and text
' edits revalidate in text mode. The icon picker opens modally, starting at the current index. On
' OK it updates the preview on the first toolbar item and the stored index.
Imports Draderex.Utils

Public Class ToolbarMaintOfOneItem
    ''' <summary>
    ''' -1 means no icon is chosen; the rbIcon handler checks it, and cmdOk_Click sets it in text
    ''' mode.
    ''' </summary>
    Private mSelectedIconIndex As Integer

    Property SelectedIconIndex() As Integer
        Get
            Return mSelectedIconIndex
        End Get
        Set(ByVal value As Integer)
            mSelectedIconIndex = value
        End Set
    End Property

    Private Sub rbIcon_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbIcon.CheckedChanged
        If rbIcon.Checked Then
            cmdChangeIcon.Enabled = True
            txtShortText.Enabled = False
            ' With no icon chosen, OK stays disabled and the icon picker
            ' opens at once, so icon mode cannot be accepted without an icon.
            If mSelectedIconIndex = -1 Then
                cmdOk.Enabled = False
                cmdChangeIcon_Click(Nothing, Nothing)
            Else
                cmdOk.Enabled = True
            End If

        End If
    End Sub

    Private Sub rbShortText_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbShortText.CheckedChanged
        If rbShortText.Checked Then
            cmdChangeIcon.Enabled = False
            txtShortText.Enabled = True
            CheckShortText()
        End If
    End Sub

    Private Sub txtShortText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortText.TextChanged
        If rbShortText.Checked Then CheckShortText()
    End Sub
    Private Sub CheckShortText()
        ' Any non-empty text, even a single space, enables OK.
        If txtShortText.Text.Length = 0 Then
            cmdOk.Enabled = False
        Else
            cmdOk.Enabled = True
        End If
    End Sub

    Private Sub cmdChangeIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChangeIcon.Click
        Try

            Dim frm As New IconViewer

            With frm
                .SelectedIconIndex = mSelectedIconIndex
                .SetupIconListView(MdiMainFrm.imgListIcons)
                .StartPosition = FormStartPosition.CenterParent
                ' Cancel leaves the index, preview and OK state unchanged, so icon mode entered
                ' with no icon keeps OK disabled.
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ToolStrip.Items(0).Image = MdiMainFrm.imgListIcons.Images(.SelectedIconIndex)
                    mSelectedIconIndex = .SelectedIconIndex
                    Me.cmdOk.Enabled = True
                End If
                .Dispose()
                frm = Nothing
            End With


        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdChangeIcon_Click.", ex)
        End Try
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If rbShortText.Checked Then
            ' Text mode discards any chosen icon, leaving -1 as the marker of a text item.
            mSelectedIconIndex = -1
        End If
    End Sub
End Class
