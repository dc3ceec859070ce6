' Holds the details of one outgoing fax (number, file path, short file name, sequence number and
' recipient) and sends the file through Windows fax COM objects, either late bound via FaxComEx in
' FaxLateBound or early bound via FAXCOMLib in FaxIt. After a send, both routes log the fax and
' set ClientSentFlag = 'Y' on the DeliverDtl row keyed by ShortFileName and SeqNo, so every
' property should be set before either send method is called. Send failures are rethrown as a new
' Exception carrying the fax details, with the original kept as the inner exception. Status
' queries an already connected FaxServer for a job's queue status or for whether the first port
' can send and receive; it reports errors itself instead of throwing.
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports FAXCOMLib
Imports Draderex.Utils.cUtils


''' <summary>
''' Holds variables needed for a Fax.
''' </summary>
Public Class Fax

#Region "Variables"
    Private mFaxNumber As String = ""
    Private mFileName As String = ""
    ''' <summary>
    ''' Used only as the DeliverDtl key together with mSeqNo. mFileName is the path of the file that
    ''' is actually faxed.
    ''' </summary>
    Private mShortFileName As String = ""
    Private mSeqNo As String = ""
    Private mRecipient As String = ""
#End Region

#Region "Properties"

    Property FaxNumber() As String
        Get
            FaxNumber = mFaxNumber
        End Get
        Set(ByVal Value As String)
            mFaxNumber = Value
        End Set
    End Property

    Property FileName() As String
        Get
            FileName = mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property

    Property ShortFileName() As String
        Get
            ShortFileName = mShortFileName
        End Get
        Set(ByVal Value As String)
            mShortFileName = Value
        End Set
    End Property

    Property SeqNo() As String
        Get
            SeqNo = mSeqNo
        End Get
        Set(ByVal Value As String)
            mSeqNo = Value
        End Set
    End Property

    Property Recipient() As String
        Get
            Recipient = mRecipient
        End Get
        Set(ByVal Value As String)
            mRecipient = Value
        End Set
    End Property
#End Region
#Region "FaxIt"
    

    ''' <summary>
    ''' Connects to the local fax server by passing an empty server name. It builds a FaxComEx
    ''' document whose body is the file, adds a single recipient and the sender company, then
    ''' submits it on that connection.
    ''' </summary>
    Public Sub FaxLateBound(ByVal pConn As Connection, ByVal PDBConn As DataPervasive)
        Dim faxServer As Object
        Dim faxDoc As Object
        Dim temporaryTextFile As String
        ' Set only after Connect succeeds, so the Finally block never disconnects a server that
        ' was never connected.
        Dim connected As Boolean = False

        Try
            faxServer = CreateObject("FaxComEx.FaxServer")
            faxDoc = CreateObject("FaxComEx.FaxDocument")
            faxServer.Connect("")
            connected = True

            If File.Exists(mFileName) Then
                ' The extension test ignores case. A file without ".txt" is copied alongside with
                ' ".txt" appended, for example "report.prn" becomes "report.prn.txt", overwriting
                ' any earlier copy, and that copy becomes the body.
                If Not mFileName.ToLower.EndsWith(".txt") Then
                    temporaryTextFile = mFileName + ".txt"
                    File.Copy(mFileName, temporaryTextFile, True)
                    faxDoc.Body = temporaryTextFile
                Else
                    faxDoc.Body = mFileName
                End If
            Else
                ' This exception has no InnerException, so the Catch block turns it into the
                ' generic "problem attempting to send" message.
                Throw New System.IO.FileNotFoundException
            End If

            faxDoc.recipients.Add(mFaxNumber, mRecipient)
            faxDoc.sender.Company = "DRADEREX"

            Dim result As Object = faxDoc.ConnectedSubmit(faxServer)
            faxServer.disconnect()
            ' Clearing the reference makes the Finally test false, so a successful send is
            ' disconnected only once.
            faxServer = Nothing
            faxDoc = Nothing

            ' On success the copy is deleted after ConnectedSubmit and the disconnect return.
            If Not temporaryTextFile Is Nothing Then
                File.Delete(temporaryTextFile)
            End If
            GarreFenDlg.LogMessage("FAXED (FaxLateBound) To " & mRecipient & ", Fax Number " & mFaxNumber & ", FileName " & mFileName)

            ' A return of -1 counts as a failed update. Single quotes in the key values are
            ' doubled, so a name like a'b is written as 'a''b' in the SQL text. The fax has
            ' already been submitted when this runs, so a failure here only raises a message box
            ' and does not throw.
            If PDBConn.ExecuteNonQuery( _
                  "Update DeliverDtl Set ClientSentFlag = 'Y'" & _
                  " Where FileName = '" & Replace(mShortFileName, "'", "''") & "' and SeqNo= '" & Replace(mSeqNo, "'", "''") & "'" _
                  ) = -1 Then

                Dim objMsgBox As New draderexMessageBox
                objMsgBox.MsgBox(MdiMainForm.Handle.ToInt32, _
                "Failed to update ClientSentFlag for '" & mShortFileName & "'", _
                "Fax Updating Problem", _
                draderexMessageBox.mbFlags.TASKMODAL)
            End If


        Catch Ex As Exception
            ' Picks the message by the start of the inner exception's text: E_FAIL points to a
            ' missing fax driver, a sharing violation points to a locked file, and anything else
            ' gets the generic message.
            If Not Ex.InnerException Is Nothing AndAlso Ex.InnerException.Message.StartsWith("Error HRESULT E_FAIL") Then
                Throw New Exception("Fax Driver missing? Your Fax was not queued/sent." & vbNewLine & "Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            ElseIf Not Ex.InnerException Is Nothing AndAlso Ex.InnerException.Message.StartsWith("The process cannot access the file because it is being used by another process") Then
                Throw New Exception("File in use by another process.Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            Else
                Throw New Exception("There was a problem attempting to send your Fax. Make sure you have a Fax Driver setup. Check with your system administrator." & vbNewLine & "Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            End If

        Finally
            If connected AndAlso faxServer IsNot Nothing Then
                faxServer.disconnect()
            End If
            ' Cleans up the .txt copy when an exception skipped the delete in the Try block.
            ' File.Exists avoids deleting again after a successful run.
            If Not temporaryTextFile Is Nothing AndAlso File.Exists(temporaryTextFile) Then
                File.Delete(temporaryTextFile)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Uses the early-bound FAXCOMLib server and has no temporary-copy step. The file path is
    ''' handed straight to the document, and Send queues it. The flag update and error wrapping
    ''' match FaxLateBound.
    ''' </summary>
    Public Sub FaxIt(ByVal pConn As Connection, ByVal PDBConn As DataPervasive)
        Dim MyDoc As FaxDoc
        Dim Result As Integer
        Dim fs As FaxServer

        Try
            fs = New FaxServerClass
            If fs IsNot Nothing Then
                fs.Connect("")
                MyDoc = CType(fs.CreateDocument("MyDoc"), FAXCOMLib.FaxDoc)
            End If
            ' Covers the case where CreateDocument returns no usable FaxDoc, so the properties
            ' below are never set on Nothing.
            If MyDoc Is Nothing Then
                Throw New Exception("CreateDocument failed - Utils.Faxit")
            End If

            MyDoc.FileName = mFileName
            MyDoc.FaxNumber = mFaxNumber
            MyDoc.RecipientName = mRecipient
            MyDoc.DisplayName = mRecipient
            MyDoc.SenderName = "DRADEREX"
            Result = MyDoc.Send

            GarreFenDlg.LogMessage("FAXED To " & mRecipient & ", Fax Number " & mFaxNumber & ", FileName " & mFileName)


            'Update DeliverDtl so we dont fax again.
            If PDBConn.ExecuteNonQuery( _
                  "Update DeliverDtl Set ClientSentFlag = 'Y'" & _
                  " Where FileName = '" & Replace(mShortFileName, "'", "''") & "' and SeqNo= '" & Replace(mSeqNo, "'", "''") & "'" _
                  ) = -1 Then

                Dim objMsgBox As New draderexMessageBox
                objMsgBox.MsgBox(MdiMainForm.Handle.ToInt32, _
                "Failed to update ClientSentFlag for '" & mShortFileName & "'", _
                "Fax Updating Problem", _
                draderexMessageBox.mbFlags.TASKMODAL)
            End If

            MyDoc = Nothing
            fs.Disconnect()
            ' After this line fs is Nothing, so Finally disconnects only when an exception
            ' happened after the server was created.
            fs = Nothing


        Catch Ex As Exception
            If Not Ex.InnerException Is Nothing AndAlso Ex.InnerException.Message.StartsWith("Error HRESULT E_FAIL") Then
                Throw New Exception("Fax Driver missing? Your Fax was not queued/sent." & vbNewLine & "Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            ElseIf Not Ex.InnerException Is Nothing AndAlso Ex.InnerException.Message.StartsWith("The process cannot access the file because it is being used by another process") Then
                Throw New Exception("File in use by another process.Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            Else
                Throw New Exception("There was a problem attempting to send your Fax. Make sure you have a Fax Driver setup. Check with your system administrator." & vbNewLine & "Fax #: " & mFaxNumber & vbNewLine & "Recipient: " & mRecipient & vbNewLine & "File: " & mFileName, Ex)
            End If
        Finally
            If fs IsNot Nothing Then
                fs.Disconnect()
            End If
        End Try

    End Sub
#End Region

End Class

Public Class Status
#Region "Fax Status"
    ''' <summary>
    ''' Returns the QueueStatus of the job whose JobId matches. If no job matches, or an exception
    ''' is shown to the user, the function returns Nothing, the default for an unassigned String
    ''' result.
    ''' </summary>
    <CLSCompliant(False)> _
    Function FaxStatus(ByVal FS As FaxServer, _
    ByVal JobID As Integer) As String
        Dim J As FaxJob
        Dim JS As FaxJobs
        Dim Count As Integer
        Try
            JS = CType(FS.GetJobs(), FAXCOMLib.FaxJobs)
            Count = JS.Count
            ' The jobs collection is indexed from 1 to Count, so with three jobs the loop reads
            ' JS(1), JS(2) and JS(3).
            For n As Integer = 1 To Count
                J = CType(JS(n), FAXCOMLib.FaxJob)
                If J.JobId = JobID Then
                    FaxStatus = J.QueueStatus
                    Exit For
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Status.FaxStatus.", ex)
        End Try

    End Function
#End Region


#Region "PortStatus"
    <CLSCompliant(False)> _
    Function PortStatus(ByVal FS As FaxServer) As Boolean
        Dim Port As FaxPort
        Dim Ports As FaxPorts
        Dim Status As FAXCOMLib.FaxStatus
        Dim ReceiveStatus As Integer
        Dim SendStatus As Integer

        Try

            Ports = CType(FS.GetPorts, FAXCOMLib.FaxPorts)
            If Ports.Count < 1 Then Return False
            Port = Ports(1)
            Status = Port.GetStatus

            ReceiveStatus = Status.Receive
            If ReceiveStatus = 0 Then Return False

            SendStatus = Status.Send
            If SendStatus = 0 Then Return False

            PortStatus = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in Status.PortStatus.", ex)
        End Try
    End Function
#End Region
End Class
