' Applies text values to control properties through reflection, converting each value by the
' property's type name, and answers requests for property values of a named text box or grid.
' SetStandardProperties receives a name/value pair and the matching PropertyInfo.
' ProcessServersGetPropertyCommand reads the named values and sends one delimited reply through
' SendBytesToChannel. Both methods report failures through GarreFenDlg and do not rethrow them.
Imports AMSMessage
Imports System.Text
Imports SoltaVel
Imports DataTransferLib
Imports System.Net.Sockets
Imports Draderex.Utils
Imports System.Reflection
Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

    ''' <summary>
    ''' Properties(0) holds the property name and Properties(1) its text. The switch is on the
    ''' upper-cased type name, so an Int32 property matches "INT32". A failed conversion reaches the
    ''' outer Catch, which names the control and property when both are known.
    ''' </summary>
    Private Sub SetStandardProperties(ByVal Ctl As iDraderexControl, ByVal Pi As PropertyInfo, ByVal Properties() As String)
        Try
            Dim myColor As Color
            Select Case Pi.PropertyType.Name.ToUpper
                Case "BOOLEAN"
                    ' Only exactly "N" or "Y" change a Boolean; any other text leaves the property
                    ' unchanged.
                    If Properties(1) = "N" Then
                        Pi.SetValue(Ctl, False, Nothing)
                    ElseIf Properties(1) = "Y" Then
                        Pi.SetValue(Ctl, True, Nothing)
                    End If
                Case "INT32"
                    Pi.SetValue(Ctl, Convert.ToInt32(Properties(1)), Nothing)
                Case "COLOR"
                    Try
                        ' Color.FromName does not throw for an unknown name; it returns a color
                        ' with IsKnownColor False, hence this check.
                        myColor = Color.FromName(Properties(1))
                        If myColor.IsKnownColor = False Then
                            ' An unknown name falls back to Magenta for BackColor and Black
                            ' otherwise. The throw only routes to the server-only log, and the
                            ' fallback is still assigned below.
                            If Properties(0).ToUpper = "BACKCOLOR" Then
                                myColor = Color.Magenta
                            Else
                                myColor = Color.Black
                            End If
                            Throw New Exception("Bad color")
                        End If
                    Catch colorEx As Exception
                        GarreFenDlg.ErrorToServerOnly("SetProperty " & Properties(0) & " to unknown color (" & Properties(1) & ")")
                    End Try
                    Pi.SetValue(Ctl, myColor, Nothing)
                Case "FKEY"
                    ' Numeric text is cast to the FKey enum, so "3" gives the member whose value
                    ' is 3.
                    Pi.SetValue(Ctl, CType(CInt(Properties(1)), draderexButton.FKey), Nothing)
                Case "BUFFCTLSTATE"
                    ' Letters not listed here leave the property unchanged; AMSFIELDTYPES below
                    ' does the same.
                    Select Case Properties(1)
                        Case "N"
                            Pi.SetValue(Ctl, iDraderexBufferControl.buffCtlState.N, Nothing)
                        Case "Y"
                            Pi.SetValue(Ctl, iDraderexBufferControl.buffCtlState.Y, Nothing)
                        Case "G"
                            Pi.SetValue(Ctl, iDraderexBufferControl.buffCtlState.G, Nothing)
                    End Select
                Case "AMSFIELDTYPES"
                    Select Case Properties(1)
                        Case "O"
                            Pi.SetValue(Ctl, Main.draderexFieldTypes.ftOptional, Nothing)
                        Case "R"
                            Pi.SetValue(Ctl, Main.draderexFieldTypes.ftRequired, Nothing)
                        Case "D"
                            Pi.SetValue(Ctl, Main.draderexFieldTypes.ftDisplay, Nothing)
                        Case "P"
                            Pi.SetValue(Ctl, Main.draderexFieldTypes.ftProcess, Nothing)
                    End Select
                Case "AMSMINIMUM", "AMSMAXIMUM", "AMSINCREMENT", "SINGLE"
                    ' Convert.ToSingle parses using the current culture.
                    Pi.SetValue(Ctl, Convert.ToSingle(Properties(1)), Nothing)
                Case "CHAR"
                    ' Blank or whitespace-only text sets Nothing, and longer text keeps only its
                    ' first character, so "YES" gives "Y".
                    If Properties(1).TrimEnd.Length = 0 Then
                        Pi.SetValue(Ctl, Nothing, Nothing)
                    ElseIf Properties(1).Length = 1 Then
                        Pi.SetValue(Ctl, Convert.ToChar(Properties(1)), Nothing)
                    Else
                        Pi.SetValue(Ctl, Convert.ToChar(Properties(1).Substring(0, 1)), Nothing)
                    End If
                Case "AUTOCOMPLETESTRINGCOLLECTION"
                    Dim Coll As New AutoCompleteStringCollection
                    Dim S() As String
                    ' Entries are tab-separated. Empty text leaves the existing collection in
                    ' place.
                    If Properties(1).Length > 0 Then
                        S = Properties(1).Split(CType(vbTab, Char))
                        Coll.AddRange(S)
                        Pi.SetValue(Ctl, Coll, Nothing)
                    End If
                Case Else
                    ' Any other type receives the raw string, and reflection throws if the
                    ' property cannot take a String.
                    Pi.SetValue(Ctl, Properties(1), Nothing)
            End Select
        Catch ex As Exception
            If Ctl IsNot Nothing AndAlso Pi IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred in SetStandardProperties." & ControlChars.CrLf & "Control " & Ctl.draderexName & ", Property " & Pi.Name, ex)
            Else
                GarreFenDlg.ShowError("An error occurred in SetStandardProperties." & ControlChars.CrLf & "Control Unknown, Property Unknown", ex)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' pCommandParams(1) names the control. pCommandParams(2) is a ROW_SEP list whose items begin
    ''' with a property name before FIELD_SEP.
    ''' </summary>
    Private Sub ProcessServersGetPropertyCommand(ByVal pCommandParams() As String)
        Try
            If TraceEnabled Then GarreFenDlg.LogMessage("In ClientForServerProcess:GetProperty")
            Dim CtlName As String = pCommandParams(1)
            Dim ControlProperties As New System.Text.StringBuilder(1000)
            Dim PropertiesColl() As String = pCommandParams(2).Split(ROW_SEP)
            Dim Ctl As Control
            Dim TB As draderexTextBox
            Dim G As draderexGrid
            ' The list is expected to end with ROW_SEP, which leaves an empty last item. For
            ' example, three names each followed by ROW_SEP split into four items, and indexes 0
            ' to 2 are read.
            For i As Integer = 0 To PropertiesColl.Length - 2
                Dim Properties() As String = PropertiesColl(i).Split(FIELD_SEP)
                ' If the lookup yields Nothing, an error goes to the server for each requested
                ' property, and the reply is still sent.
                Ctl = CType(DraderexFormPropertyExtention.FieldsAndGridColsByAmsName(CtlName), Control)
                If Ctl Is Nothing Then
                    SendErrorToServer("GetProperty", "GetProperty - Control not found: " & CtlName, MenuOption & FIELD_SEP & Token & FIELD_SEP & PortNumber)
                ElseIf TypeOf Ctl Is draderexTextBox Then
                    TB = CType(Ctl, draderexTextBox)
                    ' The cursor position is answered from SelectionStart rather than from a
                    ' reflected property.
                    If Properties(0).ToUpper = "AMSCURSORPOSITION" Then
                        ControlProperties.Append(Properties(0) & FIELD_SEP & CStr(TB.SelectionStart) & ROW_SEP)
                    Else
                        ' The lookup ignores case and includes non-public members. An unknown name
                        ' makes GetValue fail, which abandons the whole reply in Catch. Controls
                        ' that are neither text boxes nor grids add nothing.
                        ControlProperties.Append(Properties(0) & FIELD_SEP & Convert.ToString(TB.GetType.GetProperty(Properties(0), BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(TB, Nothing)) & ROW_SEP)
                    End If
                ElseIf TypeOf Ctl Is draderexGrid Then
                    G = CType(Ctl, draderexGrid)
                    ControlProperties.Append(Properties(0) & FIELD_SEP & Convert.ToString(G.GetType.GetProperty(Properties(0), BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(G, Nothing)) & ROW_SEP)
                End If
            Next
            ' The reply joins "PropertyRet", the control name and the name/value rows with
            ' Chr(255) and ends with Chr(0).
            SendBytesToChannel((New ByteConvOut).ProcessBytes("PropertyRet" & Chr(255) & CtlName & Chr(255) & ControlProperties.ToString & Chr(0), "N"))
            ControlProperties = Nothing
        Catch ex As Exception
            If DraderexFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("Error getting property", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error getting property", ex)
            End If
        Finally
            ' Placed in Finally so the leave message is logged after errors as well.
            If TraceEnabled Then GarreFenDlg.LogMessage("Leave ClientForServerProcess:GetProperty")
        End Try
    End Sub

End Class
