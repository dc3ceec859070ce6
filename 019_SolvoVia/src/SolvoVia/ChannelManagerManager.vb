' Hands out one-byte channel numbers from 1 to 255 and keeps a table from each number to the
' client or socket channel object that owns it. Both Add functions pick a number and insert it
' while holding the table's lock. RemoveChannelManager frees a number under the same lock so it
' can be handed out again.
Namespace SolvoVia
Public Class ChannelManagerManager

    Public Const AuthenticationChannelNumber As Byte = 1

    Private m_ChannelManagers As Dictionary(Of Byte, Object)

    Friend Sub New(ByVal newTunnelMgr As TunnelManager)
        ChannelManagers = New Dictionary(Of Byte, Object)
        TunnelMgr = newTunnelMgr
        NextChannelNumberToUse = 1

    End Sub

    Friend Property TunnelMgr As TunnelManager 'friend so app can access it.

    ''' <summary>
    ''' Held as Integer so it can reach 256 after channel 255 is used; FindavailableChannelNumber
    ''' turns 256 back into 1.
    ''' </summary>
    Private Property NextChannelNumberToUse As Integer

    Friend Function AddNewClientChannel(ByVal port As Integer) As ClientChannelManager

        SyncLock ChannelManagers
            Dim newChannelnumber As Byte = FindavailableChannelNumber()
            ' Zero means every number is taken, so no channel is created and the caller gets
            ' Nothing.
            If newChannelnumber = 0 Then
                Return Nothing
            End If

            Dim newChannelMgr As New ClientChannelManager(newChannelnumber, port, Me, Me.TunnelMgr)
            ChannelManagers.Add(newChannelnumber, newChannelMgr)
            Return newChannelMgr
        End SyncLock

    End Function

    Friend Function AddNewSocketChannel(ByVal port As Integer) As SocketChannelManager

        SyncLock ChannelManagers
            Dim newChannelnumber As Byte = FindavailableChannelNumber()
            If newChannelnumber = 0 Then
                Return Nothing
            End If

            Dim newChannelMgr As New SocketChannelManager(newChannelnumber, port, Me, TunnelMgr)
            ChannelManagers.Add(newChannelnumber, newChannelMgr)
            Return newChannelMgr
        End SyncLock

    End Function

    ''' <summary>
    ''' The caller must hold the lock on ChannelManagers. The search starts at
    ''' NextChannelNumberToUse and wraps from 255 to 1, so numbers are handed out in turn rather
    ''' than reusing the lowest free one. For example, with 3 and 4 in use and the cursor at 3, it
    ''' returns 5 and moves the cursor to 6.
    ''' </summary>
    Private Function FindavailableChannelNumber() As Byte
        ' When all of 1..255 are taken, the loop below would never find a free number.
        If ChannelManagers.Count = 255 Then
            Return 0
        End If

        Dim availableChannelNumber As Byte = 0
        Dim foundOneInUpperPart As Boolean = False
        If ChannelManagers.Count = 0 Then
            NextChannelNumberToUse = 1
        ElseIf NextChannelNumberToUse = 256 Then
            NextChannelNumberToUse = 1
        End If
        availableChannelNumber = CByte(NextChannelNumberToUse)
        While availableChannelNumber <= 255
            If Not ChannelManagers.ContainsKey(availableChannelNumber) Then
                foundOneInUpperPart = True
                Exit While
            End If

            ' Wraps from 255 to 1. Fewer than 255 numbers are in use, so a free one turns up
            ' within one pass.
            If availableChannelNumber = 255 Then
                availableChannelNumber = 0
            End If

            availableChannelNumber += 1
        End While

        If foundOneInUpperPart Then
            NextChannelNumberToUse = availableChannelNumber + 1
            Return availableChannelNumber
        End If

        Return 0

    End Function

    Friend Sub RemoveChannelManager(ByVal channelNumber As Byte)

        SyncLock ChannelManagers
            ChannelManagers.Remove(channelNumber)
        End SyncLock

    End Sub

    Friend Property ChannelManagers As Dictionary(Of Byte, Object)
        Get
            Return m_ChannelManagers
        End Get
        Private Set(ByVal value As Dictionary(Of Byte, Object))
            m_ChannelManagers = value
        End Set
    End Property

End Class
End Namespace
