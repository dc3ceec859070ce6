' Runs a modal dialog that either saves the current grid layout under a typed name or loads one
' picked from a list of saved names. The mode is fixed by mSavingGridSettings before the form
' loads. Picking a list entry copies its name into the text box and allows deletion, while typing
' in the box disallows it again. Confirming sets DialogResult for the caller, and deleting calls
' back through the DeleteGridSetting delegate for each selected name while recording whether the
' name in CurrentSettingDesc was among them.
Imports Draderex.Utils

Public Class GridSettingsMaint

    Public Delegate Sub DeleteGridSettingsDelegate(ByVal GridSettingToDelete As String)
    ''' <summary>
    ''' Callback supplied by the caller that removes one saved setting by its name. cmdDelete_Click
    ''' calls it once per selected list entry, so it must be set before a deletion is confirmed.
    ''' </summary>
    Private mDeleteGridSetting As DeleteGridSettingsDelegate

    Public Property DeleteGridSetting() As DeleteGridSettingsDelegate
        Get
            Return mDeleteGridSetting
        End Get
        Set(ByVal value As DeleteGridSettingsDelegate)
            mDeleteGridSetting = value
        End Set
    End Property
    ''' <summary>
    ''' Chooses save or load mode. GridSettings_Load reads it, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Public mSavingGridSettings As Boolean
    Private mCurrentSettingDesc As String = ""
    Public Property CurrentSettingDesc() As String
        Get
            Return mCurrentSettingDesc
        End Get
        Set(ByVal value As String)
            mCurrentSettingDesc = value
        End Set
    End Property
    ''' <summary>
    ''' Becomes True when a deleted name equals CurrentSettingDesc. This form never clears it, so
    ''' the caller can check it after the dialog closes.
    ''' </summary>
    Private mDeletedCurrentGridSetting As Boolean
    Public ReadOnly Property DeletedCurrentGridSetting() As Boolean
        Get
            Return mDeletedCurrentGridSetting
        End Get
    End Property


    Private Sub GridSettings_Load(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If mSavingGridSettings Then
                Me.Text = "Save Grid Settings"
                cmdSave.Text = "&Save"
            Else
                Me.Text = "Load Grid Settings"
                cmdSave.Text = "&Load"
            End If

            cmdDelete.Enabled = False
            ' The description can be typed only in save mode. In load mode it is filled by picking
            ' a list entry.
            txtDesc.Enabled = mSavingGridSettings

            Me.Opacity = 50
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in " & _
                    "GridSettings.GridSettings_Load.", ex)
        End Try
    End Sub

    'This closes the window without taking any action
    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles cmdSave.Click
        ' A name containing a pipe is refused, and DialogResult None keeps the dialog open.
        If txtDesc.Text.Contains("|") Then
            DevExpress.XtraEditors.XtraMessageBox.Show( _
                    "Description may not contain |", _
                    "Invalid character", MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.None
        ElseIf lbSettings.Items.Contains(txtDesc.Text) Then
            If mSavingGridSettings Then
                If DevExpress.XtraEditors.XtraMessageBox.Show( _
                        txtDesc.Text & _
                        " exists, do you want to " & _
                        "overwrite with the current settings?", _
                        "Overwrite Settings?", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' OK is set here as well, so the caller receives OK and the confirmed name
                    ' even when this runs from a double-click.
                    mCurrentSettingDesc = txtDesc.Text
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            ' The name is not in the list. Load mode is recognised by the button caption set in
            ' GridSettings_Load, and closing with DialogResult None means the caller does not
            ' receive OK. Save mode accepts the new name.
            If cmdSave.Text.Contains("Load") Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                Me.Close()
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    'Double-clicking on the saved settings will simulate pressing the button
    Private Sub lbSettings_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSettings.DoubleClick
        cmdSave_Click(sender, e)
    End Sub

    'Select the item from the list with the mouse
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSettings.SelectedIndexChanged
        ' Setting the text raises txtDesc_TextChanged, which disables Delete, so Delete must be
        ' enabled after this line.
        txtDesc.Text = lbSettings.SelectedItem
        cmdDelete.Enabled = True
    End Sub

    'If we are not selecting an item from the list, then delete just doesn't make sense
    Private Sub txtDesc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        cmdDelete.Enabled = False
    End Sub

    'delete the selected items now from the listbox
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim i As Integer
            Dim lbItem As Object
            ' cmdDelete's DialogResult is None, so the dialog stays open after this handler,
            ' whatever the answer.
            If DevExpress.XtraEditors.XtraMessageBox.Show( _
                    "Are you sure you want to delete the " & _
                    "saved grid settings named " & txtDesc.Text & "?", _
                    "Delete?", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Counts down because removing an entry from Items also drops it from
                ' SelectedItems. With A and B selected, B at index 1 goes first and A stays at
                ' index 0.
                For i = lbSettings.SelectedItems.Count - 1 To 0 Step -1
                    lbItem = lbSettings.SelectedItems(i)
                    mDeleteGridSetting.Invoke(lbItem.ToString)
                    If lbItem.ToString = mCurrentSettingDesc Then mDeletedCurrentGridSetting = True
                    lbSettings.Items.Remove(lbItem)
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in " & _
                    "GridSettings.cmdDelete_click.", ex)
        End Try

    End Sub
End Class
