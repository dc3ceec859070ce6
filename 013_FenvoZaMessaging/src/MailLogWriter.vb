' Collects mail-sending progress and error entries in memory and writes them out as a plain text
' report. Each Add call stamps its entry with the current time from cUtils.GetDateTime and with
' the milliseconds elapsed since the previous entry, so timings depend on insertion order.
' WriteLog replaces the whole file at the given path with a status line, a stage line and one line
' per entry. Nothing reaches disk until WriteLog is called.
Imports Draderex.Utils

Public Class MailLogWriter

    Private _SyncLocker As New Object

#Region " Export Properties "

    ''' <summary>
    ''' Exposes the live list, not a copy. Whatever it holds is what WriteLog prints and what the
    ''' next Add measures its duration from.
    ''' </summary>
    Public Property Items() As List(Of MailLogItem)
        Get
            Return _Items
        End Get
        Set(ByVal Value As List(Of MailLogItem))
            _Items = Value
        End Set
    End Property
    Private _Items As New List(Of MailLogItem)

    Public ReadOnly Property FilePathName() As String
        Get
            Return _FilePathName
        End Get
    End Property
    Private _FilePathName As String

#End Region

    ''' <summary>
    ''' Only stores the path; the file is neither checked nor created until WriteLog runs.
    ''' </summary>
    Public Sub New(ByVal logFilePathName As String)
        _FilePathName = logFilePathName

    End Sub


    Public Sub AddException(ByVal theException As Exception)

        Dim entryDate As DateTime = cUtils.GetDateTime()
        Dim duration As Double = 0
        ' The first entry has no predecessor and gets a duration of 0. Later entries measure from
        ' the last item's EntryDate, so an entry 1.5 s after it gets 1500.
        If _Items.Count > 0 Then
            Dim lastEntryDate As DateTime = _Items(_Items.Count - 1).EntryDate
            duration = cUtils.GetDateTime.Subtract(lastEntryDate).TotalMilliseconds
        End If

        ' Exception.ToString puts the exception type, message and stack trace into the log text.
        ' CLng rounds the fractional milliseconds to a whole number.
        _Items.Add(New MailLogItem(EntryType.Exception, theException.ToString, entryDate, CLng(duration)))

    End Sub

    Public Sub AddInformation(ByVal infoText As String)

        Dim entryDate As DateTime = cUtils.GetDateTime()
        Dim duration As Double = 0
        If _Items.Count > 0 Then
            Dim lastEntryDate As DateTime = _Items(_Items.Count - 1).EntryDate
            duration = cUtils.GetDateTime.Subtract(lastEntryDate).TotalMilliseconds
        End If

        _Items.Add(New MailLogItem(EntryType.Information, infoText, entryDate, CLng(duration)))

    End Sub

    Public Sub WriteLog(ByVal currentStatus As EmailSendStatus, ByVal currentStage As EmailSendStage)

        ' File.CreateText truncates an existing file, so each call rewrites the full report
        ' starting from the first entry. The Using block closes the file even when a write throws.
        Using sw As IO.StreamWriter = IO.File.CreateText(_FilePathName)

            sw.WriteLine("STATUS:" & currentStatus.ToString)
            sw.WriteLine("STAGE:" & currentStage.ToString)

            For Each logTextItem As MailLogItem In _Items
                Dim typeText As String = ""
                ' Only Exception entries are marked as errors; every other type prints as
                ' information.
                If logTextItem.EntryType = MailLogWriter.EntryType.Exception Then
                    typeText = "ERROR:"
                Else
                    typeText = "INFORMATION:"
                End If
                ' Duration is stored in milliseconds and printed in seconds with three decimals,
                ' so 1500 appears as 1.500 and 0 as 0.000. The date format puts a colon before the
                ' milliseconds.
                sw.WriteLine(typeText & logTextItem.EntryDate.ToString("MM-dd-yy HH:mm:ss:fff") & ", " & Format((logTextItem.Duration / 1000), "#0.000") & " > " & logTextItem.LogEntry)
            Next

        End Using

    End Sub


    ''' <summary>
    ''' Read-only record of one entry; every value is fixed by the constructor.
    ''' </summary>
    Public Class MailLogItem

#Region " Properties "

        ''' <summary>
        ''' Milliseconds since the previous entry, or 0 for the first entry.
        ''' </summary>
        Public ReadOnly Property Duration() As Long
            Get
                Return _mDuration
            End Get
        End Property
        Private _mDuration As Long

        Public ReadOnly Property EntryDate() As DateTime
            Get
                Return _mEntryDate
            End Get
        End Property
        Private _mEntryDate As DateTime

        Public ReadOnly Property EntryType() As EntryType
            Get
                Return _mEntryType
            End Get
        End Property
        Private _mEntryType As EntryType

        Public ReadOnly Property LogEntry() As String
            Get
                Return _mLogEntry
            End Get
        End Property
        Private _mLogEntry As String

#End Region

#Region " Creation "

        Public Sub New(ByVal logEntryType As EntryType, ByVal logEntryContent As String, ByVal logDate As DateTime, ByVal duration As Long)

            _mDuration = duration
            _mEntryDate = logDate
            _mEntryType = logEntryType
            _mLogEntry = logEntryContent

        End Sub

#End Region

    End Class

#Region " Enums "

    ''' <summary>
    ''' WriteLog prints Exception as ERROR and any other value as INFORMATION.
    ''' </summary>
    Public Enum EntryType
        Information
        Exception
    End Enum

#End Region

End Class
