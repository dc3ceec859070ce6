Partial Class AssistorTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not Me.IsDisposed Then
                    If Not mfrmAssistor Is Nothing Then
                        RemoveHandler mfrmAssistor.VisibleChanged, AddressOf AssistorForm_VisibleChanged
                        mfrmAssistor.Dispose()
                        mfrmAssistor = Nothing
                    End If

                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show( _
            "An error occurred in AssistorTextBox:Dispose. Please save a copy of this error message and notify DRADEREX." _
            & vbCrLf & ex.Message _
            & vbCrLf & ex.StackTrace, _
            "DRADEREX Error!", System.Windows.Forms.MessageBoxButtons.OK, _
            System.Windows.Forms.MessageBoxIcon.Error)

        End Try

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents mbtnDefaultAssistor As AssistorButton

    Private Sub InitializeComponent()
        Me.mbtnDefaultAssistor = New AssistorTextBox.AssistorButton
        '
        'mbtnDefaultAssistor
        '
        Me.mbtnDefaultAssistor.Location = New System.Drawing.Point(17, 17)
        Me.mbtnDefaultAssistor.Name = "mbtnDefaultAssistor"
        Me.mbtnDefaultAssistor.TabIndex = 0
        Me.mbtnDefaultAssistor.TabStop = False
        Me.mbtnDefaultAssistor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mbtnDefaultAssistor.FlatAppearance.BorderSize = 0
        '
        'AssistorTextBox
        '
        Me.draderexOriginalDimensions = New System.Drawing.Rectangle(0, 0, 86, 20)
        Me.Size = New System.Drawing.Size(86, 20)
    End Sub

End Class
