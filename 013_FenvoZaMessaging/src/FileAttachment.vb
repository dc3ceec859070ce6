Imports System.IO
Imports System.Net.Mail

''' <summary>
''' A file sent with an Email. The mail client reads the file from FilePathName when it sends (the
''' content disposition carries the same path), so the attachment holds no content of its own and the
''' file may still be missing when the attachment is made: the launcher reports that. Name is the
''' file's name; SequenceNumber is the delivery's sequence number, with which the client finds the
''' file's row again after the send.
''' </summary>
Public Class FileAttachment
  Inherits Attachment

  Private _filePathName As String

  Public Sub New(ByVal filePathName As String)
    Me.New(filePathName, String.Empty)
  End Sub

  Public Sub New(ByVal filePathName As String, ByVal sequenceNumber As String)
    MyBase.New(Stream.Null, filePathName.Substring(filePathName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1))
    Me.FilePathName = filePathName
    Me.SequenceNumber = sequenceNumber
  End Sub

  Public Shared Function Create(ByVal filePathName As String) As FileAttachment
    Return New FileAttachment(filePathName)
  End Function

  Public Property FilePathName As String
    Get
      Return _filePathName
    End Get
    Set(ByVal value As String)
      _filePathName = value
      ContentDisposition.FileName = value
    End Set
  End Property

  Public Property SequenceNumber As String

End Class
