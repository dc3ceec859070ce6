Public Class SendForm

#Region "Class Constants"

    ''' <summary>
    ''' All three suffixes are exactly three characters with no leading dot.
    ''' EnsureValidFileTypeSuffix relies on that length when it looks for an existing extension.
    ''' </summary>
    Private Const ARF_FILE_TYPE_SUFFIX As String = "arf"
    Private Const PDF_FILE_TYPE_SUFFIX As String = "pdf"
    Private Const TXT_FILE_TYPE_SUFFIX As String = "txt"

#End Region '  Class Constants

#Region "Private Class Variables"

    Private mstrOriginalFileName As String

#End Region ' Private Class Variables

#Region "Class Procedures"

    ''' <summary>
    ''' Rewrites mtxtRenameFileTo in place, so the box itself holds the final name when the dialog
    ''' closes.
    ''' </summary>
    Private Sub EnsureValidFileTypeSuffix()
        ' Ensure tailing file type suffix is set properly.
        Dim strFileTypeSuffix As String = GetFileTypeSuffix()

        ' An empty box falls back to the name captured in OnLoad. For example, "C:\r\out" with PDF
        ' gives "C:\r\out.pdf". That name is used as is, so "out.arf" becomes "out.arf.pdf".
        If mtxtRenameFileTo.Text.Equals(String.Empty) Then
            ' No fname specified. Use original fname with new suffix.
            Dim strbName As New System.Text.StringBuilder
            strbName.Append(mstrOriginalFileName)
            strbName.Append(".")
            strbName.Append(strFileTypeSuffix)
            ' Set Fname (pathname as default).
            mtxtRenameFileTo.Text = strbName.ToString()
            Exit Sub
        End If
        ' GET LENGTHS
        ' Set fname text box to ensure proper file extension type.
        ' Otherwise RV cannot perform the file save.
        Dim intNameLen As Integer = mtxtRenameFileTo.Text.Length

        ' FIND SUFFIX SEPERATION POINT
        ' Find the Name/File-extension border
        Dim intSeperationPoint As Integer = mtxtRenameFileTo.Text.LastIndexOf("."c)

        ' ENSURE TRAILING SUFFIX IS VALID OR SET IT
        Dim strbValidName As System.Text.StringBuilder


        ' Examples with PDF chosen: "out" gives "out.pdf". "out.doc" (dot at 3, which is 7-4)
        ' gives "out.pdf". "out.PDF" is left as typed because case is ignored. "out." gives
        ' "out.pdf". "out.pd" (dot at 3, length 6) falls to the last branch and gives
        ' "out.pd.pdf".
        If intSeperationPoint < 0 Then
            ' No seperator, therefor NO EXTENSION
            ' Add file extension seperator and current to Fname.
            mtxtRenameFileTo.Text += "." + strFileTypeSuffix

        ElseIf intSeperationPoint = intNameLen - 4 Then
            ' Name Seperator correctly placed assume extension is present
            ' Set the extension or overwrite it;
            ' Check current extension against preferred extension.
            If mtxtRenameFileTo.Text.Substring(intSeperationPoint + 1, 3).ToUpper.Equals(strFileTypeSuffix.ToUpper) = False Then
                ' Not equal
                ' Add file extension seperator and current to Fname.
                strbValidName = New System.Text.StringBuilder
                ' Keeps everything up to and including the dot, and swaps only the three
                ' characters after it.
                strbValidName.Append(mtxtRenameFileTo.Text.Substring(0, intSeperationPoint + 1))
                strbValidName.Append(strFileTypeSuffix)
                mtxtRenameFileTo.Text = strbValidName.ToString()
            End If

        ElseIf intSeperationPoint = intNameLen - 1 Then
            ' Name ends at the extension seperator
            ' Just exclude extension seperator
            ' Add file extension seperator and current to Fname.
            mtxtRenameFileTo.Text += strFileTypeSuffix

        Else
            ' No extension
            ' Add file extension seperator and current to Fname.
            mtxtRenameFileTo.Text += "." + strFileTypeSuffix
        End If
    End Sub


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try
            MyBase.OnLoad(e)

            ' PDF is the default, so a format is chosen before OK. The user cannot clear every
            ' radio button in the group, so the empty result of GetFileTypeSuffix is not expected
            ' after this.
            mrbPDF.Checked = True

            ' Captures whatever text the box holds when the form loads. It becomes the base name
            ' if the user empties the box.
            mstrOriginalFileName = mtxtRenameFileTo.Text
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in SendForm.OnLoad.", ex)
        End Try  'Try

    End Sub
#End Region ' Class Procedures

#Region "Event Handlers"

    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        ' If renaming, ensure all characters are valid.
        Try
            Dim astrBadCharacters As String()
            ' New String(8) gives nine elements, indices 0 to 8.
            astrBadCharacters = New String(8) {"\", "/", ":", "*", "?", "<", ">", "|", """"}

            Dim strCharacterSet As String
            Dim strCharacter As String
            For Each strCharacterSet In astrBadCharacters
                If mtxtRenameFileTo.Text.Contains(strCharacterSet) Then
                    ' The loop variable is reused to build the full list for the message. Return
                    ' follows at once, so the outer loop never sees the changed value.
                    strCharacterSet = ""
                    For Each strCharacter In astrBadCharacters
                        strCharacterSet += strCharacter + " "
                    Next
                    DevExpress.XtraEditors.XtraMessageBox.Show("File name must not contain: " + strCharacterSet, _
                                                                "Invalid character in file name.", _
                                                                MessageBoxButtons.OK, _
                                                                MessageBoxIcon.Error, _
                                                                MessageBoxDefaultButton.Button1)
                    ' Returning leaves DialogResult unset, so the dialog stays open for the user
                    ' to correct the name.
                    Return
                End If
            Next

            ' Ensure trailing file type suffix is set properly.
            EnsureValidFileTypeSuffix()

            ' Return results to SendFileMultipleReport so it can
            ' properly set the file name and type.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in TalmeLio:mbtnOK_Click. ", ex)
        End Try   'Try
    End Sub

#End Region ' Event Handlers


#Region "Get File Type Suffix"

    Private Function GetFileTypeSuffix() As String
        Dim strFileTypeSuffix As String

        If mrbARF.Checked Then
            strFileTypeSuffix = ARF_FILE_TYPE_SUFFIX
        ElseIf mrbPDF.Checked Then
            strFileTypeSuffix = PDF_FILE_TYPE_SUFFIX
        ElseIf mrbText.Checked Then
            strFileTypeSuffix = TXT_FILE_TYPE_SUFFIX
        Else
            ' Reached only if no format button is checked. The suffix is then empty and names end
            ' in a bare dot.
            strFileTypeSuffix = String.Empty
        End If

        Return strFileTypeSuffix
    End Function


#End Region ' Get File Type Suffix



End Class
