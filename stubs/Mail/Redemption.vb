' Stand-in for Redemption (outside code, the library behind the ProgIds Redemption.SafeMailItem and
' Redemption.RDOSession), with the members the mail launcher calls: a SafeMailItem reads the
' protected HTML body of an Outlook item and sends it without a security prompt; an RDO session
' makes a message in a folder, with recipients, attachments and a body, and sends it. A message sent
' is written into the outbox (MailClient.Outbox).
Imports System.Runtime.InteropServices
Imports MailClient

Namespace Redemption

    <ProgId("Redemption.SafeMailItem")>
    Public Class SafeMailItem
        Public Property Item As Object
        Public Property AllowLongPaths As Boolean

        Public ReadOnly Property HTMLBody As String
            Get
                Return OutlookItem().HTMLBody
            End Get
        End Property

        Public Sub Send()
            OutlookItem().Send()
        End Sub

        Private Function OutlookItem() As Outlook.MailItem
            Dim mailItem As Outlook.MailItem = TryCast(Item, Outlook.MailItem)
            If mailItem Is Nothing Then Throw New InvalidOperationException("No Outlook mail item is set (Item).")
            Return mailItem
        End Function
    End Class

    <ProgId("Redemption.RDOSession")>
    Public Class RDOSession
        Public ReadOnly Property LoggedOn As Boolean

        Public Sub Logon(Optional ByVal profileName As Object = Nothing, Optional ByVal password As Object = Nothing, Optional ByVal showDialog As Object = Nothing, Optional ByVal newSession As Object = Nothing, Optional ByVal parentWindowHandle As Object = Nothing, Optional ByVal noMail As Object = Nothing)
            _LoggedOn = True
        End Sub

        Public Function GetDefaultFolder(ByVal folderType As Integer) As RDOFolder
            If Not _LoggedOn Then Throw New InvalidOperationException("The session is not logged on.")
            Return New RDOFolder(folderType)
        End Function

        Public Sub Logoff()
            _LoggedOn = False
        End Sub
    End Class

    Public Class RDOFolder
        Public ReadOnly Property FolderType As Integer
        Public ReadOnly Property Items As New RDOItems

        Friend Sub New(ByVal folderType As Integer)
            _FolderType = folderType
        End Sub
    End Class

    Public Class RDOItems
        Friend ReadOnly Mails As New List(Of RDOMail)

        Public ReadOnly Property Count As Integer
            Get
                Return Mails.Count
            End Get
        End Property

        Public Function Add(Optional ByVal type As Object = Nothing) As RDOMail
            Dim mail As New RDOMail
            Mails.Add(mail)
            Return mail
        End Function
    End Class

    Public Class RDORecipient
        ''' <summary>1 To, 2 Cc, 3 Bcc.</summary>
        Public Property Type As Integer = 1
        Public Property Address As String
    End Class

    Public Class RDORecipients
        Friend ReadOnly Recipients As New List(Of RDORecipient)

        Public Function Add(ByVal source As Object) As RDORecipient
            Dim recipient As New RDORecipient With {.Address = CStr(source)}
            Recipients.Add(recipient)
            Return recipient
        End Function

        ''' <summary>Every recipient here is an SMTP address, so all resolve.</summary>
        Public Function ResolveAll(Optional ByVal showDialog As Object = Nothing, Optional ByVal parentWndHandle As Object = Nothing) As Boolean
            Return Recipients.All(Function(r) Not String.IsNullOrEmpty(r.Address) AndAlso r.Address.Contains("@"))
        End Function
    End Class

    Public Class RDOAttachment
        Public Property PathName As String
        Public Property FileName As String
    End Class

    Public Class RDOAttachments
        Friend ReadOnly Files As New List(Of RDOAttachment)

        Public Function Add(ByVal source As Object, Optional ByVal type As Object = Nothing, Optional ByVal position As Object = Nothing, Optional ByVal displayName As Object = Nothing) As RDOAttachment
            Dim path As String = CStr(source)
            Dim attachment As New RDOAttachment With {.PathName = path, .FileName = If(TypeOf displayName Is String, CStr(displayName), IO.Path.GetFileName(path))}
            Files.Add(attachment)
            Return attachment
        End Function
    End Class

    Public Class RDOMail
        Public ReadOnly Property Recipients As New RDORecipients
        Public ReadOnly Property Attachments As New RDOAttachments
        Public Property Subject As String = ""
        Public Property Body As String = ""
        ''' <summary>1 plain text, 2 HTML.</summary>
        Public Property BodyFormat As Integer = 1
        Public Property SaveSentMessageFolder As Object

        Public Sub Send()
            Dim mail As New OutgoingMail With {.Subject = Subject, .Body = Body, .IsHtml = (BodyFormat = 2)}
            For Each recipient As RDORecipient In Recipients.Recipients
                Select Case recipient.Type
                    Case 2 : mail.Cc.Add(recipient.Address)
                    Case 3 : mail.Bcc.Add(recipient.Address)
                    Case Else : mail.To.Add(recipient.Address)
                End Select
            Next
            For Each attachment As RDOAttachment In Attachments.Files
                mail.Attachments.Add(New MailFile With {.PathName = attachment.PathName, .FileName = attachment.FileName})
            Next
            Outbox.Send(mail)
            Dim sentItems As RDOFolder = TryCast(SaveSentMessageFolder, RDOFolder)
            If sentItems IsNot Nothing Then sentItems.Items.Mails.Add(Me)
        End Sub
    End Class

End Namespace
