' Attaches a one-item context menu to a folder TreeView. The item creates a subdirectory under the
' path of the selected node and inserts a matching child node at its sorted position. The Popup
' handler disables the item when no node is selected. Any error in building the menu or creating
' the folder is shown in a message box instead of being raised.
Imports DevExpress.XtraEditors

Friend Class FolderContextMenu
    Inherits ContextMenu
    ''' <summary>
    ''' The menu takes ownership of the tree: disposing the menu also disposes this TreeView.
    ''' </summary>
    Private mtvFolders As TreeView

    ''' <summary>
    ''' The enum values double as indexes into the menu array and as the cases in the Popup handler.
    ''' </summary>
    Private Enum enmMenuItems
        NEW_FOLDER
    End Enum

#Region " Constructor "

    Public Sub New(ByVal tvFolders As TreeView)
        MyBase.New()
        mtvFolders = tvFolders
        InitializeContextMenu()

    End Sub

#End Region

#Region " Dispose() "

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If blnDisposing Then
                mtvFolders.Dispose()
            End If

        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    Private Sub InitializeContextMenu()
        Const S_NEW_FOLDER As String = "New Folder..."

        ' One slot, matching the single enum member.
        Dim mnu(0) As MenuItem

        Try
            mnu(enmMenuItems.NEW_FOLDER) = _
                New MenuItem(S_NEW_FOLDER, AddressOf NewFolderSelect)
            mnu(enmMenuItems.NEW_FOLDER).DefaultItem = True

            ' The items are copied into this menu through a temporary ContextMenu.
            Me.MergeMenu(New ContextMenu(mnu))

        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Context Menu Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

        End Try
    End Sub

    Private Function RootAdjustedDirectoryPathName(ByVal strPathName As String) As String
        ' A bare drive such as "C:" becomes "C:\", so DirectoryInfo refers to the drive root
        ' instead of the current directory on that drive.
        If (strPathName.LastIndexOf(":") = strPathName.Length - 1) _
                And strPathName.Length = 2 Then
            strPathName &= "\"
        End If
        Return strPathName
    End Function

    ''' <summary>
    ''' An empty name prompts the user, and an empty reply ends the method with nothing created. The
    ''' node's FullPath is used as the directory path, so node texts must form a valid path. If
    ''' CreateSubdirectory throws, no node is added.
    ''' </summary>
    Public Sub CreateNewFolder(ByVal strFolderName As String)
        Dim dinfo As System.IO.DirectoryInfo
        Dim intInsertIndex As Integer
        Dim node As TreeNode
        Dim strDirectory, strTemp As String

        Try
            If strFolderName = String.Empty Then
                strTemp = InputBox("Enter below a name for the new folder to create.", "Folder Name")
                If strTemp = String.Empty Then
                    Exit Sub
                Else
                    strFolderName = strTemp
                End If
            End If

            node = mtvFolders.SelectedNode
            strDirectory = node.FullPath
            strDirectory = RootAdjustedDirectoryPathName(strDirectory)
            dinfo = New System.IO.DirectoryInfo(strDirectory)
            dinfo.CreateSubdirectory(strFolderName)

            intInsertIndex = FindInsertionIndex(node.Nodes, strFolderName)
            node.Nodes.Insert(intInsertIndex, New TreeNode(strFolderName))

        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "New Folder Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

        End Try

    End Sub

    ''' <summary>
    ''' Binary search that assumes the child nodes are already sorted by String.CompareTo. It
    ''' returns the index just after any equal entries, and 0 for an empty collection. For example,
    ''' with {"a", "c", "e"} and "d", the probes are 1 ("c") and then 2 ("e"), and the result is 2.
    ''' With "f", the result is 3.
    ''' </summary>
    Private Function FindInsertionIndex(ByVal nodes As TreeNodeCollection, _
            ByVal strTextToInsert As String) As Integer
        Dim intBinary As Integer
        Dim intReturnIndex As Integer = -1
        Dim intLow, intHi As Integer
        Dim valInsert, valCompare As String
        Dim blnFound As Boolean

        If nodes.Count = 0 Then
            intReturnIndex = 0
        Else
            intLow = 0
            intHi = nodes.Count - 1
            Do While Not blnFound
                ' CInt rounds halves to even, so the probe can land one above the exact middle. It
                ' still stays within intLow to intHi.
                intBinary = intLow + CInt((intHi - intLow) / 2)

                valInsert = strTextToInsert
                valCompare = nodes(intBinary).Text
                If valInsert.CompareTo(valCompare) < 0 Then
                    If intBinary > intLow Then
                        intHi = intBinary
                    Else
                        intReturnIndex = intLow
                        blnFound = True
                    End If
                Else
                    If intBinary < intHi Then
                        intLow = intBinary + 1
                    Else
                        intReturnIndex = intHi + 1
                        blnFound = True
                    End If
                End If
            Loop
        End If

        Return intReturnIndex
    End Function

#End Region

#Region " Event Handlers "

    Private Sub NewFolderSelect(ByVal sender As Object, ByVal e As EventArgs)
        CreateNewFolder(String.Empty)
    End Sub

    ''' <summary>
    ''' Every item is disabled when the tree has no selected node. Otherwise only the menu item
    ''' matching NEW_FOLDER is enabled.
    ''' </summary>
    Private Sub FolderContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Popup
        Dim intI As Integer
        Dim mi As MenuItem

        With Me
            For intI = 0 To .MenuItems.Count - 1
                mi = .MenuItems(intI)

                If mtvFolders.SelectedNode Is Nothing Then
                    mi.Enabled = False
                Else
                    Select Case intI
                        Case enmMenuItems.NEW_FOLDER
                            mi.Enabled = True
                    End Select
                End If
            Next intI
        End With
    End Sub
#End Region

End Class
