''' <summary>The wait MailUser (shared with Viewers.Tests; linked by Client.Tests too) plays the user with.</summary>
Friend NotInheritable Class ViewerHost
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 30000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            If condition() Then Return True
            Threading.Thread.Sleep(50)
        Loop While sw.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function
End Class
