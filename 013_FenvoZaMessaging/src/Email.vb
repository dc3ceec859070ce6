Imports System.IO
Imports System.Net.Mail

''' <summary>
''' One mail for the mail launcher: a MailMessage whose attachments are files (FileAttachment), with
''' the status and stage the launcher reports back, the send type MailSendManager chose for it, the
''' log file the launcher writes for it, and the delivery grid the mail was made from.
''' </summary>
Public Class Email
  Inherits MailMessage

  Private ReadOnly _attachments As New List(Of FileAttachment)
  ' Original path of each attachment that CreateSafeAttachments copied, and the copy's folder.
  Private ReadOnly _safeCopies As New Dictionary(Of FileAttachment, String)

  Public Sub New()
    MyBase.New()
    ' The launcher writes its log here; MailSendManager creates the file before each send, reads
    ' it when the launcher has ended and then deletes it.
    LogFilePathName = Path.Combine(Path.GetTempPath(), "email_log_" & Guid.NewGuid().ToString() & ".txt")
  End Sub

  ''' <summary>
  ''' The files sent with the mail. The mail client reads each one from its FilePathName.
  ''' </summary>
  Public Shadows ReadOnly Property Attachments As List(Of FileAttachment)
    Get
      Return _attachments
    End Get
  End Property

  Public Property SendStatus As EmailSendStatus = EmailSendStatus.NotSet
  Public Property SendStage As EmailSendStage = EmailSendStage.InitSetup
  Public Property SendType As MailSendType = MailSendType.Modal
  Public Property LogFilePathName As String
  Public Property DeliveryGridName As String

  ''' <summary>
  ''' Copies each attachment file into a folder of its own in the temp directory and points the
  ''' attachment at the copy, so the caller may delete or replace its file while the launcher sends.
  ''' A file that does not exist is left as it is: the launcher reports it.
  ''' </summary>
  Public Sub CreateSafeAttachments()
    For Each attachment As FileAttachment In _attachments
      If Not _safeCopies.ContainsKey(attachment) AndAlso File.Exists(attachment.FilePathName) Then
        Dim folder As String = Path.Combine(Path.GetTempPath(), "FenvoZa_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim copy As String = Path.Combine(folder, attachment.Name)
        File.Copy(attachment.FilePathName, copy)
        _safeCopies.Add(attachment, attachment.FilePathName)
        attachment.FilePathName = copy
      End If
    Next
  End Sub

  ''' <summary>
  ''' Deletes the copies CreateSafeAttachments made, with their folders, and points each attachment
  ''' at its own file again.
  ''' </summary>
  Public Sub RemoveSafeAttachments()
    For Each entry As KeyValuePair(Of FileAttachment, String) In _safeCopies
      Dim copy As String = entry.Key.FilePathName
      If File.Exists(copy) Then File.Delete(copy)
      Dim folder As String = Path.GetDirectoryName(copy)
      If Directory.Exists(folder) AndAlso Directory.GetFileSystemEntries(folder).Length = 0 Then Directory.Delete(folder)
      entry.Key.FilePathName = entry.Value
    Next
    _safeCopies.Clear()
  End Sub

End Class
