' Stand-in for DevExpress.LookAndFeel (outside code): the look-and-feel a control is painted in.
' The stand-in controls paint in one plain style whatever Style says.
Namespace DevExpress.LookAndFeel
    Public Enum LookAndFeelStyle
        Flat
    End Enum

    Public Class UserLookAndFeel
        Public Property Style() As LookAndFeelStyle
    End Class
End Namespace
