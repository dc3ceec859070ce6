' Applies server commands to the active child form's panel, and answers the server's browse
' request with a file path. Each handler reaches the panel through the form held by the form
' property extension. It finds fields by number or name in that extension's dictionaries and
' changes their text, enabled or read-only state, error flag or tab stop. Browse rows are split by
' GetRows and GetColumns into property name and value pairs. These pairs are set on a file dialog
' by reflection, and the chosen path is sent back as a "BrowseRet" message. Every handler catches
' its own exceptions and shows them through GarreFenDlg, so a failure part way leaves the earlier
' changes in place.
Imports Draderex.Utils
Imports SoltaVel
Imports System.IO
Imports System.Reflection
Imports TelvaRen
Imports DevExpress.XtraEditors


Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region " Windows Form Designer generated code "


#End Region


#Region " Public Properties "


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Only buttons that are direct children of the panel are visited, and only those typed as
    ''' function keys are changed. Each one takes its caption and enabled state from the buffer
    ''' entry with the same draderexName. If no entry has that name, the lookup result is Nothing,
    ''' the exception lands in the Catch, and the buttons after it keep their old state.
    ''' </summary>
    Private Sub FunctionKeysWrite(ByVal crntForm As Object)
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:FunctionKeysWrite")

            ' A missing extension or form throws here, and the method's own Catch turns that into
            ' the function key error dialog.
            If DraderexFormPropertyExtention Is Nothing OrElse DraderexFormPropertyExtention.Form Is Nothing Then Throw New ScrnHndlrExceptions.FormNotFound("FunctionKeysWrite")

            Trace.Indent()

            Trace.Unindent()
            Dim uts As New Draderex.Utils.cUtils
            Dim rForm As TelvaRen.TelvaRenMDIChildForm = DirectCast(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm)
            Dim pnl As draderexPanel = rForm.PanelCtl
            For Each x As Control In pnl.Controls
                Dim amsBtn As draderexButton
                If TypeOf x Is draderexButton Then
                    amsBtn = DirectCast(x, draderexButton)
                    If amsBtn.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey Then
                        ' Function keys are taken out of the tab order, so Tab only moves between
                        ' fields.
                        amsBtn.TabStop = False
                        If DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(amsBtn.draderexName).draderexTextBuffer IsNot Nothing Then
                            ' The caption is only replaced when the buffer holds text, so a
                            ' Nothing buffer keeps the designer caption.
                            amsBtn.Text = uts.ProperCase(DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(amsBtn.draderexName).draderexTextBuffer)
                        End If
                        ' Only state N disables a key; any other state enables it, so a key
                        ' disabled by an earlier call is enabled again.
                        If DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(amsBtn.draderexName).draderexControlState = iDraderexBufferControl.buffCtlState.N Then
                            amsBtn.Enabled = False
                        Else
                            amsBtn.Enabled = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred setting up the Function Keys.", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred setting up the Function Keys.", ex)
            End If
        Finally
            If TraceEnabled Then
                GarreFenDlg.LogMessage("Leave ClientForServerProcess:FunctionKeysWrite")
            End If
        End Try
    End Sub


    ''' <summary>
    ''' pCommandParams(1) is a FIELD_SEP list of field numbers, and each field gets its error flag
    ''' set. For example "5", FIELD_SEP, "9", FIELD_SEP splits into "5", "9" and "", and the loop
    ''' reads only indexes 0 and 1.
    ''' </summary>
    Private Sub ProcessServersFieldErrorCommand(ByVal pCommandParams() As String)
        Dim fieldNumbers(127) As String
        Try
            If mTraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ProcessServersFieldErrorCommand")
            fieldNumbers = pCommandParams(1).Split(FIELD_SEP)
            Dim ix As Short
            ' The upper bound of Length - 2 skips the last split piece, which is what lies after
            ' the final FIELD_SEP.
            For ix = 0 To fieldNumbers.Length - 2
                ' A number that is not numeric makes CInt throw, so the fields after it are not
                ' flagged.
                Dim tmpCntl As iDraderexBufferControl = mAmsFormPropertyExtention.FieldsAndGridColsDictionary(CInt(fieldNumbers(ix)))
                If Not tmpCntl Is Nothing Then
                    ' FirstErrorField is only set while it is still Nothing, so the first field
                    ' that resolves keeps the slot, even across several commands.
                    If mAmsFormPropertyExtention.FirstErrorField Is Nothing Then mAmsFormPropertyExtention.FirstErrorField = tmpCntl
                    ' Grid columns carry their own error flag, so the column is flagged, not the
                    ' grid.
                    If TypeOf tmpCntl Is DraderexGridColumn Then
                        Dim grdCol As DraderexGridColumn = CType(tmpCntl, DraderexGridColumn)
                        Dim grd As DraderexGrid = grdCol.Grid
                        grdCol.draderexHasError = True
                    Else
                        tmpCntl.draderexHasError = True
                    End If
                Else
                    ' A number missing from the dictionary is reported to the server only when no
                    ' control on the panel has it. If a panel control does have it, the case is
                    ' only logged.
                    If Not FieldExists(CInt(fieldNumbers(ix))) Then
                        GarreFenDlg.ErrorToServerOnly("Control with amsNumber " & fieldNumbers(ix) & " on Form '" & mAmsFormPropertyExtention.ScreenName & "' could not be found when setting FieldError. ")
                    Else
                        GarreFenDlg.LogMessage("ScreenProc.FieldError - Control with amsNumber " & fieldNumbers(ix) & " on Form '" & mAmsFormPropertyExtention.ScreenName & "' could not be found when setting FieldError.")
                    End If
                End If
            Next
        Catch ex As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred in ProcessServersFieldErrorCommand", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in ProcessServersFieldErrorCommand", ex, MenuOption)
            End If
        Finally
            If mTraceEnabled Then GarreFenDlg.LogMessage("Exit ClientForServerProcess:ProcessServersFieldErrorCommand")
        End Try
    End Sub

    ''' <summary>
    ''' Searches the direct children of the panel for a buffer control with this number. For a grid,
    ''' it checks each column whose UserData is a DraderexGridColumn instead of the grid's own
    ''' number. On an exception the error is shown and the function returns its default value of
    ''' False.
    ''' </summary>
    Private Function FieldExists(ByVal fieldNumber As Integer) As Boolean
        Try
            Dim mFrm As TelvaRen.TelvaRenMDIChildForm = DirectCast(mAmsFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm)
            Dim c As Control = mFrm.PanelCtl
            If Not c Is Nothing Then
                For ix As Integer = 0 To c.Controls.Count - 1
                    If TypeOf c.Controls.Item(ix) Is SoltaVel.iDraderexBufferControl Then
                        Dim bc As iDraderexBufferControl = DirectCast(c.Controls.Item(ix), iDraderexBufferControl)
                        If TypeOf bc Is DraderexGrid Then
                            Dim g As DraderexGrid = DirectCast(bc, DraderexGrid)
                            For ix2 As Integer = 0 To g.Cols.Count - 1
                                If TypeOf g.Cols(ix2).UserData Is DraderexGridColumn Then
                                    Dim gc As DraderexGridColumn = DirectCast(g.Cols(ix2).UserData, DraderexGridColumn)
                                    If gc.draderexNumber = fieldNumber Then Return True
                                End If
                            Next
                        ElseIf bc.draderexNumber = fieldNumber Then
                            Return True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FieldExists.", ex)
        Finally
            'Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shows msg in the panel's message label when the form and label exist. If the extension
    ''' itself is Nothing, the exception goes to the Catch, which then shows the error without a
    ''' screen name.
    ''' </summary>
    Friend Sub ScrnWriteMessage(ByVal msg As String)
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:ScrnWriteMessage")

            If DraderexFormPropertyExtention.Form IsNot Nothing Then
                If CType(CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl.MessageLabel, SoltaVel.draderexMessageLabel) IsNot Nothing Then
                    CType(CType(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl.MessageLabel, SoltaVel.draderexMessageLabel).draderexText = msg
                End If
            End If
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error screen write message", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error screen write message", ex)
            End If
        Finally
            If TraceEnabled Then
                GarreFenDlg.LogMessage("Leave ClientForServerProcess:ScrnWriteMessage")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Params(1) is OPEN or SAVE and Params(2) holds rows of dialog property name and value. With
    ''' two or fewer params, no dialog is shown and the reply still goes out with an empty action
    ''' and file name. The reply carries an empty file name whenever no file was accepted. An
    ''' exception before the send means no reply is sent.
    ''' </summary>
    Public Sub ProcessServersBrowseCommand(ByVal Params() As String)
        Try
            Dim Action As String = ""
            Dim fileName As String = ""
            If Params.Length > 2 Then   'then there are extra parameters
                Action = Params(1)
                Dim Rows() As String = GetRows(Params(2))
                Dim keepLooking As Boolean
                Select Case Action
                    Case "OPEN"
                        keepLooking = True
                        ' The open dialog is rebuilt and shown again while keepLooking stays True.
                        ' It stops on Cancel, on a file that passes the check and can be read, or
                        ' after any unknown property name.
                        Do
                            Const PROPERTYNAME As Integer = 0
                            Const PROPERTYVALUE As Integer = 1
                            Dim dlgOpen As New OpenFileDialog
                            For ix As Integer = 0 To Rows.Length - 1
                                Dim Columns() As String = GetColumns(Rows(ix))
                                ' The name is matched without regard to case against public and
                                ' non-public instance properties. For example, a row "filter" with
                                ' value "Text|*.txt" sets Filter.
                                Dim pInfo As PropertyInfo = dlgOpen.GetType().GetProperty(Columns(PROPERTYNAME),
                                                                                          BindingFlags.Public Or BindingFlags.NonPublic Or
                                                                                          BindingFlags.Instance Or BindingFlags.IgnoreCase)
                                If pInfo Is Nothing Then
                                    SendErrorToServer("Browse", "SetProperty - Property not Found: " & Columns(PROPERTYNAME), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                                    ' An unknown property is reported to the server but the dialog
                                    ' is still shown. Because keepLooking is never set back to
                                    ' True, this shows it only once, even if the file is later
                                    ' rejected.
                                    keepLooking = False
                                Else
                                    Select Case pInfo.PropertyType.Name
                                        Case "Boolean"
                                            ' Boolean properties only accept Y or N. Any other
                                            ' value leaves the property as it was.
                                            If Columns(PROPERTYVALUE) = "N" Then
                                                pInfo.SetValue(dlgOpen, False, Nothing)
                                            ElseIf Columns(PROPERTYVALUE) = "Y" Then
                                                pInfo.SetValue(dlgOpen, True, Nothing)
                                            End If
                                        Case Else
                                            ' Every other property receives the raw string. If the
                                            ' property's type is not String, SetValue throws, and
                                            ' the outer Catch ends the browse without a reply.
                                            pInfo.SetValue(dlgOpen, Columns(PROPERTYVALUE), Nothing)
                                    End Select
                                End If
                            Next
                            If dlgOpen.ShowDialog() = DialogResult.OK Then
                                fileName = dlgOpen.FileName
                                Try
                                    Dim fileExt As String = Path.GetExtension(dlgOpen.FileName).ToUpper()
                                    ' A filter containing *.* allows any file. Otherwise the
                                    ' upper-cased extension must appear after a * in the
                                    ' upper-cased filter. For example, "a.TXT" gives ".TXT", which
                                    ' matches "*.TXT" in "TEXT|*.TXT", while a file with no
                                    ' extension always fails this test.
                                    If dlgOpen.Filter.Contains("*.*") OrElse (fileExt.Length <> 0 AndAlso dlgOpen.Filter.ToUpper.Contains("*" & fileExt)) Then

                                        ' The whole file is read and then dropped, which proves it
                                        ' can be opened and read before its path is sent. A read
                                        ' failure goes to exOpen, which clears the name and leaves
                                        ' keepLooking True, so the dialog is shown again.
                                        Using fileStr As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.Read)
                                        Dim longBuffer As Byte()
                                        ReDim longBuffer(fileStr.Length - 1)
                                        fileStr.Read(longBuffer, 0, fileStr.Length)

                                        fileStr.Close()
                                        longBuffer = Nothing
                                        End Using
                                        keepLooking = False
                                    Else
                                        ' A rejected file clears fileName but keeps keepLooking,
                                        ' so the user is asked again.
                                        If fileExt.Length = 0 Then fileExt = "missing"
                                        XtraMessageBox.Show("The selected file's extention is " & fileExt &
                   " which is not in the list of allowed extensions: " & dlgOpen.Filter.ToUpper.Replace(";", ",").Replace("*", " "),
                    "Incorrect file type",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)

                                        fileName = ""
                                    End If
                                Catch exOpen As Exception
                                    fileName = ""
                                    XtraMessageBox.Show(exOpen.Message, "File could not be read", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            Else
                                keepLooking = False
                            End If
                            dlgOpen = Nothing
                        Loop While keepLooking 'reshow load dialog

                    ' Save works the same way as open, but without a loop or file check. An
                    ' unknown property is reported and the dialog is still shown once, and Cancel
                    ' leaves fileName empty.
                    Case "SAVE"

                        Const PROPERTYNAME As Integer = 0
                        Const PROPERTYVALUE As Integer = 1

                        Dim dlgSave As New SaveFileDialog
                        For ix As Integer = 0 To Rows.Length - 1
                            Dim Columns() As String = GetColumns(Rows(ix))
                            Dim pInfo As PropertyInfo = dlgSave.GetType().GetProperty(Columns(PROPERTYNAME),
                                BindingFlags.Public Or BindingFlags.NonPublic Or
                                BindingFlags.Instance Or BindingFlags.IgnoreCase)
                            If pInfo Is Nothing Then
                                SendErrorToServer("Browse", "SetProperty - Property not Found: " & Columns(PROPERTYNAME), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                            Else
                                Select Case pInfo.PropertyType.Name
                                    Case "Boolean"
                                        If Columns(PROPERTYVALUE) = "N" Then
                                            pInfo.SetValue(dlgSave, False, Nothing)
                                        ElseIf Columns(PROPERTYVALUE) = "Y" Then
                                            pInfo.SetValue(dlgSave, True, Nothing)
                                        End If
                                    Case Else
                                        pInfo.SetValue(dlgSave, Columns(PROPERTYVALUE), Nothing)
                                End Select
                            End If
                        Next
                        If dlgSave.ShowDialog = DialogResult.OK Then
                            fileName = dlgSave.FileName
                        End If
                        dlgSave = Nothing
                End Select
            End If
            Dim bytConv As ByteConvOut = New ByteConvOut
            GarreFenDlg.LogMessage("Browsed: Action=" & Action & ", FileName=" & fileName)
            ' The reply is the literal "BrowseRet", a Chr(255) separator and the path, converted
            ' by ByteConvOut with the "N" option before it goes to the channel.
            SendBytesToChannel(bytConv.ProcessBytes("BrowseRet" & Chr(255) & fileName, "N"))

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Browse.", ex)
        Finally
            'nothing
        End Try
    End Sub

    Private Function GetRows(ByVal RowsDelimited As String) As String()
        Try
            ' One trailing ROW_SEP is dropped so the split yields no empty last row. For example,
            ' "A{1C}1{1E}B{1C}2{1E}" gives two rows. On an exception the error is shown and
            ' Nothing is returned, which makes the caller fail at Rows.Length.
            If RowsDelimited.EndsWith(ROW_SEP) Then RowsDelimited = RowsDelimited.Substring(0, RowsDelimited.Length - 1)
            Return RowsDelimited.Split(ROW_SEP)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetRows.", ex)
        Finally
            'nothing
        End Try
    End Function

    Private Function GetColumns(ByVal ColumnsDelimited As String) As String()
        Try
            ' Same rule as GetRows for a trailing FIELD_SEP, so a row "Filter{1C}*.txt{1C}" still
            ' gives exactly a name and a value.
            If ColumnsDelimited.EndsWith(FIELD_SEP) Then ColumnsDelimited = ColumnsDelimited.Substring(0, ColumnsDelimited.Length - 1)
            Return ColumnsDelimited.Split(FIELD_SEP)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetColumns.", ex)
        Finally
            'nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies server field changes in two passes. pEnhanceTbl sets each listed field's
    ''' enhancement, and pFieldTypeTbl sets each listed field's protection. Codes O, R and P make a
    ''' field enterable, D makes it display only, and any other code leaves it unchanged. For
    ''' example, a row with field 12 and code D makes field 12 read-only and takes it out of the tab
    ''' order.
    ''' </summary>
    Private Sub ProcessServersFieldAttrCommand(ByVal pEnhanceTbl As String, ByVal pFieldTypeTbl As String)

        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:FieldAttr")

            'this command is made up of two parts
            'pEnhanceTbl = a list of enhancements for those fields with a change.
            'pFieldTypeTbl = a list of fieldProtectionTypes for those fields with a change.

            Dim fieldInfo As String() = pEnhanceTbl.Split(ROW_SEP) 'fieldnum,enhancement,{1E} (},{th chr} added by screencapturefromserver)
            Dim fieldTypes As String() = pFieldTypeTbl.Split(ROW_SEP) 'fields.amsNumber,fieldOptionCodes)
            Dim i, j As Integer
            Dim vTbx As SoltaVel.draderexTextBox
            Dim cntl As SoltaVel.iDraderexBufferControl
            Dim ctrl As Control
            Dim fld As String()
            Dim cmb As SoltaVel.draderexDropDown
            Dim grdCol As DraderexGridColumn

            ' Legacy forms have their field attributes reset before the changes are applied.
            If DirectCast(DraderexFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).draderexLegacy Then ScrnResetFieldAttributes()

            For i = 0 To fieldInfo.Length - 1
                Dim tmpFi As String() = fieldInfo(i).Split(FIELD_SEP)  'fieldNum,EnhancementCode
                ' Rows with fewer than two fields are skipped, such as the empty piece after a
                ' trailing ROW_SEP. A field number that is not numeric throws and stops both
                ' passes.
                If tmpFi.Length > 1 Then
                    cntl = DraderexFormPropertyExtention.FieldsAndGridColsDictionary(CInt(tmpFi(0)))
                    If cntl IsNot Nothing Then
                        cntl.draderexEnhancement = tmpFi(1)
                    End If
                End If
            Next

            For j = 0 To fieldTypes.Length - 1
                fld = fieldTypes(j).Split(FIELD_SEP)
                If fld.Length > 1 Then
                    cntl = DraderexFormPropertyExtention.FieldsAndGridColsDictionary(CInt(fld(0)))
                    ' A number missing from the dictionary yields Nothing, which fails every
                    ' TypeOf test and so is skipped.
                    If TypeOf cntl Is SoltaVel.draderexTextBox Then
                        vTbx = DirectCast(cntl, SoltaVel.draderexTextBox)
                        Select Case fld(1)
                            Case "O", "R", "P"
                                vTbx.draderexReadonly = False
                                vTbx.ReadOnly = False
                                vTbx.TabStop = True
                                vTbx.draderexFieldType = Main.draderexFieldTypes.ftOptional
                                'I don't think this is necessary. If entry not permitted, they cannot press ENTER
                                If cntl.draderexFieldPosition > DraderexFormPropertyExtention.LastKeyableField Then
                                    DraderexFormPropertyExtention.LastKeyableField = cntl.draderexFieldPosition
                                End If
                            Case "D"
                                vTbx.draderexReadonly = True
                                vTbx.ReadOnly = True
                                vTbx.TabStop = False
                                vTbx.draderexFieldType = Main.draderexFieldTypes.ftDisplay
                        End Select
                    ElseIf TypeOf cntl Is SoltaVel.amsCheckbox Or TypeOf cntl Is SoltaVel.DRADEREXChoice Or TypeOf cntl Is SoltaVel.draderexTabEx Then
                        ctrl = DirectCast(cntl, Control)
                        Select Case fld(1)
                            Case "O", "R", "P"
                                ReadonlyOf(cntl) = False
                                ctrl.TabStop = True
                                cntl.draderexFieldType = Main.draderexFieldTypes.ftOptional
                                'I don't think this is necessary. If entry not permitted, they cannot press ENTER
                                If cntl.draderexFieldPosition > DraderexFormPropertyExtention.LastKeyableField Then
                                    DraderexFormPropertyExtention.LastKeyableField = cntl.draderexFieldPosition
                                End If
                            Case "D"
                                ReadonlyOf(cntl) = True
                                ctrl.TabStop = False
                                cntl.draderexFieldType = Main.draderexFieldTypes.ftDisplay
                        End Select
                    ElseIf TypeOf cntl Is SoltaVel.draderexDropDown Then
                        cmb = DirectCast(cntl, SoltaVel.draderexDropDown)
                        Select Case fld(1)
                            Case "O", "R", "P"
                                cmb.draderexReadonly = False
                                cmb.TabStop = True
                                cmb.draderexFieldType = Main.draderexFieldTypes.ftOptional

                                'I don't think this is necessary. If entry not permitted, they cannot press ENTER
                                If cntl.draderexFieldPosition > DraderexFormPropertyExtention.LastKeyableField Then
                                    DraderexFormPropertyExtention.LastKeyableField = cntl.draderexFieldPosition
                                End If
                            Case "D"
                                ReadonlyOf(cntl) = True
                                cmb.TabStop = False
                                cntl.draderexFieldType = Main.draderexFieldTypes.ftDisplay
                        End Select

                    Else

                        ' Grid columns only change their read-only flag and field type. They have
                        ' no tab stop and do not move LastKeyableField.
                        If TypeOf cntl Is DraderexGridColumn Then
                            grdCol = DirectCast(cntl, DraderexGridColumn)
                            Select Case fld(1)
                                Case "O", "R", "P"
                                    grdCol.draderexReadonly = False
                                    grdCol.draderexFieldType = Main.draderexFieldTypes.ftOptional
                                Case "D"
                                    grdCol.draderexReadonly = True
                                    grdCol.draderexFieldType = Main.draderexFieldTypes.ftDisplay
                            End Select
                        End If
                    End If
                End If
            Next
            ' This runs once, after all rows are applied, so the first and last keyable fields
            ' reflect the final protection of every field.
            UpdateFirstLastKeyableFields()


        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting Field Attributes.", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting Field Attributes.", ex)
            End If
        Finally
            If TraceEnabled Then
                GarreFenDlg.LogMessage("Leave ClientForServerProcess:FieldAttr")
            End If
        End Try
    End Sub

#End Region


#Region "Objects"


#End Region
End Class
