Imports DevExpress.XtraEditors

Partial Class draderexDropDown
    Inherits System.Windows.Forms.ComboBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not mTimer Is Nothing) Then
                    mTimer.Stop()
                    RemoveHandler mTimer.Tick, AddressOf mTimer_Tick
                    mTimer.Dispose()
                    mTimer = Nothing
                End If
                If (Not components Is Nothing) Then
                    components.Dispose()
                End If

            End If
        Catch ex As Exception
            XtraMessageBox.Show("An error occurred in draderexDropDown:Dispose. Please save a copy of this error message and notify DRADEREX." & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'draderexDropDown
        '
    End Sub

End Class
