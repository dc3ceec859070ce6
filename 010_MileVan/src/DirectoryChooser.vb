Imports System.IO
Imports DevExpress.XtraEditors

Public Class DirectoryChooser

    Private mblnProgrammaticNodeSelect As Boolean
    Private mFolderContextMenu As FolderContextMenu
    Private mFolderPathName As String
    Private mOldFolderPathName As String
    ''' <summary>
    ''' Set by OnLoad and never cleared here, so before the control loads a changed path is only
    ''' stored, and after it loads every change rebuilds the tree at once.
    ''' </summary>
    Private mblnLoading As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Property Instructions() As String
        Get
            Return lblInstructions.Text
        End Get
        Set(ByVal Value As String)
            lblInstructions.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the tree's current selection rather than the stored path, so it reflects
    ''' the user's clicks; with nothing selected it returns an empty string.
    ''' </summary>
    Public Property FolderPathName() As String
        Get
            If tvFolders.SelectedNode Is Nothing Then
                Return String.Empty
            Else
                ' Drive nodes carry two-character text such as "C:", so a FullPath of length 2 is
                ' a drive root and needs the backslash to form a usable path such as "C:\".
                If tvFolders.SelectedNode.FullPath.Length = 2 Then
                    ' If selected folder is the root folder, add a backslash to the end
                    Return tvFolders.SelectedNode.FullPath & "\"
                Else
                    Return tvFolders.SelectedNode.FullPath
                End If
            End If
        End Get
        Set(ByVal Value As String)
            ' Setting the same string again does nothing; a different one is normalized, stored
            ' and handed to UpdateSelectedFolder, with the previous value kept for its guard.
            If Not Value.Equals(mFolderPathName) Then
                mOldFolderPathName = mFolderPathName
                If Value.Length = 2 Then
                    mFolderPathName = Value & "\"   ' If selected folder is the root folder, add a backslash to the end
                Else
                    mFolderPathName = Value
                End If
                UpdateSelectedFolder()
            End If
        End Set
    End Property

    Private Sub UpdateSelectedFolder()
        ' Before load, mblnLoading is False, so a changed path returns here and the rebuild waits
        ' for OnLoad; once loaded, this condition is always False and every call rebuilds.
        If (mOldFolderPathName <> mFolderPathName) And Not mblnLoading Then
            Return
        End If
        Dim curOld As Cursor
        Try
            ' We don't want to raise the AfterSelect() event when we do the dynamic tree search because we catch
            ' AfterSelect when the user clicks on a node.
            mblnProgrammaticNodeSelect = True

            curOld = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            tvFolders.BeginUpdate()
            ' Every rebuild discards the whole tree and starts again from the drive list, so
            ' branches the user had opened are lost.
            tvFolders.Nodes.Clear()
            Dim strData As String
            strData = mFolderPathName
            Dim strFolderFolders As String()
            If strData <> String.Empty Then    ' If there is folder data, find it
                txtFolder.Text = strData
                ' For example, "C:\Data\Logs" becomes {"C:", "Data", "Logs"}; an empty path leaves
                ' the array Nothing, so only the drives are listed.
                strFolderFolders = FolderToFolders(strData)
            End If
            Dim strDrives As String() = Directory.GetLogicalDrives()
            For Each strDrive As String In strDrives
                Dim strDriveName As String = strDrive.ToUpper
                If strDriveName <> "A:\" Then
                    ' Only the first two characters, such as "C:", become the node text, so
                    ' FullPath joins nodes with the tree's backslash separator into paths like
                    ' "C:\Data".
                    Dim node As TreeNode = tvFolders.Nodes.Add(strDriveName.Substring(0, 2))
                    node.ImageIndex = 1
                    If Not strFolderFolders Is Nothing Then
                        ' Only the drive matching the first path component is expanded,
                        ' case-insensitively; the others stay childless until selected.
                        If String.Equals(node.Text, strFolderFolders(0), StringComparison.OrdinalIgnoreCase) Then
                            ExpandFolderOneLevel(node, strDriveName, strFolderFolders, 0)
                        End If
                    End If
                End If
            Next
            ' One menu serves every rebuild; disposing it would also dispose tvFolders.
            If mFolderContextMenu Is Nothing Then mFolderContextMenu = New FolderContextMenu(tvFolders)
            tvFolders.ContextMenu = mFolderContextMenu
        Catch ex As Exception
            ' A failure during the rebuild is shown rather than rethrown, and the Finally block
            ' still ends the update, restores the cursor and clears the flag.
            XtraMessageBox.Show(ex.ToString, "Folder Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            tvFolders.EndUpdate()
            Cursor.Current = curOld
            mblnProgrammaticNodeSelect = False
        End Try
    End Sub

    ''' <summary>
    ''' Walks the Parent chain from the folder up to its root, collecting each Name, then reverses
    ''' the list so the drive comes first; any exception yields Nothing, just as empty input does.
    ''' </summary>
    Private Function FolderToFolders(ByVal strFolder As String) As String()
        Dim ret As String() = Nothing
        If strFolder = String.Empty Then Return Nothing
        Try
            Dim strFolders As String()
            Dim intIdx As Integer = -1
            Dim dirInfo As New DirectoryInfo(strFolder)
            Do While Not dirInfo Is Nothing
                intIdx += 1
                ReDim Preserve strFolders(intIdx)
                strFolders(intIdx) = dirInfo.Name
                dirInfo = dirInfo.Parent
            Loop
            ' The root's Name keeps its trailing backslash ("C:\"), so it is cut to two characters
            ' to match the drive node text.
            strFolders(intIdx) = strFolders(intIdx).Substring(0, 2)
            System.Array.Reverse(strFolders)
            ret = strFolders
        Catch ex As Exception

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' With intIdx of -1 it only adds strDirectory's immediate subfolders under node; otherwise
    ''' intIdx is node's position in strFolderFolders, and it also recurses into the child named by
    ''' the next component.
    ''' </summary>
    Private Sub ExpandFolderOneLevel(ByVal node As TreeNode, ByVal strDirectory As String, ByVal strFolderFolders As String(), ByVal intIdx As Integer)
        Dim blnInFolderPath As Boolean
        If intIdx <> -1 Then
            ' At the last component, selecting the node raises AfterSelect, which finds it
            ' childless and fills and expands it. For {"C:","Data","Logs"}: the call at 0 fills
            ' C:\, the call at 1 fills C:\Data, and the call at 2 selects Logs.
            If intIdx + 1 >= strFolderFolders.Length Then
                tvFolders.SelectedNode = node
                Return
            Else
                If String.Equals(node.Text, strFolderFolders(intIdx), StringComparison.OrdinalIgnoreCase) Then
                    blnInFolderPath = True
                End If
            End If
        End If
        Dim nodes As TreeNodeCollection = node.Nodes

        Try
            Dim dirInfo As New DirectoryInfo(strDirectory)
            ' If reading a folder fails, a message is shown and that node keeps no children;
            ' failures deeper in the recursion are caught by that level's call, so the siblings
            ' still appear.
            Dim info As DirectoryInfo() = dirInfo.GetDirectories
            For Each dirInfo In info
                Dim nodeChild As TreeNode = nodes.Add(dirInfo.Name)
                nodeChild.ImageIndex = 1
                If blnInFolderPath Then
                    If String.Equals(dirInfo.Name, strFolderFolders(intIdx + 1), StringComparison.OrdinalIgnoreCase) Then
                        ExpandFolderOneLevel(nodeChild, Path.Combine(strDirectory, dirInfo.Name), strFolderFolders, intIdx + 1)
                    End If
                End If
            Next
        Catch ex As Exception
            XtraMessageBox.Show("Failed to expand directory tree.  " & ex.ToString, "Directory Tree Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub tvFolders_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvFolders.BeforeSelect
        ' Together with the colouring in AfterSelect, this returns the outgoing node to black on
        ' white before the new one is drawn white on blue.
        Dim nodeOld As TreeNode = tvFolders.SelectedNode
        If nodeOld Is Nothing Then
        Else
            With nodeOld
                .ForeColor = Color.Black
                .BackColor = Color.White
            End With
        End If
    End Sub

    Private Sub tvFolders_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFolders.AfterSelect
        NewFolderButton.Enabled = True
        Try
            ' Programmatic selections happen inside UpdateSelectedFolder, which already called
            ' BeginUpdate and set the wait cursor, so BeginUpdate/EndUpdate are paired here only
            ' for user clicks.
            If Not mblnProgrammaticNodeSelect Then
                Cursor.Current = Cursors.WaitCursor
                tvFolders.BeginUpdate()
            End If
            Dim node As TreeNode = tvFolders.SelectedNode
            With node
                .ForeColor = Color.White
                .BackColor = Color.Blue
                If node.FullPath.Length = 2 Then
                    txtFolder.Text = node.FullPath & "\"
                Else
                    txtFolder.Text = node.FullPath
                End If

                Dim nodes As TreeNodeCollection = .Nodes
                ' Children load lazily on the first selection of a childless node; a folder that
                ' really is empty is enumerated again each time it is selected.
                If nodes.Count = 0 Then
                    Dim strDirectory As String
                    If node.FullPath.Length = 2 Then
                        strDirectory = node.FullPath & "\"
                    Else
                        strDirectory = node.FullPath
                    End If
                    ExpandFolderOneLevel(node, strDirectory, Nothing, -1)
                    If Not node.IsExpanded Then node.Expand()
                End If
            End With
        Catch ex As Exception
            If Not mblnProgrammaticNodeSelect Then   'One of the selects must set the cursor to default when it is done
                Cursor.Current = Cursors.Default
            End If
            XtraMessageBox.Show("Selection failed.  " & ex.ToString, "Directory Tree Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Finally
            If Not mblnProgrammaticNodeSelect Then   'One of the selects must set the cursor to default when it is done
                tvFolders.EndUpdate()
                If Not Cursor.Current.Equals(Cursors.Default) Then
                    Cursor.Current = Cursors.Default
                End If
            End If

        End Try
    End Sub

    Private Sub NewFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewFolderButton.Click
        ' mFolderContextMenu is created by UpdateSelectedFolder, which OnLoad runs, so this relies
        ' on the control having loaded.
        mFolderContextMenu.CreateNewFolder(String.Empty)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The flag must be set before the call so the guard lets the first build through;
        ' MyBase.OnLoad then raises Load with the tree already filled.
        mblnLoading = True
        UpdateSelectedFolder()
        MyBase.OnLoad(e)
    End Sub
End Class
