Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' GalnoDex.exe's open and save dialogs, made and driven the way the agent's DIALOG option does
''' (010 FileIOCommands ShowDialogThread): an instance made from bin/GalnoDex.exe by type name, then
''' Title, FileName and the EXT: codes set late-bound, ShowDialog, and FileName read back on OK.
''' </summary>
Public Class GalnoDexTests

    Private Shared Function NewDialog(ByVal typeName As String) As Object
        Return AppDomain.CurrentDomain.CreateInstanceFromAndUnwrap(
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalnoDex.exe"), typeName)
    End Function

    ''' <summary>Shows the dialog; once it is up, the user's part runs on the open dialog window.</summary>
    Private Shared Function ShowDialog(ByVal dlg As Object, ByVal user As Action(Of Form)) As DialogResult
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal)
                               If f Is Nothing Then Return
                               t.Stop()
                               user(f)
                           End Sub
        t.Start()
        Try
            Return dlg.ShowDialog()
        Finally
            t.Dispose()
        End Try
    End Function

    Private Shared Function Combos(ByVal f As Control) As IEnumerable(Of ComboBox)
        Return f.Controls.OfType(Of ComboBox)()
    End Function

    <Theory>
    <InlineData("GalnoDex.HostedOpenFileDlg", True)>
    <InlineData("GalnoDex.HostedSaveFileDlg", False)>
    Public Sub DialogOffersExtFiltersAndReturnsTheChosenFile(ByVal typeName As String, ByVal open As Boolean)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "GalnoDexTest")
        Directory.CreateDirectory(dir)
        Dim chosen As String = Path.Combine(dir, If(open, "orders.csv", "new report.arf"))
        File.Delete(chosen)
        If open Then File.WriteAllText(chosen, "1,2")

        Dim dlg As Object = NewDialog(typeName)
        dlg.Title = "Pick a file"
        dlg.FileName = "start.txt"
        dlg.Extensions = New String() {"txt", "csv", "arf"}
        Dim title As String = Nothing, types As String = Nothing, shownName As String = Nothing
        Dim result As DialogResult = ShowDialog(dlg, Sub(f)
                                                         title = f.Text
                                                         Dim typeBox As ComboBox = Combos(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList)
                                                         types = String.Join(";", typeBox.Items.Cast(Of Object))
                                                         Dim nameBox As ComboBox = Combos(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                                         shownName = nameBox.Text
                                                         nameBox.Text = chosen
                                                         f.AcceptButton.PerformClick()
                                                     End Sub)

        Assert.Equal("Pick a file", title)
        Assert.Equal("start.txt", shownName)
        Assert.Equal("DRADEREX Report Files (*.arf);Comma Delimited Files (*.csv);Text Files (*.txt)", types)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal(chosen, dlg.FileName)
    End Sub

    ''' <summary>
    ''' The codes become filters in sorted order: known codes by the table, "***..." verbatim, any
    ''' other code as its own extension; no EXT: codes gives all files.
    ''' Cancel is what the agent turns into its user-cancelled error.
    ''' </summary>
    <Theory>
    <InlineData(New String() {"txt", "cub", "***Logs (*.log)|*.log", "Xyz", "all"}, "***Logs (*.log)|*.log|All Files (*.*)|*.*|DRADEREX Cube Files (*.yac)|*.yac|Text Files (*.txt)|*.txt|XYZ (*.xyz)|*.xyz")>
    <InlineData(Nothing, "All Files (*.*)|*.*")>
    <InlineData(New String() {"txt", "cs"}, "CS (*.cs)|*.cs|Text Files (*.txt)|*.txt")>
    <InlineData(New String() {"docx", "tiff"}, "DOCX (*.docx)|*.docx|TIFF (*.tiff)|*.tiff")>
    Public Sub ExtCodesBecomeFiltersCancelReturnsCancel(ByVal codes As String(), ByVal filter As String)
        Dim dlg As Object = NewDialog("GalnoDex.HostedSaveFileDlg")
        ' The agent sets Extensions only when an EXT: option came.
        If codes IsNot Nothing Then dlg.Extensions = codes
        Assert.Equal(DialogResult.Cancel, ShowDialog(dlg, Sub(f) f.CancelButton.PerformClick()))
        Dim fd As FileDialog = DirectCast(dlg.GetType().BaseType.GetField("mFD", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), FileDialog)
        Assert.Equal(filter, fd.Filter)
    End Sub
End Class
