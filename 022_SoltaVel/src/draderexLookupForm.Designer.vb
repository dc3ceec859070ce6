Partial Class draderexLookupForm
    Inherits AssistorTextBoxForm

#Region "Windows Form Designer generated code"

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'Specify that you don't care when UpdateColumnHeaders
            'is called (especially in this Dispose function!)
            Dim tblookup As draderexLookupTextBox = CType(AssistorTextBox, draderexLookupTextBox)
            If Not (tblookup Is Nothing) Then
                RemoveHandler tblookup.draderexShowColumnHeadersChanged, AddressOf UpdateColumnHeaders
            End If

            'Dispose of the controls
            If Not (components Is Nothing) Then components.Dispose()

            If Not (marrLookupSelector Is Nothing) Then
                For intIndex As Integer = marrLookupSelector.Length - 1 To 0 Step -1
                    RemoveLookupSelectorEventHandlers(intIndex)
                    marrLookupSelector(intIndex).Dispose()
                Next
            End If

            If Not (marrButtons Is Nothing) Then
                For intIndex As Integer = marrButtons.Length - 1 To 0 Step -1
                    If Not IsNothing(marrButtons(intIndex)) Then
                        RemoveButtonEventHandler(intIndex)
                        marrButtons(intIndex).Dispose()
                    End If
                Next
            End If

        End If

        'Call it after too!
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents mbtnOK As System.Windows.Forms.Button
    Friend WithEvents mbtnCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mbtnOK = New System.Windows.Forms.Button()
        Me.mbtnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'mbtnOK
        '
        Me.mbtnOK.BackColor = System.Drawing.Color.DarkSeaGreen
        Me.mbtnOK.FlatAppearance.BorderSize = 0
        Me.mbtnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mbtnOK.Location = New System.Drawing.Point(160, 8)
        Me.mbtnOK.Name = "mbtnOK"
        Me.mbtnOK.Size = New System.Drawing.Size(64, 44)
        Me.mbtnOK.TabIndex = 0
        Me.mbtnOK.TabStop = False
        Me.mbtnOK.Text = "Select" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Enter)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.mbtnOK.UseVisualStyleBackColor = False
        '
        'mbtnCancel
        '
        Me.mbtnCancel.BackColor = System.Drawing.Color.MistyRose
        Me.mbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mbtnCancel.FlatAppearance.BorderSize = 0
        Me.mbtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mbtnCancel.Location = New System.Drawing.Point(160, 65)
        Me.mbtnCancel.Name = "mbtnCancel"
        Me.mbtnCancel.Size = New System.Drawing.Size(64, 44)
        Me.mbtnCancel.TabIndex = 1
        Me.mbtnCancel.TabStop = False
        Me.mbtnCancel.Text = "Cancel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Escape)"
        Me.mbtnCancel.UseVisualStyleBackColor = False
        '
        'draderexLookupForm
        '
        Me.AcceptButton = Me.mbtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FloralWhite
        Me.CancelButton = Me.mbtnCancel
        Me.ClientSize = New System.Drawing.Size(234, 212)
        Me.ControlBox = False
        Me.Controls.Add(Me.mbtnCancel)
        Me.Controls.Add(Me.mbtnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "draderexLookupForm"
        Me.ShowInTaskbar = False
        Me.Text = "Lookup"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
