'*********************************************************************************
'* Name:     draderexWebBrowser
'* Project:  DRADEREXLibrary
'* Date:     5/26/2013
'*********************************************************************************
<Drawing.ToolboxBitmap(GetType(draderexWebBrowser), "WebBrowser.bmp")> _
Public Class draderexWebBrowser : Inherits WebBrowser : Implements iDraderexBufferControl

#Region "iDraderexBufferControl"

    ''' <summary>
    ''' Plain storage for the interface flag; nothing in this class reads it, so any auto-enter
    ''' behaviour depends on code outside this class.
    ''' </summary>
    Private mAutoEnterField As Boolean
    Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal value As Boolean)
            mAutoEnterField = value
        End Set
    End Property

    ''' <summary>
    ''' The state is stored and returned unchanged; changing it has no effect on the browser itself.
    ''' </summary>
    Private mControlState As iDraderexBufferControl.buffCtlState
    Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get

        Set(ByVal value As iDraderexBufferControl.buffCtlState)
            mControlState = value
        End Set

    End Property

    ''' <summary>
    ''' Unlike its neighbours, this property has no Implements clause, so callers that hold only the
    ''' iDraderexBufferControl interface cannot reach it.
    ''' </summary>
    Private mDataSource As String
    Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal value As String)
            mDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' The enhancement starts as "HI" until a caller or the designer assigns another value.
    ''' </summary>
    Private mEnhancement As String = "HI"
    Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal value As String)
            mEnhancement = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid. Setting this string does not set draderexHasError, so callers
    ''' must keep the two in step themselves.
    ''' </summary>
    Private mErrorString As String
    <System.ComponentModel.Browsable(False)> _
    Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal value As String)
            mErrorString = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class sets the flag, not even a navigation through draderexTextBuffer, so it
    ''' changes only when outside code sets it.
    ''' </summary>
    Private mFieldChanged As Boolean
    <System.ComponentModel.Browsable(False)> _
    Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal value As Boolean)
            mFieldChanged = value
        End Set
    End Property

    Private mFieldPosition As Integer
    Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal value As Integer)
            mFieldPosition = value
        End Set
    End Property

    Private mFieldType As Main.draderexFieldTypes
    Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal value As Main.draderexFieldTypes)
            mFieldType = value
        End Set
    End Property

    Private mHasError As Boolean
    <System.ComponentModel.Browsable(False)> _
    Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal value As Boolean)
            mHasError = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so a newly created control counts as part of the buffer until it is
    ''' explicitly cleared.
    ''' </summary>
    Private mInBuffer As Boolean = True
    Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal value As Boolean)
            mInBuffer = value
        End Set
    End Property

    Private mKeyableScreens As String
    Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal value As String)
            mKeyableScreens = value
        End Set
    End Property

    Private mLength As Integer
    Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal value As Integer)
            mLength = value
        End Set
    End Property

    Private mMaxLength As Integer
    Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal value As Integer)
            mMaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the original read-only state, this value is never captured automatically and stays
    ''' Nothing unless assigned.
    ''' </summary>
    Private mOriginalEnhancement As String
    <System.ComponentModel.Browsable(False)> _
    Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal value As String)
            mOriginalEnhancement = value
        End Set
    End Property

    Private mOriginalReadOnlyState As Boolean
    <System.ComponentModel.Browsable(False)> _
    Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get

        Set(ByVal value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property

    ''' <summary>
    ''' The value is only stored and is not applied to the WebBrowser, so it does not stop
    ''' navigation or user interaction.
    ''' </summary>
    Private mReadOnly As Boolean
    Property draderexReadonly() As Boolean
        Get
            Return mReadOnly
        End Get

        Set(ByVal value As Boolean)
            mReadOnly = value

            ' In design mode the value is also saved as the reset state. At run time only
            ' mReadOnly changes, so the saved original remains available to restore later.
            If Me.DesignMode = True Then
                Me.draderexOriginalReadOnlyState = value      'Save Reset State
            End If
        End Set
    End Property

    Private mTextBuffer As String
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get

        Set(ByVal value As String)

            ' The buffer is assigned before Navigate is called, so the getter returns the new
            ' value even if navigation throws. The exception then reaches the caller of the
            ' setter.
            Try
                mTextBuffer = value
                ' The buffer text is passed straight to Navigate as the address to load. For
                ' example, assigning a file path loads that file into the browser.
                Me.Navigate(mTextBuffer)

            Catch ex As Exception
                Throw ex
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Always returns True without inspecting the buffer, so this control never fails validation
    ''' and never sets an error itself.
    ''' </summary>
    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return True
    End Function

    ''' <summary>
    ''' Declared only to satisfy the interface; nothing in this class raises it, so handlers
    ''' attached here run only if outside code causes it to be raised.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

#End Region

#Region "iDraderexControlLayout"

    ''' <summary>
    ''' The grid position is hidden from the property grid and is only stored here; this class does
    ''' not use it for layout.
    ''' </summary>
    Private mCol As Integer
    <System.ComponentModel.Browsable(False)> Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mCol
        End Get
        Set(ByVal value As Integer)
            mCol = value
        End Set
    End Property

    Private mName As String
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get

        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Private mNumber As Integer
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get

        Set(ByVal value As Integer)
            mNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Filled at design time by OnLocationChanged and OnResize. Rectangle is a value type, so those
    ''' methods write to this field directly; setting X on the property would change only a returned
    ''' copy.
    ''' </summary>
    Private mOriginalDimensions As Drawing.Rectangle
    <System.ComponentModel.Browsable(False)> Property draderexOriginalDimensions() As Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal value As Drawing.Rectangle)
            mOriginalDimensions = value
        End Set
    End Property

    Private mRow As Integer
    <System.ComponentModel.Browsable(False)> Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal value As Integer)
            mRow = value
        End Set
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' The base handler runs first so that LocationChanged subscribers still receive the event.
    ''' Only in design mode are the full bounds captured, for example moving a 300x200 control to
    ''' (10,20) stores the rectangle 10,20,300,200.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        ' At run time this block is skipped, so moves made while the program runs leave the
        ' design-time dimensions intact.
        If Me.DesignMode = True Then
            Try
                Me.mOriginalDimensions.X = Me.Left
                Me.mOriginalDimensions.Y = Me.Top
                Me.mOriginalDimensions.Width = Me.Width
                Me.mOriginalDimensions.Height = Me.Height

            Catch ex As Exception
                ' A failure is shown in an error dialog rather than thrown, so a designer move
                ' does not abort.
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexWebBrowser.OnLocationChanged", ex)
            End Try
        End If

    End Sub 'OnLocationChanged

    ''' <summary>
    ''' Resizing records the same snapshot as moving, so whichever of the two happens last leaves
    ''' the rectangle matching the current bounds.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Here the Try also encloses the DesignMode test, but the outcome matches
        ' OnLocationChanged: nothing is recorded at run time, and errors are shown in a dialog
        ' instead of being thrown.
        Try
            If Me.DesignMode = True Then
                Me.mOriginalDimensions.X = Me.Left
                Me.mOriginalDimensions.Y = Me.Top
                Me.mOriginalDimensions.Width = Me.Width
                Me.mOriginalDimensions.Height = Me.Height
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexWebBrowser.OnResize", ex)
        End Try

    End Sub

#End Region

End Class
