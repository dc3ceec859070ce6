' Stand-in for the Windows fax service COM interop (FAXCOMLib and the late-bound FaxComEx objects, outside
' code): instead of a fax modem it writes each fax job into an outbox folder: the document copied as
' <job>.<ext> and a <job>.job text file naming the fax number, recipient, sender and document. The folder is
' the appSettings value "FaxOutbox" of the running program, else FaxOutbox beside the program.
Imports System.Configuration
Imports System.IO

Namespace FAXCOMLib

    Friend Module FaxOutbox
        Friend Function Folder() As String
            Dim configured As String = Nothing
            Try
                configured = ConfigurationManager.AppSettings("FaxOutbox")
            Catch ex As ConfigurationErrorsException
            End Try
            If String.IsNullOrEmpty(configured) Then configured = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FaxOutbox")
            Return configured
        End Function

        ''' <summary>Writes one job (the document and its .job file) and returns the job id.</summary>
        Friend Function Submit(documentFile As String, faxNumber As String, recipient As String, displayName As String, sender As String) As Integer
            If String.IsNullOrEmpty(documentFile) OrElse Not File.Exists(documentFile) Then
                Throw New FileNotFoundException("The fax document was not found.", documentFile)
            End If
            If String.IsNullOrEmpty(faxNumber) Then Throw New ArgumentException("No fax number was given.")
            Dim dir As String = Folder()
            Directory.CreateDirectory(dir)
            Dim jobId As Integer = 1
            For Each existing As String In Directory.GetFiles(dir, "*.job")
                Dim n As Integer
                If Integer.TryParse(Path.GetFileNameWithoutExtension(existing), n) AndAlso n >= jobId Then jobId = n + 1
            Next
            File.Copy(documentFile, Path.Combine(dir, jobId.ToString() & Path.GetExtension(documentFile)), True)
            File.WriteAllLines(Path.Combine(dir, jobId.ToString() & ".job"), New String() {
                "FaxNumber=" & faxNumber,
                "Recipient=" & recipient,
                "DisplayName=" & displayName,
                "Sender=" & sender,
                "Document=" & documentFile,
                "Submitted=" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")})
            Return jobId
        End Function
    End Module

    Public Class FaxServer
        Private mConnected As Boolean

        Public Sub Connect(ServerName As String)
            Directory.CreateDirectory(FaxOutbox.Folder())
            mConnected = True
        End Sub

        Public Sub Disconnect()
            mConnected = False
        End Sub

        Private Sub CheckConnected()
            If Not mConnected Then Throw New InvalidOperationException("The fax server is not connected.")
        End Sub

        Public Function CreateDocument(FileName As String) As Object
            CheckConnected()
            Return New FaxDoc(FileName)
        End Function

        ''' <summary>The jobs waiting in the outbox folder.</summary>
        Public Function GetJobs() As Object
            CheckConnected()
            Return New FaxJobs(FaxOutbox.Folder())
        End Function

        Public Function GetPorts() As Object
            CheckConnected()
            Return New FaxPorts()
        End Function
    End Class

    Public Class FaxServerClass
        Inherits FaxServer
    End Class

    Public Class FaxDoc
        Public Property FileName As String
        Public Property FaxNumber As String
        Public Property RecipientName As String
        Public Property DisplayName As String
        Public Property SenderName As String

        Friend Sub New(fileName As String)
            Me.FileName = fileName
        End Sub

        ''' <summary>Queues the document; returns the job id.</summary>
        Public Function Send() As Integer
            Return FaxOutbox.Submit(FileName, FaxNumber, RecipientName, DisplayName, SenderName)
        End Function
    End Class

    Public Class FaxJob
        Public Property JobId As Integer
        Public Property FaxNumber As String
        Public Property RecipientName As String
        Public Property QueueStatus As String
    End Class

    Public Class FaxJobs
        Private ReadOnly mJobs As New List(Of FaxJob)

        Friend Sub New(folder As String)
            If Not Directory.Exists(folder) Then Return
            For Each jobFile As String In Directory.GetFiles(folder, "*.job")
                Dim id As Integer
                If Not Integer.TryParse(Path.GetFileNameWithoutExtension(jobFile), id) Then Continue For
                Dim job As New FaxJob With {.JobId = id, .QueueStatus = "Pending"}
                For Each line As String In File.ReadAllLines(jobFile)
                    If line.StartsWith("FaxNumber=") Then job.FaxNumber = line.Substring(10)
                    If line.StartsWith("Recipient=") Then job.RecipientName = line.Substring(10)
                Next
                mJobs.Add(job)
            Next
            mJobs.Sort(Function(a, b) a.JobId.CompareTo(b.JobId))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mJobs.Count
            End Get
        End Property

        ''' <summary>1-based, as the fax service numbers them.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                Return mJobs(index - 1)
            End Get
        End Property
    End Class

    Public Class FaxStatus
        Public Property Receive As Integer
        Public Property Send As Integer
    End Class

    ''' <summary>The one port of the stand-in: it can send and receive while the outbox folder can be written.</summary>
    Public Class FaxPort
        Public ReadOnly Property Name As String
            Get
                Return "Outbox"
            End Get
        End Property

        Public Function GetStatus() As Object
            Dim usable As Integer = 0
            Try
                Directory.CreateDirectory(FaxOutbox.Folder())
                usable = 1
            Catch ex As Exception
            End Try
            Return New FaxStatus With {.Receive = usable, .Send = usable}
        End Function
    End Class

    Public Class FaxPorts
        Private ReadOnly mPorts As New List(Of FaxPort) From {New FaxPort()}

        Public ReadOnly Property Count As Integer
            Get
                Return mPorts.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As FaxPort
            Get
                Return mPorts(index - 1)
            End Get
        End Property
    End Class

End Namespace

Namespace FaxComEx

    <Runtime.InteropServices.ProgId("FaxComEx.FaxServer")>
    Public Class FaxServer
        Friend Connected As Boolean

        Public Sub Connect(bstrServerName As String)
            Directory.CreateDirectory(FAXCOMLib.FaxOutbox.Folder())
            Connected = True
        End Sub

        Public Sub Disconnect()
            Connected = False
        End Sub
    End Class

    Public Class FaxRecipient
        Public Property FaxNumber As String
        Public Property Name As String
    End Class

    Public Class FaxRecipients
        Friend ReadOnly Items As New List(Of FaxRecipient)

        Public Function Add(bstrFaxNumber As String, Optional bstrRecipientName As String = "") As FaxRecipient
            Dim r As New FaxRecipient With {.FaxNumber = bstrFaxNumber, .Name = bstrRecipientName}
            Items.Add(r)
            Return r
        End Function
    End Class

    Public Class FaxSender
        Public Property Company As String
        Public Property Name As String
    End Class

    <Runtime.InteropServices.ProgId("FaxComEx.FaxDocument")>
    Public Class FaxDocument
        Public Property Body As String
        Public ReadOnly Property Recipients As New FaxRecipients
        Public ReadOnly Property Sender As New FaxSender

        ''' <summary>Queues one job per recipient; returns their job ids as strings.</summary>
        Public Function ConnectedSubmit(pFaxServer As FaxServer) As Object
            If pFaxServer Is Nothing OrElse Not pFaxServer.Connected Then Throw New InvalidOperationException("The fax server is not connected.")
            Dim ids As New List(Of String)
            For Each r As FaxRecipient In Recipients.Items
                ids.Add(FAXCOMLib.FaxOutbox.Submit(Body, r.FaxNumber, r.Name, r.Name, If(Sender.Name, Sender.Company)).ToString())
            Next
            Return ids.ToArray()
        End Function
    End Class

End Namespace
