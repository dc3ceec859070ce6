''' <summary>
''' A first-in first-out queue of bytes shared by a producer and a consumer thread. Enqueue raises
''' DataAvailable (on the enqueuing thread, outside the lock) after the bytes are in.
''' </summary>
Public Class AMSByteQueue

    Private ReadOnly mqueChunks As New Queue(Of Byte())
    ''' <summary>Bytes of the first chunk already taken.</summary>
    Private mintFirstChunkOffset As Integer
    Private mintCount As Integer

    Public Event DataAvailable()

    Public ReadOnly Property Count() As Integer
        Get
            SyncLock mqueChunks
                Return mintCount
            End SyncLock
        End Get
    End Property

    ''' <summary>Adds a copy of the bytes; Nothing or no bytes adds nothing and raises nothing.</summary>
    Public Sub Enqueue(ByVal bytes() As Byte)
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return
        SyncLock mqueChunks
            mqueChunks.Enqueue(CType(bytes.Clone(), Byte()))
            mintCount += bytes.Length
        End SyncLock
        RaiseEvent DataAvailable()
    End Sub

    ''' <summary>Takes up to intNoOfBytes from the front (all there are when fewer are queued).</summary>
    Public Function Dequeue(ByVal intNoOfBytes As Integer) As Byte()
        SyncLock mqueChunks
            Dim intTake As Integer = Math.Max(0, Math.Min(intNoOfBytes, mintCount))
            Dim result(intTake - 1) As Byte
            Dim intDone As Integer = 0
            While intDone < intTake
                Dim chunk() As Byte = mqueChunks.Peek()
                Dim intPart As Integer = Math.Min(intTake - intDone, chunk.Length - mintFirstChunkOffset)
                Array.Copy(chunk, mintFirstChunkOffset, result, intDone, intPart)
                intDone += intPart
                mintFirstChunkOffset += intPart
                If mintFirstChunkOffset = chunk.Length Then
                    mqueChunks.Dequeue()
                    mintFirstChunkOffset = 0
                End If
            End While
            mintCount -= intTake
            Return result
        End SyncLock
    End Function

    ''' <summary>Takes every queued byte (an empty array when none are queued).</summary>
    Public Function DequeueAll() As Byte()
        SyncLock mqueChunks
            Return Dequeue(mintCount)
        End SyncLock
    End Function

End Class
