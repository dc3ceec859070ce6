Imports Draderex.Utils

Partial Class AMSImage
    Inherits DevExpress.XtraEditors.PictureEdit

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
                If Not Me.Image Is Nothing Then
                    Me.Image.Dispose()
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AmsImage:Dispose. " & ex.ToString)
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.SuspendLayout()
        Me.Size = New System.Drawing.Size(248, 192)
        Me.ResumeLayout(False)

    End Sub
End Class
