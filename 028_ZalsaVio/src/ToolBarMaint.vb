' Lets the user edit a toolbar's buttons. The form lists each button of UdfToolbar with its icon,
' menu option and description, lets the user reorder, delete and edit rows, and on OK rebuilds the
' toolbar from the list order. Each row carries the same TreeNodeTag object as its toolbar button,
' so text edits reach that tag at once and are recorded so Cancel can undo them. UdfToolbar must
' be set before the form loads. ButtonToAdd, when set, is appended and opened straight in the
' one-item editor, and CrntButton picks the first selected row.
Option Strict Off
Imports Draderex.Utils

Public Class ToolBarMaint
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Set by any delete, move or accepted edit. Cleared by Cancel, and it decides whether OK
    ''' rebuilds the toolbar.
    ''' </summary>
    Private mIsDirty As Boolean
    ''' <summary>
    ''' Looked up from the selected row's text on each single selection.
    ''' </summary>
    Private mBtn As ToolStripButton
    ''' <summary>
    ''' Row index of the last single selection. cmdChange_Click writes the edited icon and text back
    ''' to this row.
    ''' </summary>
    Private mSelectedItemIdx As Integer
    Private mUdfToolbar As SoltaVel.amsToolStrip
    Private mButtonToAdd As ToolStripButton
    Private mCrntButton As ToolStripButton
    ''' <summary>
    ''' Button text of each edited tag as it was before the edit, so Cancel can put it back.
    ''' </summary>
    Private mSavedButtonText As New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of TreeNodeTag, String))




    ''' <summary>
    ''' Prefixed to every row's text so it sits clear of the icon. Trim removes it again in
    ''' cmdOk_Click, so "Save" shows as "   Save" and is saved as "Save".
    ''' </summary>
    Private Const strPadSpaces As String = "   "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ListView1.Left = 0
        ListView1.Top = 0
        ' Starts the list at the top-left corner, as wide as the client area.
        ListView1.Width = Me.ClientRectangle.Width

    End Sub


    ''' <summary>
    ''' Read by the caller after the form closes. True means the toolbar was rebuilt or a new button
    ''' was added.
    ''' </summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return mIsDirty
        End Get
    End Property
    Public Property UdfToolbar() As SoltaVel.amsToolStrip
        Get
            Return mUdfToolbar
        End Get
        Set(ByVal Value As SoltaVel.amsToolStrip)
            mUdfToolbar = Value
        End Set
    End Property
    ''' <summary>
    ''' When set, Load appends this button to the toolbar before listing it. Cancel removes it
    ''' again.
    ''' </summary>
    Public Property ButtonToAdd() As ToolStripButton
        Get
            Return mButtonToAdd
        End Get
        Set(ByVal Value As ToolStripButton)
            mButtonToAdd = Value
        End Set
    End Property
    ''' <summary>
    ''' Load selects the row whose tag is the same object as this button's tag.
    ''' </summary>
    Public Property CrntButton() As ToolStripButton
        Get
            Return mCrntButton
        End Get
        Set(ByVal Value As ToolStripButton)
            mCrntButton = Value
        End Set
    End Property

    Private Sub ToolBarMaint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim CrntItemListView As ListViewItem
        Dim ItemListView As ListViewItem
        Dim tObject As ToolStripButton

        Try
            With ListView1
                .BeginUpdate()
                .MultiSelect = False
                ' Shares the toolbar's image list, so a row's ImageIndex shows the same icon as
                ' its button.
                .SmallImageList = mUdfToolbar.ImageList
                .View = View.Details
                .GridLines = True
                .LabelEdit = False
                .Activation = ItemActivation.Standard
                .HideSelection = False
                .FullRowSelect = True
                .Columns.Clear()
                .Columns.Add("Icon or Text")
                .Columns.Add("Menu Option")
                .Columns.Add("Description")
                If mButtonToAdd IsNot Nothing Then
                    ' Added before the loop so the new button becomes the last row, which the
                    ' selection code below relies on.
                    UdfToolbar.Items.Add(mButtonToAdd)
                End If
                ' Each item is expected to be a ToolStripButton whose Tag is a TreeNodeTag.
                For Each tObject In mUdfToolbar.Items
                    Dim ToolButtonTag As TreeNodeTag
                    ToolButtonTag = DirectCast(tObject.Tag, TreeNodeTag)
                    ItemListView = New ListViewItem()

                    ItemListView.ImageIndex = tObject.ImageIndex
                    ItemListView.Text = strPadSpaces & tObject.Text
                    ItemListView.SubItems.Add(ToolButtonTag.MenuOption)
                    ItemListView.SubItems.Add(ToolButtonTag.ModDescription)

                    ' The row keeps a reference to the same tag object, not a copy. Edits in
                    ' cmdChange_Click therefore change the toolbar's tag directly.
                    ItemListView.Tag = tObject.Tag
                    .Items.Add(ItemListView)
                    If CrntButton IsNot Nothing Then
                        ' Matches by tag identity rather than text, so rows with equal text are
                        ' still told apart.
                        If ItemListView.Tag Is CrntButton.Tag Then
                            CrntItemListView = ItemListView
                        End If
                    End If

                Next
                .AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                .EndUpdate()
            End With


            ' All commands start disabled. Selecting a row below raises SelectedIndexChanged,
            ' which enables the ones that apply.
            cmdUp.Enabled = False
            cmdDown.Enabled = False
            cmdDelete.Enabled = False
            cmdChange.Enabled = False
            If (ListView1.Items.Count > 0) Then
                If mButtonToAdd IsNot Nothing Then
                    ListView1.Items(ListView1.Items.Count - 1).Selected = True
                    ' Shows the form first so the edit dialog opened next has a visible owner to
                    ' centre on.
                    Me.Show()
                    ' Opens the new, last row in the editor at once. Cancelling that editor also
                    ' closes this form.
                    cmdChange_Click(Nothing, Nothing)
                Else
                    If CrntItemListView IsNot Nothing Then
                        CrntItemListView.Selected = True
                    Else
                        ListView1.Items(0).Selected = True
                    End If
                    ListView1.Focus()
                End If
            End If
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in ToolBarMaint_Load.", Ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' With one row selected, Up is enabled only when the row is not first, and Down only when it
    ''' is not last. For 3 rows, selecting index 2 enables Up but not Down. With no selection, the
    ''' buttons keep their last state.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

        Try
            If ListView1.SelectedIndices.Count = 1 Then
                mBtn = mUdfToolbar.GetButtonByText(ListView1.SelectedItems(0).Text)
                cmdUp.Enabled = (ListView1.SelectedIndices.Item(0) > 0)
                cmdDown.Enabled = (ListView1.SelectedIndices.Item(0) < ListView1.Items.Count - 1)
                cmdDelete.Enabled = True
                cmdChange.Enabled = True
                mSelectedItemIdx = ListView1.SelectedIndices.Item(0)

            ElseIf ListView1.SelectedIndices.Count > 1 Then
                cmdDelete.Enabled = True
                cmdChange.Enabled = False
                cmdUp.Enabled = False
                cmdDown.Enabled = False
            End If

        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred selecting item in Toolbar maintenance", Ex)
        Finally

        End Try
    End Sub
    Private Sub ListView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            cmdChange_Click(Me, e)
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in ListView1_DoubleClick.", Ex)
        End Try

    End Sub

    ''' <summary>
    ''' After deleting, selects the first remaining row so the selection handler re-enables the
    ''' commands. An empty list disables them all. Rows go only from the list, and the toolbar
    ''' changes only when OK rebuilds it.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim ItemListView As ListViewItem
        Try
            For Each ItemListView In ListView1.Items
                If ItemListView.Selected Then
                    ItemListView.Remove()
                End If
            Next
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
                ListView1.Items(0).Focused = True
            Else
                cmdUp.Enabled = False
                cmdDown.Enabled = False
                cmdChange.Enabled = False
                cmdDelete.Enabled = False
            End If
            ListView1.Focus()
            mIsDirty = True
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdDelete_Click.", Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected row and reinserts it one place higher. It relies on the selection
    ''' handler disabling Up for the first row, where the target index would be -1.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Try
            Dim ItemListView As ListViewItem
            Dim intIndex As Integer
            If ListView1.SelectedItems.Count = 0 Then Exit Sub
            ItemListView = ListView1.SelectedItems(0)
            intIndex = ItemListView.Index

            With ListView1
                .Items.Remove(ItemListView)
                ItemListView = .Items.Insert(intIndex - 1, ItemListView)
            End With
            ListView1.Focus()
            mIsDirty = True

        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdUp_Click.", Ex)
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of cmdUp_Click, one place lower. It relies on Down being disabled for the last row.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Try
            Dim ItemListView As ListViewItem
            Dim intIndex As Integer
            If ListView1.SelectedItems.Count = 0 Then Exit Sub
            ItemListView = ListView1.SelectedItems(0)
            intIndex = ItemListView.Index
            With ListView1
                .Items.Remove(ItemListView)
                ItemListView = .Items.Insert(intIndex + 1, ItemListView)
            End With
            ListView1.Focus()
            mIsDirty = True

        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdDown_Click.", Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the one-item editor for the first selected row. It is filled with the row's icon, and
    ''' with the tag's button text or a default, and shows short-text mode when the row has no icon
    ''' (-1).
    ''' </summary>
    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChange.Click
        Dim mfrmToolbarEdit As ToolbarMaintOfOneItem
        Dim ChangedTreeNodeTag As TreeNodeTag
        Try
            mfrmToolbarEdit = New ToolbarMaintOfOneItem

            With mfrmToolbarEdit
                ChangedTreeNodeTag = CType(ListView1.SelectedItems(0).Tag, TreeNodeTag)
                .lblTitle.Text = "Menu Option " & ChangedTreeNodeTag.MenuOption & " - " & ChangedTreeNodeTag.ModDescription
                .SelectedIconIndex = ListView1.SelectedItems(0).ImageIndex
                .ToolStrip.ImageList = mUdfToolbar.ImageList
                .ToolStrip.Items.Item(0).ImageIndex = .SelectedIconIndex
                If .SelectedIconIndex = -1 Then
                    .rbShortText.Checked = True
                Else
                    .rbIcon.Checked = True
                End If
                'set defaults here
                If ChangedTreeNodeTag.ButtonText.Trim.Length = 0 Then
                    Dim str() As String
                    str = ChangedTreeNodeTag.MenuOption.Split("."c)
                    If str.Length > 0 Then
                        .txtShortText.Text = str(str.Length - 1)
                    End If
                Else

                    .txtShortText.Text = ChangedTreeNodeTag.ButtonText.Trim
                End If


                .StartPosition = FormStartPosition.CenterParent

                If .ShowDialog(Me) = DialogResult.OK Then
                    ' Writes the result back to the row at mSelectedItemIdx, with the text padded
                    ' like every other row.
                    ListView1.Items(mSelectedItemIdx).ImageIndex = .SelectedIconIndex
                    ListView1.Items(mSelectedItemIdx).Text = strPadSpaces & mfrmToolbarEdit.txtShortText.Text
                    ' Changes the shared tag at once, before OK is pressed. Cancel restores it.
                    mSavedButtonText.Add(New System.Collections.Generic.KeyValuePair(Of TreeNodeTag, String)(ChangedTreeNodeTag, ChangedTreeNodeTag.ButtonText))
                    ChangedTreeNodeTag.ButtonText = mfrmToolbarEdit.txtShortText.Text
                    ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                    ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                    mIsDirty = True
                Else
                    If mButtonToAdd IsNot Nothing Then   ' If adding a button and cancel is clicked, quit the form
                        cmdCancel_Click(Nothing, Nothing)
                    End If
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here.
                .Dispose()

            End With
            ListView1.Focus()
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdChangeIcon_Click.", Ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Undoes this session's effects on shared objects. It takes the added button off the toolbar
    ''' and restores saved tag texts.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If mButtonToAdd IsNot Nothing Then
                Me.UdfToolbar.Items.Remove(mButtonToAdd)
            End If
            ' Walks the saved entries newest first, so a tag edited twice ends with its earliest
            ' text. For example, edits "A"→"B"→"C" save "A" then "B", and restoring "B" then "A"
            ' leaves "A".
            For i As Integer = mSavedButtonText.Count - 1 To 0 Step -1
                mSavedButtonText(i).Key.ButtonText = mSavedButtonText(i).Value
            Next
            ' Keeps a caller from rebuilding the toolbar, since nothing was rebuilt.
            mIsDirty = False  ' reset to false just in case other code is set to rebuild toolbar
            Me.Close()

        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdCancel_Click.", Ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' When something changed, clears the toolbar and creates fresh buttons in list order, reusing
    ''' each row's tag and updating its button text and image name.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim tTNT As TreeNodeTag
        Dim tLvItem As ListViewItem

        Try

            If mIsDirty Then
                mUdfToolbar.Items.Clear()
                For Each tLvItem In ListView1.Items
                    mBtn = New ToolStripButton
                    With mBtn
                        .Tag = tLvItem.Tag
                        tTNT = DirectCast(.Tag, Draderex.Utils.TreeNodeTag)
                        If tLvItem.ImageIndex > -1 Then
                            ' The row's ImageIndex also indexes the main form's icon resources,
                            ' whose IconName is stored in the tag.
                            tTNT.ImageName = MdiMainFrm.oResources.Icons.Item(tLvItem.ImageIndex).IconName
                            tTNT.ButtonText = tLvItem.Text.Trim
                            mBtn.ToolTipText = tTNT.ModDescription
                            .ImageIndex = tLvItem.ImageIndex
                        Else
                            .ImageIndex = -1
                            tTNT.ButtonText = tLvItem.Text.Trim
                            .Text = tLvItem.Text.Trim
                            mBtn.ToolTipText = tTNT.ModDescription
                            tTNT.ImageName = ""
                            ' Text-only buttons are sized to the measured width of their text in
                            ' the button's font.
                            Using tGraphics As System.Drawing.Graphics = CreateGraphics()
                                .Width = tGraphics.MeasureString(.Text, mBtn.Font).Width
                            End Using
                        End If
                    End With

                    mUdfToolbar.Items.Add(mBtn)
                Next
            Else
                ' Nothing was edited, but the new button is already on the toolbar from Load.
                ' Setting the flag tells the caller the toolbar changed.
                If ButtonToAdd IsNot Nothing Then
                    mIsDirty = True
                End If
            End If
            Me.Close()
        Catch Ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdOk_Click.", Ex)
        Finally
        End Try
    End Sub


End Class
