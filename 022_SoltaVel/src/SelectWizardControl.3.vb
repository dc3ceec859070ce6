Option Explicit On

Imports Draderex.Utils

Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl

#Region "Data Members"

    'The DataSet from the data dictionary.
    'The DataSet that holds the central tables and their fields
    'Track the table currently assigned to the controls.

#End Region


#Region "Methods"

    ''' <summary>
    ''' Validates the Select Statement using the Data Dictionary.
    ''' </summary>
    ''' <returns>True if the Select Statement is valid, False if it is not and garreFenString of the text box is set to the error message.</returns>
    ''' <remarks></remarks>
    Public Function ValidateSelectField(ByRef selectWizardTextBox As SoltaVel.amsSelectWizardTextBox) As Boolean

        ' Every index below (beginIdx, opIdx, afterOpIdx, valuesIdx) points into FullValue, which
        ' is the trimmed Text and Sel2 joined by one space. None of them point into either box on
        ' its own.
        Dim HadError As Boolean = False
        Dim badOperatorCount As Integer
        Dim checkedFieldCount = 0
        Dim beginIdx As Integer

        Dim operatorText As String = ""

        Dim opIdx As Integer = -1
        Dim valuesIdx As Integer = -1

        Dim fieldValue As String = ""

        'Column name
        Dim fieldName As String = ""

        Dim dataRowField As DataRow
        Dim errStr As String
        Dim fieldOperator As String
        Dim searchField As String
        Dim fieldValues() As String

        'Holds the complete field operator value
        Dim FullValue As String = ""

        Try
            'Find the first named field in the select statement starting at idx
            'related to this control which runs from the cursor to the end of the statement
            'If it is not in the dictionary don't use it for autofill.

            'If the field has an invalid character then reset
            If selectWizardTextBox.Text.Contains("'"c) OrElse ((Not selectWizardTextBox.Sel2 Is Nothing) AndAlso selectWizardTextBox.Sel2.Text.Contains("'"c)) Then
                ' An apostrophe counts as an invalid character in either box, since the
                ' statement may be split between them at any space or comma.
                HadError = True
                UpdateStatus("Found invalid character: '.")
                selectWizardTextBox.garreFenString = "Found invalid character: '."
                Return False
            End If

            ' Returns before any trimming, so text marked DoNotValidate is left as typed.
            If (selectWizardTextBox.DoNotValidate = True) Then
                'Invisible control for joining tables from Wincrit
                Return True
            Else

                ' Trim runs only when the text starts with a space, but it then removes trailing
                ' spaces as well.
                If selectWizardTextBox.Text.StartsWith(" ") Then
                    selectWizardTextBox.Text = selectWizardTextBox.Text.Trim
                End If
                If Not selectWizardTextBox.Sel2 Is Nothing Then
                    If selectWizardTextBox.Sel2.Text.StartsWith(" ") Then
                        selectWizardTextBox.Sel2.Text = selectWizardTextBox.Sel2.Text.Trim
                    End If
                End If

                'Separate the select statement into two field operator value units (sel1 and sel2)
                If selectWizardTextBox.Text.Trim.Length = 0 Then
                    ' When sel1 is empty, the Sel2 text moves into sel1, so the single-box path
                    ' below handles it.
                    If (Not selectWizardTextBox.Sel2 Is Nothing) AndAlso selectWizardTextBox.Sel2.Text.Length > 0 Then
                        selectWizardTextBox.Text = selectWizardTextBox.Sel2.Text
                        selectWizardTextBox.Sel2.Text = ""
                    End If
                End If

                If selectWizardTextBox.Sel2 Is Nothing OrElse selectWizardTextBox.Sel2.Text.TrimEnd().Length = 0 Then

                    ' An operator with nothing after it gets " ?", so the unit parses with "?" as
                    ' its value.
                    selectWizardTextBox.Text = CleanOperators(selectWizardTextBox.Text).TrimEnd()
                    If (selectWizardTextBox.Text.EndsWith("=")) OrElse (selectWizardTextBox.Text.EndsWith("=")) Then
                        selectWizardTextBox.Text += " ?"
                    End If

                    ' Error flags are cleared before parsing so that marks from an earlier run do
                    ' not remain. Sel1 may have been flagged by the field control.
                    FullValue = selectWizardTextBox.Text
                    selectWizardTextBox.garreFenString = ""
                    selectWizardTextBox.draderexHasError = False

                Else
                    'Set the full value to sel1, add sel2, and set has error false for sel1 and sel2 (sel1 may have
                    'been set to true by the field control)
                    selectWizardTextBox.Text = CleanOperators(selectWizardTextBox.Text).TrimEnd()
                    FullValue = selectWizardTextBox.Text

                    selectWizardTextBox.Sel2.Text = CleanOperators(selectWizardTextBox.Sel2.Text).TrimEnd()
                    If (selectWizardTextBox.Sel2.Text.EndsWith("=")) OrElse (selectWizardTextBox.Sel2.Text.EndsWith("=")) Then
                        selectWizardTextBox.Sel2.Text += " ?"
                    End If

                    ' Sel2 is appended after sel1, so a unit can run across the two boxes. The
                    ' error marking below uses Contains on each box's text because FullValue
                    ' indices do not map back to either box.
                    FullValue = FullValue + " " + selectWizardTextBox.Sel2.Text
                    selectWizardTextBox.garreFenString = ""
                    selectWizardTextBox.draderexHasError = False
                    selectWizardTextBox.Sel2.draderexHasError = False
                End If

                'No field (first word in the full value) so never bother the cust.
                If FullValue.Length = 0 Then
                    ' Empty input is valid, and the user sees no message.
                    Return True
                End If

                Dim chars() As Char
                chars = FullValue.ToCharArray

                ' SelectWizard is the default lookup. It switches to SelectFields only for a "?"
                ' field.
                selectWizardTextBox.ShowWhichLookup = SoltaVel.amsSelectWizardTextBox.ShowLookup.SelectWizard

                ' A leading "?" asks for the field lookup. The method returns False so that the
                ' lookup opens instead of the text being accepted.
                If FullValue.Trim.StartsWith("?") Then
                    selectWizardTextBox.garreFenString = "Using Select Wizard Field lookup for question mark lookup"
                    HadError = True
                    selectWizardTextBox.ShowWhichLookup = SoltaVel.amsSelectWizardTextBox.ShowLookup.SelectFields
                    selectWizardTextBox.ShowAssistorControl()
                    Return False
                End If

                ' Pre-scan. A single-character operator before the first space is accepted.
                ' Otherwise the word after the first space must be an entry of mOperators, or
                ' validation stops with the operator error.
                For i As Integer = 0 To chars.Length - 1 Step 1

                    If chars(i) = " "c Then
                        For ii = i + 1 To chars.Length - 1
                            If chars(ii) = " "c Or ii = chars.Length - 1 Then
                                If Array.IndexOf(mOperators, fieldOperator) = -1 Then
                                    HadError = True
                                    UpdateStatus("Invalid Operator '" + fieldOperator + "' or Operator missing.")
                                    selectWizardTextBox.garreFenString = "Invalid Operator '" + fieldOperator + "' or Operator missing. F12 for Select Wizard"
                                    Return False
                                Else
                                    Exit For
                                End If
                            Else
                                fieldOperator = fieldOperator & chars(ii)
                            End If
                        Next
                    Else
                        If Array.IndexOf(mOperators, chars(i).ToString) > -1 Then
                            fieldOperator = chars(i)
                        End If
                    End If

                    ' Stops at the first operator found. Only its presence matters here, and the
                    ' Do loop below locates each operator again.
                    If Not fieldOperator Is Nothing Then
                        Exit For
                    End If
                Next

                'Return False if the OP has an error
                If fieldOperator Is Nothing Then
                    HadError = True
                    UpdateStatus("Invalid Operator '" + fieldOperator + "' or Operator missing.")
                    selectWizardTextBox.garreFenString = "Invalid Operator '" + fieldOperator + "' or Operator missing. F12 for Select Wizard"
                    Return Not HadError
                End If

                Do
                    Dim ok As Boolean = False
                    'Find the Operator and see if the Field has an error.   
                    opIdx = FindOperator(chars, beginIdx)

                    'In Like operatiors like "and like* ",there might not be a space
                    '  Which cause opIdx = -1
                    If opIdx = -1 Then
                        'redefine the fieldOperatior!
                        fieldOperator = Nothing
                        ' Same word scan as the pre-scan, starting at beginIdx. An invalid word
                        ' leaves the Do loop with HadError set.
                        For ii = beginIdx To chars.Length - 1
                            If chars(ii) = " "c Then
                                For iii = ii + 1 To chars.Length - 1
                                    If chars(iii) = " "c Or iii = chars.Length - 1 Then
                                        If Array.IndexOf(mOperators, fieldOperator) = -1 Then
                                            HadError = True
                                            UpdateStatus("Invalid Operator '" + fieldOperator + "' or Operator missing.")
                                            selectWizardTextBox.garreFenString = "Invalid Operator '" + fieldOperator + "' or Operator missing. F12 for Select Wizard"
                                            Exit Do
                                        End If
                                        Exit For
                                    Else
                                        fieldOperator = fieldOperator & chars(iii)
                                    End If
                                Next
                            Else
                                If Array.IndexOf(mOperators, chars(ii).ToString) > -1 Then
                                    fieldOperator = chars(ii)
                                End If
                            End If

                            If Not fieldOperator Is Nothing Then
                                Exit For
                            End If
                        Next
                        opIdx = FindOperator(chars, beginIdx)
                    End If

                    If opIdx > -1 Then

                        'Find the end of the field (first value)
                        badOperatorCount = 0
                        ' badOperatorCount must be zero on entry. FindBeginningOfValues only adds to
                        ' it, and it allows the "<>" pair only while the count is still zero.
                        Dim afterOpIdx As Integer = FindBeginningOfValues(chars, opIdx, badOperatorCount)

                        If badOperatorCount > 0 Then
                            HadError = True
                            UpdateStatus("Invalid Operator.")
                            AssistorTextBox.garreFenString = "Invalid Operator.  F12 for Select Wizard."
                            Exit Do

                        End If

                        ' Find following Op rather then endOfValues
                        valuesIdx = FindOperator(chars, afterOpIdx)
                        If valuesIdx > -1 Then
                            ' FindEndOfValues walks back from just before the next operator, over
                            ' that unit's field word, and returns the space in front of it. For
                            ' "ABC = 5 DEF = 6": opIdx is 4, afterOpIdx 6, valuesIdx 12 and
                            ' EndOfVal 7. So fieldValue is "5", and the next pass starts at 7 with
                            ' the field "DEF".
                            Dim EndOfVal As Integer = FindEndOfValues(chars, valuesIdx - 1)
                            searchField = FullValue.Substring(beginIdx, opIdx - beginIdx).Trim
                            operatorText = FullValue.Substring(opIdx, afterOpIdx - opIdx).Trim
                            ' If no separate word lies between the value and the next operator,
                            ' EndOfVal falls at or before afterOpIdx. The whole stretch then
                            ' becomes the value, and the next unit starts at the operator with an
                            ' empty field, which the length check reports as a missing field. For
                            ' "ABC = DEF = 6" the value is "DEF " and the next field is "".
                            If afterOpIdx >= EndOfVal Then

                                fieldValue = FullValue.Substring(afterOpIdx, valuesIdx - afterOpIdx)
                                beginIdx = valuesIdx
                            Else
                                fieldValue = FullValue.Substring(afterOpIdx, EndOfVal - afterOpIdx)
                                beginIdx = EndOfVal
                            End If

                        Else
                            searchField = FullValue.Substring(beginIdx, opIdx - beginIdx).Trim
                            operatorText = FullValue.Substring(opIdx, afterOpIdx - opIdx).Trim
                            fieldValue = FullValue.Substring(afterOpIdx, chars.Length - afterOpIdx)
                            ' beginIdx at chars.Length makes the next FindOperator return -1,
                            ' which ends the loop.
                            beginIdx = chars.Length
                        End If

                        ' Fields of one or two characters are rejected in the Else branch. A
                        ' zero-length field gets the "required" message instead.
                        If searchField.Length >= 3 Then

                            checkedFieldCount += 1
                            ' Validate Field
                            If Not IsValidField(searchField) Then
                                HadError = True
                                selectWizardTextBox.garreFenString = "Field, Operator, or Values bad. F12 for Select Wizard."
                                UpdateStatus("Field, Operator, or Values bad. F12 for Select Wizard.")
                                Exit Do
                            End If

                            ' Get the Table/Lookup
                            dataRowField = GetValuesLookupTableRow(searchField, errStr)

                            If Not dataRowField Is Nothing Then
                                fieldName = dataRowField("DsetId")

                            Else
                                HadError = True
                                selectWizardTextBox.garreFenString = errStr

                                ' The box whose text contains the field is marked. If the same
                                ' text appears in both, both are marked.
                                If selectWizardTextBox.Text.Contains(searchField) Then
                                    selectWizardTextBox.draderexHasError = True
                                End If
                                If Not selectWizardTextBox.Sel2 Is Nothing Then
                                    If selectWizardTextBox.Sel2.Text.Contains(searchField) Then
                                        selectWizardTextBox.Sel2.draderexHasError = True
                                    End If
                                End If
                            End If

                            fieldValues = GetValues(fieldValue)
                            If searchField.Length = 1 AndAlso searchField = "?"c Then
                                selectWizardTextBox.garreFenString = "Using Select Wizard Field lookup for question mark lookup"
                                HadError = True
                                selectWizardTextBox.ShowWhichLookup = SoltaVel.amsSelectWizardTextBox.ShowLookup.SelectFields
                                selectWizardTextBox.ShowAssistorControl()
                                Return False
                            End If

                            'Look up the Table for the values
                            'Validate Values
                            If (Not dataRowField Is Nothing) Then
                                ' mTblId is a class field, so after the call it holds the table of
                                ' the last unit whose values were checked.
                                mTblId = ""
                                If Not (dataRowField Is Nothing) Then
                                    ' The CUST and PART lookup flags override the TblID column
                                    ' with fixed table ids.
                                    Select Case dataRowField("LookupFlag")
                                        Case "CUST"
                                            mTblId = "CUS"
                                        Case "PART"
                                            mTblId = "PRT"
                                        Case Else
                                            mTblId = dataRowField.Item(("TblID"))
                                    End Select

                                    ' A blank table id skips value validation for this unit.
                                    If (mTblId.Trim.Length > 0) Then
                                        If (Not ValidateValues(mTblId, String.Empty, fieldValue, searchField, operatorText, dataRowField.Item("DataType"))) Then
                                            selectWizardTextBox.draderexHasError = True
                                            ' On a value failure the error string is the value
                                            ' text itself, and the method returns at once without
                                            ' checking later units.
                                            selectWizardTextBox.garreFenString = fieldValue
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            HadError = True
                            If searchField.Length = 0 Then
                                selectWizardTextBox.garreFenString = "A Field is required and is missing: " + operatorText + " " + fieldValue + ".  F12 for Select Wizard."
                                If (selectWizardTextBox.Text.Contains(fieldValue)) Then
                                    selectWizardTextBox.draderexHasError = True
                                End If
                                If (Not selectWizardTextBox.Sel2 Is Nothing) Then
                                    If (selectWizardTextBox.Sel2.Text.Contains(fieldValue)) Then
                                        selectWizardTextBox.Sel2.draderexHasError = True
                                    End If
                                End If
                            Else
                                selectWizardTextBox.garreFenString = "A Field '" + searchField + "' must be at least 3 chars.  F12 for Select Wizard."
                                If (selectWizardTextBox.Text.Contains(searchField)) Then
                                    selectWizardTextBox.draderexHasError = True
                                End If
                                If (Not selectWizardTextBox.Sel2 Is Nothing) Then
                                    If (selectWizardTextBox.Sel2.Text.Contains(searchField)) Then
                                        selectWizardTextBox.Sel2.draderexHasError = True
                                    End If
                                End If
                            End If
                        End If
                        ' Cleared so that the next unit starts empty.
                        searchField = ""
                        operatorText = ""
                        fieldValue = ""
                    End If

                    ' Validation stops at the first faulty unit. Marks set on earlier units
                    ' remain.
                    If (HadError = True) Then
                        Exit Do
                    End If
                Loop Until (opIdx = -1)

                Return Not HadError

            End If


        Catch ex As Exception
            ' The function ends without a Return after the dialog, so the caller receives False.
            GarreFenDlg.ShowError("An error occurred in ValidateSelectField.", ex)
        Finally

        End Try
    End Function

    Private Function IsValidField(ByVal field As String) As Boolean
        Try
            ' A field must be one word. A space means two words came before the operator.
            If field.IndexOf(" "c) > -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsValidField.", ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Finds the next operator in the chars array of the select statement.
    ''' </summary>
    ''' <param name="Chars">The array of a select statement.</param>
    ''' <param name="StartIdx">The index in the chars of where to start looking for an operator.</param>
    ''' <returns>The index of the operator in the array or -1 if none is found.</returns>
    ''' <remarks></remarks>
    Private Function FindOperator(ByVal Chars() As Char, ByVal StartIdx As Integer) As Integer
        Try
            Dim op As Integer
            For k As Integer = StartIdx To Chars.Length - 1
                op = Array.IndexOf(mOperators, Chars(k).ToString)
                If (op > -1) Then
                    Return k
                End If
            Next
            Return -1
        Catch ex As Exception
            ' After an exception this returns 0, not -1, and 0 is a valid index.
            GarreFenDlg.ShowError("An error occurred in FindOperator.", ex)
        Finally

        End Try
    End Function
    Private Function zzFindOperator(ByVal inStr As String, ByVal startIdx As Integer) As Integer
        Try
            Dim op As Integer
            For k As Integer = startIdx To inStr.Length - 1
                op = Array.IndexOf(mOperators, inStr.Substring(k, 1).ToString)
                If (op > -1) Then
                    Return k
                End If
            Next
            Return -1
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindOperator.", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Finds the beginning of the value(s) after the operator.
    ''' </summary>
    ''' <param name="Chars">The array of a select statement.</param>
    ''' <param name="operatorIdx">The index into the array where the operator is located.</param>
    ''' <returns>The index into the array where the value(s) begin or the length of the array if not found.</returns>
    ''' <remarks></remarks>
    Private Function FindBeginningOfValues(ByVal chars() As Char, ByVal OperatorIdx As Integer, ByRef badOperator As Integer) As Integer
        Try
            Dim beetween As Boolean
            Dim notFirstSpace As Boolean
            Dim k As Integer
            beetween = (chars(OperatorIdx) = "<"c)
            For k = OperatorIdx + 1 To chars.Length - 1
                If chars(k) <> " "c And chars(k) <> ","c Then
                    'still got a field
                    If (Array.IndexOf(mOperators, chars(k).ToString) = -1) Then
                        ' Returns the first character after the operator that is not a space, a
                        ' comma or an operator character. If there is none, the loop leaves k at
                        ' chars.Length.
                        Return k
                    Else
                        ' another error, two selections as in "<" with other non between operator
                        ' was some other operator therefore cusing a problem?
                        ' it if happens twice one operator missing at the start?
                        If (beetween And Not notFirstSpace And badOperator = 0) Then
                            If chars(k) = ">" Then
                                notFirstSpace = True
                            Else
                                badOperator += 1
                            End If
                        Else
                            badOperator += 1
                        End If
                    End If
                End If
            Next
            Return k
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindBeginningOfValues.", ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Finds the end of the value(s) in the select string if there are any following the operator.
    ''' </summary>
    ''' <param name="chars">The array of characters of the select statement to search for the end of the value(s)</param>
    ''' <param name="idx">The index into the array to begin searching.</param>
    ''' <returns>The index into the array of the end of the vaule(s).</returns>
    ''' <remarks></remarks>
    Private Function FindEndOfValues(ByVal chars() As Char, ByVal idx As Integer) As Integer
        Try
            Dim inString As Boolean = False
            ' Walks backwards from idx and returns the first space or comma that comes before a
            ' run of other characters. If none is found, the function returns 0.
            For k As Integer = idx To 0 Step -1
                If chars(k) <> " " And chars(k) <> "," Then
                    inString = True
                ElseIf inString Then
                    Return k
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindEndOfValues.", ex)
        Finally
        End Try
    End Function

    Private Function FormatValues(ByVal inStr As String) As String
        Dim inChars() As Char
        Try
            inChars = inStr.ToCharArray
            For k = 0 To inChars.Length - 1

            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FormatValues.", ex)

        Finally

        End Try
    End Function

    Private Function CleanSelectStatement(ByVal SelectStatement As String) As String
        Dim outChars() As Char
        Dim outStr As String
        Dim spaceFlag As Boolean = False
        Try
            ' Nothing in gives Nothing out.
            If SelectStatement Is Nothing Then
                Return Nothing
            End If
            outStr = SelectStatement
            outStr = outStr.Replace(vbCrLf, " ")
            outStr = outStr.Replace(vbTab, " ")
            outChars = outStr.ToCharArray
            outStr = ""
            ' Tabs and line breaks were turned into spaces above. Runs of spaces now collapse to
            ' one, so "A  =   5" becomes "A = 5".
            For i As Integer = 0 To outChars.Length - 1
                If (AscW(outChars(i)) >= 32) Then
                    If (spaceFlag = False) Then
                        If (outChars(i) = " "c) Then
                            spaceFlag = True
                            outStr = outStr + outChars(i)
                        Else
                            outStr = outStr + outChars(i)
                        End If
                    Else
                        If (outChars(i) <> " "c) Then
                            outStr = outStr + outChars(i)
                            spaceFlag = False
                        End If
                    End If
                End If
            Next
            Return outStr
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CleanSelectStatement.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Called with no argument, the label shows "Ok".
    ''' </summary>
    Private Sub UpdateStatus(Optional ByVal Message As String = "Ok")
        Try
            Me.lblStatus.Text = Message
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateStatus.", ex)
        Finally
        End Try
        Exit Sub
    End Sub
    ''' <summary>
    ''' Finds the row in the dataDictionary of a field and returns it.
    ''' </summary>
    ''' <param name="FieldName">The field to find in the data dictionary.</param>
    ''' <returns>The row in the data dictionary where the field was found or Nothing if it was not found in which case errorStr will be updated to the error message.</returns>
    ''' <remarks></remarks>
    Private Function GetValuesLookupTableRow(ByVal FieldName As String, ByRef errorStr As String) As DataRow
        Try
            ' Exact FieldId matches come first, ordered by DataSetSeq, so drs(0) is the lowest
            ' sequence.
            Dim drs As DataRow() = mdsDataDictionary.Tables("DataDict").Select( _
                    "FieldId = '" & FieldName.Replace("'", "''") & "'", "DataSetSeq")
            If Not drs Is Nothing AndAlso drs.Length > 0 Then
                If drs.Length = 1 Then
                    'There was an exact match found.
                    Return drs(0)
                Else
                    ' Several rows are accepted only if no later row shares both DsetId and
                    ' DataSetSeq with the first row. Only the first row is compared with the rest.
                    Dim dupeCustFlag As Boolean = True
                    For i As Integer = 1 To drs.Length - 1
                        If (drs(i)("DsetId") = drs(0)("DsetId")) And _
                            (drs(i)("DataSetSeq") = drs(0)("DatasetSeq")) Then
                            dupeCustFlag = False
                            Exit For
                        End If
                    Next
                    If dupeCustFlag Then
                        Return drs(0)
                    Else
                        errorStr = "The abbreviated Field name '" + FieldName + "' is not unique enough, try making it longer."
                        Return Nothing
                    End If
                End If
            Else
                ' With no exact match, the name is taken as an abbreviation: any FieldId that
                ' starts with it matches, and the same uniqueness rule applies.
                drs = mdsDataDictionary.Tables("DataDict").Select( _
                            "FieldId Like '" & FieldName.Replace("'", "''") & "%'", "DataSetSeq")
                If Not drs Is Nothing AndAlso drs.Length > 0 Then
                    If drs.Length = 1 Then
                        'There was a single match found.
                        Return drs(0)
                    Else
                        Dim dupeCustFlag As Boolean = True
                        For i As Integer = 1 To drs.Length - 1
                            If (drs(i)("DsetId") = drs(0)("DsetId")) And _
                                (drs(i)("DatasetSeq") = drs(0)("DatasetSeq")) Then
                                dupeCustFlag = False
                                Exit For
                            End If
                        Next
                        If dupeCustFlag Then
                            Return drs(0)
                        Else
                            errorStr = "The abbreviated Field name '" + FieldName + "' is not unique enough, try making it longer."
                            Return Nothing
                        End If
                    End If
                Else
                    errorStr = "Dataset not found for '" + FieldName + "'."
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetValuesLookupTable.", ex)
        Finally
        End Try
    End Function

    Private Function GetLookupTableName(ByVal FieldName As String) As String
        Dim dataRowField As DataRow
        Dim errorStr As String
        Dim draderexLookupFlag As String
        Dim tblId As String
        Try

            dataRowField = GetValuesLookupTableRow(FieldName, errorStr)
            If Not IsNothing(dataRowField) Then
                tblId = dataRowField.Item("TblId").ToString
                draderexLookupFlag = dataRowField.Item("LookupFlag").ToString
                ' Here a non-blank TblId wins and the lookup flag applies only when TblId is
                ' blank, the reverse of the order in ValidateSelectField.
                If tblId.Trim.Length = 0 Then
                    Select Case draderexLookupFlag
                        Case "CUST"
                            tblId = "CUS"
                        Case "PART"
                            tblId = "PRT"
                    End Select
                End If
                draderexLookupFlag = String.Empty
            Else
                errorStr = "Dataset not found for '" + FieldName + "'"
            End If
            Return tblId
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetLookupTableName.", ex)
        End Try
    End Function
    Private Function zzFindValidFieldAndDsetFromCentralTables(ByVal Fieldname As String) As DataRow()
        Try
            Dim dsetRows As DataRow() = _
                mdsCentralTables.Tables("CentralTables").Select("TblId='AAA' and FieldId Like '" + Fieldname + "%'")
            If Not dsetRows Is Nothing AndAlso dsetRows.Length = 1 Then
                Return dsetRows
            Else
                Return Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindValidFieldAndDsetFromCentralTables.", ex)
        End Try
    End Function

#End Region

End Class
