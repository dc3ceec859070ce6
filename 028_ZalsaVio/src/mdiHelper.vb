Option Explicit On

Imports Draderex.Utils

Public Class mdiHelper
    Private mMdiForm As mdiMain

    Public Sub New(ByVal mdiMainForm As mdiMain)
        mMdiForm = mdiMainForm
    End Sub

    ''' <summary>
    ''' Aggregates the size of all user controls contained within the MDI form
    ''' </summary>
    ''' <returns>Aggregate size</returns>
    Public Function GetAggregateSizeControls() As Size
        Try
            Dim agAggregateSize As New Size

            With mMdiForm
                'Add the width of the left pane plus the splitter control
                If .LeftPaneTabControl.Visible Then agAggregateSize.Width = .LeftPaneTabControl.Width + .Splitter1.Width

                If .StatusBarMdiMain1.Visible Then agAggregateSize.Height += .StatusBarMdiMain1.Height
                If .ToolStripPanel1.Visible Then agAggregateSize.Height += .ToolStripPanel1.Height
            End With

            Return agAggregateSize
        Catch ex As Exception
            ' After the dialog the function ends without a Return, so it yields an empty Size of
            ' 0x0.
            GarreFenDlg.ShowError("An error occurred getting aggregate size of controls", ex)
        End Try
    End Function

    ''' <summary>
    ''' Determines the size the form border and menu
    ''' </summary>
    ''' <returns>Size of the form border and menu</returns>
    Public Function GetFrameAndMenuSize() As Size
        Try
            Dim szFrameAndMenu As Size
            With mMdiForm
                ' Outer size minus client size gives the frame, and the height difference also
                ' covers the title bar. For example, 800x600 outer and 784x541 client gives 16x59.
                szFrameAndMenu.Width = .Width - .ClientSize.Width
                szFrameAndMenu.Height = .Height - .ClientSize.Height

                Return szFrameAndMenu
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting frame and menu size", ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets the minimum allowable size for the mdi main form
    ''' </summary>
    ''' <returns>Minimum Size</returns>
    Public Function GetFormMinimumAllowableSize(ByVal vScrollVisible As Boolean, ByVal hScrollVisible As Boolean) As Size
        Try
            Dim szControl As Size = GetAggregateSizeControls()
            Dim szFrame As Size = GetFrameAndMenuSize()
            Dim MinMdiForm As Size
            Dim padding As Integer = 100
            If vScrollVisible Then
                ' For example, 200 controls + 16 frame + 17 scroll bar + 100 padding = 333.
                MinMdiForm.Width = szControl.Width + szFrame.Width + SystemInformation.VerticalScrollBarWidth + padding
            Else
                MinMdiForm.Width = szControl.Width + szFrame.Width + padding
            End If
            If hScrollVisible Then
                MinMdiForm.Height = szControl.Height + szFrame.Height + SystemInformation.HorizontalScrollBarHeight + padding
            Else
                MinMdiForm.Height = szControl.Height + szFrame.Height + padding
            End If

            Return MinMdiForm
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting form minimum allowable size", ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets the size of the mdi working area
    ''' </summary>
    ''' <returns>size of MDI workspace</returns>
    Public Function GetActualMdiWorkingArea(ByVal vScrollVisible As Boolean, ByVal hScrollVisible As Boolean) As Size
        Try
            ' The last control in the form's Controls collection is taken as the workspace, so
            ' this depends on the collection's order. With no controls, index -1 throws and an
            ' empty Size is returned.
            Return mMdiForm.Controls(mMdiForm.Controls.Count - 1).Size
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting actual mdi working area", ex)
        End Try
    End Function
End Class
