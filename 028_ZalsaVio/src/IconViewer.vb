''' <summary>
''' Shows a dialog where the user picks one icon from an image list and gets back its position. The
''' caller sets SelectedIconIndex, calls SetupIconListView to fill the list and preselect that icon,
''' then shows the form. On Load, the first item is selected if nothing is. Select or a double-click
''' copies the first selected item's index into SelectedIconIndex and closes the form, while Cancel
''' closes it without changing that index.
''' </summary>
Public Class IconViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Integer fields start at 0, so unless the caller sets it to -1, item 0 is preselected during
    ''' setup.
    ''' </summary>
    Dim mSelectedIconIndex As Integer

#Region "Properties"
    Public Property SelectedIconIndex() As Integer
        Get
            Return mSelectedIconIndex
        End Get
        Set(ByVal Value As Integer)
            mSelectedIconIndex = Value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub SetupIconListView(ByVal imgLst As ImageList)
        Try
            Dim i As Integer

            With lvIcons
                .SmallImageList = imgLst
                .View = View.LargeIcon
                .LargeImageList = imgLst
                .Activation = ItemActivation.TwoClick
            End With

            For i = 0 To imgLst.Images.Count - 1
                ' Item i gets image i, so a selected item index maps straight back to both lists;
                ' for example, image 3 becomes item 3, named after the resources' icon 3.
                lvIcons.Items.Add(GetImageName(i), i)
            Next

            If mSelectedIconIndex <> -1 Then
                ' An index past the item count throws here, and the catch below reports it instead
                ' of the selection.
                lvIcons.Items.Item(mSelectedIconIndex).Selected = True
            End If

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred setting up Icon list", ex)
        Finally
        End Try
    End Sub

    Private Function GetImageName(ByVal iconIndex As Integer) As String
        ' Relies on the resources' icon list being in the same order as the image list passed to
        ' setup.
        Return modMain.MdiMainFrm.oResources.Icons(iconIndex).IconName
    End Function

#End Region

#Region "Event Handlers"
    Private Sub IconViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If lvIcons.Items.Count > 0 AndAlso lvIcons.SelectedIndices.Count = 0 Then
                lvIcons.Items(0).Selected = True
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in IconViewer.Load", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Try
            If (lvIcons.SelectedIndices.Count > 0) Then
                mSelectedIconIndex = lvIcons.SelectedIndices.Item(0)
                Me.Close()
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in IconViewer.cmdSelect_Click", ex)
        End Try
    End Sub

    Private Sub lvIcons_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvIcons.DoubleClick
        Try
            mSelectedIconIndex = lvIcons.SelectedIndices.Item(0)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in IconViewer.lvIcons_DoubleClick", ex)
        End Try
    End Sub

    Private Sub lvIcons_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvIcons.SelectedIndexChanged
        Try
            ' Keeps Select disabled while nothing is selected, so its handler only reads a
            ' selection that exists.
            cmdSelect.Enabled = (lvIcons.SelectedIndices.Count > 0)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in IconViewer.lvIcons_SelectedIndexChanged", ex)
        End Try
    End Sub
#End Region


    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
