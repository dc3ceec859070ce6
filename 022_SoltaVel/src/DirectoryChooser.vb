' Lets the user pick a folder from a tree of the machine's logical drives and their subfolders.
' Setting draderexFolderPathName stores the path, and UpdateSelectedFolder rebuilds the tree.
' FolderToFolders splits the path into drive and folder names, and ExpandFolderOneLevel lists
' subfolders level by level, following those names down to the target and selecting it. Selecting
' a node, by code or by the user, raises AfterSelect, which highlights the node, shows its path in
' txtFolder and lists its subfolders on the first visit. Rebuilds wait until OnLoad has run, and
' mblnProgrammaticNodeSelect tells the select handler that a rebuild already owns the cursor and
' tree updates.
Imports DevExpress.XtraEditors

''' <summary>
''' This class provides a means for the user to specify a target folder to read or create.
''' </summary>
<System.Drawing.ToolboxBitmapAttribute(GetType(DirectoryChooser), "DirectoryChooser.ICO")> _
Public Class DirectoryChooser
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' True while UpdateSelectedFolder rebuilds the tree, so AfterSelect skips its own BeginUpdate,
    ''' EndUpdate and cursor handling.
    ''' </summary>
    Private mblnProgrammaticNodeSelect As Boolean
    Private mFolderContextMenu As FolderContextMenu
    Private mFolderPathName As String
    Private mOldFolderPathName As String
    ''' <summary>
    ''' Set once in OnLoad and never cleared; until then UpdateSelectedFolder ignores path changes.
    ''' </summary>
    Private mblnLoading As Boolean

    Public Property draderexInstructions() As String
        Get
            Return lblInstructions.Text
        End Get
        Set(ByVal Value As String)
            lblInstructions.Text = Value
        End Set
    End Property


    ''' <summary>
    ''' Read from the tree's current selection rather than the stored path, so it returns an empty
    ''' string when no node is selected, for example when the stored path matched no drive.
    ''' </summary>
    Public Property draderexFolderPathName() As String
        Get
            If tvFolders.SelectedNode Is Nothing Then Return String.Empty

            If tvFolders.SelectedNode.FullPath.Length = 2 Then  'looks like "C:"
                Return tvFolders.SelectedNode.FullPath + "\"  'needs to be like "C:\"
            Else
                Return tvFolders.SelectedNode.FullPath 'can use path as given
            End If
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing. The comparison is against the current path, and the
            ' current path then becomes the previous one.
            If Not Value.Equals(mFolderPathName) Then
                mOldFolderPathName = mFolderPathName
                ' A two-character value such as D: gets a trailing backslash so that it names the
                ' drive root.
                If Value.Length = 2 Then
                    mFolderPathName = Value + "\"
                Else
                    mFolderPathName = Value
                End If
                UpdateSelectedFolder()
            End If
        End Set
    End Property


    Private Sub UpdateSelectedFolder()

        ' Before OnLoad, a changed path is only stored and OnLoad performs the first rebuild; once
        ' loading has started this check never exits.
        If mOldFolderPathName <> mFolderPathName And Not (mblnLoading) Then Exit Sub

        Dim nodeSelect As TreeNode
        Dim strDrive As String
        Dim strDriveName As String
        Dim strDrives() As String
        Dim strFolder As String
        Dim strFolderFolders() As String = Nothing
        Dim oldCursor As Cursor = Nothing

        Try
            mblnProgrammaticNodeSelect = True
            oldCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            tvFolders.BeginUpdate()
            tvFolders.Nodes.Clear()

            strFolder = mFolderPathName
            ' An empty path leaves strFolderFolders as Nothing, so the drives are listed but none
            ' is expanded.
            If Not strFolder = String.Empty Then
                txtFolder.Text = strFolder
                strFolderFolders = FolderToFolders(strFolder)
            End If

            strDrives = System.IO.Directory.GetLogicalDrives()
            For Each strDrive In strDrives
                strDriveName = strDrive.ToUpper
                ' Drive A: is skipped, and drives for which Directory.Exists returns false, such
                ' as removable drives with no media, get no node.
                If strDriveName <> "A:\" Then
                    If System.IO.Directory.Exists(strDriveName) Then
                        ' Node text is the two-character drive name, so a drive node's FullPath
                        ' has no backslash and child paths join through the tree's path separator;
                        ' other code adds the backslash back for drive nodes.
                        nodeSelect = tvFolders.Nodes.Add(strDriveName.Substring(0, 2))
                        nodeSelect.ImageIndex = 1
                        If strFolderFolders IsNot Nothing Then
                            ' Only the drive matching the path's first element, compared
                            ' case-insensitively, is followed down; index 0 refers to that drive
                            ' name.
                            If String.Equals(nodeSelect.Text, strFolderFolders(0), StringComparison.OrdinalIgnoreCase) Then ExpandFolderOneLevel(nodeSelect, strDriveName, strFolderFolders, 0)
                        End If
                    End If
                End If
            Next

            ' One menu serves every rebuild; disposing it would also dispose tvFolders.
            If mFolderContextMenu Is Nothing Then mFolderContextMenu = New FolderContextMenu(tvFolders)
            tvFolders.ContextMenu = mFolderContextMenu
        Catch e As Exception
            XtraMessageBox.Show(e.ToString, "Folder Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            tvFolders.EndUpdate()
            Cursor.Current = oldCursor
            mblnProgrammaticNodeSelect = False
        End Try

    End Sub


    ''' <summary>
    ''' Walks DirectoryInfo parents from the leaf to the root, trims the root to its drive letter
    ''' and reverses the list. Example: C:\Data\Logs collects Logs, Data and C:\ and returns C:,
    ''' Data, Logs. Returns Nothing for an empty path or when any step throws.
    ''' </summary>
    Private Function FolderToFolders(ByVal strFolder As String) As String()
        Dim dirParent As System.IO.DirectoryInfo
        Dim astrFolders() As String = Nothing
        Dim intCounter As Integer
        Dim strResult As String

        If strFolder = String.Empty Then Exit Function

        Try
            intCounter = -1
            dirParent = New System.IO.DirectoryInfo(strFolder)
            While Not dirParent Is Nothing
                intCounter += 1
                ReDim Preserve astrFolders(intCounter)
                astrFolders(intCounter) = dirParent.Name
                dirParent = dirParent.Parent
            End While
            strResult = astrFolders(intCounter)
            astrFolders(intCounter) = strResult.Substring(0, 2)
            Array.Reverse(astrFolders)
            FolderToFolders = astrFolders
        Catch
        End Try
    End Function

    ''' <summary>
    ''' With intIdx of -1 it only adds one level of subfolder nodes. Otherwise it follows the path:
    ''' when intIdx is the last element, node is the target and is selected without listing its
    ''' children; otherwise it lists the children and recurses into the one matching the next
    ''' element. For C:, Data, Logs, the C: and Data nodes get their children listed and Logs is
    ''' selected.
    ''' </summary>
    Private Sub ExpandFolderOneLevel(ByVal node As TreeNode, ByVal strDirectory As String, ByVal strFolderFolders() As String, ByVal intIdx As Integer)
        Dim blnExpandSubfolder As Boolean
        Dim nodeFolder As TreeNode
        Dim dirFolder As System.IO.DirectoryInfo
        Dim dirSubfolders() As System.IO.DirectoryInfo
        Dim e As Exception
        Dim nodes As TreeNodeCollection

        If intIdx <> -1 Then
            'If the next folder in the list of folders is the end, then we're done so exit
            If (intIdx + 1) >= strFolderFolders.Length Then
                ' Setting SelectedNode raises AfterSelect, which lists this node's subfolders and
                ' shows its path.
                tvFolders.SelectedNode = node
                Exit Sub
            End If

            ' If the node does not match, its children are still added but none is followed.
            If String.Equals(node.Text, strFolderFolders(intIdx), StringComparison.OrdinalIgnoreCase) Then
                blnExpandSubfolder = True
            End If
        End If


        nodes = node.Nodes
        Try
            dirFolder = New System.IO.DirectoryInfo(strDirectory)
            dirSubfolders = dirFolder.GetDirectories
            For Each dirFolder In dirSubfolders
                nodeFolder = nodes.Add(dirFolder.Name)
                nodeFolder.ImageIndex = 1
                'This part clunkily continues given folder list
                If blnExpandSubfolder Then
                    If String.Equals(dirFolder.Name, strFolderFolders(intIdx + 1), StringComparison.OrdinalIgnoreCase) Then
                        ExpandFolderOneLevel(nodeFolder, System.IO.Path.Combine(strDirectory, dirFolder.Name), strFolderFolders, intIdx + 1)
                    End If
                End If
            Next
        Catch e
            ' An unreadable folder is reported here, and the nodes added before the failure
            ' remain.
            XtraMessageBox.Show("Failed to expand directory tree.  " + e.ToString, "Directory Tree Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
        nodes = Nothing
    End Sub


    ''' <summary>
    ''' Clears the highlight of the old selection before the selection moves; AfterSelect applies
    ''' the new highlight.
    ''' </summary>
    Private Sub tvFolders_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvFolders.BeforeSelect
        Dim nodeSelect As TreeNode = tvFolders.SelectedNode
        If Not nodeSelect Is Nothing Then
            With nodeSelect
                .ForeColor = Color.Black
                .BackColor = Color.White
            End With
        End If
    End Sub


    Private Sub tvFolders_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFolders.AfterSelect
        Dim nodeSelect As TreeNode
        Dim strDirectory As String
        Dim e2 As Exception
        Dim nodeNew As TreeNode
        Dim nodes As TreeNodeCollection

        NewFolderButton.Enabled = True

        Try
            ' Skipped during a rebuild, because UpdateSelectedFolder already holds BeginUpdate and
            ' the wait cursor and restores them itself.
            If Not mblnProgrammaticNodeSelect Then
                Cursor.Current = Cursors.WaitCursor
                tvFolders.BeginUpdate()
            End If
            nodeSelect = tvFolders.SelectedNode
            With nodeSelect
                nodeNew = nodeSelect
                nodeNew.ForeColor = Color.White
                nodeNew.BackColor = Color.Blue
            End With

            If nodeSelect.FullPath.Length = 2 Then  'looks like "C:"
                txtFolder.Text = nodeSelect.FullPath + "\"  'needs to be like "C:\"
            Else
                txtFolder.Text = nodeSelect.FullPath 'can use path as given
            End If

            nodes = nodeNew.Nodes
            ' Subfolders are listed lazily, only the first time a node with no children is
            ' selected; a node that is already filled is not read again.
            If nodes.Count = 0 Then
                If nodeSelect.FullPath.Length = 2 Then  'looks like "C:"
                    strDirectory = nodeSelect.FullPath + "\"  'needs to be like "C:\"
                Else
                    strDirectory = nodeSelect.FullPath 'can use path as given
                End If
                ExpandFolderOneLevel(nodeSelect, strDirectory, Nothing, -1)

                'Make sure the node is expanded to show subfolders
                If Not nodeSelect.IsExpanded Then
                    nodeSelect.Expand()
                End If
            End If

        Catch e2 'we kick back inaccessible folders
            If Not mblnProgrammaticNodeSelect Then Cursor.Current = Cursors.Default
            XtraMessageBox.Show("Selection failed.  " + e2.ToString, "Directory Tree Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            If Not mblnProgrammaticNodeSelect Then
                tvFolders.EndUpdate()
                If Not Cursor.Current.Equals(Cursors.Default) Then Cursor.Current = Cursors.Default
            End If
        End Try
    End Sub


    Private Sub NewFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFolderButton.Click
        ' Uses the single context menu that UpdateSelectedFolder creates and attaches, so a
        ' rebuild must have run first, which OnLoad provides.
        mFolderContextMenu.CreateNewFolder(String.Empty)
    End Sub


    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)

        ' Set before the rebuild so that the guard in UpdateSelectedFolder lets this first rebuild
        ' through and every later path change rebuilds at once.
        mblnLoading = True

        'Make sure dialog values update on form
        UpdateSelectedFolder()

    End Sub


End Class
