' Spool-destination dialog that turns its checkbox and text choices into a semicolon-separated
' directive string and writes it into the inherited AssistorTextBox. Load fills the printer list
' and matches each text box's enabled state to its checkbox, and the CheckedChanged handlers keep
' them matched. OK composes the string and hides the form, while Cancel only hides it.
Imports System.Drawing.Printing
Public Class WizardSpoolFile
    Inherits SoltaVel.AssistorTextBoxForm

    ''' <summary>
    ''' Inbox overrides everything else. Otherwise the string is a print part, then a preview part,
    ''' then optional email and list parts. For example, print on with printer LAB, preview off and
    ''' email x gives "Printer=LAB;NOV;Email=x;".
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim tbAssistor As draderexWizardTextBox
            Dim strText As String
            tbAssistor = Me.AssistorTextBox
            If chkInbox.Checked = True Then
                strText = "Inbox=ME;"
            Else
                'Printers
                If chkPrint.Checked = True And cboPrinters.SelectedIndex > -1 Then strText = "Printer=" & cboPrinters.SelectedItem & ";"
                ' Print requested with no printer chosen gives an empty P= entry.
                If chkPrint.Checked = True And cboPrinters.SelectedIndex = -1 Then strText = "P=;"
                ' Exactly one of the three print conditions sets strText, so the later parts
                ' always append to a set value.
                If chkPrint.Checked = False Then strText = "NOP;"
                'Preview
                If chkPreview.Checked Then
                    strText = strText & "V;"
                Else
                    strText = strText & "NOV;"
                End If
                'Email
                If chkEmail.Checked Then strText = strText & "Email=" & txtEmail.Text & ";"
                'Distribution List
                If chkDistList.Checked Then strText = strText & "DistList=" & txtDistList.Text & ";"
            End If
            tbAssistor.Text = strText
            Me.Hide()
        Catch myException As Exception
            ' An exception skips Hide, so the dialog stays open after the error is shown.
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel.WizardSpoolFile.cmdOk_Click", myException)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the target text box unchanged.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub
    Private Sub SpoolFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim intIndex As Integer
            Try
                txtDistList.Enabled = chkDistList.Checked
                txtEmail.Enabled = chkEmail.Checked
                cboPrinters.Items.Clear()
                cboPrinters.Text = ""
                ' The list is refilled on each load from the printers installed at that time.
                For intIndex = 0 To PrinterSettings.InstalledPrinters.Count - 1
                    cboPrinters.items.Add(PrinterSettings.InstalledPrinters(intIndex))
                Next
            Catch myException As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel.WizardSpoolFile.SpoolFileLoad", myException)
            End Try
        Finally

        End Try
    End Sub

    Private Sub chkEmail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEmail.CheckedChanged
        txtEmail.Enabled = chkEmail.Checked
    End Sub

    Private Sub chkDistList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDistList.CheckedChanged
        txtDistList.Enabled = chkDistList.Checked
    End Sub
    Private Sub chkInbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInbox.CheckedChanged
        ' With Inbox checked the other outputs are ignored, so their controls are disabled, but
        ' the email and list text boxes keep their own state.
        cboPrinters.Enabled = Not chkInbox.Checked
        chkPreview.Enabled = Not chkInbox.Checked
        chkPrint.Enabled = Not chkInbox.Checked
        chkEmail.Enabled = Not chkInbox.Checked
        chkDistList.Enabled = Not chkInbox.Checked
    End Sub

End Class
