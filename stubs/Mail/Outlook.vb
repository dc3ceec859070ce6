' Stand-in for Outlook (outside code), the program behind the ProgId Outlook.Application, with the
' members the mail launcher calls late bound: the MAPI namespace's logon and logoff, new mail items
' with recipients, subject, plain or HTML body and attached files, and their compose window
' (Display, Inspector). A mail item sent (Send, or Send in its compose window) is written into the
' outbox (MailClient.Outbox).
Imports System.Runtime.InteropServices
Imports System.Threading
Imports MailClient

Namespace Outlook

    <ProgId("Outlook.Application")>
    Public Class Application
        Private ReadOnly mNamespace As New [NameSpace]

        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            If Not String.Equals(type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Only the MAPI namespace is available.", NameOf(type))
            Return mNamespace
        End Function

        ''' <summary>A new item of the given type; only mail items (0) are made here.</summary>
        Public Function CreateItem(ByVal itemType As Integer) As MailItem
            If itemType <> 0 Then Throw New ArgumentException("Only mail items can be created.", NameOf(itemType))
            Return New MailItem()
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property LoggedOn As Boolean

        Public Sub Logon(Optional ByVal profile As Object = Nothing, Optional ByVal password As Object = Nothing, Optional ByVal showDialog As Object = Nothing, Optional ByVal newSession As Object = Nothing)
            _LoggedOn = True
        End Sub

        Public Sub Logoff()
            _LoggedOn = False
        End Sub
    End Class

    Public Class Attachment
        Public Property PathName As String
        Public Property DisplayName As String
    End Class

    Public Class Attachments
        Friend ReadOnly Files As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return Files.Count
            End Get
        End Property

        Public Function Add(ByVal source As Object, Optional ByVal type As Object = Nothing, Optional ByVal position As Object = Nothing, Optional ByVal displayName As Object = Nothing) As Attachment
            Dim path As String = CStr(source)
            Dim item As New Attachment With {.PathName = path, .DisplayName = If(TypeOf displayName Is String, CStr(displayName), IO.Path.GetFileName(path))}
            Files.Add(item)
            Return item
        End Function
    End Class

    ''' <summary>The compose window of a mail item.</summary>
    Public Class Inspector
        Private ReadOnly mItem As MailItem

        Friend Sub New(ByVal item As MailItem)
            mItem = item
        End Sub

        Public Sub Activate()
            Dim window As ComposeForm = mItem.Window
            If window IsNot Nothing AndAlso window.IsHandleCreated Then window.BeginInvoke(New MethodInvoker(AddressOf window.Activate))
        End Sub
    End Class

    Public Class MailItem
        Private mHtmlBody As String
        Private mInspector As Inspector
        Friend Window As ComposeForm

        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        ''' <summary>1 plain text, 2 HTML, 3 rich text (sent as plain text here).</summary>
        Public Property BodyFormat As Integer = 2
        Public ReadOnly Property Attachments As New Attachments
        Public ReadOnly Property Saved As Boolean

        ''' <summary>The HTML body; until one is set, the plain body as HTML.</summary>
        Public Property HTMLBody As String
            Get
                If mHtmlBody IsNot Nothing Then Return mHtmlBody
                Return "<html><head></head><body>" & Net.WebUtility.HtmlEncode(Body).Replace(vbCrLf, "<br>") & "</body></html>"
            End Get
            Set(ByVal value As String)
                mHtmlBody = value
            End Set
        End Property

        Public ReadOnly Property GetInspector As Inspector
            Get
                If mInspector Is Nothing Then mInspector = New Inspector(Me)
                Return mInspector
            End Get
        End Property

        ''' <summary>Keeps the item as a draft.</summary>
        Public Sub Save()
            _Saved = True
        End Sub

        ''' <summary>
        ''' Opens the compose window. Modal: the call returns when the user has sent or cancelled;
        ''' otherwise it returns at once and the window stays open on its own thread.
        ''' </summary>
        Public Sub Display(Optional ByVal modal As Object = False)
            Dim mail As OutgoingMail = ToOutgoing()
            If modal IsNot Nothing AndAlso CBool(modal) Then
                ComposeForm.Compose(mail)
                Return
            End If
            Dim composer As New Thread(Sub()
                                           Using form As New ComposeForm(mail)
                                               Window = form
                                               form.ShowDialog()
                                               Window = Nothing
                                           End Using
                                       End Sub)
            composer.IsBackground = False
            composer.SetApartmentState(ApartmentState.STA)
            composer.Start()
        End Sub

        Public Sub Send()
            Outbox.Send(ToOutgoing())
        End Sub

        Friend Function ToOutgoing() As OutgoingMail
            Dim mail As New OutgoingMail With {.Subject = Subject}
            OutgoingMail.AddAddresses(mail.To, [To])
            OutgoingMail.AddAddresses(mail.Cc, CC)
            OutgoingMail.AddAddresses(mail.Bcc, BCC)
            If BodyFormat = 2 Then
                mail.IsHtml = True
                mail.Body = HTMLBody
            Else
                mail.Body = Body
            End If
            For Each attachment As Attachment In Attachments.Files
                mail.Attachments.Add(New MailFile With {.PathName = attachment.PathName, .FileName = attachment.DisplayName})
            Next
            Return mail
        End Function
    End Class

End Namespace
