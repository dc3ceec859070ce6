''' <summary>
''' Shows the two touch-keyboard settings held in cUtils as check boxes when the form loads, and
''' writes them back only when OK is clicked; Cancel or Escape closes without saving.
''' </summary>
Public Class amsKeyboardConfig

    Private Sub amsKeyboardConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Get the current configuration for touch keyboard from Utilities.
        chkShowKeyboardIcon.Checked = Draderex.Utils.cUtils.KeyboardIconShouldBeVisible
        chkShowKeyboardOnFieldTouch.Checked = Draderex.Utils.cUtils.ShowKeyboardWhenFieldTouched
        ' KeyPreview lets the form see Escape even while a check box or button has focus.
        Me.KeyPreview = True
    End Sub

    Private Sub amsKeyboardConfig_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        'Set utility class settings based on latest configuration
        Draderex.Utils.cUtils.KeyboardIconShouldBeVisible = chkShowKeyboardIcon.Checked
        ' Settings change only here, so closing the form any other way leaves cUtils untouched.
        Draderex.Utils.cUtils.ShowKeyboardWhenFieldTouched = chkShowKeyboardOnFieldTouch.Checked
    End Sub

    Private Sub cmdCancelMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelMain.Click
        'Cancel the form
        Me.Close()
    End Sub
End Class
