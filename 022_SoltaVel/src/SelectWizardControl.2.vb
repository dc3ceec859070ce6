' Adds the database setup and select-statement parsing to the wizard control. InitializeDBs loads,
' once per control, the data-dictionary rows for the current job and statement plus one lookup
' table. It records in the wizard textbox whether any dictionary rows exist. When the control
' becomes visible, OnVisibleChanged either hides it again if that flag is false, or disables the
' sibling panel, centres itself, rebuilds the grid and passes the combined select text to
' ParseSelectField. ParseSelectField splits the text into field, operator and values clauses, one
' grid row each, and marks rows whose field or values fail lookup. OnVisibleChanged reads
' mSelectWizardTextbox, which InitializeDBs assigns, so InitializeDBs has to run first.
Imports Draderex.Utils
Imports Pervasive.Data.SqlClient
Imports C1.Win.C1FlexGrid
Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements SoltaVel.iWizardControl

    ''' <summary>
    ''' Returns True only when this call's dictionary query found rows. The setup is guarded by
    ''' mInitializedDBs, so on later calls returncount stays 0 and the result is False. The result
    ''' is also False when an exception is caught and shown.
    ''' </summary>
    Public Function InitializeDBs() As Boolean
        Try
            ' The cast runs on every call, before the guard, so the field is set even when setup
            ' is skipped. A textbox of another type makes DirectCast throw, which the Catch
            ' reports.
            mSelectWizardTextbox = DirectCast(AssistorTextBox, amsSelectWizardTextBox)
            Dim returncount As Integer

            ' mInitializedDBs is set before any query runs, so a query that fails is not tried
            ' again on the next call.
            If mInitializedDBs = False And mModuleName IsNot Nothing Then
                mInitializedDBs = True

                ' Module names that start with BI, in any case, read from the BiTables bulk table;
                ' every other name reads CentralTables.
                If mModuleName.ToUpper.StartsWith("BI") Then
                    mLookupType = LookupType.BulkTables
                Else
                    mLookupType = LookupType.CentralTables
                End If

                ' The job name keeps the first two characters, puts K in place of the third and
                ' keeps the rest, all upper case, so bi1abc becomes BIKABC. A module name shorter
                ' than three characters makes Substring throw, which the Catch reports.
                mJobName = mModuleName.Substring(0, 2).ToUpper & "K" & mModuleName.Substring(3).ToUpper


                ' Single quotes in the job name and statement number are doubled before they go
                ' into the SQL literals. The query returns the job's SORT dictionary entries of
                ' record type D for the textbox's statement number, ordered by dataset sequence,
                ' with text columns right-trimmed.
                mDataDictionaryAdapter = New PsqlDataAdapter("Select d.DsetId, j.DataSetSeq, j.StatementNo, j.ViewFieldNo, rtrim(d.FieldId) as FieldId, rtrim(d.TblId) as TblId, rtrim(d.LookupFlag) as LookupFlag, rtrim(d.Description) as Description, rtrim(d.DataType) as DataType, rtrim(s.Description) as DsetDesc " & _
                                    "From JobDictionary j " & _
                                    "Left Join DataDictionary d on j.Datasetid=d.dsetid " & _
                                    "Inner Join Datasets s on d.DsetId=s.DsetId " & _
                                    "where j.JobName='" & Replace(mJobName, "'", "''") & "' and j.StatementType='SORT' and j.RecordType='D' and Convert(StatementNo,SQL_INTEGER)= '" & Replace(mSelectWizardTextbox.StatementNo, "'", "''") & "' " & _
                                    "order by j.DatasetSeq", cUtils.PgmsDB.Conn)
                mdsDataDictionary = New DataSet("DataDictionary")
                returncount = mDataDictionaryAdapter.Fill(mdsDataDictionary, "DataDict")

                ' OnVisibleChanged checks this flag to decide whether the wizard can be shown at
                ' all.
                mSelectWizardTextbox.ModLookupDataFound = (returncount > 0)


                ' Only the DataSet that matches the lookup type is created here. Both queries fill
                ' a table named AAA with the rows whose table id is AAA.
                Select Case mLookupType

                    Case LookupType.CentralTables
                        mdsCentralTables = New DataSet("CentralTables")
                        mCentralTableAdapter = New PsqlDataAdapter("Select rtrim(TblId) as TblId, rtrim(TblArg) as TblArg, rtrim(tblData) as TblData From CentralTables where TblId='AAA'", cUtils.AcntDB.Conn)
                        mCentralTableAdapter.Fill(mdsCentralTables, "AAA")

                    Case LookupType.BulkTables
                        mdsBulkTables = New DataSet("BulkTables")
                        mBulkTableAdapter = New PsqlDataAdapter("Select rtrim(TbTableId) as TblId, rtrim(TbCd) as TbCd, rtrim(tbDesc) as TbDesc From BiTables where TbTableId='AAA'", cUtils.AcntDB.Conn)
                        mBulkTableAdapter.Fill(mdsBulkTables, "AAA")

                End Select
            End If

            Return (returncount > 0)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in InitializeDBs.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the mValues child centred in this control while it is visible, taking the caption
    ''' height off before halving. Example: height 400, mValues height 200 and caption 20 give Top =
    ''' (400-20-200)\2 = 90.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnLocationChanged(e)

            If mValues IsNot Nothing Then
                If mValues.Visible Then
                    mValues.Left = (Me.Width - mValues.Width) \ 2
                    mValues.Top = (Me.Height - SystemInformation.CaptionHeight - mValues.Height) \ 2
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnLocationChanged.", ex)
        Finally
        End Try
    End Sub


    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)

        Try
            MyBase.OnVisibleChanged(e)

            ' When InitializeDBs found no dictionary rows, the wizard hides itself at once,
            ' re-enables the first sibling draderexPanel and returns focus to the textbox. Exit
            ' Sub still runs the Finally block, which resets the cursor and the flags.
            If mSelectWizardTextbox.ModLookupDataFound = False Then

                ' Make visible false so that lostfocus event doesn't get it infinty loop
                Me.Visible = False
                If Not Me.Parent Is Nothing Then
                    For i As Integer = 0 To Me.Parent.Controls.Count - 1
                        If TypeOf Me.Parent.Controls(i) Is draderexPanel Then
                            Me.Parent.Controls(i).Enabled = True
                            AssistorTextBox.Focus()
                            Exit For
                        End If
                    Next
                End If
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            mProgrammaticChange = True
            ' Finally compares the status against this same text. If parsing has replaced it with
            ' an error message, that message stays on screen instead of being overwritten with Ok.
            UpdateStatus("Veryifying")

            Dim SelectText As String

            ' While shown, the first draderexPanel among the siblings is disabled so input goes
            ' only to the wizard. The Else branch re-enables it and returns focus to the textbox.
            If Me.Visible Then

                If Not Me.Parent Is Nothing Then
                    For i As Integer = 0 To Me.Parent.Controls.Count - 1
                        If TypeOf Me.Parent.Controls(i) Is draderexPanel Then
                            Me.Parent.Controls(i).Enabled = False
                            Exit For
                        End If
                    Next
                End If

                ' Centres the wizard in its parent, allowing for the caption height as
                ' OnLocationChanged does for mValues.
                Me.Left = (Me.Parent.Width - Me.Width) \ 2
                Me.Top = (Me.Parent.Height - SystemInformation.CaptionHeight - Me.Height) \ 2

                lblSelect.BackColor = SystemColors.Control
                lblSelect.ForeColor = SystemColors.ControlText
                mParsingData = True

                ' Shrinking to the header row and then growing back to mMaxGridRows discards every
                ' clause row from the last showing. Each new data row gets a fresh GridRowEx, so
                ' its error flags start cleared.
                fgSelect.Rows.Count = 1
                fgSelect.Rows.Count = mMaxGridRows
                For RowNumber As Integer = 1 To fgSelect.Rows.Count - 1
                    CType(fgSelect.Rows(RowNumber), Row).UserData = New GridRowEx
                Next

                ' The textbox's own text is joined with Sel1's text before it or Sel2's text after
                ' it, with one space between. Each part is cleaned of operators and trimmed at the
                ' end. Sel1 takes precedence when both are set.
                If mSelectWizardTextbox.Sel1 IsNot Nothing Then
                    SelectText = CleanOperators(CType(mSelectWizardTextbox.Sel1, TextBox).Text).TrimEnd & " "
                    SelectText += CleanOperators(mSelectWizardTextbox.Text).TrimEnd
                ElseIf mSelectWizardTextbox.Sel2 IsNot Nothing Then
                    SelectText = CleanOperators(mSelectWizardTextbox.Text).TrimEnd & " "
                    SelectText += CleanOperators(CType(mSelectWizardTextbox.Sel2, TextBox).Text).TrimEnd
                Else
                    SelectText = CleanOperators(mSelectWizardTextbox.Text).TrimEnd
                End If
                lblSelect.Text = CleanSelectStatement(SelectText)

                ' The parse result is not used here; errors show through cell styles and the
                ' status text.
                ParseSelectField(lblSelect.Text)

                fgSelect.Select(1, GridCols.Fields)
                fgSelect.Focus()

                ShowFieldsOrValues(amsSelectWizardTextBox.ShowLookup.SelectValues)

            Else

                ' On hiding, the panel disabled while the wizard was shown is enabled again and
                ' focus goes back to the textbox.
                If Not Me.Parent Is Nothing Then
                    For i As Integer = 0 To Me.Parent.Controls.Count - 1
                        If TypeOf Me.Parent.Controls(i) Is draderexPanel Then
                            Me.Parent.Controls(i).Enabled = True
                            AssistorTextBox.Focus()
                            Exit For
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnVisibleChanged.", ex)
        Finally
            Me.Cursor = Cursors.Default
            mParsingData = False
            If lblStatus.Text = "Veryifying" Then
                UpdateStatus("Ok")
            End If
            mProgrammaticChange = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes each clause whose field has three or more characters to the next grid row, starting
    ''' at row 1. Returns True when any clause had an operator, field or values error. Returns False
    ''' for empty text or when an exception is caught.
    ''' </summary>
    Private Function ParseSelectField(ByVal SelectFieldText As String) As Boolean
        Dim FieldText As String = ""
        Dim StartValues As Integer = -1
        Dim [Operator] As Integer = -1
        Dim EndValues As Integer = -1
        Dim ValuesText As String = ""
        Dim SearchText As String = ""
        Dim DsetId As String = ""
        Dim OperatorError As Integer
        Dim rowLookupFields As DataRow
        Dim filterText As String

        Try
            ClearGridErrors()

            If SelectFieldText.Length = 0 Then
                Return False
            End If

            ' SelectChars is a working copy that the space-to-equals substitution below may alter.
            ' Substrings are always cut from the unaltered SelectFieldText, and since one
            ' character replaces one character, positions in both stay aligned.
            Dim SelectChars() As Char = SelectFieldText.ToCharArray
            Dim FieldCountCount As Integer = 0
            Dim bHasError As Boolean
            Dim bRedoSearch As Boolean
            ' LastCharPos marks where the next clause starts; each pass moves it past the values
            ' just consumed.
            Dim LastCharPos As Integer = 0

            Do
                bRedoSearch = False

                [Operator] = FindOperator(SelectChars, LastCharPos)

                ' With no operator left, the first space from LastCharPos onward becomes =, so
                ' FIELD VALUE is read as FIELD=VALUE. If there is no space, the second search also
                ' fails and the loop ends. Only SelectChars changes, so the operator text cut from
                ' SelectFieldText is the space, which trims to empty and is shown as = below.
                If [Operator] = -1 Then
                    For ctr As Integer = LastCharPos To SelectChars.Length - 1
                        If SelectChars(ctr) = " "c Then
                            SelectChars(ctr) = "="c
                            Exit For
                        End If
                    Next

                    [Operator] = FindOperator(SelectChars, LastCharPos)
                End If

                If [Operator] > -1 Then
                    EndValues = FindBeginningOfValues(SelectChars, [Operator], OperatorError)

                    ' An operator error is reported, but parsing carries on so later clauses are
                    ' still filled in.
                    If OperatorError > 0 Then
                        bHasError = True
                        UpdateStatus("Invalid Operator.")
                        AssistorTextBox.garreFenString = "Invalid Operator."
                    End If

                    ' Looking for another operator after this clause tells whether a further
                    ' clause follows. If one does, the values end where FindEndOfValues places
                    ' them; otherwise they run to the end of the text.
                    StartValues = FindOperator(SelectChars, EndValues)

                    If StartValues > -1 Then
                        Dim ValuesEnd As Integer = FindEndOfValues(SelectChars, StartValues - 1)
                        FieldText = SelectFieldText.Substring(LastCharPos, [Operator] - LastCharPos).Trim
                        SearchText = SelectFieldText.Substring([Operator], EndValues - [Operator]).Trim

                        ' If the computed end is not past the start of the values, the values are
                        ' taken to the end of the text.
                        If ValuesEnd > EndValues Then
                            ValuesText = SelectFieldText.Substring(EndValues, ValuesEnd - EndValues)
                            LastCharPos = ValuesEnd
                        Else
                            ValuesText = SelectFieldText.Substring(EndValues, SelectChars.Length - EndValues)
                            LastCharPos = SelectChars.Length
                        End If
                    Else
                        FieldText = SelectFieldText.Substring(LastCharPos, [Operator] - LastCharPos).Trim
                        SearchText = SelectFieldText.Substring([Operator], EndValues - [Operator]).Trim
                        ValuesText = SelectFieldText.Substring(EndValues, SelectChars.Length - EndValues)
                        LastCharPos = SelectChars.Length
                    End If

                    ' Fields shorter than three characters get no grid row and no error mark;
                    ' their clause is dropped.
                    If FieldText.Length >= 3 Then
                        FieldCountCount += 1
                        ' Iniitalize to null to be used if search is for title which returns bad data from FindField.
                        rowLookupFields = Nothing
                        ' A field that passes IsValidField but has no lookup row is marked in its
                        ' Fields cell and its GridRowEx. The filterText from the lookup is then
                        ' shown as the status.
                        If IsValidField(FieldText) Then
                            rowLookupFields = GetValuesLookupTableRow(FieldText, filterText)

                            If rowLookupFields IsNot Nothing Then
                                fgSelect.Item(FieldCountCount, GridCols.Fields) = rowLookupFields("FieldId")
                                fgSelect.Item(FieldCountCount, GridCols.DataSets) = rowLookupFields("DsetId")
                                DsetId = CStr(rowLookupFields("DsetId"))
                            Else
                                fgSelect.SetCellStyle(FieldCountCount, GridCols.Fields, "Error")
                                UpdateStatus(filterText)
                                Dim ge As GridRowEx = CType(CType(fgSelect.Rows(FieldCountCount), Row).UserData, GridRowEx)
                                ge.FieldHasError = True
                                bHasError = True
                            End If
                        Else
                            bHasError = True
                            UpdateStatus("Field, Operator, or Values bad. F12 for Select Wizard.")
                            fgSelect.SetCellStyle(FieldCountCount, GridCols.Fields, "Error")
                        End If

                        ' An empty operator, as left by the space substitution, is shown as =.
                        If SearchText.Trim.Length = 0 Then
                            fgSelect.Item(FieldCountCount, GridCols.Operators) = "="
                        Else
                            fgSelect.Item(FieldCountCount, GridCols.Operators) = SearchText
                        End If

                        fgSelect.Item(FieldCountCount, GridCols.Values) = ValuesText

                        Dim Values() As String = GetValues(ValuesText)

                        If rowLookupFields IsNot Nothing Then

                            ' Customer and part lookups map to the fixed table ids CUS and PRT;
                            ' any other flag uses the dictionary row's own TblID. A blank table id
                            ' skips value validation.
                            Select Case rowLookupFields("LookupFlag")
                                Case "CUST"
                                    mTblId = "CUS"
                                Case "PART"
                                    mTblId = "PRT"
                                Case Else
                                    mTblId = CStr(rowLookupFields("TblID"))
                            End Select

                            If mTblId.Trim.Length > 0 Then
                                Dim FieldId As String = CStr(rowLookupFields("TblId"))

                                ' Values that fail validation mark the Values cell and the row's
                                ' GridRowEx, and the values text itself becomes the status.
                                If ValidateValues(mTblId, "", ValuesText, FieldText, SearchText, CStr(rowLookupFields("DataType"))) = False Then
                                    fgSelect.SetCellStyle(FieldCountCount, GridCols.Values, "Error")
                                    UpdateStatus(ValuesText)
                                    Dim ge As GridRowEx = CType(CType(fgSelect.Rows(FieldCountCount), Row).UserData, GridRowEx)
                                    ge.ValuesHasError = True
                                    bHasError = True
                                End If
                            End If
                        End If

                        ' Bad or Incomplete Field.
                    End If

                    ' The clause texts are reset so nothing carries into the next pass.
                    FieldText = ""
                    SearchText = ""
                    ValuesText = ""
                End If
            Loop While [Operator] <> -1
            Return bHasError

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ParseSelectField.", ex)
        Finally
        End Try
    End Function

End Class
