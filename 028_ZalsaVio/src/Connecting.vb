''' <summary>
''' Shows a status text with a Cancel button under a wait cursor, and lets calling code poll
''' Cancelled to learn that the user asked to stop. SetFormAndFontSizes rescales and centres the
''' form and its fonts from the screen size.
''' </summary>
Public Class Connecting

    Private mCancelled As Boolean

    Public Property Cancelled() As Boolean
        Get
            Return mCancelled
        End Get
        Set(ByVal value As Boolean)
            mCancelled = value
        End Set
    End Property
    ''' <summary>
    ''' Cancelling only sets the flag, and the caller must check it. Disabling the button stops
    ''' repeat clicks.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mCancelled = True
        cmdCancel.Enabled = False
    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        Me.UseWaitCursor = True
    End Sub

    Public Sub SetFormAndFontSizes()
        Dim heightWidthRatio As Single
        Dim fontIndex As Integer

        ' The ratio is taken before resizing so the width keeps the designer's proportions; for
        ' example, 200 by 400 gives 0.5, so a new height of 270 gives a width of 540.
        heightWidthRatio = Me.Height / Me.Width
        Me.Height = Draderex.Utils.Common.GetLesserOfScreenHeightOrWidth() * 0.25
        Me.Width = CInt(Me.Height / heightWidthRatio)
        ' Parent must already be set, because the form is centred in its client area.
        Me.Location = New Point((Me.Parent.ClientRectangle.Width - Me.Width) / 2, (Me.Parent.ClientRectangle.Height - Me.Height) / 2)

        'Set font sizes
        fontIndex = Draderex.Utils.Common.GetFontIndexBasedOnPercentScreenHeight(0.015)
        Me.Label1.Font = Draderex.Utils.Common.FontInfoList(fontIndex).RegFontNlLrgr
        Me.txtStatus.Font = Draderex.Utils.Common.FontInfoList(fontIndex).RegFontNL
        Me.cmdCancel.Font = Me.txtStatus.Font
    End Sub

End Class
