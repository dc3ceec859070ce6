Imports System.IO
Imports Xunit

''' <summary>Signature.exe, the signature pad.</summary>
Public Class SignatureTests

    Private Shared ReadOnly GifPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Signature.gif")

    Private Shared Sub Stroke(ByVal pad As PictureBox, ByVal ParamArray pts() As Point)
        ProgramRunner.Raise(pad, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, pts(0).X, pts(0).Y, 0))
        For i As Integer = 1 To pts.Length - 1
            ProgramRunner.Raise(pad, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, pts(i).X, pts(i).Y, 0))
        Next
        Dim last As Point = pts(pts.Length - 1)
        ProgramRunner.Raise(pad, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, last.X, last.Y, 0))
    End Sub

    ''' <summary>Counts the dark pixels in a box around a point.</summary>
    Private Shared Function DarkAround(ByVal img As Image, ByVal p As Point, ByVal r As Integer) As Integer
        Dim n As Integer
        Using bmp As New Bitmap(img)
            For x As Integer = Math.Max(0, p.X - r) To Math.Min(bmp.Width - 1, p.X + r)
                For y As Integer = Math.Max(0, p.Y - r) To Math.Min(bmp.Height - 1, p.Y + r)
                    If bmp.GetPixel(x, y).GetBrightness() < 0.5 Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    <Fact>
    Public Sub SignWithPromptThenOkSavesGifAndThanks()
        File.WriteAllText(GifPath, "left from an earlier run")
        Dim run As New ProgramRunner(GetType(Signature.Form1).Assembly, "Please sign here")
        Dim pad As Signature.Form1 = run.WaitForForm(Of Signature.Form1)()
        Dim box As PictureBox = ProgramRunner.Find(Of PictureBox)(pad, "PictureBox1")
        Dim saveButton As Button = ProgramRunner.Find(Of Button)(pad, "cmdSave")
        Dim clearButton As Button = ProgramRunner.Find(Of Button)(pad, "cmdClear")
        Dim whitePad As Boolean, dot As Integer

        ProgramRunner.OnUI(pad, Sub()
                                    ' The desktop activates the shown window (a bare Xvfb has no window manager to do it).
                                    ProgramRunner.Raise(pad, "OnActivated", EventArgs.Empty)
                                    Assert.Equal("Please sign here", ProgramRunner.Find(Of Label)(pad, "Label1").Text)
                                    Assert.False(File.Exists(GifPath))
                                    Assert.False(saveButton.Enabled)

                                    Stroke(box, New Point(20, 20), New Point(60, 40), New Point(100, 30))
                                    Assert.True(saveButton.Enabled)
                                    Assert.Equal("OK", saveButton.Text)
                                    Assert.True(DarkAround(box.Image, New Point(60, 40), 3) > 0)

                                    ' Clear empties the pad and takes the buttons away again.
                                    clearButton.PerformClick()
                                    whitePad = DarkAround(box.Image, New Point(60, 40), 60) = 0
                                    Assert.False(saveButton.Enabled)

                                    ' A press that does not move draws a dot.
                                    Stroke(box, New Point(150, 50), New Point(150, 50))
                                    dot = DarkAround(box.Image, New Point(150, 50), 2)

                                    Stroke(box, New Point(30, 80), New Point(80, 100), New Point(120, 90))
                                    saveButton.PerformClick()
                                    Assert.False(pad.Visible)
                                    Assert.True(Application.OpenForms.OfType(Of Signature.Thankyou)().Single().Visible)
                                End Sub)
        Assert.True(whitePad)
        Assert.True(dot > 0)

        ' The thank-you form ends the program by itself; the caller then collects the GIF.
        Assert.True(run.Ended(15000))
        Using gif As Image = Image.FromFile(GifPath)
            Assert.Equal(Imaging.ImageFormat.Gif.Guid, gif.RawFormat.Guid)
            Assert.True(DarkAround(gif, New Point(80, 100), 3) > 0)
            Assert.True(DarkAround(gif, New Point(150, 50), 2) > 0)
            Assert.Equal(0, DarkAround(gif, New Point(60, 40), 3))
        End Using
    End Sub
End Class
