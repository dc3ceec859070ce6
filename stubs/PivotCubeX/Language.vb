' Part of the PivotCubeX stand-in (see PivotCubeXControl.vb): the control's interface texts. A
' language file (LoadLNGFile) holds one key=value line a text; the texts are the control's, shared by
' every instance as the control's are, and a key the file lacks keeps the built-in text.
Friend Module Language
    Private ReadOnly mTexts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub Load(ByVal strFileName As String)
        Dim lines() As String = File.ReadAllLines(strFileName)
        SyncLock mTexts
            For Each strLine As String In lines
                Dim intEq As Integer = strLine.IndexOf("="c)
                If intEq > 0 Then mTexts(strLine.Substring(0, intEq).Trim()) = strLine.Substring(intEq + 1).Trim()
            Next
        End SyncLock
    End Sub

    Public Function Text(ByVal strKey As String, ByVal strDefault As String) As String
        SyncLock mTexts
            Dim strText As String = Nothing
            If mTexts.TryGetValue(strKey, strText) Then Return strText
        End SyncLock
        Return strDefault
    End Function
End Module
