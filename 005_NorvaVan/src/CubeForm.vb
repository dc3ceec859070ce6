' Hosts a cube control in a form that opens cube files and saved cube views, saves views, and
' passes export, send, Excel and report actions on to that control. Files arrive through OpenFile,
' a drop on the form or the control's own drop event, and all three go through OpenCube, which
' picks the load call by file extension. Two pieces of state drive the menus and toolbar: a flag
' set only when a cube file loads, and the control's MapChanged value. UpdateMenus re-reads both
' after each open and whenever the control raises OnMapChanged. Errors are shown through one
' shared error dialog.
Imports ObviTia
Imports System.IO
Imports System.Windows.Forms

Public Class CubeForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Variables"
    Dim mCubeFileName As String
    ''' <summary>
    ''' Set only by a successful YAC load and never cleared in this form, so a ZCD view alone leaves
    ''' the cube-only menus and buttons disabled.
    ''' </summary>
    Dim mblnCubeFileOpen As Boolean = False
    ''' <summary>
    ''' One dialog instance is reused for every error this form reports.
    ''' </summary>
    Dim mErrorDialog As New Draderex.Utils.GarreFenDlg
#End Region

    Public Property CubeFileName() As String
        Get
            Return mCubeFileName
        End Get
        Set(ByVal value As String)
            ' OpenCube writes the field directly, so it holds the last path passed in, even one
            ' whose extension matched no case.
            mCubeFileName = value
        End Set
    End Property


    Shared ReadOnly Property FileFilter() As String
        Get
            Return ObviTia.DRADEREXCubeControl.DRADEREXCubeFilter
        End Get
    End Property

    Shared ReadOnly Property CubeViewFilter() As String
        Get
            Return ObviTia.DRADEREXCubeControl.DRADEREXCubeViewFilter
        End Get
    End Property

    Public Overrides Sub UpdateUI()
        UpdateMenus()

        ' SaveFile always asks for a path with a dialog, which matches this tooltip.
        Me.mtbbMainSave.ToolTipText = "Save As"

    End Sub


    Private Sub UpdateMenus()

        mmiClose.Enabled = mblnCubeFileOpen
        ' Saving depends on unsaved view changes rather than on an open cube, because SaveFile
        ' writes only the view through SaveMap.
        mmiSaveAs.Enabled = mCube.MapChanged
        mmiSend.Enabled = mblnCubeFileOpen
        mmiProperties.Enabled = mblnCubeFileOpen
        mmiExport.Enabled = mblnCubeFileOpen


        ' These indices must stay in step with the cases in mCubeToolbar_ButtonClick: 0 opens a
        ' view, 2 sends to Excel, 3 opens the report.
        mCubeToolbar.Buttons(0).Enabled = mblnCubeFileOpen '"Open"
        mCubeToolbar.Buttons(2).Enabled = mblnCubeFileOpen 'Excel
        mCubeToolbar.Buttons(3).Enabled = mblnCubeFileOpen

        ' Copy and print are always off in this form.
        Me.mtbbMainCopy.Enabled = False
        Me.mtbbMainPrint.Enabled = False

        Me.mtbbMainSave.Enabled = mCube.MapChanged
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The control is given the toolbar before the first UpdateMenus, which reads
        ' mCube.MapChanged.
        Me.mCube.CubeToolbar = mCubeToolbar
        mCubeToolbar.Dock = DockStyle.None
        mCubeToolbar.Divider = False

        Me.WindowState = FormWindowState.Normal
        ' This makes WinForms call OnNotifyMessage for this form.
        SetStyle(ControlStyles.EnableNotifyMessage, True)
        UpdateMenus()

    End Sub

    Private Sub OpenCube(ByVal strFileName As String)
        Dim strExt As String

        Try

            Me.mCubeFileName = strFileName
            ' The type is taken from the last three characters, uppercased, so "data.yac" gives
            ' "YAC". A name shorter than three characters makes Substring throw, and the Catch
            ' below handles it. Any other extension loads nothing but still sets the path and
            ' refreshes the menus.
            strExt = strFileName.Substring(strFileName.Length - 3, 3).ToUpper

            Select Case strExt

                Case "YAC"
                    mCube.LoadCube(strFileName)
                    Me.Text = "DRADEREX Cube - " + strFileName
                    mblnCubeFileOpen = True
                Case "ZCD"
                    mCube.LoadMap(strFileName)
                    Me.Text = "DRADEREX Cube View - " + strFileName
            End Select

            UpdateMenus()
        Catch exp As Exception
            mErrorDialog.ShowError("Open Draderex Cube Error!", exp)
            ' The error is shown first and then rethrown, so callers of OpenFile also see the
            ' failure; the drop handlers swallow it.
            Throw exp
        End Try

    End Sub

    Public Overrides Sub OpenFile(ByVal strFileName As String)
        OpenCube(strFileName)
        ' The form is shown only if the open succeeded, because a failure rethrows before this
        ' line.
        Me.Show()
    End Sub

    Private Sub mmiClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiClose.Click
        ' Any error while closing is silently ignored.
        Try
            UpdateMenus()
            Me.Close()

        Catch exp As Exception

        End Try

    End Sub

    Private Sub mmiSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSaveAs.Click
        SaveFile()
    End Sub

    Public Overrides Sub SaveFile()
        Dim dlgSave As SaveFileDialog

        Try
            dlgSave = New SaveFileDialog()

            With dlgSave
                .Title = "Save DRADEREX Cube View File"
                ' The view filter comes first, so it is the default selection, and an all-files
                ' choice is added after it.
                .Filter = ObviTia.DRADEREXCubeControl.DRADEREXCubeViewFilter + _
                                "|All Files (*.*)|*.*"


                If .ShowDialog() = DialogResult.OK Then
                    mCube.SaveMap(.FileName)
                End If
            End With
        Catch exp As Exception
            mErrorDialog.ShowError("Save Cube Error!", exp)
        Finally
            ' dlgSave stays Nothing if the constructor throws, so this check keeps Dispose from
            ' failing inside Finally.
            If Not dlgSave Is Nothing Then
                dlgSave.Dispose()
            End If
        End Try
    End Sub

    Private Sub mmiExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiExport.Click
        mCube.Export()
    End Sub

    Private Sub mmiProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiProperties.Click
        mCube.ShowProperties()
    End Sub

    Private Sub mmiSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiSend.Click
        mCube.Send()
    End Sub

    Private Sub mmiExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiExit.Click
        Me.Close()
    End Sub

    Private Sub mCubeToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles mCubeToolbar.ButtonClick
        Select Case mCubeToolbar.Buttons.IndexOf(e.Button)
            Case 0
                OpenCubeView()
            Case 2
                mCube.SendToExcel()
            Case 3
                SendToBelreLin()
        End Select

    End Sub

    Private Sub SendToBelreLin()
        Dim exp As Exception
        Dim strArf As String = String.Empty
        Dim tempFiles As CodeDom.Compiler.TempFileCollection

        Try
            tempFiles = New CodeDom.Compiler.TempFileCollection()
            ' KeepFiles stops the collection from deleting the report file, which must outlive
            ' this method for BelreLin.exe to read it.
            tempFiles.KeepFiles = True
            strArf = tempFiles.AddExtension("arf")

            mCube.ExportToDRADEREXReport(strArf)
            ' The report viewer is installed beside this program; the report path is quoted as it
            ' may hold spaces.
            Shell("""" + Path.Combine(Application.StartupPath, "BelreLin.exe") + """ """ + strArf + """", AppWinStyle.MaximizedFocus)

        Catch exp
            mErrorDialog.ShowError("Open DRADEREX Report", exp)
        Finally
            ' Catch exp writes to the local declared above, so the file is deleted only after a
            ' failure; on success it is kept for the viewer.
            If Not exp Is Nothing AndAlso Not strArf.Equals(String.Empty) Then
                Try
                    ' A failed delete is ignored so that it cannot hide the error already shown.
                    File.Delete(strArf)
                Catch ex As Exception

                End Try

            End If
        End Try
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' Only file drops get the copy cursor; other data is refused, so OnDragDrop sees file
        ' lists only.
        If drgevent.Data.GetDataPresent(DataFormats.FileDrop) Then
            drgevent.Effect = DragDropEffects.Copy
        Else
            drgevent.Effect = DragDropEffects.None

        End If
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)

        Dim objFiles As Object
        Dim objFilesArray As Array
        Dim strFileName As String

        objFiles = drgevent.Data.GetData(DataFormats.FileDrop)

        If TypeOf objFiles Is Array Then
            objFilesArray = CType(objFiles, Array)
            ' Only the first dropped file is opened and the rest are ignored. OpenCube shows any
            ' error; its rethrow, meant for OpenFile's callers, ends here.
            strFileName = CType(objFilesArray.GetValue(0), String)
            Try
                OpenCube(strFileName)
            Catch exp As Exception
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Runs when the control raises its own drop event. OpenCube has already shown any error, so
    ''' the rethrow is dropped here too.
    ''' </summary>
    Private Sub mCube_OpenOnDragDrop(ByVal strFileName As String) Handles mCube.OpenOnDragDrop

        Try
            OpenCube(strFileName)
        Catch exp As Exception
        End Try

    End Sub
    Private Sub mmiFullScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mmiFullScreen.Click
        mCube.ShowFullScreen()
    End Sub



    Public Overrides ReadOnly Property RebarBandChild() As System.Windows.Forms.Control
        Get
            Return mCubeToolbar
        End Get
    End Property

    Private Sub mCube_OnMapChanged() Handles mCube.OnMapChanged
        ' Keeps the Save As menu and save button in step with unsaved view changes.
        UpdateMenus()
    End Sub

    Private Sub OpenCubeView()
        Dim dlgOpen As OpenFileDialog

        Try
            dlgOpen = New OpenFileDialog()

            With dlgOpen
                .Title = "Open DRADEREX Cube View"
                .Filter = ObviTia.DRADEREXCubeControl.DRADEREXCubeViewFilter

                If .ShowDialog() = DialogResult.OK Then
                    ' Unlike OpenCube, this path leaves CubeFileName and the open-cube flag
                    ' unchanged.
                    mCube.LoadMap(.FileName)
                    Me.Text = "DRADEREX Cube View - " + .FileName

                End If
            End With
        Catch exp As Exception
            Call mErrorDialog.ShowError("Open DRADEREX Cube Viewer Error!", exp)

        Finally
            If Not dlgOpen Is Nothing Then
                dlgOpen.Dispose()
            End If

        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' The base form sets its size in its constructor, before InitializeComponent makes mCube.
        If mCube Is Nothing Then Exit Sub
        With mCube
            ' The control gets a 1% margin on each side and 98% of the client area. For 800 by 600
            ' that gives Left 8, Top 6, Width 784 and Height 588. Convert.ToInt32 rounds halves to
            ' even, so a width of 850 gives 8.5, which becomes 8.
            .Left = Convert.ToInt32((0.01 * Me.ClientSize.Width))
            .Top = Convert.ToInt32((0.01 * Me.ClientSize.Height))
            .Width = Convert.ToInt32((0.98 * Me.ClientSize.Width))
            .Height = Convert.ToInt32((0.98 * Me.ClientSize.Height))
        End With
    End Sub
End Class
