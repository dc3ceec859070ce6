Partial Class draderexDateBox
    Inherits AssistorTextBox

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim udtException As Exception

        Try
            If disposing Then
                If Not (components Is Nothing) Then components.Dispose()
                If Not mToolTip Is Nothing Then
                    mToolTip.Dispose()
                    mToolTip = Nothing
                End If
            End If
        Catch udtException
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in DraderexDateBox:Dispose. Please save a copy of this error message and notify DRADEREX." & vbCrLf & _
                               udtException.Message & vbCrLf & _
                               udtException.StackTrace, _
                               "DRADEREX Error!", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Error)
        End Try
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region

End Class
