Partial Class DRADEREXChoice
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Overrides dispose so that the component list is cleaned up.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not m_DisposeDone Then
                m_DisposeDone = True

                Me.ClearRadioButtons()

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'DRADEREXChoice
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Size = New System.Drawing.Size(176, 150)
    End Sub

End Class
