''' <summary>
''' Keeps an ordered list of files waiting to print, each entry a file name paired with a sequence
''' number plus a flag for whether printing and delivery detail were updated. Entries are found by
''' matching both values, and the first match wins.
''' </summary>
Public Class FilesToBePrinted
    Inherits CollectionBase

    Public Sub Add(ByVal fp As FileToBePrinted)
        InnerList.Add(fp)
    End Sub

    ''' <summary>
    ''' Duplicate pairs are not rejected, so the same file and sequence can be queued twice.
    ''' </summary>
    Public Sub Add(ByVal FileName As String, ByVal SequenceNumber As String)
        Dim newFp As New FileToBePrinted
        newFp.FileName = FileName
        newFp.SequenceNumber = SequenceNumber
        InnerList.Add(newFp)
    End Sub

    Public Sub Remove(ByVal fp As FileToBePrinted)
        InnerList.Remove(fp)
    End Sub

    ''' <summary>
    ''' Removes only the first entry whose name and sequence both match. Exit For leaves the loop
    ''' right after removal, so the changed list is not enumerated further.
    ''' </summary>
    Public Sub Remove(ByVal FileName As String, ByVal SequenceNumber As String)
        For Each fp As FileToBePrinted In Me
            If fp.FileName = FileName And fp.SequenceNumber = SequenceNumber Then
                InnerList.Remove(fp)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no entry matches both the file name and the sequence number.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal fileName As String, ByVal seqNo As String) As FileToBePrinted
        Get
            For Each fp As FileToBePrinted In Me
                If fp.FileName = fileName And fp.SequenceNumber = seqNo Then
                    Return fp
                End If
            Next
            Return Nothing
        End Get
    End Property
End Class
Public Class FileToBePrinted
    Private mFileName As String
    Private mSequenceNumber As String
    Private mPrintedAndDeliverDtlUpdated As Boolean

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Public Property SequenceNumber() As String
        Get
            Return mSequenceNumber
        End Get
        Set(ByVal value As String)
            mSequenceNumber = value
        End Set
    End Property

    Public Property PrintedAndDeliverDtlUpdated() As Boolean
        Get
            Return mPrintedAndDeliverDtlUpdated
        End Get
        Set(ByVal value As Boolean)
            mPrintedAndDeliverDtlUpdated = value
        End Set
    End Property
End Class
