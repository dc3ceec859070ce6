Imports SoltaVel
Imports Xunit

''' <summary>
''' The keyed fields of a screen, each on a screen form as a screen DLL lays it out, typed
''' into through the control's own key handling and checked the way the host (026) checks a field
''' before it sends the buffer (draderexValidate, garreFenString, draderexTextBuffer).
''' </summary>
Public Class FieldControlsTests

    Private Shared Sub Type(ByVal box As draderexTextBox, ByVal keys As String)
        For Each ch As Char In keys
            box.ValidateKeyPress(New KeyPressEventArgs(ch))
        Next
    End Sub

    <Fact>
    Public Sub TextBox_TakesPrintableKeysUpToItsLength_AndARequiredFieldMustBeFilled()
        Using f As New ScreenForm
            Dim t = f.Add(New draderexTextBox With {.draderexMaxLength = 4, .draderexFieldType = Main.draderexFieldTypes.ftRequired}, 10, 10)
            f.Show()
            Type(t, "AB" & ChrW(1) & "CDE")
            Assert.Equal("ABCD", t.Text)
            Assert.Equal("ABCD", t.draderexTextBuffer)
            Assert.True(t.draderexFieldChanged)
            Assert.True(t.draderexValidate())

            t.Text = "   "
            Assert.False(t.draderexValidate())
            Assert.Equal("The required field is empty.", t.garreFenString)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub TextBox_BackspaceOverASelection_ClearsTheSelectedText()
        Using f As New ScreenForm
            Dim t = f.Add(New draderexTextBox With {.draderexMaxLength = 5}, 10, 10)
            f.Show()
            Type(t, "ABCDE")
            t.SelectionStart = 1
            t.SelectionLength = 3
            Type(t, ControlChars.Back)
            ' Overtype, the default mode, keeps the field's width.
            Assert.Equal("A   E", t.Text)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub DateBox_AcceptsSixDigitDates_TurnsShortcutsIntoDates_AndRefusesBadOnes()
        Using f As New ScreenForm
            Dim d = f.Add(New draderexDateBox With {.draderexMaxLength = 6}, 10, 10)
            f.Show()
            Type(d, "123124")
            Assert.Equal("123124", d.Text)
            Assert.True(d.draderexValidate())

            d.Text = ""
            Type(d, "T")
            Assert.Equal(Format(Draderex.Utils.cUtils.GetDateTime, "MMddyy"), d.Text)

            d.Text = "133124"
            Assert.False(d.draderexValidate())
            Assert.Equal("Not a valid date.", d.garreFenString)
            d.Text = "1231"
            Assert.False(d.draderexValidate())
            Assert.Equal("Date should be 6 digits long entered without slashes or dashes.", d.garreFenString)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub Numeric_KeepsToItsDigitsAndSignRules()
        Using f As New ScreenForm
            Dim n = f.Add(New DRADEREXNumeric With {.DigitsToLeftOfDecimal = 3, .DecimalDigits = 2, .AllowLessThanZero = False, .draderexMaxLength = 7}, 10, 10)
            f.Show()
            n.Text = "123.45"
            Assert.True(n.draderexValidate())
            n.Text = "1234"
            Assert.False(n.draderexValidate())
            Assert.Equal("4 integer digits exceed limit (3).", n.garreFenString)
            n.Text = "1.234"
            Assert.False(n.draderexValidate())
            Assert.Equal("3 fractional digits exceed limit (2).", n.garreFenString)
            n.Text = "-5"
            Assert.False(n.draderexValidate())
            Assert.Equal("A negative number is not allowed.", n.garreFenString)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub Numeric_CountsOnlyTheIntegerDigitsInItsMessage()
        Using f As New ScreenForm
            Dim n = f.Add(New DRADEREXNumeric With {.DigitsToLeftOfDecimal = 3, .DecimalDigits = 2, .draderexMaxLength = 7}, 10, 10)
            f.Show()
            n.Text = "-1234.5"
            Assert.False(n.draderexValidate())
            Assert.Equal("4 integer digits exceed limit (3).", n.garreFenString)
            n.Text = "1234.5"
            Assert.False(n.draderexValidate())
            Assert.Equal("4 integer digits exceed limit (3).", n.garreFenString)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub Numeric_ReadsThePointAsTheDecimalPoint_WhateverTheRegionalSettings()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using f As New ScreenForm
                Dim n = f.Add(New DRADEREXNumeric With {.DigitsToLeftOfDecimal = 4, .DecimalDigits = 2, .draderexMaxLength = 8}, 10, 10)
                Dim other = f.Add(New draderexTextBox, 10, 40)
                f.Show()
                f.ActiveControl = n
                n.Text = "12.5"
                f.ActiveControl = other
                Assert.Equal("12.50", n.Text.Trim())
                Assert.Empty(ScreenForm.ErrorDialogs())
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub DropDown_ListsItsChoices_AndTheSelectedCodeIsTheBuffer()
        Using f As New ScreenForm
            Dim dd = f.Add(New draderexDropDown, 10, 10)
            Dim sent As New List(Of String)
            AddHandler dd.ProcessControl, Sub(ctl, ua) sent.Add(ctl.draderexTextBuffer)
            dd.draderexChoices = "A-Active;I-Inactive;H-On hold"
            f.Show()
            ' An optional field gets a None row first.
            Assert.Equal({"None", "Active", "Inactive", "On hold"}, dd.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())

            dd.draderexTextBuffer = "I"
            Assert.Equal("Inactive", dd.Text)
            dd.draderexAutoEnterField = True
            dd.SelectedIndex = 3
            Assert.Equal("H", dd.draderexTextBuffer)
            Assert.Equal({"H"}, sent.ToArray())

            dd.draderexFieldType = Main.draderexFieldTypes.ftRequired
            Assert.Equal("Active", dd.Items(0).ToString())
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub DropDown_EnterBeforeAnyChoiceIsPicked_IsSentAsEnter()
        Using f As New ScreenForm
            Dim dd = f.Add(New draderexDropDown, 10, 10)
            Dim actions As New List(Of iDraderexBufferControl.UserAction)
            AddHandler dd.ProcessControl, Sub(ctl, ua) actions.Add(ua)
            dd.draderexChoices = "A-Active;I-Inactive"
            f.Show()
            Assert.Equal(-1, dd.SelectedIndex)

            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dd, {New KeyEventArgs(Keys.Enter)})
            Assert.Equal({iDraderexBufferControl.UserAction.EnterKey}, actions.ToArray())
            Assert.True(dd.draderexFieldChanged)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub ChoiceAndCheckBox_PutTheirKeyLetterInTheBuffer()
        Using f As New ScreenForm
            Dim ch = f.Add(New DRADEREXChoice With {.Size = New Size(200, 60)}, 10, 10)
            ch.Choices = "A _Apple;P _Pear"
            ch.draderexTextBuffer = "P"
            Dim cb = f.Add(New amsCheckbox With {.Text = "Taxable"}, 10, 80)
            f.Show()
            Dim buttons = ch.Controls.OfType(Of RadioButton)().ToList()
            Assert.Equal(2, buttons.Count)
            Assert.True(buttons(1).Checked)

            buttons(0).PerformClick()
            Assert.Equal("A", ch.draderexTextBuffer)
            Assert.True(ch.draderexFieldChanged)

            cb.amsTextBuffer = "Y"
            Assert.True(cb.Checked)
            cb.Checked = False
            Assert.Equal("N", cb.amsTextBuffer)
            Assert.True(cb.amsFieldChanged)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub Choice_PicksNoChoiceOnAFunctionKey()
        Using f As New ScreenForm
            Dim ch = f.Add(New DRADEREXChoice With {.Size = New Size(200, 60)}, 10, 10)
            ch.Choices = "A _Apple;P _Pear"
            ch.draderexTextBuffer = "A"
            f.Show()
            Dim buttons = ch.Controls.OfType(Of RadioButton)().ToList()
            ' F1 pressed on the Apple button; its key code is that of "p".
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(buttons(0), {New KeyEventArgs(Keys.F1)})
            Assert.Equal("A", ch.draderexTextBuffer)
            Assert.False(ch.draderexFieldChanged)
            Assert.True(buttons(0).Checked)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub EditRulesEditor_AcceptsACheckDigitRule()
        ScreenForm.UseMainForm()
        Using ed As New EditRules
            ed.Show()
            Dim rules = ModalDialogs.Find(Of TextBox)(ed, "TextBox1")
            For Each rule In {"CDIGIT 10", "CDIGIT 11 ""The check digit is wrong.""", "CDIGIT 10" & vbCrLf & "MINLEN 4"}
                rules.Text = rule & vbCrLf
                ModalDialogs.Find(Of Button)(ed, "cmdCheckSyntax").PerformClick()
                Assert.True(ModalDialogs.Find(Of Label)(ed, "lblOK").Visible, rule & ": " & ModalDialogs.Find(Of Label)(ed, "lblError").Text)
            Next
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub TenKeyAdder_ClearButtonClearsTheTapeAndTheTotal()
        Using f As New ScreenForm
            Dim n = f.Add(New DRADEREXNumeric With {.DigitsToLeftOfDecimal = 5, .DecimalDigits = 2, .draderexMaxLength = 8}, 10, 10)
            f.Show()
            n.ShowAssistorForm()
            Dim adder As Form = Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "TenKeyAdderForm")
            Dim input = ModalDialogs.Find(Of TextBox)(adder, "mtbInput")
            Dim tape = ModalDialogs.Find(Of TextBox)(adder, "mtbEntry")
            Dim press = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            input.Text = "12.50"
            press.Invoke(input, {New KeyPressEventArgs("+"c)})
            Assert.Contains("12.50 +", tape.Text)
            ModalDialogs.Find(Of Button)(adder, "Button1").PerformClick()
            ' As the C key: the tape starts again from a zero line, and the total is zero.
            Assert.Equal("0.00 C" & vbCrLf, tape.Text)
            Assert.Equal("", input.Text)
            Assert.Equal(0.0F, CSng(CallByName(input, "RunningTotal", CallType.Get)))
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class
