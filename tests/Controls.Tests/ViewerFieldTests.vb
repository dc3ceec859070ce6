Imports System.IO
Imports SoltaVel
Imports Xunit

''' <summary>
''' The fields that show a file the server names in their buffer: the image field (load,
''' save from its menu, clear), the image acquisition field (Open, Clear) and the text-file field.
''' </summary>
Public Class ViewerFieldTests

    Private Shared Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "field" & Guid.NewGuid().ToString("N") & ext)
    End Function

    Private Shared Function NewPng(ByVal w As Integer, ByVal h As Integer, ByVal c As Color) As String
        Dim file = TempFile(".png")
        Using bm As New Bitmap(w, h)
            Using g = Graphics.FromImage(bm)
                g.Clear(c)
            End Using
            bm.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub ImageField_LoadsTheBufferFile_SavesItFromItsMenu_AndClears()
        Dim png = NewPng(20, 10, Color.Red)
        Dim saved = TempFile(".BMP")
        Using f As New ScreenForm
            Dim img = f.Add(New AMSImage With {.Size = New Size(120, 80)}, 10, 10)
            f.Show()
            img.amsTextBuffer = png
            Assert.Equal(png, img.amsTextBuffer)
            Assert.Equal(New Size(20, 10), img.Image.Size)

            Dim save = img.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Save to file")
            ModalDialogs.Answer(Sub(dlg) ModalDialogs.FileDialogChoose(dlg, saved), Sub() save.PerformClick())
            Using back As New Bitmap(saved)
                Assert.Equal(New Size(20, 10), back.Size)
                Assert.Equal(Color.Red.ToArgb(), back.GetPixel(5, 5).ToArgb())
            End Using

            img.amsTextBuffer = ""
            Assert.Null(img.Image)
            Assert.Equal("", img.amsTextBuffer)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
        File.Delete(png)
        File.Delete(saved)
    End Sub

    <Fact>
    Public Sub ImageField_WhoseGifFileIsRemoved_ClearsAndStillResizesAndShows()
        Dim gif = TempFile(".gif")
        Using bm As New Bitmap(12, 8)
            bm.Save(gif, Imaging.ImageFormat.Gif)
        End Using
        Using f As New ScreenForm
            Dim img = f.Add(New AMSImage With {.Size = New Size(120, 80)}, 10, 10)
            f.Show()
            img.amsTextBuffer = gif
            Assert.NotNull(img.Image)

            File.Delete(gif)
            img.ReLoadImageIfTimestampChanged()
            Assert.Null(img.Image)
            img.Size = New Size(160, 100)
            img.Visible = False
            img.Visible = True
            Assert.Null(img.Image)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub ImageAcquisition_OpenTakesACopyOfTheChosenPicture_AndClearEmptiesTheField()
        Dim png = NewPng(16, 16, Color.Blue)
        Using f As New ScreenForm
            Dim acq = f.Add(New AMSImageAcquisition With {.Size = New Size(300, 200)}, 10, 10)
            f.Show()
            ModalDialogs.Answer(Sub(dlg) ModalDialogs.FileDialogChoose(dlg, png), Sub() ModalDialogs.Find(Of Button)(acq, "mbtnOpen").PerformClick())
            Dim copy = acq.amsTextBuffer
            Assert.NotEqual(png, copy)
            Assert.True(File.Exists(copy))
            Using back As New Bitmap(copy)
                Assert.Equal(Color.Blue.ToArgb(), back.GetPixel(3, 3).ToArgb())
            End Using
            Assert.True(acq.amsFieldChanged)

            ModalDialogs.Find(Of Button)(acq, "mbtnClear").PerformClick()
            Assert.Equal("", acq.amsTextBuffer)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
        File.Delete(png)
    End Sub

    <Fact>
    Public Sub TextFileField_ShowsTheBufferFile_AndValidates()
        Dim txt = TempFile(".txt")
        File.WriteAllText(txt, "Line one" & vbLf & "Line two")
        Using f As New ScreenForm
            Dim viewer = f.Add(New lanviLio With {.Size = New Size(300, 150)}, 10, 10)
            f.Show()
            viewer.amsTextBuffer = txt
            Dim box = ScreenForm.Descendants(Of RichTextBox)(viewer).Single()
            Assert.Equal("Line one" & vbLf & "Line two", box.Text)
            Assert.False(ModalDialogs.Find(Of Button)(viewer, "cmdOpenFile").Visible)
            Assert.True(CType(viewer, iDraderexBufferControl).draderexValidate())

            viewer.amsTextBuffer = ""
            Assert.Equal("", box.Text)
            Assert.True(ModalDialogs.Find(Of Button)(viewer, "cmdOpenFile").Visible)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
        File.Delete(txt)
    End Sub

End Class
