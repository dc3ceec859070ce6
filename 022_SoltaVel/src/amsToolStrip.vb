''' <summary>
''' Extends the Windows Forms ToolStrip with the same lookups as the toolbar wrapper, run over
''' Items. Except for the index search, only ToolStripButton items are considered. The mouse
''' overrides store the latest mouse arguments in a shared field. FindToolbarButton hit-tests
''' against that field instead of taking a point, so it relies on a mouse event having arrived
''' first. PreProcessMessage keeps Ctrl+Tab and Ctrl+Shift+Tab from being handled by the strip.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(amsToolStrip), "ToolBar.bmp")> _
Public Class amsToolStrip
    Inherits System.Windows.Forms.ToolStrip

    ''' <summary>
    ''' Written by the down, move and up overrides after their base calls. It holds Nothing until
    ''' the first mouse event, and FindToolbarButton reads it.
    ''' </summary>
    Private mMouseEvntArgs As MouseEventArgs
    Public Property MouseEvntArgs() As MouseEventArgs
        Get
            Return mMouseEvntArgs
        End Get
        Set(ByVal Value As MouseEventArgs)
            mMouseEvntArgs = Value
        End Set
    End Property

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Custom Code"

    Public Function GetButtonIndex(ByVal buttonTag As String) As Integer
        Try
            Dim pos As Integer
            ' This scans every item type. The returned index is therefore a position in Items that
            ' also counts separators and other non-button items.
            For pos = 0 To Items.Count - 1
                If Not Items.Item(pos).Tag Is Nothing Then
                    If Items.Item(pos).Tag.ToString().ToUpper = buttonTag.ToUpper Then
                        Return pos
                    End If
                End If
            Next
            Return -1
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:GetButtonIndex", ex)
        End Try
    End Function

    Public Function FindToolbarButton() As System.Windows.Forms.ToolStripButton
        Try
            For Each item As ToolStripItem In Items
                Dim b As ToolStripButton = TryCast(item, ToolStripButton)
                If b Is Nothing Then Continue For
                Dim rect As System.Drawing.Rectangle = b.Bounds
                ' Only X is tested against the button bounds, and the test includes the edges.
                ' With X 10 and Width 20, X values 10 through 30 match, so on a shared edge the
                ' earlier button wins. Y is checked against the whole strip height, not the
                ' button's own rows.
                If mMouseEvntArgs.X >= rect.X And mMouseEvntArgs.X <= (rect.Left + rect.Width) Then
                    If mMouseEvntArgs.Y >= 0 And mMouseEvntArgs.Y <= Me.Height Then
                        Return b
                    End If
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:FindToolBarButton", ex)
        End Try
        Return Nothing
    End Function

    Public Function ToolBarButtonExists(ByVal sBtnTag As Object) As Boolean
        Try
            Dim toolbarBtn As System.Windows.Forms.ToolStripItem
            For Each toolbarBtn In Items
                ' TypeOf is tested first, so AndAlso skips the tag comparison for items that are
                ' not buttons.
                If TypeOf toolbarBtn Is System.Windows.Forms.ToolStripButton AndAlso toolbarBtn.Tag = sBtnTag Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:ToolbarButtonExists", ex)
        End Try
    End Function

    Public Function GetButtonByText(ByVal btnText As String) As System.Windows.Forms.ToolStripButton
        Try
            Dim toolbarBtn As System.Windows.Forms.ToolStripItem
            For Each toolbarBtn In Items
                If TypeOf toolbarBtn Is System.Windows.Forms.ToolStripButton AndAlso toolbarBtn.Tag IsNot Nothing AndAlso toolbarBtn.Tag.ModDescription = btnText Then
                    Return DirectCast(toolbarBtn, System.Windows.Forms.ToolStripButton)
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:GetButtonByText", ex)
        End Try
        Return Nothing
    End Function

    Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
        Dim blnReturnValue As Boolean
        Dim keyCode As Integer

        Try
            'Don't let the toolstrip process Ctl-Tab and Ctl-Shift-Tab,
            'let the form deal with it.
            If msg.Msg = &H100 Then
                ' For a key-down message, WParam carries the virtual key code, which is compared
                ' with Keys.Tab.
                keyCode = msg.WParam.ToInt32
                If keyCode = System.Windows.Forms.Keys.Tab Then
                    ' With Ctrl held, the base is never called and False is returned whether or
                    ' not Shift is down. The strip therefore leaves the key unhandled for the
                    ' form.
                    If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control Then
                        If (Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift Then
                            blnReturnValue = False
                        Else
                            blnReturnValue = False
                        End If
                    Else
                        blnReturnValue = MyBase.PreProcessMessage(msg)
                    End If
                Else
                    blnReturnValue = MyBase.PreProcessMessage(msg)
                End If
            Else
                blnReturnValue = MyBase.PreProcessMessage(msg)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An exception occurred in amsToolStrip.PreProcessMessage.", ex)
        End Try
        Return blnReturnValue

    End Function


    Protected Overrides Sub OnMouseDown(ByVal mea As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mea)
        ' The value is stored after the base call. Handlers raised inside the base call still see
        ' the previous arguments.
        mMouseEvntArgs = mea
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal mea As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(mea)
        mMouseEvntArgs = mea
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal mea As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(mea)
        mMouseEvntArgs = mea
    End Sub


    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'amsToolStrip
        '
        Me.Size = New System.Drawing.Size(100, 16)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
