Imports System.Data.Common

Imports Draderex.Utils
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Drawing.Imaging
Imports C1.C1Report

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl


    ''' <summary>
    ''' Handles the wizard's selection grid: it tracks user edits per row and column, reacts to
    ''' keys, opens value lookups for cells marked "?", and loads the rows that a value lookup
    ''' offers. LoadValuesStuff reads the data dictionary entry for the current row's data set and
    ''' field. It stores the type, table id, lookup type, description length and caption in shared
    ''' fields. GetValuesRows reads those fields, so it depends on LoadValuesStuff having run for
    ''' the same row. Fetched lookup tables are kept in datasets, and later requests filter that
    ''' copy in memory. Most handlers catch their own exceptions and report them through
    ''' GarreFenDlg.ShowError instead of passing them on.
    ''' </summary>
    Private Sub fgSelect_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgSelect.CellChanged
        Dim gridRow As GridRowEx
        Try
            ' Changes made while data is parsed into the grid, or made by code, are ignored, so
            ' only user edits set the dirty flags below.
            If mParsingData Or mProgrammaticChange Then Return
            ' Each grid row carries a GridRowEx in UserData; if it holds anything else, DirectCast
            ' throws and the catch below reports it.
            gridRow = DirectCast(Me.fgSelect.Rows(e.Row).UserData, GridRowEx)
            Select Case e.Col
                Case GridCols.Fields
                    ' Editing a cell marks that column dirty, clears its error flag and puts the
                    ' cell back to the column's normal style, matching the cleared flag.
                    gridRow.FieldIsDirty = True
                    gridRow.FieldHasError = False
                    Me.fgSelect.SetCellStyle(e.Row, e.Col, Me.mColFieldsStyle)
                Case GridCols.Operators
                    gridRow.OperatorIsDirty = True
                    gridRow.OperatorHasError = False
                    Me.fgSelect.SetCellStyle(e.Row, e.Col, Me.mColOperatorsStyle)
                Case GridCols.Values
                    gridRow.ValuesIsDirty = True
                    gridRow.ValuesHasError = False
                    Me.fgSelect.SetCellStyle(e.Row, e.Col, Me.mColValuesStyle)
            End Select
            ' The row-level flag is set whatever column changed, including columns not listed
            ' above, so any change in the row marks it dirty.
            gridRow.IsDirty = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in fgSelect_CellChanged.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the whole control dirty as soon as the cell editor's contents change, independent of
    ''' the per-row flags that CellChanged keeps.
    ''' </summary>
    Private Sub fgSelect_ChangeEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgSelect.ChangeEdit
        Try
            mIsDirty = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in fgSelect_ChangeEdit.", ex)
        End Try
    End Sub

    Private Sub fgSelect_ComboCloseUp(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgSelect.ComboCloseUp
    End Sub

    ''' <summary>
    ''' Shows a message box with an exclamation icon and an OK button; a failure while showing it is
    ''' routed to GarreFenDlg.ShowError instead.
    ''' </summary>
    Private Sub ShowErrorMessage(ByVal Message As String)
        Try
            XtraMessageBox.Show(Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ShowErrorMessage.", ex)
        Finally
        End Try
    End Sub

    Private Sub fgSelect_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgSelect.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Delete
                    ' Delete asks for confirmation first; only a Yes answer clears the current row
                    ' through ClearRow.
                    If XtraMessageBox.Show("Are you sure you want to delete the row?", _
                                           "Delete Row?", _
                                           MessageBoxButtons.YesNo, _
                                           MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Me.ClearRow(Me.fgSelect.Row)
                    End If
                Case Keys.F12
                    ' F12 starts an editor in the Operators column; in any other column it reuses
                    ' the cell button handler as if the user had clicked the cell's button.
                    If Me.fgSelect.Col = GridCols.Operators Then
                        Me.fgSelect.StartEditing(Me.fgSelect.Row, Me.fgSelect.Col)
                    Else
                        ' If in values column open browse window.     
                        Me.C1FlexGrid1_CellButtonClick(sender, New RowColEventArgs(fgSelect.Row, fgSelect.Col))
                    End If

                Case Keys.Down
                    ' Down on the last row and Up on row 1 move focus to cmdContinue, so the arrow
                    ' keys leave the grid at either end; with rows 0 to 4, Down on row 4 leaves
                    ' it.
                    If Me.fgSelect.Row = Me.fgSelect.Rows.Count - 1 Then
                        Me.cmdContinue.Focus()
                    End If
                Case Keys.Up
                    If (e.KeyCode = Keys.Up) And (Me.fgSelect.Row = 1) Then
                        Me.cmdContinue.Focus()
                    End If
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in fgSelect_KeyDown.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Open the lookup for the first row whose Field or Value cell asks for one ("?")
    ''' </summary>
    ''' <param name="WhichOneToShow"></param>
    Public Sub ShowFieldsOrValues(WhichOneToShow As amsSelectWizardTextBox.ShowLookup)
        ' Rows are scanned from 1 to the last, and only the first match is opened; a cell counts
        ' when its trimmed text is exactly "?" or it contains " ?", so "?" and "ABC ?" qualify
        ' while "ABC?" does not.
        Try
            Select Case WhichOneToShow
                Case amsSelectWizardTextBox.ShowLookup.SelectFields
                    For loopCtr As Int32 = 1 To Me.fgSelect.Rows.Count - 1
                        If Me.fgSelect(loopCtr, GridCols.Fields) IsNot Nothing AndAlso _
                           (Me.fgSelect(loopCtr, GridCols.Fields).ToString.Trim = "?" Or Me.fgSelect(loopCtr, GridCols.Fields).ToString.Contains(" ?")) Then
                            ' Exit Sub stops after one lookup, so further rows marked "?" need
                            ' another call.
                            C1FlexGrid1_CellButtonClick(Me, New RowColEventArgs(loopCtr, GridCols.Fields))
                            Exit Sub
                        End If
                    Next
                Case amsSelectWizardTextBox.ShowLookup.SelectValues
                    For loopCtr As Int32 = 1 To Me.fgSelect.Rows.Count - 1
                        If Me.fgSelect(loopCtr, GridCols.Values) IsNot Nothing AndAlso _
                            (Me.fgSelect(loopCtr, GridCols.Values).ToString.Trim = "?" Or Me.fgSelect(loopCtr, GridCols.Values).ToString.Contains(" ?")) Then
                            C1FlexGrid1_CellButtonClick(Me, New RowColEventArgs(loopCtr, GridCols.Values))
                            Exit Sub
                        End If
                    Next
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ShowFieldsOrValues.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The count ignores the space after each comma and any outer whitespace: "A, B " becomes
    ''' "A,B", a count of 3.
    ''' </summary>
    Private Sub lblSelect_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSelect.TextChanged
        lblCharCount.Text = "Character count: " & Me.lblSelect.Text.Replace(", ", ",").Trim().Length
    End Sub

    ''' <summary>
    ''' Reads the data dictionary entry for the grid's current row and stores its type, table id,
    ''' lookup type, description length and caption for later lookups; returns the caption,
    ''' String.Empty when no entry or table row is found, or Nothing after an error is reported.
    ''' </summary>
    Public Function LoadValuesStuff() As String
        Try
            ' Caption and data type are reset first so that a field with no dictionary entry does
            ' not keep the previous row's values.
            mCrntGridRow = Me.fgSelect.Row
            mValuesFormCaption = String.Empty
            mDataType = Nothing

            ' The match uses the current row's DataSets and Fields cells together, so a field id
            ' is looked up only within its own data set.
            mdrDataDict = mdsDataDictionary.Tables("DataDict").Select("DSetId='" & Me.fgSelect(mCrntGridRow, GridCols.DataSets) & "' and FieldId='" & Me.fgSelect(mCrntGridRow, GridCols.Fields) & "'")

            If ((Not (mdrDataDict) Is Nothing) AndAlso (mdrDataDict.Length > 0)) Then
                ' The DataType text must name a member of DataTypes; otherwise Enum.Parse throws
                ' and the outer catch reports it.
                mDataType = CType([Enum].Parse(GetType(DataTypes), mdrDataDict(0)("DataType").ToString), SelectWizardControl.DataTypes)

                ' The CUST and PART flags map to the fixed ids CUS and PRT; any other flag uses
                ' the entry's own TblID column.
                Select Case mdrDataDict(0)("LookupFlag")
                    Case "CUST"
                        mTblId = "CUS"
                    Case "PART"
                        mTblId = "PRT"
                    Case Else
                        mTblId = CType(mdrDataDict(0)("TblID"), String)
                End Select

                ' Module names starting with BI, in any case, read bulk tables, and all other
                ' modules read central tables; both branches read the same layout from table AAA.
                If mModuleName.ToUpper.StartsWith("BI") Then

                    ' Store info related to values for alter use.
                    mLookupType = SelectWizardControl.LookupType.BulkTables

                    If mTblId.Trim.Length > 0 Then
                        Try
                            Dim dtRow() As DataRow
                            If (Me.mdsBulkTables.Tables("AAA").Select("tbCd='" & mTblId & "'").Length > 0) Then
                                dtRow = Me.mdsBulkTables.Tables("AAA").Select("tbCd='" & mTblId & "'")
                                ' The description field holds the caption in characters 0 to 29
                                ' and a two-digit length at characters 32 and 33; if those two
                                ' characters read "40", mTableDescriptionLen becomes 40, which
                                ' GetValuesRows uses to cut descriptions. A shorter field makes
                                ' Substring throw, which is rethrown as the TableName exception.
                                mTableDescriptionLen = CInt(dtRow(0)("TbDesc").ToString.Substring(32, 2))
                                mValuesFormCaption = dtRow(0)("TbDesc").ToString.Substring(0, 30).TrimEnd
                            Else
                                ' With no AAA row for the table id there is nothing to describe,
                                ' so an empty caption is returned and the stored length keeps its
                                ' earlier value.
                                Return String.Empty
                            End If
                        Catch ex As Exception
                            Throw New Exception("Failed to get TableName '" & mTblId & "'.")
                        End Try
                    End If
                Else  ' Accounting NEW module
                    mLookupType = SelectWizardControl.LookupType.CentralTables
                    If (mTblId.Trim.Length > 0) Then
                        Try
                            ' read information (length and title) about data table
                            Dim dtRow() As DataRow = mdsCentralTables.Tables("AAA").Select("tblarg='" & mTblId & "'")
                            ' Central tables match on tblarg instead of tbCd but read the caption
                            ' and length from the same positions in TblData.
                            If (dtRow.Length > 0) Then
                                mTableDescriptionLen = CInt(dtRow(0)("TblData").ToString.Substring(32, 2))
                                mValuesFormCaption = dtRow(0)("TblData").ToString.Substring(0, 30).TrimEnd
                            Else
                                Return String.Empty
                            End If
                        Catch ex As Exception
                            Throw New Exception("Failed to get TableName '" & mTblId & "'.")
                        End Try
                    End If
                End If
            End If
            Return mValuesFormCaption

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in LoadValuesStuff.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Select values for current row based on parameters in the row
    ''' </summary>
    ''' <param name="TableId"></param>
    ''' <param name="Filter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValuesRows(ByVal TableId As String,
                                  ByVal Filter As String) As DataRow()

        ' Returns the rows for the lookup chosen by mLookupType, using mDataType,
        ' mTableDescriptionLen and mdrDataDict as LoadValuesStuff left them; Nothing is returned
        ' when the user declines a large fetch, when no lookup statement applies, or after an
        ' error is reported.
        Try
            Dim dtrowsTmp() As DataRow
            Dim dtadmTmp As DataTable
            Dim TableLookupCode As String = Nothing
            ' Single quotes in the id are doubled for the SQL literals; the unescaped id is still
            ' used as the cached table's name.
            Dim sqlTableId As String = If(TableId Is Nothing, Nothing, TableId.Replace("'", "''"))

            Dim strSelectFromDraderexSql As String


            Select Case mLookupType

                Case LookupType.CentralTables

                    ' A table already held in mdsCentralTables is filtered in memory; otherwise
                    ' its rows are counted and then fetched from the database.
                    If (Not mdsCentralTables.Tables.Contains(TableId.ToString)) Then

                        ' Filter is appended right after the TblId condition, so it must carry its
                        ' own leading connector; without a filter, rows whose TblArg is '01' are
                        ' left out of both the count and the fetch.
                        If (Filter IsNot Nothing) Then
                            mRecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From CentralTables Where TblId='" & sqlTableId & "'" & Filter)
                            ' For type S the code column is converted to an integer on the server,
                            ' otherwise trailing spaces are trimmed; descriptions are cut to the
                            ' length read in LoadValuesStuff, for example Substring(TblData,1,40).
                            If mDataType = DataTypes.S Then
                                strSelectFromDraderexSql = "Select Convert(TblArg, SQL_INTEGER) as TblArg, Substring(TblData,1," & mTableDescriptionLen & ") as TblData from CentralTables Where TblId= '" & sqlTableId & "'" & Filter
                            Else
                                strSelectFromDraderexSql = "Select rtrim(TblArg) as TblArg, Substring(TblData,1," & mTableDescriptionLen & ") as TblData from CentralTables Where TblId= '" & sqlTableId & "'" & Filter
                            End If
                        Else
                            mRecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From CentralTables Where TblArg <> '01' And TblId='" & sqlTableId & "'")
                            If mDataType = DataTypes.S Then
                                strSelectFromDraderexSql = "Select Convert(TblArg, SQL_INTEGER) as TblArg, Substring(TblData,1," & mTableDescriptionLen & ") as TblData from CentralTables Where TblArg <> '01' And TblId= '" & sqlTableId & "'"
                            Else
                                strSelectFromDraderexSql = "Select rtrim(TblArg) as TblArg, Substring(TblData,1," & mTableDescriptionLen & ") as TblData from CentralTables Where TblArg <> '01' And TblId= '" & sqlTableId & "'"
                            End If
                        End If

                        ' RETRIEVE ALL DATA FROM CENTRAL TABLES
                        If mRecordCount <= 2000 Then
                            ' Up to 2000 rows are fetched without asking; 2001 or more prompt the
                            ' user, and No returns Nothing without fetching. The fetched table is
                            ' named after the unescaped TableId before mCT.GetCentralTable is
                            ' called with that name and mdsCentralTables.
                            dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(strSelectFromDraderexSql, False)
                            dtadmTmp.TableName = TableId.ToString
                            mCT.GetCentralTable(dtadmTmp.TableName, mdsCentralTables)
                            dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                        Else
                            If XtraMessageBox.Show("There are '" & mRecordCount & "' records in this request which could take several minutes to retrieve. " & vbNewLine & "Do you want to continue?", "Retrieve Rows", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(strSelectFromDraderexSql, False)
                                dtadmTmp.TableName = TableId.ToString
                                mCT.GetCentralTable(dtadmTmp.TableName, mdsCentralTables)
                                dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                            Else
                                Return Nothing
                            End If
                        End If
                    Else
                        If (Filter IsNot Nothing) Then
                            ' Substring(4) drops the first four characters of Filter, the part
                            ' that joins it to the SQL condition, so " And X='1'" becomes " X='1'"
                            ' for DataTable.Select; mRecordCount is refreshed only when no filter
                            ' is given.
                            dtrowsTmp = mdsCentralTables.Tables(TableId).Select(Filter.Substring(4))
                        Else
                            dtadmTmp = mdsCentralTables.Tables(TableId)
                            dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                            mRecordCount = dtrowsTmp.Length
                        End If
                    End If
                    Return dtrowsTmp

                Case LookupType.BulkTables

                    ' Same flow as the central-table case, but against BiTables with TbTableId,
                    ' TbCd and TbDesc, with the copy kept in mdsBulkTables.
                    If (Not mdsBulkTables.Tables.Contains(TableId.ToString)) Then

                        If (Filter IsNot Nothing) Then
                            mRecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From BiTables Where TbTableId='" & sqlTableId & "'" & Filter)

                            If mDataType = DataTypes.S Then
                                strSelectFromDraderexSql = "Select Convert(TbCd, SQL_INTEGER) as TbCd, Substring(TbDesc,1," & mTableDescriptionLen & ") as TbDesc from BiTables Where TbTableId= '" & sqlTableId & "'" & Filter
                            Else
                                strSelectFromDraderexSql = "Select rtrim(TbCd) as TbCd, Substring(TbDesc,1," & mTableDescriptionLen & ") as TbDesc from BiTables Where TbTableId= '" & sqlTableId & "'" & Filter
                            End If
                        Else
                            mRecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From BiTables Where TbCd <> '01' And TbTableId='" & sqlTableId & "'")

                            If mDataType = DataTypes.S Then
                                strSelectFromDraderexSql = "Select Convert(TbCd, SQL_INTEGER) as TbCd, Substring(TbDesc,1," & mTableDescriptionLen & ") as TbDesc from BiTables Where TbCd <> '01' And TbTableId= '" & sqlTableId & "'"
                            Else
                                strSelectFromDraderexSql = "Select rtrim(TbCd) as TbCd, Substring(TbDesc,1," & mTableDescriptionLen & ") as TbDesc from BiTables Where TbCd <> '01' And TbTableId= '" & sqlTableId & "'"
                            End If
                        End If

                        ' Same 2000-row limit and confirmation prompt as for central tables, with
                        ' mBT.GetBulkTable in place of the central-table call.
                        If mRecordCount <= 2000 Then ' RETRIEVE ALL DATA FROM BI TABLES
                            dtadmTmp = cUtils.AcntDB.GetDataTable(strSelectFromDraderexSql, False)
                            dtadmTmp.TableName = TableId.ToString
                            mBT.GetBulkTable(dtadmTmp.TableName, mdsBulkTables)
                            dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                        Else
                            If XtraMessageBox.Show("There are '" & mRecordCount & "' records in this request which could take several minutes to retrieve. " & vbNewLine & "Do you want to continue?", "Retrieve Rows", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                dtadmTmp = cUtils.AcntDB.GetDataTable(strSelectFromDraderexSql, False)
                                dtadmTmp.TableName = TableId.ToString
                                mBT.GetBulkTable(dtadmTmp.TableName, mdsBulkTables)
                                dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                            Else
                                Return Nothing
                            End If
                        End If

                    Else
                        If (Filter IsNot Nothing) Then
                            dtrowsTmp = mdsBulkTables.Tables(TableId).Select(Filter.Substring(4))
                        Else
                            dtadmTmp = mdsBulkTables.Tables(TableId)
                            dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                            mRecordCount = dtrowsTmp.Length
                        End If
                    End If
                    Return dtrowsTmp

                Case SelectWizardControl.LookupType.Company
                    ' Company lookups pick a fixed statement by the entry's LookupFlag; GLACNT,
                    ' VENDOR and any other flag leave TableLookupCode as Nothing, so the method
                    ' returns Nothing.
                    Select Case mdrDataDict(0)("LookupFlag")

                        Case "CUST"
                            If mDataType = DataTypes.S Then
                                TableLookupCode = "Select Convert(CustomerCd, SQL_INTEGER), Customer from ctCustomer"
                            Else
                                TableLookupCode = "Select CustomerCd, Customer from ctCustomer"
                            End If
                        Case "PART"
                            TableLookupCode = "Select * from ctPart"
                        Case "GLACNT"
                            Exit Select   ' should never get here

                        Case "VENDOR"
                            Exit Select
                        Case Else

                    End Select

                    If Not TableLookupCode Is Nothing Then
                        ' The cache key is the table name parsed from the statement, for example
                        ' ctCustomer from "Select CustomerCd, Customer from ctCustomer".
                        mTblName = Me.GetTableNameFromSelectStatement(TableLookupCode)

                        ' First check if the code & desc scheme has already been retrieved from the server.
                        ' If so, use that version of the table instead of retrieving it again.

                        If (mdsDataDictionary.Tables.Contains(mTblName)) Then
                            ' A cached table is filtered in memory with Filter minus its first
                            ' four characters; both type branches run the same Select.
                            If (Filter IsNot Nothing) Then

                                If mDataType = DataTypes.S Then
                                    dtrowsTmp = mdsDataDictionary.Tables(mTblName).Select(Filter.Substring(4))
                                Else
                                    dtrowsTmp = mdsDataDictionary.Tables(mTblName).Select(Filter.Substring(4))
                                End If

                            Else
                                ' Unfiltered use of the cache takes the first two columns as the
                                ' code and description columns and counts every row.
                                dtadmTmp = mdsDataDictionary.Tables(mTblName)
                                Me.mLookupCodeColName = dtadmTmp.Columns(0).ColumnName
                                Me.mLookupDescColName = dtadmTmp.Columns(1).ColumnName
                                dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                                mRecordCount = dtrowsTmp.Length
                            End If
                        Else
                            If (Filter IsNot Nothing) Then
                                ' Here Filter, minus its first four characters, gets its own
                                ' Where, since these statements have no condition in front of it.
                                mRecordCount = Draderex.Utils.cUtils.AcntDB.ExecuteScaler("Select Count(*) From " & mTblName & " Where " & Filter.Substring(4))
                            Else
                                mRecordCount = Draderex.Utils.cUtils.AcntDB.ExecuteScaler("Select Count(*) From " & mTblName)
                            End If

                            If mRecordCount <= 2000 Then ' RETRIEVE ALL DATA FROM DD TABLES
                                ' Only an unfiltered result is named and added to
                                ' mdsDataDictionary, so later calls for that table read the full
                                ' copy; filtered results are neither kept nor used to set the code
                                ' and description column names.
                                If (Filter IsNot Nothing) Then
                                    dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(TableLookupCode & " Where " & Filter.Substring(4), False)
                                Else
                                    dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(TableLookupCode, False)
                                    dtadmTmp.TableName = mTblName
                                    Me.mLookupCodeColName = dtadmTmp.Columns(0).ColumnName
                                    Me.mLookupDescColName = dtadmTmp.Columns(1).ColumnName
                                    mdsDataDictionary.Tables.Add(dtadmTmp)
                                End If
                            Else
                                If XtraMessageBox.Show("There are '" & mRecordCount & "' records in this request which could take several minutes to retrieve. " & vbNewLine & "Do you want to continue?", "Retrieve Rows", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                    If (Filter IsNot Nothing) Then
                                        dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(TableLookupCode & " Where " & Filter.Substring(4), False)
                                    Else
                                        dtadmTmp = Draderex.Utils.cUtils.AcntDB.GetDataTable(TableLookupCode, False)
                                        dtadmTmp.TableName = mTblName
                                        Me.mLookupCodeColName = dtadmTmp.Columns(0).ColumnName
                                        Me.mLookupDescColName = dtadmTmp.Columns(1).ColumnName
                                        mdsDataDictionary.Tables.Add(dtadmTmp)
                                    End If
                                Else
                                    Return Nothing
                                End If
                            End If
                            ' Both filtered and unfiltered fetches end here and are returned as an
                            ' array of rows.
                            dtrowsTmp = ConvertDataTableToDataRow(dtadmTmp)
                        End If

                    End If   ' If Not TableLookupCode Is Nothing Then


                    Return dtrowsTmp

            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetValuesRows.", ex)
            Exit Function
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns the first word after the first "from", in any case: spaces are skipped and
    ''' characters gathered until the next space or the end, so "Select * from ctPart" gives
    ''' "ctPart"; with no "from" the result is Nothing.
    ''' </summary>
    Private Function GetTableNameFromSelectStatement(ByVal SelectStmt As String) As String
        Try

            Dim SelectIndex As Int32
            Dim TableName As String

            SelectIndex = SelectStmt.IndexOf("from", StringComparison.CurrentCultureIgnoreCase)

            If SelectIndex > -1 Then
                TableName = ""
                ' Parse the table name until the next space is encountered.
                For charCount As Int32 = SelectIndex + 4 To SelectStmt.Length - 1
                    ' Spaces before the name are passed over because only non-space characters are
                    ' added and the loop exits only after at least one has been added.
                    If SelectStmt.Chars(charCount) <> " "c Then
                        TableName = TableName & SelectStmt.Chars(charCount)
                        If SelectStmt.Length - 1 > charCount Then
                            If SelectStmt.Chars(charCount + 1) = " "c Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
            Return TableName

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetTableNameFromSelectStatement.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes the word just before the first comma and the first word after it, so "Select
    ''' CustomerCd, Customer from ctCustomer" gives CustomerCd and Customer; with no comma both
    ''' entries stay Nothing.
    ''' </summary>
    Private Function GetCodeAndDescriptionFieldNamesFromSelectStatement(ByVal SelectStmt As String) As String()

        Dim CodeAndDesc(1) As String
        Dim ColonIndex As Int32

        Try

            ColonIndex = SelectStmt.IndexOf(",")
            If ColonIndex > -1 Then
                ' Walking backwards stops at the first space, so only the word written directly
                ' before the comma is captured.
                For charCount As Int32 = ColonIndex - 1 To 0 Step -1
                    If SelectStmt.Chars(charCount) <> " "c Then
                        CodeAndDesc(0) = SelectStmt.Chars(charCount) & CodeAndDesc(0)
                    Else
                        Exit For
                    End If
                Next
                For charCount As Int32 = ColonIndex + 1 To SelectStmt.Length - 1
                    If SelectStmt.Chars(charCount) <> " "c Then
                        CodeAndDesc(1) = CodeAndDesc(1) & SelectStmt.Chars(charCount)
                    ElseIf Not String.IsNullOrEmpty(CodeAndDesc(1)) Then
                        Exit For
                    End If
                Next
            End If
            Return CodeAndDesc

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetCodeAndDescriptionFieldNamesFromSelectStatement.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the table's rows into an array sized to Rows.Count, so an empty table gives a
    ''' zero-length array and a Nothing table gives Nothing.
    ''' </summary>
    Private Function ConvertDataTableToDataRow(ByVal dt As DataTable) As DataRow()
        Try
            If dt Is Nothing Then
                Return Nothing
            End If
            Dim allRows As DataRow() = New DataRow(dt.Rows.Count - 1) {}
            Dim idx As Int32
            For Each row As DataRow In dt.Rows
                If row Is Nothing Then Continue For
                allRows(idx) = row
                idx += 1
            Next

            Return allRows
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConvertDataTableToDataRow.", ex)
        Finally
        End Try
    End Function
End Class   ' SelectWizardControl
