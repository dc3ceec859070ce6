Imports System.Threading

''' <summary>
''' Plays the client's main window (028 mdiMain) for the viewer windows it opens on File > Open: the
''' MDI parent the child forms dock in, the fonts and the icon size. The viewers are made and opened
''' as mdiMain does (New, FileName, OpenFile). Also plays the user at the modal dialogs a viewer
''' shows, and reports any error dialog a step left open.
''' </summary>
Friend NotInheritable Class ViewerHost

    Friend Shared ReadOnly Main As Form
    Friend Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "Viewers.Tests-" & Guid.NewGuid().ToString("N"))

    Shared Sub New()
        Directory.CreateDirectory(Folder)
        GarreFenDlg.StartErrorLogging()
        Main = New Form With {.IsMdiContainer = True, .Text = "DRADEREX", .Size = New Size(1000, 760), .ShowInTaskbar = False}
        Main.Show()
        cUtils.MdiMainForm = Main
        TelvaRenMDIChildForm.MdiMainForm = Main
        If Common.FontInfoList.Count = 0 Then Common.BuildFonts()
        ' As mdiMain's ChangeFontSize: the icons follow the menu font's height.
        cUtils.IconHeight = CInt(Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL.GetHeight)
    End Sub

    Friend Shared Function NewFile(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 30000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function

    ''' <summary>
    ''' Plays the user at the next window that passes the test: once it is up, the user's part runs
    ''' on it. Call before the step that shows it.
    ''' </summary>
    Friend Shared Sub Answer(ByVal isIt As Func(Of Form, Boolean), ByVal user As Action(Of Form))
        Dim ticks As Integer
        Dim t As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ticks += 1
                               Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Visible AndAlso isIt(o))
                               If f Is Nothing AndAlso ticks < 300 Then Return
                               t.Stop()
                               t.Dispose()
                               If f IsNot Nothing Then user(f)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>At a file dialog: types the full name into the name box and presses Save (or Open);
    ''' what comes next is readied first.</summary>
    Friend Shared Sub AnswerFileDialog(ByVal fileName As String, Optional ByVal thenAnswer As Action = Nothing)
        Answer(Function(f) TypeOf f.AcceptButton Is Button AndAlso (f.Text.StartsWith("Save") OrElse f.Text.StartsWith("Open")),
               Sub(f)
                   Dim nameBox As ComboBox = AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   nameBox.Text = fileName
                   If thenAnswer IsNot Nothing Then thenAnswer()
                   f.AcceptButton.PerformClick()
               End Sub)
    End Sub

    ''' <summary>At a window with this title: presses the button (the first one if no text is given);
    ''' what comes next is readied first.</summary>
    Friend Shared Sub AnswerMessage(ByVal title As String, Optional ByVal thenAnswer As Action = Nothing, Optional ByVal button As String = Nothing)
        Answer(Function(f) f.Text = title,
               Sub(f)
                   If thenAnswer IsNot Nothing Then thenAnswer()
                   AllControls(f).OfType(Of Button).First(Function(b) button Is Nothing OrElse b.Text = button).PerformClick()
               End Sub)
    End Sub

    Friend Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(AllControls(c))
        Next
        Return found
    End Function

    ''' <summary>Raises a control's own event the way the window system does, through its On... method.</summary>
    Friend Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        c.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing,
                              New Type() {e.GetType()}, Nothing).Invoke(c, New Object() {e})
    End Sub

    Friend Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Closes a viewer window (which disposes it with its merged context menu).</summary>
    Friend Shared Sub CloseWindow(ByVal viewer As Form)
        viewer.Close()
    End Sub

    ''' <summary>Fails with the texts of the error dialogs a step left open, which are closed.</summary>
    Friend Shared Sub NoErrorDialogs()
        Application.DoEvents()
        Dim dialogs = Application.OpenForms.OfType(Of GarreFenFrm)().ToList()
        Dim texts As String = String.Join(Environment.NewLine, dialogs.Select(Function(d) d.ErrString & " " & If(d.ErrObject Is Nothing, "", d.ErrObject.ToString())))
        For Each d In dialogs
            d.Close()
        Next
        Assert.True(texts = "", texts)
    End Sub
End Class
