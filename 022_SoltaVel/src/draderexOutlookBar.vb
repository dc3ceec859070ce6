' Outlook-style bar built on C1OutBar with the Office2003 look. It publicly tracks the page a user
' clicks in mCrntPage and the selected index in mCrntPageIdx. Ctrl plus the mouse wheel steps
' FontIndex through Common.GridFontList, and each step applies that font and saves its size to the
' user settings. GetGrid finds a page's grid by the Text of the page's first control.
Option Strict On
Imports System.ComponentModel
Imports Draderex.Utils


<ToolboxBitmap(GetType(draderexOutlookBar), "OutlookBar.ico")> _
Public Class draderexOutlookBar
    Inherits C1.Win.C1Command.C1OutBar

    Private mFontIndex As Integer

    ''' <summary>
    ''' Set by MouseDown from the click position, while mCrntPageIdx follows SelectedPageChanged, so
    ''' the two are updated independently.
    ''' </summary>
    Public mCrntPage As C1.Win.C1Command.C1OutPage
    Public mCrntPageIdx As Integer

    Public Sub New()
        Me.LookAndFeel = C1.Win.C1Command.LookAndFeelEnum.Office2003
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property FontIndex() As Integer
        Get
            Return mFontIndex
        End Get
        Set(ByVal Value As Integer)
            mFontIndex = Value
            Me.Font = Common.GridFontList(mFontIndex).RegFont
            UserSettingsSavedInDatabaseOnServer.UserSettings.FavoritesFontSize = Me.Font.Size
        End Set
    End Property

    Private Sub draderexOutlookBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim i As Integer = -1

        Try
            ' Clicks within 5 pixels of the top or bottom edge are ignored. Above the bottom of
            ' the open page's caption, the page index is Y divided by the caption height; below
            ' it, the selected page's Height is subtracted first. With 20-pixel captions, a Y of
            ' 45 gives page 2; with a 200-pixel selected page, a Y of 300 gives (300-200) \ 20 =
            ' 5, clamped to the last page.
            If (e.Y > 5) And (e.Y < (Me.Height - 5)) Then
                If e.Y < (SelectedPage.Top + SelectedPage.CaptionBounds.Height) Then
                    i = e.Y \ SelectedPage.CaptionBounds.Height
                Else
                    i = (e.Y - SelectedPage.Height) \ SelectedPage.CaptionBounds.Height
                End If

                If i > -1 Then
                    If i > Pages.Count - 1 Then
                        i = Pages.Count - 1
                    End If
                    mCrntPage = Pages(i)
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in DraderexOutlookBar:MouseDown", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Not bound by Handles, so it acts only for controls whose MouseWheel is wired to it, and only
    ''' while Ctrl is held. A negative Delta moves to the next list entry and a positive one to the
    ''' previous, kept within 0 to Count-1.
    ''' </summary>
    Public Sub FavoritesPage_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try

            If My.Computer.Keyboard.CtrlKeyDown Then
                If e.Delta < 0 Then
                    If FontIndex < Common.GridFontList.Count - 1 Then
                        FontIndex = FontIndex + 1
                    End If
                Else
                    If FontIndex > 0 Then
                        FontIndex = FontIndex - 1
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("Error in DraderexOutlookBar:MouseWheel", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first page whose first control is a C1FlexGrid with Text equal to GridName. It
    ''' returns Nothing when no page matches or after an error has been shown.
    ''' </summary>
    Public Function GetGrid(ByVal GridName As String) As C1.Win.C1FlexGrid.C1FlexGrid
        Dim oitem As C1.Win.C1Command.C1OutPage
        Try

            For Each oitem In Me.Pages
                If oitem.Controls.Count > 0 Then
                    If TypeOf (oitem.Controls(0)) Is C1.Win.C1FlexGrid.C1FlexGrid Then
                        If oitem.Controls(0).Text = GridName Then
                            Return DirectCast(oitem.Controls(0), C1.Win.C1FlexGrid.C1FlexGrid)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in DraderexOutLookbar:GetGrid", ex)
        End Try

        Return Nothing
    End Function

    Private Sub draderexOutlookBar_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedPageChanged
        mCrntPageIdx = Me.SelectedIndex

    End Sub

End Class
