' Captures a rectangle of the screen into PictureBox1 and lets the user print it, copy it to the
' clipboard, or save it as an image file, either under a chosen name or under an auto-numbered
' one. Making the form visible triggers the capture from PrintRectangle and the printer check, so
' callers set PrintRectangle before showing it. The toolbar handler dispatches on each button's
' Tag string. Printer settings and save dialogs live in fields and survive between showings,
' because a user close only hides the form. Printing builds a PrintDocument whose PrintPage
' handler scales the captured image into the page margins.
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports Draderex.Utils
Imports DevExpress.XtraEditors

Public Class PrintScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The chosen filter only labels the dialog; ImageFormatForFile picks the encoder from the
    ''' extension of the typed name, so a name under "All Files" with an unknown extension is saved
    ''' as PNG.
    ''' </summary>
    Private Const ImageFilter As String = "Image File (*.JPG)|*.JPG|Image File (*.BMP)|*.BMP|Image File (*.GIF)|*.GIF|Image File (*.PNG)|*.PNG|Image File (*.BMP)|*.BMP|All Files (*.*)|*.*"


    ''' <summary>
    ''' Created fresh for each Select Area click and disposed as soon as its dialog returns; only
    ''' its SelectedArea is kept.
    ''' </summary>
    Private frmGetArea As PrintScreenGetArea
    Private frmPrintDialog As PrintDialog
    ''' <summary>
    ''' Kept across showings so a Print Setup choice persists; set back to Nothing when the printer
    ''' check in GetImageAndSetupPrinter throws, which forces new settings on the next showing.
    ''' </summary>
    Private PrinterSettings As PrinterSettings


#Region " Private Properties "
    ''' <summary>
    ''' Declared WithEvents so p_PrintPage receives PrintPage; it holds a document only while
    ''' PrintTheImage runs.
    ''' </summary>
    Private WithEvents PrintDoc As Printing.PrintDocument
    ''' <summary>
    ''' Screen coordinates of the area GetImageFromScreen copies; a zero width or height leaves the
    ''' picture box empty.
    ''' </summary>
    Property PrintRectangle As Rectangle

#End Region

    ''' <summary>
    ''' Each save dialog is created on first use and then kept, so a later save reopens with the
    ''' last folder and name the user chose.
    ''' </summary>
    Dim frmFileSaveAsDlg As SaveFileDialog
    Dim frmFileSaveAsNumbDlg As SaveFileDialog

    ''' <summary>
    ''' The image is disposed for every close reason, but a user close is cancelled and turned into
    ''' a hide, so the same instance and its fields are reused and the next showing captures a new
    ''' image.
    ''' </summary>
    Private Sub PrintPreview_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = Nothing

        'Hide screen instead of doing the real closing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Any exception not caught inside a case falls through to the outer handler; a Tag matching no
    ''' case does nothing.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Try
            Dim SaveFileAs As String
            Dim SaveButton As ToolBarButton
            SaveButton = e.Button
            SaveFileAs = CStr(e.Button.Tag)
            Select Case SaveFileAs
                Case "Print"
                    'print using printer settings

                    If PictureBox1.Image IsNot Nothing Then
                        ' PrintTheImage reports its own errors, so the form hides even when
                        ' printing failed.
                        PrintTheImage()
                        Me.Hide()
                    End If

                Case "Print Setup"
                    'show dialog box
                    frmPrintDialog = New PrintDialog
                    ' Reuses the stored settings if still valid; otherwise fresh settings get
                    ' orientation and margins worked out from the current image.
                    If PrinterSettings IsNot Nothing AndAlso PrinterSettings.IsValid Then
                        frmPrintDialog.PrinterSettings = PrinterSettings
                    Else
                        'printer settings not yet set, give the dialog a new one
                        frmPrintDialog.PrinterSettings = New Printing.PrinterSettings
                        SetPrintingDefaults(frmPrintDialog.PrinterSettings)
                    End If
                    If frmPrintDialog.ShowDialog(Me) = DialogResult.OK Then
                        ' Only OK stores the dialog's settings; Cancel keeps the earlier ones.
                        PrinterSettings = frmPrintDialog.PrinterSettings
                        UpdateTitleBarWithPrinterName()
                    End If
                    frmPrintDialog = Nothing

                Case "To Clipboard"
                    If PictureBox1.Image IsNot Nothing Then
                        ' Place the image into the clipboard in bitmap format
                        Clipboard.SetImage(PictureBox1.Image)
                        ' Hide the form
                        Me.Hide()
                    End If

                Case "Select Area"
                    frmGetArea = New PrintScreenGetArea

                    'move screen down so it is not in the way when we get the image
                    Dim savedArea As Rectangle = Me.Bounds
                    ' Shifting the form 5000 pixels down moves it off the visible screen so it
                    ' does not appear in the capture; the saved bounds are put back afterwards.
                    Me.Top += 5000
                    'Show the area
                    frmGetArea.ShowDialog()
                    PrintRectangle = frmGetArea.SelectedArea
                    frmGetArea.Close()
                    frmGetArea.Dispose()
                    frmGetArea = Nothing

                    ' Called directly because the form is already visible, so VisibleChanged will
                    ' not fire to recapture with the new rectangle.
                    GetImageAndSetupPrinter()

                    'Restore the previous area
                    Me.Bounds = savedArea

                Case "Save As"
                    If PictureBox1.Image IsNot Nothing Then
                        If frmFileSaveAsDlg Is Nothing Then
                            frmFileSaveAsDlg = New SaveFileDialog()

                            frmFileSaveAsDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                            frmFileSaveAsDlg.FileName = "ScreenCapture"
                            frmFileSaveAsDlg.DefaultExt = "jpg"
                            frmFileSaveAsDlg.Filter = ImageFilter
                            frmFileSaveAsDlg.FilterIndex = 0
                            frmFileSaveAsDlg.OverwritePrompt = True
                            frmFileSaveAsDlg.AddExtension = True
                            frmFileSaveAsDlg.CheckPathExists = True
                            frmFileSaveAsDlg.ValidateNames = True
                        End If

                        ' The dialog is shown again after a failed save so the user can pick
                        ' another name; the loop ends on a successful save, which hides the form,
                        ' or on Cancel.
                        While True
                            If frmFileSaveAsDlg.ShowDialog() = DialogResult.OK Then
                                Try
                                    'Saving an image on disk does not like the file already existing there
                                    If File.Exists(frmFileSaveAsDlg.FileName) Then
                                        File.Delete(frmFileSaveAsDlg.FileName)
                                    End If
                                    PictureBox1.Image.Save(frmFileSaveAsDlg.FileName, ImageFormatForFile(frmFileSaveAsDlg.FileName))
                                    Me.Hide()
                                    Exit While
                                Catch ex As Exception
                                    Dim sMessage As String
                                    sMessage = "Could not save the image. The specific error is" & vbCrLf & ex.Message
                                    XtraMessageBox.Show(Me, sMessage, "Error while saving image", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                End Try
                            Else
                                Exit While
                            End If
                        End While
                    End If

                Case "Save Numbered"
                    If PictureBox1.Image IsNot Nothing Then
                        ' A separate dialog keeps the numbered sequence apart from the name used
                        ' by plain Save As.
                        If frmFileSaveAsNumbDlg Is Nothing Then
                            frmFileSaveAsNumbDlg = New SaveFileDialog()

                            frmFileSaveAsNumbDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                            frmFileSaveAsNumbDlg.FileName = "ScreenCapture"
                            frmFileSaveAsNumbDlg.DefaultExt = "jpg"
                            frmFileSaveAsNumbDlg.Filter = ImageFilter
                            frmFileSaveAsNumbDlg.FilterIndex = 0
                            frmFileSaveAsNumbDlg.OverwritePrompt = True
                            frmFileSaveAsNumbDlg.AddExtension = True
                            frmFileSaveAsNumbDlg.CheckPathExists = True
                            frmFileSaveAsNumbDlg.ValidateNames = True
                        End If

                        While True
                            ' Remembered so that Cancel puts back the name without the increment,
                            ' and the next click proposes the same number again.
                            Dim prevFileName As String = frmFileSaveAsNumbDlg.FileName
                            ' First use: "ScreenCapture" has no digits and no directory, so the
                            ' proposal is "ScreenCapture_0001"; after saving
                            ' "C:\Pics\ScreenCapture_0001.jpg" the next proposal is
                            ' "C:\Pics\ScreenCapture_0002.jpg".
                            frmFileSaveAsNumbDlg.FileName = IncrementFileNameNumber(frmFileSaveAsNumbDlg.FileName)
                            If frmFileSaveAsNumbDlg.ShowDialog() = DialogResult.OK Then
                                Try
                                    'Saving an image on disk does not like the file already existing there
                                    If File.Exists(frmFileSaveAsNumbDlg.FileName) Then
                                        File.Delete(frmFileSaveAsNumbDlg.FileName)
                                    End If
                                    PictureBox1.Image.Save(frmFileSaveAsNumbDlg.FileName, ImageFormatForFile(frmFileSaveAsNumbDlg.FileName))
                                    Me.Hide()
                                    Exit While
                                Catch ex As Exception
                                    Dim sMessage As String
                                    sMessage = "Could not save the image. The specific error is" & vbCrLf & ex.Message
                                    XtraMessageBox.Show(Me, sMessage, "Error while saving image", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                End Try
                            Else
                                frmFileSaveAsNumbDlg.FileName = prevFileName
                                Exit While
                            End If
                        End While
                    End If
            End Select
        Catch exALL As Exception
            ' Errors from any case end up here, including clipboard, area selection and a
            ' numbering overflow.
            GarreFenDlg.ShowError("An error occurred in PrintScreen:Toolbar1_ButtonClick", exALL)
        End Try
    End Sub

    ''' <summary>
    ''' Increments the run of digits at the end of the base name and keeps its width: "shot12.png"
    ''' gives "shot13.png" and "img007" gives "img008". When the increment needs more digits, as
    ''' with "shot99.png" (100 cut to "00"), the old digits are kept and the name comes back
    ''' unchanged.
    ''' </summary>
    Private Function IncrementFileNameNumber(FileName As String) As String
        Dim DirectoryPortion As String = System.IO.Path.GetDirectoryName(FileName)
        Dim FileNameWithoutNumber As String = System.IO.Path.GetFileNameWithoutExtension(FileName)
        Dim ExtensionPortion As String = System.IO.Path.GetExtension(FileName)

        Dim Chartoadd As Char
        Dim PortionToAdd As String = ""

        'seek backwards while digits
        For idx As Integer = FileNameWithoutNumber.Length - 1 To 0 Step -1
            Chartoadd = CChar(FileNameWithoutNumber.Substring(idx, 1))
            ' Only the characters 0 to 9 count as digits, compared as characters, so the scan
            ' stops at the first other character from the right.
            If Chartoadd >= "0" AndAlso Chartoadd <= "9" Then
                PortionToAdd = Chartoadd & PortionToAdd
            Else
                Exit For
            End If
        Next
        Dim intportiontoadd As Int32
        ' With no trailing digits, a separator is added unless the name already ends in "_" or
        ' "-", and numbering starts from "0000", giving for example "capture-0001".
        If PortionToAdd.Length = 0 Then
            'using this naming convention as file name.0000.ext  will result in file.0000.ext
            'adding only a "." will result in file.ext   file..ext  won't save
            If Not (FileNameWithoutNumber.EndsWith("_") OrElse FileNameWithoutNumber.EndsWith("-")) Then
                FileNameWithoutNumber &= "_"
            End If
            intportiontoadd = 0
            PortionToAdd = "0000"
        Else
            ' Strips the digit run off the base. CInt throws OverflowException when the run is too
            ' large for Int32, and the toolbar handler catches it.
            FileNameWithoutNumber = FileNameWithoutNumber.Substring(0, FileNameWithoutNumber.Length - PortionToAdd.Length)
            intportiontoadd = CInt(PortionToAdd)
        End If

        intportiontoadd += 1
        Dim PriorPortionToAdd As String = PortionToAdd
        ' Left-padding with zeros and taking the old width keeps leading zeros, so "0009" becomes
        ' "0010".
        PortionToAdd = Strings.Right("0000000000000000000000000000" & intportiontoadd.ToString, PortionToAdd.Length)
        If CInt(PortionToAdd) = 0 Then PortionToAdd = PriorPortionToAdd

        Dim ReturnFileName As String = ""
        ' A bare name with no directory yields a bare result, as on the first numbered save.
        If DirectoryPortion.Length > 0 Then
            ReturnFileName = DirectoryPortion & "\"
        End If
        ReturnFileName &= FileNameWithoutNumber & PortionToAdd
        If ExtensionPortion.Length > 0 Then
            ReturnFileName &= ExtensionPortion
        End If

        Return ReturnFileName

    End Function

    Private Function ImageFormatForFile(FileName As String) As System.Drawing.Imaging.ImageFormat
        ' The comparison ignores case; any other extension, or none, is saved as PNG.
        Select Case System.IO.Path.GetExtension(FileName).ToUpperInvariant()
            Case ".JPG", ".JPEG"
                Return System.Drawing.Imaging.ImageFormat.Jpeg
            Case ".BMP"
                Return System.Drawing.Imaging.ImageFormat.Bmp
            Case ".GIF"
                Return System.Drawing.Imaging.ImageFormat.Gif
            Case Else
                Return System.Drawing.Imaging.ImageFormat.Png
        End Select
    End Function


#Region " PrintPreview Form Events "
    Private Sub PrintScreen_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Showing the form is what triggers a capture; hiding it also raises this event, but then
    ''' Visible is False and nothing happens.
    ''' </summary>
    Private Sub PrintPreview_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Me.Visible Then
            GetImageAndSetupPrinter()
        End If

    End Sub

#End Region

#Region " Private methods "

    ''' <summary>
    ''' The capture comes first because SetPrintingDefaults reads the new image's width and height
    ''' to choose the orientation.
    ''' </summary>
    Private Sub GetImageAndSetupPrinter()
        GetImageFromScreen()

        Try
            ' Settings are built only when missing or invalid, so the orientation picked from the
            ' first capture stays for later captures until Print Setup changes it.
            If PrinterSettings Is Nothing OrElse Not PrinterSettings.IsValid Then
                PrinterSettings = New PrinterSettings
                SetPrintingDefaults(PrinterSettings)
                UpdateTitleBarWithPrinterName()
            End If

            'default printer is not set error message is near the end.
            'deal with that now so printer initialization procedures working?
            If PrinterSettings.PrinterName.ToUpper.Contains("DEFAULT PRINTER IS NOT SET") Then
                Dim sMessage As String = "Your workstation has printers defined but none is set as the default printer.  You can't print unless a default printer has been selected in Windows settings. This problem seems to occur with terminal server sessions. You may need help from your computer guy."
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, sMessage, "Please select a default printer in Windows settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Throw New Exception("Catch me!")
            End If

            ' The print buttons are enabled only on this path; once the catch disables them they
            ' stay off until a later call gets here.
            If PrinterSettings IsNot Nothing AndAlso PrinterSettings.IsValid Then
                tbbPrint.Enabled = True
                tbbPrintSetup.Enabled = True
            End If
        Catch exAll As Exception
            'exceptions have all been seen only on invalid printers
            'makes sense if printer setup is messed up on client's machine
            PrinterSettings = Nothing
            tbbPrint.Enabled = False
            tbbPrintSetup.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' PageSettings values are in hundredths of an inch, so the starting margin of 25 is a quarter
    ''' inch. The largest of the four unprintable edges replaces it if bigger, and that one value is
    ''' applied to all sides. Example: paper 850 wide with printable area Left 18 and Right 832
    ''' gives edges of 18, so the margin stays 25; a Left of 30 would make every margin 30.
    ''' </summary>
    Private Sub SetPrintingDefaults(PrinterSettings As PrinterSettings)
        'if the image is bigger in the horizontal, they want to rotate?  set lanscape printing as true
        If PictureBox1.Image.Width > PictureBox1.Image.Height Then PrinterSettings.DefaultPageSettings.Landscape = True

        'set the margin equally to at least 1/4 inch based on the narrowest unprintable area
        'but have to find the widest unprintable area
        Dim margin As Single = 25
        If PrinterSettings.DefaultPageSettings.PrintableArea.Top > margin Then margin = PrinterSettings.DefaultPageSettings.PrintableArea.Top
        Dim var As Single = PrinterSettings.DefaultPageSettings.PaperSize.Width - PrinterSettings.DefaultPageSettings.PrintableArea.Right
        If var > margin Then margin = var
        If PrinterSettings.DefaultPageSettings.PrintableArea.Left > margin Then margin = PrinterSettings.DefaultPageSettings.PrintableArea.Left
        var = PrinterSettings.DefaultPageSettings.PaperSize.Height - PrinterSettings.DefaultPageSettings.PrintableArea.Bottom
        If var > margin Then margin = var

        PrinterSettings.DefaultPageSettings.Margins.Bottom = CInt(margin)
        PrinterSettings.DefaultPageSettings.Margins.Top = CInt(margin)
        PrinterSettings.DefaultPageSettings.Margins.Left = CInt(margin)
        PrinterSettings.DefaultPageSettings.Margins.Right = CInt(margin)
    End Sub

    ''' <summary>
    ''' Shows the selected printer's name in the caption, or a no-printer note when the settings are
    ''' missing or invalid.
    ''' </summary>
    Private Sub UpdateTitleBarWithPrinterName()
        'take the given name of the printer and put it on our screen
        If PrinterSettings IsNot Nothing AndAlso PrinterSettings.IsValid Then
            Me.Text = "Print Preview  (" & PrinterSettings.PrinterName & ")"
        Else
            Me.Text = "Print Preview (No printer Selected)"
        End If
    End Sub

    Private Sub GetImageFromScreen()
        'grabs the image of the screen at the given location passed in print preview
        Try
            ' The previous bitmap is disposed before it is replaced, so repeated captures do not
            ' pile up undisposed images.
            If PictureBox1.Image IsNot Nothing Then
                PictureBox1.Image.Dispose()
                PictureBox1.Image = Nothing
            End If

            If PrintRectangle.Width = 0 OrElse PrintRectangle.Height = 0 Then Exit Sub
            ' If everything is cool draw the bitmap

            Dim bm As New Bitmap(PrintRectangle.Width, PrintRectangle.Height)
            Try
                Using g As Graphics = Graphics.FromImage(bm)
                    ' Copies a screen area of the bitmap's size, starting at PrintRectangle's
                    ' top-left corner, into the bitmap at (0,0).
                    g.CopyFromScreen(PrintRectangle.Left, PrintRectangle.Top, 0, 0,
                                     bm.Size, System.Drawing.CopyPixelOperation.SourceCopy)
                End Using
            Catch
                ' On a failed copy the half-made bitmap is disposed and the error rethrown to the
                ' outer catch, leaving the picture box empty so print, save and clipboard do
                ' nothing.
                bm.Dispose()
                Throw
            End Try
            PictureBox1.Image = bm

        Catch exAll As Exception
            GarreFenDlg.ShowError("An error occurred in PrintScreen:GetImageFromScreen", exAll)
        End Try
    End Sub

    ''' <summary>
    ''' A new PrintDocument with the stored settings is made for each print. Print raises PrintPage,
    ''' handled by p_PrintPage, before it returns. OriginAtMargins puts the drawing origin at the
    ''' top-left margin corner. Finally disposes the document even when printing throws.
    ''' </summary>
    Private Sub PrintTheImage()
        Try
            'print
            PrintDoc = New Printing.PrintDocument
            PrintDoc.PrinterSettings = PrinterSettings
            PrintDoc.DocumentName = "Screen Capture"
            PrintDoc.OriginAtMargins = True
            PrintDoc.Print()

        Catch exAll As Exception
            ReportError(exAll)

        Finally
            PrintDoc.Dispose()
            PrintDoc = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Scales the image to the largest size that fits inside MarginBounds while keeping its aspect
    ''' ratio, then centres it along the axis with space left over. Only one page is printed.
    ''' </summary>
    Private Sub p_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            'Copy the picture box to the printer device context

            'Determine the largest size allowable for the picture to insure
            'that print does not go outside the left and right margins
            Dim sngTop As Single = 0
            Dim sngLeft As Single = 0
            Dim ImageHeight As Single
            Dim ImageWidth As Single
            Dim PageRatio As Single
            Dim ImageRatio As Single
            Dim MarginWidth As Single
            Dim MarginHeight As Single

            Try
                Dim img As Image = PictureBox1.Image
                MarginWidth = e.MarginBounds.Width
                MarginHeight = e.MarginBounds.Height

                ' Landscape example: margin bounds 1050 by 800 and image 1920 by 1080 give
                ' PageRatio 1.3125 and ImageRatio 1.778. The image is the wider shape, so its
                ' width becomes 1050, its height about 590.6, and sngTop about 104.7.
                If e.PageSettings.Landscape = True Then
                    PageRatio = MarginWidth / MarginHeight
                    ImageRatio = CSng(img.Width / img.Height)
                    If PageRatio > ImageRatio Then
                        ImageHeight = MarginHeight
                        ImageWidth = MarginHeight * ImageRatio
                        sngLeft = (MarginWidth - ImageWidth) / 2.0F
                    Else
                        ImageWidth = MarginWidth
                        ImageHeight = MarginWidth / ImageRatio
                        sngTop = (MarginHeight - ImageHeight) / 2.0F
                    End If
                Else
                    ' Portrait compares height-over-width ratios, which is why the test is
                    ' reversed. Example: bounds 800 by 1050 and image 600 by 1000 give 1.3125
                    ' against 1.667, so the height fills 1050, the width becomes 630, and sngLeft
                    ' is 85.
                    PageRatio = MarginHeight / MarginWidth
                    ImageRatio = CSng(img.Height / img.Width)
                    If PageRatio < ImageRatio Then
                        ImageHeight = MarginHeight
                        ImageWidth = MarginHeight / ImageRatio
                        sngLeft = (MarginWidth - ImageWidth) / 2.0F
                    Else
                        ImageWidth = MarginWidth
                        ImageHeight = MarginWidth * ImageRatio
                        sngTop = (MarginHeight - ImageHeight) / 2.0F
                    End If
                End If
                ' Because of OriginAtMargins, sngLeft and sngTop are offsets inside the margin
                ' area, not from the paper edge.
                e.Graphics.DrawImage(img, sngLeft, sngTop, ImageWidth, ImageHeight)
            Catch exAll As Exception
                ' Errors while drawing are reported here, so they do not reach the Print call in
                ' PrintTheImage.
                ReportError(exAll)
            End Try
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The user sees the heading text followed by Ex.Message, while the full Ex.ToString with its
    ''' stack trace goes to GarreFenDlg.ErrorToServerOnly.
    ''' </summary>
    Private Sub ReportError(Ex As Exception)
        Dim sMessage As String = "The DRADEREX Client received an error while trying to print the screen image." & vbCrLf & "The Microsoft runtime system reports the error as follows:"
        XtraMessageBox.Show(Me, sMessage & Ex.Message, "Error while printing", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        GarreFenDlg.ErrorToServerOnly(sMessage & Ex.ToString)
    End Sub

#End Region

End Class
