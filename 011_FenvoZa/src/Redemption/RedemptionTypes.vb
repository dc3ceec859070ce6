'requires the Redemption library, loaded by RedemptionLoader

Namespace Redemption
''' <summary>
''' The Redemption objects the handlers use, as RedemptionLoader hands them out, with only the
''' members the handlers call. RDOSession, RDOMail and their collections take the dispatch members
''' declared in RedemptionInterop.vb. The numbers of the two enums are Outlook's own, as in
''' OlMailRecipientType and OlBodyFormat.
''' </summary>
Public Enum rdoRecipientType
    olTo = 1
    olCC = 2
    olBCC = 3
End Enum

Public Enum rdoBodyFormat
    olFormatPlain = 1
    olFormatHTML = 2
    olFormatRichText = 3
End Enum

''' <summary>
''' Wraps an Outlook item (Item) so that its protected properties (HTMLBody) can be read and it can
''' be sent without the mail client's security prompt.
''' </summary>
Public Interface SafeMailItem
    Property Item As Object
    ReadOnly Property HTMLBody As String
    Property AllowLongPaths As Boolean
    Sub Send()
End Interface

Public Interface RDOSession
    Inherits IRDOSession
End Interface

Public Interface RDOFolder
    ReadOnly Property Items As IRDOItems
End Interface

Public Interface RDOMail
    ReadOnly Property Recipients As IRDORecipients
    ReadOnly Property Attachments As IRDOAttachments
    Property Subject As String
    Property Body As String
    Property BodyFormat As Integer
    Property SaveSentMessageFolder As RDOFolder
    Sub Send()
End Interface

Public Interface RDORecipient
    Property Type As Integer
End Interface

Public Interface RDOAttachment
    ReadOnly Property FileName As String
End Interface

End Namespace
