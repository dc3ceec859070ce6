''' <summary>
''' Splits an incoming byte record into length-prefixed sub-records and hands each to listeners as
''' strings through events. It also reads and writes 16-bit values and strings on an internal buffer
''' whose cursor is ByteIdx. ProcessBytes walks the record and calls ProcessRecord for each
''' sub-record; ProcessRecord converts the bytes with BytesToString, then raises ProcessCommands and
''' ProcessedRecord in that order. The buffer helpers (BytesToShort without arguments, ComGetString,
''' ComPutString) share mByteArray and mByteIdx, and each moves the cursor past what it read or
''' wrote, so calls must follow the field order of the data. Errors are shown through
''' GarreFenDlg.ShowError and swallowed, so methods return False, Nothing, an empty or partial value
''' instead of throwing.
''' </summary>
Public Class ByteConv

    ''' <summary>
    ''' Read under a lock on the instance at the start of each sub-record in ProcessBytes, so
    ''' setting it from another thread ends the loop before the next sub-record; the sub-record
    ''' already in progress still finishes.
    ''' </summary>
    Private mStopProcessing As Boolean


    Property StopProcessing As Boolean
        Get
            Return mStopProcessing
        End Get
        Set(value As Boolean)
            mStopProcessing = value
        End Set
    End Property

    Public Declare Function SendMessage Lib "user32" Alias _
       "SendMessageA" (ByVal hWnd As Integer, _
       ByVal wMsg As Integer, ByVal wParam As Integer, _
       ByVal lParam As Integer) As Integer

    Public Event ProcessCommands(ByVal commandsParams() As String)
    Public Event ProcessedRecord()
    Private mByteIdx As Integer
    Private mByteArray() As Byte
    Private mTraceEnabled As Boolean

    Public Property ByteIdx() As Integer
        Get
            Return mByteIdx
        End Get
        Set(ByVal value As Integer)
            mByteIdx = value
        End Set
    End Property



    Public Property ByteArray() As Byte()
        Get
            Return mByteArray
        End Get
        Set(ByVal value As Byte())
            mByteArray = value
        End Set
    End Property


    Public Property TraceEnabled() As Boolean
        Get
            Return mTraceEnabled
        End Get
        Set(ByVal value As Boolean)
            mTraceEnabled = value
        End Set
    End Property

    Sub New()
        ' Bounds 0 To 5000 give 5001 bytes; the cursor helpers fail and report an error once
        ' ByteIdx passes index 5000.
        ReDim mByteArray(5000)
    End Sub

    Sub New(ByVal pByteIdx As Int16)
        ReDim mByteArray(5000)
        mByteIdx = pByteIdx
    End Sub

    ''' <summary>
    ''' Byte 0 of pBytes is a command byte and sub-records start at byte 1, each led by a 2-byte
    ''' length that counts those two bytes. Example with pRecLen 10 and bytes {c, 5, 0, A, B, C, 4,
    ''' 0, D, E}: x = 1 reads 5 and passes 3 bytes from index 3, x = 6 reads 4 and passes 2 bytes
    ''' from index 8, and x = 10 ends the loop. Returns True when the walk ends, early stop
    ''' included, and False after a reported error, while events already raised stand.
    ''' </summary>
    Public Function ProcessBytes(ByVal pBytes() As Byte, ByVal pRecLen As Integer) As Boolean
        Dim asciiEncoding As New System.Text.ASCIIEncoding
        Dim commandRecLen As Integer
        Dim command As String
        Dim x As Integer
        Dim retVal As Boolean

        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ByteConv:ProcessBytes")
            If pBytes.Length < pRecLen Then
                Throw New Exception("Utils.ByteConv.ProcessBytes - Byte count is less than record length!")
            End If
            command = Chr(pBytes(0))

            x = 1
            Do Until x >= pRecLen

                SyncLock (Me)
                    If mStopProcessing Then
                        Exit Do
                    End If
                End SyncLock

                ' BitConverter reads the length in the machine's byte order, low byte first on
                ' usual little-endian hardware; reading past the array end throws and is reported
                ' below.
                commandRecLen = BitConverter.ToInt16(pBytes, x)

                If commandRecLen > pRecLen Then Throw New Exception("ByteConv.ProcessBytes - commandRecLen exceeds overall record length of " & pRecLen & " . Bytes being processed: " & cUtils.ConvertNullsToString(asciiEncoding.GetString(pBytes)))
                If commandRecLen <= 0 Then Throw New Exception("ByteConv.ProcessBytes - commandRecLen of " & commandRecLen & " is not positive. Bytes being processed: " & cUtils.ConvertNullsToString(asciiEncoding.GetString(pBytes)))

                ' The payload skips the two length bytes, so a length of exactly 2 passes an empty
                ' payload, which BytesToString returns as Nothing, and no events are raised for
                ' it.
                ProcessRecord(pBytes, commandRecLen - 2, x + 2)
                x += commandRecLen

            Loop

            retVal = True
            Return retVal

        Catch ex As ArgumentOutOfRangeException
            'If the command record length parameter is bad
            GarreFenDlg.ShowError("Error Processing Bytestream - Bad RecLen", ex)
        Catch ex As Exception
            GarreFenDlg.ShowError("Error processing bytestream.", ex)

        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ByteConv:ProcessBytes")
        End Try

    End Function

    Public Sub ProcessRecord(ByVal pBytes() As Byte, ByVal pCommandRecLen As Integer, ByVal startIdx As Integer)
        Dim pCommand As String

        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ByteConv:ProcessRecord")
            Try
                pCommand = BytesToString(pBytes, pCommandRecLen, startIdx)
            Catch ex As Exception
                GarreFenDlg.LogMessage("ByteConv.ProcessRecord - An error occurred getting string from bytes. pBytes = " & BitConverter.ToString(pBytes) & ". pBytes.Length='" & pBytes.Length & "', startIdx='" & startIdx & "', pCommandRecLen='" & pCommandRecLen & "'")
                Exit Sub
            End Try
            If pCommand IsNot Nothing Then
                Dim params() As String

                ' Commands beginning with AGENT in any case are passed whole as one parameter; all
                ' others are split on NUL, so "SET\0a\0" gives {"SET", "a", ""} with a trailing
                ' empty element.
                If pCommand.Length > 4 AndAlso pCommand.Substring(0, 5).ToUpper() = "AGENT" Then
                    ReDim params(0)
                    params(0) = pCommand
                    RaiseEvent ProcessCommands(params)
                Else
                    params = pCommand.Split(New Char() {Chr(0)})
                    RaiseEvent ProcessCommands(params)
                End If

                RaiseEvent ProcessedRecord()
            End If
        Catch ex As ArgumentOutOfRangeException
            'If the command record length parameter is bad
            GarreFenDlg.ShowError("Error Processing record - Bad CommandLength", ex)
        Catch ex As Exception
            GarreFenDlg.ShowError("Error processing record.", ex)
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Leave ByteConv:ProcessRecord")
        End Try

    End Sub

    ''' <summary>
    ''' Copies CommandRecLen bytes from StartIdx and maps each to a character with Chr; when the
    ''' range runs past the array end, the error is shown here and Nothing returned, so the inner
    ''' catch in ProcessRecord does not see it.
    ''' </summary>
    Private Function BytesToString(ByVal bytes() As Byte, ByVal CommandRecLen As Integer, ByVal StartIdx As Integer) As String
        Dim tBytes() As Byte
        Dim x As Integer
        Dim retVal As String

        Try
            ReDim tBytes(0 To CommandRecLen - 1)
            Dim srcIdx As Integer = StartIdx
            For destIdx As Integer = 0 To CommandRecLen - 1
                tBytes(destIdx) = bytes(srcIdx)
                srcIdx += 1
            Next


            For x = 0 To tBytes.Length - 1
                retVal = retVal & Chr(tBytes(x))
            Next
            Return retVal

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in BytesToString.", ex)
        Finally

        End Try
        Return Nothing
    End Function

    Private Function HiByte(ByVal shtNumber As Int16) As Byte
        Try
            ' Example: -2 becomes 65534 through IntToLong, 65534 / 256 is 255.99, and Int floors
            ' it to 255.
            HiByte = CByte(Int(IntToLong(shtNumber) / 256) And 255)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting high byte", ex)
        End Try
    End Function

    Private Function LoByte(ByVal shtNumber As Int16) As Byte
        Try
            ' For -2 the And keeps the low eight bits, giving 254, so ShortToBytes(-2) returns
            ' {254, 255}, low byte first.
            LoByte = CByte(shtNumber And 255)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting low byte", ex)
        End Try
    End Function

    Public Function ShortToBytes(ByVal Num As Int16) As Byte()
        Dim bytes(0 To 1) As Byte
        bytes(0) = LoByte(Num)
        bytes(1) = HiByte(Num)

        Return bytes

    End Function

    Public Function BytesToShort() As Int16
        Dim ReturnValue As Int16
        Dim i As Int16
        Dim k As Int16

        Try
            ' This overload reads big-endian, high byte first, and advances ByteIdx by two. A high
            ' byte of 128 or more gives a negative value, as ShortToBytes writes one.
            k = CLng(mByteArray(mByteIdx)) * 256 - If(mByteArray(mByteIdx) > 127, 65536, 0)
            mByteIdx += 1
            i = mByteArray(mByteIdx)
            mByteIdx += 1

            ' Example: bytes {1, 44} at ByteIdx give k = 256 and i = 44, returning 300; bytes
            ' {255, 254} give -256 + 254 = -2. If the read fails, ByteIdx may already have moved
            ' by one.
            ReturnValue = CInt(k + i)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in bytesToShort", ex)
        End Try

        Return ReturnValue

    End Function

    Public Function BytesToShort(pBytes() As Byte, startPos As Integer) As Int16
        Dim ReturnValue As Int16
        Dim i As Int16
        Dim k As Int16

        Try

            i = pBytes(startPos)
            ' Little-endian, and ByteIdx is not touched. A high byte of 128 or more gives a negative
            ' value as in the other overload.
            k = CLng(pBytes(startPos + 1)) * 256 - If(pBytes(startPos + 1) > 127, 65536, 0)

            ' Example: bytes {254, 255} at startPos give i = 254 and k = -256, returning -2, the
            ' same value ShortToBytes(-2) wrote.
            ReturnValue = CInt(k + i)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in BytesToShort", ex)
        End Try

        Return ReturnValue

    End Function

    Public Function ComGetString(ByRef strLen As Int16) As String
        Dim retVal As String
        Dim x As Int16

        Try

            retVal = ""
            ' Reads strLen bytes from ByteIdx, one character each, and leaves ByteIdx just past
            ' them; zero or a negative strLen returns "" without moving. If the read runs off the
            ' buffer, String.Empty is returned and ByteIdx stays where the failure happened.
            ' strLen is never changed despite being ByRef.
            For x = 1 To strLen
                retVal += Chr(mByteArray(mByteIdx))
                mByteIdx += 1
            Next
            Return retVal

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ComGetSTring", ex)
        End Try

        Return String.Empty

    End Function

    Public Sub ComPutString(ByVal sWrk As String)
        Dim x As Integer

        Try
            ' Writes one byte per character from ByteIdx on and leaves ByteIdx after the last one;
            ' an Asc value outside 0 to 255 or a write past index 5000 stops the loop with the
            ' earlier bytes already written.
            For x = 1 To Len(sWrk)
                mByteArray(mByteIdx) = Asc(Mid(sWrk, x, 1))
                mByteIdx += 1
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ComPutString", ex)
        End Try
    End Sub


    Private Function IntToLong(ByVal shtNumber As Int16) As Integer
        Try
            ' Adds 65536 to negative values so the 16 bits read as unsigned: -1 gives 65535, while
            ' 32767 stays as is.
            If shtNumber < 0 Then
                IntToLong = shtNumber + 65536
            Else
                IntToLong = shtNumber
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IntToLong", ex)
        End Try
    End Function

End Class
