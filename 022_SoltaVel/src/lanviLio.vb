''' <summary>
''' Hosts a read-only RichTextBox that shows a plain-text file, plus an open button, and exposes the
''' file path as the text buffer of the iDraderexBufferControl contract. Setting amsTextBuffer loads
''' the named file and hides the button. A blank value clears the viewer and shows the button again.
''' The button lets the user pick a file; on success it stores the path and the changed flag
''' directly, without going through that setter. The other members store state for the screen
''' framework, such as flags, enhancement strings, lengths and grid position, and original
''' dimensions are captured only in design mode.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(lanviLio), "TextViewer.ico")> _
Public Class lanviLio
    Implements iDraderexBufferControl

    ' *************************************************************************************************************
    ' *************************************************************************************************************
    ' *** Boiler Plate NT BEGIN
    ' *************************************************************************************************************
    ' *************************************************************************************************************

#Region " Control Specific Code"

    ' *************************************************************************************************************
    ' *** Interface Items BEGIN
    ' *************************************************************************************************************
#Region " lanviLio Implementation"

    ' *************************************************************************************************************
    '
    '   Custom Constructor here with mInBuff initialized to True. (New)
    '
    ' *************************************************************************************************************
    Public Sub New()
        MyBase.New()
        ' amsInBuffer starts True, while the other Boolean members keep their default False. It is
        ' assigned before InitializeComponent runs.
        mInBuff = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#End Region

#Region " Buffer Members "

    ' *************************************************************************************************************
    ' *** Buffer Members BEGIN
    ' *************************************************************************************************************
#Region " Buffer Implementation"

    ' *** Values from the Component Designer ...
    Private mButtonsBackColor As System.Drawing.Color
    Public Property ButtonsBackColor() As System.Drawing.Color
        Get
            Return mButtonsBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mButtonsBackColor = Value
            ' The color is pushed to the open button at once. The getter returns the stored value,
            ' not the button's current color.
            Me.cmdOpenFile.BackColor = mButtonsBackColor
        End Set
    End Property
    Private mButtonsForeColor As System.Drawing.Color
    Public Property ButtonsForeColor() As System.Drawing.Color
        Get
            Return mButtonsForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mButtonsForeColor = Value
            Me.cmdOpenFile.ForeColor = mButtonsForeColor
        End Set
    End Property

    ' *** Private Members ...
    Private mAutoEnter As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState
    Private mDataSource As String
    Private mEnhancement As String
    Private mErrorStr As String
    Private mFieldChanged As Boolean
    Private mFieldPos As Integer
    Private mFieldType As Main.draderexFieldTypes
    Private mHasError As Boolean
    Private mInBuff As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mMaxLength As Integer
    Private mOrigEnhance As String
    Private mOrigReadOnlyState As Boolean
    Private mReadonly As Boolean
    ''' <summary>
    ''' Holds the path of the displayed file, not its text. It is written by amsTextBuffer and by
    ''' OpenFile.
    ''' </summary>
    Private mTextBuff As String

    ' *** Properties and Methods Implemented for the Interface ...
    Public Property amsAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnter
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnter = Value
        End Set
    End Property
    Public Property amsControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property
    ''' <summary>
    ''' Not bound to an interface member; the value is only stored.
    ''' </summary>
    Public Property amsDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property
    Public Property amsEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorStr
        End Get
        Set(ByVal Value As String)
            mErrorStr = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPos
        End Get
        Set(ByVal Value As Integer)
            mFieldPos = Value
        End Set
    End Property
    Public Property amsFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    Public Property amsInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuff
        End Get
        Set(ByVal Value As Boolean)
            mInBuff = Value
        End Set
    End Property
    Public Property amsKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property
    Public Property amsLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property
    Public Property amsMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOrigEnhance
        End Get
        Set(ByVal Value As String)
            mOrigEnhance = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOrigReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOrigReadOnlyState = Value
        End Set
    End Property
    ''' <summary>
    ''' Only stored. The Load handler makes the RichTextBox read-only whatever this holds.
    ''' </summary>
    Public Property amsReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
        End Set
    End Property
    Public Property amsTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuff
        End Get
        Set(ByVal Value As String)
            'Be carful to insure you give your property a default value.
            mTextBuff = Value
            ' Any assignment marks the field changed, including one that repeats the current path
            ' or fails to load. The flag is set before the load is tried.
            amsFieldChanged = True

            Try
                ' Nothing, or a whitespace-only value such as "   " whose trimmed length is 0,
                ' takes the clearing branch below instead of a file lookup.
                If Not mTextBuff Is Nothing AndAlso mTextBuff.Trim().Length > 0 Then
                    If System.IO.File.Exists(mTextBuff) Then
                        Me.RichTextBox1.LoadFile(mTextBuff, RichTextBoxStreamType.PlainText)
                    Else
                        ' A missing file is turned into an exception so the shared catch reports
                        ' it with the path. The throw skips the next line, so mTextBuff keeps the
                        ' missing path and the button's visibility is left unchanged.
                        Throw New System.IO.FileNotFoundException
                    End If
                    ' Reached only after a successful load, so the button is hidden only while a
                    ' file is on show.
                    Me.cmdOpenFile.Visible = False
                Else
                    ' Clearing the viewer and showing the button lets the user choose a file when
                    ' no path is supplied.
                    Me.RichTextBox1.Clear()
                    Me.cmdOpenFile.Visible = True
                End If
            Catch ex As Exception
                ' The path is added to the message whenever one was given. Load errors on an
                ' existing file end up here as well.
                If Not mTextBuff Is Nothing Then
                    Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in lanviLio.amsTextBuffer.Set. FileName: " & mTextBuff, ex)
                Else
                    Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in lanviLio.amsTextBuffer.Set.", ex)
                End If
            End Try
        End Set
    End Property
    ' **************************
    ' *** Validate and ProcessControl works
    ' **************************
    Public Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        ' A viewer field has nothing keyed to check (as AMSImage).
        Return True
    End Function
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

