' Shows a modal prompt and returns the typed answer, or the default when an empty answer is
' accepted, with an optional minimum length that keeps OK disabled until enough text is typed.
' InputBox sets the prompt, title, position and length rule, then shows the dialog, and the
' text-change handler re-checks the length on every edit.
Partial Public Class draderexInputBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mMinimumLength As Integer

    Public Property MinimumLength() As Integer
        Get
            Return mMinimumLength
        End Get
        Set(ByVal value As Integer)
            mMinimumLength = value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Public Function InputBox(ByVal Prompt As String, ByVal Title As String, _
                    Optional ByVal DefaultResponse As String = "", _
                    Optional ByVal xPos As Integer = -1, Optional ByVal yPos As Integer = -1, _
                    Optional ByVal MinLength As Integer = -1) As String
        Try
            lblPrompt.Text = Prompt
            Me.Text = Title

            Me.StartPosition = FormStartPosition.Manual
            ' Both coordinates must be non-negative for manual placement; for example, xPos 100
            ' with yPos -1 centres the form.
            If xPos > -1 And yPos > -1 Then
                Me.Left = xPos
                Me.Top = yPos
            Else
                Me.StartPosition = FormStartPosition.CenterScreen
            End If

            ' A value of -1 keeps a MinimumLength already set through the property.
            If MinLength <> -1 Then mMinimumLength = MinLength
            ' Only a positive minimum disables OK at first.
            If MinimumLength > 0 Then cmdOK.Enabled = False

            Me.ActiveControl = txtAnswer
            If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' An empty answer can only get here when the minimum is zero or less.
                If txtAnswer.Text.Length = 0 Then txtAnswer.Text = DefaultResponse
                Return txtAnswer.Text
            ElseIf Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
                Return ""
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexInputBox.InputBox", ex)
        End Try
    End Function

    Private Sub txtAnswer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnswer.TextChanged
        ' With a MinimumLength of 3, "ab" keeps OK disabled and "abc" enables it.
        cmdOK.Enabled = txtAnswer.Text.Length >= MinimumLength
    End Sub
End Class
