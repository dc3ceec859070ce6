' Stand-in for Windows Explorer (explorer.exe, outside code): "Explorer.EXE [folder]" shows a window
' listing that folder's sub-folders and files (name, size, date modified); a double-click on a
' sub-folder, or Enter, opens it, Backspace goes up a level. With no folder, or a path that is no
' folder of this machine, it shows the user's Documents folder, as Explorer does when it is given
' none. Windows paths (backslashes) are read as this machine's.
Module Program

    Sub Main(ByVal args As String())
        Dim folder As String = If(args.Length > 0, args(0).Trim().Trim(""""c).Replace("\"c, "/"c), "")
        If folder.Length = 0 OrElse Not Directory.Exists(folder) Then
            folder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        Application.EnableVisualStyles()
        Application.Run(New FolderWindow(Path.GetFullPath(folder)))
    End Sub

End Module

''' <summary>The folder window: the folder's path as its title, its entries in a details list.</summary>
Public Class FolderWindow
    Inherits Form

    Private ReadOnly lvwFolder As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False}

    Public Sub New(ByVal folder As String)
        Size = New Size(640, 420)
        lvwFolder.Columns.Add("Name", 300)
        lvwFolder.Columns.Add("Size", 100, HorizontalAlignment.Right)
        lvwFolder.Columns.Add("Date modified", 200)
        Controls.Add(lvwFolder)
        AddHandler lvwFolder.DoubleClick, Sub() OpenSelected()
        AddHandler lvwFolder.KeyDown, AddressOf FolderKeyDown
        ShowFolder(folder)
    End Sub

    Public ReadOnly Property Folder As String

    Public Sub ShowFolder(ByVal newFolder As String)
        _Folder = newFolder
        Text = newFolder
        lvwFolder.BeginUpdate()
        lvwFolder.Items.Clear()
        For Each subFolder In New DirectoryInfo(newFolder).GetDirectories().OrderBy(Function(d) d.Name, StringComparer.OrdinalIgnoreCase)
            lvwFolder.Items.Add(New ListViewItem({subFolder.Name, "", subFolder.LastWriteTime.ToString("g")}) With {.Tag = subFolder.FullName})
        Next
        For Each file In New DirectoryInfo(newFolder).GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase)
            lvwFolder.Items.Add(New ListViewItem({file.Name, Math.Ceiling(file.Length / 1024.0).ToString("N0") & " KB", file.LastWriteTime.ToString("g")}))
        Next
        lvwFolder.EndUpdate()
    End Sub

    Private Sub OpenSelected()
        If lvwFolder.SelectedItems.Count = 1 AndAlso lvwFolder.SelectedItems(0).Tag IsNot Nothing Then
            ShowFolder(CStr(lvwFolder.SelectedItems(0).Tag))
        End If
    End Sub

    Private Sub FolderKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            OpenSelected()
        ElseIf e.KeyCode = Keys.Back AndAlso Directory.GetParent(Folder) IsNot Nothing Then
            ShowFolder(Directory.GetParent(Folder).FullName)
        End If
    End Sub

End Class
