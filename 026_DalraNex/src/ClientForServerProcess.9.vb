' Builds or rebuilds a flex grid control on the current form from a server command that describes
' the grid and its columns. pCommandParams(1) gives the grid number, (2) a packed list of
' grid-level settings and (3) a packed list of column definitions. The method finds the grid, or
' clones it from a base grid, and skips the rebuild when the definition matches the last one it
' applied. Otherwise it resets the grid, applies the grid settings and creates one column wrapper
' per definition, registering each in the form's shared fields-and-columns dictionary. It then
' reconciles conflicting options, picks an auto-adjust mode and loads saved layout. All of this
' runs between SetBeginUpdate/SuspendLayout and ResumeLayout/SetEndUpdate.
Option Explicit On

Imports System.ComponentModel
Imports SentinelFM
Imports Draderex.Utils
Imports fMainDialogMod.MenuStripManagement
Imports fMainDialogMod
Imports SharedScreenConstants
Imports SoltaVelMain = SoltaVel.Main

Partial Public NotInheritable Class ClientForServerProcess
    Implements IDisposable


    ''' <summary>
    ''' Settings are read purely by position: pCommandParams(2) ends in ROW_SEP and its fields are
    ''' split on FIELD_SEP, while pCommandParams(3) holds column definitions joined by ROW_SEP, each
    ''' one ending in FIELD_SEP. Any change to a field index below must match the sender's layout,
    ''' or values will land in the wrong settings.
    ''' </summary>
    Private Sub ProcessServersDefineGridCommand(ByVal pCommandParams() As String)
        Dim lSource As String
        Dim graphicsGrid As System.Drawing.Graphics

        Try
            Dim lGridInstance As SoltaVel.draderexGrid

            ' Convert.ToInt16 throws on a non-numeric grid number, and the outer Catch reports
            ' that as a generic define-grid error.
            Dim lGridNumber As Short = Convert.ToInt16(pCommandParams(1))
            ' Grids are registered under "GRID_" plus the number, so grid 3 is looked up as
            ' "GRID_3". A miss gives Nothing, which is what lets the cloning branch below run.
            lGridInstance = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("GRID_" & CStr(lGridNumber)), SoltaVel.draderexGrid)
            Dim lSourceParms() As String
            Dim lGridColumnParms() As String 'Passed in value as an array of values.

            ' The trailing ROW_SEP is stripped before splitting so the split does not produce an
            ' empty final field.
            If pCommandParams(2).EndsWith(ROW_SEP) Then
                lSource = pCommandParams(2).Substring(0, pCommandParams(2).Length - 1)
                lSourceParms = lSource.Split(FIELD_SEP)
            End If
            Dim lBaseNewGridNumber As Integer = -1
            ' A grid is cloned only when none exists under this number and field 9 holds a base
            ' grid number. A non-numeric field 9 becomes -1, and the code falls back to the plain
            ' lookup, which again finds nothing.
            If lGridInstance Is Nothing And lSourceParms.Length > 9 Then
                lBaseNewGridNumber = CInt(IIf(IsNumeric(lSourceParms(9)), lSourceParms(9), -1))
                If lBaseNewGridNumber > -1 Then
                    Dim lBaseGrid As SoltaVel.draderexGrid = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("GRID_" & CStr(lBaseNewGridNumber)), SoltaVel.draderexGrid)

                    With lBaseGrid

                        ' The clone copies position, size, colors, original dimensions,
                        ' enhancement, read-only state, border, tab order, tooltip and keyable
                        ' screens from the base grid. Its lookup name is "GRID_" plus the
                        ' requested number, so later commands for this number find the clone
                        ' rather than the base.
                        lGridInstance = New SoltaVel.draderexGrid
                        lGridInstance.Name = "Grid" & CStr(lGridNumber)
                        lGridInstance.SetBounds(.Left, .Top, .Width, .Height)

                        ' Taking one more than the current highest grid number keeps the new
                        ' number from colliding with any grid already on the form.
                        lGridInstance.draderexNumber = GetHighestGridNumber() + 1
                        lGridInstance.draderexGridNumber = lGridNumber
                        lGridInstance.draderexName = "GRID_" & CStr(lGridNumber)

                        lGridInstance.BackColor = .BackColor
                        lGridInstance.ForeColor = .ForeColor
                        lGridInstance.draderexOriginalDimensions = New Rectangle(.draderexOriginalDimensions.Left, .draderexOriginalDimensions.Top, .draderexOriginalDimensions.Width, .draderexOriginalDimensions.Height)
                        lGridInstance.draderexOriginalEnhancement = .draderexOriginalEnhancement
                        lGridInstance.draderexOriginalReadOnlyState = .draderexOriginalReadOnlyState

                        lGridInstance.BorderStyle = .BorderStyle
                        lGridInstance.AutoClipboard = True

                        lGridInstance.TabStop = .TabStop
                        lGridInstance.TabIndex = .TabIndex

                        lGridInstance.ToolTip = .ToolTip

                        lGridInstance.draderexKeyableScreens = lBaseGrid.draderexKeyableScreens

                        ' The clone gets the same handler wiring as other grids before it is
                        ' placed on the panel.
                        WireUpGridEventHandlers(lGridInstance)

                    End With

                    ' The grid goes into the MDI child form's panel. AddingOrRemovingControl is
                    ' called straight after, because the panel's control set has just changed.
                    CType(mAmsFormPropertyExtention.Form, TelvaRen.TelvaRenMDIChildForm).PanelCtl.Controls.Add(lGridInstance)

                    AddingOrRemovingControl()

                Else

                    ' With no numeric base grid, the lookup is repeated, so a missing grid still
                    ' ends in the error below.
                    lGridInstance = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("GRID_" & CStr(lGridNumber)), SoltaVel.draderexGrid)

                End If

            Else

                lGridInstance = CType(mAmsFormPropertyExtention.FieldsAndGridColsByAmsName("GRID_" & CStr(lGridNumber)), SoltaVel.draderexGrid)
            End If

            ' When no grid can be found or cloned, the method reports it and returns before
            ' touching any update state.
            If lGridInstance Is Nothing Then
                GarreFenDlg.ShowError("Grid Control 'GRID_" & CStr(lGridNumber) & "' could not be found in ClientForServerProcess:DefineGrid")
                Exit Sub
            End If

            With lGridInstance

                ' The concatenated settings and column strings act as a cache key. If a grid
                ' receives exactly the same definition again, it only clears its data rows,
                ' keeping the fixed header rows, and skips the full rebuild.
                If .mPriorDefineGridString = pCommandParams(2) + pCommandParams(3) Then
                    .ClearAllGridData(lGridInstance.Rows.Fixed)
                    Exit Sub
                Else
                    .mPriorDefineGridString = pCommandParams(2) + pCommandParams(3)
                End If

                ' SetBeginUpdate and SuspendLayout are paired with SetEndUpdate and ResumeLayout
                ' near the end, so the many property changes below are applied as one batch.
                .SetBeginUpdate(SoltaVel.draderexGrid.UpdaterListEnum.DefineGrid)

                .SuspendLayout()

                .mTraceEnabled = mTraceEnabled

                ' Column wrappers from the previous definition are removed from the form's
                ' dictionary before the reset, because each rebuilt column adds a fresh wrapper
                ' later. Without this step, the dictionary would keep stale entries. UserData must
                ' be read here, while the old columns still exist.
                For Each lCol As C1.Win.C1FlexGrid.Column In lGridInstance.Cols
                    If Not lCol.UserData Is Nothing AndAlso TypeOf lCol.UserData Is SoltaVel.DraderexGridColumn Then
                        Dim lAmsColumn As SoltaVel.DraderexGridColumn = CType(lCol.UserData, SoltaVel.DraderexGridColumn)
                        mAmsFormPropertyExtention.FieldsAndGridColsDictionary.Remove(lAmsColumn)
                    End If
                Next

                .InitializeGridToCleanState()

                ' The form file name and screen name are saved on the grid as keys for saving and
                ' loading its column layout. For one form file, column names are appended to the
                ' screen name further down.
                .mFormFileNameForSavingLayout = mAmsFormPropertyExtention.FormFileName
                .mScreenNameForSavingLayout = CType(mAmsFormPropertyExtention.Form, Control).Name

                .mErrorFieldStyle.ForeColor = Environ.ColorFgError
                .mErrorFieldStyle.BackColor = Environ.ColorBgError

                ' Error colors, plus-key behaviour and the empty-area color come from the shared
                ' environment settings, so every grid defined here looks and behaves the same way.
                .mMapPlusKeyToTabKey = Environ.MapPlusKeyToTabKey

                .draderexGridNumber = lGridNumber
                lGridInstance.Styles.EmptyArea.BackColor = Environ.ColorBgPanel

                ' Field 0 packs three Y/N flags in the order add rows, edit, delete. For example,
                ' "YNY" allows adding and deleting but not editing. Only an exact "Y" turns a flag
                ' on. The field must have at least three characters, or Substring throws.
                Dim lTemporaryValue As String = lSourceParms(0).Substring(0, 1)
                If lTemporaryValue = "Y" Then
                    .mDraderexAllowAddNewRows = True
                Else
                    .mDraderexAllowAddNewRows = False
                End If
                lTemporaryValue = lSourceParms(0).Substring(1, 1)
                If lTemporaryValue = "Y" Then
                    lGridInstance.AllowEditing = True
                Else
                    lGridInstance.AllowEditing = False
                End If
                lTemporaryValue = lSourceParms(0).Substring(2, 1)
                If lTemporaryValue = "Y" Then
                    lGridInstance.AllowDelete = True
                Else
                    lGridInstance.AllowDelete = False
                End If

                ' Field 1 selects the row selection mode: 0 for none, 1 for single and 2 for
                ' multi-select by check box. An empty or unknown value leaves
                ' mGridRowSelectionOption unchanged; the unknown case also shows an error.
                If lSourceParms(1).Length >= 1 Then

                    Dim lGridSelectionType As String
                    lGridSelectionType = lSourceParms(1)
                    Select Case lGridSelectionType
                        Case "0"
                            .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect
                        Case "1"
                            .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.SingleRowSelect
                        Case "2"
                            .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox
                        Case Else
                            GarreFenDlg.ShowError("Unknown MaxSelectionRows value of '" + lSourceParms(1) & "'")
                    End Select
                End If
                ' Each selection mode fixes the grid's selection and highlight behaviour and
                ' overrides conflicting permissions. A no-select grid loses add, edit and delete.
                ' A multi-select grid loses add and delete but always gets editing, so its check
                ' box column can be toggled.
                Select Case .mGridRowSelectionOption
                    Case SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect
                        lGridInstance.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
                        lGridInstance.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
                        If (.mDraderexAllowAddNewRows OrElse lGridInstance.AllowDelete OrElse lGridInstance.AllowEditing) Then
                            GarreFenDlg.ShowError("A no-select grid must not allow row Add/Change/Delete.")
                            .mDraderexAllowAddNewRows = False
                            lGridInstance.AllowDelete = False
                            lGridInstance.AllowEditing = False
                        End If
                    Case SoltaVel.draderexGrid.GridRowSelectionOptions.SingleRowSelect
                        lGridInstance.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
                        lGridInstance.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
                    Case SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox
                        lGridInstance.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always

                        ' grid must have col[o] set as a bool for the checkbox col
                        ' validations occur in ProcessServersDefineGrid column load sub which calls
                        ' lGridInstance.SetRowSelectionOption, here we only capture the reference string and set the 
                        ' the base selection mode property

                        If (.mDraderexAllowAddNewRows OrElse lGridInstance.AllowDelete) Then
                            GarreFenDlg.ShowError("A multi-select grid must not allow row Add/Delete.")
                            .mDraderexAllowAddNewRows = False
                            lGridInstance.AllowDelete = False
                        End If

                        ' Editing is switched on at grid level for multi-select. Which columns may
                        ' actually be edited is decided per column later, and any editable column
                        ' other than the check box is reported.
                        lGridInstance.AllowEditing = True
                    Case Else
                        GarreFenDlg.ShowError("Unknown GridRowSelectionOption value of '" & CStr(.mGridRowSelectionOption) & "'")
                        .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect
                End Select

                ' mAllowsDataChanges is true only for a single-select grid that allows add, delete
                ' or edit. It later controls whether edit controls get configured, whether Tab
                ' moves across cells, and whether sorting has to be turned off.
                If .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.SingleRowSelect AndAlso (lGridInstance.AllowDelete OrElse lGridInstance.mDraderexAllowAddNewRows OrElse lGridInstance.AllowEditing) Then
                    lGridInstance.mAllowsDataChanges = True
                Else
                    lGridInstance.mAllowsDataChanges = False
                End If

                Dim lPropertiesAndValues As String

                ' The first character of field 2 and its next two characters are separate codes.
                ' GetPropertyNamesVals turns each code into property assignments (category 4 for
                ' the first, 5 for the second), and SetProperty applies them to the grid by name.
                ' A field shorter than three characters skips the second code.
                If lSourceParms(2).Length >= 1 Then

                    lTemporaryValue = lSourceParms(2).Substring(0, 1)
                    lPropertiesAndValues = GetPropertyNamesVals(lGridInstance, lTemporaryValue, 4)
                    SetProperty(.draderexName, lPropertiesAndValues)

                End If
                If lSourceParms(2).Length >= 3 Then
                    lTemporaryValue = lSourceParms(2).Substring(1, 2).TrimEnd
                    lPropertiesAndValues = GetPropertyNamesVals(lGridInstance, lTemporaryValue, 5)
                    SetProperty(.draderexName, lPropertiesAndValues)
                End If

                Dim lGridAlignment As Integer
                If lSourceParms.Length > 3 Then
                    lGridAlignment = CInt(IIf(IsNumeric(lSourceParms(3)), lSourceParms(3), 0))
                End If

                Dim lGridBarInfo As String
                If lSourceParms.Length > 4 Then
                    lGridBarInfo = lSourceParms(4)
                End If

                ' A blank or "Y" sort field allows free sorting, and "N" disables it. Any other
                ' value leaves AllowSorting as the reset left it.
                If lGridBarInfo = "Y" Or lGridBarInfo = "" Then
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.Free 'Must be a Y or will not be set to allow sort.
                ElseIf lGridBarInfo = "N" Then
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                End If

                ' Freezing is always allowed in both directions; the counts that are actually
                ' frozen are applied after the columns exist.
                .AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both

                If lSourceParms.Length > 5 Then
                    lGridInstance.draderexFreezeCols = CInt(IIf(IsNumeric(lSourceParms(5)), lSourceParms(5), 0))
                End If
                If lSourceParms.Length > 6 Then
                    lGridInstance.draderexSystemFreezeCols = CInt(IIf(IsNumeric(lSourceParms(6)), lSourceParms(6), 0))
                End If
                ' The system freeze count is a floor under the requested count. For example, a
                ' request of 1 column with a system value of 2 freezes 2 columns. The same rule
                ' applies to rows below.
                If lGridInstance.draderexFreezeCols < lGridInstance.draderexSystemFreezeCols Then
                    lGridInstance.draderexFreezeCols = lGridInstance.draderexSystemFreezeCols
                End If
                If lSourceParms.Length > 7 Then
                    lGridInstance.draderexFreezeRows = CInt(IIf(IsNumeric(lSourceParms(7)), lSourceParms(7), 0))
                End If
                If lSourceParms.Length > 8 Then
                    lGridInstance.draderexSystemFreezeRows = CInt(IIf(IsNumeric(lSourceParms(8)), lSourceParms(8), 0))
                End If
                If lGridInstance.draderexFreezeRows < lGridInstance.draderexSystemFreezeRows Then
                    lGridInstance.draderexFreezeRows = lGridInstance.draderexSystemFreezeRows
                End If
                ' Field 10 is a color name. Names that are not known colors, and any exception,
                ' fall back to white.
                If lSourceParms.Length > 10 Then
                    Dim lBackground As String = lSourceParms(10)
                    Try
                        Dim lColor As Color = Color.FromName(lBackground)
                        If lColor.IsKnownColor Then
                            lGridInstance.BackColor = Color.FromName(lBackground)
                        Else
                            lGridInstance.BackColor = Color.White
                        End If
                    Catch ex As Exception
                        lGridInstance.BackColor = Color.White
                    End Try
                End If

                ' When alternate-row shading is requested ("Y"), a white or window-colored grid
                ' gets light goldenrod alternate rows, and any other background gets white
                ' alternate rows so the rows still differ.
                If lSourceParms.Length > 11 Then
                    If lSourceParms(11) = "Y" Then
                        If lGridInstance.BackColor.Name = SystemColors.Window.Name OrElse lGridInstance.BackColor.Name = Color.White.Name Then
                            lGridInstance.Styles.Alternate.BackColor = Color.LightGoldenrodYellow
                        Else
                            lGridInstance.Styles.Alternate.BackColor = Color.White
                        End If
                    End If
                End If

                If lSourceParms.Length > 12 Then
                    Dim lLines As String = lSourceParms(12)
                    Dim lLineChar As String

                    ' Each character of field 12 suppresses a kind of grid line: B removes
                    ' borders, R keeps only vertical lines and C keeps only horizontal ones.
                    ' Because R and C both set the same Direction, whichever appears later in the
                    ' string wins.
                    For lIndex As Integer = 0 To lLines.Length - 1
                        lLineChar = lLines.Substring(lIndex, 1)
                        If lLineChar = "B" Then
                            lGridInstance.SuppressBorderLines = True
                            lGridInstance.Styles.Normal.Border.Width = 0
                        ElseIf lLineChar = "R" Then
                            lGridInstance.SuppressRowLines = True
                            lGridInstance.Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Vertical
                        ElseIf lLineChar = "C" Then
                            lGridInstance.SuppressColLines = True
                            lGridInstance.Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal
                        End If
                    Next
                End If

                ' An "N" in field 13 builds the grid with no header row. Otherwise there is one
                ' fixed header row, whose text wraps and ends in an ellipsis when cut off.
                If lSourceParms.Length > 13 AndAlso lSourceParms(13) = "N" Then
                    lGridInstance.Rows.Count = 0
                    lGridInstance.Rows.Fixed = 0
                Else
                    lGridInstance.Rows.Count = 1
                    lGridInstance.Rows.Fixed = 1
                    lGridInstance.Styles.Fixed.Trimming = StringTrimming.EllipsisCharacter
                    lGridInstance.Styles.Fixed.WordWrap = True
                End If

                ' These two offsets convert between local and server row numbers. With one header
                ' row, the local adjustment is 1 - 1 = 0; with no header row, it is 1 and the
                ' server adjustment is -1.
                lGridInstance.mLocalRowToServerRowAdj = 1 - lGridInstance.Rows.Fixed
                lGridInstance.mServerRowToLocalRowAdj = -lGridInstance.mLocalRowToServerRowAdj

                Dim lOption As String
                ' Field 14 chooses the leading column: "N" gives a fixed column without numbering,
                ' "C" gives no fixed column at all, and any other value gives a fixed column
                ' showing row numbers. Without field 14, "N" is used.
                If lSourceParms.Length > 14 Then
                    lOption = lSourceParms(14)
                Else
                    lOption = "N"
                End If

                ' Having no leading column is allowed only when rows cannot be added or deleted;
                ' otherwise the option drops back to "N".
                If lOption = "C" AndAlso (lGridInstance.AllowDelete OrElse lGridInstance.mDraderexAllowAddNewRows) Then
                    lOption = "N"
                End If

                Select Case lOption

                    Case "N"

                        lGridInstance.Cols.Count = 1
                        lGridInstance.Cols.Fixed = 1
                        .draderexRowNumbers = False
                        ' The fixed leading column is never editable, and
                        ' SetMinimumWidthForNumberCol(99) sizes it.
                        lGridInstance.SetMinimumWidthForNumberCol(99) 'Set column width for the row number column
                        lGridInstance.Cols(0).AllowEditing = False


                    Case "C"

                        lGridInstance.Cols.Count = 0
                        lGridInstance.Cols.Fixed = 0
                        .draderexRowNumbers = False

                    Case Else

                        lGridInstance.Cols.Count = 1
                        lGridInstance.Cols.Fixed = 1
                        .draderexRowNumbers = True

                        lGridInstance.SetMinimumWidthForNumberCol(99) 'Set column width for the row number column
                        lGridInstance.Cols(0).AllowEditing = False

                End Select

                ' Field 16 aligns the grid horizontally; values other than R and L leave the
                ' current alignment. Field 15 is not read here.
                If lSourceParms.Length > 16 Then
                    If lSourceParms(16) = "R" Then
                        .draderexGridAlignmentHoriz = SoltaVel.draderexGrid.GridAlignmentHoriz.Right
                    ElseIf lSourceParms(16) = "L" Then
                        .draderexGridAlignmentHoriz = SoltaVel.draderexGrid.GridAlignmentHoriz.Left

                    End If
                End If

                If lSourceParms.Length > 17 Then
                    If lSourceParms(17) = "Y" Then
                        lGridInstance.ExtendLastCol = True
                    Else
                        lGridInstance.ExtendLastCol = False

                    End If
                End If

                ' Both click flags start false, so a no-select grid never reacts to clicks. For
                ' selectable grids, field 18 maps Y to one- and double-click, N to double-click
                ' only, O to one-click only and S to neither. Any other value keeps both false.
                .draderexOneClick = False
                .draderexDoubleClick = False
                If Not (.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect) Then
                    If lSourceParms.Length > 18 Then
                        Dim lOneClick As String = lSourceParms(18)
                        Select Case lOneClick
                            Case "Y"
                                .draderexOneClick = True
                                .draderexDoubleClick = True
                            Case "N"
                                .draderexOneClick = False
                                .draderexDoubleClick = True
                            Case "O"
                                .draderexOneClick = True
                                .draderexDoubleClick = False
                            Case "S"
                                .draderexOneClick = False
                                .draderexDoubleClick = False
                        End Select
                    End If
                End If

                ' Field 19 scales row height relative to a base of 19. For example, 25 gives a
                ' factor of 25/19 ≈ 1.316, so a default size of 19 becomes 25. Zero, negative and
                ' non-numeric values leave the height unchanged.
                If lSourceParms.Length > 19 Then
                    If lSourceParms(19).Length > 0 Then
                        Dim lHeightFactor As Integer = CInt(IIf(IsNumeric(lSourceParms(19)), lSourceParms(19), 0))
                        If lHeightFactor > 0 Then
                            lGridInstance.mOverrideRowHeightFactor = CSng(lHeightFactor / 19)           'New Height factor percent
                            lGridInstance.Rows.DefaultSize = CInt(lGridInstance.Rows.DefaultSize * lGridInstance.mOverrideRowHeightFactor) 'default 19
                        End If
                    End If
                End If
                ' The column definitions are split on ROW_SEP after the trailing separator is
                ' removed, giving one entry per data column.
                If pCommandParams(3).EndsWith(ROW_SEP) Then
                    lSource = pCommandParams(3).Substring(0, pCommandParams(3).Length - 1)
                    lGridColumnParms = lSource.Split(ROW_SEP)
                End If

            End With

            ' The fixed columns come first, so with one fixed column and five definitions the grid
            ' has six columns, and definition i goes into column i + 1.
            lGridInstance.Cols.Count = lGridInstance.Cols.Fixed + lGridColumnParms.Length  'The number of columns in the grid


            ' lNamesArray records the column names seen so far, so that duplicate names can be
            ' detected.
            Dim lNamesArray(lGridColumnParms.Length) As String   'We will store column names here.
            Dim lBuilder As New System.Text.StringBuilder()


            ' lTotalFromToFieldsThrowAway counts both bad column numbers and editable columns in
            ' multi-select grids. It caps how many error dialogs those two checks show together.
            ' lEnterableFieldCount counts the R, O and P columns; lTotalMinimumColumnsWidth sums
            ' the character widths of visible columns for the auto-adjust step.
            Dim lTotalFromToFieldsThrowAway As Integer
            Dim lEnterableFieldCount As Integer
            Dim lTotalMinimumColumnsWidth As Integer
            Dim lClr As Color

            For lColNumber As Integer = 0 To lGridColumnParms.Length - 1

                ' gridColumnParms(i)  represents an array of 9 values (the 9 below plus name at index 8 which is optional)

                ' taking the i th array by ColdNumber will allow us to create column names in an orderly manner:
                ' "Col00" to "Col20", etc for up to 100 columns.

                Dim lCol As C1.Win.C1FlexGrid.Column = lGridInstance.Cols(lColNumber + lGridInstance.Cols.Fixed)

                ' Each column gets its own named style ("Col00", "Col01", ...), so the per-column
                ' back color and trimming set below do not spread to other columns.
                lCol.Style = lGridInstance.Styles.Add("Col" & lColNumber.ToString("00"))

                Dim lColWidth As Single = 0
                Dim lHeading As String = lGridColumnParms(lColNumber)

                Dim lDefineColParams() As String

                If lGridColumnParms(lColNumber).EndsWith(FIELD_SEP) Then
                    lSource = lGridColumnParms(lColNumber).Substring(0, lGridColumnParms(lColNumber).Length - 1)
                    lDefineColParams = lSource.Split(FIELD_SEP)
                End If

                ' Padding with spaces lets the fixed-position Substring calls up to index 12 run
                ' on a short field. Positions 1 to 3 must still be numeric, because CInt on blanks
                ' throws.
                Dim lTempValue As String = lDefineColParams(0) & "                            "
                Dim lFieldType As String = lTempValue.Substring(0, 1)
                Dim lMaxLength As Integer = CInt(lTempValue.Substring(1, 3))
                Dim lOneClickOK As Boolean = True
                Dim lParentOneClickOK As Boolean = True
                Dim lParentHasButtonOrDropdown As Boolean = False
                Dim lNumericValueHasDecimalPoint As Boolean = False
                Dim lIsZeroBlank As Boolean = False
                ' Position 4 is the decimal count; Val turns a non-digit into 0, so only 0 to 9
                ' can come out of one character.
                Dim lNumberDecimals As Integer = CInt(Val(lTempValue.Substring(4, 1)))
                ' Positions 5 to 8 are single-character flags. Only an "N" at position 5 or 6
                ' clears that flag. At position 7, "$" and "%" are exclusive choices, and a "Y" at
                ' position 8 blanks zero values. Position 6 controls comma grouping and position 5
                ' adds one width character in the numeric format below.
                lOneClickOK = CBool(IIf(lTempValue.Substring(5, 1) = "N", False, True))
                lParentOneClickOK = CBool(IIf(lTempValue.Substring(6, 1) = "N", False, True))
                lParentHasButtonOrDropdown = CBool(IIf(lTempValue.Substring(7, 1) = "$", True, False))
                lNumericValueHasDecimalPoint = CBool(IIf(lTempValue.Substring(7, 1) = "%", True, False))
                lIsZeroBlank = CBool(IIf(lTempValue.Substring(8, 1) = "Y", True, False))

                ' Positions 9 to 12 hold the sign and required-value codes (P, N, Z, R) for
                ' numeric entry, not alignment.
                Dim lFullAlignment As String = lTempValue.Substring(9, 4)

                Dim lTimeValueHasAmPmFlag As String
                Dim lDateQVSASCII As String

                ' Fields 1 to 4 of a column definition are required: heading, data source, heading
                ' alignment and the packed lengths field.
                Dim lColHeading As String = lDefineColParams(1).Trim()
                Dim lDataSource As String = lDefineColParams(2)
                Dim lColHeadingAlignment As String = lDefineColParams(3)
                Dim lColFieldLengthsInfo As String = lDefineColParams(4)
                ' The lengths field is positional. Characters 0–1 hold the server column number,
                ' 2–5 the number, 6 the entry type, 7–11 an optional width, 12 an optional
                ' visibility flag, and a 14th character switches on spill merging.
                Dim lServerColNum As Integer = CInt(lColFieldLengthsInfo.Substring(0, 2))
                Dim lAmsNumber As Integer = CInt(lColFieldLengthsInfo.Substring(2, 4))

                ' A number below 1 is reported for at most the first three bad columns, but it is
                ' still counted, and the column is still built.
                If lAmsNumber < 1 Then
                    If lTotalFromToFieldsThrowAway < 3 Then
                        GarreFenDlg.ShowError("Bad amsNumber for Grid Col " & CStr(lColNumber + 1) & " on Screen " & mAmsFormPropertyExtention.ScreenName & " in formfile " & mFormFileName)
                    End If
                    lTotalFromToFieldsThrowAway += 1
                End If

                Dim lDataEntryFieldType As String = lColFieldLengthsInfo.Substring(6, 1)

                ' On a grid that does not allow editing, every column is forced to display-only,
                ' whatever the definition says.
                If lGridInstance.AllowEditing = False Then
                    lDataEntryFieldType = "D"
                End If
                If lColFieldLengthsInfo.Length >= 12 Then
                    lColWidth = CSng(lColFieldLengthsInfo.Substring(7, 5))
                Else
                    lColWidth = 0
                End If
                ' A definition too short for the visibility flag leaves it Nothing, which later
                ' means the column is visible.
                If lColFieldLengthsInfo.Length >= 13 Then
                    lDateQVSASCII = lColFieldLengthsInfo.Substring(12, 1)
                Else
                    lDateQVSASCII = Nothing
                End If
                ' Any definition long enough to carry character 13 turns on spill merging for the
                ' whole grid. Spill merging also stops the saved layout from loading at the end.
                If lColFieldLengthsInfo.Length >= 14 Then
                    lTimeValueHasAmPmFlag = lColFieldLengthsInfo.Substring(13, 1)
                    lGridInstance.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
                Else
                    lTimeValueHasAmPmFlag = ""
                End If

                Dim lParentFieldDataType As String
                If lDefineColParams.Length > 5 Then
                    lParentFieldDataType = lDefineColParams(5)
                Else
                    lParentFieldDataType = ""
                End If

                ' Field 6 is a color name used as the column's back color, and field 7 is a text
                ' alignment override. Both are optional and default to empty.
                Dim lParentDefaultWhenNew As String
                If lDefineColParams.Length > 6 Then
                    lParentDefaultWhenNew = lDefineColParams(6)
                Else
                    lParentDefaultWhenNew = ""
                End If

                Dim lParentColorWhenNew As String
                If lDefineColParams.Length > 7 Then
                    lParentColorWhenNew = lDefineColParams(7)
                Else
                    lParentColorWhenNew = ""
                End If

                ' Names are trimmed and upper-cased. A repeated name gets "~" and the column index
                ' appended; for example, a second "AMT" at index 3 becomes "AMT~3". The suffixed
                ' name is not recorded, so each further duplicate gets its own suffix.
                Dim lDefineColName As String
                If lDefineColParams.Length > 8 Then
                    lDefineColName = lDefineColParams(8).Trim.ToUpper
                    If Array.IndexOf(lNamesArray, lDefineColName) > -1 Then
                        lDefineColName = lDefineColName & "~" & CStr(lColNumber)
                    Else
                        lNamesArray(lColNumber) = lDefineColName
                    End If

                    lCol.Name = lDefineColName.TrimEnd
                Else
                    lDefineColName = ""
                End If
                ' For this one form file, column names are appended to the layout screen name
                ' while the total stays within 50 characters. This lets grids with different
                ' columns save separate layouts.
                If lGridInstance.mFormFileNameForSavingLayout = "SYV100" AndAlso (lGridInstance.mScreenNameForSavingLayout.Length + lDefineColName.Length) <= 50 Then
                    lGridInstance.mScreenNameForSavingLayout += lDefineColName
                End If

                ' A server column number of 0 throws ColumnSequenceException. The outer Catch
                ' reports it, and no further columns are built.
                If lServerColNum = 0 Then
                    Throw New SoltaVel.draderexGrid.GridException.ColumnSequenceException
                End If
                Dim lAmsColumn As SoltaVel.DraderexGridColumn

                ' The field type character chooses the wrapper kind. E and P become plain text
                ' columns, and H (hyperlink) switches the grid to owner draw.
                Select Case lFieldType
                    Case "T"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.Text, lGridInstance, lCol)
                        ' Edit controls are configured only when the grid allows data changes;
                        ' otherwise the columns stay display-only.
                        If lGridInstance.mAllowsDataChanges Then
                            CType(lAmsColumn.draderexTextBoxControl, SoltaVel.draderexTextBox).draderexMaxLength = lMaxLength
                            CType(lAmsColumn.draderexTextBoxControl, SoltaVel.draderexTextBox).draderexInBuffer = False
                            CType(lAmsColumn.draderexTextBoxControl, SoltaVel.draderexTextBox).draderexReadonly = False  'set to true if the control is programtically only
                        End If
                    Case "N"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.NumericControl, lGridInstance, lCol)
                        If lGridInstance.mAllowsDataChanges Then

                            CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexInBuffer = False
                            CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexReadonly = False
                            ' The decimal count picks the numeric data type dtNum0 to dtNum9. The
                            ' digits left of the point are max length minus decimals, so a length
                            ' of 7 with 2 decimals allows 5.
                            Select Case lNumberDecimals
                                Case 0
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum0
                                Case 1
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum1
                                Case 2
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum2
                                Case 3
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum3
                                Case 4
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum4
                                Case 5
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum5
                                Case 6
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum6
                                Case 7
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum7

                                Case 8
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum8
                                Case 9
                                    CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtNum9

                            End Select
                            CType(lAmsColumn.draderexNumericControl, SoltaVel.draderexTextBox).draderexMaxLength = lMaxLength
                            CType(lAmsColumn.draderexNumericControl, SoltaVel.DRADEREXNumeric).DecimalDigits = lNumberDecimals
                            CType(lAmsColumn.draderexNumericControl, SoltaVel.DRADEREXNumeric).DigitsToLeftOfDecimal = lMaxLength - lNumberDecimals

                        End If

                    Case "D"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.DateControl, lGridInstance, lCol)
                        If lGridInstance.mAllowsDataChanges Then

                            CType(lAmsColumn.draderexDateControl, SoltaVel.draderexTextBox).draderexInBuffer = False
                            CType(lAmsColumn.draderexDateControl, SoltaVel.draderexTextBox).draderexReadonly = False
                            ' Date entry is capped at six characters, both here and when the
                            ' column format is set below.
                            CType(lAmsColumn.draderexDateControl, SoltaVel.draderexTextBox).draderexMaxLength = 6
                            CType(lAmsColumn.draderexDateControl, SoltaVel.draderexDateBox).ToolTip = mAmsFormPropertyExtention.Form.FormToolTip 'for calendar pop-up widow
                        End If
                    Case "L"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.LookupControl, lGridInstance, lCol)
                        If lGridInstance.mAllowsDataChanges Then
                            CType(lAmsColumn.draderexLookUpControl, SoltaVel.draderexTextBox).draderexMaxLength = lMaxLength
                        End If
                    Case "E"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.Text, lGridInstance, lCol)
                    Case "P"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.Text, lGridInstance, lCol)
                    Case "B"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.CheckBoxControl, lGridInstance, lCol)
                    Case "H"
                        lAmsColumn = New SoltaVel.DraderexGridColumn(SoltaVel.DraderexGridColumn.ColumnType.Hyperlink, lGridInstance, lCol)
                        lGridInstance.mHasHyperlink = True
                        lGridInstance.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
                End Select

                With lAmsColumn
                    ' ColServerSequence is the 1-based position in the definition list,
                    ' independent of how many fixed columns come first.
                    .ColServerSequence = lColNumber + 1
                    .draderexMaxLength = lMaxLength
                    .draderexName = lDefineColName.TrimEnd
                    ' A name ending in "rowctl", in any case, marks the column as the row-control
                    ' column.
                    If Not lDefineColName Is Nothing AndAlso lDefineColName.ToLower.EndsWith("rowctl") Then
                        .draderexRowControlColumn = True
                    End If

                    .draderexNumber = lAmsNumber

                    ' The buffer control, when present, is given the same number so that it
                    ' matches its column.
                    If Not .BufferControl Is Nothing Then
                        CType(.BufferControl, SoltaVel.iDraderexControl).draderexNumber = lAmsNumber
                    End If

                    ' Entry type D makes the column display-only, while R, O and P make it
                    ' enterable and count toward lEnterableFieldCount. Any other letter leaves the
                    ' wrapper's defaults.
                    Select Case lDataEntryFieldType
                        Case "D"
                            .draderexFieldType = SoltaVelMain.draderexFieldTypes.ftDisplay
                            .draderexReadonly = True
                        Case "R"
                            .draderexFieldType = SoltaVelMain.draderexFieldTypes.ftRequired
                            .draderexReadonly = False
                            lEnterableFieldCount += 1
                        Case "O"
                            .draderexFieldType = SoltaVelMain.draderexFieldTypes.ftOptional
                            .draderexReadonly = False
                            lEnterableFieldCount += 1
                        Case "P"
                            .draderexFieldType = SoltaVelMain.draderexFieldTypes.ftProcess
                            .draderexReadonly = False
                            lEnterableFieldCount += 1
                    End Select
                    ' The buffer control copies the wrapper's field type and read-only state so
                    ' the two agree.
                    If Not .BufferControl Is Nothing Then
                        .BufferControl.draderexFieldType = .draderexFieldType
                        ReadonlyOf(.BufferControl) = .draderexReadonly
                    End If
                End With
                ' Registering here is what the removal loop at the top of the method undoes on the
                ' next rebuild.
                mAmsFormPropertyExtention.FieldsAndGridColsDictionary.Add(lAmsColumn)

                With lCol
                    Dim lRoundedMinimumWidthString As String = ""
                    Dim lExtraFormatCharsToAddToWidth As Integer = 0

                    ' UserData links the grid column back to its wrapper. The next define uses
                    ' this link to unregister the wrapper.
                    .UserData = lAmsColumn

                    ' Headings longer than 10 characters get a space after "/", "&" or "-"
                    ' whenever a non-space character follows. For example, "ORDER/SHIP-DATE"
                    ' becomes "ORDER/ SHIP- DATE", giving the word-wrapping header places to
                    ' break.
                    If lColHeading.Length > 10 Then
                        lBuilder.Clear()

                        Dim lLastWasASpace As Boolean = False
                        For Each lChar As Char In lColHeading
                            If lLastWasASpace = True AndAlso lChar <> " " Then
                                lBuilder.Append(" ")
                            End If
                            If lChar = "/" OrElse lChar = "&" OrElse lChar = "-" Then
                                lLastWasASpace = True
                            Else
                                lLastWasASpace = False
                            End If
                            lBuilder.Append(lChar)
                        Next


                        .Caption = lBuilder.ToString()
                    Else
                        .Caption = lColHeading
                    End If


                    If lParentDefaultWhenNew.Length > 0 Then
                        Dim lBackColor As Color = Color.FromName(lParentDefaultWhenNew)
                        If lBackColor.IsKnownColor Then
                            lCol.Style.BackColor = Color.FromName(lParentDefaultWhenNew)
                        End If
                    End If

                    ' Every type except B and H is stored as a string. Dates use the "MM-dd-yy"
                    ' display format and are centered; text and lookups are left-aligned, and
                    ' numbers are right-aligned.
                    Select Case lFieldType
                        Case "D"
                            .DataType = Type.GetType("System.String")
                            .Format = "MM-dd-yy"
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            If lGridInstance.mAllowsDataChanges Then
                                CType(lAmsColumn.draderexDateControl, SoltaVel.draderexTextBox).draderexDataType = SoltaVelMain.draderexDataTypes.dtMDY
                                CType(lAmsColumn.draderexDateControl, SoltaVel.draderexTextBox).draderexMaxLength = 6
                            End If
                        Case "T"
                            .DataType = Type.GetType("System.String")
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        Case "N"
                            .DataType = Type.GetType("System.String")
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

                            ' The numeric format starts as "#" repeated for the integer digits
                            ' except one, followed by a "0". For example, a length of 7 with 2
                            ' decimals gives 7 - 2 - 1 = 4, so "####0". When there are no integer
                            ' digits, the format starts empty.
                            If lMaxLength - lNumberDecimals <= 0 Then
                                lRoundedMinimumWidthString = ""
                            Else
                                lRoundedMinimumWidthString = lRoundedMinimumWidthString.PadLeft((lMaxLength - lNumberDecimals - 1), "#"c)
                                lRoundedMinimumWidthString += "0"
                            End If
                            If lIsZeroBlank = True Then
                                lAmsColumn.BlankZeros = True
                            End If
                            ' Grouping walks right to left and inserts a comma before every third
                            ' digit. Because insertions happen to the right of the current
                            ' position, earlier indexes stay valid. For example, "####0" becomes
                            ' "##,##0", and a 10-digit mask becomes "#,###,###,##0". Each comma
                            ' pass adds one width character.
                            If lParentOneClickOK = True Then 'add comma separators
                                Dim lDigitCount As Integer = 1
                                For lCharPosition As Integer = lRoundedMinimumWidthString.Length - 1 To 0 Step -1
                                    If lDigitCount > 0 AndAlso lDigitCount Mod 3 = 0 Then
                                        lRoundedMinimumWidthString = lRoundedMinimumWidthString.Insert(lCharPosition, ",")
                                        lExtraFormatCharsToAddToWidth += 1
                                    End If
                                    lDigitCount += 1
                                Next
                            End If
                            ' The "$" prefix and the "." plus one "0" per decimal each add
                            ' characters. For example, "##,##0" with 2 decimals becomes
                            ' "##,##0.00", and each addition also widens the column.
                            If lParentHasButtonOrDropdown Then  'add a $ in front to preserve num field width when blank
                                lRoundedMinimumWidthString = "$" & lRoundedMinimumWidthString
                                lExtraFormatCharsToAddToWidth += 1
                            End If

                            If lNumberDecimals > 0 Then
                                lRoundedMinimumWidthString += "."
                                lExtraFormatCharsToAddToWidth += 1
                                For Counter As Short = 0 To lNumberDecimals - 1S
                                    lRoundedMinimumWidthString += "0"
                                Next
                            End If
                            ' A "%" suffix adds one more character, and the position-5 flag adds
                            ' one width character without changing the format.
                            If lNumericValueHasDecimalPoint Then
                                lRoundedMinimumWidthString += "%"
                                lExtraFormatCharsToAddToWidth += 1
                            End If
                            If lOneClickOK Then
                                lExtraFormatCharsToAddToWidth += 1
                            End If

                            .Format = lRoundedMinimumWidthString
                            If lGridInstance.mAllowsDataChanges Then
                                Dim lDataEntryGridElement As SoltaVel.DRADEREXNumeric = CType(lAmsColumn.draderexNumericControl, SoltaVel.DRADEREXNumeric)
                                ' When sign codes are present, all signs are first disallowed, and
                                ' then P, N and Z re-enable positive, negative and zero values,
                                ' while R makes the field required. For example, "PZ  " allows
                                ' positive and zero values only. Blank codes leave the control's
                                ' defaults.
                                If lFullAlignment.Trim.Length > 0 Then
                                    lDataEntryGridElement.AllowZero = False
                                    lDataEntryGridElement.AllowLessThanZero = False
                                    lDataEntryGridElement.AllowGreaterThanZero = False
                                    For lIndex As Integer = 0 To lFullAlignment.Length - 1
                                        Dim lText As String = lFullAlignment.Substring(lIndex, 1)
                                        If lText = "P" Then
                                            lDataEntryGridElement.AllowGreaterThanZero = True
                                        ElseIf lText = "N" Then
                                            lDataEntryGridElement.AllowLessThanZero = True
                                        ElseIf lText = "Z" Then
                                            lDataEntryGridElement.AllowZero = True
                                        ElseIf lText = "R" Then
                                            lDataEntryGridElement.draderexFieldType = SoltaVelMain.draderexFieldTypes.ftRequired
                                        End If
                                    Next
                                End If

                            End If
                        Case "L"
                            .DataType = Type.GetType("System.String")
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        Case "E"
                            .DataType = Type.GetType("System.String")
                        Case "P"
                            .DataType = Type.GetType("System.String")
                        Case "B"
                            .DataType = Type.GetType("System.Boolean")
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                        Case "H"
                            .DataType = GetType(SoltaVel.Hyperlink)


                    End Select

                    ' Field 7 overrides the type-based alignment because it is applied afterwards.
                    ' "S" also lets text spill into neighbouring cells untrimmed and turns off
                    ' column dragging for the whole grid.
                    If lParentColorWhenNew.Length > 0 Then
                        Select Case lParentColorWhenNew
                            Case "L"
                                .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            Case "R"
                                .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            Case "C"
                                .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            Case "S"
                                .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                .Style.Trimming = System.Drawing.StringTrimming.None
                                lGridInstance.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
                                lGridInstance.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
                                lGridInstance.mAllowLongTextToBeTruncated = False
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                .StyleFixed.Trimming = System.Drawing.StringTrimming.None
                        End Select

                    End If
                    ' The heading alignment from field 3 is applied last, so it wins over both
                    ' earlier settings for the header cell.
                    If lColHeadingAlignment.Length > 0 Then
                        Dim lHeadingAlignValues As String = lColHeadingAlignment.ToUpper()
                        Select Case lHeadingAlignValues
                            Case "L"
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                            Case "R"
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                            Case "C"
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                            Case "S"
                                lGridInstance.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
                                lGridInstance.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
                                lGridInstance.mAllowLongTextToBeTruncated = False
                                .TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                .StyleFixed.Trimming = System.Drawing.StringTrimming.None
                        End Select
                    End If

                    ' Column editing follows the entry type, which is already forced to D when the
                    ' grid disallows editing.
                    Select Case lDataEntryFieldType
                        Case "D"
                            .AllowEditing = False
                        Case "O", "R", "P"
                            .AllowEditing = True
                    End Select

                    ' Editable columns get the keyable colors, except in multi-select grids, whose
                    ' only editable column should be the check box.
                    If .AllowEditing AndAlso Not lGridInstance.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                        .Style.BackColor = Environ.ColorBgKeyable
                        .Style.ForeColor = Environ.ColorFgKeyable
                    End If

                    ' An explicit width, counted in characters, is kept as given. Otherwise the
                    ' width is max length plus the extra format characters: for example, 7 + 3 =
                    ' 10 characters. Pixel width is that count times the font's character width,
                    ' such as 10 × 8 = 80.
                    If lColWidth > 0 Then
                        lAmsColumn.ColWidthInMServer = lColWidth 'set local ColWidth to the input data. This value is never changed.
                    Else
                        lAmsColumn.ColWidthInMServer = lMaxLength + lExtraFormatCharsToAddToWidth
                    End If

                    .Width = CType(lAmsColumn.ColWidthInMServer * lGridInstance.CrntFontInfo.CharSize.Width, Integer)
                    ' The visibility flag shows the column only for "Y"; a missing flag means
                    ' visible.
                    If Not lDateQVSASCII Is Nothing Then
                        .Visible = lDateQVSASCII = "Y"
                    Else
                        .Visible = True
                    End If

                    ' Only visible columns count toward the total width used for the auto-adjust
                    ' decision.
                    If (lCol.Visible) Then
                        lTotalMinimumColumnsWidth = CInt(lTotalMinimumColumnsWidth + lAmsColumn.ColWidthInMServer)
                    End If

                End With

                ' In a multi-select grid, the first data column must be boolean because it holds
                ' the selection check boxes. When it is not, selection rows are set to 0 after the
                ' error.
                If lColNumber = 0 Then
                    If lGridInstance.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                        If Not lFieldType = "B" Then
                            GarreFenDlg.ShowError("The Grid '" & lGridInstance.draderexName & "' is set as a MultiSelect Grid but the first column is not set as a boolean!")
                            lGridInstance.amsMaxSelectionRows = 0
                        Else
                            ' The check box column cannot be dragged away from first place. A
                            ' visible check box uses list-box style selection. A hidden one uses
                            ' cell selection with double dark-blue borders to show which rows are
                            ' selected.
                            lGridInstance.mRowSelCtlColNum = lCol.Index
                            lCol.AllowDragging = False
                            If (lCol.Visible) Then
                                lGridInstance.mMutiSelectMode = SoltaVel.draderexGrid.MutiSelectModes.MutliSelectVisableCheck
                                lGridInstance.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
                            Else
                                lGridInstance.mMutiSelectMode = SoltaVel.draderexGrid.MutiSelectModes.MultiSelectHidenCheck
                                lGridInstance.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
                                lGridInstance.Styles.Highlight.BackColor = lClr
                                lGridInstance.Styles.Highlight.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.[Double]
                                lGridInstance.Styles.Highlight.Border.Width = 1
                                lGridInstance.Styles.Highlight.Border.Color = Color.DarkBlue
                                lGridInstance.Styles.Focus.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.[Double]
                                lGridInstance.Styles.Focus.Border.Width = 2
                                lGridInstance.Styles.Focus.Border.Color = Color.DarkBlue
                            End If
                        End If
                    End If
                Else
                    ' After the first column, any editable column in a multi-select grid is
                    ' reported, sharing the message cap with the bad-number check.
                    If lGridInstance.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.MultiRowSelectViaCheckBox Then
                        If lCol.AllowEditing Then
                            If lTotalFromToFieldsThrowAway <= 3 Then                    'allow up to 3 transitions from enterable to protected columns
                                GarreFenDlg.ShowError("The Grid '" & lGridInstance.draderexName & "' is set as a MultiSelect Grid but has one or more field that allow editing!")
                            End If
                            lTotalFromToFieldsThrowAway += 1
                        End If
                    End If
                End If
            Next
            ' Frozen counts are applied only now, when the columns they refer to exist.
            lGridInstance.Cols.Frozen = lGridInstance.draderexFreezeCols
            lGridInstance.RowsFrozenSave = lGridInstance.draderexFreezeRows

            ' A single-select data-entry grid cannot also act on a single click, so it is switched
            ' to double-click only. If no column turned out enterable, add, edit and delete are
            ' all removed, making it a display grid.
            If lGridInstance.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.SingleRowSelect Then
                If lGridInstance.AllowDelete OrElse lGridInstance.mDraderexAllowAddNewRows OrElse lGridInstance.AllowEditing Then
                    If lGridInstance.draderexOneClick Then
                        GarreFenDlg.ShowError("The Grid '" & lGridInstance.draderexName & "' is set as a data entry grid but the OneClick option is not No/NoSend. Changed to double-click only grid.")
                        lGridInstance.draderexOneClick = False
                        lGridInstance.draderexDoubleClick = True
                    End If
                    If lEnterableFieldCount < 1 Then
                        lGridInstance.AllowDelete = False
                        lGridInstance.AllowEditing = False
                        lGridInstance.mDraderexAllowAddNewRows = False
                        lGridInstance.mAllowsDataChanges = False
                    End If
                End If
            End If


            ' Data-entry grids cannot sort, so any sorting setting other than the enum's zero
            ' value is turned off with a message.
            If lGridInstance.mAllowsDataChanges = True AndAlso CInt(lGridInstance.AllowSorting) <> 0 Then
                GarreFenDlg.ShowError("The Grid '" & lGridInstance.draderexName & "' is set as a data entry grid but AllowSort is also a Y. Not supported. Sorting disabled.")
                lGridInstance.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            End If
            If Not lGridInstance.mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect Then lGridInstance.draderexReadonly = False 'new interface to set grid readonly state

            ' A multi-select grid with hidden check boxes is forced to single-click only.
            If lGridInstance.mMutiSelectMode = SoltaVel.draderexGrid.MutiSelectModes.MultiSelectHidenCheck Then
                If lGridInstance.draderexDoubleClick OrElse Not lGridInstance.draderexOneClick Then
                    GarreFenDlg.ShowError("The Grid '" & lGridInstance.draderexName & "' is a multi-select, hidden check grid. Should be Single-click ONLY (Option O).")
                    lGridInstance.draderexOneClick = True
                    lGridInstance.draderexDoubleClick = False
                End If
            End If
            With lGridInstance
                ' Tab moves across cells only in grids that allow data changes. Enter never moves
                ' the cursor.
                If lGridInstance.mAllowsDataChanges Then
                    .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
                Else
                    .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.None
                End If
                .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
                .ResumeLayout(False)

                ' Row-change notification is raised only for selectable one-click grids, and never
                ' for hidden-check multi-select.
                .mNotifyOfRowChange = False
                If Not .mGridRowSelectionOption = SoltaVel.draderexGrid.GridRowSelectionOptions.NoRowSelect Then

                    If .draderexOneClick AndAlso Not .mMutiSelectMode = SoltaVel.draderexGrid.MutiSelectModes.MultiSelectHidenCheck Then
                        .mNotifyOfRowChange = True
                    End If
                End If


                ' Grids that allow adding rows get their empty add row now that the columns are
                ' final.
                If .mDraderexAllowAddNewRows Then
                    .AppendAddRow()

                End If
            End With

            ' Column sizing information is initialized only after every column has its final width
            ' and visibility.
            lGridInstance.InitializeGridColInfoForSizeing()

            ' The screen is chosen from the centre of the main form, so the working-area width
            ' reflects the monitor the form is on.
            Dim lRefPoint As Point = (New Point(CInt(mMainForm.Left + mMainForm.Width / 2), CInt(MainForm.Top + MainForm.Height / 2)))
            Dim ownerScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromPoint(lRefPoint)
            Dim lControlPercentOfScreen As Object = lGridInstance.Width / lGridInstance.Parent.Width
            Dim lScaled As Object = ownerScreen.WorkingArea.Width * lControlPercentOfScreen
            Dim lGridWidthInPixels As Integer = CInt(lTotalMinimumColumnsWidth * lGridInstance.CrntFontInfo.CharSize.Width)

            ' Select Case on a True value runs the first case whose expression is true. For
            ' example, a grid at half its parent's width on a 1920-pixel working area gives 960:
            ' auto-adjust is required under 1200 pixels of columns and recommended under 1296.
            ' Grids using 80% or more of the parent can only be recommended or not recommended.
            If lControlPercentOfScreen < 0.8 Then
                Dim UseSmallFontOnly As Boolean = True
                Select Case UseSmallFontOnly
                    Case lGridWidthInPixels < lScaled * 1.25
                        lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.Required
                    Case lGridWidthInPixels < lScaled * 1.35
                        lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.Recomended
                    Case Else
                        lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.NotRecomended
                End Select
            Else

                Dim UseNotUseSmallFont As Boolean = True

                Select Case UseNotUseSmallFont
                    Case lGridWidthInPixels < lScaled * 1.35
                        lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.Recomended
                    Case Else
                        lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.NotRecomended

                End Select
            End If

            ' Auto-adjust is switched off only when it is not recommended.
            If lGridInstance.mAutoAdjustOption = SoltaVel.draderexGrid.AutoAjustOptionEnum.NotRecomended Then
                lGridInstance.mAutoAdjustGrid = False
            Else
                lGridInstance.mAutoAdjustGrid = True
            End If

            ' Saved layout is loaded only for grids without merging, so grids with spill columns
            ' keep their defined layout.
            If lGridInstance.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.None Then
                lGridInstance.LoadGridLayoutSettings("")
            End If

            ' Headings are adjusted for an empty grid only when a header row exists.
            If lGridInstance.Rows.Fixed > 0 Then
                lGridInstance.AdjustHeadingsForEmptyGrid()
            End If

            lGridInstance.SetEndUpdate(SoltaVel.draderexGrid.UpdaterListEnum.DefineGrid)


        Catch ex As Exception


            ' The screen name is added to the error report only when the form extension exists.
            If Not mAmsFormPropertyExtention Is Nothing Then
                GarreFenDlg.ShowError("Error Defining Grid in ClientForServerProcess:DefineGrid.", ex, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("Error Defining Grid in ClientForServerProcess:DefineGrid.", ex, MenuOption)
            End If
        Finally
            If Not graphicsGrid Is Nothing Then
                graphicsGrid.Dispose()
            End If
        End Try

    End Sub

End Class
