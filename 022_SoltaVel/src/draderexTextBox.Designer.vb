Imports DevExpress.XtraEditors

Partial Public Class draderexTextBox
    Inherits TextBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                If Not (mCaret Is Nothing) Then
                    mCaret.Dispose()
                    mCaret = Nothing
                End If

                If Not ContextMenu Is Nothing Then
                    ContextMenu.Dispose()
                    ContextMenu = Nothing
                End If
            End If
        Catch ex As Exception
            XtraMessageBox.Show("An error occurred in DraderexTextBox:Dispose. Please save a copy of this error message and notify DRADEREX." & ControlChars.CrLf & ex.Message & ControlChars.CrLf & ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'draderexTextBox
        '
        Me.Size = New System.Drawing.Size(112, 20)

    End Sub

End Class
