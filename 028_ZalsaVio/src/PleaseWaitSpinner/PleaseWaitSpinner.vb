Imports DalraNex
Imports DevComponents.DotNetBar
Imports DevExpress.XtraBars.Docking2010
Imports Draderex.Utils

Namespace PleaseWaitSpinner
Friend Module PleaseWaitSpinner

    ''' <summary>
    ''' WithEvents is what lets RepositionSpinner receive this form's Resize. The form passed to
    ''' Show must be an mdiMain for this assignment.
    ''' </summary>
    Private WithEvents FrmToCenterOn As mdiMain
    'Instance of the Form (referance), for show and hide it 
    Dim FrmSpinner As SpinnerForm

    'Make the instance and show it over another Form (Sender)
    Public Sub Show(ByVal FormToCenterOn As Form)

        FrmToCenterOn = FormToCenterOn
        ' The spinner is created and parented only on the first call. Later calls only resize,
        ' recolor and show it.
        If FrmSpinner Is Nothing Then
            FrmSpinner = New SpinnerForm
            ' A top-level form cannot be added to another control's Controls, so this must come
            ' before the Add.
            FrmSpinner.TopLevel = False
            FrmToCenterOn.Controls.Add(FrmSpinner)
        End If
        FrmSpinner.Bounds = GetNewBoundsForPleaseWait(FrmToCenterOn)

        If FrmToCenterOn.MdiChildren.Length = 0 Then
            FrmSpinner.BackColor = FrmToCenterOn.TabView.Appearance.BackColor
        Else
            FrmSpinner.BackColor = FrmToCenterOn.oEnv.ColorBgPanel
        End If

        FrmSpinner.Show()
        ' Keeps the spinner above the other child controls of the host.
        FrmSpinner.BringToFront()

    End Sub

    'Hide the Form (because it's make a copy like in show and you need hide it)
    Public Sub Hide()

        If Not FrmSpinner Is Nothing Then FrmSpinner.Hide()

    End Sub

    'Close the Form (because it's make a copy like in hide and try close it)
    Public Sub Close()

        If Not FrmSpinner Is Nothing Then
            FrmSpinner.Close()
            FrmSpinner = Nothing
        End If
    End Sub

    'Make the Form the center on another Form (Sender)
    Private Sub RepositionSpinner() Handles FrmToCenterOn.Resize

        ' Resizes while hidden are ignored, and Show recomputes the bounds anyway.
        If Not FrmSpinner Is Nothing AndAlso FrmSpinner.Visible Then

            FrmSpinner.Bounds = GetNewBoundsForPleaseWait(FrmToCenterOn)
            ' Repaints the host so the spinner's old position is cleared.
            FrmToCenterOn.Invalidate()
        End If

    End Sub

    'Calculate the size and Center (forwh)
    Private Function GetNewBoundsForPleaseWait(ByVal FormToCenterOn As Form) As Rectangle

        ' The side is a fifth of the shorter client side, centered. For 800x600 the side is 120
        ' and the top-left is (340, 240).
        Dim ClientRect As Rectangle = FormToCenterOn.ClientRectangle

        'the size (aspect ration)
        Dim SizeSpin As Integer = CInt(If(ClientRect.Width > ClientRect.Height, ClientRect.Height, ClientRect.Width) * 0.2)

        'center in the Form (itse with Sender or some other Form as Parameter (Form))
        Dim pnt As New Point(CInt((ClientRect.Width - SizeSpin) / 2), CInt((ClientRect.Height - SizeSpin) / 2))

        Return New Rectangle(pnt.X, pnt.Y, SizeSpin, SizeSpin)

    End Function

    'Form that make spinner
    Private Class SpinnerForm : Inherits Form

#Region "Component Designer"

        Private components As System.ComponentModel.IContainer = Nothing

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso (components IsNot Nothing) Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private Sub Initialize()
            Me.circularProgress1 = New DevComponents.DotNetBar.Controls.CircularProgress()
            Me.SuspendLayout()
            '
            'CircularProgress1 General Settings
            '
            Me.circularProgress1.AnimationSpeed = 50
            Me.circularProgress1.Dock = System.Windows.Forms.DockStyle.Fill
            '
            'PleaseWait General	settings
            '
            Me.Opacity = 0.5 'please wait
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(284, 261)
            Me.Controls.Add(Me.circularProgress1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.Name = "PleaseWait"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = "PleaseWait"
            Me.ShowInTaskbar = False

            Me.ResumeLayout(False)
        End Sub

        Public WithEvents circularProgress1 As DevComponents.DotNetBar.Controls.CircularProgress

#End Region


        Public Sub New()
            Initialize()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)

            ' Skips building a clip region from a zero or negative size.
            If Width <= 0 Then Return
            Using gp As New System.Drawing.Drawing2D.GraphicsPath()
                gp.AddEllipse(New Rectangle(0, 0, Width, Height))
                ' The bounds are always square, so the ellipse clips the form to a circle.
                Dim oldRegion As System.Drawing.Region = Region
                Region = New System.Drawing.Region(gp)
                If oldRegion IsNot Nothing Then oldRegion.Dispose()
            End Using
        End Sub


        Private Sub SpinnerForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
            ' The animation runs only while the spinner is shown.
            circularProgress1.IsRunning = Me.Visible
        End Sub


    End Class

End Module
End Namespace
