Option Explicit On
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl

#Region " Members "

    'this will contain the row number (in the FlexGrid) of the 1st row when validating.
    'it will have errors

#End Region

#Region " Component Designer Generated Code "

#End Region

#Region " Public Interface Implementations "

#Region " Validation "

    Public Function ValidateGridRows() As Boolean
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Commit the cell still being edited (False means keep the edit, not cancel it), so
            ' the value being typed is included in the checks below.
            fgSelect.FinishEditing(False)

            UpdateStatus("Verifying")

            Dim bValid As Boolean = True
            ' Earlier error styling is cleared first, so only the problems found in this pass stay
            ' highlighted.
            ClearGridErrors()
            Dim vals As DataRow()
            Dim iRow As Integer
            Dim ErrorCol As SelectWizardControl.GridCols
            Dim SelectRow As SelectWizardControl.GridRowEx
            mRowWithError = -1
            Dim sOp As String
            Dim strLookupFlag As String
            Dim sTblId As String

            'this is a grid, the first row is the header. We don't validate that row.
            For iRow = 1 To fgSelect.Rows.Count - 1
                'don't validate if it's not a SelectRow and it hasn't been modified.
                If TypeOf fgSelect.Rows(iRow).UserData Is SelectWizardControl.GridRowEx Then
                    SelectRow = DirectCast(fgSelect.Rows(iRow).UserData, SelectWizardControl.GridRowEx)

                    ' Rows that are not dirty keep the result of their last check and are skipped.
                    If SelectRow.IsDirty Then
                        ' When this fails, ErrorCol names the column to mark, and a value of -1
                        ' means no cell is styled.
                        If IsRowValid(iRow, ErrorCol) Then
                            ''nor if it is incomplete
                            If fgSelect(iRow, GridCols.Fields).ToString.Trim.Length >= 3 Then
                                Dim bValidSoFar As Boolean = bValid
                                bValid = True
                                'not only is it a valid row, need to check actual extended Format, Amount Types, validity of the fields entered etc.

                                vals = mdsDataDictionary.Tables("DataDict").Select("DSetId='" & fgSelect(iRow, GridCols.DataSets) & "' and FieldId Like '" & fgSelect(iRow, GridCols.Fields).ToString.Replace("'", "''") & "%'")

                                ' Only the first row is used, out of possibly several matches on
                                ' the DSetId and the FieldId prefix. No sort order is given, so
                                ' which one wins depends on the table's order.
                                If Not IsNothing(vals) AndAlso vals.Length > 0 Then
                                    sTblId = vals(0).Item("TblId").ToString

                                    strLookupFlag = vals(0).Item("LookupFlag").ToString

                                    ' A blank TblId falls back to the lookup flag: CUST uses the
                                    ' CUS table and PART uses the PRT table. Any other flag leaves
                                    ' it blank.
                                    If sTblId.Trim.Length = 0 Then
                                        Select Case strLookupFlag
                                            Case "CUST"
                                                sTblId = "CUS"
                                            Case "PART"
                                                sTblId = "PRT"
                                        End Select
                                    End If

                                    ' Because the flag is cleared, ValidateValues never takes its
                                    ' data-dictionary description branch from here. Values are
                                    ' checked only against the TblId table, or not at all when
                                    ' TblId is blank.
                                    strLookupFlag = String.Empty

                                    sOp = TranslateOperator(fgSelect(iRow, GridCols.Operators).ToString.Trim)
                                    If Array.IndexOf(mOperators, sOp) = -1 Then  'for some very odd reason, browsing and modifing things slightly messes this up...
                                        fgSelect.SetCellStyle(iRow, GridCols.Operators, "Error")  'style cell with error
                                        UpdateStatus("Operator Unknown")
                                        SelectRow.OperatorHasError = True
                                        bValid = False
                                    End If

                                    ' A missing value cell is an error whatever the operator is.
                                    If Not fgSelect(iRow, GridCols.Values) Is Nothing Then
                                        Dim strTemp As String = fgSelect(iRow, GridCols.Values).ToString

                                        ' Only =, <>, ~ and | look values up in the tables. Other
                                        ' operators get only the wildcard check below.
                                        If sOp = "=" Or sOp = "<>" Then
                                            If fgSelect(iRow, GridCols.Values).ToString = "*" And sOp <> "=" Then
                                                fgSelect.SetCellStyle(iRow, GridCols.Values, "Error") 'style cell with error
                                                UpdateStatus("Values can only contain the * wildcard when the operator is set to equals.")
                                                SelectRow.ValuesHasError = True
                                                bValid = False
                                            Else
                                                ' strTemp is passed ByRef and comes back holding the
                                                ' reason for the failure, which is then shown as the
                                                ' status.
                                                If Not ValidateValues(sTblId, strLookupFlag, strTemp, CStr(fgSelect(iRow, GridCols.Fields)), sOp, CStr(vals(0)("DataType"))) Then
                                                    fgSelect.SetCellStyle(iRow, GridCols.Values, "Error") 'style cell with error
                                                    UpdateStatus(strTemp)
                                                    SelectRow.ValuesHasError = True
                                                    bValid = False
                                                End If
                                            End If
                                        End If

                                        ' For <> with "*" this repeats the check above, so the row
                                        ' is marked twice and this message is the one left in the
                                        ' status.
                                        If sOp <> "=" And fgSelect(iRow, GridCols.Values).ToString = "*" Then
                                            fgSelect.SetCellStyle(iRow, GridCols.Values, "Error") 'style cell with error
                                            UpdateStatus("Wildcard * can only be used when operator is equals.")
                                            SelectRow.ValuesHasError = True
                                            bValid = False
                                        End If

                                        If sOp = "~" Or _
                                            sOp = "|" Then

                                            If Not ValidateValues(sTblId, strLookupFlag, strTemp, CStr(fgSelect(iRow, GridCols.Fields)), sOp, CStr(vals(0)("DataType"))) Then
                                                fgSelect.SetCellStyle(iRow, GridCols.Values, "Error") 'style cell with error
                                                UpdateStatus(strTemp)
                                                SelectRow.ValuesHasError = True
                                                bValid = False
                                            End If

                                        End If
                                    Else
                                        'all other operators should have values
                                        fgSelect.SetCellStyle(iRow, GridCols.Values, "Error")  'style cell with error
                                        UpdateStatus("Values don't match")
                                        SelectRow.ValuesHasError = True
                                        bValid = False
                                    End If
                                Else
                                    fgSelect.SetCellStyle(iRow, GridCols.Fields, "Error") 'style cell with error
                                    UpdateStatus("Field doesn't match")
                                    SelectRow.FieldHasError = True
                                    bValid = False
                                End If

                                ' bValid holds only this row's result here. The result of the
                                ' earlier rows is combined back in afterwards.
                                If bValid Then
                                    SelectRow.IsDirty = False
                                    SelectRow.ClearErrors()
                                    SelectRow.ClearDirtyFlags()
                                End If
                                bValid = bValid And bValidSoFar
                            End If
                        Else
                            'this wasn't a row that was (incomplete) or (valid and complete) so it was an invalid row
                            bValid = False
                            ' This is overwritten on each failing row, so it ends up holding the
                            ' last such row. Value and operator errors do not set it.
                            mRowWithError = iRow 'just record the row that the error occured on...

                            If ErrorCol > -1 Then
                                fgSelect.SetCellStyle(iRow, ErrorCol, "Error") 'style cell with error
                                SelectRow.FieldHasError = True
                                UpdateStatus("Required")
                            End If
                        End If
                    End If
                End If
            Next
            Return bValid
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateSelection.", ex)
            Return False
        Finally
            Me.Cursor = Cursors.Default

            ' "Ok" is shown only if no error message has replaced "Verifying".
            If lblStatus.Text = "Verifying" Then
                UpdateStatus("Ok")
            End If
        End Try
    End Function

    'returns true if valid. if invalid, we alter the datarow!
    Private Function ValidateField(ByVal FieldId As String) As DataRow()
        Try
            ' Sorted by DataSetSeq with no DSetId filter. Returns Nothing when there is no match,
            ' and also after a reported exception.
            Dim Vals() As DataRow = mdsDataDictionary.Tables("DataDict").Select("FieldId Like '" & FieldId.Replace("'", "''") & "%'", "DataSetSeq")
            If Not Vals Is Nothing AndAlso Vals.Length > 0 Then
                Return Vals
            Else
                Return Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateField.", ex)
        Finally
        End Try
    End Function
    Private Function ValidateField(ByVal row As Integer) As Boolean
        Try
            Dim sLkup As String
            Dim sTblId As String

            ' No DSetId filter here, unlike ValidateGridRows, so a prefix matching in any dataset
            ' passes. After a reported exception the function returns False by default.
            Dim Vals() As DataRow = mdsDataDictionary.Tables("DataDict").Select("FieldId Like '" & fgSelect(row, GridCols.Fields) & "%'", "DataSetSeq")
            If Not IsNothing(Vals) AndAlso Vals.Length > 0 Then

                sTblId = Vals(0).Item("TblId").ToString
                sLkup = Vals(0).Item("LookupFlag").ToString

                If sTblId.Trim.Length = 0 Then
                    Select Case sLkup
                        Case "CUST"
                            sTblId = "CUS"
                        Case "PART"
                            sTblId = "PRT"
                    End Select
                End If
                Return True
            Else
                fgSelect.SetCellStyle(row, GridCols.Fields, "Error") 'style cell with error
                UpdateStatus("Field unknown")
                Return False
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateFields.", ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' After a reported exception this returns False by default.
    ''' </summary>
    Private Function ValidateOperator(ByVal row As Integer) As Boolean 'validates    and returns true if operator okay
        Try
            Dim sOp As String = TranslateOperator(fgSelect(row, GridCols.Operators).ToString.Trim)
            If Array.IndexOf(mOperators, sOp) = -1 Then
                fgSelect.SetCellStyle(row, GridCols.Operators, "Error") 'style cell with error
                UpdateStatus("Operator Unknown")
                DirectCast(fgSelect.Rows(row).UserData, SelectWizardControl.GridRowEx).OperatorHasError = True
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateOperator.", ex)
        Finally
        End Try
    End Function

    Private Function ValidateValues(ByVal TblId As String, ByVal LookupFlag As String, ByRef TextToValidate As String, ByVal Field As String, ByVal Op As String, ByVal DataType As String) As Boolean

        Try
            Dim sort As String
            Dim TblName As String
            ' There is nothing to check when no table and no lookup flag are given, or when the
            ' text is empty.
            If (TblId.Length = 0 And LookupFlag.Length = 0) Or TextToValidate.Length = 0 Then Return True
            Select Case LookupFlag
                Case "CUST"
                    mTblId = "CUS"
                Case "PART"
                    mTblId = "PRT"
            End Select

            ' TblName is set only when a lookup flag is present, and it is read only in that
            ' branch further down.
            If LookupFlag.Length > 0 Then
                'this to get  from Data Dictionary  DescFieldId not Value
                TblName = GetTableNameFromSelectStatement(sort)
            End If

            Dim CurrentBt As BulkTable
            Dim CurrentCt As CentralTable

            ' Only the table for the current lookup type is fetched. The later Select Case on the
            ' same value reads the matching one, and a table that is not found accepts every
            ' value.
            Select Case Me.mLookupType

                Case Is = LookupType.BulkTables
                    CurrentBt = mBT.GetBulkTable(TblId, mdsBulkTables)
                    If CurrentBt Is Nothing Then Return True

                Case Is = LookupType.CentralTables
                    CurrentCt = mCT.GetCentralTable(TblId, mdsCentralTables)
                    If CurrentCt Is Nothing Then Return True

            End Select

            Dim vals() As DataRow
            Dim sLookupField As String
            Dim sDescriptionField As String

            'the values can be multiple values seperated by , and #; characters
            'to validate, split the values entered into individual value and validate each one
            Dim aVals() As String = GetValues(TextToValidate)
            Dim iCurrentVal As Integer
            Dim strCurrentVal As String
            Dim bIsNumeric As Boolean

            For iCurrentVal = 0 To aVals.Length - 1
                bIsNumeric = False
                'make sure field is of a valid length - lookup table dependent
                strCurrentVal = aVals(iCurrentVal).Replace("""", "")
                ' Empty entries, such as the one between two adjacent separators, are skipped.
                If strCurrentVal.Trim.Length > 0 Then

                    ' A lone "?" opens the value lookup and fails the check with an explanation,
                    ' so the row stays dirty until it is checked again.
                    If strCurrentVal.Trim = "?" Then
                        Dim azt As amsSelectWizardTextBox

                        azt = DirectCast(Me.AssistorTextBox, amsSelectWizardTextBox)
                        azt.ShowWhichLookup = amsSelectWizardTextBox.ShowLookup.SelectValues

                        TextToValidate = "Using Select Wizard for ? lookup."
                        azt.ShowAssistorControl()
                        Return False

                    Else
                        Select Case mLookupType

                            Case Is = LookupType.CentralTables
                                ' The length is measured before trimming. Example: with ValsLen
                                ' 10, an 11-character value fails, and the first such value stops
                                ' the loop.
                                If strCurrentVal.Length > CurrentCt.ValsLen Then
                                    TextToValidate = "Length is too long for value '" & strCurrentVal & "'. Max length is '" & CurrentCt.ValsLen & "'. Field: '" & Field & "'."
                                    Return False 'we still skip
                                End If
                            Case Is = LookupType.BulkTables
                                If strCurrentVal.Length > CurrentBt.ValsLen Then
                                    TextToValidate = "Length is too long for value '" & strCurrentVal & "'. Max length is '" & CurrentBt.ValsLen & "'. Field: '" & Field & "'."
                                    Return False 'we still skip
                                End If
                        End Select
                    End If

                    If Op <> ">" And _
                        Op <> "<" Then ' skipping this b/c value is a date entry not a drill down operator or code

                        ' ContainsWildCard treats both * and ? anywhere in the value as a
                        ' wildcard.
                        If Not ContainsWildCard(strCurrentVal) Then 'dont need to validate any further if it contains wildcard, unless it is supposed to be a number - continue

                            If LookupFlag.Length > 0 Then

                                ' If the named table is missing, nothing is compared and the value
                                ' passes.
                                If mdsDataDictionary.Tables.Contains(TblName) Then
                                    'filter the current table for the given values
                                    sLookupField = mdsDataDictionary.Tables(TblName).Columns(0).ColumnName
                                    sDescriptionField = mdsDataDictionary.Tables(TblName).Columns(1).ColumnName
                                    vals = mdsDataDictionary.Tables(TblName).Select(sLookupField & "='" & strCurrentVal.Trim & "'")
                                Else
                                    'shouldn't happen (what table was it referring to?)
                                End If
                            Else

                                ' D values get no format check. N, S, M, X, Y and Z must pass
                                ' IsNumeric and set bIsNumeric, which turns on the leading-zero
                                ' fallback below.
                                Select Case DataType
                                    Case DataTypes.D.ToString

                                    Case DataTypes.N.ToString, DataTypes.S.ToString
                                        bIsNumeric = True
                                        If Not IsNumeric(strCurrentVal) Then
                                            TextToValidate = "Only Numeric values allowed '" & strCurrentVal & "' for Field '" & Field & "'."
                                            Return False
                                        End If

                                    Case DataTypes.M.ToString, _
                                        DataTypes.X.ToString, _
                                        DataTypes.Y.ToString, _
                                        DataTypes.Z.ToString
                                        bIsNumeric = True
                                        If Not IsNumeric(strCurrentVal) Then
                                            TextToValidate = "Only Numeric values allowed '" & strCurrentVal & "' for Field '" & Field & "'."
                                            Return False
                                        End If

                                End Select

                                Select Case mLookupType
                                    Case Is = LookupType.CentralTables

                                        If Op = "~" Then
                                            ' ~ matches arguments containing the value and |
                                            ' matches arguments not containing it. Either passes
                                            ' when at least one row matches.
                                            vals = mdsCentralTables.Tables(TblId).Select("TblArg like'%" & strCurrentVal.Trim.Replace("'", "''") & "%'")
                                        ElseIf Op = "|" Then
                                            vals = mdsCentralTables.Tables(TblId).Select("TblArg not like'%" & strCurrentVal.Trim.Replace("'", "''") & "%'")
                                        Else
                                            vals = mdsCentralTables.Tables(TblId).Select("TblArg='" & strCurrentVal.Trim.Replace("'", "''") & "'")
                                        End If


                                        If vals Is Nothing OrElse vals.Length = 0 Then
                                            'invalid values entered......but we could be dealing with ValsLen of 10 and customer numbers with 0s compressed, so 
                                            'example with CorpAccts of 9 digits which happens to be all numeric, numbers would be
                                            '000000001 and value entered could be 1 or 00000001. Table argument data comes in as 1, 
                                            ' so what user enters will pass through the previous validation as being ok, ValsLen is 10 so value entered is less
                                            ' cross check to see if value entered is numeric 

                                            If bIsNumeric = True And IsNumeric(strCurrentVal) Then
                                                'if is numeric, get all records for kcus and check if it is equal to any values entered, account for leftpadding with zeros.
                                                'if it zero filled( this has to be less than the valslen), strip leading zeros and compare to currentval
                                                Dim blOkay As Boolean = False
                                                ' Every row of the table is scanned until a match is
                                                ' found. Rows whose TblArg is not numeric are
                                                ' ignored.
                                                With mdsCentralTables.Tables(TblId).Rows
                                                    For i As Integer = 0 To .Count - 1
                                                        ' Example: "000000001" and "1" both strip to "1" and
                                                        ' match. All-zero strings strip to "" and so match
                                                        ' each other.
                                                        If IsNumeric(.Item(i)("TblArg")) AndAlso _
                                                            StripLeadingZeros(CStr(.Item(i)("TblArg"))) = _
                                                            StripLeadingZeros(strCurrentVal) Then
                                                            blOkay = True
                                                            Exit For

                                                        End If
                                                    Next
                                                    If Not blOkay Then
                                                        TextToValidate = "Value '" & strCurrentVal & "' not found for Field '" & Field & "'."
                                                        Return False
                                                    End If
                                                End With
                                            Else
                                                TextToValidate = "Value '" & strCurrentVal & "' not found for Field '" & Field & "'."
                                                Return False
                                            End If
                                        End If


                                    Case Is = LookupType.BulkTables

                                        If Op = "~" Then
                                            ' This uses the same operator rules as the central
                                            ' tables, applied to TbCd.
                                            vals = mdsBulkTables.Tables(TblId).Select("TbCd like'%" & strCurrentVal.Trim.Replace("'", "''") & "%'")
                                        ElseIf Op = "|" Then
                                            vals = mdsBulkTables.Tables(TblId).Select("TbCd not like'%" & strCurrentVal.Trim.Replace("'", "''") & "%'")
                                        Else
                                            vals = mdsBulkTables.Tables(TblId).Select("TbCd ='" & strCurrentVal.Trim.Replace("'", "''") & "'")
                                        End If

                                        If vals Is Nothing OrElse vals.Length = 0 Then
                                            'invalid values entered......but we could be dealing with ValsLen of 10 and customer numbers with 0s compressed, so 
                                            'example with CorpAccts of 9 digits which happens to be all numeric, numbers would be
                                            '000000001 and value entered could be 1 or 00000001. Table argument data comes in as 1, 
                                            ' so what user enters will pass through the previous validation as being ok, ValsLen is 10 so value entered is less
                                            ' cross check to see if value entered is numeric 

                                            If bIsNumeric = True And IsNumeric(strCurrentVal) Then
                                                'if is numeric, get all records for kcus and check if it is equal to any values entered, account for leftpadding with zeros.
                                                'if it zero filled( this has to be less than the valslen), strip leading zeros and compare to currentval
                                                Dim blOkay As Boolean = False
                                                ' The same leading-zero comparison as above, applied
                                                ' to TbCd.
                                                With mdsBulkTables.Tables(TblId).Rows
                                                    For i As Integer = 0 To .Count - 1
                                                        If IsNumeric(.Item(i)("TbCd")) AndAlso _
                                                            StripLeadingZeros(CStr(.Item(i)("TbCd"))) = _
                                                            StripLeadingZeros(strCurrentVal) Then
                                                            blOkay = True
                                                            Exit For

                                                        End If
                                                    Next
                                                    If Not blOkay Then
                                                        TextToValidate = "Value '" & strCurrentVal & "' not found for Field '" & Field & "'."
                                                        Return False
                                                    End If
                                                End With
                                            Else
                                                TextToValidate = "Value '" & strCurrentVal & "' not found for Field '" & Field & "'."
                                                Return False
                                            End If
                                        End If


                                End Select

                            End If
                        End If 'have a choice of showing a message telling them it wont be verified or not checking it, an invalid value can actually be turned into a valid value in the 
                    End If 'date wizard, they can specify a relative date, so an invalid date at this point may be rectified after they make relative date changes etc.

                End If
            Next

            ' Every non-blank value passed, or its checks were skipped.
            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateValues.", ex)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the text from the first character that is not "0". "00420" gives "420", and "000" or
    ''' "" gives "".
    ''' </summary>
    Friend Function StripLeadingZeros(ByVal num As String) As String
        Dim MSgZeros As String = ""
        Try
            For i As Integer = 0 To num.Length - 1
                ' This reads as (character = "0") = False, meaning the character is not a zero.
                If num.Substring(i, 1) = "0" = False Then
                    MSgZeros = MSgZeros & num.Substring(i)
                    Exit For
                End If
            Next
            Return MSgZeros
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StripLeadingZeros.", ex)
        Finally
        End Try
    End Function
    Private Function ContainsWildCard(ByVal StrToCheck As String) As Boolean
        Try

            ' A "?" inside a longer value also counts as a wildcard. Only a lone "?" opens the
            ' lookup.
            Return StrToCheck.Contains("*") Or StrToCheck.Contains("?")
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContainsWildCard.", ex)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the field, operator and value cells are all Nothing or zero-length.
    ''' Whitespace counts as content.
    ''' </summary>
    Private Function IsRowEmpty(ByVal RowToCheck As Integer) As Boolean
        Dim ty As Integer

        Dim t, t2, t3 As Integer
        Try

            t = If(fgSelect(RowToCheck, GridCols.Fields) Is Nothing OrElse fgSelect(RowToCheck, GridCols.Fields).ToString.Length <= 0, 0, 1)
            t2 = If(fgSelect(RowToCheck, GridCols.Operators) Is Nothing OrElse fgSelect(RowToCheck, GridCols.Operators).ToString.Length <= 0, 0, 1)
            t3 = If(fgSelect(RowToCheck, GridCols.Values) Is Nothing OrElse fgSelect(RowToCheck, GridCols.Values).ToString.Length <= 0, 0, 1)
            ' Each flag is 0 or 1, so this is nonzero when any cell has content, and If treats a
            ' nonzero value as True.
            ty = t Or t2 Or t3
            If ty Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsRowEmpty.", ex)
        Finally

        End Try
    End Function


#End Region


#End Region
End Class
