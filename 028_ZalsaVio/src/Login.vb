' Shows a login dialog that collects user name, password, company and an IP address, and can grow
' to show new-password and retype fields for a password change. The caller sets ShowNewPassword,
' ShowExpiredPassword and PasswordRules before the form is first activated, and reads the entered
' values back through the Company, UserName and Password properties. Each text change re-runs
' ValidateFields to enable or disable the login button. The Change Password button toggles between
' two layouts, and Login_Load must have stored the standard heights before the collapsed layout
' can restore them.
Imports System.Windows.Forms
Imports Draderex.Utils

Public Class Login

#Region "Private Variables"
    ''' <summary>
    ''' Declared but not read or written by any code in this class.
    ''' </summary>
    Private mMdiForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Form and group box heights captured in Login_Load, so ShowWithoutNewPasswordFields can
    ''' shrink the form back after the expanded layout has resized it.
    ''' </summary>
    Private mMeStandardHeight As Integer
    Private mGroupBoxStandardHeight As Integer
    ''' <summary>
    ''' Layout grid: labels sit at x=8, text boxes at x=96, and rows are placed at odd multiples of
    ''' 16 (16, 48, 80, 112, 144, 176), which leaves one row-height gap between fields.
    ''' </summary>
    Private mLblLeft As Integer = 8
    Private mTxtLeft As Integer = 96
    Private mTops As Integer = 16
    ''' <summary>
    ''' Makes the Activated handler do its setup only once, because Activated fires again each time
    ''' the dialog regains focus.
    ''' </summary>
    Private mFirstActivation As Boolean = True

    ''' <summary>
    ''' When True, the new-password fields are shown and ValidateFields also requires both
    ''' new-password boxes to hold more than three characters.
    ''' </summary>
    Private mShowNewPassword As Boolean
    ''' <summary>
    ''' Text shown in lblPWInfo when the new-password layout opens; if it is Nothing or empty, the
    ''' label keeps its existing text.
    ''' </summary>
    Private mPasswordRules As String
    ''' <summary>
    ''' When True together with ShowNewPassword, the existing credentials are locked and the user
    ''' cannot back out of the password change.
    ''' </summary>
    Private mShowExpiredPassword As Boolean
#End Region

    Public Sub New()
        InitializeComponent()
        ' Passes the whole form so every text box inside it is registered with the keyboard
        ' control.
        pbKeyboard.AddAllTextBoxesInContainerToTouchMonitor(Me)
        Me.ShowInTaskbar = False
        ' Lets the form receive key events before the focused control does.
        Me.KeyPreview = True
    End Sub


#Region " properties "
    ''' <summary>
    ''' Read by Login_Activated on first activation, so it must be set before the dialog is shown to
    ''' open in the expanded layout.
    ''' </summary>
    Public Property ShowNewPassword() As Boolean
        Get
            Return mShowNewPassword
        End Get
        Set(ByVal Value As Boolean)
            mShowNewPassword = Value
        End Set
    End Property


    Public Property PasswordRules() As String
        Get
            Return mPasswordRules
        End Get
        Set(ByVal Value As String)
            mPasswordRules = Value
        End Set
    End Property


    Public Property ShowExpiredPassword() As Boolean
        Get
            Return mShowExpiredPassword
        End Get
        Set(ByVal Value As Boolean)
            mShowExpiredPassword = Value
        End Set
    End Property
#End Region

#Region " Access Methods"

    ''' <summary>
    ''' These accessors read and write the text boxes directly; nothing is stored separately, so the
    ''' values read back are whatever the user typed.
    ''' </summary>
    Public Property Company() As String
        Get
            Return (Me.txtCompany.Text)
        End Get
        Set(ByVal Value As String)
            Me.txtCompany.Text = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return (Me.txtName.Text)
        End Get
        Set(ByVal Value As String)
            Me.txtName.Text = Value
        End Set
    End Property

   
    Public Property Password() As String
        Get
            Return (Me.txtPassword.Text)
        End Get
        Set(ByVal Value As String)
            Me.txtPassword.Text = Value
        End Set
    End Property

#End Region

#Region " Form Events "
    Private Sub Login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Captures the heights set in the designer before any layout change, as the baseline that
        ' the collapsed layout returns to.
        mMeStandardHeight = Me.Height
        mGroupBoxStandardHeight = Me.GroupBox1.Height
    End Sub

    Private Sub Login_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            If Not mFirstActivation Then
                Exit Sub
            End If
            mFirstActivation = False
            ' Sets the initial login-button state from any values the caller filled in before
            ' showing the form.
            Me.CmdLogin.Enabled = ValidateFields()

            Me.Refresh()
            If ShowNewPassword Then
                ShowNewPasswordFields()

            Else
                ' In the plain layout the hidden new-password boxes are taken out of the tab order
                ' so Tab does not move into them.
                Me.txtNewPW.TabStop = False
                Me.txtRetypePW.TabStop = False
                ' Focus goes to the first empty field in the order name, password, company, IP
                ' address; if all four are filled, the default focus is left alone.
                If txtName.Text.Length > 0 Then
                    If txtPassword.Text.Length > 0 Then
                        If txtCompany.Text.Length > 0 Then
                            If txtIPAddress.Text.Length = 0 Then
                                Me.ActiveControl = txtIPAddress
                            End If
                        Else
                            Me.ActiveControl = txtCompany
                        End If
                    Else
                        Me.ActiveControl = txtPassword
                    End If
                Else
                    Me.ActiveControl = txtName
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Login.Activated.", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        pbKeyboard.HideKeyboard()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdLogin.Click

        ' The two checks run in this order, so a mismatch is reported before a reused password;
        ' either one keeps the dialog open and returns focus to the new-password box.
        If mShowNewPassword Then
            If txtRetypePW.Text <> txtNewPW.Text Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Your new password does not match your re-typed password.", "Passwords don't match.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.txtNewPW.Focus()
                Exit Sub
            End If
            If txtNewPW.Text = txtPassword.Text Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Your new password must not be the same as your existing password.", "Password must change.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.txtNewPW.Focus()
                Exit Sub
            End If
        End If

        pbKeyboard.HideKeyboard()
        ' Setting DialogResult and closing ends a modal ShowDialog with OK; the caller then reads
        ' the entered values through the properties.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub txtCompany_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompany.TextChanged
        Me.CmdLogin.Enabled = ValidateFields()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        Me.CmdLogin.Enabled = ValidateFields()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        Me.CmdLogin.Enabled = ValidateFields()
    End Sub
    ''' <summary>
    ''' Has no final Return, so any path that fails the checks, or goes through the Catch, returns
    ''' False and leaves the login button disabled. A password needs at least four characters: "abc"
    ''' fails, "abcd" passes.
    ''' </summary>
    Private Function ValidateFields() As Boolean
        Try
            If mShowNewPassword Then
                If (txtCompany.Text.Length > 0 AndAlso txtName.Text.Length > 0 AndAlso txtPassword.Text.Length > 3 AndAlso txtNewPW.Text.Length > 3 AndAlso txtRetypePW.Text.Length > 3) Then
                    Return True
                End If
            Else
                If (txtCompany.Text.Length > 0 AndAlso txtName.Text.Length > 0 AndAlso txtPassword.Text.Length > 3) Then
                    Return True
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Login:ValidateFields", ex)
        Finally

        End Try
    End Function

    Private Sub txtCompany_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompany.Enter
        txtCompany.SelectAll()

    End Sub

    Private Sub txtIPAddress_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIPAddress.Enter
        txtIPAddress.SelectAll()

    End Sub

    Private Sub txtName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.Enter
        txtName.SelectAll()

    End Sub

    Private Sub txtPassword_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.Enter
        txtPassword.SelectAll()
    End Sub

    Private Sub ShowNewPasswordFields()
        Try
            Me.txtNewPW.TabStop = True
            Me.txtRetypePW.TabStop = True

            ' Each field takes a fixed slot on the 16-pixel grid; the new-password fields take
            ' rows two and three (y=80 and y=112), which pushes company and IP down to y=144 and
            ' y=176.
            Me.lblName.Location = New System.Drawing.Point(mLblLeft, mTops)
            Me.txtName.Location = New System.Drawing.Point(mTxtLeft, mTops)
            txtName.TabIndex = 0
            Me.lblPassword.Location = New System.Drawing.Point(mLblLeft, mTops * 3)
            Me.txtPassword.Location = New System.Drawing.Point(mTxtLeft, mTops * 3)
            txtPassword.TabIndex = 1
            Me.lblNewPW.Location = New System.Drawing.Point(mLblLeft, mTops * 5)
            Me.txtNewPW.Location = New System.Drawing.Point(mTxtLeft, mTops * 5)
            txtNewPW.TabIndex = 2
            Me.lblRetypePW.Location = New System.Drawing.Point(mLblLeft, mTops * 7)
            Me.txtRetypePW.Location = New System.Drawing.Point(mTxtLeft, mTops * 7)
            txtRetypePW.TabIndex = 3
            Me.lblCompany.Location = New System.Drawing.Point(mLblLeft, mTops * 9)
            Me.txtCompany.Location = New System.Drawing.Point(mTxtLeft, mTops * 9)
            txtCompany.TabIndex = 4
            Me.lblIPAddress.Location = New System.Drawing.Point(mLblLeft, mTops * 11)
            Me.txtIPAddress.Location = New System.Drawing.Point(mTxtLeft, mTops * 11)
            txtIPAddress.TabIndex = 5
            ' For an expired password only the new-password fields can be edited, they are moved
            ' to the front of the tab order, and the toggle button is disabled so the change
            ' cannot be cancelled.
            If mShowExpiredPassword Then
                txtName.Enabled = False
                txtPassword.Enabled = False
                txtCompany.Enabled = False
                txtIPAddress.Enabled = False
                txtNewPW.TabIndex = 0
                txtRetypePW.TabIndex = 1
                Me.cmdChangePW.Enabled = False
            End If
            If Not mPasswordRules Is Nothing AndAlso mPasswordRules.Length > 0 Then
                Me.lblPWInfo.Text = mPasswordRules
            End If
            ' The group box is enlarged to fit six rows, and the rules label is placed 10 pixels
            ' below it. The form height is then computed from caption, border and that label's
            ' bottom: for example, a group box at Top 8 puts the label at 226.
            Me.GroupBox1.Height = 208
            Me.lblPWInfo.Top = GroupBox1.Top + GroupBox1.Height + 10
            Me.Height = System.Windows.Forms.SystemInformation.CaptionHeight + System.Windows.Forms.SystemInformation.BorderSize.Height + lblPWInfo.Top + lblPWInfo.Height + 10
            ' If a current password is already present, as in the expired case, typing starts in
            ' the new-password box; otherwise it starts in the current-password box.
            If txtPassword.Text.Length > 0 Then
                Me.ActiveControl = txtNewPW
            Else
                Me.ActiveControl = txtPassword
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Login:ShowNewPasswordFields", ex)
        Finally

        End Try
    End Sub

    Private Sub ShowWithoutNewPasswordFields()
        Try

            Me.lblName.Location = New System.Drawing.Point(mLblLeft, mTops)
            Me.txtName.Location = New System.Drawing.Point(mTxtLeft, mTops)
            txtName.TabIndex = 0
            Me.lblPassword.Location = New System.Drawing.Point(mLblLeft, mTops * 3)
            Me.txtPassword.Location = New System.Drawing.Point(mTxtLeft, mTops * 3)
            txtPassword.TabIndex = 1
            Me.lblCompany.Location = New System.Drawing.Point(mLblLeft, mTops * 5)
            Me.txtCompany.Location = New System.Drawing.Point(mTxtLeft, mTops * 5)
            txtCompany.TabIndex = 4
            Me.lblIPAddress.Location = New System.Drawing.Point(mLblLeft, mTops * 7)
            Me.txtIPAddress.Location = New System.Drawing.Point(mTxtLeft, mTops * 7)
            txtIPAddress.TabIndex = 5
            ' The new-password fields are parked in rows five and six below the visible area,
            ' since the form height is restored to its standard value, and are removed from the
            ' tab order.
            Me.lblNewPW.Location = New System.Drawing.Point(mLblLeft, mTops * 9)
            Me.txtNewPW.Location = New System.Drawing.Point(mTxtLeft, mTops * 9)
            Me.txtNewPW.TabStop = False
            Me.lblRetypePW.Location = New System.Drawing.Point(mLblLeft, mTops * 11)
            Me.txtRetypePW.Location = New System.Drawing.Point(mTxtLeft, mTops * 11)
            Me.txtRetypePW.TabStop = False
            ' The existing fields are re-enabled unless the password is flagged as expired.
            Me.txtName.Enabled = Not mShowExpiredPassword
            Me.txtPassword.Enabled = Not mShowExpiredPassword
            Me.txtCompany.Enabled = Not mShowExpiredPassword
            Me.txtIPAddress.Enabled = Not mShowExpiredPassword

            Me.GroupBox1.Height = mGroupBoxStandardHeight
            Me.Height = mMeStandardHeight

            Me.ActiveControl = txtPassword

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred when hiding new password fields in the login dialog.", ex)
        Finally

        End Try
    End Sub

    Private Sub cmdChangePW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangePW.Click
        Try
            ' The toggle state is taken from the button caption, so this text must match the
            ' caption set below and in the designer exactly, or the button will only ever switch
            ' in one direction.
            If Me.cmdChangePW.Text = "Change &Password" Then
                ' The flag is set before ValidateFields runs, so the new-password boxes, which are
                ' still empty, keep the login button disabled until they are filled.
                mShowNewPassword = True
                Me.CmdLogin.Enabled = ValidateFields()
                ShowNewPasswordFields()
                Me.cmdChangePW.Text = "Cancel Change & Password"
            Else
                mShowNewPassword = False
                ' Clearing the boxes fires their TextChanged handlers; the explicit ValidateFields
                ' call after the layout change leaves the final button state matching the
                ' plain-layout rules.
                Me.txtNewPW.Text = ""
                Me.txtRetypePW.Text = ""
                Me.ShowWithoutNewPasswordFields()
                Me.CmdLogin.Enabled = ValidateFields()
                Me.cmdChangePW.Text = "Change &Password"

            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Login.cmdChangePW.", ex)
        Finally

        End Try
    End Sub

    Private Sub txtNewPW_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewPW.Enter
        txtNewPW.SelectAll()
    End Sub

    Private Sub txtRetypePW_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRetypePW.Enter
        txtRetypePW.SelectAll()
    End Sub

    Private Sub txtNewPW_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewPW.TextChanged
        Me.CmdLogin.Enabled = ValidateFields()
    End Sub

    Private Sub txtRetypePW_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRetypePW.TextChanged
        Me.CmdLogin.Enabled = ValidateFields()
    End Sub
#End Region

    ''' <summary>
    ''' One handler serves all six text boxes and blocks the space character (Keys.Space is 32, the
    ''' space code) with a beep, so no field can contain spaces.
    ''' </summary>
    Private Sub KeyPressThrowOutChars(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCompany.KeyPress, txtName.KeyPress, txtNewPW.KeyPress, txtPassword.KeyPress, txtRetypePW.KeyPress, txtIPAddress.KeyPress
        If e.KeyChar.Equals(Convert.ToChar(Keys.Space)) Then
            Beep()
            e.Handled = True
        End If
    End Sub
End Class
