Imports System.IO

''' <summary>
''' The printer of the test runs: CUPS's cups-pdf queue (the default printer), which writes each
''' printed job as a PDF into the PDF folder of the user's home. AnswerPrintDialog plays the user
''' at the next print dialog and presses OK.
''' </summary>
Friend NotInheritable Class PrintSpool

    Friend Shared Function Folder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
    End Function

    Friend Shared Function Count() As Integer
        If Not Directory.Exists(Folder()) Then Return 0
        Return Directory.GetFiles(Folder(), "*.pdf").Length
    End Function

    Friend Shared Sub AnswerPrintDialog()
        Dim ticks As Integer
        Dim driver As New Timer With {.Interval = 100}
        AddHandler driver.Tick,
            Sub()
                ticks += 1
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Print" AndAlso f.Visible)
                If dialog IsNot Nothing Then
                    Dim ok = AllButtons(dialog).FirstOrDefault(Function(b) b.Text = "OK")
                    If ok IsNot Nothing Then
                        driver.Stop()
                        ok.PerformClick()
                    End If
                ElseIf ticks > 300 Then
                    driver.Stop()
                End If
            End Sub
        driver.Start()
    End Sub

    Private Shared Function AllButtons(ByVal parent As Control) As IEnumerable(Of Button)
        Dim found As New List(Of Button)
        For Each c As Control In parent.Controls
            If TypeOf c Is Button Then found.Add(CType(c, Button))
            found.AddRange(AllButtons(c))
        Next
        Return found
    End Function

End Class
