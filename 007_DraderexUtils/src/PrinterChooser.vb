' Shows installed printers in a list and makes the chosen one available through PrinterName.
' Loading fills the list and selects the first entry, and that selection runs the change handler,
' which sets the name. Closing with any DialogResult other than OK clears the name, so a caller
' reads Nothing after a cancel.
Imports System.Drawing.Printing

Public Class PrinterChooser

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim mPrinterName As String

    Public Property PrinterName() As String
        Get
            Return mPrinterName
        End Get
        Set(ByVal Value As String)
            mPrinterName = Value
        End Set
    End Property

    Private Sub PrinterChooser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iCount As Integer
        Try
            lstPrinters.Items.Clear()
            lstPrinters.Text = ""
            For iCount = 0 To PrinterSettings.InstalledPrinters.Count - 1
                lstPrinters.Items.Add(PrinterSettings.InstalledPrinters(iCount))
            Next
            ' Setting SelectedIndex raises SelectedIndexChanged, so PrinterName holds the first
            ' printer even if the user never clicks. With no printers installed, nothing is
            ' selected and the name keeps its earlier value.
            If lstPrinters.Items.Count > 0 Then lstPrinters.SelectedIndex = 0
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel.Printers.Load", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Clears the name here as well as in Closing, so a cancel leaves Nothing whatever
        ' DialogResult the button sets.
        mPrinterName = Nothing
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub PrinterChooser_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Any close other than OK counts as a cancel.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then mPrinterName = Nothing
    End Sub

    Private Sub lstPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPrinters.SelectedIndexChanged
        ' Every selection change copies the item's text, so the property always matches the
        ' highlighted printer.
        mPrinterName = lstPrinters.SelectedItem.ToString
    End Sub
End Class
