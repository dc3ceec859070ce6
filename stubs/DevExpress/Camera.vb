' Stand-in for DevExpress.XtraEditors.Camera (outside code): a plain camera. The "device" is a
' folder of pictures named by the appSettings key "CameraFolder" or the environment variable
' CAMERA_FOLDER; its newest picture is what the camera sees. CameraControl shows it and
' TakePictureDialog lets the user take it (with no such folder there is no device).

Namespace DevExpress.XtraEditors.Camera

    Public Class CameraControl
        Inherits Control

        Private Shared ReadOnly PictureExtensions As String() = {".png", ".jpg", ".jpeg", ".bmp", ".gif"}
        Private WithEvents mTimer As New Timer With {.Interval = 1000}
        Private mFrame As Bitmap
        Private mFrameFile As String
        Private mFrameTime As Date

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        ''' <summary>The folder the camera's pictures come from, or Nothing when there is none.</summary>
        Public Shared Function DeviceFolder() As String
            Dim folder As String = Configuration.ConfigurationManager.AppSettings("CameraFolder")
            If String.IsNullOrEmpty(folder) Then folder = Environment.GetEnvironmentVariable("CAMERA_FOLDER")
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then Return Nothing
            Return folder
        End Function

        Public ReadOnly Property DeviceAvailable As Boolean
            Get
                Return DeviceFolder() IsNot Nothing
            End Get
        End Property

        ''' <summary>Starts or stops watching the device for new pictures.</summary>
        Public Property Running As Boolean
            Get
                Return mTimer.Enabled
            End Get
            Set(value As Boolean)
                mTimer.Enabled = value
                If value Then ReadFrame()
            End Set
        End Property

        Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
            ReadFrame()
        End Sub

        ''' <summary>Loads the newest picture of the device folder when it is not the one shown.</summary>
        Private Sub ReadFrame()
            Dim folder As String = DeviceFolder()
            Dim newest As IO.FileInfo = Nothing
            If folder IsNot Nothing Then
                For Each f As IO.FileInfo In New IO.DirectoryInfo(folder).GetFiles()
                    If Array.IndexOf(PictureExtensions, f.Extension.ToLowerInvariant()) < 0 Then Continue For
                    If newest Is Nothing OrElse f.LastWriteTime > newest.LastWriteTime Then newest = f
                Next
            End If
            If newest Is Nothing Then
                SetFrame(Nothing, Nothing, Nothing)
            ElseIf newest.FullName <> mFrameFile OrElse newest.LastWriteTime <> mFrameTime Then
                Try
                    ' Read into memory so the file is not held open.
                    Using ms As New IO.MemoryStream(IO.File.ReadAllBytes(newest.FullName)), img As Image = Image.FromStream(ms)
                        SetFrame(New Bitmap(img), newest.FullName, newest.LastWriteTime)
                    End Using
                Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException
                    ' A picture still being written is read on the next tick.
                End Try
            End If
        End Sub

        Private Sub SetFrame(frame As Bitmap, file As String, time As Date)
            If mFrame IsNot Nothing Then mFrame.Dispose()
            mFrame = frame
            mFrameFile = file
            mFrameTime = time
            Invalidate()
        End Sub

        ''' <summary>A copy of what the camera sees now, or Nothing.</summary>
        Public Function TakeSnapshot() As Bitmap
            ReadFrame()
            If mFrame Is Nothing Then Return Nothing
            Return New Bitmap(mFrame)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mFrame Is Nothing Then
                Using fmt As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}, b As New SolidBrush(ForeColor)
                    e.Graphics.DrawString(If(DeviceAvailable, "Waiting for a picture from the camera...", "No camera found."), Font, b, ClientRectangle, fmt)
                End Using
                Return
            End If
            Dim fit As Double = Math.Min(ClientSize.Width / mFrame.Width, ClientSize.Height / mFrame.Height)
            Dim w As Integer = CInt(mFrame.Width * fit), h As Integer = CInt(mFrame.Height * fit)
            e.Graphics.DrawImage(mFrame, (ClientSize.Width - w) \ 2, (ClientSize.Height - h) \ 2, w, h)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                mTimer.Dispose()
                SetFrame(Nothing, Nothing, Nothing)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Shows the camera; Take Picture closes it with OK and the picture in Image.</summary>
    Public Class TakePictureDialog
        Inherits Form

        Private ReadOnly mCamera As New CameraControl With {.Dock = DockStyle.Fill}
        Private ReadOnly mTake As New Button With {.Text = "Take Picture", .AutoSize = True}
        Private ReadOnly mCancel As New Button With {.Text = "Cancel", .AutoSize = True, .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "Take Picture"
            ClientSize = New Size(480, 400)
            StartPosition = FormStartPosition.CenterParent
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
            buttons.Controls.Add(mCancel)
            buttons.Controls.Add(mTake)
            Controls.Add(mCamera)
            Controls.Add(buttons)
            AcceptButton = mTake
            CancelButton = mCancel
            AddHandler mTake.Click, AddressOf TakeClick
        End Sub

        Public Property Image As Bitmap

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            mCamera.Running = True
        End Sub

        Private Sub TakeClick(sender As Object, e As EventArgs)
            Dim shot As Bitmap = mCamera.TakeSnapshot()
            If shot Is Nothing Then
                MessageBox.Show(Me, "The camera has no picture to take.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Image = shot
            DialogResult = DialogResult.OK
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            mCamera.Running = False
            MyBase.OnFormClosed(e)
        End Sub
    End Class

End Namespace
