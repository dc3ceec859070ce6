<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AMSRVPreferencesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mbtnOK = New System.Windows.Forms.Button()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.mtcPreferences = New System.Windows.Forms.TabControl()
        Me.mtpGeneral = New System.Windows.Forms.TabPage()
        Me.mgbPageFit = New System.Windows.Forms.GroupBox()
        Me.mrbFitWidth = New System.Windows.Forms.RadioButton()
        Me.mrbFitInWindow = New System.Windows.Forms.RadioButton()
        Me.mchkShowMargins = New System.Windows.Forms.CheckBox()
        Me.mgbContinuity = New System.Windows.Forms.GroupBox()
        Me.mrbContinuous = New System.Windows.Forms.RadioButton()
        Me.mrbSinglePage = New System.Windows.Forms.RadioButton()
        Me.mtpColors = New System.Windows.Forms.TabPage()
        Me.mbtnSave = New System.Windows.Forms.Button()
        Me.mbtnOpen = New System.Windows.Forms.Button()
        Me.mbgLine = New System.Windows.Forms.GroupBox()
        Me.mbtnSetLine = New System.Windows.Forms.Button()
        Me.mlblLine = New System.Windows.Forms.Label()
        Me.mgbHeader = New System.Windows.Forms.GroupBox()
        Me.mgbRight = New System.Windows.Forms.GroupBox()
        Me.mbtnSetRight = New System.Windows.Forms.Button()
        Me.mlblRight = New System.Windows.Forms.Label()
        Me.mgbLeft = New System.Windows.Forms.GroupBox()
        Me.mbtnSetLeft = New System.Windows.Forms.Button()
        Me.mlblLeft = New System.Windows.Forms.Label()
        Me.mlblGradient = New System.Windows.Forms.Label()
        Me.mtcPreferences.SuspendLayout()
        Me.mtpGeneral.SuspendLayout()
        Me.mgbPageFit.SuspendLayout()
        Me.mgbContinuity.SuspendLayout()
        Me.mtpColors.SuspendLayout()
        Me.mbgLine.SuspendLayout()
        Me.mgbHeader.SuspendLayout()
        Me.mgbRight.SuspendLayout()
        Me.mgbLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'mbtnOK
        '
        Me.mbtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnOK.Location = New System.Drawing.Point(547, 14)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(80, 28)
        Me.mbtnOK.TabIndex = 1
        Me.mbtnOK.Text = "OK"
        '
        'mbtnCancel
        '
        Me.mbtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.Location = New System.Drawing.Point(547, 49)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(80, 27)
        Me.mbtnCancel.TabIndex = 2
        Me.mbtnCancel.Text = "Cancel"
        '
        'mtcPreferences
        '
        Me.mtcPreferences.Controls.Add(Me.mtpGeneral)
        Me.mtcPreferences.Controls.Add(Me.mtpColors)
        Me.mtcPreferences.Location = New System.Drawing.Point(13, 14)
        Me.mtcPreferences.Name = "mtcPreferences"
        Me.mtcPreferences.SelectedIndex = 0
        Me.mtcPreferences.Size = New System.Drawing.Size(520, 263)
        Me.mtcPreferences.TabIndex = 7
        '
        'mtpGeneral
        '
        Me.mtpGeneral.Controls.Add(Me.mgbPageFit)
        Me.mtpGeneral.Controls.Add(Me.mchkShowMargins)
        Me.mtpGeneral.Controls.Add(Me.mgbContinuity)
        Me.mtpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.mtpGeneral.Name = "mtpGeneral"
        Me.mtpGeneral.Size = New System.Drawing.Size(512, 237)
        Me.mtpGeneral.TabIndex = 0
        Me.mtpGeneral.Text = "General"
        '
        'mgbPageFit
        '
        Me.mgbPageFit.Controls.Add(Me.mrbFitWidth)
        Me.mgbPageFit.Controls.Add(Me.mrbFitInWindow)
        Me.mgbPageFit.Location = New System.Drawing.Point(13, 14)
        Me.mgbPageFit.Name = "mgbPageFit"
        Me.mgbPageFit.Size = New System.Drawing.Size(160, 106)
        Me.mgbPageFit.TabIndex = 1
        Me.mgbPageFit.TabStop = False
        Me.mgbPageFit.Text = "Page Fit"
        '
        'mrbFitWidth
        '
        Me.mrbFitWidth.Location = New System.Drawing.Point(13, 56)
        Me.mrbFitWidth.Name = "mrbFitWidth"
        Me.mrbFitWidth.Size = New System.Drawing.Size(120, 21)
        Me.mrbFitWidth.TabIndex = 2
        Me.mrbFitWidth.Tag = "3"
        Me.mrbFitWidth.Text = "Fit Width"
        '
        'mrbFitInWindow
        '
        Me.mrbFitInWindow.Location = New System.Drawing.Point(13, 24)
        Me.mrbFitInWindow.Name = "mrbFitInWindow"
        Me.mrbFitInWindow.Size = New System.Drawing.Size(120, 20)
        Me.mrbFitInWindow.TabIndex = 1
        Me.mrbFitInWindow.Tag = "2"
        Me.mrbFitInWindow.Text = "Fit In Window"
        '
        'mchkShowMargins
        '
        Me.mchkShowMargins.Location = New System.Drawing.Point(24, 136)
        Me.mchkShowMargins.Name = "mchkShowMargins"
        Me.mchkShowMargins.Size = New System.Drawing.Size(100, 20)
        Me.mchkShowMargins.TabIndex = 3
        Me.mchkShowMargins.Text = "Show Margins"
        '
        'mgbContinuity
        '
        Me.mgbContinuity.Controls.Add(Me.mrbContinuous)
        Me.mgbContinuity.Controls.Add(Me.mrbSinglePage)
        Me.mgbContinuity.Location = New System.Drawing.Point(200, 14)
        Me.mgbContinuity.Name = "mgbContinuity"
        Me.mgbContinuity.Size = New System.Drawing.Size(167, 106)
        Me.mgbContinuity.TabIndex = 2
        Me.mgbContinuity.TabStop = False
        Me.mgbContinuity.Text = "Page Continuity"
        '
        'mrbContinuous
        '
        Me.mrbContinuous.Location = New System.Drawing.Point(13, 49)
        Me.mrbContinuous.Name = "mrbContinuous"
        Me.mrbContinuous.Size = New System.Drawing.Size(127, 20)
        Me.mrbContinuous.TabIndex = 1
        Me.mrbContinuous.Tag = "2"
        Me.mrbContinuous.Text = "Continuous"
        '
        'mrbSinglePage
        '
        Me.mrbSinglePage.Location = New System.Drawing.Point(13, 21)
        Me.mrbSinglePage.Name = "mrbSinglePage"
        Me.mrbSinglePage.Size = New System.Drawing.Size(127, 21)
        Me.mrbSinglePage.TabIndex = 0
        Me.mrbSinglePage.Tag = "1"
        Me.mrbSinglePage.Text = "&Single Page"
        '
        'mtpColors
        '
        Me.mtpColors.Controls.Add(Me.mbtnSave)
        Me.mtpColors.Controls.Add(Me.mbtnOpen)
        Me.mtpColors.Controls.Add(Me.mbgLine)
        Me.mtpColors.Controls.Add(Me.mgbHeader)
        Me.mtpColors.Location = New System.Drawing.Point(4, 22)
        Me.mtpColors.Name = "mtpColors"
        Me.mtpColors.Size = New System.Drawing.Size(512, 237)
        Me.mtpColors.TabIndex = 1
        Me.mtpColors.Text = "Colors"
        '
        'mbtnSave
        '
        Me.mbtnSave.Location = New System.Drawing.Point(418, 62)
        Me.mbtnSave.Name = "mbtnSave"
        Me.mbtnSave.Size = New System.Drawing.Size(80, 28)
        Me.mbtnSave.TabIndex = 12
        Me.mbtnSave.Text = "Save..."
        '
        'mbtnOpen
        '
        Me.mbtnOpen.Location = New System.Drawing.Point(418, 28)
        Me.mbtnOpen.Name = "mbtnOpen"
        Me.mbtnOpen.Size = New System.Drawing.Size(80, 27)
        Me.mbtnOpen.TabIndex = 11
        Me.mbtnOpen.Text = "Open..."
        '
        'mbgLine
        '
        Me.mbgLine.Controls.Add(Me.mbtnSetLine)
        Me.mbgLine.Controls.Add(Me.mlblLine)
        Me.mbgLine.Location = New System.Drawing.Point(13, 159)
        Me.mbgLine.Name = "mbgLine"
        Me.mbgLine.Size = New System.Drawing.Size(187, 70)
        Me.mbgLine.TabIndex = 8
        Me.mbgLine.TabStop = False
        Me.mbgLine.Text = "Line"
        '
        'mbtnSetLine
        '
        Me.mbtnSetLine.Location = New System.Drawing.Point(100, 28)
        Me.mbtnSetLine.Name = "mbtnSetLine"
        Me.mbtnSetLine.Size = New System.Drawing.Size(73, 27)
        Me.mbtnSetLine.TabIndex = 1
        Me.mbtnSetLine.Text = "Set..."
        '
        'mlblLine
        '
        Me.mlblLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mlblLine.Location = New System.Drawing.Point(13, 28)
        Me.mlblLine.Name = "mlblLine"
        Me.mlblLine.Size = New System.Drawing.Size(74, 27)
        Me.mlblLine.TabIndex = 0
        '
        'mgbHeader
        '
        Me.mgbHeader.Controls.Add(Me.mgbRight)
        Me.mgbHeader.Controls.Add(Me.mgbLeft)
        Me.mgbHeader.Controls.Add(Me.mlblGradient)
        Me.mgbHeader.Location = New System.Drawing.Point(13, 14)
        Me.mgbHeader.Name = "mgbHeader"
        Me.mgbHeader.Size = New System.Drawing.Size(394, 139)
        Me.mgbHeader.TabIndex = 7
        Me.mgbHeader.TabStop = False
        Me.mgbHeader.Text = "Header Gradient"
        '
        'mgbRight
        '
        Me.mgbRight.Controls.Add(Me.mbtnSetRight)
        Me.mgbRight.Controls.Add(Me.mlblRight)
        Me.mgbRight.Location = New System.Drawing.Point(200, 21)
        Me.mgbRight.Name = "mgbRight"
        Me.mgbRight.Size = New System.Drawing.Size(187, 69)
        Me.mgbRight.TabIndex = 3
        Me.mgbRight.TabStop = False
        Me.mgbRight.Text = "Right"
        '
        'mbtnSetRight
        '
        Me.mbtnSetRight.Location = New System.Drawing.Point(100, 28)
        Me.mbtnSetRight.Name = "mbtnSetRight"
        Me.mbtnSetRight.Size = New System.Drawing.Size(73, 27)
        Me.mbtnSetRight.TabIndex = 1
        Me.mbtnSetRight.Text = "Set..."
        '
        'mlblRight
        '
        Me.mlblRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mlblRight.Location = New System.Drawing.Point(13, 28)
        Me.mlblRight.Name = "mlblRight"
        Me.mlblRight.Size = New System.Drawing.Size(74, 27)
        Me.mlblRight.TabIndex = 0
        '
        'mgbLeft
        '
        Me.mgbLeft.Controls.Add(Me.mbtnSetLeft)
        Me.mgbLeft.Controls.Add(Me.mlblLeft)
        Me.mgbLeft.Location = New System.Drawing.Point(7, 21)
        Me.mgbLeft.Name = "mgbLeft"
        Me.mgbLeft.Size = New System.Drawing.Size(186, 69)
        Me.mgbLeft.TabIndex = 2
        Me.mgbLeft.TabStop = False
        Me.mgbLeft.Text = "Left"
        '
        'mbtnSetLeft
        '
        Me.mbtnSetLeft.Location = New System.Drawing.Point(100, 28)
        Me.mbtnSetLeft.Name = "mbtnSetLeft"
        Me.mbtnSetLeft.Size = New System.Drawing.Size(73, 27)
        Me.mbtnSetLeft.TabIndex = 1
        Me.mbtnSetLeft.Text = "Set..."
        '
        'mlblLeft
        '
        Me.mlblLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mlblLeft.Location = New System.Drawing.Point(13, 28)
        Me.mlblLeft.Name = "mlblLeft"
        Me.mlblLeft.Size = New System.Drawing.Size(74, 27)
        Me.mlblLeft.TabIndex = 0
        '
        'mlblGradient
        '
        Me.mlblGradient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mlblGradient.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mlblGradient.Location = New System.Drawing.Point(7, 97)
        Me.mlblGradient.Name = "mlblGradient"
        Me.mlblGradient.Size = New System.Drawing.Size(380, 28)
        Me.mlblGradient.TabIndex = 1
        '
        'AMSRVPreferencesForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(639, 291)
        Me.Controls.Add(Me.mtcPreferences)
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnOK)
        Me.Name = "AMSRVPreferencesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        Me.mtcPreferences.ResumeLayout(False)
        Me.mtpGeneral.ResumeLayout(False)
        Me.mgbPageFit.ResumeLayout(False)
        Me.mgbContinuity.ResumeLayout(False)
        Me.mtpColors.ResumeLayout(False)
        Me.mbgLine.ResumeLayout(False)
        Me.mgbHeader.ResumeLayout(False)
        Me.mgbRight.ResumeLayout(False)
        Me.mgbLeft.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    Friend WithEvents mgbPageFit As System.Windows.Forms.GroupBox
    Friend WithEvents mgbContinuity As System.Windows.Forms.GroupBox
    Friend WithEvents mtcPreferences As System.Windows.Forms.TabControl
    Friend WithEvents mtpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents mrbFitInWindow As System.Windows.Forms.RadioButton
    Friend WithEvents mtpColors As System.Windows.Forms.TabPage
    Friend WithEvents mgbHeader As System.Windows.Forms.GroupBox
    Friend WithEvents mgbRight As System.Windows.Forms.GroupBox
    Friend WithEvents mbtnSetRight As System.Windows.Forms.Button
    Friend WithEvents mlblRight As System.Windows.Forms.Label
    Friend WithEvents mgbLeft As System.Windows.Forms.GroupBox
    Friend WithEvents mbtnSetLeft As System.Windows.Forms.Button
    Friend WithEvents mlblLeft As System.Windows.Forms.Label
    Friend WithEvents mlblGradient As System.Windows.Forms.Label
    Friend WithEvents mbgLine As System.Windows.Forms.GroupBox
    Friend WithEvents mbtnSetLine As System.Windows.Forms.Button
    Friend WithEvents mlblLine As System.Windows.Forms.Label
    Friend WithEvents mbtnSave As System.Windows.Forms.Button
    Friend WithEvents mbtnOpen As System.Windows.Forms.Button
    Friend WithEvents mrbFitWidth As System.Windows.Forms.RadioButton
    Friend WithEvents mrbSinglePage As System.Windows.Forms.RadioButton
    Friend WithEvents mrbContinuous As System.Windows.Forms.RadioButton
    Friend WithEvents mchkShowMargins As System.Windows.Forms.CheckBox

End Class
