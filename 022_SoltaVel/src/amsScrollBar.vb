' A scroll bar that adds one settable reference to another control, which it stores as given and
' does not use itself.
Imports Draderex.Utils

<System.Drawing.ToolboxBitmap(GetType(amsRichTextBox), "ScrollBar.ico")> _
Public Class amsScrollBar
    Inherits System.Windows.Forms.ScrollBar
    Private mControlToBind As System.Windows.Forms.Control
    Public Property ControlToBind() As System.Windows.Forms.Control
        Get
            ControlToBind = mControlToBind
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            mControlToBind = Value
        End Set
    End Property
End Class
