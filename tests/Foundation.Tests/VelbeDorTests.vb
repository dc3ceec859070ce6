Imports System.IO
Imports Xunit

''' <summary>
''' VelbeDor's environment editor, opened through cEnvironment.ShowForm, adds a colour scheme
''' and saves it to Schemes.xml and to its scheme file beside the program, and deletes a user's own
''' scheme.
''' </summary>
<Collection("ErrorDialog")>
Public Class VelbeDorTests

    ''' <summary>
    ''' Runs test with the settings of a new user of company ACME (GetAppSettings), the user's name,
    ''' and a scheme name made of schemePrefix and the user's name with its file beside the program;
    ''' afterwards the user's folder and the scheme files named after the user are deleted.
    ''' </summary>
    Private Shared Sub WithNewUser(ByVal schemePrefix As String, ByVal test As Action(Of VelbeDor.cEnvironment, String, String, String))
        ErrorDialogTests.UseMainForm()
        Dim user As String = "usr" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim env As New VelbeDor.cEnvironment()
        Try
            env.GetAppSettings("ACME", user, "Local")
            test(env, user, schemePrefix & user, Path.Combine(Application.StartupPath, schemePrefix & user & ".DraderexESF"))
        Finally
            env.Dispose()
            For Each schemeFile In Directory.GetFiles(Application.StartupPath, "*" & user & ".DraderexESF")
                File.Delete(schemeFile)
            Next
            Dim userDir = Path.Combine(Application.StartupPath, "Users", user)
            If Directory.Exists(userDir) Then Directory.Delete(userDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the editor on its Color Schemes tab through cEnvironment.ShowForm and plays the user
    ''' with act, called every 150 ms with the editor (Nothing until it is open) and the open forms;
    ''' after 30 seconds every form is closed.
    ''' </summary>
    Private Shared Sub ShowEditor(ByVal env As VelbeDor.cEnvironment, ByVal act As Action(Of Form, List(Of Form)))
        Dim ticks As Integer
        Dim driver As New System.Windows.Forms.Timer With {.Interval = 150}
        AddHandler driver.Tick,
            Sub()
                ticks += 1
                Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
                If ticks > 200 Then
                    driver.Stop()
                    For Each f In forms : f.Close() : Next
                Else
                    act(forms.FirstOrDefault(Function(f) f.GetType().FullName = "VelbeDor.frmMain"), forms)
                End If
            End Sub
        Try
            Using owner As New Form()
                owner.Show()
                driver.Start()
                env.ShowForm(owner, 2)
                driver.Stop()
            End Using
        Finally
            driver.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Clicks the button through BeginInvoke, so the tick returns before the dialog it opens runs
    ''' its own loop.
    ''' </summary>
    Private Shared Sub Click(ByVal form As Form, ByVal button As Button)
        form.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Private Shared Sub Click(ByVal form As Form, ByVal buttonName As String)
        Click(form, CType(form.Controls.Find(buttonName, True)(0), Button))
    End Sub

    <Fact>
    Public Sub ShowForm_AddsSchemeAndSavesSchemesXmlAndSchemeFile()
        WithNewUser("Blue",
            Sub(env, user, scheme, schemeFile)
                Dim listed As New List(Of String)
                Dim tabShown As String = Nothing
                Dim stage As Integer

                ' Clicks "Add new scheme", types the name into the input box, then presses the
                ' colour tab's OK.
                ShowEditor(env,
                    Sub(editor, forms)
                        Dim ask = forms.FirstOrDefault(Function(f) f.Text = "Save Scheme As")
                        If stage = 0 AndAlso editor IsNot Nothing AndAlso editor.Visible Then
                            tabShown = CType(editor.Controls.Find("SSTab1", True)(0), TabControl).SelectedTab.Text
                            For Each item In CType(editor.Controls.Find("cboScheme", True)(0), ComboBox).Items
                                listed.Add(item.ToString())
                            Next
                            stage = 1
                            Click(editor, "cmdAddNewScheme")
                        ElseIf stage = 1 AndAlso ask IsNot Nothing AndAlso ask.Visible Then
                            ask.Controls.OfType(Of TextBox)().First().Text = scheme
                            stage = 2
                            Click(ask, CType(ask.AcceptButton, Button))
                        ElseIf stage = 2 AndAlso ask Is Nothing AndAlso editor IsNot Nothing Then
                            stage = 3
                            Click(editor, "cmdOKColor")
                        End If
                    End Sub)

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
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowForm_DeletesTheUsersSchemeAndShowsTheFirstWithNoError()
        WithNewUser("Gone",
            Sub(env, user, scheme, schemeFile)
                Dim first As String = Nothing
                Dim shown As String = Nothing
                Dim errorShown As Boolean
                Dim stage As Integer

                ' The user's own scheme: a scheme file beside the program, as the editor saves one.
                File.Copy(Path.Combine(Application.StartupPath, "AmsDefault.DraderexESF"), schemeFile)
                ' Picks that scheme, clicks Delete and answers Yes; once the file is gone, reads the
                ' scheme shown and cancels the editor.
                ShowEditor(env,
                    Sub(editor, forms)
                        Dim ask = forms.FirstOrDefault(Function(f) f.Text = "Delete Scheme?")
                        For Each shownError In forms.OfType(Of Draderex.Utils.GarreFenFrm)().Where(Function(f) f.Visible)
                            errorShown = True
                            shownError.Close()
                        Next
                        If editor Is Nothing OrElse Not editor.Visible Then Return
                        Dim combo = CType(editor.Controls.Find("cboScheme", True)(0), ComboBox)
                        If stage = 0 Then
                            combo.SelectedIndex = combo.FindStringExact(scheme)
                            stage = 1
                            Click(editor, "cmdDelete")
                        ElseIf stage = 1 AndAlso ask IsNot Nothing AndAlso ask.Visible Then
                            stage = 2
                            Click(ask, ask.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes"))
                        ElseIf stage = 2 AndAlso ask Is Nothing AndAlso Not File.Exists(schemeFile) Then
                            first = combo.Items(0).ToString()
                            shown = combo.Text
                            stage = 3
                            Click(editor, "cmdCancel")
                        End If
                    End Sub)

                Assert.Equal(3, stage)
                Assert.False(errorShown, "an error was shown")
                Assert.Equal(first, shown)
                Assert.NotEqual(scheme, shown)
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowForm_ForAnEnvironmentNotYetConvertedToSchemeFiles_ListsTheSchemesWithNoError()
        WithNewUser("Conv",
            Sub(env, user, scheme, schemeFile)
                Dim listed As New List(Of String)
                Dim errorShown As Boolean
                Dim stage As Integer

                ' Settings from before the scheme files: the editor converts them when it loads.
                env.ConvertedToSchemeFiles = False
                ShowEditor(env,
                    Sub(editor, forms)
                        For Each shownError In forms.OfType(Of Draderex.Utils.GarreFenFrm)().Where(Function(f) f.Visible)
                            errorShown = True
                            shownError.Close()
                        Next
                        If stage = 0 AndAlso editor IsNot Nothing AndAlso editor.Visible Then
                            For Each item In CType(editor.Controls.Find("cboScheme", True)(0), ComboBox).Items
                                listed.Add(item.ToString())
                            Next
                            stage = 1
                            Click(editor, "cmdCancel")
                        End If
                    End Sub)

                Assert.Equal(1, stage)
                Assert.False(errorShown, "an error was shown")
                Assert.Contains(listed, Function(n) n.EndsWith("AmsDefault"))
            End Sub)
    End Sub

    <Fact>
    Public Sub GetAppSettings_AndTheEditor_KeepTheSchemesUnconvertedWhenAConversionFails()
        WithNewUser("Lost",
            Sub(env, user, scheme, schemeFile)
                ' Settings from before the scheme files, with a scheme that has no colour row.
                env.WriteMainAppSettings()
                Dim xml = File.ReadAllText(env.SchemesXmlFile).Replace(">true</ConvertedToSchemeFiles>", ">false</ConvertedToSchemeFiles>")
                File.WriteAllText(env.SchemesXmlFile, xml.Replace("</NewDataSet>", "<UserSchemes><SchemeID>2</SchemeID><Scheme>" & scheme & "</Scheme></UserSchemes></NewDataSet>"))
                Dim again As New VelbeDor.cEnvironment()
                Dim savedFlag = Function()
                                    again.WriteMainAppSettings()
                                    Dim saved As New DataSet()
                                    saved.ReadXml(again.SchemesXmlFile, XmlReadMode.ReadSchema)
                                    Return saved.Tables("MainAppSettings").Rows(0)("ConvertedToSchemeFiles")
                                End Function
                Try
                    again.GetAppSettings("ACME", user, "Local")
                    Assert.False(CBool(savedFlag()))
                    ' The editor tries the conversion again as it loads.
                    ShowEditor(again,
                        Sub(editor, forms)
                            For Each shownError In forms.OfType(Of Draderex.Utils.GarreFenFrm)() : shownError.Close() : Next
                            If editor IsNot Nothing AndAlso editor.Visible AndAlso editor.Tag Is Nothing Then
                                editor.Tag = "cancelled"
                                Click(editor, "cmdCancel")
                            End If
                        End Sub)
                    Assert.False(CBool(savedFlag()))
                Finally
                    again.Dispose()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub GetAppSettings_WritesTheGridHeadingColoursAsGridFixedInTheAmsDefaultSchemeFile()
        Dim defaultFile As String = Path.Combine(Application.StartupPath, "AmsDefault.DraderexESF")
        WithNewUser("Grid",
            Sub(env, user, scheme, schemeFile)
                ' Line 3 is the field heading colour, lines 17 and 18 the grid-fixed colours:
                ' first as the new user's settings are converted to scheme files, then as an
                ' already converted user finds the file missing and it is recreated.
                For Each converted In {False, True}
                    If converted Then
                        File.Delete(defaultFile)
                        Dim again As New VelbeDor.cEnvironment() With {.ConvertedToSchemeFiles = True}
                        again.GetAppSettings("ACME", user, "Local")
                        again.Dispose()
                    End If
                    Dim lines As String() = File.ReadAllLines(defaultFile)
                    Assert.Equal({CStr(RGB(0, &H41, &H82)), CStr(RGB(&HB5, &HBE, &HDF)), "0"}, {lines(3), lines(17), lines(18)})
                Next
            End Sub)
    End Sub

End Class
