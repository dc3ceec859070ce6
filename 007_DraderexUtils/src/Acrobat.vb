' Asks the user through a two-button DraderexMessage dialog whether to install Acrobat Reader, and
' on acceptance opens the Reader download page through Utils.InternetExplorer. The function
' returns True only when that page is opened; Cancel returns the Boolean default False. Errors go
' to GarreFenDlg.ShowError.
Option Explicit On
Option Strict On

Public Class Acrobat

    Public Function GetAcrobatReader() As Boolean
        Try
            'Offer to go to Adobe Acrobat Reader site to download.

            Dim objMessage As DraderexMessage
            Dim ie As InternetExplorer

            objMessage = New DraderexMessage
            With objMessage
                .Button1.Text = "&Get Acrobat Reader"
                .Button2.Text = "&Cancel"
                .draderexButtonPositionOnForm = DraderexMessage.ButtonPosition.Horizontal
                .draderexNumButtonsToShow = 2
                .StartPosition = FormStartPosition.CenterParent
                .lblMessage.Text = "Your file could not be opened because it requires Adobe Acrobat Reader. Would you like to install Adobe Acrobat Reader?"
                .Text = "Adobe Acrobat Reader Missing!"

                ' When the first open form reports InvokeRequired, the dialog is shown without an
                ' owner; otherwise cUtils.MdiMainForm owns it.
                If System.Windows.Forms.Application.OpenForms(0).InvokeRequired Then
                    .ShowDialog()
                Else
                    .ShowDialog(cUtils.MdiMainForm)
                End If

                If objMessage.ButtonClickedText = "&Get Acrobat Reader" Then

                    ie = New Utils.InternetExplorer
                    ie.OpenBrowser("https://get.adobe.com/reader/")
                    Return True
                End If
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetAcrobatReader.", ex)
        Finally
        End Try
    End Function


End Class
