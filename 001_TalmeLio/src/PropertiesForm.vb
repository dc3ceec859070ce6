Option Strict On
Option Explicit On 

Imports Draderex.Utils

Public Class PropertiesForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' mbtnOK's DialogResult already ends a modal dialog; Close also covers a form shown
    ''' without ShowDialog.
    ''' </summary>
    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click

        Try
            Me.Close()
        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in FindForm.mbtnOK_Click.", exc)
        End Try

    End Sub

End Class
