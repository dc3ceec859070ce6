''' <summary>
''' Splash window whose version label is filled from Main.GetVersion when the form loads.
''' </summary>
Public Class SplashForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        mlblVersion.Text = "Version: " & Main.GetVersion()
        ' Runs after the label is set, so Load event handlers already see the version text.
        MyBase.OnLoad(e)

    End Sub
End Class
