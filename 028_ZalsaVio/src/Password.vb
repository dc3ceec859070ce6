' Shows a password prompt that can also carry new-password and retype fields. The parameterless
' constructor sets the token to "0" and leaves both change flags empty. The array constructor
' takes its values by position instead: index 1 is the token, 2 the prompt text, 3 the
' allow-change flag, 4 the require-change flag and 5 the error text, and it never reads index 0.
' Load copies these into the labels and decides whether the change fields are shown. Validation of
' the retype box then decides whether OK is enabled.
#Region " Imports "

Imports Draderex.Utils
Imports SoltaVel
Imports DevExpress.XtraEditors

#End Region

Partial Public Class Password

    Private mPWText As String
    Private mErrorText As String
    Private mToken As String
    Private mAllowPWChange As String
    Private mRequirePWChange As String
    Private mKeyboard As DevComponents.DotNetBar.Keyboard.TouchKeyboard

    Public Property draderexToken() As String
        Get
            Return mToken
        End Get
        Set(ByVal Value As String)
            mToken = Value
        End Set
    End Property
    Public Property draderexAllowPWChange() As String
        Get
            Return mAllowPWChange
        End Get
        Set(ByVal Value As String)
            mAllowPWChange = Value
        End Set
    End Property
    Public Property draderexRequirePWChange() As String
        Get
            Return mRequirePWChange
        End Get
        Set(ByVal Value As String)
            mRequirePWChange = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Only the parameterless constructor registers the form's text boxes with the touch
        ' keyboard monitor; the array constructor skips this.
        pbKeyboard.AddAllTextBoxesInContainerToTouchMonitor(Me)
        mToken = "0"
        draderexAllowPWChange = ""
        draderexRequirePWChange = ""

    End Sub


    Public Sub New(ByVal CommandParams() As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mAllowPWChange = ""
        mRequirePWChange = ""
        mErrorText = ""
        mPWText = ""
        Try

            ' The token and the prompt text are set only together, once there are three entries.
            ' For example, {x, "T ", "Enter", "Y "} gives token "T", prompt "Enter" and allow flag
            ' "Y", and leaves require and error as "". The prompt is not trimmed.
            If CommandParams.Length >= 3 Then
                mToken = CommandParams(1).TrimEnd()
                mPWText = CommandParams(2)
            End If
            If CommandParams.Length >= 4 Then mAllowPWChange = CommandParams(3).TrimEnd()
            If CommandParams.Length >= 5 Then mRequirePWChange = CommandParams(4).TrimEnd()
            If CommandParams.Length >= 6 Then mErrorText = CommandParams(5).TrimEnd()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Password:New", ex)

        End Try

    End Sub

    Private Sub Password_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' When the change fields are shown, focus is not forced onto the current password box.
        If Not lblNew.Visible Then txtPassword.Focus()
    End Sub

    Private Sub Password_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Setting the field to Nothing after disposal keeps a later pass through this handler from
        ' disposing the keyboard again.
        If mKeyboard IsNot Nothing Then
            mKeyboard.HideKeyboard()
            mKeyboard.Dispose()
            mKeyboard = Nothing
        End If
    End Sub

    Private Sub Password_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            If mPWText IsNot Nothing AndAlso mPWText.Length > 0 Then lblPWText.Text = mPWText
            If mErrorText IsNot Nothing AndAlso mErrorText.Length > 0 Then lblError.Text = mErrorText
            ' The check is exact and case-sensitive, so "y" hides the change fields. Trailing
            ' spaces were already trimmed in the constructor.
            If mAllowPWChange = "Y" OrElse mRequirePWChange = "Y" Then
                lblNew.Visible = True
                lblReType.Visible = True
                txtNewPW.Visible = True
                txtValidatePW.Visible = True
            Else
                lblNew.Visible = False
                lblReType.Visible = False
                txtNewPW.Visible = False
                txtValidatePW.Visible = False
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Password:Load", ex)

        End Try

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' OK and Cancel run the same steps here.
        pbKeyboard.HideKeyboard()
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        pbKeyboard.HideKeyboard()
        Me.Close()

    End Sub

    Private Sub txtValidatePW_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtValidatePW.Validating

        Try

            ' A mismatch disables OK and sends focus back to the new password box. e.Cancel is
            ' never set, so focus can still leave the retype box. A match enables OK again.
            If txtNewPW.Visible And txtValidatePW.Visible Then

                If txtNewPW.Text <> txtValidatePW.Text Then

                    cmdOk.Enabled = False
                    XtraMessageBox.Show(Me, "Your New Password and your Retyped New Password do not match!", "Validation Failed!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    txtNewPW.Focus()

                Else

                    cmdOk.Enabled = True
                    cmdOk.Focus()

                End If

            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Password:txtValidate_Validating", ex)

        End Try

    End Sub

End Class
