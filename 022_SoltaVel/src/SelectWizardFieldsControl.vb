''' <summary>
''' Lets the user pick one field from the "DataDict" table of the parent SelectWizardControl's data
''' dictionary and writes it into the parent's fgSelect grid. On load it records the parent's
''' current fgSelect row, fills fgFields with every dictionary row and highlights fields already in
''' fgSelect. The code and description boxes build a DataTable.Select filter that reloads fgFields
''' through the same loader. Continue either overwrites the recorded fgSelect row or fills the first
''' empty one, then hides the control and raises Hiding. SWF must be set before the control loads,
''' because loading and every handler read the parent's grid and data set through it.
''' </summary>
Public Class SelectWizardFieldsControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl
    ''' <summary>
    ''' Only S is tested in this control: in cmdGetRows_Click it turns the code filter from a Like
    ''' match into a &gt;= comparison.
    ''' </summary>
    Public Enum DataTypes
        B   'dBase
        C   'Character
        D   'Date
        I   'Long Integer
        M   'Fox pro Memo
        N   'Numeric
        S   'SQL Server types
        X   'Btrieve Longname
        Y   'Btrieve Logical
        Z   'Btrieve Short Name
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so Description is 2, DataSets 3 and DsetDesc 4. The same numbers also
    ''' index columns of the parent's fgSelect, so both grids have to keep this layout.
    ''' </summary>
    Public Enum GridCols
        Fields = 1
        Description
        DataSets
        DsetDesc
    End Enum
    ''' <summary>
    ''' The parent wizard control whose fgSelect grid and mdsDataDictionary data set this control
    ''' reads and writes.
    ''' </summary>
    Public Property SWF() As SelectWizardControl
        Get
            Return mSWF
        End Get
        Set(ByVal value As SelectWizardControl)
            mSWF = value
        End Set
    End Property
    Dim mDataType As DataTypes
    Dim mSWF As SelectWizardControl
    Dim mRecordCount As Long
    ''' <summary>
    ''' Set only by an unfiltered load; the status line compares each later filtered count against
    ''' it.
    ''' </summary>
    Dim mRecordCountNonFiltered As Long
    ''' <summary>
    ''' Captured at load time, before any reload. ChangingAnExistingField and cmdContinue_Click use
    ''' it to decide between editing this row and adding a new one.
    ''' </summary>
    Dim mCrntGridRow As Integer              'THe grid row on the SelectWizardControl.fgSelect

    ''' <summary>
    ''' Cancelled is True from Cancel, Escape and the close button, and False from Continue.
    ''' </summary>
    Public Event Hiding(ByVal Cancelled As Boolean)
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        'Highight the entire row when selecting with a ctype style
        Dim vStyle As C1.Win.C1FlexGrid.CellStyle
        ' The style is registered once under this name. HighlightSelectedRows applies it, and
        ' ClearHighlightedRows finds highlighted rows again by checking this name.
        vStyle = fgFields.Styles.Add("SelectedFields")
        With vStyle
            .BackColor = Color.LimeGreen
            .ForeColor = Color.White
            .Font = New Font(fgFields.Font, FontStyle.Bold)
        End With
    End Sub

    Private Sub SelectFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Get Rows stays disabled until the text in either filter box changes.
            Me.cmdGetRows.Enabled = False
            'If we aleady have some field added to the SelectWizardControl, then highlight these
            fgFields.Cols(GridCols.DsetDesc).Width = -1
            fgFields.ExtendLastCol = True
            fgFields.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
            'load the  grid with all the data  
            mCrntGridRow = mSWF.fgSelect.Row        'What row was added or modified
            LoadGridRows()
            fgFields.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, GridCols.DataSets)
            ' Row 0 is the header row, so this puts the cursor on the first data row.
            fgFields.Row = 1
            lblStatus.ForeColor = amsSelectWizardTextBox.StatusForeColor
            lblStatus.BackColor = amsSelectWizardTextBox.StatusBackColor
            Me.txtCodeFilter.Focus()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in OnLoad.", ex)
        Finally
        End Try
    End Sub
    Private Sub HighlightSelectedRows()
        Try
            ' Each fgSelect row is compared with each fgFields row on the Fields column, and every
            ' match gets the SelectedFields style. For example, 3 chosen fields against 200 listed
            ' rows makes 600 comparisons.
            For vSWgRow As Integer = 0 To mSWF.fgSelect.Rows.Count - 1
                For vSFgRow As Integer = 0 To fgFields.Rows.Count - 1
                    If mSWF.fgSelect(vSWgRow, GridCols.Fields) = fgFields(vSFgRow, GridCols.Fields) Then
                        fgFields.Rows(vSFgRow).Style = fgFields.Styles("SelectedFields")
                    End If
                Next
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in HighlightSelectedRows.", ex)
        Finally
        End Try
    End Sub
    Private Sub ClearHighlightedRows()
        Try
            For vSFgRow As Integer = 0 To fgFields.Rows.Count - 1
                ' Only rows that carry the SelectedFields style go back to Normal, so any other
                ' row styles stay as they are.
                If Not fgFields.Rows(vSFgRow).Style Is Nothing AndAlso fgFields.Rows(vSFgRow).Style.Name = "SelectedFields" Then
                    fgFields.Rows(vSFgRow).Style = fgFields.Styles("Normal")
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ClearHighlightedRows.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' With no filter, every DataDict row is shown and the unfiltered count is refreshed. Otherwise
    ''' the filter string is passed unchanged to DataTable.Select.
    ''' </summary>
    Private Sub LoadGridRows(Optional ByVal Filter As String = Nothing)
        Try
            'clear the grid
            Dim vDT As DataTable
            Dim vRows() As DataRow
            Dim vDr As DataRow
            Dim vRowCount As Integer
            ' Drops every row except the first before the grid is refilled.
            fgFields.Rows.Count = 1
            If Filter Is Nothing Then
                vDT = mSWF.mdsDataDictionary.Tables("DataDict")
                vRows = ConvertDataTableToDataRow(vDT)
                mRecordCountNonFiltered = vRows.Length  'Assign the records count when non filtered to a 'remember' variable
                fgFields.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, GridCols.DataSets)
            Else
                vRows = mSWF.mdsDataDictionary.Tables("DataDict").Select(Filter)
            End If
            If Not vRows Is Nothing Then
                With fgFields
                    mRecordCount = vRows.Length
                    ' The grid holds the data rows plus the fixed rows, and data row i goes to
                    ' grid row i + Fixed. With 50 matches and 1 fixed row, Rows.Count is 51 and
                    ' the data fills rows 1 to 50.
                    .Rows.Count = vRows.Length + .Rows.Fixed
                    For vRowCount = 0 To vRows.Length - 1
                        vDr = vRows(vRowCount)
                        fgFields(vRowCount + .Rows.Fixed, GridCols.Fields) = vDr("FieldId")
                        fgFields(vRowCount + .Rows.Fixed, GridCols.DataSets) = vDr("DsetId")
                        fgFields(vRowCount + .Rows.Fixed, GridCols.Description) = vDr("Description")
                        fgFields(vRowCount + .Rows.Fixed, GridCols.DsetDesc) = vDr("DsetDesc")
                    Next
                End With
            Else
                ' If no row array came back, the grid keeps one blank data row.
                fgFields.Rows.Count = 2
            End If
            If Not vRows Is Nothing Then
                ' For example, 12 matches out of 340 shows "Filtered: 12 of 340 records". A filter
                ' that matches every row shows "OK".
                If Not vRows.Length = mRecordCountNonFiltered Then
                    lblStatus.Text = "Filtered: " & vRows.Length & " of " & mRecordCountNonFiltered & " records"
                Else
                    lblStatus.Text = "OK"
                End If
            Else : lblStatus.Text = "No rows were retieved"
            End If
            ' Reloading rewrites the rows, so the highlight is applied again on each load.
            HighlightSelectedRows()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in LoadGridRows.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing for a Nothing table. Otherwise it returns an array sized to Rows.Count,
    ''' filled in table order.
    ''' </summary>
    Private Function ConvertDataTableToDataRow(ByVal dt As DataTable) As DataRow()
        Try
            If dt Is Nothing Then
                Return Nothing
            End If
            'Copy the DataTable to an array of items of DataRow type
            Dim vDRa(dt.Rows.Count - 1) As DataRow
            Dim i As Integer
            For Each dr As DataRow In dt.Rows
                If Not dr Is Nothing Then
                    vDRa(i) = dr
                    i += 1
                End If
            Next
            Return vDRa
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ConvertDataTableToDataRow.", ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Sends the close button through the cancel path, so Hiding(True) is raised there too.
    ''' </summary>
    Protected Overloads Overrides Sub OnCloseBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        cmdCancel_Click(sender, Nothing)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The control is hidden and listeners are told first. The highlight is cleared afterwards,
        ' and the next load highlights again from fgSelect.
        Me.Hide()
        RaiseEvent Hiding(True)
        ClearHighlightedRows()
    End Sub

    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Edit mode is chosen when the recorded fgSelect row already holds a non-empty field.
            ' Otherwise the selection is added as a new entry.
            If Me.ChangingAnExistingField Then
                ' The picked field replaces the row's field, and the picked DataSets value goes
                ' into fgSelect's DsetDesc column.
                mSWF.fgSelect(mCrntGridRow, GridCols.Fields) = Me.fgFields(fgFields.Row, GridCols.Fields)
                mSWF.fgSelect(mCrntGridRow, GridCols.DsetDesc) = Me.fgFields(fgFields.Row, GridCols.DataSets)
            Else
                Dim vFound As Boolean = False
                ' Row 0 is the header, so Row > 0 means a data row is selected. Without one,
                ' nothing is added, but the control still closes as a Continue.
                If fgFields.Row > 0 Then    'if no timeand/or there are no rows retieved then skipe adding user selection
                    ' vFound becomes True once the picked field is seen in a row scanned so far.
                    ' The first empty Fields cell reached while vFound is False gets the
                    ' selection, and the loop stops there. For example, with rows 1 = A and 2 =
                    ' empty, picking A leaves row 2 empty, while picking B fills row 2.
                    For vSWGRow As Integer = 1 To mSWF.fgSelect.Rows.Count - 1
                        If mSWF.fgSelect(vSWGRow, GridCols.Fields) = fgFields(fgFields.Row, GridCols.Fields) Then
                            vFound = True
                        End If
                        If mSWF.fgSelect(vSWGRow, GridCols.Fields) Is Nothing And vFound = False Then
                            'We need to override the initial prepared empty  row
                            '  which has empty values:  Descriptions
                            '                           DsetDesc
                            '                           Search and Filters
                            mSWF.fgSelect(vSWGRow, GridCols.Fields) = Me.fgFields(fgFields.Row, GridCols.Fields)
                            mSWF.fgSelect(vSWGRow, GridCols.DsetDesc) = Me.fgFields(fgFields.Row, GridCols.DataSets)
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Confirming the choice clears the dirty flag set by grid edits.
            mIsDirty = False
            Me.Hide()
            RaiseEvent Hiding(False)
            ClearHighlightedRows()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdContinue_Click.", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Function ChangingAnExistingField() As Boolean
        Try
            ' A non-empty value in the recorded row means edit mode. If an exception is caught,
            ' the function ends without a Return and so gives False, which means add mode.
            If Not Me.mSWF.fgSelect(mCrntGridRow, SelectWizardControl.GridCols.Fields) Is Nothing AndAlso Me.mSWF.fgSelect(mCrntGridRow, SelectWizardControl.GridCols.Fields).ToString.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in EditingOrAddingField.", ex)
        Finally
        End Try
    End Function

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
    ''' Any in-place edit in fgFields marks the control dirty.
    ''' </summary>
    Private Sub fgFields_ChangeEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgFields.ChangeEdit
        mIsDirty = True
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Try
            ' &H100 is the Windows key-down message. Returning True consumes the key, so the grid
            ' does not also act on Enter, and all other keys go to the base class.
            If msg.Msg = &H100 Then
                Dim vKey As Integer = msg.WParam.ToInt32()
                If vKey = Keys.Enter Then
                    ' Enter in either filter box runs Get Rows. Enter in the grid confirms the
                    ' current row.
                    If Me.ActiveControl Is Me.txtCodeFilter Or Me.ActiveControl Is Me.txtDescFilter Then
                        Me.cmdGetRows_Click(Me, Nothing)
                        Return True
                    ElseIf Me.ActiveControl Is Me.fgFields Then
                        Me.cmdContinue_Click(Me, Nothing)
                        Return True
                    End If
                ElseIf vKey = Keys.Escape Then
                    Me.cmdCancel_Click(Me, Nothing)
                    Return True
                End If
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ProcessCmdKey.", ex)
        Finally
        End Try
    End Function

    Private Sub txtCodeFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCodeFilter.KeyDown
        If e.KeyCode = Keys.Down Then
            fgFields.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Any change to the text re-enables Get Rows, and a successful load disables it again.
    ''' </summary>
    Private Sub txtCodeFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodeFilter.TextChanged
        Try
            Me.cmdGetRows.Enabled = True
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in txtCodeFilter_TextChanged.", ex)
        Finally
        End Try
    End Sub

    Private Sub txtDescFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDescFilter.KeyDown
        If e.KeyCode = Keys.Down Then
            fgFields.Focus()
        End If
    End Sub

    Private Sub txtDescFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescFilter.TextChanged
        Try
            Me.cmdGetRows.Enabled = True
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in txtDescFilter_TextChanged.", ex)
        Finally
        End Try
    End Sub

    Private Sub cmdGetRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetRows.Click
        Dim vSelectString As String = ""
        Try
            'Test Code Filter
            If Me.txtCodeFilter.Text.Contains("'") OrElse txtCodeFilter.Text.Contains("%") OrElse txtCodeFilter.Text.Contains("*") OrElse txtCodeFilter.Text.Contains("?") OrElse txtCodeFilter.Text.Contains("[") OrElse txtCodeFilter.Text.Contains("]") Then
                lblStatus.Text = "The following are not allowed: ' % * ? [ ]"
                Return
            End If
            'Test description filter
            If Me.txtDescFilter.Text.Contains("'") OrElse txtDescFilter.Text.Contains("%") OrElse txtDescFilter.Text.Contains("*") OrElse txtDescFilter.Text.Contains("?") OrElse txtDescFilter.Text.Contains("[") OrElse txtDescFilter.Text.Contains("]") Then
                lblStatus.Text = "The following are not allowed: ' % * ? [ ]"
                Return
            End If
            If txtCodeFilter.Text.Length > 0 Then
                If txtCodeFilter.Text.StartsWith("*") Then
                    vSelectString = "FieldId Like '%'"
                Else
                    ' For type S the raw text is compared with >= and no quotes, so the text must
                    ' form a valid expression value on its own.
                    If mDataType = DataTypes.S Then
                        vSelectString = "FieldId >=" & Me.txtCodeFilter.Text
                    Else
                        ' The default is a contains match. For example, "ab" gives FieldId Like
                        ' '%ab%' with a trailing space, which separates it from a following And.
                        vSelectString = "FieldId Like '%" & Me.txtCodeFilter.Text & "%' "
                    End If

                End If

            Else
                ' When both boxes are empty, the filter matches every field.
                If Me.txtDescFilter.Text.Length = 0 Then
                    vSelectString = "FieldId Like '%'"
                End If
            End If

            If Me.txtDescFilter.Text.Length > 0 Then
                If txtDescFilter.Text.StartsWith("*") Then
                    If vSelectString.Length > 0 Then
                        vSelectString = "And Description Like '%'"
                    Else
                        vSelectString = "Description Like '%'"
                    End If
                Else
                    ' The two filters are combined. For example, code "ab" and description "cust"
                    ' give FieldId Like '%ab%' And Description Like '%cust%'.
                    If vSelectString.Length > 0 Then
                        vSelectString = vSelectString & "And Description Like '%" & Me.txtDescFilter.Text & "%'"
                    Else
                        vSelectString = vSelectString & "Description Like '%" & Me.txtDescFilter.Text & "%'"
                    End If
                End If
            End If
            If vSelectString.Length = 0 Then
                lblStatus.Text = "Either a Code and/or Description Filter is required."
            Else
                LoadGridRows(vSelectString)
                ' Get Rows stays disabled until either filter's text changes again.
                Me.cmdGetRows.Enabled = False
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in cmdGetRows_Click.", ex)
        Finally
        End Try
    End Sub

    Private Sub fgFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgFields.DoubleClick
        ' A double-click confirms only when the grid has a valid selection.
        If Me.fgFields.Selection.IsValid Then
            cmdContinue_Click(sender, e)
        End If
    End Sub

    Private Sub cmdCancel_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdCancel.KeyDown
        If e.KeyCode = Keys.Up Then
            fgFields.Focus()
        End If
    End Sub

    Private Sub cmdContinue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdContinue.KeyDown
        If e.KeyCode = Keys.Up Then
            fgFields.Focus()
        End If
    End Sub

    Private Sub fgFields_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgFields.KeyDown
        ' Up on the first data row moves focus to the code filter. Down on the last row moves it
        ' to Continue.
        If fgFields.Row = 1 And e.KeyCode = Keys.Up Then
            txtCodeFilter.Focus()
        ElseIf fgFields.Row = fgFields.Rows.Count - 1 And e.KeyCode = Keys.Down Then
            cmdContinue.Focus()
        End If
    End Sub
End Class
