' Displays a picture loaded from a file path and takes part in the buffer-control contract, where
' the path arrives through amsTextBuffer. Setting that property calls LoadImageFromFile. It reads
' the whole file into a MemoryStream, builds the Image from it, and records the path, the GIF flag
' and the file's write time. ReLoadImageIfTimestampChanged later compares that write time to
' decide whether to reload or clear the picture. The MemoryStream is kept next to the Image so
' that ReloadGif can rebuild a GIF after a resize or when it becomes visible again, and every copy
' and save path is gated by AmsAllowCopySave.
Imports Draderex.Utils, System.ComponentModel, System.IO

<ToolboxBitmap(GetType(AMSImage), "AMSImage.bmp")> _
Public Class AMSImage
    Implements iDraderexBufferControl

    ''' <summary>
    ''' Path of the image now shown; it stays Nothing until a load succeeds, and amsTextBuffer
    ''' reports it back as the control's text.
    ''' </summary>
    Private mFileName As String = Nothing
    ''' <summary>
    ''' Set by LoadImageFromFile from the file extension alone; OnResize and the VisibleChanged
    ''' handler rebuild the image only when it is True.
    ''' </summary>
    Private mIsGif As Boolean
    ''' <summary>
    ''' Last write time of the file when it was loaded, which ReLoadImageIfTimestampChanged compares
    ''' against the file on disk.
    ''' </summary>
    Private mFileDate As DateTime
    Private WithEvents mContextMenu As ContextMenuStrip
    ''' <summary>
    ''' Holds the file's bytes for as long as the Image built from them lives, because an Image made
    ''' by Image.FromStream needs its stream to stay open; ReloadGif also rebuilds from it.
    ''' </summary>
    Private MemStream As MemoryStream

    Private WithEvents ctxSave As New DevExpress.Utils.ContextButton
    Private WithEvents ctxCopyToClipboard As New DevExpress.Utils.ContextButton
    Private CopiedToClipboardMsgPanel As New InfoMsgPanel(Me)

    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeContextMenu()
        Me.AllowDrop = False
        ctxSave.Glyph = Draderex.Utils.My.Resources.Icons.save
        ctxSave.ToolTip = "Save"
        ctxSave.Name = "Save"
        ' Both buttons start hidden; LoadImageFromFile shows them only once a file path is given
        ' and copying is allowed.
        ctxSave.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
        ctxSave.Alignment = DevExpress.Utils.ContextItemAlignment.NearBottom

        ctxCopyToClipboard.Glyph = Draderex.Utils.My.Resources.Icons.copy_to_clipboard
        ctxCopyToClipboard.ToolTip = "Copy to clipboard"
        ctxCopyToClipboard.Name = "CopyToClipboard"
        ctxCopyToClipboard.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
        ctxCopyToClipboard.Alignment = DevExpress.Utils.ContextItemAlignment.NearBottom

        With Me.Properties
            ' Squeeze shrinks large images to fit but leaves smaller ones at their own size, while
            ' wheel zoom and drag scrolling let the user inspect detail.
            .SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
            .ShowScrollBars = True
            .AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
            .AllowScrollViaMouseDrag = True
            .ContextButtons.Add(ctxSave)
            .ContextButtons.Add(ctxCopyToClipboard)
        End With
    End Sub
    Private Sub InitializeContextMenu()
        ' The order of the two entries matters, because mContextMenu_Opening addresses copy as
        ' item 0 and save as item 1.
        Dim mnuItems(1) As ToolStripItem
        Try
            mnuItems(0) = New ToolStripMenuItem("Copy to clipboard", Nothing, New EventHandler(AddressOf CopyToClipboard))
            mnuItems(0).Image = Draderex.Utils.My.Resources.Icons.copy_to_clipboard
            mnuItems(1) = New ToolStripMenuItem("Save to file", Nothing, New EventHandler(AddressOf SaveToFile))
            mnuItems(1).Image = Draderex.Utils.My.Resources.Icons.save

            mContextMenu = New ContextMenuStrip()
            With mContextMenu
                ' Keeps the menu's own font family at size 10, but the unqualified Font here is
                ' the control's, so the style comes from this control.
                .Font = New Font(.Font.FontFamily, 10, Font.Style)
                .Items.AddRange(mnuItems)
            End With

            Me.ContextMenuStrip = mContextMenu
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm.InitializeContextMenu.", ex)
        End Try

    End Sub
    Private Sub mContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mContextMenu.Opening
        ' An item is enabled only when an image is loaded and AmsAllowCopySave is True, and the
        ' check runs at every opening so it follows later changes to either.
        mContextMenu.Items(0).Enabled = Not (Image Is Nothing OrElse Not AmsAllowCopySave)
        mContextMenu.Items(1).Enabled = Not (Image Is Nothing OrElse Not AmsAllowCopySave)
    End Sub

    ''' <summary>
    ''' These three properties are plain stored values, hidden from the designer and left out of
    ''' designer serialization; nothing in this class reads them.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property FitInWindow() As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ZoomPercentage() As Single

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property AutoSizeMode() As Boolean

    ''' ----------------------------------------------------------------------------------
    ''' <summary>
    ''' If AmsAllowCopySave is set to FALSE, then the save to file and copy to clipboard buttons
    ''' will be hiden AND the ContextMenu items for both will be disabled. </summary>
    ''' ----------------------------------------------------------------------------------
    Public Property AmsAllowCopySave() As Boolean = True

    ''' <summary>
    ''' Suited to being polled. It returns at once when no file has been loaded, clears the picture
    ''' when the file is gone, and reloads when the write time differs from the one stored at load
    ''' time.
    ''' </summary>
    Public Sub ReLoadImageIfTimestampChanged()
        Try
            If String.IsNullOrWhiteSpace(mFileName) Then
                Exit Sub
            End If
            If Not File.Exists(mFileName) Then
                ' The Image is disposed before being cleared and the stream behind it is released
                ' afterwards. mFileName is kept, so a later call can still look at the same path.
                If Not Image Is Nothing Then
                    Me.Image.Dispose()
                End If
                Me.Image = Nothing
                If Not MemStream Is Nothing Then
                    MemStream.Dispose()
                    MemStream = Nothing
                End If
                Exit Sub
            End If
            ' Any difference counts, whether the stored time is earlier or later than the file's.
            If Not File.GetLastWriteTime(mFileName) = mFileDate Then
                LoadImageFromFile(mFileName)
                Exit Sub
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSImage:ReLoadImageIfTimestampChanged. ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets all state first, so a failed or empty load leaves no picture. Each read or decode
    ''' error is retried, and attempts counts failures: the eighth failure rethrows to the outer
    ''' handler, which shows the error after seven 100 ms pauses, about 0.7 seconds of waiting in
    ''' all.
    ''' </summary>
    Private Sub LoadImageFromFile(ByVal FileName As String)
        Dim attempts As Integer

        Try
            ' The test ignores case: "Anim.gif" becomes "ANIM.GIF" and sets mIsGif, while
            ' "anim.gifx" does not.
            If FileName IsNot Nothing AndAlso FileName.ToUpper.EndsWith(".GIF") Then
                mIsGif = True
            Else
                mIsGif = False
            End If
            ' Cleared before anything else so that, if this load fails, amsTextBuffer returns an
            ' empty string and ReLoadImageIfTimestampChanged does nothing.
            mFileName = Nothing
            If Not Image Is Nothing Then
                Me.Image.Dispose()
                Image = Nothing
            End If
            If Not MemStream Is Nothing Then
                MemStream.Dispose()
                MemStream = Nothing
            End If
            ' An empty or whitespace path clears the picture, because the old image is already
            ' gone by this point, and the buttons are hidden.
            If String.IsNullOrWhiteSpace(FileName) Then
                ctxSave.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
                ctxCopyToClipboard.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
                Exit Sub
            End If
            While True
                Try
                    If AmsAllowCopySave Then
                        ctxCopyToClipboard.Visibility = DevExpress.Utils.ContextItemVisibility.Visible
                        ctxSave.Visibility = DevExpress.Utils.ContextItemVisibility.Visible
                    Else
                        ctxCopyToClipboard.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
                        ctxSave.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
                    End If
                    ' Reading every byte first leaves the file itself closed once the read ends;
                    ' only the in-memory copy backs the Image.
                    MemStream = New MemoryStream(File.ReadAllBytes(FileName))
                    Image = Image.FromStream(MemStream)
                    ' The path and timestamp are stored only after the image has decoded, so they
                    ' describe what is on screen.
                    mFileName = FileName
                    mFileDate = File.GetLastWriteTime(FileName)
                    Exit Sub
                Catch ex As Exception
                    attempts += 1
                    If attempts < 8 Then
                        Threading.Thread.Sleep(100)
                    Else
                        Throw
                    End If
                End Try
            End While
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AMSImage:LoadImageFromFile. ", ex)
        End Try
    End Sub
    ''' <summary>
    ''' The context buttons and the menu items both end in the same parameterless methods, and those
    ''' methods repeat the AmsAllowCopySave check themselves.
    ''' </summary>
    Private Sub ctxSave_Click(sender As Object, e As DevExpress.Utils.ContextItemClickEventArgs) Handles ctxSave.Click
        SaveToFile()
    End Sub
    Private Sub ctxCopyToClipboard_Click(sender As Object, e As DevExpress.Utils.ContextItemClickEventArgs) Handles ctxCopyToClipboard.Click
        CopyToClipboard()
    End Sub
    Private Sub CopyToClipboard(sender As System.Object, e As System.EventArgs)
        CopyToClipboard()
    End Sub

    Private Sub CopyToClipboard()
        If AmsAllowCopySave Then
            ' The image is placed on the clipboard in the Bitmap format, and the message panel
            ' then confirms the copy.
            System.Windows.Forms.Clipboard.SetData(System.Windows.Forms.DataFormats.Bitmap, Me.Image)
            CopiedToClipboardMsgPanel.ShowMsg("Image copied to clipboard")
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("Copy/Save not allowed")
        End If
    End Sub

    Private Sub SaveToFile(sender As System.Object, e As System.EventArgs)
        SaveToFile()
    End Sub

    ''' <summary>
    ''' The permission check comes before the empty-image check, so a control that disallows copying
    ''' shows its message even when no image is loaded.
    ''' </summary>
    Private Sub SaveToFile()
        If Not AmsAllowCopySave Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Copy/Save not allowed")
            Exit Sub
        End If
        Dim saveDlg As New System.Windows.Forms.SaveFileDialog
        Dim fmt As System.Drawing.Imaging.ImageFormat
        Dim Extension As String
        If Me.Image Is Nothing Then
            Exit Sub
        End If
        Try
            saveDlg.Filter = "Image Files (*.JPG;*.BMP;*.GIF;*.PNG)|*.JPG;*.BMP;*.GIF;*.PNG"
            saveDlg.AddExtension = True
            saveDlg.CheckPathExists = True
            ' With AddExtension on, a name typed without an extension gets .JPG appended, which
            ' then maps to JPEG below.
            saveDlg.DefaultExt = ".JPG"
            saveDlg.ValidateNames = True
            If saveDlg.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            ' The format follows the extension the user chose, not the source file's format. TIF
            ' and TIFF are accepted even though the filter does not list them, while "photo.jpeg"
            ' gives ".JPEG", falls to Case Else and is refused with a message.
            Extension = Path.GetExtension(saveDlg.FileName).ToUpper
            Select Case Extension
                Case ".PNG"
                    fmt = System.Drawing.Imaging.ImageFormat.Png
                Case ".GIF"
                    fmt = System.Drawing.Imaging.ImageFormat.Gif
                Case ".BMP"
                    fmt = System.Drawing.Imaging.ImageFormat.Bmp
                Case ".TIF", ".TIFF"
                    fmt = System.Drawing.Imaging.ImageFormat.Tiff
                Case ".JPG"
                    fmt = System.Drawing.Imaging.ImageFormat.Jpeg
                Case Else
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The file extension is " & Extension & " but must be one of: " & saveDlg.Filter, "Invalid extension", MessageBoxButtons.OK, MessageBoxIcon.[Error])
                    Exit Sub
            End Select
            Me.Image.Save(saveDlg.FileName, fmt)
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "The file could not be saved.  The spcific error is: " & ex.Message, "Could not save file", MessageBoxButtons.OK, MessageBoxIcon.[Error])
        End Try
    End Sub
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Private mAmsAutoEnterField As Boolean = False

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property amsAutoEnterField As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAmsAutoEnterField
        End Get
        Set(ByVal value As Boolean)
            mAmsAutoEnterField = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property amsControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
    Public Property amsDataSource() As String
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property amsEnhancement() As String = "HI" Implements iDraderexBufferControl.draderexEnhancement
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property amsFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property amsFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Property amsHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
    Property amsInBuffer() As Boolean = True Implements iDraderexBufferControl.draderexInBuffer

    'This is the list of Parent/Child Screens this control will be enabled on.
    <Browsable(True), Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property amsKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property amsLength() As Integer Implements iDraderexBufferControl.draderexLength

    Private mReadonly As Boolean = True

    Property amsReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is only stored here. At design time the value is also copied into
            ' amsOriginalReadOnlyState.
            mReadonly = Value
            If DesignMode Then
                amsOriginalReadOnlyState = Value
            End If
        End Set
    End Property

    ' The idea here is that im case of an imageedit is the filename or url.
    Property amsTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Set(ByVal value As String)
            ' Assigning a path loads it at once, and assigning an empty string clears the picture.
            LoadImageFromFile(value)
        End Set
        Get
            ' Never returns Nothing: with no loaded file, including after a failed load, it gives
            ' an empty string.
            If String.IsNullOrWhiteSpace(mFileName) Then
                Return ""
            Else
                Return mFileName
            End If
        End Get
    End Property

    Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' Always reports the control as valid; the loaded path is not checked.
        Return True
    End Function

    'for buffCtlProperties
    <Browsable(False)> _
    Property amsColumn() As Integer Implements iDraderexBufferControl.draderexColumn

    Property amsName() As String Implements iDraderexBufferControl.draderexName
    Property amsNumber() As Integer Implements iDraderexBufferControl.draderexNumber
    <Browsable(False)> _
    Property amsOriginalDimensions() As Rectangle Implements iDraderexBufferControl.draderexOriginalDimensions
    <Browsable(False)> _
    Property amsRow() As Integer Implements iDraderexBufferControl.draderexRow

    'for filemaint user controls
    Property amsFieldType() As Main.draderexFieldTypes = Main.draderexFieldTypes.ftDisplay Implements iDraderexBufferControl.draderexFieldType
    Property amsMaxLength() As Integer = 256 Implements iDraderexBufferControl.draderexMaxLength
    <Browsable(False)> _
    Property amsOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
    <Browsable(False)> _
    Property amsOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState

    Protected Overrides Sub OnLocationChanged(e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        ' At design time each move or resize stores the current Bounds as the original dimensions;
        ' at run time they stay as designed.
        If DesignMode Then
            amsOriginalDimensions = Me.Bounds
        End If
    End Sub

    'We need to reload the Gif if this control is resized
    Protected Overrides Sub OnResize(e As System.EventArgs)

        MyBase.OnResize(e)
        If DesignMode Then
            amsOriginalDimensions = Me.Bounds
        ElseIf mIsGif AndAlso Me.Visible AndAlso Not MemStream Is Nothing Then
            ReloadGif()
        End If
    End Sub
    'The reason for this is that the Gif image becomes invalid when the image
    'is hidden.  Hence reload it if it comes back into view and puts it back
    'into animation mode.
    Private Sub AMSImage_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' The handler runs on every visibility change, but it acts only on the change to visible;
        ' ReloadGif itself returns when no image or stream is held.
        If Me.Visible AndAlso mIsGif Then
            ReloadGif()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing unless Image and MemStream are both set; the image is rebuilt from the
    ''' kept bytes, which restarts the animation.
    ''' </summary>
    Private Sub ReloadGif()
        If Me.Image Is Nothing OrElse MemStream Is Nothing Then
            Exit Sub
        End If
        ' The old Image is disposed before the new one is built from the same MemoryStream, which
        ' is why that stream is kept open rather than released after loading.
        Me.Image.Dispose()
        Image = Nothing
        Image = Image.FromStream(MemStream)
    End Sub
End Class