#End Region

#End Region

#Region " Positional Members "
    ' *************************************************************************************************************
    ' *** Positional Members BEGIN
    ' *************************************************************************************************************
#Region " Positional Implementation"

    ' *** Values from the Component Designer ...

    Private mName As String
    ''' <summary>
    ''' These members belong to iDraderexControl while only iDraderexBufferControl is listed. So the
    ''' buffer interface must inherit iDraderexControl.
    ''' </summary>
    Public Property amsName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            ' Be careful to give this property a BLANK as its default value.
            mName = Value
        End Set
    End Property
    Private mNumber As Integer
    Public Property amsNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            ' Be careful to give this property a 0 as its default value.
            mNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' OnResize fills this only in design mode. At run time it changes only when assigned through
    ''' amsOriginalDimensions.
    ''' </summary>
    Private mOrigDimensions As System.Drawing.Rectangle
    <System.ComponentModel.Browsable(False)> _
    Public Property amsOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOrigDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOrigDimensions = Value
        End Set
    End Property

    ' *** Private Members ...
    Private mCol As Integer
    Private mRow As Integer

    ' *** Properties and Methods Implemented for the Interface ...
    <System.ComponentModel.Browsable(False)> _
    Public Property amsColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            ' Grid position kept for the framework; this control does not use it for its own
            ' layout.
            Return mCol
        End Get
        Set(ByVal Value As Integer)
            mCol = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property amsRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property
#End Region

#End Region

#Region " Control Specific Implementation "

    'The buffer interface will allow us access to the label on
    'the screen, and the Me.Row and Me.Col allow for building
    'screen access.
    'We only need to add 'extra' members for intricate behaviors
    'specific to our Control, such as a specific click event handler.


#Region " lanviLio Code here ..."

    ' *** Boiler Plate NT END ...
#Region " Boiler Plate code here ..."


#End Region

#End Region

#End Region


    Private Sub lanviLio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me.RichTextBox1
            ' The viewer is always forced read-only with the window color, so the user cannot edit
            ' what is shown.
            .ReadOnly = True
            .BackColor = System.Drawing.SystemColors.Window
            ' Word wrap with only a vertical scroll bar keeps long lines within the control's
            ' width.
            .WordWrap = True
            .ScrollBars = RichTextBoxScrollBars.Vertical
        End With
    End Sub

    Private Sub OpenFile()
        Try
            Dim dlg As New OpenFileDialog
            With dlg
                .Title = "Open Text File"
                ' Dialogs start in the user's documents folder until a file has been loaded once.
                ' After that the directory is left unset, and with RestoreDirectory False the
                ' dialog opens where the last file was picked.
                If Not mUserChangedDirectory Then
                    .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                ' Text files come first, so they are the filter selected by default.
                .Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
                .RestoreDirectory = False
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    Try
                        ' The load is tried before any state changes. A failure leaves the stored
                        ' path, the changed flag and the directory flag as they were.
                        Me.RichTextBox1.LoadFile(.FileName, RichTextBoxStreamType.PlainText)
                    Catch ex As Exception
                        DevExpress.XtraEditors.XtraMessageBox.Show("The AMS Client could not open the file. The specific error received from your workstations is: " & vbCrLf & ex.Message, _
                                                                   "Could not open the file", _
                                                                   Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                                                   MessageBoxDefaultButton.Button1)
                        ' Exit Sub skips the updates below, and the outer catch does not report
                        ' the same error a second time.
                        Exit Sub
                    End Try
                    mUserChangedDirectory = True
                    ' mTextBuff and mFieldChanged are written directly rather than through
                    ' amsTextBuffer. That setter would load the same file again and hide the open
                    ' button.
                    mTextBuff = .FileName
                    mFieldChanged = True
                End If
            End With
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in lanviLio.OpenFile.", ex)
        End Try
    End Sub

    Private Sub cmdOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenFile.Click
        OpenFile()
    End Sub

    Private Sub lanviLio_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        ' The box fills the height except for 34 pixels kept for the button. With a control height
        ' of 200, the box gets 166. If its top is 0, the button sits at 175 and ends at 197,
        ' inside the control.
        RichTextBox1.Height = Me.Height - 34
        Me.cmdOpenFile.Top = RichTextBox1.Bottom + 9
        Me.cmdOpenFile.Height = 22
    End Sub

    ''' <summary>
    ''' Set after the first successful load from the dialog and never cleared.
    ''' </summary>
    Private mUserChangedDirectory As Boolean
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' MyBase.OnResize raises the Resize event, so lanviLio_Resize has already laid out the
        ' children before the dimensions are captured.
        MyBase.OnResize(e)
        ' Dimensions are recorded only in the designer, so resizing at run time never changes
        ' amsOriginalDimensions.
        If Me.DesignMode Then
            mOrigDimensions.X = Me.Left
            mOrigDimensions.Y = Me.Top
            mOrigDimensions.Width = Me.Width
            mOrigDimensions.Height = Me.Height
        End If
    End Sub

End Class
