' Lists the controls on the active form's draderexPanel in a sortable, read-only grid, showing
' each one's position, .NET type, tab order and font, plus its field settings when it is a buffer
' control. InitializeFormInfo must run first: it finds the panel, builds the caption from cUtils,
' looks for the KEDIT editor and the PROCS folder so the button can open the current menu option's
' .CMD file, then docks the grid and fills it. LoadGridFromFormInfo rebuilds the grid from scratch
' on every call, including each time the buffer-only checkbox changes. FormType is a separate
' holder for a form name and its size.
Imports IMainInterface
Imports SoltaVel
Imports Draderex.Utils
Imports DevExpress.XtraEditors

'This form will show the information about each field on the current form
Public Class FormInfo
    Private pnl As SoltaVel.draderexPanel
    ''' <summary>
    ''' Created along with the form but only placed into SplitContainer1.Panel2 and docked by
    ''' InitializeFormInfo.
    ''' </summary>
    Private WithEvents grd As C1.Win.C1FlexGrid.C1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid
    Private Const strKeditPath32 As String = "C:\Program Files\KEDITW\KEDITW32.exe"
    Private Const strKeditPath64 As String = "C:\Program Files (x86)\KEDITW\KEDITW32.exe"
    ''' <summary>
    ''' Stays empty if neither KEDIT path exists, and that keeps the Kedit button disabled.
    ''' </summary>
    Private strKeditPath As String = ""
    Private Const strMenuProcPath As String = ":\AmsServer\V1\PGMS\PROCS"
    Private strThorMenuProcPath As String = ""
    ''' <summary>
    ''' Built as the PROCS folder plus the menu option plus ".CMD", e.g. with the T: folder and
    ''' CrntMenuOpt "AB12" it becomes "T:\AmsServer\V1\PGMS\PROCS\AB12.CMD".
    ''' </summary>
    Private strMenuProcCmdPath As String = ""

    Public Sub InitializeFormInfo(ByVal ActiveForm As amsFormBase)
        Try
            ActiveForm.FindFormAtTopOfFormStack(ActiveForm, ActiveForm)
            'First Find the panel on the form
            For Each ctlX As Control In ActiveForm.Controls
                If TypeOf ctlX Is draderexPanel Then
                    pnl = CType(ctlX, draderexPanel)
                    Exit For
                End If
            Next
            If pnl Is Nothing Then
                XtraMessageBox.Show("Cant find the panel on the form.", "Panel is missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            End If

            Me.Text = cUtils.CrntMenuOpt & "; " & cUtils.CrntFormFileName & "; " & cUtils.CrntScreenName

            If System.IO.File.Exists(strKeditPath32) Then
                strKeditPath = strKeditPath32
            ElseIf System.IO.File.Exists(strKeditPath64) Then
                strKeditPath = strKeditPath64
            End If

            ' The T: folder is preferred, and the C: folder is used only when T: is absent.
            If System.IO.Directory.Exists("T:\AmsServer\V1\PGMS\PROCS") Then
                strThorMenuProcPath = "T:\AmsServer\V1\PGMS\PROCS"
            ElseIf System.IO.Directory.Exists("C:\AmsServer\V1\PGMS\PROCS") Then
                strThorMenuProcPath = "C:\AmsServer\V1\PGMS\PROCS"
            End If

            ' The button stays disabled unless the editor, the folder and the menu option's .CMD
            ' file all exist.
            cmdKedit.Enabled = False
            If strKeditPath.Length > 0 AndAlso strThorMenuProcPath.Length > 0 Then
                strMenuProcCmdPath = strThorMenuProcPath & "\" & cUtils.CrntMenuOpt & ".CMD"
                If System.IO.File.Exists(strMenuProcCmdPath) Then
                    cmdKedit.Enabled = True
                    cmdKedit.Text = "Kedit " & cUtils.CrntMenuOpt & ".CMD"
                End If
            End If

            SplitContainer1.Panel2.Controls.Add(grd)
            grd.Dock = DockStyle.Fill

            LoadGridFromFormInfo()
        Catch ex As Exception
            GarreFenDlg.ShowError("Error in FormInfo:InitializeFormInfo", ex)
        End Try
    End Sub

    Private Sub cmdKedit_Click(sender As Object, e As EventArgs) Handles cmdKedit.Click
        ' Opens the menu option's .CMD file in KEDIT, with the editor path and the file path
        ' joined by one space. The button is only enabled when InitializeFormInfo found both.
        Shell(strKeditPath & " " & strMenuProcCmdPath, AppWinStyle.NormalFocus)
    End Sub
    Private Sub CheckBufferCtlsOnly_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBufferCtlsOnly.CheckedChanged
        LoadGridFromFormInfo()
    End Sub
    Private Sub LoadGridFromFormInfo()
        Try
            ' Returns early when no panel has been found yet, e.g. if the checkbox fires before
            ' InitializeFormInfo has run.
            If pnl Is Nothing Then Exit Sub
            grd.BeginUpdate()
            ' Clears contents and styles so each rebuild starts from an empty grid.
            grd.Clear(C1.Win.C1FlexGrid.ClearFlags.All)
            grd.AllowAddNew = False
            grd.AllowDelete = False
            grd.AllowEditing = False
            grd.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
            grd.AllowSorting = True
            grd.AllowFiltering = True
            grd.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
            grd.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.None
            grd.Rows.Fixed = 1
            grd.Cols.Fixed = 0
            grd.ExtendLastCol = True
            grd.Cols.Count = 18
            ' Makes room for every panel control plus the header row, and the extra rows are
            ' trimmed after the loop.
            grd.Rows.Count = pnl.Controls.Count + 1
            grd(0, 0) = "Seq"
            grd(0, 1) = "Top"
            grd(0, 2) = "Left"
            grd(0, 3) = "Type"
            grd(0, 4) = "Name"
            grd(0, 5) = "AmsName"
            grd(0, 6) = "AmsNumber"
            grd(0, 7) = "AmsMaxLength"
            grd(0, 8) = "AmsLength"
            grd(0, 9) = "AutoEnter"
            grd(0, 10) = "Enhanc"
            grd(0, 11) = "Pos"
            ' This second "Type" column holds the buffer field type, while column 3 holds the .NET
            ' class name.
            grd(0, 12) = "Type"
            grd(0, 13) = "KeyableScrns"
            grd(0, 14) = "TabStop"
            grd(0, 15) = "TabIx"
            grd(0, 16) = "Buffer"
            grd(0, 17) = "Font"
            Dim iRow As Integer = 0
            Dim iAmsBuffer As iDraderexBufferControl
            For ix As Integer = 0 To pnl.Controls.Count - 1
                Dim ctlX As Control = pnl.Controls(ix)
                If TypeOf ctlX Is iDraderexBufferControl Then
                    iAmsBuffer = CType(ctlX, iDraderexBufferControl)
                End If
                ' A control gets a row when the checkbox is unchecked, or when it is a buffer
                ' control with a max length above zero. For example, with the box checked, a
                ' buffer control with max length 0 is skipped. AndAlso ensures iAmsBuffer is read
                ' only for buffer controls, because it may still hold an earlier control.
                If (TypeOf ctlX Is iDraderexBufferControl AndAlso iAmsBuffer.draderexMaxLength > 0) _
                OrElse (CheckBufferCtlsOnly.CheckState = CheckState.Unchecked) Then
                    iRow += 1
                    grd(iRow, 1) = ctlX.Top
                    grd(iRow, 2) = ctlX.Left
                    grd(iRow, 3) = ctlX.GetType.ToString
                    grd(iRow, 4) = ctlX.Name
                    grd(iRow, 14) = ctlX.TabStop
                    grd(iRow, 15) = ctlX.TabIndex
                    grd(iRow, 17) = ctlX.Font.ToString
                    If TypeOf ctlX Is iDraderexBufferControl Then
                        grd(iRow, 5) = iAmsBuffer.draderexName
                        grd(iRow, 6) = iAmsBuffer.draderexNumber
                        grd(iRow, 7) = iAmsBuffer.draderexMaxLength
                        grd(iRow, 8) = iAmsBuffer.draderexLength
                        grd(iRow, 9) = iAmsBuffer.draderexAutoEnterField
                        grd(iRow, 10) = iAmsBuffer.draderexEnhancement
                        grd(iRow, 11) = iAmsBuffer.draderexFieldPosition
                        grd(iRow, 12) = iAmsBuffer.draderexFieldType
                        grd(iRow, 13) = iAmsBuffer.draderexKeyableScreens
                        grd(iRow, 16) = iAmsBuffer.draderexTextBuffer
                    End If
                End If
            Next
            ' Drops the unused rows, e.g. 40 panel controls with 12 listed leaves 13 rows
            ' including the header.
            grd.Rows.Count = iRow + 1
            grd.Cols(16).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            grd.AutoSizeCols()
            ' Sorts by Top and then Left, so rows follow the on-screen layout from top to bottom
            ' and left to right rather than the panel's control order.
            grd.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 1, 2)
            ' Seq is written after sorting, so it numbers rows in screen order from 1.
            For iy As Integer = 1 To grd.Rows.Count - 1
                grd(iy, 0) = iy
            Next
            grd.EndUpdate()
            grd.Refresh()
        Catch ex As Exception
            GarreFenDlg.ShowError("Error in FormInfo:LoadGridFromFormInfo", ex)
        End Try
    End Sub
End Class

''' <summary>
''' Holds a form name with a height and width as plain get/set properties, with no validation.
''' </summary>
Public Class FormType
    Private mFormName As String
    Private mHeight As Integer
    Private mWidth As Integer
    Public Property FormName() As String
        Get
            Return mFormName
        End Get
        Set(ByVal value As String)
            mFormName = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mHeight
        End Get
        Set(ByVal value As Integer)
            mHeight = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            mWidth = value
        End Set
    End Property
End Class
