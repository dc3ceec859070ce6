Imports DevExpress.Data
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Draderex


''' <summary>
''' Picture field whose value, amsTextBuffer, is the path of a temp file holding the current image.
''' Every temp file it creates is deleted on Dispose.
''' </summary>
<ToolboxBitmap(GetType(AMSImageAcquisition), "AMSImage.bmp")>
Public Class AMSImageAcquisition
    Inherits UserControl
    Implements iDraderexBufferControl

    'The File Name of the bitmap image that is displayed
    Private mFileName As String = Nothing
    'Date time of the file so that we can avoid reloading a file that is open with READ-WRITE access that hasn't been changed
    Private mFileDate As Date
    'Used to execute code only if the image was changed by code as opposed to the user
    Private mblnProgrammaticChange As Boolean = False
    'No clever usings here; Delete all image files when the close handle returns memory to the pool
    Private mListOfTempFilesToDelete As New List(Of String)
    Private WithEvents ClipCheckTimer As New Timer
    Private mOriginalSize As Size
    Private mOriginalFontSize As Single
    Private MemStream As IO.MemoryStream
    Private Camera As New DevExpress.XtraEditors.Camera.CameraControl
    'Keeps track of how many exceptions have been thrown while checking the clipboard
    Private mErrorCount As Integer

    Private mbtnOpenRect As Rectangle
    Private mbtnPasteRect As Rectangle
    Private mbtnCameraRect As Rectangle
    Private mbtnClearRect As Rectangle
    Private mbtnDragDropRect As Rectangle

    Public Sub New()
        MyBase.New()
        'Call the Form Designer's InitializeComponent to initialize everything drawn in the Designer
        InitializeComponent()
        amsInBuffer = True
        ' Must follow InitializeComponent, so that the design size, font size and button bounds
        ' are recorded as the base for OnResize scaling.
        mOriginalSize = MyBase.Size
        mOriginalFontSize = MyBase.Font.Size
        mbtnOpenRect = mbtnOpen.Bounds
        mbtnPasteRect = mbtnPaste.Bounds
        mbtnCameraRect = mbtnCamera.Bounds
        mbtnClearRect = mbtnClear.Bounds
        mbtnDragDropRect = mbtnDragDrop.Bounds

        PicEd.AllowDrop = True
        PicEd.Properties.ShowScrollBars = True
        PicEd.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        PicEd.Properties.AllowScrollViaMouseDrag = True
        PicEd.Properties.ShowMenu = False
        PicEd.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        ' Polls the clipboard once a second to enable or disable Paste.
        ClipCheckTimer.Interval = 1000
        ClipCheckTimer.Enabled = True
    End Sub


    Property FitInWindow() As Boolean
    Property ZoomPercentage() As Single
    Public Property amsShowSelectAndAquireButtons As Boolean

