Partial Public Class WindowStuff
    ''' <summary>
    ''' Logs handled exceptions in Event Viewer.
    ''' </summary>
    ''' <param name="message">Event log message to record.</param>
    ''' <param name="entryType">Severity of the event.</param>
    ''' <remarks></remarks>
    Public Sub LogEvent(ByVal message As String, ByVal entryType As EventLogEntryType)
        ' Registering the source under the Application log on first use needs administrative
        ' rights. Later calls only write.
        If Not EventLog.SourceExists(Application.ProductName) Then
            EventLog.CreateEventSource(Application.ProductName, "Application")
        End If
        EventLog.WriteEntry(Application.ProductName, message, entryType)
    End Sub

End Class
