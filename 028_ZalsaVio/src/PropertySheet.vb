Imports Draderex.Utils

''' <summary>
''' Read-only property list. Escape closes it because KeyPreview sends keys to the form before the
''' grid.
''' </summary>
Public Class PropertySheet

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Changes to the InitializeComponent() method will need to be
        ' reapplied to this constructor.
        Me.C1FlexGrid1.Font = Common.GridFontList(Common.StdGridFontIndex).RegFont
        Me.C1FlexGrid1.Styles.Alternate.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub PropertySheet_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