#Region " Button Colors "

    <System.ComponentModel.Browsable(False)>
    Public WriteOnly Property Open() As Boolean
        Set(value As Boolean)
            ' Setting this property to any value shows the Open dialog; the value itself is
            ' ignored.
            mbtnOpen_Click(Me, New EventArgs)
        End Set
    End Property

    'The settings for this variable are backed up to the Designer file
    Dim mButtonsBackColor As Color
    Public Property ButtonsBackColor() As System.Drawing.Color
        Get
            Return mButtonsBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mButtonsBackColor = Value
            For Each ctrl As Control In New Control() {mbtnOpen, mbtnPaste, mbtnCamera, mbtnClear, mbtnDragDrop}
                If TypeOf ctrl Is SimpleButton Then
                    ctrl.BackColor = Value
                End If
            Next
        End Set
    End Property

    'The settings for this variable are backed up to the Designer file
    Dim mButtonsForeColor As Color
    Public Property ButtonsForeColor() As System.Drawing.Color
        Get
            Return mButtonsForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mButtonsForeColor = Value
            For Each ctrl As Control In New Control() {mbtnOpen, mbtnPaste, mbtnCamera, mbtnClear, mbtnDragDrop}
                If TypeOf ctrl Is SimpleButton Then
                    ctrl.ForeColor = Value
                End If
            Next
        End Set
    End Property

    '''<summary>
    '''Handles opening an image through clicking the Open button
    '''</summary>
    Private Sub mbtnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnOpen.Click
        OpenFilePerUserRequest()
    End Sub
    ''' <summary>
    ''' Same flow as the Open button; errors are shown in a message box rather than thrown.
    ''' </summary>
    Public Sub OpenFilePerUserRequest()
        Try
        Using ImageFldlg As New OpenFileDialog
        Dim response As DialogResult
        'Set up the 'Open Image" dialog box
            With ImageFldlg
                .Title = "Open Image File"
                'Note: though GIF is listed as available the DevExpress control will only accept a single frame from the GIF
                .Filter = "Image Files (*.BMP;*.JPG;*.GIF;*PNG)|*.BMP;*.JPG;*.GIF;*.PNG"
            End With
            response = ImageFldlg.ShowDialog


            If response = DialogResult.OK Then

                'Get the file type
                Dim sFileType As String = IO.Path.GetExtension(ImageFldlg.FileName).ToUpper
                ' The dialog filter does not stop a typed file name of another type, so the
                ' extension is checked again here, case-insensitively.
                Select Case sFileType
                    Case ".BMP", ".JPG", ".GIF", ".PNG"
                    Case Else
                        XtraMessageBox.Show("The file selected has an extention of " & sFileType & ". It must be one of the following types: .BMP, .JPG, .GIF, .PNG", "File type is invalid", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                End Select

                'Only instead of loading the image directly from the source, load it from a temp file
                Dim strPrevFileName As String = mFileName
                CopyImageFileToTempFile(ImageFldlg.FileName)
                If mFileName = strPrevFileName Then Exit Sub
                ' Loads from the temp copy now in mFileName, so the field's value never points at
                ' the user's original file.
                LoadImageFromFile(mFileName)
                MarkFieldAsChanged()
            End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "Open Image File Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    '''<summary>
    ''' Pastes an image from the clipboard, or the image file
    ''' whose name is in the clipboard.
    '''</summary>
    Private Sub mbtnPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnPaste.Click

        'Use the image in the clipboard if there is one
        If ClipboardImageAvailable() Then
            'Get an instance of the filled Clipboard Image
            Dim ClipboardBitmap As Bitmap = Clipboard.GetDataObject.GetData(DataFormats.Bitmap, True)
            ' GetData can return Nothing even when an image was reported; the field is then
            ' cleared rather than keeping the old picture.
            If ClipboardBitmap Is Nothing Then
                ClearImage()
            Else
                'Now load that into the Image Editor
                LoadBitmapIntoImage(ClipboardBitmap)
            End If
        Else
            If ClipboardFileAvailable() Then
                Dim slist As Collections.Specialized.StringCollection = Clipboard.GetFileDropList
                ' Only one file may be pasted; the first entry is used once this check passes.
                If slist.Count > 1 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The clipboard contains more than one file name", "More than one file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim strImageFileName As String = slist(0)
                'Get the file type
                Dim sFileType As String = IO.Path.GetExtension(strImageFileName).ToUpper
                Select Case sFileType
                    Case ".BMP", ".JPG", ".GIF", ".PNG"
                    Case Else
                        XtraMessageBox.Show("The file dropped onto the AMS Client has an extention of " & sFileType & ". It must be one of the following types: .BMP, .JPG, .GIF, .PNG", "File type is invalid", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                End Select

                'Only instead of loading the image directly from the source, load it from a temp file
                Dim strPrevFileName As String = mFileName
                CopyImageFileToTempFile(strImageFileName)
                If mFileName = strPrevFileName Then Exit Sub
                LoadImageFromFile(mFileName)
                MarkFieldAsChanged()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the debugger from stepping into this once-a-second handler.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub ClipCheckTimer_Tick(sender As Object, e As EventArgs) Handles ClipCheckTimer.Tick
        'Disable the paste button if there is no image available.
        Me.mbtnPaste.Enabled = Me.ClipboardImageAvailable OrElse Me.ClipboardFileAvailable
    End Sub
    Public Function ClipboardImageAvailable() As Boolean
        Try
            ' Clipboard access can throw while another program holds the clipboard, so a failure
            ' counts as "not available" instead of propagating.
            If Clipboard.ContainsImage Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' mErrorCount is shared by both clipboard checks and never reset. After 21 failures in
            ' total the timer stops for the life of the control, and Paste stays as the last tick
            ' left it.
            mErrorCount += 1
            'Disable the timer if we have too many errors
            If mErrorCount > 20 Then
                ClipCheckTimer.Enabled = False
                Utils.GarreFenDlg.ErrorToServerOnly("Too many errors in AMSImageAcquisition:ClipboardImageAvailable. Timer disabled. Last error=" & ex.ToString)
            End If
            Return False
        End Try
    End Function
    Public Function ClipboardFileAvailable() As Boolean
        Try
            If Clipboard.ContainsData(DataFormats.FileDrop) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            mErrorCount += 1
            'Disable the timer if we have too many errors
            If mErrorCount > 20 Then
                ClipCheckTimer.Enabled = False
                Utils.GarreFenDlg.ErrorToServerOnly("Too many errors in AMSImageAcquisition:ClipboardFileAvailable. Timer disabled. Last error=" & ex.ToString)
            End If
            Return False
        End Try
    End Function

    Private Sub mbtnCamera_Click(sender As Object, e As EventArgs) Handles mbtnCamera.Click
        Dim TPDlg As New DevExpress.XtraEditors.Camera.TakePictureDialog

        ' Cancelling the dialog leaves the current picture unchanged.
        If TPDlg.ShowDialog = DialogResult.OK Then
            LoadBitmapIntoImage(TPDlg.Image)
        End If
    End Sub

    Private Sub LoadBitmapIntoImage(Bm As Bitmap)
        ' ClearImage disposes the previous image and MemStream before MemStream is replaced;
        ' replacing it first would leave the old stream undisposed.
        ClearImage()
        MemStream = New IO.MemoryStream
        ' The bitmap is re-encoded as BMP into MemStream, so the shown image is decoded from
        ' MemStream rather than sharing the caller's bitmap.
        Bm.Save(MemStream, System.Drawing.Imaging.ImageFormat.Bmp)
        MemStream.Position = 0
        PicEd.Image = Image.FromStream(MemStream)
        'From this point on the image will always come from a temp file
        SaveImageToTempFile()
        MarkFieldAsChanged()
    End Sub


    ''' <summary>
    ''' Clearing counts as a user change and is reported like any other.
    ''' </summary>
    Private Sub mbtnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnClear.Click
        ClearImage()
        MarkFieldAsChanged()
    End Sub


#End Region
#Region " Drap Drop Routines "

    '''    <summary>
    '''    Alows a file to be dragged onto the User real estate.
    '''    </summary>
    Private Sub PicEd_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicEd.DragEnter
        ' Every effect is allowed for any data; the type check happens on drop.
        e.Effect = DragDropEffects.All
    End Sub

    Private Sub PicEd_DragDrop(sender As Object, e As DragEventArgs) Handles PicEd.DragDrop
        Try
            Dim o As Object = e.Data.GetData(DataFormats.FileDrop)
            ' Only a file-name array is handled; any other dropped data is ignored without a
            ' message.
            If TypeOf (o) Is Array Then
                Dim slist As Array = CType(o, Array)
                If slist Is Nothing Then Return
                If slist.Length > 1 Then
                    XtraMessageBox.Show(Me, "Only one file can be dropped at one time.", "Can't drop " & slist.Length & " files", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim strImageFileName As String = DirectCast(slist.GetValue(0), String)
                'Get the file type
                Dim sFileType As String = IO.Path.GetExtension(strImageFileName).ToUpper
                Select Case sFileType
                    Case ".BMP", ".JPG", ".GIF", ".PNG"
                    Case Else
                        XtraMessageBox.Show("The file dropped onto the AMS Client has an extention of " & sFileType & ". It must be one of the following types: .BMP, .JPG, .GIF, .PNG", "File type is invalid", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                End Select

                'Only instead of loading the image directly from the source, load it from a temp file
                Dim strPrevFileName As String = mFileName
                CopyImageFileToTempFile(strImageFileName)
                If mFileName = strPrevFileName Then Exit Sub
                LoadImageFromFile(mFileName)
                MarkFieldAsChanged()
            End If

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:OnDragDrop", ex)
        End Try
    End Sub

    ''' <summary>
    ''' amsFieldChanged is always set, but ProcessControl is raised only when the control is in the
    ''' buffer and auto-enter is set. Clear is enabled here; only ClearImage disables it.
    ''' </summary>
    Private Sub MarkFieldAsChanged()
        amsFieldChanged = True
        If amsInBuffer AndAlso amsAutoEnterField Then
            RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
        End If
        'Clear image should be disabled when there is nothing to clear
        If PicEd.Image IsNot Nothing Then mbtnClear.Enabled = True
    End Sub
    ''' <summary>
    ''' Saves the Current Temp File
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveImageToTempFile(Optional strImageFileName As String = Nothing)
        Dim ImageFileType As System.Drawing.Imaging.ImageFormat
        Dim iDotFoundAt As Integer
        Dim strImageFileExtension As String = String.Empty

        Try
            ' With no image there is nothing to save, and mFileName is left as it is.
            If PicEd.Image Is Nothing Then Exit Sub

            'See if there is a file extension on the file name
            If strImageFileName IsNot Nothing Then
                iDotFoundAt = strImageFileName.LastIndexOf(".")
                If iDotFoundAt >= 0 Then
                    strImageFileExtension = strImageFileName.Substring(iDotFoundAt + 1)
                End If
            End If
            ' Based on the file Item type, cause the default ImageFileType to be set to the proper setting.
            Select Case strImageFileExtension.ToLower
                Case "png"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Png
                Case "gif"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Gif
                Case "bmp"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Bmp
                Case "tif", "tiff"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Tiff
                Case "jpg"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                Case "dib"
                    'Yes, it's a Jape
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
                Case String.Empty
                    'Just in case, empty entries Default to Jpeg
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
                Case Else
                    'Final case Default to Jpeg
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
            End Select

            'Get a New Temp File and save the image to it.
            mFileName = BuildNewEmptyTempFile(strImageFileExtension)
            PicEd.Image.Save(mFileName, ImageFileType)
            ' Recording the write time of this save stops ReLoadImageIfTimestampChanged from
            ' reloading it.
            mFileDate = IO.File.GetLastWriteTime(mFileName)


        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:SaveImageToTempFile", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Copies an image file to a new Temp File
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CopyImageFileToTempFile(Optional strImageFileName As String = Nothing)
        Dim ImageFileType As System.Drawing.Imaging.ImageFormat
        Dim iDotFoundAt As Integer
        Dim strImageFileExtension As String = String.Empty

        Try
            ' With no source name nothing changes; mFileName keeps its previous value.
            If strImageFileName Is Nothing Then Exit Sub

            'See if there is a file extension on the file name

            iDotFoundAt = strImageFileName.LastIndexOf(".")
            If iDotFoundAt >= 0 Then
                strImageFileExtension = strImageFileName.Substring(iDotFoundAt + 1)
            End If

            ' Based on the file Item type, cause the default ImageFileType to be set to the proper setting.
            Select Case strImageFileExtension.ToLower
                Case "png"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Png
                Case "gif"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Gif
                Case "bmp"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Bmp
                Case "tif", "tiff"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Tiff
                Case "jpg"
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                Case "dib"
                    'Yes, it's a Jape
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
                Case String.Empty
                    'Just in case, empty entries Default to Jpeg
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
                Case Else
                    'Final case Default to Jpeg
                    ImageFileType = System.Drawing.Imaging.ImageFormat.Jpeg
                    strImageFileExtension = ("jpg")
            End Select

            'Get a New Temp File 
            Dim strNewTempFileName As String = BuildNewEmptyTempFile(strImageFileExtension)
            'Now copy the file from its original to the tempfile
            IO.File.Copy(strImageFileName, strNewTempFileName, True)
            mFileName = strNewTempFileName
            mFileDate = IO.File.GetLastWriteTime(mFileName)

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:CopyImageToTempFile", ex)
        End Try

    End Sub
    Private Function BuildNewEmptyTempFile(ByVal FileExtension As String) As String
        'Assign a temp file to store the image replacement until 
        'either the form closes or the file is changed again.
        Dim strTempFileName As String = Nothing
        'Change the extension to our own; so the file type displays correctly.
        Dim strTempFileNameWithExtension As String

        ' Each GetTempFileName call creates an empty .tmp file. If the renamed path is already
        ' taken, that .tmp file is queued for deletion and another name is drawn; otherwise the
        ' loop ends with a free name.
        Do
            strTempFileName = IO.Path.GetTempFileName
            strTempFileNameWithExtension = IO.Path.ChangeExtension(strTempFileName, FileExtension)

            If IO.File.Exists(strTempFileNameWithExtension) Then
                'Add it back to our collection and generate another name
                mListOfTempFilesToDelete.Add(strTempFileName)
            Else
                'We have a guaranteed unique filename in which to place our bitmap.
                Exit Do
            End If
        Loop
        'At this posint we have a fully qualified TempFile Name.
        'Clean up the System temp file
        IO.File.Move(strTempFileName, strTempFileNameWithExtension)
        ' Every temp file ever returned stays in the list, not only the current one, so paths
        ' handed out earlier through amsTextBuffer remain on disk until the control is disposed.
        mListOfTempFilesToDelete.Add(strTempFileNameWithExtension)
        'Return our temp file for writting
        Return strTempFileNameWithExtension
    End Function


#End Region

#Region " Resize Routines "

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        ' In design mode every move records the new bounds as amsOriginalDimensions.
        If Me.DesignMode Then
            amsOriginalDimensions() = MyBase.Bounds
        End If
    End Sub


    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Dim pctDiffX As Double
        Dim pctDiffY As Double
        Dim newFntSz As Single

        Try
            MyBase.OnResize(e)
            'Save the OriginalDimensions in case of redesign
            If Me.DesignMode Then
                amsOriginalDimensions() = MyBase.Bounds
            End If

            mPanel.Size = Me.ClientSize  'Set the panel to the panel dimension

            ' mOriginalSize is still empty while InitializeComponent sets Size and raises
            ' OnResize, so scaling is skipped until the constructor has recorded the design size.
            If Not mOriginalSize.IsEmpty Then
                'Change Size Factor 
                pctDiffX = Me.Size.Width / mOriginalSize.Width
                pctDiffY = Me.Size.Height / mOriginalSize.Height
                ' Determine new Font Point Size
                newFntSz = mOriginalFontSize * pctDiffX
                ' Set Minimum Font point size at 1.0 to keep the control from breacking down.
                If newFntSz < 1.0! Then newFntSz = 1.0!

                'Scale the Open Button
                SetButtonBounds(mbtnOpen, mbtnOpenRect, pctDiffX, pctDiffY)
                SetButtonBounds(mbtnPaste, mbtnPasteRect, pctDiffX, pctDiffY)
                SetButtonBounds(mbtnCamera, mbtnCameraRect, pctDiffX, pctDiffY)
                SetButtonBounds(mbtnClear, mbtnClearRect, pctDiffX, pctDiffY)
                SetButtonBounds(mbtnDragDrop, mbtnDragDropRect, pctDiffX, pctDiffY)

                'Build the Text icons
                BuildButtonIcons()
                'Asign the new Font to the buttons Resized
                AssignNewBtnFont(mbtnOpen, newFntSz)
                AssignNewBtnFont(mbtnPaste, newFntSz)
                AssignNewBtnFont(mbtnCamera, newFntSz)
                AssignNewBtnFont(mbtnClear, newFntSz)
                AssignNewBtnFont(mbtnDragDrop, newFntSz)

                ' Leaves a 5-pixel gap between the picture and the button row; PicEd is docked to
                ' the top, so only its height changes.
                PicEd.Height = mbtnOpen.Top - 5

            End If

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:OnResize.", ex)
        End Try
    End Sub
    Private Sub SetButtonBounds(ByVal Btn As DevExpress.XtraEditors.SimpleButton, ByVal OriginalBound As Rectangle, ByVal pctDiffX As Double, ByVal pctdiffY As Double)
        ' Convert.ToInt32 rounds halves to even, so 1.5 becomes 2 and 2.5 also becomes 2.
        Btn.SetBounds(Convert.ToInt32(OriginalBound.Left * pctDiffX), _
                      Convert.ToInt32(OriginalBound.Top * pctdiffY), _
                      Convert.ToInt32(OriginalBound.Width * pctDiffX), _
                      Convert.ToInt32(OriginalBound.Height * pctdiffY))
    End Sub
    Private Sub AssignNewBtnFont(ByVal Btn As DevExpress.XtraEditors.SimpleButton, ByVal NewFontSize As Single)
        Btn.Font = New System.Drawing.Font(Btn.Font.Name, NewFontSize, Btn.Font.Style, GraphicsUnit.Point)
    End Sub

    Private Sub BuildButtonIcons()
        'Rebuild the icons if there is no image or the image no longer fits the button
        If mbtnOpen.Image Is Nothing OrElse mbtnOpen.Image.Height >= mbtnOpen.Height - 3 OrElse mbtnOpen.Image.Height <= mbtnOpen.Height - 12 Then

            mbtnOpen.Image = Utils.cUtils.GetIcon("open_opt2", mbtnOpen.Height - 6) 'Open
            mbtnPaste.Image = Utils.cUtils.GetIcon("paste_from_clipboard", mbtnPaste.Height - 6)  'Paste
            mbtnCamera.Image = Utils.cUtils.GetIcon("photo_camera", mbtnCamera.Height - 6) 'Camera
            mbtnClear.Image = Utils.cUtils.GetIcon("clear", mbtnClear.Height - 6) 'Clear

        End If
    End Sub
#End Region


    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl
    Public Property amsAutoEnterField() As Boolean = False Implements iDraderexBufferControl.draderexAutoEnterField

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState

    Public Property amsDataSource() As String

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsEnhancement() As String = "HI" Implements iDraderexBufferControl.draderexEnhancement

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsHasError() As Boolean Implements iDraderexBufferControl.draderexHasError

    Public Property amsInBuffer() As Boolean = True Implements iDraderexBufferControl.draderexInBuffer

    <System.ComponentModel.Browsable(True), _
   System.ComponentModel.Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property amsKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property amsLength() As Integer Implements iDraderexBufferControl.draderexLength

    Dim mReadonly As Boolean = False

    Public Property amsReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
            ' The design-time value is remembered as the original read-only state.
            If Me.DesignMode Then
                amsOriginalReadOnlyState = mReadonly
            End If
        End Set
    End Property

    Public Property amsTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            ' An empty or whitespace name reads back as "", never Nothing.
            If String.IsNullOrWhiteSpace(mFileName) Then
                Return ""
            End If
            Return mFileName
        End Get
        Set(ByVal value As String)
            ' Setting an empty value clears the picture, since LoadImageFromFile clears before it
            ' checks the name.
            LoadImageFromFile(value)
        End Set
    End Property

    Public Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' Always passes; any image, or none, is accepted.
        Return True
    End Function
    <System.ComponentModel.Browsable(False)> _
    Public Property amsColumn() As Integer Implements iDraderexControl.draderexColumn

    Public Property amsName() As String Implements iDraderexControl.draderexName

    Public Property amsNumber() As Integer Implements iDraderexControl.draderexNumber

    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions

    <System.ComponentModel.Browsable(False)> _
    Public Property amsRow() As Integer Implements iDraderexControl.draderexRow

    Public Property amsFieldType() As Main.draderexFieldTypes = Main.draderexFieldTypes.ftOptional Implements iDraderexBufferControl.draderexFieldType


    Public Property amsMaxLength() As Integer = 256 Implements iDraderexBufferControl.draderexMaxLength


    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement

    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Browsable(False)>
    Public Overloads Property Font As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Overloads Property amsButtonFont As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            ' Takes effect only in design mode; at run time the setter does nothing, and the
            ' getter returns the control's own font.
            If Me.DesignMode Then
                Me.SuspendLayout()
                MyBase.Font = Value
                Me.mbtnOpen.Font = Value
                Me.mbtnClear.Font = Value
                Me.ResumeLayout()
                Me.mbtnOpen.Invalidate()
                Me.mbtnClear.Invalidate()
            End If
        End Set
    End Property

    Public Sub ReLoadImageIfTimestampChanged()
        Try
            'No file name; do nothing
            If String.IsNullOrWhiteSpace(mFileName) Then Exit Sub

            'Only load the image if it has changed; i.e. if the file timestamp has changed
            If Not IO.File.Exists(mFileName) Then
                PicEd.Image = Nothing
                Exit Sub
            End If
            ' Any difference in write time, earlier or later, triggers a reload.
            If Date.Compare(IO.File.GetLastWriteTime(mFileName), mFileDate) <> 0 Then LoadImageFromFile(mFileName)
        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:ReLoadImageIfTimestampChanged. ", ex)
        End Try
    End Sub

    ''' <summary>
    '''   <para>
    '''     Loads the image from the File Named.
    '''     Tries 8 times for 1/10 second to load the file in case we are being written to at the same time by some other instance of AMS working on the same image.
    '''   </para>
    ''' </summary>
    ''' <param name="FileName">File from which the name is to be taken</param>
    ''' <remarks></remarks>
    Private Sub LoadImageFromFile(ByVal FileName As String)
        Try
            ' If we are loading a new image, make sure we clear the old
            ClearImage()

            If String.IsNullOrWhiteSpace(FileName) Then Exit Sub

            ' Eight attempts with 100 ms sleeps between them. A file that stays unreadable blocks
            ' the UI thread for about 700 ms before the last error is rethrown to the outer
            ' handler.
            For i As Integer = 0 To 7
                Try
                    'Create memorystream again to build it with the new image
                    MemStream = New IO.MemoryStream(IO.File.ReadAllBytes(FileName))
                    PicEd.Image = Drawing.Image.FromStream(MemStream)
                    ' mFileName and mFileDate are set only after the image has decoded, so they
                    ' never name a file that failed to load.
                    mFileName = FileName
                    mFileDate = IO.File.GetLastWriteTime(FileName)
                    mbtnClear.Enabled = True
                    Exit For
                Catch ex As Exception
                    If i < 7 Then
                        System.Threading.Thread.Sleep(100)
                    Else
                        Throw
                    End If
                End Try
            Next


        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AMSImageAcquisition:LoadImageFromFile. ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also clears mFileName, so amsTextBuffer reads "" afterwards; the temp file itself stays on
    ''' disk until Dispose.
    ''' </summary>
    Private Sub ClearImage()
        mFileName = Nothing
        If PicEd.Image IsNot Nothing Then
            PicEd.Image.Dispose()
            PicEd.Image = Nothing
        End If
        If MemStream IsNot Nothing Then
            MemStream.Dispose()
            MemStream = Nothing
        End If
        mbtnClear.Enabled = False
    End Sub
End Class
