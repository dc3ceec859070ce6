' Lets the user tick lookup values (code and description pairs) for the current row of the parent
' selection grid held by mSWF, and writes the choice back into that row. On load it fetches every
' row for mTableId through mSWF.GetValuesRows and fills fgValues. It then ticks any codes already
' stored in the parent cell. The filter boxes build an extra SQL condition that is passed to the
' same GetValuesRows call to reload a narrower set. Continue stores the ticked codes as a
' comma-separated list, or "*" when every row of the full list is ticked, then hides the control
' and raises Hiding. SWF and TblId must be set before Load runs, because Load dereferences both.
Imports Draderex

Public Class SelectWizardValuesControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl

#Region " vars"


    ''' <summary>
    ''' Read only by the Company branch of cmdGetRows_Click, where value S turns the code filter
    ''' into a numeric lower bound instead of a Like pattern.
    ''' </summary>
    Private mDataType As DataTypes

    Public Enum DataTypes
        B
        C
        D
        I
        M
        N
        S
        X
        Y
        Z
    End Enum

    ''' <summary>
    ''' Column numbers used both in fgValues and in the parent's fgSelect. In fgSelect, the
    ''' Descriptions column holds the selected-values string that SelectExistingValues reads and
    ''' cmdContinue_Click writes.
    ''' </summary>
    Public Enum GridCols As Integer
        Selects = 1
        Codes = 2
        Descriptions = 3
    End Enum

    Private mSWF As SelectWizardControl

#Region " Lookup Enum related..."

    ''' <summary>
    ''' Filled in Load by casting SWF.Lookup, so the parent's numeric lookup value must match the
    ''' default enum values here: Company is 0 and CentralTables is 1.
    ''' </summary>
    Private mLookupType As LookupType
    Public Enum LookupType
        Company
        CentralTables
    End Enum

    Private mRecordCount As Int64
    ''' <summary>
    ''' Highest row count seen so far in LoadGridRows. The first load passes no filter, so this
    ''' becomes the full table size that later filtered loads are measured against.
    ''' </summary>
    Private mRecordCountNonFiltered As Int64

    Const MaxRecordsToGet As Integer = 200

    Private mTableId As String

    ''' <summary>
    ''' The parent fgSelect row captured at load. Both the pre-ticking and the Continue write-back
    ''' use this row, even if the parent grid's cursor moves later.
    ''' </summary>
    Private mCrntGridRow As Integer

    ''' <summary>
    ''' Column names copied from SWF that the Company filter clauses are built from. If either is
    ''' Nothing, the Company branch adds no condition at all.
    ''' </summary>
    Private mLookupCodeColName As String
    Private mLookupDescColName As String
#End Region

    Public Property SWF() As SelectWizardControl
        Get
            Return mSWF
        End Get
        Set(ByVal value As SelectWizardControl)
            mSWF = value
        End Set
    End Property

    Public Property TblId() As String
        Get
            Return mTableId
        End Get
        Set(ByVal value As String)
            mTableId = value
        End Set
    End Property

#End Region

#Region " Custom Events"

    ''' <summary>
    ''' Cancelled is True when the control closes through Cancel, the close button or Esc, and False
    ''' after Continue has stored the selection.
    ''' </summary>
    Public Event Hiding(ByVal Cancelled As Boolean)

#End Region

#Region " Construction/Load"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Caption and lookup settings come from mSWF before any rows load, because the filters and the
    ''' grid depend on them.
    ''' </summary>
    Private Sub SelectValues_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            cmdGetRows.Enabled = False

            'get Title for caption and Will also set SWF.fgSelect.tag and set other vars as req'd.
            Me.Text = mSWF.LoadValuesStuff

            'copy stuff from SWF to this for easy access.
            mLookupType = CType(SWF.Lookup, LookupType)
            mLookupCodeColName = SWF.LookupCodeColName
            mLookupDescColName = SWF.LookupDescColName

            mCrntGridRow = mSWF.fgSelect.Row 'use this to update the row in the Selected Values grid. Values are appended to the existing string.
            ' If no table id is set, the grid is emptied instead of queried. mTableId must not be
            ' Nothing here.
            If mTableId.Length > 0 Then
                ' Passing Nothing as the filter fetches every row for the table. This first call
                ' also seeds mRecordCountNonFiltered with the full count.
                LoadGridRows(mSWF.GetValuesRows(mTableId, Nothing)) 'Gets all the rows for TblId
                'Sort grid on code
                fgValues.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, GridCols.Codes)

                'Is grid without rows?
                If fgValues.Rows.Count = fgValues.Rows.Fixed Then lblStatus.Text = "No rows found"
            Else 'no file 
                'set grid to no rows.
                fgValues.Rows.Count = fgValues.Rows.Fixed
                lblStatus.Text = "No rows found"
            End If

            ' The filter boxes and the select/clear buttons are enabled only when the grid holds
            ' at least one data row beyond the fixed header.
            cmdGetRows.Enabled = fgValues.Rows.Count > fgValues.Rows.Fixed
            txtCodeFilter.Enabled = cmdGetRows.Enabled
            txtDescFilter.Enabled = cmdGetRows.Enabled
            cmdSelectAll.Enabled = cmdGetRows.Enabled
            cmdClearSelected.Enabled = cmdGetRows.Enabled

            ' Puts the cursor on the tick cell of the first data row so the keyboard can work the
            ' list at once.
            If fgValues.Rows.Count > 1 Then fgValues.Select(1, GridCols.Selects)

            'Set the status label forecolor so errors show up red
            lblStatus.ForeColor = amsSelectWizardTextBox.StatusForeColor
            lblStatus.BackColor = amsSelectWizardTextBox.StatusBackColor

            txtCodeFilter.Focus()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnLoad.", ex)
        Finally
        End Try

    End Sub

#End Region

#Region " Load stuff"

    ''' <summary>
    ''' Rebuilds fgValues from a DataRow array. Item(0) of each row goes into Codes and Item(1) into
    ''' Descriptions, shifted down one row past the fixed header. A Nothing array leaves a single
    ''' blank data row and a status of "No rows were retieved". After every load the ticks are
    ''' rebuilt from the parent cell by SelectExistingValues.
    ''' </summary>
    Private Sub LoadGridRows(ByVal dr As DataRow())
        'loads the grid

        Try
            Dim lRow As Integer
            Dim strArray() As String

            ' Dropping to the header row clears the previous rows and their ticks before the new
            ' set is written.
            fgValues.Rows.Count = 1 'no stray rows
            If Not dr Is Nothing Then
                ' Example: the first load returns 50 rows, so the count becomes 50. A filtered
                ' load of 12 rows leaves it at 50, and the status below reads "Filtered: 12 of 50
                ' records".
                If dr.Length > mRecordCountNonFiltered Then 'unfiltered count gets the largest count of rows of all rows from the dr index (i.e all rows from SelectWizardControl.vb _mdsTblValues
                    mRecordCountNonFiltered = dr.Length
                    ' Rows may not be in the order they were selected from SQL so resort the grid.
                    fgValues.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 2)
                End If

                ' The extra row makes room for the fixed header row.
                fgValues.Rows.Count = dr.Length + 1
                For lRow = 0 To dr.Length - 1 ' Adds 1 to the row index to skip the fixed row.
                    ' Nothing entries in the array leave that grid row blank rather than stopping
                    ' the load.
                    If Not dr(lRow) Is Nothing Then
                        fgValues.Item(lRow + 1, GridCols.Codes) = dr(lRow).Item(0)
                        fgValues.Item(lRow + 1, GridCols.Descriptions) = dr(lRow).Item(1)
                    End If
                Next
            Else
                fgValues.Rows.Count = 2
            End If

            ' Select All is enabled only when the grid holds the full, unfiltered set.
            ' cmdContinue_Click relies on this flag to decide whether "*" may be stored.
            cmdSelectAll.Enabled = False
            If Not dr Is Nothing Then
                If dr.Length <> mRecordCountNonFiltered Then
                    lblStatus.Text = "Filtered: " & dr.Length & " of " & mRecordCountNonFiltered & " records"
                Else
                    lblStatus.Text = "OK"
                    cmdSelectAll.Enabled = True
                End If
            Else
                lblStatus.Text = "No rows were retieved"
            End If

            SelectExistingValues()

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in LoadGridRows.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Ticks rows whose code appears in the parent's current cell. It never unticks anything. A
    ''' value of "*" ticks every row. Otherwise the cell is split once on commas and once on spaces,
    ''' so codes separated either way are found. Each token is compared with every code after
    ''' trimming, ignoring case. When both sides are numeric, leading zeros are stripped through
    ''' mSWF.StripLeadingZeros before comparing. Example: the stored value "A1, 007" yields the
    ''' comma tokens "A1" and " 007", and the trimmed "007" can match a code of 7.
    ''' </summary>
    Private Sub SelectExistingValues()
        'Check any existing values are checked.

        Try
            Dim lRow As Integer
            Dim strArray() As String
            Dim strArray2() As String
            Dim lArray As Integer
            Dim lArrayMax As Integer
            Dim lArray2 As Integer
            Dim lArrayMax2 As Integer

            If Not mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions) Is Nothing AndAlso mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions).ToString.Length > 0 Then 'Existing values so check them
                If mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions).ToString.Trim = "*" Then 'all
                    For lRow = 1 To fgValues.Rows.Count - 1
                        fgValues.Item(lRow, GridCols.Selects) = True
                    Next
                Else
                    'selects the values on the grid    
                    strArray = mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions).ToString.Split(",")
                    strArray2 = mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions).ToString.Split(" ")
                    For lArray = 0 To strArray.Length - 1
                        For lRow = 1 To fgValues.Rows.Count - 1
                            If Trim(Convert.ToString(fgValues.Item(lRow, GridCols.Codes))).ToUpper = Trim(strArray(lArray).ToUpper) Then
                                fgValues.Item(lRow, GridCols.Selects) = True
                            Else
                                If IsNumeric(fgValues.Item(lRow, GridCols.Codes)) And IsNumeric(Trim(strArray(lArray))) Then 'The arg value can be > 5 chars which will cause numbers to be strings so the values must be tested to see if they are numbers as well.
                                    If mSWF.StripLeadingZeros(fgValues.Item(lRow, GridCols.Codes)) = mSWF.StripLeadingZeros(strArray(lArray)) Then 'Numeric are often input with leading 0 or 00 or spaces so they must be stripped for the compare to work
                                        fgValues.Item(lRow, GridCols.Selects) = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                    For lArray2 = 0 To strArray2.Length - 1
                        For lRow = 1 To fgValues.Rows.Count - 1
                            If Trim(Convert.ToString(fgValues.Item(lRow, GridCols.Codes))).ToUpper = Trim(strArray2(lArray2).ToUpper) Then
                                fgValues.Item(lRow, GridCols.Selects) = True
                            Else
                                If IsNumeric(fgValues.Item(lRow, GridCols.Codes)) And IsNumeric(Trim(strArray2(lArray2))) Then 'The arg value can be > 5 chars which will cause numbers to be strings so the values must be tested to see if they are numbers as well.
                                    If mSWF.StripLeadingZeros(fgValues.Item(lRow, GridCols.Codes)) = mSWF.StripLeadingZeros(strArray2(lArray2)) Then 'Numeric are often input with leading 0 or 00 or spaces so they must be stripped for the compare to work
                                        fgValues.Item(lRow, GridCols.Selects) = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SelectExistingValues.", ex)
        Finally
        End Try

    End Sub

#End Region

#Region " Command Buttons"

    ''' <summary>
    ''' The base close button takes the cancel path, so Hiding(True) is raised and the parent value
    ''' stays unchanged.
    ''' </summary>
    Protected Overrides Sub OnCloseBtn_Click(ByVal sender As Object, ByVal e As EventArgs)

        cmdCancel_Click(sender, Nothing)

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The control is hidden before the event is raised, so listeners see it already closed.
        Me.Hide()
        RaiseEvent Hiding(True)
    End Sub

    ''' <summary>
    ''' Builds the value written back to the parent cell. Example: with three rows all ticked and
    ''' the full list loaded, the result is "*". With only the first and third rows ticked, it is
    ''' "A, C" for codes A and C. Codes are trimmed at the end before joining.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdContinue.Click

        Try
            Me.Cursor = Cursors.WaitCursor
            Dim lBlnAllSel As Boolean
            Dim lStrValue As String = ""

            ' This branch still appends each ticked code, so a partial selection of the full list
            ' ends up as the same comma list that the else branch produces.
            If cmdSelectAll.Enabled Then 'cmdSelectAll is enabled if all rows were retieved so all can be selected. 
                lBlnAllSel = True
                For lRow = 1 To fgValues.Rows.Count - 1
                    If Not fgValues.Item(lRow, GridCols.Selects) Then lBlnAllSel = False Else lStrValue &= fgValues.Item(lRow, GridCols.Codes).ToString.TrimEnd & ", "
                Next
                If lBlnAllSel Then
                    lStrValue = "*" 'Means all. Works for SQL ranges and C#Draderex itterators.
                End If
            Else
                For lRow = 1 To fgValues.Rows.Count - 1
                    If fgValues.Item(lRow, GridCols.Selects) = True Then lStrValue &= fgValues.Item(lRow, GridCols.Codes).ToString.TrimEnd & ", "
                Next
            End If

            ' Removes the trailing separator. If nothing is ticked, the empty string is stored and
            ' the parent cell is cleared.
            If lStrValue.EndsWith(", ") Then lStrValue = lStrValue.Substring(0, lStrValue.Length - 2)

            'store comma delimited list of selected occurrences
            mSWF.fgSelect.Item(mCrntGridRow, GridCols.Descriptions) = lStrValue
            ' The edits are now committed to the parent, so the dirty flag is reset.
            mIsDirty = False

            Me.Hide()
            RaiseEvent Hiding(False)

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdContinue_Click.", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "override Process..."

    ''' <summary>
    ''' Catches key-down messages for Enter and Esc before the child controls handle them. Returning
    ''' True marks the key as handled. Enter on any other control falls through to the base
    ''' handling. If an exception is caught, the function returns False.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        'check for Enter and Esc keys
        Try

            If msg.Msg = &H100 Then 'WM_KEYDOWN
                Select Case msg.WParam.ToInt32
                    Case Keys.Enter
                        'Use this to detect what control has the focus or use msg.LParam
                        If Me.ActiveControl Is txtCodeFilter Or Me.ActiveControl Is txtDescFilter Then
                            cmdGetRows_Click(Me, Nothing)
                            Return True
                        ElseIf Me.ActiveControl Is fgValues Then 'Any of these will close the form
                            cmdContinue_Click(Me, Nothing)
                            Return True
                        End If
                    Case Keys.Escape
                        ' Esc cancels from any control, with the same effect as the Cancel button.
                        cmdCancel_Click(Me, Nothing)
                        Return True
                End Select
            End If

            Return MyBase.ProcessCmdKey(msg, keyData)

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ProcessCmdKey.", ex)
        Finally
        End Try

    End Function

#End Region


#Region "Filter stuff"

    ''' <summary>
    ''' The Down arrow from a filter box moves into the grid. Together with the grid and button key
    ''' handlers this forms an arrow-key loop: filters, grid, buttons, and back.
    ''' </summary>
    Private Sub txtCodeFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCodeFilter.KeyDown
        If e.KeyCode = Keys.Down Then
            fgValues.Focus()
        End If
    End Sub

    Private Sub txtDescFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDescFilter.KeyDown
        If e.KeyCode = Keys.Down Then
            fgValues.Focus()
        End If
    End Sub

    Private Sub txtDescFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescFilter.TextChanged
        Try
            ' Any text change re-enables Get Rows. A successful fetch disables it, so an enabled
            ' button signals a filter that has not yet been applied.
            cmdGetRows.Enabled = True

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in txtDescFilter_TextChanged.", ex)
        Finally
        End Try

    End Sub

    Private Sub txtCodeFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodeFilter.TextChanged
        Try
            cmdGetRows.Enabled = True


        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in txtCodeFilter_TextChanged.", ex)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Builds lStr, an extra condition beginning with "And" that GetValuesRows receives as its
    ''' filter, then reloads the grid with the matching rows. Quote and wildcard characters are
    ''' rejected first, so user text cannot end the quoted literals or change the Like patterns
    ''' built below.
    ''' </summary>
    Private Sub cmdGetRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetRows.Click

        Dim lStr As String
        lStr = ""

        Try
            'Do not pass quotes or percent to SQL
            
            If txtCodeFilter.Text.Contains("'") OrElse _
                            txtCodeFilter.Text.Contains("%") OrElse _
                            txtCodeFilter.Text.Contains("*") OrElse _
                            txtCodeFilter.Text.Contains("?") OrElse _
                            txtCodeFilter.Text.Contains("[") OrElse _
                            txtCodeFilter.Text.Contains("]") Then
                lblStatus.Text = "The following are not allowed: ' % * ? [ ]"
                Exit Sub
            End If

            If txtDescFilter.Text.Contains("'") OrElse _
                            txtDescFilter.Text.Contains("%") OrElse _
                            txtDescFilter.Text.Contains("*") OrElse _
                            txtDescFilter.Text.Contains("?") OrElse _
                            txtDescFilter.Text.Contains("[") OrElse _
                            txtDescFilter.Text.Contains("]") Then
                lblStatus.Text = "The following are not allowed: ' % * ? [ ]"
                Exit Sub
            End If

            Select Case mLookupType
                Case LookupType.CentralTables

                    ' The TblArg column type is read from the parent's central-tables DataSet.
                    ' Int32 columns get a >= lower bound. Other types get a prefix Like, so the
                    ' code filter "AB" becomes "And TblArg Like 'AB%' ".
                    If SWF.mdsCentralTables.Tables(mTableId).Columns("TblArg").DataType.Name = "Int32" Then 'Central tables take numeric 'args' while company takes strings.
                        If txtCodeFilter.Text.Length > 0 Then
                            If txtCodeFilter.Text.StartsWith("*") Then
                                lStr = "And TblArg >= " & Int32.MinValue
                            Else
                                lStr = "And TblArg >= '" & txtCodeFilter.Text & "' "
                            End If
                        Else
                            ' With no code filter, a lower bound of Int32.MinValue matches every
                            ' integer argument.
                            lStr = "And TblArg >= " & Int32.MinValue
                        End If

                    Else
                        'assume alpha
                        If txtCodeFilter.Text.Length > 0 Then
                            If txtCodeFilter.Text.StartsWith("*") Then
                                lStr = "And TblArg Like '%'"
                            Else
                                lStr = "And TblArg Like '" & txtCodeFilter.Text & "%' "
                            End If
                        Else
                            lStr = "And TblArg Like '%'"
                        End If
                    End If

                    ' The description filter is a contains match appended to the code condition.
                    ' Example: on a string TblArg column with no code filter and the description
                    ' "red", the result is "And TblArg Like '%' And tblData Like '%red%'".
                    If txtDescFilter.Text.Length > 0 Then
                        If txtDescFilter.Text.StartsWith("*") Then
                            If lStr.Length = 0 Then
                                lStr = "And TblArg Like '%'"
                            Else
                                lStr = " And TblArg Like '%'"
                            End If
                        Else
                            If lStr.Length = 0 Then
                                lStr &= "And tblData Like '%" & Me.txtDescFilter.Text & "%'"
                            Else
                                lStr &= " And tblData Like '%" & Me.txtDescFilter.Text & "%'"
                            End If
                        End If
                    End If


                Case LookupType.Company
                    ' Company lookups filter on the column names supplied by SWF rather than on
                    ' the fixed TblArg and tblData names.
                    If Not mLookupCodeColName Is Nothing And Not mLookupDescColName Is Nothing Then

                        If txtCodeFilter.Text.Length > 0 Then
                            If txtCodeFilter.Text.StartsWith("*") Then
                                lStr = "And " & mLookupCodeColName & " Like '%'"
                            Else

                                If mDataType = DataTypes.S Then
                                    Dim lCodeValue As Decimal
                                    ' The number is parsed in the current culture and written back
                                    ' in the invariant culture. Example: "1,500" in a culture that
                                    ' uses commas to group thousands becomes ">=1500".
                                    If Not Decimal.TryParse(txtCodeFilter.Text, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.CurrentCulture, lCodeValue) Then
                                        lblStatus.Text = "The Code Filter must be a number."
                                        Exit Sub
                                    End If
                                    lStr = "And " & mLookupCodeColName & " >=" & lCodeValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    ' For other data types, the code filter matches anywhere in
                                    ' the code, not just at the start.
                                    lStr = "And " & mLookupCodeColName & " Like '%" & txtCodeFilter.Text & "%' "
                                End If
                            End If
                        Else
                            ' With no code filter, Like '%' matches every non-null code.
                            lStr = "And " & mLookupCodeColName & " Like '%'"
                        End If

                        If txtDescFilter.Text.Length > 0 Then
                            If txtDescFilter.Text.StartsWith("*") Then
                                If lStr.Length = 0 Then
                                    lStr = "And " & mLookupDescColName & " Like '%'"
                                End If
                            Else
                                ' Appends a contains match on the description column to the code
                                ' condition.
                                lStr &= "And " & mLookupDescColName & " Like '%" & Me.txtDescFilter.Text & "%'"
                            End If
                        End If

                    End If
            End Select

            ' This is reached when the Company branch had no column names to build a condition
            ' from.
            If lStr.Length = 0 Then
                lblStatus.Text = "Either a Code and/or Description Filter is required."
                Exit Sub
            End If

            ' Reloads the grid with the filtered rows. LoadGridRows compares the new row count
            ' with the unfiltered maximum to set the status text and Select All.
            LoadGridRows(SWF.GetValuesRows(mTableId, lStr))
            cmdGetRows.Enabled = False

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdGetRows_Click.", ex)
        Finally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Starts at the first non-fixed row and writes only cells that are currently ticked.
    ''' </summary>
    Private Sub cmdClearSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearSelected.Click
        Try
            For lRow = fgValues.Rows.Fixed To fgValues.Rows.Count - 1
                If fgValues.Item(lRow, GridCols.Selects) Then fgValues.Item(lRow, GridCols.Selects) = False
            Next

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdClearSelected_Click.", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors Clear Selected: ticks every data row that is not already ticked.
    ''' </summary>
    Private Sub cmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click
        Try
            For lRow = fgValues.Rows.Fixed To fgValues.Rows.Count - 1
                If Not fgValues.Item(lRow, GridCols.Selects) Then fgValues.Item(lRow, GridCols.Selects) = True
            Next

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdSelectAll_Click.", ex)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The Up arrow from either command button returns focus to the grid.
    ''' </summary>
    Private Sub cmdCancel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdCancel.KeyDown
        If e.KeyCode = Keys.Up Then
            fgValues.Focus()
        End If
    End Sub

    Private Sub cmdContinue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdContinue.KeyDown
        If e.KeyCode = Keys.Up Then
            fgValues.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs on KeyUp rather than KeyDown, so the Down arrow moves focus after the key is released
    ''' on the button.
    ''' </summary>
    Private Sub cmdGetRows_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdGetRows.KeyUp
        If e.KeyCode = Keys.Down Then
            fgValues.Focus()
        End If
    End Sub

#Region "Dirty Flag"

    ''' <summary>
    ''' Set by grid edits and cleared when Continue stores the selection. It is exposed to the
    ''' wizard through iWizardControl.IsDirty.
    ''' </summary>
    Private mIsDirty As Boolean

    Public Property IsDirty() As Boolean Implements iWizardControl.IsDirty
        Get
            Return mIsDirty
        End Get
        Set(ByVal value As Boolean)
            mIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Any edit of a grid cell, such as toggling a tick, marks the control as having changes that
    ''' have not been stored.
    ''' </summary>
    Private Sub fgValues_ChangeEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgValues.ChangeEdit
        mIsDirty = True
    End Sub

#End Region

    Private Sub fgValues_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgValues.KeyDown
        ' The Up arrow on the first data row jumps to the code filter. The Down arrow on the last
        ' row jumps to Continue, which completes the arrow-key navigation loop.
        If e.KeyCode = Keys.Up And fgValues.Row = 1 Then 'Top row
            txtCodeFilter.Focus()
        ElseIf e.KeyCode = Keys.Down And fgValues.Row = fgValues.Rows.Count - 1 Then 'Bottom row
            cmdContinue.Focus()
        End If
    End Sub

End Class
