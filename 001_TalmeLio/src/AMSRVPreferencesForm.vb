' Runs a dialog for editing report viewer preferences: page scaling, page continuity, margin
' display, and three report colors (left header, right header, line). OnLoad clones the viewer's
' preferences, so edits go to the copy in mPreferences rather than the live object. Color edits
' also go straight to the cached ReportFormatter when a report is open, so the change shows at
' once. Colors can be loaded from or saved to a color file. The OK button copies the colors back
' to the viewer's preferences and writes them to an INI file in the user profile.
Imports Draderex.Utils

Public Class AMSRVPreferencesForm
    Inherits System.Windows.Forms.Form
    Private mViewer As Viewer
    ''' <summary>
    ''' Cached by the Viewer setter, and only when the viewer already holds a report; the color code
    ''' uses it only while ReportOpen is true.
    ''' </summary>
    Private mReportFormatter As ReportFormatter
    Private mPreferences As TalmeLio.AMSRVPreferences
    Private mColors As AMSReportColors
    ''' <summary>
    ''' Uses the dialog filter syntax of description, then a pipe, then a pattern. The open and save
    ''' dialogs append an "All Files" pair to it.
    ''' </summary>
    Private Shared DRADEREXReportColorsFilter As String = "DRADEREX Viewer Colors File (*.avc)|*.avc"
    Public Property Viewer() As Viewer
        Get
            Return Me.mViewer
        End Get
        Set(ByVal Value As Viewer)
            ' Value is dereferenced right away, so this setter needs a non-null viewer.
            Me.mViewer = Value
            If Me.mViewer.Report IsNot Nothing Then
                Me.mReportFormatter = Me.mViewer.Report.ReportFormatterObject
            End If
        End Set
    End Property

    Public ReadOnly Property ModifiedPreferences() As AMSRVPreferences
        Get
            Return Me.mPreferences
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the user confirms a color, and then writes that color back through
    ''' clr. Both a cancel and an exception return False. The Finally block disposes the dialog even
    ''' on the early Return.
    ''' </summary>
    Private Function ShowColorDialog(ByRef clr As Color) As Boolean
        Dim DraderexColorDlg As ColorDialog
        Dim Res As Boolean = False
        Try
            DraderexColorDlg = New ColorDialog()
            With DraderexColorDlg
                .FullOpen = True
                .Color = clr
                If Not .ShowDialog() = DialogResult.OK Then Return False
                clr = .Color
                Res = True
            End With
        Catch e As Exception
            ' Errors are shown here and not rethrown, so callers see only a False result.
            DevExpress.XtraEditors.XtraMessageBox.Show(e.Message, "Select Color Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Finally
            If DraderexColorDlg IsNot Nothing Then DraderexColorDlg.Dispose()
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Pushes mColors into the three swatch labels and repaints the gradient preview. When a report
    ''' is open, it also sends the colors to the formatter and repaints the report panel, keeping
    ''' the preview and the report in step after a file load.
    ''' </summary>
    Private Sub SetColors()
        With Me.mColors
            Me.mlblLeft.BackColor = .LeftHeader
            Me.mlblRight.BackColor = .RightHeader
            Me.mlblLine.BackColor = .Line
        End With
        Me.mlblGradient.Invalidate()
        If Me.mViewer.ReportOpen Then
            Dim RepForm As ReportFormatter = Me.mReportFormatter
            RepForm.SetLineColor(Me.mColors.Line)
            RepForm.SetLeftHeaderColor(Me.mColors.LeftHeader)
            RepForm.SetRightHeaderColor(Me.mColors.RightHeader)
            Me.mViewer.mReportViewPanel.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The reverse of SetColors: reads the swatch labels back into mColors so that a save writes
    ''' what the user sees.
    ''' </summary>
    Private Sub GetColors()
        With Me.mColors
            .LeftHeader = Me.mlblLeft.BackColor
            .RightHeader = Me.mlblRight.BackColor
            .Line = Me.mlblLine.BackColor
        End With
    End Sub

    Private Sub mbtnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOpen.Click
        Dim DraderexOpenDlg As OpenFileDialog
        Try
            DraderexOpenDlg = New OpenFileDialog()
            With DraderexOpenDlg
                .Title = "Open Report Colors"
                .Filter = DRADEREXReportColorsFilter & "|All Files (*.*)|*.*"
                ' Exit Sub inside Try still runs Finally, so the dialog is disposed and the cursor
                ' is reset on cancel.
                If Not .ShowDialog() = DialogResult.OK Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ' Refresh forces a repaint, so the wait cursor shows before the file read can
                ' block.
                Me.Refresh()
                Me.mColors.Deserialize(.FileName)
                Me.SetColors()
                ' The title bar shows which color file is loaded.
                Me.Text = "Report Colors - " & .FileName
            End With
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Open Report Colors Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Finally
            If DraderexOpenDlg IsNot Nothing Then DraderexOpenDlg.Dispose()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mbtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnSave.Click
        Dim DraderexSaveDlg As SaveFileDialog
        Try
            DraderexSaveDlg = New SaveFileDialog()
            With DraderexSaveDlg
                .Title = "Save Report Colors"
                .Filter = DRADEREXReportColorsFilter & "|All Files (*.*)|*.*"
                .OverwritePrompt = True
                If Not .ShowDialog() = DialogResult.OK Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                Me.Refresh()
                Me.GetColors()
                ' Serialize runs after GetColors, so the saved file matches the label colors.
                Me.mColors.Serialize(.FileName)
            End With
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Save Report Colors Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Finally
            If DraderexSaveDlg IsNot Nothing Then DraderexSaveDlg.Dispose()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mbtnSetLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnSetLeft.Click
        Try
            ' BackColor is a property passed ByRef, so the language copies the result back into
            ' the label after the call. This is how the chosen color reaches the swatch.
            If Me.ShowColorDialog(Me.mlblLeft.BackColor) Then
                ' The gradient preview blends the left and right colors, so it must repaint when
                ' either one changes.
                Me.mlblGradient.Invalidate()
                Me.mColors.LeftHeader = Me.mlblLeft.BackColor
                If Me.mViewer.ReportOpen Then
                    Me.mReportFormatter.SetLeftHeaderColor(Me.mColors.LeftHeader)
                    Me.mViewer.mReportViewPanel.Invalidate()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mbtnSetLeft_Click.", ex)
        End Try
    End Sub

    Private Sub mbtnSetRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnSetRight.Click
        Try
            If Me.ShowColorDialog(Me.mlblRight.BackColor) Then
                Me.mlblGradient.Invalidate()
                Me.mColors.RightHeader = Me.mlblRight.BackColor
                If Me.mViewer.ReportOpen Then
                    Me.mReportFormatter.SetRightHeaderColor(Me.mColors.RightHeader)
                    Me.mViewer.mReportViewPanel.Invalidate()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mbtnSetRight_Click.", ex)
        End Try
    End Sub

    Private Sub mbtnSetLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnSetLine.Click
        Try
            ' No gradient repaint here, because the gradient paints only the left and right
            ' colors.
            If Me.ShowColorDialog(Me.mlblLine.BackColor) Then
                Me.mColors.Line = Me.mlblLine.BackColor
                If Me.mViewer.ReportOpen Then
                    Me.mReportFormatter.SetLineColor(Me.mColors.Line)
                    Me.mViewer.mReportViewPanel.Invalidate()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mbtnSetLine_Click.", ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)
            ' The clone keeps edits isolated, so the viewer's own preferences stay unchanged until
            ' OK.
            Me.mPreferences = CType(Viewer.mAMSRVPreferences.Clone(), TalmeLio.AMSRVPreferences)
            With Me.mPreferences
                ' If PageScale matches neither case, neither radio button starts checked. The same
                ' holds for PageContinuity below.
                Select Case .PageScale
                    Case Viewer.PageScaleType.FitInWindow
                        Me.mrbFitInWindow.Checked = True
                    Case Viewer.PageScaleType.FitWidth
                        Me.mrbFitWidth.Checked = True
                End Select
                Select Case .PageContinuity
                    Case Viewer.PageContinuityType.SinglePage
                        Me.mrbSinglePage.Checked = True
                    Case Viewer.PageContinuityType.Continuous
                        Me.mrbContinuous.Checked = True
                End Select
                Me.mchkShowMargins.Checked = .ShowMargins
            End With
            ' From here on, mColors is the object that the swatch, file, and OK handlers read and
            ' update.
            Me.mColors = Me.mPreferences.AMSReportColors
            With Me.mColors
                Me.mlblLeft.BackColor = .LeftHeader
                Me.mlblRight.BackColor = .RightHeader
                Me.mlblLine.BackColor = .Line
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.OnLoad.", ex)
        End Try
    End Sub

    Private Sub mlblGradient_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mlblGradient.Paint
        Dim GradientBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Try
            Dim StartPoint As New Point(0, 10)
            ' The brush runs horizontally from x = 0 to the label width at y = 10. For a 200-pixel
            ' label, the left color sits at x 0 and blends fully into the right color at x 200.
            ' The full label height gets the same blend.
            GradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(StartPoint, New Point(Me.mlblGradient.Width, 10), Me.mlblLeft.BackColor, Me.mlblRight.BackColor)
            e.Graphics.FillRectangle(GradientBrush, 0, 0, Me.mlblGradient.Width, Me.mlblGradient.Height)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mlblGradient_Paint.", ex)
        Finally
            ' If the brush constructor throws, GradientBrush stays Nothing, and this check skips
            ' the Dispose.
            If GradientBrush Is Nothing = False Then GradientBrush.Dispose()
        End Try
    End Sub

    Private Sub mrbFitInWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbFitInWindow.Click
        Try
            ' Writes only to the cloned preferences. Page settings reach the caller through
            ' ModifiedPreferences, not through the OK handler.
            Me.mPreferences.PageScale = Viewer.PageScaleType.FitInWindow
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mrbFitInWindow_Click.", ex)
        End Try
    End Sub

    Private Sub mrbFitWidth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbFitWidth.Click
        Try
            Me.mPreferences.PageScale = Viewer.PageScaleType.FitWidth
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mrbFitWidth_Click.", ex)
        End Try
    End Sub

    Private Sub mrbSinglePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbSinglePage.Click
        Try
            Me.mPreferences.PageContinuity = Viewer.PageContinuityType.SinglePage
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mrbSinglePage_Click.", ex)
        End Try
    End Sub

    Private Sub mrbContinuous_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mrbContinuous.Click
        Try
            Me.mPreferences.PageContinuity = Viewer.PageContinuityType.Continuous
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mrbContinuous_Click.", ex)
        End Try
    End Sub

    Private Sub mchkShowMargins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mchkShowMargins.Click
        Try
            ' A CheckBox has already toggled Checked by the time Click fires, so this reads the
            ' new state.
            Me.mPreferences.ShowMargins = Me.mchkShowMargins.Checked
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSRVPreferencesForm.mchkShowMargins_Click.", ex)
        End Try
    End Sub

    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        Try
            ' Only the colors are copied into the viewer's preferences here. The other fields of
            ' the clone stay in mPreferences.
            Viewer.mAMSRVPreferences.AMSReportColors = Me.mPreferences.AMSReportColors
            Dim DRADEREXUserProfileDirectory As New AMSUserProfileDirectory()
            ' The INI path is the file name "AMSRVPreferences.INI" resolved inside the user
            ' profile directory by AMSUserProfileDirectory.
            Dim AMSRVPreferencesProfileFilePath As String = DRADEREXUserProfileDirectory.GetUserProfilePathName("AMSRVPreferences.INI")
            ' The write runs after the color copy, so the INI file holds the newly chosen colors.
            Viewer.mAMSRVPreferences.WriteINIFile(AMSRVPreferencesProfileFilePath)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexRVPreferencesForm.mbtnOK_Click.", ex)
        Finally
        End Try
    End Sub
End Class
