' Backs the selection grid, where each row holds a field, an operator and a value, and caches
' lookup tables for it. fgSelect_MouseDown records the last press and its hit test, and the
' context menu handlers read them later, so a press must come before Opening and ItemClicked. The
' edit handlers keep a GridRowEx in each row's UserData: they flag the edited column dirty, drop
' its error look and filter the characters typed. CentralTable and BulkTable are dictionaries
' keyed by table name. Each loads a table's rows from the database into a shared DataSet and keeps
' the parsed lengths, the row count and the query for it.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Draderex.Utils
Imports C1.Win.C1FlexGrid

Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl

#Region " Windows Form Designer generated code "

#End Region

#Region " Context Menu Handlers "

    ''' <summary>
    ''' Acts on the row under the last mouse press, taken from mHTI, which is not always the grid's
    ''' current row. Items are matched by their visible Text, so a renamed menu item reaches no
    ''' case.
    ''' </summary>
    Private Sub fgSelectCtx_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
        Handles fgSelectCtx.ItemClicked
        Try
            Select Case e.ClickedItem.Text
                Case "Delete Row"
                    Call ClearRow(mHTI.Row)
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in fgSelectCtx_ItemClicked.", ex)
        Finally
        End Try
    End Sub

    Private Sub fgSelectCtx_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles fgSelectCtx.Opening
        Try
            ' Right clicks on row 0 get no menu. Opening the menu before any mouse press leaves
            ' mMouseEvntArgs as Nothing, and no menu is shown.
            If mMouseEvntArgs Is Nothing Then
                e.Cancel = True
            ElseIf mMouseEvntArgs.Button = Windows.Forms.MouseButtons.Right Then
                ' Only a right press is checked against row 0. When the last press used any other
                ' button, the menu is allowed whatever row it hit.
                If mHTI.Row = 0 Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in fgSelectCtx_Opening.", ex)
        Finally
        End Try
    End Sub

#End Region

#Region " C1FlexGrid Handlers "

    ''' <summary>
    ''' Runs for each key down while a cell is being edited. Typing in a cell that was styled as an
    ''' error restores the column's normal style straight away, so the error look lasts only until
    ''' the user edits it.
    ''' </summary>
    Private Sub fgSelect_KeyDownEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs) _
        Handles fgSelect.KeyDownEdit
        Dim GridRowEx As GridRowEx
        Try
            GridRowEx = fgSelect.Rows(e.Row).UserData
            ' Rows without a GridRowEx skip everything below, including the F12 lookup and
            ' SetDirtyRow.
            If GridRowEx Is Nothing Then
                Exit Sub
            End If
            ' Keys in the DataSets column, or in any unlisted column, change no flags or style but
            ' still reach the F12 check and SetDirtyRow.
            Select Case e.Col
                Case GridCols.Fields
                    GridRowEx.FieldIsDirty = True
                    GridRowEx.FieldHasError = False
                    fgSelect.SetCellStyle(e.Row, e.Col, mColFieldsStyle)
                Case GridCols.Operators
                    GridRowEx.OperatorIsDirty = True
                    GridRowEx.OperatorHasError = False
                    fgSelect.SetCellStyle(e.Row, e.Col, mColOperatorsStyle)
                Case GridCols.Values
                    GridRowEx.ValuesIsDirty = True
                    GridRowEx.ValuesHasError = False
                    fgSelect.SetCellStyle(e.Row, e.Col, mColValuesStyle)
            End Select
            ' F12 is the lookup key. It uses the grid's current Row and Col rather than e.Row and
            ' e.Col, and it calls the cell-button handler as if its button had been clicked.
            If e.KeyCode = Keys.F12 Then
                If fgSelect.Col = GridCols.Operators Then
                    'at present cannot do lookup for objects
                    fgSelect.StartEditing(fgSelect.Row, fgSelect.Col)
                Else
                    Call C1FlexGrid1_CellButtonClick(sender, New RowColEventArgs(fgSelect.Row, fgSelect.Col))
                End If
            End If
            ' Runs for every key down that gets this far, navigation keys included.
            SetDirtyRow(e.Row)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in fgSelect_KeyDownEdit.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Setting e.Handled drops the typed character, and Beep tells the user it was refused. The
    ''' first list is refused in every column. The Operators column accepts &lt;, = and &gt;, so
    ''' comparison operators can be typed only there.
    ''' </summary>
    Private Sub fgSelect_KeyPressEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyPressEditEventArgs) _
        Handles fgSelect.KeyPressEdit

        'Verify the input data
        Select Case e.KeyChar
            Case "%"c, "'"c, "["c, "]"c, "?"c, _
                 "\"c, "/"c, "|"c, "@"c, ","c


                e.Handled = True
                Beep()

            Case Else
                ' Reached only by characters that are not in the common list above. For example, <
                ' is dropped in Fields and Values but kept in Operators.
                Select Case e.Col
                    Case GridCols.Fields 'Fields - do not allow *, <, = or >
                        Select Case e.KeyChar
                            Case "*"c, "<"c, "="c, ">"c
                                e.Handled = True
                                Beep()
                        End Select

                    Case GridCols.Values 'Values - do not allow <, = or >
                        Select Case e.KeyChar
                            Case "<"c, "="c, ">"c
                                e.Handled = True
                                Beep()
                        End Select
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Each press overwrites both values, so the context menu always works from the most recent
    ''' press, whichever button made it.
    ''' </summary>
    Private Sub fgSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles fgSelect.MouseDown
        Try
            mMouseEvntArgs = e
            mHTI = fgSelect.HitTest(e.X, e.Y)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in fgSelect_MouseDown.", ex)
        Finally
        End Try
    End Sub

#End Region

#Region "Button Handlers"

    ''' <summary>
    ''' The Up arrow on either button sends focus back to the grid, and both handlers do the same.
    ''' </summary>
    Private Sub cmdContinue_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles cmdContinue.KeyDown
        If e.KeyCode = Keys.Up Then
            fgSelect.Focus()
        End If
    End Sub

    Private Sub cmdCancel_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles cmdCancel.KeyDown
        If e.KeyCode = Keys.Up Then
            fgSelect.Focus()
        End If
    End Sub

