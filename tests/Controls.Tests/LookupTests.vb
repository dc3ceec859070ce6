Imports System.IO
Imports System.Reflection
Imports SoltaVel
Imports Xunit

''' <summary>
''' A lookup field opens its lookup form over the table the server sent (a tab-delimited
''' TBLxxx_nnnn file with a caption line and a header), and the code picked there goes into the field.
''' </summary>
Public Class LookupTests

    <Fact>
    Public Sub LookupTextBox_OpensItsFormOverTheServersTableFile_AndTakesThePickedCode()
        Dim folder = Path.Combine(Path.GetTempPath(), "lookup" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The server sends a newer sequence number than the screen names; the form takes it.
        File.WriteAllText(Path.Combine(folder, "TBLSTA_0002.TXT"),
                          ":ST-STATE CODES" & vbCrLf & "Code" & vbTab & "Description" & vbCrLf &
                          "CA" & vbTab & "California" & vbCrLf & "NY" & vbTab & "New York" & vbCrLf & "TX" & vbTab & "Texas" & vbCrLf)
        Try
            Using f As New ScreenForm
                Dim lk = f.Add(New draderexLookupTextBox With {.draderexMaxLength = 2}, 10, 10)
                lk.draderexDataSource = Path.Combine(folder, "TBLSTA_0001.TXT")
                f.Show()
                lk.ShowAssistorForm()
                Dim lookup As Form = lk.AssistorForm
                Assert.True(ScreenForm.WaitFor(Function() lookup.Visible))
                Assert.Equal("Central Table STA -STATE CODES", lookup.Text)
                Dim list = ScreenForm.Descendants(Of ListView)(lookup).First()
                Assert.Equal({"CA", "NY", "TX"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                Assert.Equal("New York", list.Items(1).SubItems(1).Text)

                list.Items(1).Selected = True
                CType(lookup.Controls.Find("mbtnOK", True)(0), Button).PerformClick()
                Assert.Equal("NY", lk.Text)
                Assert.True(lk.draderexFieldChanged)
                Assert.False(lookup.Visible)
                Assert.Empty(ScreenForm.ErrorDialogs())
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub SqlLookup_NamesEachSelectedField_AndLeavesTheClausesAfterFromAlone()
        ScreenForm.UseMainForm()
        ' The SQL reader gives the query's fields readable aliases, which become the list's headers.
        Dim readerType As Type = GetType(draderexLookupForm).GetNestedType("SQLDataReader", BindingFlags.NonPublic)
        Dim reader As Object = Activator.CreateInstance(readerType, True)
        Dim aliases As MethodInfo = readerType.GetMethod("BuildFieldNameAliases", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim rewrite = Function(sql As String) CStr(aliases.Invoke(reader, New Object() {sql}))
        Assert.Equal("SELECT StateName as ""State Name"", Zip FROM States ORDER BY StateName, Zip",
                     rewrite("SELECT StateName,Zip FROM States ORDER BY StateName, Zip"))
        Assert.Equal("SELECT Zip FROM States", rewrite("SELECT Zip FROM States"))
    End Sub

    <Fact>
    Public Sub MultipleSelection_AddAllUnderAFilter_LeavesTheHiddenRowsToPick()
        Dim folder = Path.Combine(Path.GetTempPath(), "lookup" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "TBLSTA_0001.TXT"),
                          ":ST-STATE CODES" & vbCrLf & "Code" & vbTab & "Description" & vbCrLf &
                          "CA" & vbTab & "California" & vbCrLf & "NY" & vbTab & "New York" & vbCrLf & "TX" & vbTab & "Texas" & vbCrLf)
        Try
            Using f As New ScreenForm
                Dim lk = f.Add(New draderexLookupTextBox With {.draderexMaxLength = 8, .draderexMultipleSelection = True}, 10, 10)
                lk.draderexDataSource = Path.Combine(folder, "TBLSTA_0001.TXT")
                f.Show()
                lk.ShowAssistorForm()
                Dim lookup As Form = lk.AssistorForm
                Assert.True(ScreenForm.WaitFor(Function() lookup.Visible))
                Dim lists = ScreenForm.Descendants(Of ListView)(lookup)
                Dim available = lists(0)
                Dim codeFilter = ScreenForm.Descendants(Of TextBox)(available.Parent).First()

                ' Filter the available list down to CA, move all shown (CA) over, then filter again.
                codeFilter.Text = "C"
                Assert.Equal({"CA"}, available.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                ScreenForm.Descendants(Of Button)(lookup).First(Function(b) b.Text = ">>").PerformClick()
                Assert.Equal({"CA"}, lists(1).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                codeFilter.Text = "N"
                Assert.Equal({"NY"}, available.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                codeFilter.Text = ""
                Assert.Equal({"NY", "TX"}, available.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                Assert.Empty(ScreenForm.ErrorDialogs())
                lookup.Close()
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
