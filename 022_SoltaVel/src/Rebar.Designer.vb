Partial Class Rebar

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                Destroy()
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in Rebar:Dispose. Please save a copy of this error message and notify DRADEREX." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        MyBase.Dispose(disposing)
    End Sub

    ' Component Designer generated code
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'Rebar
        '
        Me.Name = "Rebar"
    End Sub

End Class
