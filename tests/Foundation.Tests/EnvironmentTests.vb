Imports System.IO
Imports Draderex.Utils
Imports Xunit

''' <summary>
''' cEnvironment.GetAppSettings on a clean install writes the default scheme file
''' DraderexDefault.DraderexESF beside the program and takes the screen colours from it.
''' </summary>
<Collection("ErrorDialog")>
Public Class EnvironmentTests

    <Fact>
    Public Sub GetAppSettings_OnCleanFolder_WritesDefaultSchemeFileAndLoadsItsColours()
        ErrorDialogTests.UseMainForm()
        Dim defaultScheme As String = Path.Combine(Application.StartupPath, "DraderexDefault.DraderexESF")
        If File.Exists(defaultScheme) Then File.Delete(defaultScheme)
        Dim user As String = "env" & Guid.NewGuid().ToString("N").Substring(0, 8)

        Dim env As New cEnvironment()
        env.GetAppSettings("CO1", user, "SRV1")

        Assert.True(File.Exists(defaultScheme))
        Dim lines As String() = File.ReadAllLines(defaultScheme)
        Assert.Equal("DRADEREX Environment Settings file.", lines(0))
        Assert.Equal(CStr(&HD5E2C2), lines(7))
        Assert.Equal(ColorTranslator.FromWin32(&HD5E2C2).ToArgb(), env.ColorBgKeyable.ToArgb())
        Assert.Equal(ColorTranslator.FromWin32(&HC8C8C8).ToArgb(), env.ColorBgForm.ToArgb())
        Assert.Empty(Application.OpenForms.OfType(Of GarreFenFrm)().Where(Function(f) f.Visible))
    End Sub

End Class
