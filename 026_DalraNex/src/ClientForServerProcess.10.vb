' Applies changes that the server or a script sends to the controls of the current screen, and
' supplies the lookups those changes rely on. Controls are found by name through
' FieldsAndGridColsByAmsName on the form property extension, and arbitrary control properties are
' set by reflection. The PUTROWS and function-key handlers turn separator-delimited server strings
' into grid rows and into button states and captions. Most methods catch their own exceptions and
' show them with GarreFenDlg.ShowError, while the grid row handler lets exceptions reach its
' caller and only traces on exit. Lookup failures are sent back through SendErrorToServer, with
' the menu option, token and port joined by FIELD_SEP.
Imports System.Reflection
Imports TelvaRen
Imports Draderex.Utils
Imports System.Text
Imports ScrnHndlrExceptions
Imports SoltaVel
Imports MileVan
Imports C1.Win.C1FlexGrid
Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable
#Region "Member vars"
#End Region
#Region "Helper Functions"
    ''' <summary>
    ''' Scans every field and grid in position order and returns the largest draderexNumber among
    ''' the grids. highestNumber starts at zero, so a form with no grids, or only grids numbered
    ''' zero or below, yields 0. A failure also yields 0: once the error is shown, the function ends
    ''' without a Return and gives Int32's default.
    ''' </summary>
    Private Function GetHighestGridNumber() As Int32
        Try
            Dim outGrid As SoltaVel.draderexGrid
            Dim highestNumber As Int32
            For i As Int32 = 0 To mAmsFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                If TypeOf (mAmsFormPropertyExtention.FieldAndGridsByPosition.Item(i)) Is draderexGrid Then
                    outGrid = DirectCast(mAmsFormPropertyExtention.FieldAndGridsByPosition.Item(i), SoltaVel.draderexGrid)
                    If outGrid.draderexNumber > highestNumber Then
                        highestNumber = outGrid.draderexNumber
                    End If
                End If
            Next
            Return highestNumber
        Catch ex As Exception
            ' The screen name is added to the error only when the form extension exists, because
            ' reading ScreenName through a null extension would throw again inside the handler.
            If mAmsFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred getting the highest number for the grid for an overlay.", ex, MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred getting the highest number for the grid for an overlay.", ex, MenuOption)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Adding and Removing Control are update methods that get called to just update all the parts that are effected by 
    ''' removing or adding a new Control. There is a lot of code that could be here but it is in the UpdateAmsFields... functions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddingOrRemovingControl()
        ' Refreshes the form's derived field data after a control is added or removed. The field
        ' count is stored as LastFieldIdx first, then positions are rebuilt and keyable fields
        ' gathered. An exception in any step skips the steps after it and is only shown, not
        ' rethrown.
        Try
            Me.mAmsFormPropertyExtention.LastFieldIdx = GetFieldCount()
            UpdateAmsFieldPositions()
            GetKeyableFields()
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred Adding or Removing a control.", ex, MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred Adding or Removing a control.", ex, MenuOption)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' SetProperty is used by scripts to modify the state of a control
    ''' </summary>
    ''' <param name="ctlName">AMS name of Control</param>
    ''' <param name="pCommandParams">Property and it's value are immediately following the AMS Control name in the array. 
    ''' If the property is an Array of more that one element then the remainder of the array is in a string</param>
    ''' <remarks></remarks>
    Private Sub SetProperty(ByVal ctlName As String, ByVal pCommandParams As String)
        ' propertyParams is declared outside the Try so both Catch blocks can name the property in
        ' their messages.
        Dim propertyParams() As String
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:SetProperty")
            ' The form is cast to TelvaRenMDIChildForm, so a form of any other type throws
            ' InvalidCastException, which the general Catch shows. When PanelCtl is Nothing the
            ' call changes nothing.
            Dim pnCtl = DirectCast(Me.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl
            If Not pnCtl Is Nothing Then
                propertyParams = pCommandParams.Split(FIELD_SEP)
                Dim ctl As Control
                Dim prop As PropertyInfo
                Dim tmpLookUpTB As SoltaVel.draderexTextBox
                Dim tmpGrid As SoltaVel.draderexGrid
                Dim tmpBtn As SoltaVel.draderexButton
                Dim tmpUpDown As SoltaVel.amsUpDown
                Dim tmpChkbox As SoltaVel.amsCheckbox
                Dim tmpDropDown As SoltaVel.draderexDropDown
                Dim i As Integer
                'We want to check for the length, if the command contains a length over 1 then a split array element has been
                'rejoined.
                If propertyParams.Length > 1 Then
                    ' When the split gives more than one element, the last one is dropped. For
                    ' example "Visible", FIELD_SEP, "Y", FIELD_SEP splits into "Visible", "Y" and
                    ' an empty string, and ReDim Preserve to an upper bound of Length - 2 keeps
                    ' just "Visible" and "Y". A single element is left alone.
                    ReDim Preserve propertyParams(propertyParams.Length - 2)
                End If
                ' The loop advances two elements at a time and runs once per started pair,
                ' resolving the control again on each pass; every branch hands the whole array to
                ' SetStandardProperties.
                For i = 0 To propertyParams.Length - 1 Step 2
                    ctl = DirectCast(Me.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName.Item(ctlName), Control)
                    ' A Nothing result means ctlName is not among the form's fields and grid
                    ' columns; the server is told and this pass touches no control.
                    If ctl Is Nothing Then
                        SendErrorToServer("SetProperty", "SetProperty - Control not Found: " & ctlName, Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                    Else
                        ' The TypeOf tests run in order and the first match wins, so a control
                        ' that satisfies more than one type is handled by the earliest branch.
                        ' Anything matching none falls to the generic Control branch at the end.
                        If TypeOf (ctl) Is SoltaVel.draderexLookupTextBox Then
                            tmpLookUpTB = CType(ctl, SoltaVel.draderexLookupTextBox)
                            ' The property name is matched without regard to case and may be
                            ' public or non-public, as long as it is an instance property. An
                            ' unknown name yields Nothing and is reported to the server instead of
                            ' raising.
                            prop = tmpLookUpTB.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "Property not found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                Select Case propertyParams(0).ToUpper
                                    Case "AMSDATASOURCE"
                                        ' The data source value is passed through
                                        ' CheckForDriveAndPath before assignment, so what is
                                        ' stored is that helper's result, not the raw text sent.
                                        prop.SetValue(tmpLookUpTB, CheckForDriveAndPath(propertyParams(1)), Nothing)
                                    Case "AMSTEXTBUFFER" 'This special case is normal property but the check for the value is different.
                                        ' The text box sees MapTextBuffer as True only while
                                        ' SetStandardProperties applies this value, and as False
                                        ' again right after.
                                        DirectCast(ctl, SoltaVel.draderexLookupTextBox).MapTextBuffer = True
                                        SetStandardProperties(tmpLookUpTB, prop, propertyParams)
                                        DirectCast(ctl, SoltaVel.draderexLookupTextBox).MapTextBuffer = False
                                    Case Else
                                        SetStandardProperties(tmpLookUpTB, prop, propertyParams)
                                End Select
                            End If
                        ElseIf TypeOf (ctl) Is SoltaVel.draderexGrid Then
                            tmpGrid = CType(ctl, SoltaVel.draderexGrid)
                            ' For grids the property is looked up by element i, while the Select
                            ' below and the error message use element 0; on the first pass i is 0,
                            ' so both name the same property.
                            prop = tmpGrid.GetType().GetProperty(propertyParams(i), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                Select Case propertyParams(0).ToUpper
                                    Case "ALLOWSORTING"
                                        ' An empty value leaves AllowSorting as it was. The value
                                        ' is upper-cased, so "y" and "Y" both give MultiColumn,
                                        ' and any other non-empty value, "N" included, gives None.
                                        If propertyParams(1).Length > 0 Then
                                            Select Case (propertyParams(1).ToUpper())
                                                Case "Y"
                                                    tmpGrid.AllowSorting = AllowSortingEnum.MultiColumn
                                                Case "N"
                                                    tmpGrid.AllowSorting = AllowSortingEnum.None
                                                Case Else
                                                    tmpGrid.AllowSorting = AllowSortingEnum.None
                                            End Select
                                        End If
                                    Case Else
                                        SetStandardProperties(tmpGrid, prop, propertyParams)
                                End Select
                            End If
                        ElseIf TypeOf (ctl) Is SoltaVel.draderexButton Then
                            tmpBtn = CType(ctl, SoltaVel.draderexButton)
                            prop = tmpBtn.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                SetStandardProperties(tmpBtn, prop, propertyParams)
                            End If
                        ElseIf TypeOf (ctl) Is SoltaVel.amsCheckbox Then
                            tmpChkbox = CType(ctl, SoltaVel.amsCheckbox)
                            prop = tmpChkbox.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                SetStandardProperties(tmpChkbox, prop, propertyParams)
                            End If
                        ElseIf TypeOf (ctl) Is SoltaVel.draderexDropDown Then
                            tmpDropDown = CType(ctl, SoltaVel.draderexDropDown)
                            prop = tmpDropDown.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                ' DoingSetProperty is True only for the duration of this
                                ' assignment, so the drop-down can see that the scripted value is
                                ' being applied.
                                tmpDropDown.DoingSetProperty = True
                                SetStandardProperties(tmpDropDown, prop, propertyParams)
                                tmpDropDown.DoingSetProperty = False
                            End If
                        ElseIf TypeOf (ctl) Is SoltaVel.amsUpDown Then
                            tmpUpDown = CType(ctl, SoltaVel.amsUpDown)
                            prop = tmpUpDown.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                SetStandardProperties(tmpUpDown, prop, propertyParams)
                            End If
                        Else
                            ' Controls of any other type are still handled: the property is found
                            ' by reflection on their runtime type and set through the same
                            ' SetStandardProperties path.
                            prop = ctl.GetType().GetProperty(propertyParams(0), BindingFlags.IgnoreCase Or _
                            BindingFlags.Instance Or BindingFlags.Public Or _
                            BindingFlags.NonPublic)
                            If prop Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & propertyParams(0), Me.MenuOption & FIELD_SEP & Me.Token & FIELD_SEP & Me.PortNumber)
                            Else
                                SetStandardProperties(ctl, prop, propertyParams)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As TargetInvocationException
            ' Setting a property through reflection wraps any exception thrown by the setter in
            ' TargetInvocationException, so the inner exception is what is shown. This handler
            ' passes neither the menu option nor the screen name.
            If Not propertyParams(0) Is Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("Error setting property" & vbCrLf & "Control " & ctlName & ", Property " & propertyParams(0), ex.InnerException)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("Error setting property" & vbCrLf & "Control " & ctlName & ", Property Unknown", ex.InnerException)
            End If
        Catch ex As Exception
            ' Any other exception is shown here, and only this branch, when element 0 is set, adds
            ' the menu option and screen name.
            If Not propertyParams(0) Is Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("Error setting property" & vbCrLf & "Control " & ctlName & ", Property " & propertyParams(0), ex, Me.MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("Error setting property" & vbCrLf & "Control " & ctlName & ", Property Unknown", ex)
            End If
        Finally
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:SetProperty")
        End Try
    End Sub

    ''' <summary>
    ''' Get the Property Names and Values and return as a Captioned string
    ''' </summary>
    ''' <param name="ctl">One of the Bricks used for field controls. THey are all soltaVel objects</param>
    ''' <param name="propertyString">The caption to be added</param>
    ''' <param name="propPosition">The index for one of the properties</param>
    ''' <returns>A string that has the Caption and the value of the property in it.</returns>
    ''' <remarks></remarks>
    Private Function GetPropertyNamesVals(ByVal ctl As Control, ByVal propertyString As String, ByVal propPosition As Integer) As String
        ' Builds a string of name, FIELD_SEP, caption, FIELD_SEP, where the name is column 0 of
        ' row propPosition in the grid or lookup-text-box property table. For example, if row 2 of
        ' propertyTblGrid names "AllowSorting" and propertyString is "Y", the result is
        ' "AllowSorting", FIELD_SEP, "Y", FIELD_SEP.
        Try
            Dim propertyList(0, 1) As Object
            ' Select Case True runs the first Case whose TypeOf test holds. A control that is
            ' neither a grid nor a lookup text box leaves the array empty, so the returned string
            ' starts with FIELD_SEP.
            Select Case True
                Case TypeOf (ctl) Is draderexGrid
                    propertyList(0, 0) = propertyTblGrid(propPosition, 0)
                    propertyList(0, 1) = propertyTblGrid(propPosition, 1)

                Case TypeOf (ctl) Is draderexLookupTextBox
                    propertyList(0, 0) = propertyTblLookupTB(propPosition, 0)
                    propertyList(0, 1) = propertyTblLookupTB(propPosition, 1)
            End Select
            ' Only column 0 reaches the result. A propPosition outside the table's rows throws
            ' IndexOutOfRangeException; the error is shown below and the function then returns
            ' Nothing.
            Return propertyList(0, 0) & FIELD_SEP & propertyString & FIELD_SEP
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred Getting Property Names and Vals", ex, Me.MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred Getting Property Names and Vals", ex, Me.MenuOption)
            End If
        End Try
    End Function
#End Region
#Region "GridPutRows, FunctionKeys"
    ''' <summary>
    ''' This method passes grid data from the Agent to a grid via a call to amsGrid.AddServerDataToGrid
    ''' </summary>
    ''' <param name="pCommandParams">Contains array of String values. The index values mirror UniVerse Basic's DCount function. 
    ''' So, index 0 is the command name (in this case PUTROWS), and index 1 is the grid's name being updated. All other values (index 2+) are 
    ''' the grid data associated with each row</param>
    ''' <remarks></remarks>
    Private Sub ProcessServersPutRowsCommand(ByVal pCommandParams As String())
        ' Hands one PUTROWS command to the named grid. It has no Catch, so a missing name, an
        ' unknown grid or a failure inside AddServerDataToGrid goes to the caller, and only the
        ' exit trace runs here.
        Dim outGrid As draderexGrid
        ' Starting as "Not set" lets the exit trace in Finally still name something when the grid
        ' name never arrived.
        Dim outGridName As String = "Not set"
        Try
            ' Commands arriving while the form is closing are dropped quietly, and the Finally
            ' trace still runs on this early exit.
            If Closing Then
                Exit Sub
            End If
            ' At least the command name and grid name must be present. Element 1 is upper-cased
            ' before the lookup, so "custgrid" and "CUSTGRID" both look up the key "CUSTGRID".
            If pCommandParams.Length >= 2 AndAlso pCommandParams(1) IsNot Nothing Then
                outGridName = pCommandParams(1).ToUpper
                outGrid = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item(outGridName), draderexGrid)
            Else
                Throw New Exception("The Grid's name is missing from the passed in parameters")
            End If
            ' An unknown name ends the command with an exception; an entry that exists but isn't a
            ' grid fails earlier, in the DirectCast. The message includes the menu option, screen
            ' name and the number of registered names.
            If outGrid Is Nothing Then
                Dim meName As String = ""
                Dim scrName As String = ""
                If MenuOption IsNot Nothing Then
                    meName = MenuOption
                End If
                If mAmsFormPropertyExtention.ScreenName IsNot Nothing Then
                    scrName = mAmsFormPropertyExtention.ScreenName
                End If
                Throw New Exception("The Grid '" & outGridName & "' could not be found. " & meName & ":" & scrName _
                                    & ", BufferCtlsCount: " & CStr(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Count))
            Else
                ' The whole array goes on to the grid together with oUtils, command name and grid
                ' name included; AddServerDataToGrid decides how rows are read from it.
                outGrid.AddServerDataToGrid(pCommandParams, oUtils)
            End If

        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("GridPutRows (" & outGridName & ") - Exiting")
        End Try
    End Sub

    ''' <summary>
    ''' This method enables, disables, or greys out the function keys. Command syntax is:
    ''' FunKeys Chr(28) key : enabled/disabled : text Chr(28) key : enabled/disabled : text_etc...
    ''' </summary>
    ''' <param name="pCommandParams">String array [0]=FunKeys [1]= # + enabled/disabled [2]=text</param>
    ''' <remarks></remarks>
    Private Sub ProcessServersFunKeysCommand(ByVal pCommandParams As String())
        ' Works in two passes over the FunKeys command. Element 1 holds records of key number and
        ' state, and element 2 holds records of key number and caption segments; records end in
        ' ROW_SEP and fields within a record are split on FIELD_SEP. States are applied to the
        ' FKEYn buttons first, captions are then rebuilt, and last of all the form is passed to
        ' FunctionKeysWrite.
        Dim thisBtn As SoltaVel.draderexButton
        Dim msgDavData As New System.Text.StringBuilder(2048)
        Dim textDavData As New System.Text.StringBuilder(2048)
        ' An upper bound of 24 gives 25 slots, keys 0 through 24. A 26th record in either element
        ' overflows funkeys, and the Catch shows the error.
        Dim funkeys(24) As String
        Dim seperator(24) As String
        Dim x As Integer
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:FunKeys")
            ' This port message is logged on every call, not only when tracing is on.
            GarreFenDlg.LogMessage("FunKeys, Port " & CStr(mPortNumber))
            ' Both the form extension and its name lookup are required; either being Nothing
            ' raises CurrentAmsFormIsNothing, which the Catch shows.
            If mAmsFormPropertyExtention Is Nothing Then
                Throw New CurrentAmsFormIsNothing
            ElseIf mAmsFormPropertyExtention.FieldsAndGridColsByAmsName Is Nothing Then
                Throw New CurrentAmsFormIsNothing("BufferControlsByName Is Nothing!")
            Else
                Dim i As Integer
                Dim startIdx As Int16
                Dim charCnt As Int16

                'The DAVIndata can be missing some data. Test for this
                'And add it if needed.

                msgDavData.Append(pCommandParams(1))
                ' Reading elements 1 and 2 needs at least three elements, otherwise
                ' IndexOutOfRangeException goes to the Catch. A Nothing element appends nothing
                ' and is then treated as empty.
                textDavData.Append(pCommandParams(2))

                ' With no key states sent, each key is listed with an empty state, which the Select
                ' below reads as disabled.
                If msgDavData.Length = 0 Then
                    For i = 0 To funkeys.Length - 1
                        msgDavData.Append(CStr(i) & FIELD_SEP & ROW_SEP)
                    Next
                End If

                ' With no captions sent, each of the 25 keys gets a record holding only its
                ' number, so the caption pass finds no segments and adds no text to any button.
                If textDavData.Length = 0 Then
                    For i = 0 To funkeys.Length - 1
                        textDavData.Append(CStr(i) & ROW_SEP)
                    Next
                End If

                ' Each ROW_SEP closes one record, running from the character after the previous
                ' ROW_SEP up to this one. For example "1", FIELD_SEP, "Y", ROW_SEP, "2",
                ' FIELD_SEP, "N", ROW_SEP gives funkeys(0) = "1", FIELD_SEP, "Y" and funkeys(1) =
                ' "2", FIELD_SEP, "N". Characters after the last ROW_SEP are not stored.
                For i = 0 To msgDavData.Length - 1
                    If msgDavData.ToString.Substring(i, 1) = ROW_SEP Then
                        funkeys(charCnt) = msgDavData.ToString.Substring(startIdx, i - startIdx)
                        startIdx = CType(i + 1, Short)
                        charCnt = CType(charCnt + 1, Short)
                    End If
                Next

                For i = 0 To funkeys.Length - 1
                    If Not funkeys(i) Is Nothing Then
                        Dim splitElements() As String = funkeys(i).Split(FIELD_SEP)
                        ' States map to buffCtlState numbers as Y to 1, N to 2, G to 0, and any
                        ' other text to 2. A record without a FIELD_SEP has no element 1 and
                        ' throws IndexOutOfRangeException, which the Catch shows, skipping the
                        ' rest of the command.
                        Select Case splitElements(1)
                            Case "Y"
                                splitElements(1) = "1"
                            Case "N"
                                splitElements(1) = "2"
                            Case "G"
                                splitElements(1) = "0"
                            Case Else
                                splitElements(1) = "2"  'change unknown state to 2 (disabled)
                        End Select

                        ' The record in slot 0 always updates the button named FKEY0, whatever key
                        ' number it carries, and sets only its state, so FKEY0 keeps its current
                        ' caption going into the caption pass.
                        If i = 0 Then
                            'Right now the first element of funkeys doesn't have enabled disabled in the control
                            thisBtn = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item("FKEY0"), draderexButton)
                            If Not thisBtn Is Nothing Then
                                ' CType turns the numeric string into the enum value, so "1"
                                ' becomes the buffCtlState member numbered 1.
                                thisBtn.draderexControlState = CType(splitElements(1), SoltaVel.iDraderexBufferControl.buffCtlState)
                            End If
                        Else
                            ' Other records pick their button by their own key number; a button
                            ' that isn't found is skipped here without error.
                            thisBtn = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item("FKEY" & splitElements(0)), draderexButton)
                            If Not thisBtn Is Nothing Then
                                ' Clearing the caption here lets the caption pass below build it
                                ' afresh by appending.
                                thisBtn.draderexTextBuffer = ""
                                thisBtn.draderexControlState = CType(splitElements(1), SoltaVel.iDraderexBufferControl.buffCtlState)
                            End If
                        End If

                    End If
                Next

                ' The counters are reset so caption records overwrite funkeys from slot 0. Slots
                ' past the new count still hold state records but are not read again, since the
                ' next loop stops at charCnt.
                startIdx = 0
                charCnt = 0
                For i = 0 To textDavData.Length - 1
                    If textDavData.ToString.Substring(i, 1) = ROW_SEP Then
                        ' TrimEnd removes trailing white space from each caption record before its
                        ' segments are split.
                        funkeys(charCnt) = textDavData.ToString.Substring(startIdx, i - startIdx).TrimEnd
                        startIdx = CType(i + 1, Short)
                        charCnt = CType(charCnt + 1, Short)
                    End If
                Next

                ' x is still 0 and seperator holds only Nothing here, so textString starts as
                ' Nothing; every use below assigns it first.
                Dim textString As String = seperator(x)

                ' Each caption record splits into the key number at element 0, followed by one
                ' caption segment per element; each non-empty segment becomes one line of the
                ' button's caption.
                For i = 0 To charCnt - 1
                    seperator = funkeys(i).Split(FIELD_SEP)
                    For x = 1 To seperator.Length - 1
                        textString = seperator(x)
                        Dim e As Integer = 0

                        If textString.Length > 0 Then
                            e = textString.Length
                            ' Split leaves no FIELD_SEP in a segment, so the first character
                            ' tested, the last one, doesn't match and the loop ends on its first
                            ' pass with the segment trimmed; "  Save " becomes "Save".
                            Do While e >= 0
                                If textString.Substring(e - 1, 1).EndsWith(CType(FIELD_SEP, String)) = False Then
                                    If e = 0 Then
                                        seperator(x) = ""
                                    Else
                                        ' A segment that reads F8 after trimming is blanked, so it
                                        ' adds no line to the caption.
                                        If textString.Substring(0, e).Trim = "F8" Then
                                            seperator(x) = ""
                                        Else
                                            seperator(x) = textString.Substring(0, e).Trim
                                        End If
                                    End If
                                    Exit Do
                                End If
                                e = e - 1
                            Loop
                        End If
                        ' Blank segments add nothing. For example a record "3", FIELD_SEP, "Save",
                        ' FIELD_SEP, "", FIELD_SEP, "Record" gives FKEY3 the caption "Save",
                        ' vbCrLf, "Record", since a line break is appended before a segment only
                        ' when x is above 1.
                        If seperator(x).Length > 0 Then
                            If x > 1 Then
                                thisBtn = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item("FKEY" & seperator(0)), draderexButton)
                                If Not thisBtn Is Nothing Then
                                    thisBtn.draderexTextBuffer &= vbCrLf
                                Else
                                    Throw New FunctionKeyCouldNotBeFound("FKEY " & seperator(0))
                                End If
                            End If
                            ' Unlike the state pass, a key number with no button raises
                            ' FunctionKeyCouldNotBeFound. That ends the command in the Catch,
                            ' leaving later captions unset and FunctionKeysWrite uncalled.
                            thisBtn = DirectCast(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item("FKEY" & seperator(0)), draderexButton)
                            If Not thisBtn Is Nothing Then
                                thisBtn.draderexTextBuffer &= seperator(x)
                            Else
                                Throw New FunctionKeyCouldNotBeFound("FKEY " & seperator(x))
                            End If
                        End If
                    Next x
                Next
                ' FunctionKeysWrite receives the form only after both passes finish, so it sees
                ' the final states and captions.
                If Not mAmsFormPropertyExtention.Form Is Nothing Then
                    FunctionKeysWrite(mAmsFormPropertyExtention.Form)
                End If
            End If
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Funkeys", ex, Me.MenuOption, Me.mAmsFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Funkeys", ex, Me.MenuOption)
            End If
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Exit ClientForServerProcess:FunKeys")
            ' The raw state and caption data are logged on every exit, traced or not, including
            ' any default records appended above.
            GarreFenDlg.LogMessage("FunKeys (Exiting): " & msgDavData.ToString() & ", " & textDavData.ToString())
            msgDavData = Nothing
            textDavData = Nothing
        End Try
    End Sub
#End Region
End Class
