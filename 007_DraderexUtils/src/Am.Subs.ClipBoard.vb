' Clipboard text helpers. The setter can append to the existing text, and any failure while
' setting is reported through GarreFenDlg.ShowError instead of being thrown to the caller.
Partial Public Class WindowStuff

    Public Sub ClipboardSetText(ByVal text As String)
        Call ClipboardSetText(text, False)
    End Sub 

    Public Sub ClipboardSetText(ByVal text As String, ByVal append As Boolean)
        Try
            If append Then
                ' For example, existing text "a" plus text "b" gives "a", then a newline, then
                ' "b".
                text = ClipboardGetText() & Environment.NewLine & text
            End If
            Clipboard.SetDataObject(text)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cUtils.Windows.ClipboardSetText", ex)
        End Try
    End Sub

    Public Function ClipboardGetText() As String
        Dim dobj As IDataObject = Clipboard.GetDataObject()
        Return CType(dobj.GetData(DataFormats.Text), String)
    End Function

End Class
