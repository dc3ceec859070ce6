Imports System.Drawing.Printing

''' <summary>
''' Buffer control of a grid's printer column: a text box that completes the names of the
''' printers installed on this machine and accepts only one of them (or nothing where the field
''' is optional). draderexTextBox raises AutoEnter on each change for this type when
''' draderexAutoEnterField is set, so a chosen printer goes to the server at once.
''' </summary>
Public Class draderexPrintersTextBox
    Inherits draderexTextBox

    Public Sub New()
        MyBase.New()
        Dim names As New AutoCompleteStringCollection
        For Each printerName As String In PrinterSettings.InstalledPrinters
            names.Add(printerName)
        Next
        Me.AutoCompleteCustomSource = names
        Me.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    Protected Overrides Function Validate() As Boolean
        If Not MyBase.Validate() Then Return False
        Dim printerName As String = Text.Trim
        If printerName.Length = 0 Then Return True
        For Each installed As String In PrinterSettings.InstalledPrinters
            If String.Compare(installed, printerName, True) = 0 Then Return True
        Next
        garreFenString = "Printer '" & printerName & "' is not installed."
        Return False
    End Function
End Class
