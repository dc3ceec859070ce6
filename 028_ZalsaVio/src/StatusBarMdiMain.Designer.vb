Partial Class StatusBarMdiMain
#Region "Designer"
    Inherits System.Windows.Forms.StatusBar

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
            RemoveHandler Draderex.Utils.cUtils.OnMenuFontIndexChange, AddressOf cUtils_OnMenuFontIndexChange
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblInsert As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbWriteLock As System.Windows.Forms.PictureBox
    Friend WithEvents cboCommandBar As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdStart As SoltaVel.GlassButton
    Friend WithEvents pbl As SoltaVel.ProgressBarLooping

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblInsert = New System.Windows.Forms.Label()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbWriteLock = New System.Windows.Forms.PictureBox()
        Me.cboCommandBar = New System.Windows.Forms.ComboBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pbl = New SoltaVel.ProgressBarLooping()
        Me.cmdStart = New SoltaVel.GlassButton()
        CType(Me.pbWriteLock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInsert
        '
        Me.lblInsert.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInsert.Location = New System.Drawing.Point(224, 0)
        Me.lblInsert.Name = "lblInsert"
        Me.lblInsert.Size = New System.Drawing.Size(23, 15)
        Me.lblInsert.TabIndex = 3
        Me.lblInsert.Text = "Ins"
        Me.lblInsert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCompany
        '
        Me.lblCompany.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCompany.Location = New System.Drawing.Point(561, 0)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(53, 15)
        Me.lblCompany.TabIndex = 7
        Me.lblCompany.Text = "Company"
        Me.lblCompany.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUser
        '
        Me.lblUser.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUser.Location = New System.Drawing.Point(520, 0)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(31, 15)
        Me.lblUser.TabIndex = 8
        Me.lblUser.Text = "User"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDate
        '
        Me.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate.Location = New System.Drawing.Point(475, 0)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(32, 15)
        Me.lblDate.TabIndex = 9
        Me.lblDate.Text = "Date"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTime
        '
        Me.lblTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTime.Location = New System.Drawing.Point(388, 0)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(32, 15)
        Me.lblTime.TabIndex = 10
        Me.lblTime.Text = "Time"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ToolTip1
        '
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.UseAnimation = False
        Me.ToolTip1.UseFading = False
        '
        'pbWriteLock
        '
        Me.pbWriteLock.BackColor = System.Drawing.SystemColors.Control
        Me.pbWriteLock.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbWriteLock.Location = New System.Drawing.Point(17, 0)
        Me.pbWriteLock.Name = "pbWriteLock"
        Me.pbWriteLock.Size = New System.Drawing.Size(24, 20)
        Me.pbWriteLock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbWriteLock.TabIndex = 14
        Me.pbWriteLock.TabStop = False
        '
        'cboCommandBar
        '
        Me.cboCommandBar.Location = New System.Drawing.Point(0, 0)
        Me.cboCommandBar.Name = "cboCommandBar"
        Me.cboCommandBar.Size = New System.Drawing.Size(121, 21)
        Me.cboCommandBar.TabIndex = 5
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(452, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(2, 15)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbl
        '
        Me.pbl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbl.FillColor = System.Drawing.Color.Green
        Me.pbl.FillDirection = SoltaVel.ProgressBarLooping.ProgressFillDirection.LeftToRight
        Me.pbl.FillTextColor = System.Drawing.Color.Black
        Me.pbl.FillValue = CType(0, Long)
        Me.pbl.Location = New System.Drawing.Point(550, 0)
        Me.pbl.Name = "pbl"
        Me.pbl.Size = New System.Drawing.Size(175, 20)
        Me.pbl.TabIndex = 1
        Me.pbl.TabStop = False
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(0, 0)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(75, 23)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "&AMS"
        '
        'StatusBarMdiMain
        '
        Me.Controls.Add(Me.pbWriteLock)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblCompany)
        Me.Controls.Add(Me.lblInsert)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pbl)
        Me.Controls.Add(Me.cboCommandBar)
        Me.Controls.Add(Me.cmdStart)
        Me.Name = "pbl"
        Me.Size = New System.Drawing.Size(896, 24)
        CType(Me.pbWriteLock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
