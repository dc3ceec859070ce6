Option Explicit On
Option Strict On
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports C1.Win.C1FlexGrid
Imports Draderex.Utils

Partial Public Class SelectWizardControl
    Inherits AssistorTextBoxControl

    'Required by the Windows Form Designer

    ' Returns the valid field name
    Private Function zzFindShortestFieldName(FieldName As String, DataSet As String) As String
        Dim rslt As String
        Dim Drw() As DataRow
        Dim shortestName As String = ""
        Try
            ' Names of three characters or fewer are returned unchanged. On an exception, the
            ' result is Nothing.
            If FieldName.Length <= 3 Then Return FieldName

            ' Prefixes are tried from 3 characters up to one short of the full name. The first
            ' prefix that matches exactly one DataDict FieldId wins; for example, "DEPTNO" returns
            ' "DEP" if only one FieldId starts with "DEP".
            For i As Integer = 3 To FieldName.Length - 1

                Drw = mdsDataDictionary.Tables("DataDict").Select("FieldId Like '" & FieldName.Substring(0, i) & "%'")
                If (Not Drw Is Nothing AndAlso Drw.Length > 0) Then
                    If Drw.Length = 1 Then
                        ' The prefix is cut from the matched dictionary row, so the dictionary's
                        ' spelling is returned.
                        shortestName = Drw(0).Item("FieldId").ToString.Substring(0, i)
                        Exit For
                    End If
                End If

            Next

            ' If no prefix is unique, the full name is kept.
            If shortestName.Length = 0 Then
                Return FieldName
            Else
                Return shortestName
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindShortestFieldName.", ex)
        End Try
    End Function

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Try
            MyBase.OnResize(e)

            'Center the grid
            If Not mValues Is Nothing AndAlso mValues.Visible Then
                ' Centring is skipped while mValues is hidden or not yet created.
                mValues.Left = (Me.Width - mValues.Width) \ 2
                ' CaptionHeight is subtracted so the vertical centring allows for a title bar.
                ' Integer division rounds the offset down.
                mValues.Top = (Me.Height - SystemInformation.CaptionHeight - mValues.Height) \ 2 ' CaptionHeight is the height of the caption with system font
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnResize.", ex)
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()

                If Not mdsDataDictionary Is Nothing Then mdsDataDictionary.Dispose()
                If Not mdsCentralTables Is Nothing Then mdsCentralTables.Dispose()
                If Not mdsBulkTables Is Nothing Then mdsBulkTables.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    Private Sub UpdateSelectLabel()
        Dim NewStatement, FinalStatement As String
        Dim RowType As GridCols
        Dim r As Integer

        Try
            UpdateStatus("Verifying")
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            lblSelect.BackColor = System.Drawing.SystemColors.Control
            lblSelect.ForeColor = System.Drawing.SystemColors.ControlText
            cmdContinue.Enabled = True
            lblSelect.Text = ""
            ' Row 0 is the header. Columns 1, 2 and 3 hold field, operator and values.
            For r = 1 To fgSelect.Rows.Count - 1

                If IsRowValid(r, RowType) Then

                    'If we don't translate this, we could wind up with a string
                    'that has a number in it where the number had been allocated to
                    'the = operator
                    NewStatement = TranslateOperator(fgSelect(r, GridCols.Operators).ToString.Trim())

                    'build up the statement
                    If lblSelect.Text.Length = 0 Then
                        '"FIN <<   1602 >>"
                        lblSelect.Text = lblSelect.Text & fgSelect(r, GridCols.Fields).ToString.TrimEnd() & _
                                        Space(1) & NewStatement & Space(1) & _
                                        CleanValues(fgSelect(r, GridCols.Values).ToString.TrimEnd())
                    Else
                        '"   ,FIN < 1602 >"
                        lblSelect.Text = lblSelect.Text & Space(2) & _
                                        fgSelect(r, GridCols.Fields).ToString.TrimEnd() & Space(1) & _
                                        NewStatement & Space(1) & _
                                        CleanValues(fgSelect(r, GridCols.Values).ToString.TrimEnd())
                    End If

                    ' Resetting the three styles on every valid row clears any OverFlow or Error
                    ' colouring left from an earlier pass.
                    fgSelect.SetCellStyle(r, GridCols.Fields, mColFieldsStyle)
                    fgSelect.SetCellStyle(r, GridCols.Operators, mColOperatorsStyle)
                    fgSelect.SetCellStyle(r, GridCols.Values, mColValuesStyle)

                    ' Compaction happens in two steps: double spaces first, then ", " to ",". For
                    ' example, "FIN = 1602  DEPT = NE" (21 chars) becomes 20 chars after the first
                    ' Replace, which drops the two-space row separator to one. The compacted text
                    ' is written back, so later rows are appended to it.
                    If lblSelect.Text.Length > mMaxAllowedChars Then ' it won't fit in the textfield - the user will need to clean it up himself

                        FinalStatement = lblSelect.Text.Replace("  ", " ")
                        If FinalStatement.Length > mMaxAllowedChars Then

                            FinalStatement = FinalStatement.Replace(", ", ",")
                            If FinalStatement.Length > mMaxAllowedChars Then

                                'colour the row red
                                fgSelect.SetCellStyle(r, GridCols.Fields, "OverFlow")
                                fgSelect.SetCellStyle(r, GridCols.Operators, "OverFlow")
                                fgSelect.SetCellStyle(r, GridCols.Values, "OverFlow")

                                'colour the label red and disable OK button
                                lblSelect.BackColor = fgSelect.Styles("OverFlow").BackColor
                                lblSelect.ForeColor = fgSelect.Styles("OverFlow").ForeColor
                                UpdateStatus("Too many selected, exceeds max characters for field length.")

                                cmdContinue.Enabled = False
                            Else
                                lblSelect.Text = FinalStatement
                            End If
                        Else

                            lblSelect.Text = FinalStatement
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateSelectLabel.", ex)
        Finally
            ' "Ok" is set only if the status still reads "Verifying", so the overflow message from
            ' above stays visible.
            If lblStatus.Text = "Verifying" Then UpdateStatus("Ok")

            Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The operator cell may hold a symbol or a numeric code 1 to 6; for example, "3" gives "&gt;".
    ''' Nothing and unknown codes return "".
    ''' </summary>
    Private Function TranslateOperator(ByVal NumberOrOperator As String) As String
        Try
            If NumberOrOperator Is Nothing Then Return ""
            ' Anything already in mOperators is passed through unchanged, before the numeric codes
            ' are tried.
            If Array.IndexOf(mOperators, NumberOrOperator) > -1 Then Return NumberOrOperator

            Select Case NumberOrOperator
                Case "1"
                    Return "="
                Case "2"
                    Return "<>"
                Case "3"
                    Return ">"
                Case "4"
                    Return "<"
                Case "5"
                    Return "~"
                Case "6"
                    Return "|"
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TranslateOperator.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Only a "&lt;" followed by "&gt;" is joined, so "&lt; &gt;" returns "&lt;&gt;". Other runs
    ''' keep their spaces, and "&gt; &lt;" is returned as is. On an exception, the result is
    ''' Nothing.
    ''' </summary>
    Private Function CleanOperators(ByVal inStr As String) As String

        Dim rslt As String = ""

        Try
            ' get rid of extra white space between operators -> "> <" becomes "><"
            Dim aInStr() As Char = inStr.ToCharArray
            Dim bPreviousCharWasOperator As Boolean
            Dim cPreviousOperator As Char

            For i = 0 To aInStr.Length - 1

                If Array.IndexOf(mOperators, aInStr(i).ToString) > -1 Then
                    'current character is an operator

                    If bPreviousCharWasOperator Then
                        'previous character was also an operator so we have a sequence
                        'of operators
                        If cPreviousOperator = "<" AndAlso aInStr(i) = ">" Then

                            'trim trailing whitespace and append
                            rslt = rslt.TrimEnd() & aInStr(i)
                            cPreviousOperator = ">"c
                        Else
                            rslt = rslt & aInStr(i)
                        End If

                    Else
                        'previous character was not an operator, so we have now encountered 
                        'our first operator in a sequence of operators
                        '<-, <>, -<, <>, ]<, >[, >], [< <- note that you can have operator
                        'seq's greater than 2, i.e. <]< <- 3 operators in a seq
                        bPreviousCharWasOperator = True
                        cPreviousOperator = aInStr(i)
                        rslt = rslt & aInStr(i)

                    End If

                Else
                    'current character is not an operator (white space and alphanumeric)

                    If bPreviousCharWasOperator Then

                        ' The operator run stays open across spaces and ends only at the first
                        ' non-space, non-operator character.
                        If aInStr(i) <> " "c Then
                            'our sequence of operators is complete since a non white space 
                            'character has appeared

                            bPreviousCharWasOperator = False
                            rslt = rslt & aInStr(i)
                        Else
                            'if the previous characters were part of an operator seq, then
                            'keep all white space in the seq
                            rslt = rslt & aInStr(i)
                        End If

                    Else
                        'this current character is part of the description so just append
                        'the character
                        rslt = rslt & aInStr(i)
                    End If

                End If
            Next i

            Return rslt
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CleanOperators.", ex)
        End Try
    End Function

    Private Function CleanValues(ByVal InStr As String) As String
        '    Unix can handle string passed from MS
        '    such as "PL"",""AU", but a human cannot.
        '    MS purposefully entered this to confuse human.
        '    Need to be converted to the following for human to be able
        '    to understand it.

        '    MS           Human
        '    -----------  ----------
        '    "PL"",""AU"  "PL","AU"
        '    ""Banana ""  Banana 
        '    "Tree Tops " testing " space"

        ' Also removes leading and trailing spaces. otherwise when transfer to obs it is
        ' making many fields with blank (which it shouldnot)
        ' example, I was doing dept NE
        '    NE  "Tree Tops " testing " space"

        Dim rslt As String = ""
        Dim chrTmp As Char
        Dim theChars As Char()   ' holds a copy of each character in InStr
        Dim inQuotes As Boolean
        Dim QtChar As Char = ","c

        ' Example remove leading and trailing spaces -------------------------
        '    Value coming in:    "   PL""   ,  ""AU    "
        '    Value going out:    "PL","AU"

        Try
            ' Because commas become spaces before scanning, commas inside quotes turn into spaces
            ' too. Outside quotes, the comma branch below never sees a comma.
            InStr = InStr.Replace(",", " ") ' change all commas to spaces for clarity

            ' Trim removes the leading spaces, so a separator is never emitted before the first
            ' value.
            theChars = InStr.Trim().ToCharArray
            For i = 0 To theChars.Length - 1

                'look for flipping from in-quotes state
                If theChars(i) = """"c Then
                    If inQuotes Then
                        inQuotes = False
                    Else
                        inQuotes = True
                    End If
                End If

                'look for stuff to add to the rslt var
                If inQuotes Then

                    'if this is after a first quote, add each character
                    rslt = rslt & theChars(i)
                Else

                    If theChars(i) = ","c Then
                        ' if current char is a comma, only add it if it has a char after it
                        ' (should not occur, but you never know what a user might do
                        ' to try and lead a calculation)
                        If i < theChars.Length Then
                            If theChars(i + 1) <> " " Then
                                ' add char + a following QtChar

                                rslt = rslt & theChars(i) & QtChar
                            Else
                                ' add the first char
                                rslt = rslt & theChars(i)
                            End If
                        End If

                    ElseIf theChars(i) = " "c Then
                        ' if current char is  a space, only add it if there is a char before it
                        If i > 0 Then
                            ' Only the first space of a run outputs a comma, so "PL   AU" becomes
                            ' "PL,AU". Quoted text is kept verbatim with its quotes: "a b" c
                            ' becomes "a b",c.
                            If theChars(i - 1) <> " " Then
                                ' if the first char was a space, then replace it with a QtChar
                                rslt = rslt & QtChar
                            End If
                        End If

                    Else  ' add other chars
                        rslt = rslt & theChars(i)

                    End If
                End If
            Next

            'handle trailing blanks
            Return rslt.TrimEnd
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CleanValues.", ex)
        End Try
    End Function

    '  Does the same things as CleanValues except it does not put the
    '  delimiters around the field values, and it just fills in the
    '  values() array for the calling routine.
    ' Removes leading and trailing spaces also

    Private Function GetValues(ByVal inStr As String) As String()

        Dim QtChar As Char = ","c

        Dim theChars As Char() ' holds a copy of each character in InStr
        Dim bInQuotes As Boolean
        Dim sItem As String = String.Empty
        Dim sItems() As String
        Dim nItems As Integer

        ' Example remove leading and trailing spaces -------------------------
        '    Value coming in:    "   PL""   ,  ""AU    "
        '    Value going out:    "PL","AU"

        Try
            ' Commas are turned into spaces, so commas and spaces both act as item separators. For
            ' example, "PL  AU" gives the items PL and AU.
            inStr = inStr.Replace(",", " ") ' change all commas to spaces for clarity

            theChars = inStr.Trim().ToCharArray

            For i As Integer = 0 To theChars.Length - 1

                'Look for flipping from in-quotes state
                If theChars(i) = """"c Then
                    If bInQuotes Then
                        bInQuotes = False

                        sItem = sItem & """"
                        ReDim Preserve sItems(nItems)
                        sItems(nItems) = sItem
                        sItem = ""
                        nItems += 1

                    Else
                        bInQuotes = True
                    End If
                End If

                If bInQuotes Then

                    'We're inside a pair of quotes so add the char to the running item
                    'And do nothing else
                    sItem = sItem & theChars(i)

                ElseIf theChars(i) = ","c Then

                    'if current char is a comma, only add it if it has
                    'a char after it
                    If i < theChars.Length Then
                        If theChars(i + 1) <> " " Then

                            'Add additional parsed item
                            ReDim Preserve sItems(nItems)
                            sItems(nItems) = sItem
                            sItem = ""
                            nItems += 1
                        Else

                            'Comma is followed by a space so append it to the running item
                            sItem = sItem & theChars(i)
                        End If
                    End If

                ElseIf theChars(i) = " "c Then

                    'If current char is a space,
                    'only add it if it has
                    'a char before it (and it isn't followed by a space)
                    If i > 0 Then
                        If theChars(i - 1) <> " " AndAlso theChars(i - 1) <> """"c Then

                            'Add additional parsed item
                            ReDim Preserve sItems(nItems)
                            sItems(nItems) = sItem
                            sItem = ""
                            nItems += 1
                        End If
                    End If
                ElseIf theChars(i) <> """"c Then

                    'Add other characters to the running item
                    sItem = sItem & theChars(i)

                End If
            Next 'For i =
            ' The last item has no trailing separator, so it is stored here.
            If sItem.Length > 0 Then
                ReDim Preserve sItems(nItems)
                sItems(nItems) = sItem
            End If

            ' For empty or all-space input, no item is ever stored and Nothing is returned, not an
            ' empty array.
            Return sItems

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetValues.", ex)
        End Try

    End Function

    Private Function ValidateOperator(ByVal Row As Integer, ByVal Col As Integer) As Boolean
        Try
            ' This is an exact, case-sensitive match on the whole cell value. Surrounding spaces
            ' or a non-string value never match.
            Return Array.IndexOf(mOperators, fgSelect(Row, Col)) > -1
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateOperator.", ex)
        End Try
    End Function

    Private Function zzGetOperator(ByVal Row As Integer, ByVal Col As Integer) As String
        Dim TempString As String
        Dim sPos As Integer

        ' We are sure that the operator would've been passed through the
        ' clean operators rtn before it gets to here
        ' This is because the LoadGrid is calling CleanOperators

        Try
            ' The operator is the text before the first space; for example, "<> not equal" gives
            ' "<>". A cell without a space, or an empty cell, ends in the error dialog and returns
            ' Nothing.
            TempString = CType(fgSelect(Row, Col), String)
            sPos = TempString.IndexOf(" "c)
            If sPos > -1 Then
                Return TempString.Substring(0, sPos)
            Else
                Throw New Exception("Couldn't find a space between operator and description.")
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetOperator.", ex)
        End Try
    End Function

    Private Function GetMaxAllowedLength() As Integer
        Try
            ' (sofar, if Sel2 is there and i is not), then 255 chars are allowd into
            ' original (the first field Sel1) and only maxlenght into 2 (second field, sel2)
            ' in the ModifyTable screen 

            If Not mSelectWizardTextbox.Sel2 Is Nothing Then
                ' With a second box, the limit is the sum of both; for example, limits of 255 and
                ' 100 allow 355 characters.
                Return Me.AssistorTextBox.draderexMaxLength + mSelectWizardTextbox.Sel2.draderexMaxLength
            Else
                Return Me.AssistorTextBox.draderexMaxLength
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetMaxAllowedLength.", ex)
        End Try
    End Function

    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        'Validate contents of fgSelect, notify user of invalid grid contents
        'If no error is found, call UpdateSelectLabel to build the lblSelect.Text string

        Dim rn, cn As Integer
        Try

            If ValidateGridRows() Then

                UpdateSelectLabelAndHideForm()

            Else
                ' Only the first cell styled "Error", in row-then-column order, is selected and
                ' reported.
                For rn = 1 To fgSelect.Rows.Count - 1
                    For cn = 1 To fgSelect.Cols.Count - 1
                        If Not fgSelect.GetCellStyle(rn, cn) Is Nothing Then
                            If fgSelect.GetCellStyle(rn, cn).Name = "Error" Then

                                fgSelect.Select(rn, cn)

                                Dim msg As String = ""
                                ' Contains is case-sensitive. The status text is shown unless it
                                ' holds "OK".
                                If Not lblStatus.Text.Contains("OK") Then
                                    If lblStatus.Text.Trim.Length > 0 Then msg = lblStatus.Text
                                End If

                                If XtraMessageBox.Show(msg & vbNewLine & "Do you want to continue?", "Error Found", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                    UpdateSelectLabelAndHideForm()
                                Else
                                    UpdateStatus(msg)
                                End If
                                ' Leaving here, after either answer, skips ClearGridErrors and
                                ' ClearDirtyFlags, so the error styling stays on the grid.
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            End If

            ' This is reached when validation passed or no "Error" cell was found.
            ClearGridErrors()
            ClearDirtyFlags()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cmdContinue_Click.", ex)
        End Try
   End Sub

    Private Sub UpdateSelectLabelAndHideForm()
        Try
            UpdateSelectLabel()

            ' Splitting is used whenever either link exists; otherwise the whole statement goes
            ' into the single box.
            If Not mSelectWizardTextbox.Sel1 Is Nothing Or Not mSelectWizardTextbox.Sel2 Is Nothing Then
                'if the text is large enough that it overuns the first field, we need to break it
                'across the clarityTextbox and mclaritytextbox2 (sel2)

                BreakAcrossSel1AndSel2()
            Else
                'if it fits in the first field, just place the text there
                mSelectWizardTextbox.Text = lblSelect.Text
            End If
           
            Me.Hide()
            ' The dirty flag is cleared only after the text has been written and the form hidden.
            mIsDirty = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UpdateSelectLabelAndHideForm.", ex)
        End Try
    End Sub

    Private Sub InsertCRLFs()
        Try
            Dim rslt As String '// return string....to be returned
            Dim maxLineLength As Integer
            Dim length As Integer
            Dim i As Integer
            Dim labelText As String

            maxLineLength = Me.AssistorTextBox.draderexLength
            labelText = Me.lblSelect.Text

            ' Text no longer than draderexLength is copied unchanged.
            If labelText.Length > maxLineLength Then

                For i = 0 To labelText.Length - 1 '// loop until the enired strng is checked 

                    If maxLineLength + i > labelText.Length Then
                        length = labelText.LastIndexOf(" ", labelText.Length - 1, maxLineLength)
                    Else
                        length = labelText.LastIndexOf(" ", maxLineLength + i, maxLineLength)
                    End If

                    If length = -1 Then Exit For '// no further spaces found

                    If labelText.Length - i > maxLineLength Then
                        rslt = rslt & labelText.Substring(i, length - i) _
                            & vbNewLine
                    Else
                        rslt = rslt & labelText.Substring(i)
                        Exit For
                    End If

                    i = length

                Next
                '// handle a trailing <CR><LF>
                If rslt.EndsWith(vbNewLine) Then
                    ' This drops the two characters of vbNewLine.
                    rslt = rslt.Substring(0, rslt.Length - 2)
                End If

                Me.AssistorTextBox.Text = rslt
            Else

                Me.AssistorTextBox.Text = labelText
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in InsertCRLFs.", ex)
        End Try
    End Sub

    '<summary>checks the length of the current text, and fills in the replace 1 and replace 2 textboxes.</summary>

    Private Sub BreakAcrossSel1AndSel2()

        Dim SelCtrl As amsSelectWizardTextBox
        Dim Sel2 As amsSelectWizardTextBox

        Try


            ' mSelectWizardTextbox is either the first box (Sel2 set, Sel1 not) or the second
            ' (Sel1 set). If both links are set, neither branch assigns SelCtrl, and the next line
            ' ends in the error dialog.
            If mSelectWizardTextbox.Sel1 Is Nothing Then
                SelCtrl = mSelectWizardTextbox
                Sel2 = CType(mSelectWizardTextbox.Sel2, amsSelectWizardTextBox)
            ElseIf mSelectWizardTextbox.Sel2 Is Nothing Then
                Sel2 = mSelectWizardTextbox
                SelCtrl = CType(mSelectWizardTextbox.Sel1, amsSelectWizardTextBox)
            End If

            ' The split point comes only from the first box's limit. Whatever remains goes to Sel2
            ' without being checked against Sel2's own length.
            Dim charLimit As Integer = SelCtrl.draderexMaxLength
            SelCtrl.Text = "" : Sel2.Text = ""

            ' we know at this point that the textlength has now exceeded the limit of the 2 amstextboxs
            Dim labelText As String = lblSelect.Text.Trim
            ' Worked example with charLimit 10 and "FIN=1602,DEPT=NE" (16 chars): the scan meets
            ' the comma at index 8, so the first box gets "FIN=1602" and Sel2 gets ",DEPT=NE". The
            ' leading comma stays because Trim only strips spaces.
            If labelText.Length > charLimit Then  ' charlimit is too big, break between words, then copy to each textbox
                ' find best word spacer


                For i As Integer = charLimit To 0 Step -1
                    ' The scan runs from charLimit down to 0, so the first box never gets more
                    ' than charLimit characters. Substring(i, 1) at i = charLimit is in range
                    ' because labelText is longer. If no comma or space is found, both boxes are left
                    ' empty.
                    If labelText.Substring(i, 1) = "," Or labelText.Substring(i, 1) = " " Then

                        SelCtrl.Text = labelText.Substring(0, i).Trim
                        Sel2.Text = labelText.Substring(i).Trim
                        Exit For

                    End If
                Next

            Else
                SelCtrl.Text = labelText.Substring(0)
                Exit Sub
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in BreakAcrossSel1AndSel2.", ex)
        End Try
    End Sub

End Class
