' Stand-in for the DRADEREX server: the record framing of the menu and delivery channels, through the
' client's own 007 ByteConv/ByteConvOut. A message is [Int16 length, counting itself][flag byte]
' followed by records [Int16 length, counting itself][fields, each ended by NUL]. ByteConvOut builds
' one record from Chr(255)-separated fields; ByteConv splits a message's records into their fields.
Public Class ChannelRecords

    Private ReadOnly m_Channel As ServerChannel
    Private ReadOnly m_Pending As New List(Of Byte)
    Private ReadOnly m_Handler As Action(Of String())

    ''' <param name="handler">Called with the fields of each record the client sends (fields(0) is the command).</param>
    Public Sub New(ByVal channel As ServerChannel, ByVal handler As Action(Of String()))
        m_Channel = channel
        m_Handler = handler
    End Sub

    ''' <summary>Sends one record: the command and its fields.</summary>
    Public Sub Send(ByVal command As String, ByVal ParamArray fields As String())
        Dim text = command
        For Each field In fields
            text &= Chr(255) & field
        Next
        Dim bytes = New Draderex.Utils.ByteConvOut().ProcessBytes(text, "N")
        If bytes Is Nothing Then Throw New InvalidDataException("The record " & command & " cannot be encoded.")
        m_Channel.Send(bytes)
    End Sub

    ''' <summary>Takes the bytes of one Data message; each whole message goes through ByteConv to the handler.</summary>
    Public Sub DataReceived(ByVal data As Byte())
        m_Pending.AddRange(data)
        While m_Pending.Count >= 2
            Dim length As Integer = BitConverter.ToUInt16(m_Pending.ToArray(), 0)
            If length < 3 Then Throw New InvalidDataException(String.Format("Invalid message length {0} on channel {1}.", length, m_Channel.Number))
            If m_Pending.Count < length Then Exit While
            ' Without the message's own length, as the client reads it (mdiMain ReadBytes).
            Dim message = m_Pending.GetRange(2, length - 2).ToArray()
            m_Pending.RemoveRange(0, length)
            CheckRecords(message)
            Dim records As New List(Of String())
            Dim converter As New Draderex.Utils.ByteConv()
            AddHandler converter.ProcessCommands, Sub(fields) records.Add(fields)
            converter.ProcessBytes(message, message.Length)
            For Each fields In records
                m_Handler(fields)
            Next
        End While
    End Sub

    ''' <summary>The records must fill the message exactly (ByteConv would show a dialog for a bad length).</summary>
    Private Sub CheckRecords(ByVal message As Byte())
        Dim index = 1
        While index < message.Length
            If index + 2 > message.Length Then Throw New InvalidDataException("A record length is cut off.")
            Dim length As Integer = BitConverter.ToUInt16(message, index)
            If length < 2 OrElse index + length > message.Length Then
                Throw New InvalidDataException(String.Format("Invalid record length {0} on channel {1}.", length, m_Channel.Number))
            End If
            index += length
        End While
    End Sub

End Class
