' A Windows Forms check box that mirrors its check state into a one-character text buffer, so it
' can sit among the screen's buffer controls through iDraderexBufferControl. The characters for
' checked, unchecked and indeterminate can be set per instance. Writing amsTextBuffer sets the
' check state from the buffer. A user click goes the other way through OnCheckedChanged, which
' rewrites the buffer, marks the field changed and may raise ProcessControl. The
' mblnProgrammaticChange flag lets code-driven changes skip that rewrite, and in design mode the
' bounds, enhancement and read-only settings are copied into the "original" properties kept for
' the designer.
Option Explicit On
Option Strict On

<System.Drawing.ToolboxBitmap(GetType(amsCheckbox), "CheckBox.bmp")> _
Public Class amsCheckbox
    Implements iDraderexBufferControl

    ''' <summary>
    ''' Sets the painting styles, fixes the field length at one character and seeds the buffer with
    ''' the character for the starting state. The seeding is done under the programmatic-change
    ''' flag, so OnCheckedChanged neither overwrites the buffer nor marks the field changed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
        ' DoubleBuffer together with AllPaintingInWmPaint and UserPaint makes the control paint
        ' itself off-screen inside WM_PAINT only, and ResizeRedraw invalidates the whole control
        ' on every resize.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

        If Me.DesignMode Then
            ' Three is the Windows Forms default margin, so only an untouched margin is replaced
            ' with 1 and a margin the designer set explicitly is kept.
            If Me.Margin.All = 3 Then 'is default and I want to change it
                Me.Margin = New System.Windows.Forms.Padding(1)
            End If
        End If

        ' One character is all the buffer ever holds, whether "Y", "N" or the indeterminate
        ' character.
        Me.mLength = 1

        ' The flag must be raised before Checked or CheckState is touched, because those
        ' assignments raise OnCheckedChanged, which would otherwise write the buffer and set
        ' amsFieldChanged.
        Me.mblnProgrammaticChange = True
        ' With the defaults a two-state box starts unchecked and its buffer holds "N"; a
        ' three-state box starts indeterminate with a single space.
        If Me.ThreeState Then
            CheckState = Windows.Forms.CheckState.Indeterminate
            Me.mTextBuffer = Me.mchIndeterminate.ToString
        Else
            Me.Checked = False
            Me.mTextBuffer = Me.mchFalse.ToString
        End If
        Me.mblnProgrammaticChange = False

    End Sub

    '-- For AMS Behavior
    Const DefaultTrue As Char = "Y"c
    Const DefaultFalse As Char = "N"c
    Const DefaultIndeterminate As Char = " "c

    ''' <summary>
    ''' These per-instance characters start from the constants above. The DefaultValue attributes on
    ''' the matching properties use the same constants, so the designer serializes only values that
    ''' differ.
    ''' </summary>
    Private mchTrue As Char = DefaultTrue
    Private mchFalse As Char = DefaultFalse
    Private mchIndeterminate As Char = DefaultIndeterminate
    ''' <summary>
    ''' While True, OnCheckedChanged returns right after the base call, leaving the buffer and
    ''' amsFieldChanged untouched.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean = False
    Private mintHeight As Integer

    ''' <summary>
    ''' Overridden only to re-expose the inherited font in the property grid; reads and writes go
    ''' straight to the base.
    ''' </summary>
    <ComponentModel.Browsable(True)> Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
        End Set
    End Property

    ''' <summary>
    ''' The character written to the buffer when the box is checked and matched when the buffer is
    ''' assigned. Changing it only stores the new value and does not rewrite a buffer already held.
    ''' </summary>
    <ComponentModel.Browsable(True), ComponentModel.DefaultValue(DefaultTrue)> Public Property amsTrue() As Char
        Get
            Return mchTrue
        End Get
        Set(ByVal Value As Char)
            mchTrue = Value
        End Set
    End Property

    <ComponentModel.Browsable(True), ComponentModel.DefaultValue(DefaultFalse)> Public Property amsFalse() As Char
        Get
            Return mchFalse
        End Get
        Set(ByVal Value As Char)
            mchFalse = Value
        End Set
    End Property

    <ComponentModel.Browsable(True), ComponentModel.DefaultValue(DefaultIndeterminate)> Public Property amsIndeterminate() As Char
        Get
            Return mchIndeterminate
        End Get
        Set(ByVal Value As Char)
            mchIndeterminate = Value
        End Set
    End Property

    ''' <summary>
    ''' At design time OnLocationChanged and OnResize keep this in step with the control's bounds.
    ''' It is hidden from the property grid but still serialized.
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property amsOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexBufferControl.draderexOriginalDimensions
        Get
            Return Me.mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            Me.mOriginalDimensions = Value
        End Set
    End Property
    Private mOriginalDimensions As Rectangle

    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property amsColumn() As Integer Implements iDraderexBufferControl.draderexColumn
        Get
            Return Me.mCol
        End Get
        Set(ByVal Value As Integer)
            Me.mCol = Value
        End Set
    End Property
    Private mCol As Integer

    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property amsRow() As Integer Implements iDraderexBufferControl.draderexRow
        Get
            Return Me.mRow
        End Get
        Set(ByVal Value As Integer)
            Me.mRow = Value
        End Set
    End Property
    Private mRow As Integer

    Public Property amsName() As String Implements iDraderexBufferControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Private mName As String

    Public Property amsNumber() As Integer Implements iDraderexBufferControl.draderexNumber
        Get
            Return Me.mNumber
        End Get
        Set(ByVal Value As Integer)
            Me.mNumber = Value
        End Set
    End Property
    Private mNumber As Integer


    ''' <summary>
    ''' Stored exactly as given; no splitting of the comma separated list happens in this class.
    ''' </summary>
    <ComponentModel.Browsable(True), _
    ComponentModel.Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property amsKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return Me.mKeyableScreens
        End Get
        Set(ByVal Value As String)
            Me.mKeyableScreens = Value
        End Set
    End Property
    Private mKeyableScreens As String

    '
    ' Flag Indiating if Field Has Been Changed
    ' (hidden by design; maintained internally)
    '
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property amsFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return Me.mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            Me.mFieldChanged = Value
        End Set
    End Property
    ''' <summary>
    ''' Set to True by OnCheckedChanged after a user change; nothing in this class resets it to
    ''' False.
    ''' </summary>
    Private mFieldChanged As Boolean


    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property amsHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    Private mHasError As Boolean

    Public Property amsAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mAutoEnterField = Value
        End Set
    End Property
    Private mAutoEnterField As Boolean

    '
    ' Type of Enhancement to be Displayed
    '
    Public Property amsEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return Me.mEnhancement
        End Get
        Set(ByVal Value As String)
            ' In design mode the value is also recorded as the original enhancement, so the
            ' designer can restore it later.
            Try
                Me.mEnhancement = Value
                If Me.DesignMode Then
                    Me.amsOriginalEnhancement = Value
                End If
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.amsEnhancement", ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' A new control starts with the enhancement "HI".
    ''' </summary>
    Private mEnhancement As String = "HI"

    '
    ' AMS Field Position (1:1 mapped to the CRT)
    '
    Public Property amsFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return Me.mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            Me.mFieldPosition = Value
        End Set
    End Property
    Private mFieldPosition As Integer

    '
    ' String Stored in Text Buffer for Control
    '
    Public Property amsTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return Me.mTextBuffer
        End Get
        Set(ByVal Value As String)
            ' Stores the string, then SetCheckedValueByTextBuffer maps it onto the check state. A
            ' string matching none of the three characters is kept, but the check state stays as
            ' it was.
            Try
                Me.mblnProgrammaticChange = True
                Me.mTextBuffer = Value
                Me.mblnProgrammaticChange = False

                Me.SetCheckedValueByTextBuffer()
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.amsTextBuffer", ex)
            End Try
        End Set
    End Property
    Private mTextBuffer As String

    '
    ' is this Field Filled in the Buffer
    '
    Public Property amsInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property
    ''' <summary>
    ''' A new control counts as filled in the buffer until told otherwise.
    ''' </summary>
    Private mInBuffer As Boolean = True

    '
    ' Length of AMS Field
    '
    Public Property amsLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return Me.mLength
        End Get
        Set(ByVal Value As Integer)
            Me.mLength = Value
        End Set
    End Property
    Private mLength As Integer

    '
    ' is the Field Read Only?
    '
    Public Property amsReadonly() As Boolean
        Get
            Return Me.mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' In design mode the value is also kept as the original read-only state, alongside
                ' the enhancement handling above.
                Me.mblnReadOnly = Value
                If Me.DesignMode Then
                    Me.mOriginalReadOnlyState = Value
                End If
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.amsReadOnly", ex)
            End Try
        End Set
    End Property
    Private mblnReadOnly As Boolean

    '-- For AMS Behavior
    ' Invoked to resize Control
    '
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        ' The base call comes first so LocationChanged subscribers run. Then, in design mode only,
        ' the full bounds are snapshotted, width and height included.
        MyBase.OnLocationChanged(e)
        If Me.DesignMode Then
            Try
                Me.mOriginalDimensions.X = Me.Left
                Me.mOriginalDimensions.Y = Me.Top
                Me.mOriginalDimensions.Width = Me.Width
                Me.mOriginalDimensions.Height = Me.Height

            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.OnLocationChanged", ex)
            End Try
        End If

    End Sub

    '
    ' Invoked to resize Control
    '
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Takes the same snapshot as OnLocationChanged, because a resize can change width and
        ' height without moving the control.
        MyBase.OnResize(e)
        Try


            If Me.DesignMode Then

                Me.mOriginalDimensions.X = Me.Left
                Me.mOriginalDimensions.Y = Me.Top
                Me.mOriginalDimensions.Width = Me.Width
                Me.mOriginalDimensions.Height = Me.Height

            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.OnResize", ex)
        End Try
    End Sub

    '-- For AMS Behavior
    Private Sub SetCheckedValueByTextBuffer()
        Try
            Select Case Me.mTextBuffer
                Case Me.mchTrue
                    Me.Checked = True
                Case Me.mchFalse
                    Me.Checked = False
                Case Me.mchIndeterminate
                    Me.CheckState = Windows.Forms.CheckState.Unchecked
            End Select

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.SetCheckedValueByTextBuffer", ex)
        End Try
    End Sub

    '-- For AMS Behavior
    ' Add Logic for change
    '
    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        MyBase.OnCheckedChanged(e)
        Try
            If Me.mblnProgrammaticChange Then
                Exit Sub
            End If

            ' The buffer follows CheckState rather than Checked so the third state gets its own
            ' character. For example, a user checking the box with the defaults gives "Y".
            Select Case Me.CheckState
                Case Windows.Forms.CheckState.Checked
                    Me.mTextBuffer = Me.mchTrue.ToString
                Case Windows.Forms.CheckState.Unchecked
                    Me.mTextBuffer = Me.mchFalse.ToString
                Case Windows.Forms.CheckState.Indeterminate
                    Me.mTextBuffer = Me.mchIndeterminate.ToString
            End Select

            ' The change is marked first. Auto-enter fires only while the control has focus, so a
            ' state set from code elsewhere or from another control does not raise ProcessControl.
            Me.amsFieldChanged = True

            If Me.amsAutoEnterField AndAlso Me.Focused Then
                RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.AutoEnter)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.OnCheckedChanged", ex)
        End Try
    End Sub

    '
    ' This property is removed to avoid possible bugs.
    '
    <ComponentModel.Browsable(False), ComponentModel.DefaultValue(False)> Shadows Property CausesValidation() As Boolean
        Set(ByVal Value As Boolean)
            MyBase.CausesValidation = Value
        End Set
        Get
            Return MyBase.CausesValidation
        End Get
    End Property

    '
    ' Perform validation on the Control
    ' Note: returns True if valid; False if not
    '
    Public Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate

        Return True
    End Function

    ''' <summary>
    ''' N (no editable control) is the state the designer leaves unserialized, as for the other buffer controls.
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.DefaultValue(iDraderexBufferControl.buffCtlState.N)> _
    Public Property amsControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            ' Stored only; no behaviour in this class depends on the control state.
            Return Me.mAmsControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            Me.mAmsControlState = Value
        End Set
    End Property
    Private mAmsControlState As iDraderexBufferControl.buffCtlState

    ''' <summary>
    ''' Raised only from OnCheckedChanged, with the AutoEnter action, when amsAutoEnterField is set
    ''' and the control has focus.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Property amsDataSource() As String
        Get
            Return Me.mAmsDataSource
        End Get
        Set(ByVal Value As String)
            Me.mAmsDataSource = Value
        End Set
    End Property
    Private mAmsDataSource As String

    '
    ' The errorstring that this should be tied to.
    '
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property
    Private mErrorString As String

    '
    '   Data Validation Field Type
    '
    Public Property amsFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property
    Private mFieldType As Main.draderexFieldTypes

    ''' <summary>
    ''' Fixed at one to match the single-character buffer. Any value assigned to it is discarded.
    ''' </summary>
    Public Property amsMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return 1
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    '
    ' This property allows users to retrieve the Original
    ' Enhancement setting at DesignTime.
    ' This is INTERNAL to the Designer and must be preserved.
    '
    <ComponentModel.Browsable(False)> Public Property amsOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property
    Private mOriginalEnhancement As String

    '
    ' This property allows users to retrieve the Original Read Only setting
    ' at DesignTime.
    ' This is INTERNAL to the Designer and must be preserved.
    '
    <ComponentModel.Browsable(False)> Public Property amsOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
    Private mOriginalReadOnlyState As Boolean

    ''' <summary>
    ''' Reporting the arrow keys and Tab as input keys keeps them with this control instead of
    ''' letting the form use them to move focus. Every other key returns False.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        MyBase.IsInputKey(keyData)
        Try
            Select Case keyData
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab
                    Return True
            End Select
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in amsCheckBox.IsInputKey", ex)
        End Try
        Return False
    End Function

End Class
