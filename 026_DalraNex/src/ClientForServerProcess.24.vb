' Sends a grid's changed check states to the server as batched GridRetEx command strings, clears
' the change and error flags on every field and grid the form lists, and lets screen code read a
' field's text buffer, data type or saved text by name. The grid send compares each cell in the
' grid's server-sequence-1 column against grd.ServersCheckState, updates that shadow copy as it
' goes, and hands each batch to ConvertCmdStringToBytesThenAccumulateBytesToSendLater. The other
' methods work on the shared DraderexFormPropertyExtention collections and CrntFormFileInfo. Every
' method reports failures through GarreFenDlg.ShowError rather than rethrowing, so callers see a
' default result (Nothing, 0) instead of an exception.
Imports TelvaRen
Imports Ams
Imports SoltaVel
Imports SoltaVel.Main
Imports IMainInterface

Partial Public NotInheritable Class ClientForServerProcess
    Implements System.IDisposable

    Public Enum LockScreen
        LockTheFields
        UnlockTheFields
    End Enum

    Public Enum ChangeScreenModeEnum
        DoNotChange
        EnterFullScreen
        ExitFullScreen
    End Enum

    ''' <summary>
    ''' Takes the buffer control the user acted on and the action it reported.
    ''' </summary>
    Public Delegate Sub DelegateBecauseOfUserAction_BuildMessageAndSendToServer(bufferCtl As SoltaVel.iDraderexBufferControl, ua As SoltaVel.iDraderexBufferControl.UserAction)
    Public Delegate Sub MenuOptionFinishedLoadingDelegate(ClientForServerProcess As ClientForServerProcess)
    Public Delegate Sub OpenTextViewerEventHandler(FileName As String)
    Public Delegate Sub PasswordDelegate(commandParams() As String)
    Public Delegate Sub ShutDownDelegate(menuOpt As String, fromServer As Boolean, Port As Integer)
    Public Delegate Sub ToggleAutoFullScreenDelegage()
    Public Delegate Sub UpdateStatusBarInsertModeEventHandler(mInsertMode As Boolean)
    Public Delegate Sub UpdateWriteLockEventHandler(lockOn As Boolean)
    Public Delegate Sub onFormCanCloseStateChangedEventHandler(Form As TelvaRen.TelvaRenMDIChildForm)

    ''' <summary>
    ''' grd must not be Nothing: the Finally block reads grd.TotalRows to build its fallback
    ''' section.
    ''' </summary>
    Private Sub BuildAndSendGridRetEx(grd As SoltaVel.draderexGrid)
        Dim amsUtils As New Utils.cUtils
        Dim AmsIOSendEnd As String = "N"
        Dim TotalRowsProcessed As Integer
        Dim mStartServerRow As Integer = -1

        Dim cValueChanged As Integer
        Dim rValueChanged As Integer
        Dim rStartingRow As Integer
        Dim iTrueOrFalse As Boolean

        Dim cIndexOfStartOfTrueOrFalse As Integer
        Dim cIndexOfStartOfLastTrueOrFalse As Integer
        Dim rSearchingRowCounter As Integer

        Dim mAccumulatedStringOfColsAndTrueFalseValuesToSend As System.Text.StringBuilder
        Dim mOriginatingRow As Integer
        Dim fLeaveBackColorsWhenScreenEnabledAgain As Boolean 'Tells the screen code to leave the back colors of the grid when the screen is enabled again

        Dim RowsStringClientSection As System.Text.StringBuilder
        'where the text string is compiled to send to the server

        Dim FirstCharFalseColIsBasedOn As Integer
        Dim sendFirstCharOnNewFalse As Char

        Try

            ' Gives the grid a current cell before grd.Row is read below; rStartingRow still falls
            ' back to the first non-fixed row if Row is outside the data rows.
            If grd.Col = -1 Or grd.Row = -1 Then
                grd.SetFocusToFirstOpenColumn()
            End If

            ' The header is written again after every flush, so each queued section is a complete
            ' GridRetEx command on its own.
            RowsStringClientSection = New System.Text.StringBuilder(8192)

            RowsStringClientSection.Append("GridRetEx" + Chr(255))
            RowsStringClientSection.Append(CStr(grd.draderexGridNumber) + vbNullChar)

            'Starter instantiation, do not remove this!
            mAccumulatedStringOfColsAndTrueFalseValuesToSend = New System.Text.StringBuilder(8192)

            ' The grid is disabled before anything is sent; nothing in this method enables it
            ' again.
            Me.DraderexFormPropertyExtention.Form.DisabledGrid = True

            grd.mServerHasEnabledGrid = False
            grd.Enabled = False

            'Adjust for actual client Row offset. We do not go to the server for unbound rows.
            Dim rowAdjust As Integer = grd.mLocalRowToServerRowAdj

            ' Every cell in this column goes through CBool, so a value that cannot be converted
            ' aborts the scan into Catch, and Finally then sends the empty fallback section if no
            ' batch was queued yet.
            cValueChanged = grd.GetColumnNumberByColServerSequence(1) 'the document column(1) has a server sequence of '1'.

            ' -3 is the "no entry yet" marker for both start indexes, and it is restored after
            ' every flush.
            cIndexOfStartOfLastTrueOrFalse = -3
            cIndexOfStartOfTrueOrFalse = -3
            sendFirstCharOnNewFalse = Chr(32)
            'Chr(32) just some char to initialize it with

            rStartingRow = If(grd.Row >= grd.Rows.Fixed AndAlso grd.Row <= grd.TotalRows, grd.Row, grd.Rows.Fixed) + rowAdjust

            ' The starting row computed above is the current row when it lies between Rows.Fixed
            ' and TotalRows, otherwise Rows.Fixed, shifted to server numbering: with Fixed=1,
            ' Row=0 and rowAdjust=2 it is 3; with Row=5 it is 7.
            TotalRowsProcessed = 0
            For rValueChanged = grd.Rows.Fixed To grd.Rows.Count - 1
                iTrueOrFalse = CBool(grd(rValueChanged, cValueChanged))

                ' A row joins the batch only if its check differs from the server's copy and the
                ' batch is under 4090 rows and 7500 characters; otherwise the Else branch flushes.
                ' Once a cap is hit, the changed row itself lands in Else.
                If iTrueOrFalse <> grd.ServersCheckState(rValueChanged) AndAlso TotalRowsProcessed < 4090 AndAlso mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length < 7500 Then
                    '7500 is a max to send at a time. If the server grid dimension is fully enlargened the grid will crash using larger values

                    grd.ServersCheckState(rValueChanged) = iTrueOrFalse

                    ' mStartServerRow holds the first changed row of the batch and mOriginatingRow
                    ' the latest, both in server numbering.
                    If mStartServerRow = -1 Then
                        mStartServerRow = rValueChanged + rowAdjust
                    End If
                    mOriginatingRow = rValueChanged + rowAdjust

                    With grd
                        If iTrueOrFalse Then
                            cIndexOfStartOfTrueOrFalse = mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length
                            mAccumulatedStringOfColsAndTrueFalseValuesToSend.Append("Y" + FIELD_SEP)
                            sendFirstCharOnNewFalse = CChar("Y")
                        Else
                            cIndexOfStartOfLastTrueOrFalse = mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length
                            mAccumulatedStringOfColsAndTrueFalseValuesToSend.Append("N" + FIELD_SEP)
                            sendFirstCharOnNewFalse = CChar("N")
                        End If
                    End With 'grd
                    mAccumulatedStringOfColsAndTrueFalseValuesToSend.Append(ROW_SEP)
                    TotalRowsProcessed += 1
                Else
                    ' The forward scan sets the end flag to "N" if any later row, or this one,
                    ' still differs, and "Y" if none does.
                    AmsIOSendEnd = "Y"

                    For rSearchingRowCounter = rValueChanged To grd.Rows.Count - 1

                        iTrueOrFalse = CBool(grd(rSearchingRowCounter, cValueChanged))
                        If iTrueOrFalse <> grd.ServersCheckState(rSearchingRowCounter) Then
                            AmsIOSendEnd = "N"
                            Exit For
                        End If
                    Next

                    ' Next adds one, so the loop resumes at the next differing row, or ends when
                    ' none was found. Example: rows 3 and 7 changed out of 10. At row 4 the scan
                    ' stops at 7, so the batch for row 3 is flushed with end "N". At row 8 the
                    ' scan finds nothing, the counter is 10, and the row-7 batch is flushed with
                    ' "Y". A row that hit a cap is found at once and reprocessed in a fresh batch,
                    ' since its ServersCheckState was not yet updated.
                    rValueChanged = rSearchingRowCounter - 1

                    ' Unchanged rows seen while the batch is still empty only skip ahead; nothing
                    ' is sent for them.
                    If TotalRowsProcessed > 0 Then
                        ' The cut point is six characters past the start of the latest entry of
                        ' the other value than the last one appended, or 3 while that index still
                        ' holds the -3 marker; everything from there to the end is removed.
                        Select Case sendFirstCharOnNewFalse
                            Case "Y"
                                FirstCharFalseColIsBasedOn = cIndexOfStartOfLastTrueOrFalse + 6
                            Case "N"
                                FirstCharFalseColIsBasedOn = cIndexOfStartOfTrueOrFalse + 6
                        End Select

                        Dim lenFirstCharFalseColIsBasedOn As Integer = mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length - FirstCharFalseColIsBasedOn
                        mAccumulatedStringOfColsAndTrueFalseValuesToSend.Remove(FirstCharFalseColIsBasedOn, lenFirstCharFalseColIsBasedOn)

                        'quick entry filling box
                        RowsStringClientSection.Append("N" + vbNullChar)
                        ' Section layout, joined by NUL: "N", first server row, last server row,
                        ' TotalRows, the Y/N entries, the end flag, and the starting row with no
                        ' trailing NUL.
                        RowsStringClientSection.Append(CStr(mStartServerRow) + vbNullChar)
                        RowsStringClientSection.Append(CStr(mOriginatingRow) + vbNullChar)
                        RowsStringClientSection.Append(CStr(grd.TotalRows) + vbNullChar)
                        RowsStringClientSection.Append(mAccumulatedStringOfColsAndTrueFalseValuesToSend.ToString + vbNullChar)
                        RowsStringClientSection.Append(AmsIOSendEnd + vbNullChar)
                        RowsStringClientSection.Append(CStr(rStartingRow))

                        ' Each full section goes to
                        ' ConvertCmdStringToBytesThenAccumulateBytesToSendLater with "N"; this
                        ' method never sends bytes itself.
                        ConvertCmdStringToBytesThenAccumulateBytesToSendLater(RowsStringClientSection.ToString, "N")

                        ' Inside this method the flag only records that at least one section was
                        ' queued, which turns off the fallback in Finally.
                        fLeaveBackColorsWhenScreenEnabledAgain = True
                        ' Logged with the NULs made readable by ConvertNullsToString.
                        Utils.GarreFenDlg.LogMessage(amsUtils.ConvertNullsToString(RowsStringClientSection.ToString))
                        RowsStringClientSection.Clear()

                        ' Starts the next command with the same header, since the builder was just
                        ' cleared.
                        RowsStringClientSection.Append("GridRetEx" + Chr(255))
                        RowsStringClientSection.Append(CStr(grd.draderexGridNumber) + vbNullChar)

                        mAccumulatedStringOfColsAndTrueFalseValuesToSend.Clear()

                        ' Resetting these starts a new batch with its own first row, row count and
                        ' start-index markers.
                        mStartServerRow = -1
                        TotalRowsProcessed = 0
                        cIndexOfStartOfTrueOrFalse = -3
                        cIndexOfStartOfLastTrueOrFalse = -3

                    End If

                End If

            Next

            ' After the loop no later rows remain to scan, so the final batch always reports end
            ' "Y".
            AmsIOSendEnd = "Y"

            ' Flushes a batch that was still open when the loop ran past the last row, for example
            ' when the last grid row was itself changed.
            If mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length > 0 Then

                Select Case sendFirstCharOnNewFalse
                    Case "Y"
                        FirstCharFalseColIsBasedOn = cIndexOfStartOfLastTrueOrFalse + 6
                    Case "N"
                        FirstCharFalseColIsBasedOn = cIndexOfStartOfTrueOrFalse + 6
                End Select

                Dim lenFirstCharFalseColIsBasedOn As Integer = mAccumulatedStringOfColsAndTrueFalseValuesToSend.Length - FirstCharFalseColIsBasedOn
                mAccumulatedStringOfColsAndTrueFalseValuesToSend.Remove(FirstCharFalseColIsBasedOn, lenFirstCharFalseColIsBasedOn)

                'quick entry filling box
                RowsStringClientSection.Append("N" + vbNullChar)
                RowsStringClientSection.Append(CStr(mStartServerRow) + vbNullChar)
                RowsStringClientSection.Append(CStr(mOriginatingRow) + vbNullChar)
                RowsStringClientSection.Append(CStr(grd.TotalRows) + vbNullChar)
                RowsStringClientSection.Append(mAccumulatedStringOfColsAndTrueFalseValuesToSend.ToString + vbNullChar)
                RowsStringClientSection.Append(AmsIOSendEnd + vbNullChar)
                RowsStringClientSection.Append(CStr(rStartingRow))

                ConvertCmdStringToBytesThenAccumulateBytesToSendLater(RowsStringClientSection.ToString, "N")
                fLeaveBackColorsWhenScreenEnabledAgain = True
                Utils.GarreFenDlg.LogMessage(amsUtils.ConvertNullsToString(RowsStringClientSection.ToString))

            End If

        Catch ex As Exception
            ' Reported and swallowed; the Finally block still runs.
            Utils.GarreFenDlg.ShowError("An error occurred in GridRetEx.", ex)
        Finally
            Try
                ' If no section was queued (nothing changed, or an error came first), one section
                ' with no entries is sent, with the starting row used for both row fields and end
                ' "Y", so the server still gets a GridRetEx reply.
                If Not fLeaveBackColorsWhenScreenEnabledAgain Then
                    mStartServerRow = rStartingRow
                    mOriginatingRow = rStartingRow
                    AmsIOSendEnd = "Y"

                    RowsStringClientSection.Append("N" + vbNullChar)
                    RowsStringClientSection.Append(CStr(mStartServerRow) + vbNullChar)
                    RowsStringClientSection.Append(CStr(mOriginatingRow) + vbNullChar)
                    RowsStringClientSection.Append(CStr(grd.TotalRows) + vbNullChar)
                    ' The entries field is empty in the fallback section.
                    RowsStringClientSection.Append(String.Empty + vbNullChar)
                    RowsStringClientSection.Append(AmsIOSendEnd + vbNullChar)
                    RowsStringClientSection.Append(CStr(rStartingRow))

                    ConvertCmdStringToBytesThenAccumulateBytesToSendLater(RowsStringClientSection.ToString, "N")

                    Utils.GarreFenDlg.LogMessage(amsUtils.ConvertNullsToString(RowsStringClientSection.ToString))
                End If
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Resets draderexFieldChanged on each control in FieldAndGridsByPosition, skipping empty
    ''' slots.
    ''' </summary>
    Private Sub ClearFieldChangedFlags()

        Try

            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ClearFieldChangedFlags")

            For rr = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                Dim amsBufferCtl As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition(rr)
                If amsBufferCtl IsNot Nothing Then
                    amsBufferCtl.draderexFieldChanged = False
                End If
            Next

        Catch ex As Exception
            ' The error message includes MenuOption and the screen name only when the form
            ' extension exists.
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error clearing field changed flags", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error clearing field changed flags", ex)
            End If
        Finally
            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ClearFieldChangedFlags")
        End Try
    End Sub
    ''' <summary>
    ''' Clears error state form-wide: the first-error field, each positional control's error flag
    ''' and garreFenString, grid errors, and the error flag on every FieldsAndGridColsDictionary
    ''' value.
    ''' </summary>
    Private Sub ClearErrors()

        Try

            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ClearErrors")
            ' Exit Sub here still runs Finally, so the trace "Leave" line is written even when
            ' closing.
            If Closing Then Exit Sub

            DraderexFormPropertyExtention.FirstErrorField = Nothing
            For rr = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                Dim amsBufferCtl As iDraderexBufferControl = DraderexFormPropertyExtention.FieldAndGridsByPosition(rr)
                If amsBufferCtl IsNot Nothing Then
                    amsBufferCtl.draderexHasError = False
                    amsBufferCtl.garreFenString = ""
                    If TypeOf amsBufferCtl Is SoltaVel.draderexGrid Then
                        Dim agrd1 As SoltaVel.draderexGrid = amsBufferCtl
                        If agrd1 IsNot Nothing Then
                            ' Only grids that allow data changes have their grid errors cleared.
                            If agrd1.mAllowsDataChanges Then
                                agrd1.ClearGridErrors()
                            End If
                        End If
                    End If
                End If
            Next
            ' The dictionary is walked as DictionaryEntry items. Unlike the positional loop,
            ' values are not checked for Nothing before the flag is cleared.
            Dim myEnumerator = DraderexFormPropertyExtention.FieldsAndGridColsDictionary.GetEnumerator()

            While myEnumerator.MoveNext()
                Dim myEnumeratorCurrent As DictionaryEntry = myEnumerator.Current
                Dim amsBufferCtl As iDraderexBufferControl = myEnumeratorCurrent.Value
                amsBufferCtl.draderexHasError = False
            End While

        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error clearing errors", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error clearing errors", ex)
            End If
        Finally
            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ClearErrors")
        End Try
    End Sub

    'Screen code klutz. Visual Basic 6.0 can't firgure out which .Text proprety to grab if multiple connections try to do it at the same time.
    Friend Function ScrnGetFieldValue(fldName As String) As String
        ' Results: Nothing when fldName is unknown, "" when the control has no text buffer,
        ' otherwise the buffer. After a reported exception the result is also Nothing.
        Try

            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnGetFieldValue")

            ' The control is looked up by name again for each check and for the return, rather
            ' than once.
            If DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(fldName) Is Nothing Then
                Return Nothing
            End If
            If DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(fldName).draderexTextBuffer Is Nothing Then
                Return ""
            Else
                Return DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(fldName).draderexTextBuffer
            End If
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error getting field value", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error getting field value", ex)
            End If
        Finally
            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnGetFieldValue")
        End Try
    End Function

    'Screen code klutz. Visual Basic 6.0 can't firgure out which .DataType proprety to grab if multiple connections try to do it at the same time.
    Friend Function ScrnGetFieldDataType(fldName As String) As draderexDataTypes
        ' Returns 0 for an unknown name, for any control that is not a draderexTextBox, and after
        ' a reported exception.
        Try

            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnGetFieldDataType")

            Dim txtbox = DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(fldName)
            If txtbox Is Nothing OrElse TypeOf txtbox IsNot draderexTextBox Then
                Return 0
            ElseIf TypeOf txtbox Is draderexDateBox Then
                Return draderexDataTypes.dtMDY
            Else
                Dim amsTxtBox = CType(txtbox, draderexTextBox)
                Return amsTxtBox.draderexDataType
            End If
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                Utils.GarreFenDlg.ShowError("Error getting field data type", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                Utils.GarreFenDlg.ShowError("Error getting field data type", ex)
            End If
        Finally
            If TraceEnabled Then Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnGetFieldDataType")
        End Try
    End Function


    'Screen code klutz. Visual Basic 6.0 can't firgure out which .Text proprety to grab if multiple connections try to do it at the same time.
    Friend Function ScrnGetSaveFieldValue(fldName As String) As String
        ' Reads the text saved in CrntFormFileInfo.mSaveFields rather than the live control:
        ' Nothing when the name is absent, "" when its Text is Nothing. No trace lines are written
        ' here.
        Try
            Try
                If CrntFormFileInfo.mSaveFields(fldName) IsNot Nothing Then
                    If CrntFormFileInfo.mSaveFields(fldName).Text Is Nothing Then
                        Return ""
                    Else
                        Return CrntFormFileInfo.mSaveFields(fldName).Text
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' After the error is shown the function falls through and returns Nothing.
                If DraderexFormPropertyExtention IsNot Nothing Then
                    Utils.GarreFenDlg.ShowError("Error getting save field value", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
                Else
                    Utils.GarreFenDlg.ShowError("Error getting save field value", ex)
                End If
            End Try
        Finally
        End Try
    End Function

End Class
