''' <summary>
''' Pairs display text with a link target and records whether it was opened. Activate marks the link
''' visited, then passes it to Process.Start. ToString returns the text, so list controls display
''' it.
''' </summary>
Public Class Hyperlink

    Public Shared Delimiter As Char = ChrW(1)

    Private mText As String
    Private mLink As String
    Private mVisted As Boolean

    Public ReadOnly Property LinkText() As String
        Get
            Return mText
        End Get
    End Property

    Public ReadOnly Property Link() As String
        Get
            Return mLink
        End Get
    End Property

    Public Sub New(ByVal text As String, ByVal link As String)
        mText = text
        mLink = link
        mVisted = False
    End Sub

    Public ReadOnly Property Visited() As Boolean
        Get
            Return mVisted
        End Get
    End Property

    Public Function Activate() As Process
        ' Set before starting the process, so the link stays marked visited even if Process.Start
        ' throws.
        mVisted = True
        Return System.Diagnostics.Process.Start(mLink)
    End Function

    Public Overrides Function ToString() As String
        Return mText
    End Function
End Class
