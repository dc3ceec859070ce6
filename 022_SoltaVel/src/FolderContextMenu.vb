' Provides a context menu for a folder TreeView whose node FullPath values are directory paths.
' Its single item, "New Folder...", asks for a name and creates that subdirectory under the
' selected node's directory. It then inserts a matching node at a sorted position found by binary
' search. Popup disables the item when no node is selected. The menu keeps the tree it was given
' and disposes it along with itself.
Imports System.IO
Imports DevExpress.XtraEditors

Friend Class FolderContextMenu : Inherits ContextMenu

	''' <summary>
	''' Values match item positions in MenuItems; NEW_FOLDER is 0, the index of the only item.
	''' </summary>
	Private Enum enmMenuItems
		NEW_FOLDER
	End Enum

	Private mtvFolders As TreeView

	Public Sub New(ByVal tvFolders As TreeView)
		mtvFolders = tvFolders
		InitializeContextMenu()
	End Sub

	Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
		Try
			If blnDisposing Then
				' The tree view passed to the constructor is disposed here, so the menu must not
				' be disposed while the tree is still in use.
				mtvFolders.Dispose()
			End If

		Catch excError As Exception
			XtraMessageBox.Show("An error occurred in FolderContextMenu:Dispose. Please save a copy of this error message and notify DRADEREX." & vbCrLf & _
			 excError.Message & vbCrLf & excError.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			MyBase.Dispose(blnDisposing)
		End Try
	End Sub

	Private Sub InitializeContextMenu()
		Dim menuNewFolder(0) As MenuItem

		Try
			menuNewFolder(0) = New MenuItem("New Folder...", AddressOf NewFolderSelect)
			menuNewFolder(0).DefaultItem = True
			MergeMenu(New ContextMenu(menuNewFolder))

		Catch excError As Exception
			XtraMessageBox.Show(excError.Message, "Context Menu Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	Private Function RootAdjustedDirectoryPathName(ByVal strPathName As String) As String
		' Adjust pathname if this is the root node.
		If strPathName.LastIndexOf(":") = strPathName.Length - 1 And strPathName.Length = 2 Then
			strPathName &= "\"
		End If
		Return strPathName

	End Function

	Public Sub CreateNewFolder(ByVal strFolderName As String)
		Dim csidir As DirectoryInfo
		Dim tnCurrentNode As TreeNode
		Dim strCurrentDirectory As String
		Dim i As Integer

		Try
			' An empty name means the menu was used, so the user is asked. InputBox returns an
			' empty string on Cancel.
			If strFolderName = String.Empty Then
				Dim strFolderToCreate As String
				strFolderToCreate = InputBox("Enter below a name for the new folder to create.", "Folder Name")
				If strFolderToCreate = String.Empty Then
					Exit Sub	' User clicked Cancel or entered no folder name.
				End If
				strFolderName = strFolderToCreate
			End If

			' Needs a selected node. Popup disables the item otherwise, but a direct call with
			' none throws and the error is shown.
			tnCurrentNode = mtvFolders.SelectedNode
			strCurrentDirectory = tnCurrentNode.FullPath
			strCurrentDirectory = RootAdjustedDirectoryPathName(strCurrentDirectory)

			csidir = New DirectoryInfo(strCurrentDirectory)
			' The directory is created before the node is added, so a failed creation leaves the
			' tree unchanged.
			csidir.CreateSubdirectory(strFolderName)

			' The result is in sorted order only if the existing children are already sorted by
			' the same comparison.
			i = FindInsertionIndex(tnCurrentNode.Nodes, strFolderName)
			tnCurrentNode.Nodes.Insert(i, New TreeNode(strFolderName))

		Catch excError As Exception
			XtraMessageBox.Show(excError.Message, "New Folder Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	''' <summary>
	''' Binary search for the first position whose text sorts after strTextToInsert, using
	''' culture-sensitive String.CompareTo. Equal text goes after the existing match. For
	''' "A","C","E" and "D", the midpoint 1 ("C") moves the lower bound to 2; "D" sorts before "E"
	''' at midpoint 2, which equals the lower bound, so the result is 2.
	''' </summary>
	Private Function FindInsertionIndex(ByVal nodes As TreeNodeCollection, ByVal strTextToInsert As String) As Integer
		Dim intLowerBound As Integer
		Dim intUpperBound As Integer
		Dim intMidpoint As Integer
		Dim intCompare As Integer
		Dim blnInsertionFound As Boolean
		Dim intIndex As Integer = -1

		' If the collection is empty, insert in position 0.
		If nodes.Count = 0 Then
			intIndex = 0
			Return intIndex
		End If

		intLowerBound = 0
		intUpperBound = nodes.Count - 1

		Do
			' CInt rounds halves to even, so for bounds 0 and 3 the midpoint is 0 + CInt(1.5) = 2.
			intMidpoint = intLowerBound + CInt((intUpperBound - intLowerBound) / 2)
			intCompare = strTextToInsert.CompareTo(nodes(intMidpoint).Text)

			If intCompare < 0 Then
				If intMidpoint > intLowerBound Then
					' The midpoint itself stays in range because it may be the insertion point.
					intUpperBound = intMidpoint ' Midpoint is the new upper bound.
				Else
					intIndex = intLowerBound ' At lowerbound or midpoint.
					blnInsertionFound = True
				End If
			Else
				If intMidpoint < intUpperBound Then
					intLowerBound = intMidpoint + 1 ' Increment midpoint to create unique bounds. 
				Else
					' Text at or after the last candidate goes just past it, so "F" among
					' "A","C","E" gets 3, the end of the list.
					intIndex = intUpperBound + 1 ' At upperbound or midpoint.
					blnInsertionFound = True
				End If
			End If
		Loop Until blnInsertionFound

		Return intIndex
	End Function

	Private Sub NewFolderSelect(ByVal sender As Object, ByVal e As EventArgs)
		CreateNewFolder(String.Empty)
	End Sub

	Private Sub FolderContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Popup
		Dim i As Integer
		Dim mnuItem As MenuItem

		With Me
			For i = 0 To .MenuItems.Count - 1
				mnuItem = .MenuItems.Item(i)
				' With no selection, every item is disabled, since each needs a selected folder.
				If mtvFolders.SelectedNode Is Nothing Then
					mnuItem.Enabled = False
				Else
					Select Case i
						Case enmMenuItems.NEW_FOLDER
							mnuItem.Enabled = True
					End Select
				End If
			Next i
		End With
	End Sub

End Class