#End Region

#Region " Enums "
    Public Enum LookupType As Integer
        Company = 0
        CentralTables = 1
        BulkTables = 2
    End Enum

    ''' <summary>
    ''' The values are grid column indices, compared directly with e.Col and fgSelect.Col. Column 0
    ''' is not listed, so it gets none of the per-column handling.
    ''' </summary>
    Public Enum GridCols As Integer
        Fields = 1
        Operators = 2
        Values = 3
        DataSets = 4
    End Enum

    Public Enum DataTypes As Integer
        B = 0
        C = 1
        D = 2
        I = 3
        M = 4
        N = 5
        S = 6
        X = 7
        Y = 8
        Z = 9
    End Enum
#End Region

#Region " Private Class"
    ''' <summary>
    ''' Per-row edit state, with a row-level dirty and error flag plus one dirty and one error flag
    ''' for each editable column. Clearing a dirty flag through its property also clears the
    ''' matching error flag, while setting it True leaves errors as they are.
    ''' </summary>
    Private Class GridRowEx
        Private mIsDirty As Boolean
        Private mHasError As Boolean
        Private mFieldIsDirty As Boolean
        Private mOperatorIsDirty As Boolean
        Private mValuesIsDirty As Boolean
        Private mFieldHasError As Boolean
        Private mOperatorHasError As Boolean
        Private mValuesHasError As Boolean

        Public Property IsDirty() As Boolean
            Get
                Return mIsDirty
            End Get
            Set(ByVal Value As Boolean)
                ' False clears all four error flags through ClearErrors but leaves the column
                ' dirty flags set.
                mIsDirty = Value
                If mIsDirty = False Then
                    ClearErrors()
                End If

            End Set
        End Property

        Public Property HasError() As Boolean
            Get
                Return mHasError
            End Get
            Set(ByVal Value As Boolean)
                mHasError = Value
            End Set
        End Property

        Public Property FieldIsDirty() As Boolean
            Get
                Return mFieldIsDirty
            End Get
            Set(ByVal Value As Boolean)
                mFieldIsDirty = Value
                ' The same pairing holds for Operator and Values: a column that is no longer dirty
                ' can't keep an error.
                If mFieldIsDirty = False Then
                    mFieldHasError = False
                End If
            End Set
        End Property

        Public Property OperatorIsDirty() As Boolean
            Get
                Return mOperatorIsDirty
            End Get
            Set(ByVal Value As Boolean)
                mOperatorIsDirty = Value
                If mOperatorIsDirty = False Then
                    mOperatorHasError = False
                End If
            End Set
        End Property

        Public Property ValuesIsDirty() As Boolean
            Get
                Return mValuesIsDirty
            End Get
            Set(ByVal Value As Boolean)
                mValuesIsDirty = Value
                If mValuesIsDirty = False Then
                    mValuesHasError = False
                End If
            End Set
        End Property

        Public Property FieldHasError() As Boolean
            Get
                Return mFieldHasError
            End Get
            Set(ByVal Value As Boolean)
                mFieldHasError = Value
            End Set
        End Property

        Public Property OperatorHasError() As Boolean
            Get
                Return mOperatorHasError
            End Get
            Set(ByVal Value As Boolean)
                mOperatorHasError = Value
            End Set
        End Property

        Public Property ValuesHasError() As Boolean
            Get
                Return mValuesHasError
            End Get
            Set(ByVal Value As Boolean)
                mValuesHasError = Value
            End Set
        End Property

        ''' <summary>
        ''' Resets only the error flags, and the dirty flags are kept.
        ''' </summary>
        Public Sub ClearErrors()
            mFieldHasError = False
            mOperatorHasError = False
            mValuesHasError = False
            mHasError = False
        End Sub

        ''' <summary>
        ''' Writes the fields directly and bypasses the setters, so the error flags survive, unlike
        ''' setting IsDirty to False.
        ''' </summary>
        Public Sub ClearDirtyFlags()
            mFieldIsDirty = False
            mOperatorIsDirty = False
            mValuesIsDirty = False
            mIsDirty = False
        End Sub

    End Class


