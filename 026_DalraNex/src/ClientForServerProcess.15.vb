' Helpers of ClientForServerProcess that prepare a form's buffer controls and grids for exchanging
' row-based data with a server, and that move focus after a response. UpdateAmsFieldPositions
' numbers the in-buffer controls on the form's panel in reading order, top then left, and keeps
' them in two sorted arrays on the property extension. UpdateFirstLastKeyableFields records the
' first and last editable entries of the form's field lists. SetErrorFieldFocus walks those lists
' after anomalies are read, moves grids to the row being corrected and focuses the first error
' field. Each method catches its own exceptions and reports them through GarreFenDlg.ShowError,
' adding the screen name when the property extension exists.
Imports SoltaVel.Main
Imports SoltaVel
Imports Draderex.Utils
Imports TelvaRen

Imports C1.Win.C1FlexGrid

Imports DevExpress.XtraEditors

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable

#Region "Properties"

#Region "Private variables"

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Subscribes this instance to six grid events. Each RemoveHandler comes before its AddHandler
    ''' because delegates built from the same method on the same instance compare equal, so wiring
    ''' the same grid twice still leaves one handler per event.
    ''' </summary>
    Private Sub WireUpGridEventHandlers(ByVal grd As draderexGrid)
        '' To prevent adding multiple identical event handlers make sure each event is removed before it is added
        RemoveHandler grd.OpenTextViewer, New draderexGrid.OpenTextViewerEventHandler(AddressOf OpenLanviLio)
        AddHandler grd.OpenTextViewer, New draderexGrid.OpenTextViewerEventHandler(AddressOf OpenLanviLio)

        RemoveHandler grd.GetRows, New draderexGrid.GetRowsEventHandler(AddressOf RequestGridRowsFromServer)
        AddHandler grd.GetRows, New draderexGrid.GetRowsEventHandler(AddressOf RequestGridRowsFromServer)

        RemoveHandler grd.BeforeSort, New SortColEventHandler(AddressOf draderexGridBeforeSort)
        AddHandler grd.BeforeSort, New SortColEventHandler(AddressOf draderexGridBeforeSort)

        RemoveHandler grd.Enter, AddressOf draderexGridEnter
        AddHandler grd.Enter, AddressOf draderexGridEnter

        RemoveHandler grd.ProcessControl, AddressOf ProcessBuffControl
        AddHandler grd.ProcessControl, AddressOf ProcessBuffControl

        RemoveHandler grd.Click, AddressOf HideKeyboardBecauseOfClick
        AddHandler grd.Click, AddressOf HideKeyboardBecauseOfClick
    End Sub

    ''' <summary>
    ''' Gives every in-buffer control on the panel a draderexFieldPosition in reading order: rows by
    ''' original Top, and within a row by original Left. Controls that implement
    ''' iDraderexBufferControl but report draderexInBuffer False get no position and are left out of
    ''' both arrays.
    ''' </summary>
    Private Sub UpdateAmsFieldPositions()
        '' We need to figure out what the field positions are so we can
        '' send data to the server that is row based. We start by getting the
        '' buffer controls as the position of these fields can change
        Dim pnl As Panel
        Dim C1Ctl As Control
        Dim BuffCtl As iDraderexBufferControl
        Dim currTop As Integer
        Dim fieldCnt As Integer '' Current field count
        Dim intI As Integer
        Dim intJ As Integer
        Dim arrLeft() As Integer
        Dim arrTop() As Integer

        Try
            pnl = CType(mAmsFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl
            ' Sized to the panel's control count as an upper bound, since VB gives Count + 1
            ' slots; the arrays are trimmed once the in-buffer controls are counted.
            ReDim mAmsFormPropertyExtention.BuffCtlsLefts(pnl.Controls.Count)
            ReDim mAmsFormPropertyExtention.BuffCtlsTops(pnl.Controls.Count)

            '' How many are buffer controls
            '' and save them as a referece in the BuffCtls array
            For Each C1Ctl In pnl.Controls
                If TypeOf C1Ctl Is iDraderexBufferControl Then
                    BuffCtl = CType(C1Ctl, iDraderexBufferControl)
                    If BuffCtl.draderexInBuffer Then
                        ' Both arrays start out holding the same control references in panel
                        ' order; only the keys they are sorted by differ below.
                        mAmsFormPropertyExtention.BuffCtlsLefts(fieldCnt) = BuffCtl '' Creates a reference
                        mAmsFormPropertyExtention.BuffCtlsTops(fieldCnt) = BuffCtl '' Creates a reference
                        fieldCnt += 1
                    End If
                End If
            Next
            ' Trims to exactly fieldCnt entries; with no in-buffer controls fieldCnt - 1 is -1,
            ' which yields empty arrays, and the loops below then do nothing.
            ReDim Preserve mAmsFormPropertyExtention.BuffCtlsLefts(fieldCnt - 1)
            ReDim Preserve mAmsFormPropertyExtention.BuffCtlsTops(fieldCnt - 1)

            '' Sort the positions based on the Left of the Controls
            '' Step 1: Create an array for the key
            ReDim arrLeft(UBound(mAmsFormPropertyExtention.BuffCtlsLefts))
            ' Keys come from the original dimensions, not the current ones; the Array.Sort that
            ' follows reorders BuffCtlsLefts in step with these keys into ascending Left order.
            For intI = 0 To arrLeft.Length - 1
                BuffCtl = mAmsFormPropertyExtention.BuffCtlsLefts(intI)
                arrLeft(intI) = BuffCtl.draderexOriginalDimensions.Left
            Next
            '' Step 2: Sort the Keys and Objects together
            Array.Sort(Of Integer, iDraderexBufferControl)(arrLeft, mAmsFormPropertyExtention.BuffCtlsLefts)

            '' Sort the positions based on the Top of the Control
            '' Step 1: Create an array for the key
            ReDim arrTop(UBound(mAmsFormPropertyExtention.BuffCtlsTops))
            ' Same keying for Top, so BuffCtlsTops ends in ascending original Top order.
            For intI = 0 To arrTop.Length - 1
                BuffCtl = mAmsFormPropertyExtention.BuffCtlsTops(intI)
                arrTop(intI) = BuffCtl.draderexOriginalDimensions.Top
            Next
            '' Step 2: Sort the Keys and Objects together
            Array.Sort(Of Integer, iDraderexBufferControl)(arrTop, mAmsFormPropertyExtention.BuffCtlsTops)

            '' Now, sort the control's field position based on controls top, then left
            fieldCnt = 0     '' The field position
            currTop = -1     '' Ensure we consider the top rowcol of a taller formatted control
            ' Only the first control of each distinct Top opens a row; the inner loop then numbers
            ' every control with that Top in Left order. Example: A (Top 10, Left 50), B (Top 10,
            ' Left 5), C (Top 30, Left 0) give B = 0, A = 1, C = 2, and A's own turn in the outer
            ' loop is skipped because 10 is not greater than currTop.
            For intI = 0 To mAmsFormPropertyExtention.BuffCtlsTops.Length - 1
                BuffCtl = mAmsFormPropertyExtention.BuffCtlsTops(intI)
                If BuffCtl.draderexOriginalDimensions.Top > currTop Then
                    currTop = BuffCtl.draderexOriginalDimensions.Top
                    '' Assign field positions for controls sharing the same top
                    For intJ = 0 To mAmsFormPropertyExtention.BuffCtlsLefts.Length - 1
                        BuffCtl = mAmsFormPropertyExtention.BuffCtlsLefts(intJ)
                        If BuffCtl.draderexOriginalDimensions.Top = currTop Then
                            ' fieldCnt keeps counting across rows, so positions are unique and run
                            ' from 0 to the number of in-buffer controls minus one.
                            BuffCtl.draderexFieldPosition = fieldCnt
                            fieldCnt += 1
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' The screen name is added only when the property extension exists, because reading it
            ' from Nothing would throw inside the handler.
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error Updating Field Positions", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error Updating Field Positions", ex, MenuOption)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Counts every control on the panel that implements iDraderexBufferControl, including those
    ''' whose draderexInBuffer is False, so the result can exceed the number of positions
    ''' UpdateAmsFieldPositions assigns.
    ''' </summary>
    Private Function GetFieldCount() As Integer
        Try
            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:GetFieldCount")
            End If

            '' reference panel
            Dim pnl As draderexPanel = CType(CType(DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).PanelCtl, draderexPanel)
            Dim c1Ctl As Control
            Dim intFieldCount As Integer = 0

            For Each c1Ctl In pnl.Controls
                If TypeOf c1Ctl Is iDraderexBufferControl Then
                    intFieldCount += 1
                End If
            Next
            Return intFieldCount
        Catch ex As Exception
            ' After an error the function ends without a Return, so the caller gets 0, the Integer
            ' default.
            If Not DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error getting field count", ex, MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error getting field count", ex)
            End If
        Finally
            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:GetFieldCount")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Stores the indexes of the first and last keyable entries in the list that drives navigation:
    ''' FieldAndGridsByPosition for legacy forms, FieldsAndGridsByTabIndex otherwise. If no entry
    ''' qualifies, neither property is assigned and both keep their earlier values.
    ''' </summary>
    Private Sub UpdateFirstLastKeyableFields()
        Dim fldCnt As Integer
        Dim firstKeyableFieldFound As Boolean

        Try
            If CType(Me.DraderexFormPropertyExtention.Form, TelvaRenMDIChildForm).draderexLegacy = True Then
                ' Legacy forms test only ReadonlyOf; visibility is not checked here.
                For fldCnt = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                    If ReadonlyOf(Me.DraderexFormPropertyExtention.FieldAndGridsByPosition(fldCnt)) = False Then
                        If firstKeyableFieldFound = False Then
                            Me.DraderexFormPropertyExtention.FirstKeyableField = fldCnt
                            firstKeyableFieldFound = True
                        End If
                        ' Overwritten on each keyable entry, so after the loop it holds the
                        ' highest keyable index.
                        Me.DraderexFormPropertyExtention.LastKeyableField = fldCnt
                    End If
                Next
            Else
                For fldCnt = 0 To Me.DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Count - 1
                    '' A keyable field is one that is not read only and is visible
                    If CBool(Not ReadonlyOf(Me.DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(fldCnt))) _
                    AndAlso CBool((Me.DraderexFormPropertyExtention.FieldsAndGridsByTabIndex.Item(fldCnt).Visible)) Then
                        If firstKeyableFieldFound = False Then
                            Me.DraderexFormPropertyExtention.FirstKeyableField = fldCnt
                            firstKeyableFieldFound = True
                        End If
                        ' Example: with entries 0 read-only, 1 keyable, 2 hidden and 3 keyable,
                        ' FirstKeyableField becomes 1 and LastKeyableField becomes 3.
                        Me.DraderexFormPropertyExtention.LastKeyableField = fldCnt
                    End If
                Next
            End If

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error updating first/last keyable fields", ex, Me.MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error updating first/last keyable fields", ex)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns pProperty unchanged when its second character is a colon, as in a drive-qualified
    ''' path like C:\x.dat; any other value is appended to the data source path after cUtils.FixPath
    ''' has prepared that path.
    ''' </summary>
    Private Function CheckForDriveAndPath(ByVal pProperty As String) As String
        Try
            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:CheckForDriveAndPath")
            End If

            ' Substring(1, 1) needs at least two characters; a shorter or Nothing value throws,
            ' the Catch shows the error, and the function returns Nothing.
            If pProperty.Substring(1, 1) = ":" Then
                Return pProperty
            Else
                Dim pathUtils As New cUtils
                Return pathUtils.FixPath(Me.Environ.DataSourcePath) & pProperty
            End If

        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error check for drive and path", ex, Me.MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error check for drive and path", ex)
            End If
        Finally
            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:CheckForDriveAndPath")
            End If
        End Try
    End Function

    ''' <summary>
    ''' This method should be called after the anomalies file is read from the response to a transaction
    ''' </summary>
    Friend Sub SetErrorFieldFocus()
        ' For each grid in FieldAndGridsByPosition that has rows and columns, any column flagged
        ' draderexHasError moves the grid to the row being corrected and marks that row for server
        ' approval. Focus then goes to FirstErrorField, either a grid cell or a header control.
        Try
            Dim rowColumn As C1.Win.C1FlexGrid.Column
            Dim amsCol As DraderexGridColumn
            Dim col As iDraderexBufferControl
            Dim grid As draderexGrid
            Dim intI As Integer                 '' Loop index

            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("In ClientForServerProcess:SetErrorFieldFocus")
            End If

            ' Logged even when tracing is off, unlike the In and Leave messages.
            Draderex.Utils.GarreFenDlg.LogMessage("SetErrorFieldFocus")

            For intI = 0 To Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                col = Me.DraderexFormPropertyExtention.FieldAndGridsByPosition.Item(intI)
                If Not col Is Nothing AndAlso TypeOf col Is draderexGrid Then
                    grid = CType(col, draderexGrid)
                    If grid.TotalRows > 0 AndAlso grid.Cols.Count > 0 Then
                        For Each rowColumn In grid.Cols
                            ' Only columns carrying a DraderexGridColumn in UserData can hold an
                            ' error flag; other columns are skipped.
                            If Not rowColumn.UserData Is Nothing Then
                                amsCol = CType(rowColumn.UserData, DraderexGridColumn)
                                If amsCol.draderexHasError Then
                                    Dim gridRow As Integer
                                    ' The target row is gotoRow when it is a data row, at or past
                                    ' the fixed header rows, and gotoMakeActiveRow is set;
                                    ' otherwise it is the row the user last focused. The focus
                                    ' step below makes the same choice.
                                    If grid.gotoRow >= grid.Rows.Fixed AndAlso grid.gotoMakeActiveRow Then
                                        gridRow = grid.gotoRow
                                    Else
                                        gridRow = grid.mRowNumberOfUserFocus
                                    End If
                                    If grid.Row <> gridRow Then
                                        ' Pending edits on the row being left are cancelled first,
                                        ' but only when the current row is a data row inside the
                                        ' grid's range.
                                        If grid.Row >= grid.Rows.Fixed AndAlso grid.Row <= grid.Rows.Count - 1 Then
                                            grid.CancelAnyChangesOnRow(grid.Row)
                                        End If
                                        grid.Row = gridRow
                                    End If
                                    '' This flag will trigger a request to the server
                                    If grid.mRowNeedingServersApproval = -1 Then
                                        ' Set only when no row is pending (-1), so an earlier
                                        ' pending row is kept; later error columns in the same
                                        ' grid find the row already moved and the flag already
                                        ' set.
                                        grid.mRowNeedingServersApproval = grid.Row
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            '' Set the focus if available
            If TypeOf Me.DraderexFormPropertyExtention.FirstErrorField Is DraderexGridColumn Then
                ' Here FirstErrorField is a grid column. The grid moves to that column and the
                ' target row, and that row is always marked for server approval, replacing any
                ' value the loop above kept.
                amsCol = CType(Me.DraderexFormPropertyExtention.FirstErrorField, DraderexGridColumn)
                grid = amsCol.Grid
                grid.Col = amsCol.C1GridCol.Index
                Dim gridRow As Integer
                If grid.gotoRow >= grid.Rows.Fixed AndAlso grid.gotoMakeActiveRow Then
                    gridRow = grid.gotoRow
                Else
                    gridRow = grid.mRowNumberOfUserFocus
                End If
                If grid.Row <> gridRow Then
                    grid.Row = gridRow
                End If
                '' This flag will trigger a request to the server
                grid.mRowNeedingServersApproval = grid.Row
                ' Check-box columns are not put into edit mode; every other column type opens an
                ' editor on the error cell.
                If amsCol.ColType <> DraderexGridColumn.ColumnType.CheckBoxControl Then
                    If amsCol.ColType <> DraderexGridColumn.ColumnType.CheckBoxControl Then
                        grid.StartEditing(grid.Row, grid.Col)
                    End If
                End If
            Else
                '' The error is on the header
                Dim ctlFocus As Control
                ' Any FirstErrorField that is not a grid column is used as a Control, so this
                ' branch needs it to be one; Focus and Select are both called on it.
                ctlFocus = DraderexFormPropertyExtention.FirstErrorField
                ctlFocus.Focus()
                ctlFocus.Select()
            End If
        Catch ex As Exception
            If Not Me.DraderexFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error setting error field focus", ex, Me.MenuOption, DraderexFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error setting error field focus", ex)
            End If
        Finally
            If TraceEnabled Then
                Draderex.Utils.GarreFenDlg.LogMessage("Leave ClientForServerProcess:SetErrorFieldFocus")
            End If
        End Try
    End Sub
#End Region


End Class
