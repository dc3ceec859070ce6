' Lets the user pick a print layout, a print method and six header and footer fields for a grid,
' and exposes the choices through read-only properties once the form closes. Load fills both combo
' boxes, preselects the layout stored on draderexGrid and the preview method, and fills default
' header text from the current form's caption and a timestamp. Changing the layout writes it
' straight back to draderexGrid, while the print method stays only in this form. Print joins each
' row's left, center and right fields with tabs into HeaderStr and FooterStr, then closes; Cancel
' closes without building them.
Imports System.Windows.Forms

Public Class PrintGrid

    ''' <summary>
    ''' Holds ActualSize, FitToPage or FitToPageWidth and is kept in step with cboLayout by its
    ''' SelectedIndexChanged handler.
    ''' </summary>
    Private mLayoutFlag As C1.Win.C1FlexGrid.PrintGridFlags
    ''' <summary>
    ''' Holds ShowPageSetupDialog, ShowPreviewDialog or ShowPrintDialog, following cboPrintMethod.
    ''' </summary>
    Private mPrintMethod As C1.Win.C1FlexGrid.PrintGridFlags

    ''' <summary>
    ''' Both strings stay unset until Print is clicked, so after Cancel HeaderStr and FooterStr
    ''' still return Nothing.
    ''' </summary>
    Private mHeaderStr As String
    Private mFooterStr As String

    ReadOnly Property LayoutFlag() As C1.Win.C1FlexGrid.PrintGridFlags
        Get
            Return mLayoutFlag
        End Get
    End Property

    ReadOnly Property PrintMethod() As C1.Win.C1FlexGrid.PrintGridFlags
        Get
            Return mPrintMethod
        End Get
    End Property

    ReadOnly Property HeaderStr() As String
        Get
            Return mHeaderStr
        End Get
    End Property

    ReadOnly Property FooterStr() As String
        Get
            Return mFooterStr
        End Get
    End Property

    Private Sub Print_Grid_Load(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MyBase.Load

        Dim intPos As Integer

        Try
            ' The item order must match the index cases in cboLayout_SelectedIndexChanged.
            cboLayout.Items.AddRange(New String() {"Actual Size", _
                                                   "Fit to Page", _
                                                   "Fit to Page Width"})

            ' This default is overwritten when SelectedIndex is set below and the change event
            ' runs.
            mLayoutFlag = C1.Win.C1FlexGrid.PrintGridFlags.ActualSize

            ' The layout stored on draderexGrid is preselected, and any unknown value falls back to
            ' Actual Size.
            Select Case draderexGrid.LayoutFlag
                Case C1.Win.C1FlexGrid.PrintGridFlags.ActualSize
                    cboLayout.SelectedIndex = 0
                Case C1.Win.C1FlexGrid.PrintGridFlags.FitToPage
                    cboLayout.SelectedIndex = 1
                Case C1.Win.C1FlexGrid.PrintGridFlags.FitToPageWidth
                    cboLayout.SelectedIndex = 2
                Case Else
                    cboLayout.SelectedIndex = 0
            End Select

            ' The item order must match the index cases in cboPrintMethod_SelectedIndexChanged.
            cboPrintMethod.Items.AddRange(New String() {"Show Page Setup Dialog", "Show Preview", "Show Print Dialog"})
            cboPrintMethod.SelectedIndex = 1

            ' Index 1 has already set this through the change event; the assignment repeats the
            ' same preview default.
            mPrintMethod = C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog

            If Not (Draderex.Utils.cUtils.CrntDraderexForm Is Nothing) AndAlso Draderex.Utils.cUtils.CrntDraderexForm.Text.Length > 0 Then

                ' Only the first hyphen counts, so a caption "App - Orders" gives position 4 and
                ' the header "Orders", and text after any later hyphen is kept.
                intPos = Draderex.Utils.cUtils.CrntDraderexForm.Text.IndexOf("-")

                If intPos > -1 Then
                    txtHdrLeft.Text = Draderex.Utils.cUtils.CrntDraderexForm.Text.Substring(intPos + 1).Trim()
                Else
                    txtHdrLeft.Text = Draderex.Utils.cUtils.CrntDraderexForm.Text
                End If
            Else
                txtHdrLeft.Text = "My Grid"
            End If
            txtHdrCenter.Text = "Centered Header"
            ' The right header defaults to the time the dialog opened, not the time of printing.
            txtHdrRight.Text = Format(Draderex.Utils.cUtils.GetDateTime, "MM-dd-yy hh:mm:ss")
            txtFooterLeft.Text = ""
            txtFooterCenter.Text = ""
            ' The placeholders are left unfilled here and reach FooterStr as literal text.
            txtFooterRight.Text = "Page {0} of {1}"

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in " & _
                                            "SoltaVel.PrintGrid.Load", _
                                            ex)
        End Try
    End Sub

    Private Sub cboLayout_SelectedIndexChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles cboLayout.SelectedIndexChanged

        ' An index of -1 matches no case, so the flag keeps its previous value and that value is
        ' still written back.
        Select Case cboLayout.SelectedIndex
            Case 0
                mLayoutFlag = C1.Win.C1FlexGrid.PrintGridFlags.ActualSize
            Case 1
                mLayoutFlag = C1.Win.C1FlexGrid.PrintGridFlags.FitToPage
            Case 2
                mLayoutFlag = C1.Win.C1FlexGrid.PrintGridFlags.FitToPageWidth
        End Select

        ' The layout is written back to draderexGrid at once, including when Load preselects it, so
        ' the choice is kept even if the dialog is cancelled. The print method is not written
        ' back.
        draderexGrid.LayoutFlag = mLayoutFlag
    End Sub

    Private Sub cboPrintMethod_SelectedIndexChanged(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles cboPrintMethod.SelectedIndexChanged

        Select Case cboPrintMethod.SelectedIndex
            Case 0
                mPrintMethod = C1.Win.C1FlexGrid.PrintGridFlags.ShowPageSetupDialog
            Case 1
                mPrintMethod = C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog
            Case 2
                mPrintMethod = C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog
        End Select
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles cmdCancel.Click

        Close()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles cmdPrint.Click

        Try
            ' Empty fields still add their tab so each part keeps its column: left "Orders", empty
            ' center and right "R" give "Orders", two tabs, then "R".
            If txtHdrLeft.Text.Length > 0 Then
                mHeaderStr = txtHdrLeft.Text & vbTab
            Else
                mHeaderStr = vbTab
            End If
            If txtHdrCenter.Text.Length > 0 Then
                mHeaderStr = mHeaderStr & txtHdrCenter.Text & vbTab
            Else
                mHeaderStr = mHeaderStr & vbTab
            End If
            If txtHdrRight.Text.Length > 0 Then
                mHeaderStr = mHeaderStr & txtHdrRight.Text
            End If

            ' The footer is built the same way as the header, with the left, center and right
            ' fields in order.
            If txtFooterLeft.Text.Length > 0 Then
                mFooterStr = txtFooterLeft.Text & vbTab
            Else
                mFooterStr = mFooterStr & vbTab
            End If
            If txtFooterCenter.Text.Length > 0 Then
                mFooterStr = mFooterStr & txtFooterCenter.Text & vbTab
            Else
                mFooterStr = mFooterStr & vbTab
            End If
            If txtFooterRight.Text.Length > 0 Then
                mFooterStr = mFooterStr & txtFooterRight.Text
            End If

            ' Closing does not clear the fields, so the caller reads the properties after the form
            ' closes.
            Close()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in " & _
                                            "SoltaVel.PrintGrid.cmdPrint_Click", _
                                            ex)
        End Try
    End Sub

End Class
