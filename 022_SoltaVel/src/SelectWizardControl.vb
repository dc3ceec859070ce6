' Builds the wizard control that edits a select string as rows in a grid, each row holding a
' field, an operator and a value. The constructor registers the grid's named "Error" and
' "OverFlow" styles, the list of operator and wildcard symbols, and a one-item context menu. It
' also keeps the assistor textbox cast to its select-textbox type. On Load the control disables a
' sibling panel, initializes the data sets once, maps operator codes to labels, sizes the Values
' column and works out the character limit. Escape and Enter keystrokes are routed to the cancel
' and continue handlers.
Option Explicit On
Option Strict On

Imports C1.Win.C1FlexGrid
Imports Draderex.Utils


Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl
    Implements iWizardControl

#Region "Private Data Members"

    ''' <summary>
    ''' Holds the six operator symbols in the same order as the operator DataMap keys "1" to "6"
    ''' built in Load, so symbol index 0 ("=") matches code "1" ("= Equals").
    ''' </summary>
    Private mOperators() As String
    Private mWildCards() As String
    ''' <summary>
    ''' Starts at -1, which is below every grid row index.
    ''' </summary>
    Private mRowWithError As Integer = -1
    Private mValues As SelectWizardValuesControl
    Private mFields As SelectWizardFieldsControl
    Private mSelectStr As String
    Private mDataDictionaryAdapter As Pervasive.Data.SqlClient.PsqlDataAdapter
    Private mCentralTableAdapter As Pervasive.Data.SqlClient.PsqlDataAdapter
    Private mBulkTableAdapter As Pervasive.Data.SqlClient.PsqlDataAdapter
    Friend mdsDataDictionary As DataSet
    Friend mdsCentralTables As DataSet
    Friend mdsBulkTables As DataSet
    Friend mCrntGridRow As Integer
    Private mJobName As String = ""
    Private mColFieldsStyle As CellStyle
    Private mColOperatorsStyle As CellStyle
    Private mColValuesStyle As CellStyle
    Private mParsingData As Boolean
    Private mCheckedRange As Boolean
    Private mMaxGridRows As Integer = 16
    Private mProgrammaticChange As Boolean
    Private mMouseEvntArgs As MouseEventArgs
    Private mHTI As HitTestInfo
    ''' <summary>
    ''' Set in Load to this textbox's draderexMaxLength, plus Sel1's, or else Sel2's, when one of
    ''' them is linked.
    ''' </summary>
    Private mMaxAllowedChars As Integer
    Private mCT As CentralTable = New CentralTable()
    Private mBT As BulkTable = New BulkTable()
    Private mSelectWizardTextbox As amsSelectWizardTextBox
    Private mLookupType As LookupType
    Private Const MaxRecordsToGet As Integer = 2000
    Private mRecordCount As Long
    Private mDataType As DataTypes       'Current Data Type; Date, Numeric, Boolean etc
    Private mTableDescriptionLen As Integer
    Private mTblId As String
    Private mTblName As String
    Private mLookupCodeColName As String
    Private mLookupDescColName As String
    Private mValuesTblId As String
    Private mValuesFormCaption As String
    Private mdrDataDict() As DataRow
    ''' <summary>
    ''' Load calls InitializeDBs only while this flag is False.
    ''' </summary>
    Private mInitializedDBs As Boolean

    Private WithEvents fgSelectCtx As ContextMenuStrip
    Private mModuleName As String
    Private mIsDirty As Boolean


#End Region

