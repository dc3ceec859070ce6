Imports System.Text.RegularExpressions

''' <summary>
''' Buffer control of a grid's e-mail column: a text box whose text is one or more e-mail
''' addresses separated by ";" or ",". Validation refuses an address that is not name@domain.
''' </summary>
Public Class draderexEmailTextBox
    Inherits draderexTextBox

    Private Shared ReadOnly AddressPattern As New Regex("^[^@\s;,]+@[^@\s;,]+\.[^@\s;,]+$")

    Protected Overrides Function Validate() As Boolean
        If Not MyBase.Validate() Then Return False
        For Each address As String In Text.Split(New Char() {";"c, ","c})
            address = address.Trim
            If address.Length > 0 AndAlso Not AddressPattern.IsMatch(address) Then
                garreFenString = "'" & address & "' is not a valid e-mail address."
                Return False
            End If
        Next
        Return True
    End Function
End Class
