' Handles two commands the server sends for the currently loaded screen. One reports that screen's
' field metadata back to the server. The other applies property changes to named controls, or
' client-wide settings. Both work through DraderexFormPropertyExtention, which maps screen
' positions and names to controls. The field-info reply is a single string split by FIELD_SEP,
' ROW_SEP and Chr(255) sections, converted to bytes and sent with SendBytesToChannel. SetProperty
' reports missing controls or properties to the server via SendErrorToServer, but shows exceptions
' locally through GarreFenDlg.ShowError.
Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Reflection

#Region "Imports"
Imports System.Resources
Imports System.Security.Permissions

Imports MileVan
Imports MileVan.Messages.ServerCommunications

Imports Draderex.Utils
Imports Draderex.Utils.ByteConvOut
Imports Draderex.Utils.Main

Imports TelvaRen
Imports TelvaRen.TelvaRenMDIChildForm
Imports SoltaVel
Imports SoltaVel.Main
Imports System.Windows.Forms
Imports System.Drawing


Imports C1.Win.C1FlexGrid
Imports System.Globalization.CultureInfo

#End Region

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Server To Client Command Processing"



    ''' <summary>
    ''' Builds the FieldInfoRet reply: the command name and Chr(255), then one row per non-grid
    ''' control, then Chr(255) and the parent screen name. A row is number, max length, name,
    ''' enhancement and a type letter, each followed by FIELD_SEP, then ROW_SEP. For example, a
    ''' required field 3 named CUST with max length 10 and enhancement 0 gives "3", FS, "10", FS,
    ''' "CUST", FS, "0", FS, "R", FS, RS.
    ''' </summary>
    Private Sub ProcessServersGetFieldInfoCommand()
        'FieldInfoRet

        Try

            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:FieldInfoRet")

            ' Unlike the trace lines, this entry is logged whether or not tracing is enabled.
            GarreFenDlg.LogMessage("FieldInfoRet, Port " & PortNumber)

            ' When the screen failed to load, the server gets a SCREEN error instead of a reply.
            If Not mbSelectFormFailed Then
                Dim bytConv As New ByteConvOut
                ' 4096 is only the initial capacity; the builder grows for screens with many
                ' fields.
                Dim rsp As New StringBuilder(4096)
                Dim colList As draderexPanel
                Dim iAmsCtrl As iDraderexBufferControl
                Dim wizCtrl As amsSelectWizardTextBox
                rsp.Append("FieldInfoRet" & Chr(255))
                colList = CType(Me.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl
                ' Walks controls in position order, so reply rows follow on-screen position;
                ' Nothing entries and grids produce no row.
                For I As Integer = 0 To DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                    iAmsCtrl = DraderexFormPropertyExtention.FieldAndGridsByPosition(I)
                    If Not iAmsCtrl Is Nothing AndAlso Not TypeOf (iAmsCtrl) Is draderexGrid Then
                        ' Select-wizard text boxes report OriginalAmsMaxLength in place of
                        ' draderexMaxLength.
                        wizCtrl = TryCast(iAmsCtrl, amsSelectWizardTextBox)
                        If wizCtrl IsNot Nothing Then
                            rsp.Append(Convert.ToString(iAmsCtrl.draderexNumber) & FIELD_SEP & _
                            Convert.ToString(wizCtrl.OriginalAmsMaxLength) & FIELD_SEP & _
                            Convert.ToString(iAmsCtrl.draderexName) & FIELD_SEP & _
                            Convert.ToString(iAmsCtrl.draderexEnhancement) & FIELD_SEP)
                        Else
                            rsp.Append(Convert.ToString(iAmsCtrl.draderexNumber) & FIELD_SEP & _
                            Convert.ToString(iAmsCtrl.draderexMaxLength) & FIELD_SEP & _
                            Convert.ToString(iAmsCtrl.draderexName) & FIELD_SEP & _
                            Convert.ToString(iAmsCtrl.draderexEnhancement) & FIELD_SEP)
                        End If
                        ' Only these four field types append a type letter and the ROW_SEP that
                        ' closes the row; any other value leaves the row without a terminator.
                        Select Case iAmsCtrl.draderexFieldType
                            Case draderexFieldTypes.ftOptional : rsp.Append("O" & FIELD_SEP & ROW_SEP)
                            Case draderexFieldTypes.ftDisplay : rsp.Append("D" & FIELD_SEP & ROW_SEP)
                            Case draderexFieldTypes.ftProcess : rsp.Append("P" & FIELD_SEP & ROW_SEP)
                            Case draderexFieldTypes.ftRequired : rsp.Append("R" & FIELD_SEP & ROW_SEP)
                        End Select
                    End If
                Next
                ' The parent screen name forms the last Chr(255)-separated section, with fixed
                ' text when the extension is Nothing.
                If Not Me.DraderexFormPropertyExtention Is Nothing Then
                    rsp.Append(Chr(255) & Me.DraderexFormPropertyExtention.ParentScreen)
                Else
                    rsp.Append(Chr(255) & "ParentScreen not known!")
                End If
                ' The whole reply is converted by ByteConvOut and written to the channel in one
                ' send.
                SendBytesToChannel(bytConv.ProcessBytes(rsp.ToString, "N"))
            Else
                SendErrorToServer("SCREEN", "FieldInfoRet failed because a screen could not be loaded!", MenuOption)
            End If

        Catch ex As Exception
            ' Exceptions are shown locally rather than sent to the server; menu option and screen
            ' name are added when the extension exists.
            If Me.DraderexFormPropertyExtention IsNot Nothing Then
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ClientForServerProcess:FieldInfoRet.", ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ClientForServerProcess:FieldInfoRet.", ex)
            End If
        Finally
            ' The exit log includes the port only when the extension exists.
            If Me.DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.LogMessage("FieldInfoRet (Exit), Port " & PortNumber)
            Else
                GarreFenDlg.LogMessage("FieldInfoRet (Exit)")
            End If
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:FieldInfoRet")
        End Try

    End Sub

    ''' <summary>
    ''' pCommandParams(1) names the target, either "NAME" or "GRID.fieldnumber", or CLIENTCOMMAND
    ''' for client-wide settings. pCommandParams(2) holds property entries, each "Property"
    ''' FIELD_SEP "Value" and ended by ROW_SEP. Each entry is applied in turn.
    ''' </summary>
    Private Sub ProcessServersSetPropertyCommand(ByVal pCommandParams() As String)

        Dim lControlName As String = ""

        Dim lGridFld As Integer
        Dim aCtrlProp() As String
        Dim aProp() As String
        Try

            ' Commands arriving while the client is closing are dropped without reply.
            If Closing Then
                Exit Sub
            End If

            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:SetProperty")


            Dim lControl As Control
            Dim lButton As draderexButton
            Dim lCheckbox As amsCheckbox
            Dim lDropDown As draderexDropDown
            Dim lGrid As draderexGrid
            Dim lTextBox As draderexTextBox
            Dim lUpDown As amsUpDown
            Dim lImage As AMSImage
            Dim lLabel As draderexLabel
            Dim lProperty As System.Reflection.PropertyInfo
            Dim pos As Integer

            ' Example: "ORDERS.4" gives control "ORDERS" and lGridFld 4, while "CUSTNAME" leaves
            ' lGridFld at -1. A non-numeric suffix makes CInt throw, which is caught by the
            ' general handler.
            pos = pCommandParams(1).IndexOf(".")
            lGridFld = -1
            If pos > -1 Then
                lControlName = pCommandParams(1).Substring(0, pos)
                lGridFld = CInt(pCommandParams(1).Substring(pos + 1))
            Else
                lControlName = pCommandParams(1)
            End If

            Dim aPropsp As String = pCommandParams(2)
            Dim asep() As Char = {ROW_SEP}
            aCtrlProp = aPropsp.Split(asep)

            ' "Visible" FS "Y" RS "Caption" FS "Name" RS splits into three elements, and the loop
            ' handles indexes 0 and 1. An entry without a trailing ROW_SEP is skipped.
            For I As Integer = 0 To aCtrlProp.Length - 2 'The last delim creates an extra string 
                Dim aAsep() As Char = {FIELD_SEP}
                aProp = aCtrlProp(I).Split(aAsep)
                ' CLIENTCOMMAND is not looked up as a control. Unrecognised command names fall
                ' into Case Else and are ignored.
                If lControlName.ToUpper = "CLIENTCOMMAND" Then
                    Select Case aProp(0).ToUpper
                        Case "FULLSCREEN"
                            If aProp(1).ToUpper = "ON" Then
                                ' Records the requested change; any value other than ON means
                                ' exit.
                                mChangeFullScreenMode = ChangeScreenModeEnum.EnterFullScreen
                            Else
                                mChangeFullScreenMode = ChangeScreenModeEnum.ExitFullScreen
                            End If

                        Case "AUTOFULLSCREEN"
                            If aProp(1).ToUpper = "ON" Then
                                If cUtils.AutoFullScreen = False Then
                                    ' The delegate runs only when cUtils.AutoFullScreen differs
                                    ' from the requested state, so repeating the same command does
                                    ' not invoke it again.
                                    mToggleAutoFullScreen.Invoke()
                                End If
                            Else
                                If cUtils.AutoFullScreen = True Then
                                    mToggleAutoFullScreen.Invoke()
                                End If
                            End If
                        Case "NOMODCOLORS"
                            ' No modification of colors (default "fore", "back", "alt" colors by calling the modify colours etc.
                            If aProp(1).ToUpper = "ON" Then
                                Me.DraderexFormPropertyExtention.bChangeForeAndBackColors = False
                            Else
                                Me.DraderexFormPropertyExtention.bChangeForeAndBackColors = True
                            End If
                        Case Else
                    End Select

                Else
                    ' The lookup runs once per entry, so an unknown name yields one "Not Found"
                    ' error per property entry, and the loop carries on.
                    lControl = CType(Me.DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(lControlName), System.Windows.Forms.Control)
                    If lControl Is Nothing Then
                        SendErrorToServer("Control", "SetProperty - " & lControlName & " Not Found!", MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                    ElseIf TypeOf (lControl) Is draderexLookupTextBox Then
                        lTextBox = CType(lControl, draderexLookupTextBox)
                        ' IgnoreCase and NonPublic let the server name any instance property
                        ' regardless of case, e.g. "visible" finds Visible.
                        lProperty = lTextBox.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            If aProp(0).ToUpper = "AMSDATASOURCE" Then
                                ' Data-source values pass through CheckForDriveAndPath and are
                                ' assigned directly, bypassing SetStandardProperties.
                                lProperty.SetValue(lTextBox, CheckForDriveAndPath(aProp(1)), Nothing)
                            ElseIf aProp(0).ToUpper = "AMSTEXTBUFFER" Then
                                ' MapTextBuffer is true only for the duration of this assignment.
                                CType(lControl, draderexLookupTextBox).MapTextBuffer = True
                                SetStandardProperties(lTextBox, lProperty, aProp)
                                CType(lControl, draderexLookupTextBox).MapTextBuffer = False
                            Else
                                SetStandardProperties(lTextBox, lProperty, aProp)
                            End If
                        End If
                    ElseIf TypeOf (lControl) Is draderexGrid Then
                        lGrid = CType(lControl, draderexGrid)

                        ' With a field number only CAPTION, VISIBLE, AMSDATASOURCE and AMSCHOICES
                        ' act on the column; other property names are ignored without an error.
                        If lGridFld > -1 Then

                            If lGrid.GetFieldByDraderexNumber(lGridFld) Is Nothing Then
                                ' Throwing ends the loop, so remaining entries are not applied;
                                ' the general handler shows the message locally.
                                Throw New System.Exception("Field Number '" & lGridFld & "' not found for Grid '" & lControlName & "'")
                            Else
                                Select Case aProp(0).ToUpper
                                    Case "CAPTION"
                                        lGrid.GetFieldByDraderexNumber(lGridFld).Caption = aProp(1)

                                    Case "VISIBLE"
                                        ' Only an exact uppercase "Y" shows the column; any other
                                        ' value, including "y", hides it.
                                        lGrid.GetFieldByDraderexNumber(lGridFld).Visible = (aProp(1) = "Y")
                                    Case "AMSDATASOURCE"
                                        ' Lookup-control columns keep their data source on the
                                        ' embedded lookup text box; other column types keep it on
                                        ' the column object.
                                        If CType(lGrid.GetFieldByDraderexNumber(lGridFld).UserData, DraderexGridColumn).ColType = DraderexGridColumn.ColumnType.LookupControl Then
                                            CType(CType(lGrid.GetFieldByDraderexNumber(lGridFld).UserData, DraderexGridColumn).draderexLookUpControl, draderexLookupTextBox).draderexDataSource = CheckForDriveAndPath(aProp(1))
                                        Else
                                            CType(lGrid.GetFieldByDraderexNumber(lGridFld).UserData, DraderexGridColumn).draderexDataSource = CheckForDriveAndPath(aProp(1))
                                        End If
                                    Case "AMSCHOICES"
                                        ' Choices are applied only to lookup-control columns; for
                                        ' other column types the entry has no effect.
                                        If CType(lGrid.GetFieldByDraderexNumber(lGridFld).UserData, DraderexGridColumn).ColType = DraderexGridColumn.ColumnType.LookupControl Then
                                            CType(CType(lGrid.GetFieldByDraderexNumber(lGridFld).UserData, DraderexGridColumn).draderexLookUpControl, draderexLookupTextBox).draderexChoices = aProp(1)
                                        End If
                                End Select


                            End If

                        Else
                            lProperty = lGrid.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                            If lProperty Is Nothing Then
                                SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                            Else
                                Select Case aProp(0).ToUpper
                                    ' "Y" enables multi-column sorting and any other non-empty
                                    ' value disables it. An empty value leaves sorting unchanged.
                                    Case "ALLOWSORTING"
                                        If aProp(1).Length > 0 Then
                                            Select Case aProp(1).ToUpper
                                                Case "Y"
                                                    lGrid.AllowSorting = AllowSortingEnum.MultiColumn
                                                Case "N"
                                                    lGrid.AllowSorting = AllowSortingEnum.None
                                                Case Else
                                                    lGrid.AllowSorting = AllowSortingEnum.None
                                            End Select
                                        End If
                                    Case Else
                                        SetStandardProperties(lGrid, lProperty, aProp)
                                End Select
                            End If
                        End If

                    ElseIf TypeOf (lControl) Is draderexButton Then
                        lButton = CType(lControl, draderexButton)
                        lProperty = lButton.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            SetStandardProperties(lButton, lProperty, aProp)
                        End If
                    ElseIf TypeOf (lControl) Is amsCheckbox Then
                        lCheckbox = CType(lControl, amsCheckbox)
                        lProperty = lCheckbox.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            SetStandardProperties(lCheckbox, lProperty, aProp)
                        End If
                    ElseIf TypeOf (lControl) Is draderexDropDown Then
                        lDropDown = CType(lControl, draderexDropDown)
                        lProperty = lDropDown.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            ' DoingSetProperty is true only while the server value is being
                            ' applied.
                            lDropDown.DoingSetProperty = True
                            SetStandardProperties(lDropDown, lProperty, aProp)
                            lDropDown.DoingSetProperty = False
                        End If
                    ElseIf TypeOf (lControl) Is amsUpDown Then
                        lUpDown = CType(lControl, amsUpDown)
                        lProperty = lUpDown.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            SetStandardProperties(lUpDown, lProperty, aProp)
                        End If
                    ElseIf TypeOf (lControl) Is AMSImage And aProp(0).ToUpper = "AMSAUTOENTER" Then
                        lImage = CType(lControl, AMSImage)
                        ' Each "Y" adds another Click handler. Setting the flag back to false
                        ' leaves handlers already added in place.
                        If aProp(1).ToUpper = "Y" Then
                            lImage.amsAutoEnterField = True
                            AddHandler lImage.Click, AddressOf amsImageClick
                        Else
                            lImage.amsAutoEnterField = False
                        End If
                    ElseIf TypeOf (lControl) Is draderexLabel And aProp(0).ToUpper = "AMSAUTOENTER" Then
                        lLabel = CType(lControl, draderexLabel)
                        If aProp(1).ToUpper = "Y" Then
                            lLabel.draderexAutoEnterField = True
                            AddHandler lLabel.Click, AddressOf amsLabelClick
                        Else
                            lLabel.draderexAutoEnterField = False
                        End If

                    Else
                        ' Requires the control to implement iDraderexControl; otherwise CType
                        ' throws InvalidCastException, which is caught by the general handler.
                        lProperty = lControl.GetType.GetProperty(aProp(0), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                        If lProperty Is Nothing Then
                            SendErrorToServer("SetProperty", "SetProperty - Property not Found: " & aProp(0), MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                        Else
                            SetStandardProperties(CType(lControl, iDraderexControl), lProperty, aProp)
                        End If

                    End If
                End If
            Next


        Catch invocationEx As TargetInvocationException
            ' Reflection setters wrap their exceptions in TargetInvocationException, so the inner
            ' exception is shown. aProp holds the entry being processed when it failed.
            If aProp IsNot Nothing AndAlso aProp(0) IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting property" & vbCrLf &
                                "Control " & lControlName & ", Property " & aProp(0), invocationEx.InnerException)
            Else
                GarreFenDlg.ShowError("Error setting property" & vbCrLf &
                                "Control " & lControlName & ", Property Unknown", invocationEx.InnerException)
            End If

        Catch ex As Exception
            ' Menu option and screen name are included only when both a property entry and the
            ' extension are available.
            If aProp IsNot Nothing AndAlso aProp(0) IsNot Nothing AndAlso Me.DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error setting property" & vbCrLf &
                                "Control " & lControlName & ", Property " & aProp(0), ex, MenuOption, Me.DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting property" & vbCrLf &
                                "Control " & lControlName & ", Property Unknown", ex)
            End If
        Finally
            ' Runs on every exit path, including the early exit taken while closing.
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:SetProperty")
        End Try

    End Sub

#End Region
End Class
