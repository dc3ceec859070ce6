' Shows a single hyperlink built from a text buffer of the form caption;target, and opens http or
' https targets in the default browser when clicked. Assigning draderexTextBuffer drives the
' display: it sets visibility and calls SetupLink, which rewrites the caption and the one link
' region. The click handler passes the stored target through ToWebAddress before launching it.
' Design-time setters also record bounds, enhancement, read-only state and font as baseline
' values, kept apart from later run-time changes.
Imports System.ComponentModel
Imports Draderex.Utils

<ToolboxBitmap(GetType(draderexLinkLabel), "LinkLabel.ico")> _
Public Class draderexLinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Implements iDraderexControl
    Implements iDraderexBufferControl

#Region "Variables"
    ''' <summary>
    ''' Baseline font restored when draderexLargerFont is turned off. It is filled at run time by
    ''' OnFontChanged, or at design time by the first draderexLargerFont assignment while it is
    ''' still Nothing.
    ''' </summary>
    Private mOriginalFont As Font
    Private mAlignment As HorizontalAlignment
    Private mEnhancement As String
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    ''' <summary>
    ''' Bounds captured only while in the designer, by OnLocationChanged and OnResize, and exposed
    ''' through draderexOriginalDimensions.
    ''' </summary>
    Private mOriginalDimensions As Rectangle
    Private mRow As Integer
    Private mAutoenterfield As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState
    Private mDataSource As String
    Private mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Private mLength As Integer
    Private mReadonly As Boolean
    Private mTextBuffer As String
    Private mErrorString As String
    Private mFieldType As Main.draderexFieldTypes
    Private mMaxLength As Integer
    ''' <summary>
    ''' Designer-time snapshots kept in step with draderexEnhancement and draderexReadonly; run-time
    ''' assignments to those properties leave these two fields untouched.
    ''' </summary>
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean
    Private mLargerFont As Boolean
#End Region

    Private Sub SetupLink()
        Try
            Const CharSeparator As Char = ";"c

            Dim link As String()
            If InStr(draderexTextBuffer, Hyperlink.Delimiter) > 0 Then
                link = draderexTextBuffer.Split(Hyperlink.Delimiter)
            Else
                link = draderexTextBuffer.Split(CharSeparator)
            End If

            ' Only exactly two parts change the control. A buffer with no separator, or with extra
            ' separators, leaves Text and Links as they were; for example "a;b;c" yields three
            ' parts and is ignored.
            If link.Length = 2 Then
                Me.Text = link(0)
                Me.Links(0).LinkData = link(0)
                Me.Links.Clear()
                Me.Links.Add(0, link(0).Length, link(1))
            End If
        Catch ex As Exception
            ' Errors are reported in a dialog rather than passed back to the draderexTextBuffer
            ' setter that called this.
            GarreFenDlg.ShowError("An error occurred in SetupLink.", ex)
        Finally
        End Try
    End Sub

    Private Sub draderexLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles MyBase.LinkClicked
        Try
            ' Marks the clicked entry visited, so it is drawn in the visited colour even when the
            ' target is rejected below.
            Me.Links.Item(Me.Links.IndexOf(e.Link)).Visited = True
            Dim Url As String = ToWebAddress(CStr(e.Link.LinkData))
            ' Targets that are not http or https addresses are silently ignored, so no process is
            ' started for them.
            If Url Is Nothing Then Exit Sub
            System.Diagnostics.Process.Start(Url)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexLinkLabel_LinkClicked.", ex)
        Finally
        End Try
    End Sub

    Private Shared Function ToWebAddress(ByVal target As String) As String
        If String.IsNullOrEmpty(target) Then Return Nothing
        Dim candidate As String = target.Trim()
        Dim address As Uri = Nothing
        If Uri.TryCreate(candidate, UriKind.Absolute, address) Then
            If address.Scheme = Uri.UriSchemeHttp OrElse address.Scheme = Uri.UriSchemeHttps Then Return address.AbsoluteUri
            Return Nothing
        End If
        If Uri.TryCreate(Uri.UriSchemeHttp & Uri.SchemeDelimiter & candidate, UriKind.Absolute, address) AndAlso _
           address.Scheme = Uri.UriSchemeHttp AndAlso address.Host.Length > 0 Then
            Return address.AbsoluteUri
        End If
        Return Nothing
    End Function

#Region "Properties"
    ''' <summary>
    ''' The displayed text is hidden from the designer because it is produced by SetupLink from
    ''' draderexTextBuffer.
    ''' </summary>
    <Browsable(False)> _
  <DefaultValue("")> _
    Protected Overloads Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid with a default of False; the value is simply passed through to
    ''' the base LinkLabel.
    ''' </summary>
    <Browsable(False)> _
    <DefaultValue(False)> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property

    <Browsable(False)> _
    <DefaultValue(System.Windows.Forms.FlatStyle.System)> _
    Public Shadows Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            MyBase.FlatStyle = Value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Overridden to determine if this control was resized in Non-Legacy mode.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        ' The base handler runs first, so LocationChanged subscribers are notified even if
        ' recording the bounds below throws.
        MyBase.OnLocationChanged(e)
        Try
            ' Need to determine if the control has been resized in Non-Legacy mode.
            If Me.DesignMode Then
                ' The bounds are recorded only at design time, so moving the control at run time
                ' never changes draderexOriginalDimensions.
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLabel.OnLocationChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overridden to determine if this control was resized in Non-Legacy mode.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Same capture as OnLocationChanged, so a designer move and a designer resize both keep
        ' draderexOriginalDimensions equal to the current bounds.
        MyBase.OnResize(e)
        Try
            ' Need to determine if the control has been resized in Non-Legacy mode.
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexLabel.OnResize", ex)
        End Try
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
    End Sub

#End Region

#Region "iDraderexControl"

    Public Property draderexAlignment() As System.Windows.Forms.HorizontalAlignment
        Get
            Return mAlignment
        End Get
        Set(ByVal Value As System.Windows.Forms.HorizontalAlignment)
            mAlignment = Value
        End Set
    End Property


    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal Value As String)
            mEnhancement = Value
            ' A designer assignment also becomes the original enhancement. Run-time changes alter
            ' only mEnhancement, so draderexOriginalEnhancement keeps the designed value.
            If Me.DesignMode Then draderexOriginalEnhancement = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

#End Region
#Region "iDraderexBufferControl"
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoenterfield
        End Get
        Set(ByVal Value As Boolean)
            mAutoenterfield = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mControlState = Value
        End Set
    End Property
    Property draderexDataSource() As String
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As String)
            mDataSource = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property
    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property
    <Browsable(False)> _
    <DefaultValue(False)> _
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mInBuffer = Value
        End Set
    End Property
    <Browsable(True)> _
    <Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property
    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property
    Public Property draderexReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
            ' As with draderexEnhancement, only designer assignments update
            ' draderexOriginalReadOnlyState; a run-time change leaves the designed read-only state
            ' recorded.
            If Me.DesignMode Then draderexOriginalReadOnlyState = Value
        End Set
    End Property
    <DescriptionAttribute("Creates the Link Text and the Link delimited with a semicolon. i.e. Google;www.google.com")> _
    <Browsable(True)> _
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return mTextBuffer
        End Get
        Set(ByVal Value As String)
            mTextBuffer = Value

            ' Nothing hides the control and skips SetupLink, so the previous caption stays. A
            ' blank or whitespace-only buffer also hides it, but SetupLink still runs; finding no
            ' two-part split, it changes nothing.
            If Not mTextBuffer Is Nothing Then
                Me.Visible = mTextBuffer.TrimEnd().Length > 0
                SetupLink()
            Else
                Me.Visible = False
            End If

        End Set
    End Property
    Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate

    End Function
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl
    <Browsable(False)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal Value As Main.draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancement = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
#End Region

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        ' Only run-time font changes refresh the baseline. In the designer, the enlarged font set
        ' by draderexLargerFont must not overwrite mOriginalFont, or switching the option off
        ' could not restore the smaller size.
        If Not Me.DesignMode Then mOriginalFont = Me.Font()
    End Sub

    <DefaultValue(False)> _
        <Browsable(True)> _
        <Description("Set to True will cause the font size for this control to be 3 sizes larger than normal. Only available in Non-Legacy mode!")> _
        Property draderexLargerFont() As Boolean
        Get
            Return mLargerFont
        End Get
        Set(ByVal value As Boolean)
            Try
                mLargerFont = value
                ' The font is only changed in the designer; at run time the flag is just stored.
                If Me.DesignMode() Then
                    ' The first designer assignment captures the font before any enlargement, so a
                    ' later False can restore it.
                    If mOriginalFont Is Nothing Then mOriginalFont = Me.Font

                    If mLargerFont Then
                        ' Adds 3 points to the current size while keeping the name and style; for
                        ' example, 8.25 pt becomes 11.25 pt.
                        Me.Font = New Font(Me.Font.Name, Me.Font.Size + 3, Me.Font.Style, GraphicsUnit.Point)
                    Else
                        Me.Font = mOriginalFont
                    End If
                    ' Repaints at once so the designer shows the new font size.
                    Me.Refresh()
                End If
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexLabel:draderexLargerFont", ex)
            End Try
        End Set
    End Property
End Class