#Region "Public Properties"

    Public Property Lookup() As LookupType
        Get
            Return Me.mLookupType
        End Get
        Set(ByVal value As LookupType)
            Me.mLookupType = value
        End Set
    End Property

    Public Property LookupCodeColName() As String
        Get
            Return Me.mLookupCodeColName
        End Get
        Set(ByVal value As String)
            Me.mLookupCodeColName = value
        End Set
    End Property

    Public Property LookupDescColName() As String
        Get
            Return Me.mLookupDescColName
        End Get
        Set(ByVal value As String)
            Me.mLookupDescColName = value
        End Set
    End Property

    Public ReadOnly Property InitializedDbs() As Boolean
        Get
            Return mInitializedDBs
        End Get
    End Property

    Public Property ModuleName() As String
        Get
            Return Me.mModuleName
        End Get
        Set(ByVal Value As String)
            Me.mModuleName = Value
        End Set
    End Property

#End Region

#Region "Construction and Initialization"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This pixel-unit font only applies until Load replaces it with a 9-point font.
        Me.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Pixel, CType(0, Byte))
        Me.BackColor = System.Drawing.SystemColors.Control

        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text = "Select Wizard"

        mOperators = New String() {"=", "<>", ">", "<", "~", "|"}
        mWildCards = New String() {"*", "?"}

        ' The two styles are added to the grid's style collection by name, so other code can apply
        ' them to cells by looking up "Error" or "OverFlow".
        Dim cs As CellStyle = fgSelect.Styles.Add("Error")
        cs.BackColor = Color.Red
        cs.ForeColor = Color.Yellow

        cs = fgSelect.Styles.Add("OverFlow")
        cs.BackColor = Color.Blue
        cs.ForeColor = Color.Yellow

        fgSelect.SelectionMode = SelectionModeEnum.Cell
        fgSelect.HighLight = HighLightEnum.Never

        Me.fgSelectCtx = New ContextMenuStrip()
        With fgSelectCtx
            ' The menu keeps its own default font family, takes size 10 and copies the style of
            ' this control's font.
            .Font = New Font(.Font.FontFamily, 10, Me.Font.Style)
        End With

        fgSelectCtx.Items.Add("Delete Row")

        Me.fgSelect.ContextMenuStrip = Me.fgSelectCtx

        ' CType throws InvalidCastException if AssistorTextBox is not an amsSelectWizardTextBox,
        ' so this control only works with that textbox type.
        Me.mSelectWizardTextbox = CType(Me.AssistorTextBox, amsSelectWizardTextBox)

    End Sub

    ''' <summary>
    ''' Closing the control takes the same path as pressing Escape.
    ''' </summary>
    Protected Overrides Sub OnCloseBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.cmdCancel_Click(Me, Nothing)

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Try
            ' &H100 is the Windows key-down message, and its WParam holds the virtual-key code: 27
            ' is Escape and 13 is Enter. Returning True consumes the key so the grid and other
            ' children never receive it.
            If msg.Msg = &H100 Then
                Dim IDesc = msg.WParam.ToInt32()
                If IDesc = 27 Then : Me.cmdCancel_Click(Me, Nothing) : Return True
                ElseIf IDesc = 13 Then : Me.cmdContinue_Click(Me, Nothing) : Return True
                End If
            End If

            Return MyBase.ProcessCmdKey(msg, keyData)

        Catch ex As Exception
            GarreFenDlg.ShowError("An excetpion occurred in ProcessCmdKey.", ex)
        End Try

        ' Only reached after an exception in the handlers above, once the error has been shown, so
        ' the key still gets default processing.
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    Private Sub SelectWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Operators As String = "|"

        Try

            ' Only the first DraderexPanel among the siblings is disabled while the wizard shows.
            If Me.Parent IsNot Nothing Then
                ' The loop stops at the first DraderexPanel found, so any later panels stay
                ' enabled.
                For i As Integer = 0 To Me.Parent.Controls.Count - 1
                    If TypeOf Me.Parent.Controls(i) Is DraderexPanel Then
                        Me.Parent.Controls(i).Enabled = False
                        Exit For
                    End If
                Next
            End If

            Me.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            If Not Me.mInitializedDBs Then InitializeDBs()

            ' The cell styles of row 1 are saved for each of the three editable columns.
            Me.mColFieldsStyle = fgSelect.GetCellStyle(1, GridCols.Fields)
            Me.mColOperatorsStyle = fgSelect.GetCellStyle(1, GridCols.Operators)
            Me.mColValuesStyle = fgSelect.GetCellStyle(1, GridCols.Values)

            With fgSelect.Cols(GridCols.Operators)
                ' Clearing ComboList and setting a DataMap lets the cell store a code from "1" to
                ' "6" while showing its label. Because the SortedList sorts single-digit string
                ' keys, the labels stay in the order 1 to 6.
                .ComboList = ""
                .DataMap = New System.Collections.SortedList()
                .DataMap.Add("1", "= Equals")
                .DataMap.Add("2", "<> Not Equal To")
                .DataMap.Add("3", "> Greater Than")
                .DataMap.Add("4", "< Less Than")
                .DataMap.Add("5", "~ Contains")
                .DataMap.Add("6", "| Does Not Contain")
            End With

            '
            ' The Item column is hidden.
            '
            fgSelect.Cols(GridCols.DataSets).Visible = False

            ' Values takes the grid width left over after the row-header, Fields and Operators
            ' columns. For example, a 600 width minus 20, 200 and 150 leaves 230. The hidden
            ' DataSets column is not subtracted.
            fgSelect.Cols(GridCols.Values).WidthDisplay = Me.fgSelect.Width - (fgSelect.Cols(0).WidthDisplay + fgSelect.Cols(GridCols.Fields).WidthDisplay + _
                fgSelect.Cols(GridCols.Operators).WidthDisplay)
            fgSelect.ShowButtons = ShowButtonsEnum.Always
            fgSelect.AllowSorting = AllowSortingEnum.None

            '=====================================================================================
            'The maximum length is the textbox's draderexMaxLength plus the draderexMaxLength of the
            'linked textbox (Sel1, otherwise Sel2), if there is one
            '=====================================================================================
            If Not (Me.mSelectWizardTextbox.Sel1 Is Nothing) Then
                ' For example, an draderexMaxLength of 100 here and 60 on Sel1 allows 160
                ' characters.
                Me.mMaxAllowedChars = Me.AssistorTextBox.draderexMaxLength + Me.mSelectWizardTextbox.Sel1.draderexMaxLength
                Me.lblMaxChars.Text = "Maximum Characters allowed: " & mMaxAllowedChars
            ElseIf Not (Me.mSelectWizardTextbox.Sel2 Is Nothing) Then
                ' Sel2 is only consulted when Sel1 is Nothing, so Sel1 wins if both are linked.
                Me.mMaxAllowedChars = Me.AssistorTextBox.draderexMaxLength + Me.mSelectWizardTextbox.Sel2.draderexMaxLength
                Me.lblMaxChars.Text = "Maximum Characters allowed: " & mMaxAllowedChars
            Else
                Me.mMaxAllowedChars = Me.AssistorTextBox.draderexMaxLength
                Me.lblMaxChars.Text = "Maximum Characters allowed: " & mMaxAllowedChars
            End If

            ' The count uses the trimmed text, so leading and trailing spaces are not counted.
            Me.lblCharCount.Text = "Character count: " & Me.lblSelect.Text.Trim().Length

            ' Passing Load's EventArgs raises the VisibleChanged logic once, at load time.
            Me.OnVisibleChanged(e)

            'Set the status label's colors
            Me.lblStatus.ForeColor = amsSelectWizardTextBox.StatusForeColor
            Me.lblStatus.BackColor = amsSelectWizardTextBox.StatusBackColor

        Catch ex As Exception
            ' Any failure shows the dialog, and the Load steps after the failing one are skipped,
            ' so later settings such as the status colors may stay unset.
            GarreFenDlg.ShowError("An error occurred in OnLoad.", ex)
        Finally
        End Try

    End Sub

#End Region

End Class