#End Region

#Region "Private Classes"

    ''' <summary>
    ''' Serves both as the cache, a name-keyed hashtable, and as the entry type stored in it. An
    ''' entry keeps the matching description rows, two lengths parsed from the description text, a
    ''' row count and the query used to load the data.
    ''' </summary>
    Class CentralTable
        Inherits System.Collections.DictionaryBase

        Private mCentralTable() As DataRow
        Private mTableDescriptionLen As Integer
        Private mRecordCount As Integer
        Private mSelectStr As String
        Private mValsLen As Integer

        Public Property CentralTable() As DataRow()
            Get
                Return mCentralTable
            End Get
            Set(ByVal Value As DataRow())
                mCentralTable = Value
            End Set
        End Property

        Public Property TableDescriptionLen() As Integer
            Get
                Return mTableDescriptionLen
            End Get
            Set(ByVal Value As Integer)
                mTableDescriptionLen = Value
            End Set
        End Property

        Public Property RecordCount() As Integer
            Get
                Return mRecordCount
            End Get
            Set(ByVal Value As Integer)
                mRecordCount = Value
            End Set
        End Property

        Public Property SelectStr() As String
            Get
                Return mSelectStr
            End Get
            Set(ByVal Value As String)
                mSelectStr = Value
            End Set
        End Property

        Public Property ValsLen() As Integer
            Get
                Return mValsLen
            End Get
            Set(ByVal Value As Integer)
                mValsLen = Value
            End Set
        End Property

        ''' <summary>
        ''' The DataSet holds the loaded data and this dictionary holds the entries. A name counts
        ''' as loaded once the DataSet has a table of that name, and the stored entry is then
        ''' returned. If the DataSet has a table the dictionary lacks, the Hashtable lookup gives
        ''' Nothing.
        ''' </summary>
        Public Function GetCentralTable(ByVal TableName As String, ByRef mdsCentralTables As DataSet) As CentralTable

            Try
                Dim dt As DataTable
                If mdsCentralTables.Tables.Contains(TableName) = True Then
                    Return CType(Me.InnerHashtable(TableName), CentralTable)
                End If
                ' Quotes are doubled so the name can sit inside a quoted literal in both the
                ' DataTable.Select filter and the SQL. For example, O'X becomes O''X.
                Dim quotedTableName As String = Replace(TableName, "'", "''")
                Dim ct As New CentralTable
                ' A DataSet with no "AAA" table leaves Tables("AAA") as Nothing, and the exception
                ' is caught below.
                ct.CentralTable = mdsCentralTables.Tables("AAA").Select("tblarg='" & quotedTableName & "'")
                If ct.CentralTable.Length > 0 Then
                    ' Substring(30, 2) takes the characters at zero-based positions 30 and 31,
                    ' which are converted implicitly to Integer. Digits "12" there give ValsLen
                    ' 12. Text too short or not numeric raises an exception, which is caught
                    ' below.
                    ct.ValsLen = ct.CentralTable(0)("TblData").ToString.Substring(30, 2)
                    ct.TableDescriptionLen = ct.CentralTable(0)("TblData").ToString.Substring(32, 2)
                    ' Counts every row stored under this table id, not only the rows fetched into
                    ' the DataSet.
                    ct.RecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From CentralTables Where TblId='" & quotedTableName & "'")
                    ' SQL Substring starts at 1, so a TableDescriptionLen of 20 keeps the first 20
                    ' characters of TblData.
                    ct.SelectStr = "Select rtrim(TblArg) as TblArg, " _
                        & "Substring(TblData,1," & ct.TableDescriptionLen & ") as TblData from CentralTables " _
                        & "Where TblId= '" & quotedTableName & "'"
                    dt = cUtils.AcntDB.GetDataTable(ct.SelectStr, False)
                    ' Naming the table after TableName lets the Contains check at the top find it
                    ' on the next call.
                    dt.TableName = TableName
                    mdsCentralTables.Tables.Add(dt)
                    Me.InnerHashtable.Add(TableName, ct)
                    Return ct
                End If

            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in GetCentralTable.", ex)
            Finally
            End Try
            ' Reached when "AAA" has no matching row or an exception was shown, so callers get
            ' Nothing in both cases.
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Does the same as CentralTable over BiTables. It matches tbCd in "AAA" and takes the lengths
    ''' from TbDesc.
    ''' </summary>
    Class BulkTable
        Inherits System.Collections.DictionaryBase

        Private mBulkTable() As DataRow
        Private mTableDescriptionLen As Integer
        Private mRecordCount As Integer
        Private mSelectStr As String
        Private mValsLen As Integer

        Public Property BulkTable() As DataRow()
            Get
                Return mBulkTable
            End Get
            Set(ByVal Value As DataRow())
                mBulkTable = Value
            End Set
        End Property

        Public Property TableDescriptionLen() As Integer
            Get
                Return mTableDescriptionLen
            End Get
            Set(ByVal Value As Integer)
                mTableDescriptionLen = Value
            End Set
        End Property

        Public Property RecordCount() As Integer
            Get
                Return mRecordCount
            End Get
            Set(ByVal Value As Integer)
                mRecordCount = Value
            End Set
        End Property

        Public Property SelectStr() As String
            Get
                Return mSelectStr
            End Get
            Set(ByVal Value As String)
                mSelectStr = Value
            End Set
        End Property

        Public Property ValsLen() As Integer
            Get
                Return mValsLen
            End Get
            Set(ByVal Value As Integer)
                mValsLen = Value
            End Set
        End Property

        Public Function GetBulkTable(ByVal TableName As String, ByRef mdsBulkTables As DataSet) As BulkTable

            Try
                Dim dt As DataTable
                If mdsBulkTables.Tables.Contains(TableName) = True Then
                    Return CType(Me.InnerHashtable(TableName), BulkTable)
                End If
                Dim quotedTableName As String = Replace(TableName, "'", "''")
                Dim bt As New BulkTable
                ' Tests for a match before building anything, so no entry and no DataSet table is
                ' created for an unknown name.
                If mdsBulkTables.Tables("AAA").Select("tbCd='" & quotedTableName & "'").Length > 0 Then
                    bt.BulkTable = mdsBulkTables.Tables("AAA").Select("tbCd='" & quotedTableName & "'")
                    ' Uses the same fixed positions as CentralTable: 30–31 give ValsLen and 32–33
                    ' give TableDescriptionLen.
                    bt.ValsLen = bt.BulkTable(0)("TbDesc").ToString.Substring(30, 2)
                    bt.TableDescriptionLen = bt.BulkTable(0)("TbDesc").ToString.Substring(32, 2)
                    bt.RecordCount = cUtils.AcntDB.ExecuteScaler("Select Count(*) From BiTables Where TbTableId='" & quotedTableName & "'")
                    bt.SelectStr = "Select rtrim(TbCd) as TbCd, " _
                        & "Substring(TbDesc,1," & bt.TableDescriptionLen & ") as TbDesc from BiTables " _
                        & "Where TbTableId= '" & quotedTableName & "'"
                    dt = cUtils.AcntDB.GetDataTable(bt.SelectStr, False)
                    dt.TableName = TableName
                    ' The table is added to the DataSet before the dictionary entry, and the
                    ' Contains check at the top depends on this name.
                    mdsBulkTables.Tables.Add(dt)
                    Me.InnerHashtable.Add(TableName, bt)
                    Return bt
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in GetBulkTable.", ex)
            Finally
            End Try
            ' Reached only after an exception, because both branches of the match test return.
            Return Nothing
        End Function

    End Class

#End Region

End Class
