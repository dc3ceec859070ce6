Imports TelvaRen

''' <summary>
''' The cube viewer's start, cube.exe: the client runs it as cube.exe "file" for a .yac cube (or a
''' .zcd view). It hosts CubeForm as the client's MDI window does: it is the main form the child
''' forms and the error dialog look to, with a main toolbar holding the shared Save, Copy and Print
''' buttons the child forms drive, and the form's own toolbar as a band above it.
''' </summary>
Public Module CubeMain

    Public Function StartCubeForm(ByVal args() As String) As CubeForm
        Dim host As New Form With {.IsMdiContainer = True, .Text = "DRADEREX Cube", .Size = New Size(1000, 700)}
        Draderex.Utils.cUtils.MdiMainForm = host
        TelvaRenMDIChildForm.MdiMainForm = host
        Dim tsMain As New ToolStrip
        TelvaRenMDIChildForm.mtbbMainSave = New ToolStripButton("Save")
        TelvaRenMDIChildForm.mtbbMainCopy = New ToolStripButton("Copy")
        TelvaRenMDIChildForm.mtbbMainPrint = New ToolStripButton("Print")
        tsMain.Items.AddRange(New ToolStripItem() {TelvaRenMDIChildForm.mtbbMainSave, TelvaRenMDIChildForm.mtbbMainCopy, TelvaRenMDIChildForm.mtbbMainPrint})

        Dim frm As New CubeForm With {.MdiParent = host}
        ' The host window is cube.exe's own: File > Exit (or Close) of its cube ends the program,
        ' once the cube's close has done with its parent.
        AddHandler frm.FormClosed, Sub() host.BeginInvoke(New MethodInvoker(AddressOf host.Close))
        AddHandler TelvaRenMDIChildForm.mtbbMainSave.Click, Sub() frm.SaveFile()
        AddHandler TelvaRenMDIChildForm.mtbbMainCopy.Click, Sub() frm.CopyFile()
        AddHandler TelvaRenMDIChildForm.mtbbMainPrint.Click, Sub() frm.PrintFile()
        host.Controls.Add(frm.RebarBandChild)
        host.Controls.Add(tsMain)
        host.Show()
        frm.Show()
        ' CubeForm's OnLoad undocks its toolbar and restores the window; the band goes on top.
        frm.RebarBandChild.Dock = DockStyle.Top
        frm.RebarBandChild.Visible = True
        frm.WindowState = FormWindowState.Maximized
        If args.Length > 0 Then frm.OpenFile(args(0))
        Return frm
    End Function

    <STAThread()> Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Try
            StartCubeForm(args)
        Catch ex As Exception
            ' CubeForm has queued on the main window the error telling why the file could not be
            ' opened; the window's message loop shows it, and the window stays open for another file.
        End Try
        Application.Run(Draderex.Utils.cUtils.MdiMainForm)
    End Sub
End Module
