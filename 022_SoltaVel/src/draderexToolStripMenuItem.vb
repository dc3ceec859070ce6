' Menu item that behaves like a standard ToolStripMenuItem but can carry one arbitrary object,
' which the caller sets and reads back through UserData.
Imports System.Windows.Forms

<System.ComponentModel.ToolboxItem(False)> _
Public Class draderexToolStripMenuItem
    Inherits ToolStripMenuItem

    Private mUserData As Object

    Public Sub New()
    End Sub

    Public Property UserData() As Object
        Get
            Return mUserData
        End Get
        Set(ByVal Value As Object)
            mUserData = Value
        End Set
    End Property

    Private Sub InitializeComponent()
        Me.Size = New System.Drawing.Size(32, 16)
    End Sub

End Class
