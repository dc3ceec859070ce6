''' <summary>
''' Takes the arguments of MessageBox.Show and shows the message through Visual Basic's MsgBox. The
''' buttons, icon and default button enums hold the very values of the MsgBoxStyle flags, and
''' MsgBox's results those of DialogResult, so they pass across as they are.
''' </summary>
Public NotInheritable Class MessageBoxToVB6MsgBox

    Public Shared Function Show(ByVal text As String,
                                ByVal caption As String,
                                ByVal buttons As MessageBoxButtons,
                                ByVal icon As MessageBoxIcon,
                                ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        Dim style As MsgBoxStyle = CType(buttons, MsgBoxStyle) Or CType(icon, MsgBoxStyle) Or CType(defaultButton, MsgBoxStyle)
        Return CType(MsgBox(text, style, caption), DialogResult)
    End Function

End Class
