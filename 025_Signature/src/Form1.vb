' Captures a handwritten signature drawn with the mouse on a picture box and saves it as
' Signature.gif in the application folder. Load deletes any earlier file and takes the prompt text
' from the first command-line argument. The first activation creates the drawing bitmap and a
' backup bitmap of the same size. During a stroke, mouse down snapshots the drawing, mouse move
' draws straight segments and records points, and mouse up restores the snapshot and redraws the
' stroke as a smooth curve, or as a dot for a tap. OK saves the displayed image and hides the
' form.
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' The bitmaps are created on activation rather than in Load, and this flag stops later
    ''' activations from replacing a drawing already in progress.
    ''' </summary>
    Private bBmpNeeded As Boolean = True
    Private SigBmp As Bitmap
    Private SigBmpSave As Bitmap
    Private SigGraphics As Graphics
    Private SigGraphicsSave As Graphics
    Private Brush As SolidBrush = New SolidBrush(Color.Black)
    Private Pen As Pen = New Pen(Brush, 2)
    Private iDownX, iDownY As Integer
    Private aPoint As Point
    ''' <summary>
    ''' Holds the scaled points of the current stroke, filled from index zero and reallocated after
    ''' each mouse up.
    ''' </summary>
    Private points(10000) As Point
    Private iPoints As Integer = 0
    ''' <summary>
    ''' A press counts as a stroke only if the pointer moves at least this many bitmap pixels from
    ''' the press point on either axis; otherwise it is drawn as a dot.
    ''' </summary>
    Private Const iMinMove As Integer = 3
    Private bDidMinMove As Boolean = False
    Private iStartSegX, iStartSegY As Integer
    Private iEndSegX, iEndSegY As Integer
    ''' <summary>
    ''' Bitmap pixels per picture-box pixel, set in Resize and applied to every mouse coordinate.
    ''' For example, a 600-pixel-wide bitmap shown in a 900-pixel-wide box gives about 0.667, so
    ''' mouse x 450 maps to bitmap x 300.
    ''' </summary>
    Private sngResizeFactorX As Single = 1, sngResizeFactorY As Single = 1
    Private bDrawingNow As Boolean = False
    Private strFileName As String
    Private bRunningUnderDebug As Boolean = False

    Private Sub Form1_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            If bBmpNeeded Then
                SigBmp = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                SigBmpSave = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                SigGraphics = Graphics.FromImage(SigBmp)
                SigGraphicsSave = Graphics.FromImage(SigBmpSave)
                SigGraphics.Clear(Color.White)
                PictureBox1.Image = SigBmp
                PictureBox1.Focus()
                bBmpNeeded = False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' When the process is the Visual Studio hosting process, the form stays an ordinary
            ' sizable window and the TopMost timer stays off.
            If System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName.ToUpper.Contains("VSHOST") Then
                bRunningUnderDebug = True
            End If
            If bRunningUnderDebug Then
                TopMost = False
                WindowState = FormWindowState.Normal
                FormBorderStyle = FormBorderStyle.Sizable
                Timer1.Enabled = False
            Else
                TopMost = True
                Timer1.Enabled = True
            End If
            ' Deleting the old file means Signature.gif exists after a run only if OK was pressed.
            strFileName = Path.Combine(Application.StartupPath, "Signature.gif")
            If File.Exists(strFileName) Then
                File.Delete(strFileName)
            End If
            If My.Application.CommandLineArgs IsNot Nothing AndAlso My.Application.CommandLineArgs.Count >= 1 Then
                Label1.Text = My.Application.CommandLineArgs.Item(0)
            Else
                Label1.Text = "Please sign below"
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        Try
            ' The snapshot lets mouse up discard the rough straight segments drawn during the
            ' stroke.
            SigGraphicsSave.DrawImage(SigBmp, 0, 0)
            iStartSegX = e.Location.X * sngResizeFactorX
            iStartSegY = e.Location.Y * sngResizeFactorY
            iDownX = iStartSegX
            iDownY = iStartSegY
            bDrawingNow = True
            bDidMinMove = False
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        Try
            If bDrawingNow Then
                iEndSegX = e.Location.X * sngResizeFactorX
                iEndSegY = e.Location.Y * sngResizeFactorY
                SigGraphics.DrawLine(Pen, iStartSegX, iStartSegY, iEndSegX, iEndSegY)
                PictureBox1.Image = SigBmp
                ' Both axes are tested, so movement on either one is enough.
                If Math.Abs(iEndSegX - iDownX) >= iMinMove Or Math.Abs(iEndSegY - iDownY) >= iMinMove Then
                    bDidMinMove = True
                End If
                aPoint.X = e.Location.X * sngResizeFactorX
                aPoint.Y = e.Location.Y * sngResizeFactorY
                points(iPoints) = aPoint
                iPoints += 1
                ' The next segment starts where this one ended, so the preview line is continuous.
                iStartSegX = iEndSegX
                iStartSegY = iEndSegY
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

        Try
            If bDrawingNow Then
                bDrawingNow = False
                iEndSegX = e.Location.X * sngResizeFactorX
                iEndSegY = e.Location.Y * sngResizeFactorY
                ' The release point is also tested, so a stroke whose only movement comes at
                ' release still counts.
                If Math.Abs(iEndSegX - iDownX) >= iMinMove Or Math.Abs(iEndSegY - iDownY) >= iMinMove Then
                    bDidMinMove = True
                End If
                If bDidMinMove Then
                    SigGraphics.DrawLine(Pens.Black, iStartSegX, iStartSegY, iEndSegX, iEndSegY)
                    aPoint.X = e.Location.X * sngResizeFactorX
                    aPoint.Y = e.Location.Y * sngResizeFactorY
                    points(iPoints) = aPoint
                    iPoints += 1
                    ' Restoring the snapshot erases all straight lines drawn for this stroke,
                    ' including the one just above. Trimming the array to iPoints elements keeps
                    ' the unused (0,0) entries out of the curve.
                    SigGraphics.DrawImage(SigBmpSave, 0, 0)
                    ReDim Preserve points(iPoints - 1)
                    SigGraphics.DrawCurve(Pen, points)
                Else
                    ' A tap becomes a 4 by 4 dot centred on the press point.
                    SigGraphics.FillEllipse(Brushes.Black, iStartSegX - 2, iStartSegY - 2, 4, 4)
                End If
                PictureBox1.Image = SigBmp
                ' The point buffer is reset to full size for the next stroke.
                iPoints = 0
                ReDim points(10000)
                ' Clear and OK are blank and disabled until the first stroke ends.
                cmdClear.Enabled = True
                cmdClear.Text = "Clear"
                cmdSave.Enabled = True
                cmdSave.Text = "OK"
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            SigGraphics.Clear(Color.White)
            PictureBox1.Image = SigBmp
            cmdClear.Enabled = False
            cmdClear.Text = ""
            cmdSave.Enabled = False
            cmdSave.Text = ""
            PictureBox1.Focus()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            PictureBox1.Image.Save(strFileName, System.Drawing.Imaging.ImageFormat.Gif)
            ' Stopping the timer stops the hidden form from reasserting TopMost.
            Timer1.Enabled = False
            Thankyou.Show()
            Me.Hide()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' The box is 75% of the panel width, one fifth as tall as it is wide, and centred. For
            ' example, an 800-pixel-wide panel gives a 600 by 120 box.
            PictureBox1.Width = CInt(MainPanel.Width * 0.75)
            PictureBox1.Height = CInt(PictureBox1.Width * 0.2)
            PictureBox1.Left = CInt((MainPanel.Width - PictureBox1.Width) / 2)
            PictureBox1.Top = CInt((MainPanel.Height - PictureBox1.Height) / 2)
            Label1.Left = PictureBox1.Left
            Label1.Width = PictureBox1.Width
            Label1.Top = CInt(PictureBox1.Top - Label1.Height * 1.5)
            If PictureBox1.Image IsNot Nothing Then
                ' The bitmap keeps the size it had when it was created, so only these factors
                ' change when the box is resized.
                sngResizeFactorX = PictureBox1.Image.Width / PictureBox1.Width
                sngResizeFactorY = PictureBox1.Image.Height / PictureBox1.Height
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick reasserts TopMost, keeping the form above other windows.
        TopMost = True
    End Sub
End Class
