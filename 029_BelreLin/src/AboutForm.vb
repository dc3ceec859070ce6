''' <summary>
''' Displays the application version when loaded and closes on OK; when shown with an owner, it
''' centres itself over the owner's client area in screen coordinates.
''' </summary>
Public Class AboutForm


    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mlblVersion.Text = "Version: " + GetVersion()

        Dim l_frmOwner As Form
        Dim l_rectClientRectangle As Drawing.Rectangle
        Dim l_ptNewLocation As Point

        l_frmOwner = Me.Owner


        If Not l_frmOwner Is Nothing Then
            l_rectClientRectangle = l_frmOwner.ClientRectangle
            l_ptNewLocation = l_frmOwner.PointToScreen(l_rectClientRectangle.Location)
            ' Integer division centres the form: an owner client area of 800x600 at screen point
            ' (100,50) with a 300x200 form gives X = 100 + (800 - 300) \ 2 = 350 and Y = 50 + (600
            ' - 200) \ 2 = 250.
            l_ptNewLocation.X = l_ptNewLocation.X + (l_rectClientRectangle.Width - Me.Width) \ 2
            l_ptNewLocation.Y = l_ptNewLocation.Y + (l_rectClientRectangle.Height - Me.Height) \ 2
            Me.Location = l_ptNewLocation
        End If

    End Sub

End Class
