Imports Database.Tests
Imports SoltaVel
Imports Xunit

''' <summary>
''' Select wizard: a report job's selection field checks what the user typed against the data
''' dictionary of the job's SORT statement (programs database), and its wizard lists the
''' dictionary's fields and the lookup table's values (company database).
''' </summary>
<Collection(CompanyDatabase.Name)>
Public Class SelectWizardTests

    Public Sub New(ByVal server As SampleServer)
        CompanyDatabase.OpenSession(server)
    End Sub

    <Fact>
    Public Sub SelectField_IsCheckedAgainstTheDataDictionary_AndTheWizardListsItsFieldsAndValues()
        Using f As New ScreenForm With {.Tag = "ARXPOST"}
            Dim sw = f.Add(New amsSelectWizardTextBox With {.StatementNo = "1", .draderexMaxLength = 60, .Width = 400}, 10, 10)
            f.Show()

            ' The host checks a selection field through the wizard before it sends the screen.
            sw.Text = "STATE = CA"
            Assert.True(sw.ValidateWithWizardControl())
            Assert.True(sw.ModLookupDataFound)
            sw.Text = "COLOR = RED"
            Assert.False(sw.ValidateWithWizardControl())
            Assert.True(sw.draderexHasError)

            sw.Text = "STATE = CA"
            sw.ShowAssistorForm()
            Dim wizard = ScreenForm.Descendants(Of SelectWizardControl)(f).Single()
            Assert.True(ScreenForm.WaitFor(Function() wizard.Visible))
            Dim fgSelect = ModalDialogs.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(wizard, "fgSelect")
            Assert.Equal("STATE", CStr(fgSelect(1, SelectWizardControl.GridCols.Fields)))
            Assert.Equal("CA", CStr(fgSelect(1, SelectWizardControl.GridCols.Values)))

            ' A "?" in a row's field cell opens the list of the data set's fields.
            fgSelect(2, SelectWizardControl.GridCols.Fields) = "?"
            wizard.ShowFieldsOrValues(amsSelectWizardTextBox.ShowLookup.SelectFields)
            Dim fields = ScreenForm.Descendants(Of SelectWizardFieldsControl)(f).Single()
            Dim fgFields = ModalDialogs.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(fields, "fgFields")
            Dim listed = Enumerable.Range(fgFields.Rows.Fixed, fgFields.Rows.Count - fgFields.Rows.Fixed).Select(Function(r) CStr(fgFields(r, SelectWizardFieldsControl.GridCols.Fields)) & "=" & CStr(fgFields(r, SelectWizardFieldsControl.GridCols.Description))).ToArray()
            Assert.Equal({"CUSTCD=Customer code", "STATE=State", "TERR=Territory"}, listed.OrderBy(Function(x) x).ToArray())
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class

''' <summary>A select field's text too long for it is split into its second field.</summary>
Public Class SelectWizardTextBoxTests

    <Fact>
    Public Sub LongText_WithoutASpaceBeforeTheLength_SplitsAtAComma_OrStaysWhole()
        Using f As New ScreenForm
            Dim sw = f.Add(New amsSelectWizardTextBox With {.draderexLength = 6, .draderexMaxLength = 60}, 10, 10)
            Dim sel2 = f.Add(New draderexTextBox With {.draderexLength = 20, .draderexMaxLength = 20}, 10, 40)
            sw.Sel2 = sel2
            f.Show()
            sw.Text = "CA,NY,TX,WA"
            sw.BreakTextAtAmsMaxLength()
            Assert.Equal({"CA,NY", "TX,WA"}, {sw.Text, sel2.Text})
            sw.Text = "ABCDEFGHIJ"
            sel2.Text = ""
            sw.BreakTextAtAmsMaxLength()
            Assert.Equal({"ABCDEFGHIJ", ""}, {sw.Text, sel2.Text})
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class
