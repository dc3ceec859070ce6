Imports FenvoZa.Messaging
Imports System.Security.Permissions
Imports System.Net.Mail
Imports System.Security.Principal


Namespace FenvoZa.Launcher64

''' <summary>
''' Values must stay equal to Outlook's own constants, since only the numbers reach COM.
''' </summary>
Public Enum OlDefaultFolders
    olFolderDeletedItems = 3 ' Microsoft® Office Outlook® folder that contains deleted items. 
    olFolderSentMail = 5 ' Microsoft® Office Outlook® folder that contains sent mail items. 
    olFolderInbox = 6 ' Microsoft® Office Outlook® folder that contains received items. 
    olFolderDrafts = 16
End Enum

Public Enum OlMailRecipientType
    olTo = 1
    olCC = 2
    olBCC = 3
End Enum

Public Enum OlBodyFormat
    olFormatUnspecified = 0
    olFormatPlain = 1
    olFormatHTML = 2
    olFormatRichText = 3
End Enum

Public Enum OlItemType
    olMailItem = 0
End Enum

End Namespace
