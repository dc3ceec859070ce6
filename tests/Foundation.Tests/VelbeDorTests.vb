Imports System.IO
Imports Xunit

''' <summary>
''' J32: VelbeDor's environment editor, opened through cEnvironment.ShowForm, adds a colour scheme
''' and saves it to Schemes.xml and to its scheme file beside the program.
''' </summary>
<Collection("ErrorDialog")>
Public Class VelbeDorTests

    <Fact>
    Public Sub ShowForm_AddsSchemeAndSavesSchemesXmlAndSchemeFile()
        ErrorDialogTests.UseMainForm()
        Dim user As String = "j32" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim scheme As String = "Blue" & user
        Dim schemeFile As String = Path.Combine(Application.StartupPath, scheme & ".DraderexESF")
        Dim env As New VelbeDor.cEnvironment()
        Dim listed As New List(Of String)
        Dim tabShown As String = Nothing
        Dim stage As Integer
        Dim ticks As Integer
        Dim driver As New System.Windows.Forms.Timer With {.Interval = 150}

        ' Plays the user: waits for the editor, clicks "Add new scheme", types the name into the
        ' input box, then presses the colour tab's OK. Each click goes through BeginInvoke so the
        ' tick returns before the dialog it opens runs its own loop.
        AddHandler driver.Tick,
            Sub()
                ticks += 1
                Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
                Dim editor = forms.FirstOrDefault(Function(f) f.GetType().FullName = "VelbeDor.frmMain")
                Dim ask = forms.FirstOrDefault(Function(f) f.Text = "Save Scheme As")
                If ticks > 200 Then
                    driver.Stop()
                    For Each f In forms : f.Close() : Next
                ElseIf stage = 0 AndAlso editor IsNot Nothing AndAlso editor.Visible Then
                    tabShown = CType(editor.Controls.Find("SSTab1", True)(0), TabControl).SelectedTab.Text
                    For Each item In CType(editor.Controls.Find("cboScheme", True)(0), ComboBox).Items
                        listed.Add(item.ToString())
                    Next
                    stage = 1
                    Dim add = CType(editor.Controls.Find("cmdAddNewScheme", True)(0), Button)
                    editor.BeginInvoke(New MethodInvoker(AddressOf add.PerformClick))
                ElseIf stage = 1 AndAlso ask IsNot Nothing AndAlso ask.Visible Then
                    ask.Controls.OfType(Of TextBox)().First().Text = scheme
                    stage = 2
                    ask.BeginInvoke(New MethodInvoker(AddressOf CType(ask.AcceptButton, Button).PerformClick))
                ElseIf stage = 2 AndAlso ask Is Nothing AndAlso editor IsNot Nothing Then
                    stage = 3
                    Dim ok = CType(editor.Controls.Find("cmdOKColor", True)(0), Button)
                    editor.BeginInvoke(New MethodInvoker(AddressOf ok.PerformClick))
                End If
            End Sub

        Try
            env.GetAppSettings("ACME", user, "Local")
            Using owner As New Form()
                owner.Show()
                driver.Start()
                env.ShowForm(owner, 2)
                driver.Stop()
            End Using

            Assert.Equal("Color Schemes", tabShown)
            ' The built-in scheme file that GetAppSettings wrote is offered in the list.
            Assert.Contains(listed, Function(n) n.EndsWith("AmsDefault"))
            Assert.Equal(3, stage)

            Assert.True(File.Exists(schemeFile), "scheme file not written")
            Assert.Equal(19, File.ReadAllLines(schemeFile).Length)

            Dim saved As New DataSet()
            saved.ReadXml(env.SchemesXmlFile, XmlReadMode.ReadSchema)
            Dim rows = saved.Tables("UserSchemeFiles").Select("Company = 'ACME' And UserName = '" & user & "'")
            Assert.Single(rows)
            Assert.EndsWith(scheme & ".DraderexESF", CStr(rows(0)("SchemeFile")))
            Assert.False(ErrorDialogTests.WaitFor(Function() Application.OpenForms.OfType(Of Draderex.Utils.GarreFenFrm)().Any(Function(f) f.Visible), 1000), "an error was shown")
        Finally
            driver.Dispose()
            env.Dispose()
            If File.Exists(schemeFile) Then File.Delete(schemeFile)
            Dim userDir = Path.Combine(Application.StartupPath, "Users", user)
            If Directory.Exists(userDir) Then Directory.Delete(userDir, True)
        End Try
    End Sub

End Class
