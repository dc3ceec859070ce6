Imports System.Reflection
Imports Xunit

''' <summary>
''' Help > About shows the running program's name and version (read from the entry assembly,
''' here the test runner) and, after More >>, the loaded parts.
''' </summary>
<Collection("ErrorDialog")>
Public Class AboutTests

    <Fact>
    Public Sub About_ShowsEntryAssemblyNameAndVersion_AndMoreListsLoadedParts()
        ErrorDialogTests.UseMainForm()
        Dim entry As Assembly = Assembly.GetEntryAssembly()
        Dim product = entry.GetCustomAttribute(Of AssemblyProductAttribute)()
        Dim title = entry.GetCustomAttribute(Of AssemblyTitleAttribute)()
        Dim name As String = entry.GetName().Name

        Using frm As New About.About()
            frm.ShowMoreButton = True
            frm.Show()
            Application.DoEvents()

            Assert.Equal("About " & If(product IsNot Nothing AndAlso product.Product.Length > 0, product.Product, name), frm.TitleBarText)
            Assert.Equal(If(title IsNot Nothing AndAlso title.Title.Length > 0, title.Title, name), frm.ApplicationInfo)
            Assert.Equal("Version " & entry.GetName().Version.ToString(), frm.VersionInfo)

            CType(frm.Controls.Find("cmdMore", True)(0), Button).PerformClick()
            Dim parts = CType(frm.Controls.Find("lstVersions", True)(0), ListBox).Items.Cast(Of String)()
            Assert.Contains("About - " & GetType(About.About).Assembly.GetName().Version.ToString(), parts)
            frm.Close()
        End Using
        Assert.False(ErrorDialogTests.WaitFor(Function() Application.OpenForms.OfType(Of Draderex.Utils.GarreFenFrm)().Any(Function(f) f.Visible), 1000), "an error was shown")
    End Sub

End Class
