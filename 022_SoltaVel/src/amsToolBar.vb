''' <summary>
''' Extends the Windows Forms ToolBar with button lookups by tag text, screen point, tag value and a
''' description carried on the tag. Each lookup walks Buttons in order and returns the first match.
''' Errors are reported through GarreFenDlg.ShowError instead of reaching the caller.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(amsToolBar), "ToolBar.bmp")> _
Public Class amsToolBar
    Inherits System.Windows.Forms.ToolBar

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Custom Code"

    Public Function GetButtonIndex(ByVal buttonTag As String) As Integer
        Try
            Dim pos As Integer
            For pos = 0 To Buttons.Count - 1
                If Not Buttons.Item(pos).Tag Is Nothing Then
                    ' Matching ignores case through ToUpper, so a tag "Save" matches "SAVE".
                    ' Buttons without a tag are skipped by the check above.
                    If Buttons.Item(pos).Tag.ToString().ToUpper = buttonTag.ToUpper Then
                        Return pos
                    End If
                End If
            Next
            Return -1
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:GetButtonIndex", ex)
        End Try
    End Function

    Public Function FindToolbarButton(ByVal mouseCoords As Point) As System.Windows.Forms.ToolBarButton
        Try
            For Each b As ToolBarButton In Buttons
                Dim rect As Rectangle = b.Rectangle
                ' Bounds are strict on every side. For a button with Left 10 and Width 20, only X
                ' values 11 to 29 match, so a point exactly on an edge finds no button.
                If rect.Left < mouseCoords.X And (rect.Left + rect.Width) > mouseCoords.X _
                    AndAlso rect.Top < mouseCoords.Y And (rect.Top + rect.Height) > mouseCoords.Y Then
                    Return b
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:FindToolBarButton", ex)
        End Try
        Return Nothing
    End Function

    Public Function ToolBarButtonExists(ByVal sBtnTag As Object) As Boolean
        Try
            Dim toolbarBtn As System.Windows.Forms.ToolBarButton
            For Each toolbarBtn In Buttons
                ' Both sides are Object, so the comparison is resolved at run time. When nothing
                ' matches, the function returns its default False.
                If toolbarBtn.Tag = sBtnTag Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:ToolbarButtonExists", ex)
        End Try
    End Function

    Public Function GetButtonByText(ByVal btnText As String) As System.Windows.Forms.ToolBarButton
        Try
            Dim toolbarBtn As System.Windows.Forms.ToolBarButton
            For Each toolbarBtn In Buttons
                ' ModDescription is looked up late-bound on the tag object at run time.
                If Not toolbarBtn.Tag Is Nothing AndAlso toolbarBtn.Tag.ModDescription = btnText Then
                    Return toolbarBtn
                End If
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in AmsToolbar:GetButtonByText", ex)
        End Try
        Return Nothing
    End Function


#End Region

End Class
