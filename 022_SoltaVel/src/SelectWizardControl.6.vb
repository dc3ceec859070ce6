Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl

#Region " Grid Validation "

    ''' <summary>
    ''' Columns 1 to 3 must all be non-empty. For a row past the end, ColumnThatFailed is left as
    ''' the caller passed it.
    ''' </summary>
    Private Function IsRowValid(ByVal RowToValidate As Integer, ByRef ColumnThatFailed As GridCols) As Boolean
        Try
            If fgSelect.Rows.Count <= RowToValidate Then
                Return False
            End If

            ' Validate the field column.
            If fgSelect(RowToValidate, GridCols.Fields) Is Nothing OrElse fgSelect(RowToValidate, GridCols.Fields).ToString.Length = 0 Then
                ColumnThatFailed = SoltaVel.SelectWizardControl.GridCols.Fields
                Return False
            End If
            If fgSelect(RowToValidate, GridCols.Operators) Is Nothing OrElse fgSelect(RowToValidate, GridCols.Operators).ToString.Length = 0 Then
                ColumnThatFailed = SoltaVel.SelectWizardControl.GridCols.Operators
                Return False
            End If
            If fgSelect(RowToValidate, GridCols.Values) Is Nothing OrElse fgSelect(RowToValidate, GridCols.Values).ToString.Length = 0 Then
                ColumnThatFailed = SoltaVel.SelectWizardControl.GridCols.Values
                Return False
            End If
            Return True
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in IsRowValid.", ex)
        Finally
        End Try
    End Function

    Private Sub ClearRow(ByVal RowToClear As Integer)
        Try
            '  This sub will clear the contents of all the cells within a 
            '  row - and also set the cell style for the cells to the default
            '  cell style - It also clears the error messages of the row's
            '  gridrowex object...
            If mRowWithError = RowToClear Then mRowWithError = -1

            fgSelect(RowToClear, GridCols.Fields) = Nothing
            fgSelect(RowToClear, GridCols.Operators) = Nothing
            fgSelect(RowToClear, GridCols.Values) = Nothing

            fgSelect.SetCellStyle(RowToClear, GridCols.Fields, Me.mColFieldsStyle)
            fgSelect.SetCellStyle(RowToClear, GridCols.Operators, Me.mColOperatorsStyle)
            fgSelect.SetCellStyle(RowToClear, GridCols.Values, Me.mColValuesStyle)

            ' Every data row is expected to carry a GridRowEx in UserData; without one this cast
            ' throws and the error dialog is shown.
            CType(CType(fgSelect.Rows(RowToClear), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx).ClearErrors()

            ' Update the label.
            UpdateSelectLabel()
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ClearRow.", ex)
        Finally
        End Try
    End Sub

    Private Sub SetDirtyRow(ByVal row As Integer)
        Try
            ' BeforeRowColChange validates only rows whose GridRowEx is dirty; the control-level
            ' flag backs the IsDirty property.
            CType(CType(fgSelect.Rows(row), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx).IsDirty = True
            mIsDirty = True
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SetDirtyRow.", ex)
        Finally
        End Try
    End Sub

    Private Sub fgSelect_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgSelect.AfterEdit
        Try
            ' Get reference to the GridRowEx object contained in the UserData property of the row collection.
            Dim gr As GridRowEx = CType(CType(fgSelect.Rows(e.Row), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx)
            ' Rows without a GridRowEx carry no dirty or error state and are not validated.
            If gr Is Nothing Then Exit Sub

            ' Reset before validating so the error row reflects only this edit; ValidateCell sets
            ' it again on failure.
            mRowWithError = -1
            ValidateCell(e.Row, e.Col, gr)
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in fgSelect_AfterEdit.", ex)
        Finally
        End Try
    End Sub

    Private Sub fgSelect_BeforeRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgSelect.BeforeRowColChange
        Dim ColumnWithError As GridCols
        Try
            If Me.mProgrammaticChange Then Exit Sub
            '  When the row changes (ie the user goes to the next row in the grid) - check to 
            '  see if the row is incomplete - that is, this row needs an entry in all three
            '  grid columns - this is the validation for the PRIOR ROW - because the user is 
            '  leaving it...

            Dim gr As GridRowEx = CType(CType(fgSelect.Rows(e.OldRange.r1), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx)
            ' Rows without a GridRowEx carry no dirty or error state and are not validated.
            If gr Is Nothing Then Exit Sub

            ' Cleared first so that only failures from this move set a row in error.
            mRowWithError = -1
            If gr.IsDirty Then
                ' Same row means only the column changed, so only the cell being left is checked.
                ' A row change checks the whole row.
                If e.OldRange.r1 = e.NewRange.r1 Then
                    ValidateCell(e.OldRange.r1, e.OldRange.c1, gr)
                Else
                    If Not IsRowEmpty(e.OldRange.r1) Then
                        ' If this row has only PART of the information - that is, the row is 
                        ' either missing a field - or an operator - or a value, then we do 
                        ' NOT want the user to leave the row...

                        If (fgSelect.GetData(e.OldRange.r1, GridCols.Fields) Is Nothing OrElse fgSelect.GetData(e.OldRange.r1, GridCols.Fields).ToString.Length = 0) And (fgSelect.GetData(e.OldRange.r1, GridCols.Values) Is Nothing OrElse fgSelect.GetData(e.OldRange.r1, GridCols.Values).ToString.Length = 0) Then

                            ' If both the field and the value are empty - clear that row - 
                            ' then allow the user to move on...
                            ClearRow(e.OldRange.r1)

                        Else
                            ' A complete row is also checked against the rest of the grid, and the
                            ' label is refreshed only if that passes.
                            If Me.IsRowValid(e.OldRange.r1, ColumnWithError) Then
                                If ValidateGridRows() = False Then
                                    e.Cancel = True
                                    Beep()
                                    Exit Sub
                                End If

                                UpdateSelectLabel()
                            Else
                                ' ColumnWithError keeps the default 0 when IsRowValid fails
                                ' without naming a column, and then no cell is highlighted. The
                                ' GridCols value doubles as the column index.
                                If ColumnWithError > 0 Then
                                    ' Highlight the column cell that is empty in red...
                                    fgSelect.SetCellStyle(e.OldRange.r1, ColumnWithError, "Error")
                                End If
                                UpdateStatus("Field, Operator, and Values must be filled in for the row.")
                                e.Cancel = True
                                Beep()
                                Exit Sub
                            End If
                        End If
                    Else
                        ' If both the field and the operator are empty, then we are going
                        ' to assume that the user wants to leave the row empty, and not
                        ' fill it in - so we want to allow them to move off the row, as
                        ' long as all the cells in the row are empty too.  All the 
                        ' IsRowEmpty function checks for is if the field and operator have
                        ' values - which, in the 'Else' portion of this statement, we 
                        ' already KNOW they don't...  So, if the user has attempted to
                        ' enter a value in the row - just give them an empty value - 
                        ' without displaying any type of error or informational message.

                        ClearRow(e.OldRange.r1)
                        ' 1/15/2013 - clear the dirty flag if it's set...
                        gr.IsDirty = False
                    End If
                End If
            End If

        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in fgSelect_BeforeRowColChange.", ex)
        Finally
        End Try
    End Sub

    Private Function ValidateCell(ByVal row As Integer, ByVal col As Integer, ByVal gr As GridRowEx) As Boolean
        Dim drs() As DataRow
        Dim TablePrefix As String
        Dim VerificationText As String
        Dim [Operator] As String
        Dim Value As String

        Try
            ' An empty edited cell returns False without touching styles or dirty flags.
            If fgSelect(row, col) Is Nothing OrElse fgSelect(row, col).ToString.Trim.Length = 0 Then
                Exit Function
            End If

            ' Fewer than three trimmed characters is rejected before the prefix lookup below, so a
            ' one- or two-letter entry cannot match a broad set of fields.
            If fgSelect(row, GridCols.Fields) Is Nothing OrElse fgSelect(row, GridCols.Fields).ToString.Trim.Length < 3 Then
                fgSelect.SetCellStyle(row, GridCols.Fields, "Error")
                mRowWithError = row
                UpdateStatus("A valid Field is required")
                gr.FieldHasError = True
                Return False
            End If

            ' Matches rows for the dataset id in column 4 whose FieldId starts with the typed
            ' text, e.g. "CUS" matches every FieldId beginning with CUS. Only the first returned
            ' row supplies the table prefix, lookup flag and data type.
            drs = mdsDataDictionary.Tables("DataDict").Select("DSetId='" & fgSelect(row, GridCols.DataSets) & "' and FieldId Like '" & fgSelect(row, GridCols.Fields).ToString.Replace("'", "''") & "%'")

            If Not IsNothing(drs) AndAlso drs.Length > 0 Then
                ' Look up the table prefix.
                TablePrefix = drs(0).Item("TblId").ToString
                VerificationText = drs(0).Item("LookupFlag").ToString

                ' An empty TblId falls back to the LookupFlag: CUST gives CUS, PART gives PRT, and
                ' any other flag leaves the prefix empty.
                If TablePrefix.Trim.Length = 0 Then
                    Select Case VerificationText
                        Case "CUST"
                            TablePrefix = "CUS"
                        Case "PART"
                            TablePrefix = "PRT"
                    End Select
                End If

                ' The lookup flag is only used to choose the prefix; ValidateValues never receives
                ' it.
                VerificationText = String.Empty
            End If

            Select Case col
                Case GridCols.Fields
                    ' Only a dirty field is looked up again, and ValidateField replaces the typed
                    ' text with the dictionary FieldId.
                    If gr.FieldIsDirty Then
                        drs = ValidateField(fgSelect(row, col).ToString.Trim)

                        If Not drs Is Nothing Then
                            fgSelect(row, GridCols.Fields) = drs(0).Item("FieldId")
                            ' Column 4 keeps the dataset id of the matched field; the dictionary
                            ' lookup above reads it on later validations of this row.
                            fgSelect(row, GridCols.DataSets) = drs(0).Item("DsetId")

                            gr.FieldIsDirty = False
                            gr.FieldHasError = False
                            fgSelect.SetCellStyle(row, col, mColFieldsStyle)
                            UpdateStatus("OK")
                        Else
                            fgSelect.SetCellStyle(row, GridCols.Fields, "Error")
                            mRowWithError = row
                            UpdateStatus("Field Unknown")
                            gr.FieldHasError = True
                            Return False
                        End If
                    Else
                        UpdateStatus("OK")
                    End If

                Case GridCols.Operators
                    If gr.OperatorIsDirty Then
                        If Not ValidateOperator(row) Then
                            mRowWithError = row
                            UpdateStatus("Invalid Operator")
                            Return False
                        End If

                        gr.OperatorIsDirty = False
                        ' A valid operator also clears the row's FieldHasError flag.
                        gr.FieldHasError = False
                        fgSelect.SetCellStyle(row, col, mColOperatorsStyle)
                        UpdateStatus("OK")
                    Else
                        UpdateStatus("OK")
                    End If

                Case GridCols.Values
                    If gr.ValuesIsDirty Then
                        ' A value cannot be checked without an operator; the Values cell gets the
                        ' error style because that is the cell being edited.
                        If fgSelect(row, GridCols.Operators) Is Nothing OrElse fgSelect(row, GridCols.Operators).ToString.Length = 0 Then
                            mRowWithError = row
                            fgSelect.SetCellStyle(row, GridCols.Values, "Error")
                            UpdateStatus("An Operator is required.")
                            Return False
                        End If

                        [Operator] = TranslateOperator(fgSelect(row, GridCols.Operators).ToString.Trim)
                        Value = fgSelect(row, GridCols.Values).ToString

                        ' 3/21/2013 - allow the user to enter "nothing" in the value field
                        ' (set the operator as a "=") - by leaving the Value field blank - and 
                        ' avoids having to enter in a non-existent value in order to check for 
                        ' empty fields...

                        If Not [Operator] Is Nothing Then
                            ' With "<" or ">" the value is accepted without ValidateValues; every
                            ' other operator, including a Nothing translation, goes through it.
                            If Not [Operator] = "<" And Not [Operator] = ">" Then
                                If drs Is Nothing OrElse drs.Length = 0 Then
                                    mRowWithError = row
                                    fgSelect.SetCellStyle(row, GridCols.Values, "Error")
                                    UpdateStatus("Field Unknown")
                                    Return False
                                ElseIf Not ValidateValues(TablePrefix, VerificationText, Value, fgSelect(row, GridCols.Fields), fgSelect(row, GridCols.Operators), drs(0).Item("DataType")) Then
                                    mRowWithError = row
                                    fgSelect.SetCellStyle(row, GridCols.Values, "Error")
                                    UpdateStatus(Value)
                                    Return False
                                Else
                                    gr.ValuesIsDirty = False
                                    gr.FieldHasError = False
                                    fgSelect.SetCellStyle(row, col, mColValuesStyle)
                                    UpdateStatus("OK")
                                End If
                            Else
                                gr.ValuesIsDirty = False
                                gr.FieldHasError = False
                                fgSelect.SetCellStyle(row, col, mColValuesStyle)
                                UpdateStatus("OK")
                            End If
                        Else
                            If drs Is Nothing OrElse drs.Length = 0 Then
                                mRowWithError = row
                                fgSelect.SetCellStyle(row, GridCols.Values, "Error")
                                UpdateStatus("Field Unknown")
                                Return False
                            ElseIf Not ValidateValues(TablePrefix, VerificationText, Value, fgSelect(row, GridCols.Fields), fgSelect(row, GridCols.Operators), drs(0).Item("DataType")) Then
                                mRowWithError = row
                                fgSelect.SetCellStyle(row, GridCols.Values, "Error")
                                UpdateStatus(Value)
                                Return False
                            Else
                                gr.ValuesIsDirty = False
                                gr.FieldHasError = False
                                fgSelect.SetCellStyle(row, col, mColValuesStyle)
                                UpdateStatus("OK")
                            End If
                        End If
                    Else
                        UpdateStatus("OK")
                    End If

            End Select

            ' Columns outside 1 to 3 fall through the Select and return True.
            Return True

        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ValidateCell.", ex)
        Finally
        End Try
    End Function

    Private Sub C1FlexGrid1_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgSelect.CellButtonClick
        Dim drs() As DataRow
        Dim gr As GridRowEx

        Try
            gr = CType(CType(fgSelect.Rows(e.Row), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx)

            ' Do not let the user choose another cell if there is an error in this one.
            If mRowWithError > -1 Then
                If mRowWithError <> e.Row Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Recorded for the popups, which receive this control through SWF.
            mCrntGridRow = e.Row

            ' What column was clicked?
            Select Case e.Col

                Case GridCols.Fields
                    ' Instantiate the fields control.
                    mFields = New SelectWizardFieldsControl
                    mFields.SWF = Me
                    ' Disable the panel before adding the popup: EnableDisableControls only
                    ' reaches controls already in Me.Controls, so the popup added afterwards stays
                    ' enabled while the grid and buttons are locked.
                    EnableDisableControls(False)
                    fgSelect.Row = e.Row

                    mFields.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                    ' We only allow one instance of the fields control
                    RemoveHandler mFields.Hiding, AddressOf ValuesOrFieldsClosed
                    AddHandler mFields.Hiding, AddressOf ValuesOrFieldsClosed

                    Me.Controls.Add(mFields)
                    ' Centers the popup, e.g. a 600 wide panel and a 400 wide popup give Left =
                    ' 100.
                    mFields.Left = (Me.Width - mFields.Width) \ 2
                    mFields.Top = (Me.Height - mFields.Height) \ 2
                    mFields.BringToFront()
                    mFields.Show()
                    mFields.Focus()

                Case GridCols.Values
                    ' When the Value column gets a button click, an opportunity to view digital
                    ' assets is given. It's the intention to get the values from the appropriate
                    ' table and display them.

                    ' Has a field been selected?
                    If fgSelect(e.Row, GridCols.Fields) Is Nothing Then Exit Sub

                    ' Look up the table prefix.
                    drs = mdsDataDictionary.Tables("DataDict").Select("FieldId='" & fgSelect(Me.mCrntGridRow, GridCols.Fields).ToString.Replace("'", "''") & "'", "DataSetSeq")

                    If Not drs Is Nothing AndAlso drs.Length > 0 Then
                        If drs(0).Item("LookupFlag").ToString.Trim.Length = 0 And drs(0).Item("TblId").ToString.Trim.Length = 0 Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("There are no values to lookup for this field. Type in the values you'd like to use.", "No Lookup Available", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    Else
                        DevExpress.XtraEditors.XtraMessageBox.Show("Field name'" & fgSelect(Me.mCrntGridRow, GridCols.Fields) & "' not found in data dictionary!", "Invalid Field", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Has a field AND an operator been selected?
                    If fgSelect(e.Row, GridCols.Fields) Is Nothing Or fgSelect(e.Row, GridCols.Operators) Is Nothing Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("You must choose a Field and Operator before you can choose the Values.", "Required Field & Operator", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    If fgSelect(e.Row, GridCols.Fields).ToString.Length = 0 Or fgSelect(e.Row, GridCols.Operators).ToString.Length = 0 Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("You must choose a Field and Operator before you can choose the Values.", "Required Field & Operator", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Only TblId opens the values popup. A field with a LookupFlag but an empty
                    ' TblId passes the check above and then ends at "No values found", unlike
                    ' ValidateCell, which maps CUST and PART to a prefix.
                    If Not drs(0).Item("TblId") Is Nothing AndAlso drs(0).Item("TblId").Length > 0 Then
                        Me.mValues = New SelectWizardValuesControl
                        Me.mValues.SWF = Me
                        Me.mValues.TblId = CType(drs(0).Item("TblId"), String)

                        fgSelect.Row = e.Row
                        Me.EnableDisableControls(False)

                        Me.mValues.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                        '   We only allow one instance of the select values
                        RemoveHandler mValues.Hiding, AddressOf ValuesOrFieldsClosed
                        AddHandler mValues.Hiding, AddressOf ValuesOrFieldsClosed


                        Me.Controls.Add(Me.mValues)
                        Me.mValues.Left = (Me.Width - Me.mValues.Width) \ 2
                        Me.mValues.Top = (Me.Height - Me.mValues.Height) \ 2
                        Me.mValues.BringToFront()
                        Me.mValues.Show()
                        Me.mValues.Focus()
                    Else
                        DevExpress.XtraEditors.XtraMessageBox.Show("No values found for '" & fgSelect(Me.mCrntGridRow, GridCols.Fields) & "'.", "No Lookups", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
            End Select

        Catch ex As System.Exception
            ' Controls may already be disabled when the exception occurs, so they are re-enabled
            ' before the dialog.
            EnableDisableControls(True)
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in C1FlexGrid1_CellButtonClick.", ex)
        Finally
            ' Runs on every Exit Sub inside the Try too, so the wait cursor is always reset.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub EnableDisableControls(ByVal Enabled As Boolean)
        ' Enables or disables all controls on the Select panel.
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim ctrl As System.Windows.Forms.Control
            For Each ctrl In Me.Controls
                ctrl.Enabled = Enabled
            Next
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in EnableDisableControls.", ex)
        Finally
            ' Always sets the Default cursor, which also ends a caller's wait cursor early.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub ValuesOrFieldsClosed(ByVal Cancelled As Boolean)
        ' Make sure the controls on the Select panel are enabled - done when the 
        ' fields- or values- popup is closed.
        EnableDisableControls(True)
        fgSelect.Focus()

        ' A cancelled popup leaves the label as it was.
        If Cancelled = False Then
            UpdateSelectLabel()
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Styles are reset before flags; ClearDirtyFlags clears row errors again along with the
        ' dirty flags.
        ClearGridErrors()
        '  Clear all the dirty flags when you are 
        '  closing - cancel but without any other changes...
        ClearDirtyFlags()
        Me.Hide()
        Return
    End Sub

    Private Sub ClearGridErrors()
        Dim r As Integer, c As Integer
        Dim s As C1.Win.C1FlexGrid.CellStyle
        Dim gr As GridRowEx

        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Starts at 1, so row 0 and column 0 are not touched.
            For r = 1 To fgSelect.Rows.Count - 1

                gr = CType(CType(fgSelect.Rows(r), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx)

                If Not gr Is Nothing Then
                    gr.ClearErrors()
                End If

                ' Reset the style of all the columns with error styles.
                For c = 1 To fgSelect.Cols.Count - 1

                    ' Empty cells without a style of their own are skipped.
                    If fgSelect(r, c) Is Nothing AndAlso fgSelect.GetCellStyle(r, c) Is Nothing Then
                        Continue For
                    End If

                    s = fgSelect.GetCellStyle(r, c)

                    ' Only the named styles "Error" and "OverFlow" are reset; columns other than
                    ' the three GridCols keep their style.
                    If Not s Is Nothing AndAlso (s.Name = "Error" Or s.Name = "OverFlow") Then
                        Select Case c
                            Case GridCols.Fields
                                fgSelect.SetCellStyle(r, c, mColFieldsStyle)
                            Case GridCols.Operators
                                fgSelect.SetCellStyle(r, c, mColOperatorsStyle)
                            Case GridCols.Values
                                fgSelect.SetCellStyle(r, c, mColValuesStyle)
                        End Select
                    End If

                Next c

            Next r

        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ClearGridErrors.", ex)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub ClearDirtyFlags()
        Dim r As Integer
        Dim gr As GridRowEx

        Try
            For r = 1 To fgSelect.Rows.Count - 1
                gr = CType(CType(fgSelect.Rows(r), C1.Win.C1FlexGrid.RowCol).UserData, GridRowEx)

                If Not gr Is Nothing Then
                    gr.ClearErrors()
                    gr.ClearDirtyFlags()
                End If
            Next
        Catch ex As System.Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in ClearDirtyFlags.", ex)
        End Try
    End Sub
#End Region

    Public Property IsDirty() As Boolean Implements iWizardControl.IsDirty
        Get
            ' Set by SetDirtyRow; the per-row flags on GridRowEx are kept separately.
            Return mIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mIsDirty = Value
        End Set
    End Property

End Class
