Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports SoltaVel
Imports Draderex.Utils

''' <summary>
''' The client-side field edits of job screens: the processing specifications that a text box
''' carries in draderexEditRules (the statements the EditRules editor checks), together with the
''' field's type and data type. ScrnInitEnvironmentForm hands them over per field with
''' JobSetFieldEditRules after JobInitEditRules; before a screen buffer goes to the server,
''' ValidateFields runs them over the screen's fields. A failing edit marks the field in error,
''' shows its message in the screen's message line, puts the focus on the first field in error and
''' sets FieldRulesError, and the buffer is not sent.
'''
''' Per field, in screen order: a display field (D) is skipped; a required field (R) must not be
''' blank; a blank optional field (O) skips its edits, a process field (P) runs them anyway; then the
''' data type is checked (DIG digits, NUMn numbers with at most n decimals, IMPn numbers, MDY, DMY
''' and YMD dates), then the statements run in order, one per line:
'''   MINLEN n, IN a,b,c:d, NIN ..., MATCH pattern, CDIGIT 10|11, [operand] GT|LT|GE|LE|EQ|NE operand,
'''   $EMPTY, $STATE, each optionally followed by a quoted message;
'''   STRIP TRAILING|LEADING|ALL "c", FILL LEADING|TRAILING "c", JUSTIFY LEFT|RIGHT|CENTER, UPSHIFT;
'''   SET [field] TO expression (arithmetic through CExpressionEvaluator); CHANGE ... (form
'''   sequencing, the server's business); IF condition THEN statement [ELSE statement], where the
'''   lines below an IF or ELSE that are indented further belong to it; FAIL ["message"]; STOP.
''' Operands are numbers, quoted strings, names of fields on the screen, $TODAY and $LENGTH.
''' </summary>
Public Class FieldEditRulesHandler
    Implements IDisposable

    Private mClientForServerProcess As ClientForServerProcess
    Private mTraceEnabled As Boolean
    Private mFieldRulesError As Boolean
    ''' <summary>The statement lines of each screen; a FieldRule's TokenIndex points at its first.</summary>
    Private ReadOnly mTokens As New Dictionary(Of AmsFormPropertyExtention, List(Of String))

    Private Const EndOfFieldRules As String = Nothing

    Private Class EditFailure
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Private Class StopEdits
        Inherits Exception
    End Class

    Public Sub New(ByVal clientForServerProcess As ClientForServerProcess, ByVal traceEnabled As Boolean)
        mClientForServerProcess = clientForServerProcess
        mTraceEnabled = traceEnabled
    End Sub

    ''' <summary>The screen whose fields are edited; InitializeForm sets it on each SELECTFORM.</summary>
    Public Property AmsFormPropertyExtention As AmsFormPropertyExtention

    ''' <summary>True when the last ValidateFields found a field in error.</summary>
    Public ReadOnly Property FieldRulesError As Boolean
        Get
            Return mFieldRulesError
        End Get
    End Property

    ''' <summary>Forgets the edits of the current screen before they are set again.</summary>
    Public Sub JobInitEditRules()
        If AmsFormPropertyExtention Is Nothing Then Exit Sub
        AmsFormPropertyExtention.mFieldRules.Clear()
        mTokens(AmsFormPropertyExtention) = New List(Of String)
        mFieldRulesError = False
    End Sub

    ''' <summary>
    ''' Keeps one field's type, data type and statements (lines of text) for the current screen.
    ''' </summary>
    Public Sub JobSetFieldEditRules(ByVal fieldNumber As Integer, ByVal fieldType As draderexFieldTypes, ByVal dataType As draderexDataTypes, ByVal rules As String)
        If AmsFormPropertyExtention Is Nothing Then Exit Sub
        If Not mTokens.ContainsKey(AmsFormPropertyExtention) Then mTokens(AmsFormPropertyExtention) = New List(Of String)
        Dim tokens As List(Of String) = mTokens(AmsFormPropertyExtention)
        If AmsFormPropertyExtention.mFieldRules.Item(fieldNumber) IsNot Nothing Then
            DirectCast(AmsFormPropertyExtention.mFieldRules, IDictionary).Remove(fieldNumber)
        End If
        AmsFormPropertyExtention.mFieldRules.Create(fieldNumber, CShort(tokens.Count), fieldType, dataType)
        If rules IsNot Nothing Then
            For Each line As String In rules.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
                If line.Trim.Length > 0 Then tokens.Add(line.TrimEnd)
            Next
        End If
        tokens.Add(EndOfFieldRules)
        If mTraceEnabled Then GarreFenDlg.LogMessage("FieldEditRulesHandler: field " & fieldNumber & " edit rules set.")
    End Sub

    ''' <summary>
    ''' Runs every field's edits. Fields found in error are marked and FieldRulesError is set; the
    ''' first one's message is shown and it gets the focus.
    ''' </summary>
    Public Sub ValidateFields()
        mFieldRulesError = False
        If AmsFormPropertyExtention Is Nothing OrElse AmsFormPropertyExtention.FieldAndGridsByPosition Is Nothing Then Exit Sub
        Dim firstError As iDraderexBufferControl = Nothing
        Dim firstMessage As String = Nothing
        Try
            For i As Integer = 0 To AmsFormPropertyExtention.FieldAndGridsByPosition.Count - 1
                Dim field As iDraderexBufferControl = AmsFormPropertyExtention.FieldAndGridsByPosition(i)
                If field Is Nothing OrElse TypeOf field Is draderexGrid Then Continue For
                Dim rule As FieldRules.FieldRule = AmsFormPropertyExtention.mFieldRules.Item(field.draderexNumber)
                If rule Is Nothing Then Continue For
                Dim message As String = ValidateField(field, rule)
                If message IsNot Nothing Then
                    field.draderexHasError = True
                    field.garreFenString = message
                    If firstError Is Nothing Then
                        firstError = field
                        firstMessage = message
                    End If
                End If
            Next
            If firstError IsNot Nothing Then
                mFieldRulesError = True
                AmsFormPropertyExtention.FirstErrorField = firstError
                mClientForServerProcess.ScrnWriteMessage(firstMessage)
                Dim ctl As Control = TryCast(firstError, Control)
                If ctl IsNot Nothing AndAlso ctl.CanFocus Then ctl.Focus()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FieldEditRulesHandler.ValidateFields.", ex)
        End Try
    End Sub

    ''' <summary>Returns the message of the first failing edit of the field, or Nothing.</summary>
    Private Function ValidateField(ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule) As String
        Dim fieldType As draderexFieldTypes = field.draderexFieldType
        If fieldType = draderexFieldTypes.ftDisplay OrElse ReadonlyOf(field) Then Return Nothing
        Dim value As String = If(field.draderexTextBuffer, "")
        Try
            If value.Trim.Length = 0 Then
                If fieldType = draderexFieldTypes.ftRequired Then Return "A value is required."
                If fieldType = draderexFieldTypes.ftOptional Then Return Nothing
            Else
                Dim typeMessage As String = CheckDataType(value.Trim, rule.DataType)
                If typeMessage IsNot Nothing Then Return typeMessage
            End If
            Dim tokens As List(Of String) = Nothing
            If Not mTokens.TryGetValue(AmsFormPropertyExtention, tokens) Then Return Nothing
            Dim lines As New List(Of String)
            Dim index As Integer = rule.TokenIndex
            While index < tokens.Count AndAlso tokens(index) IsNot EndOfFieldRules
                lines.Add(tokens(index))
                index += 1
            End While
            RunBlock(lines, 0, lines.Count, field, rule)
        Catch failure As EditFailure
            Return failure.Message
        Catch stopped As StopEdits
        End Try
        Return Nothing
    End Function

#Region "Statements"

    Private Shared Function Indent(ByVal line As String) As Integer
        Return line.Length - line.TrimStart.Length
    End Function

    ''' <summary>Runs lines [first, last) of a field's statements.</summary>
    Private Sub RunBlock(ByVal lines As List(Of String), ByVal first As Integer, ByVal last As Integer, ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule)
        Dim i As Integer = first
        While i < last
            Dim line As String = lines(i).Trim
            Dim words As List(Of String) = SplitWords(line)
            If words.Count > 0 AndAlso words(0).ToUpperInvariant = "IF" Then
                Dim myIndent As Integer = Indent(lines(i))
                ' The lines indented below the IF (or its ELSE) form its branches.
                Dim thenEnd As Integer = i + 1
                While thenEnd < last AndAlso Indent(lines(thenEnd)) > myIndent
                    thenEnd += 1
                End While
                Dim elseStart As Integer = -1, elseEnd As Integer = thenEnd
                If thenEnd < last AndAlso Indent(lines(thenEnd)) = myIndent AndAlso SplitWords(lines(thenEnd).Trim).FirstOrDefault?.ToUpperInvariant = "ELSE" Then
                    elseStart = thenEnd
                    elseEnd = thenEnd + 1
                    While elseEnd < last AndAlso Indent(lines(elseEnd)) > myIndent
                        elseEnd += 1
                    End While
                End If
                Dim thenAt As Integer = words.FindIndex(Function(w) w.ToUpperInvariant = "THEN")
                Dim elseAt As Integer = words.FindIndex(Function(w) w.ToUpperInvariant = "ELSE")
                Dim conditionWords As List(Of String) = words.GetRange(1, If(thenAt < 0, words.Count, thenAt) - 1)
                If Condition(conditionWords, field, rule) Then
                    If thenAt >= 0 AndAlso thenAt < words.Count - 1 Then
                        Dim inline As List(Of String) = words.GetRange(thenAt + 1, If(elseAt > thenAt, elseAt, words.Count) - thenAt - 1)
                        RunStatement(inline, field, rule)
                    End If
                    RunBlock(lines, i + 1, thenEnd, field, rule)
                Else
                    If elseAt > thenAt AndAlso elseAt < words.Count - 1 Then
                        RunStatement(words.GetRange(elseAt + 1, words.Count - elseAt - 1), field, rule)
                    End If
                    If elseStart >= 0 Then
                        Dim elseWords As List(Of String) = SplitWords(lines(elseStart).Trim)
                        If elseWords.Count > 1 Then RunStatement(elseWords.GetRange(1, elseWords.Count - 1), field, rule)
                        RunBlock(lines, elseStart + 1, elseEnd, field, rule)
                    End If
                End If
                i = elseEnd
            Else
                If words.Count > 0 Then RunStatement(words, field, rule)
                i += 1
            End If
        End While
    End Sub

    Private Sub RunStatement(ByVal words As List(Of String), ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule)
        If words.Count = 0 Then Exit Sub
        Dim keyword As String = words(0).ToUpperInvariant
        Select Case keyword
            Case "FAIL"
                Throw New EditFailure(MessageOf(words, 1, "The value is not valid."))
            Case "STOP"
                Throw New StopEdits
            Case "CHANGE"
                ' Form sequencing (CHANGE CFORM/NFORM ...) is decided by the server.
            Case "SET"
                RunSet(words, field, rule)
            Case "STRIP", "FILL", "JUSTIFY", "UPSHIFT"
                RunFormatting(keyword, words, field)
            Case "ALPHABETIC", "ALPHANUMERIC", "CONSTANT", "IMP_DEC", "IMP_DEC_FILL", "INTEGER", "INTEGER_FILL",
                 "SIGN_DEC", "SIGN_DEC_FILL", "UNRESTRICTED", "MUST_FILL", "REQUIRED", "DEC_TYPE-EUR", "DEC_TYPE_US"
                RunConfiguration(keyword, field)
            Case Else
                Dim message As String = Nothing
                If Not EditHolds(words, field, rule, message) Then Throw New EditFailure(message)
        End Select
    End Sub

    Private Sub RunConfiguration(ByVal keyword As String, ByVal field As iDraderexBufferControl)
        Dim value As String = If(field.draderexTextBuffer, "").Trim
        Select Case keyword
            Case "ALPHABETIC"
                If Not Regex.IsMatch(value, "^[A-Za-z ]*$") Then Throw New EditFailure("Only letters are allowed.")
            Case "ALPHANUMERIC"
                If Not Regex.IsMatch(value, "^[A-Za-z0-9 ]*$") Then Throw New EditFailure("Only letters and digits are allowed.")
            Case "INTEGER", "INTEGER_FILL"
                If value.Length > 0 AndAlso Not Regex.IsMatch(value, "^[+-]?\d+$") Then Throw New EditFailure("A whole number is required.")
            Case "IMP_DEC", "IMP_DEC_FILL", "SIGN_DEC", "SIGN_DEC_FILL"
                If value.Length > 0 AndAlso Not Regex.IsMatch(value, "^[+-]?\d*\.?\d*[+-]?$") Then Throw New EditFailure("A number is required.")
            Case "MUST_FILL"
                If value.Length > 0 AndAlso value.Length < field.draderexMaxLength Then Throw New EditFailure("The field must be filled.")
            Case "REQUIRED"
                If value.Length = 0 Then Throw New EditFailure("A value is required.")
        End Select
    End Sub

    Private Sub RunFormatting(ByVal keyword As String, ByVal words As List(Of String), ByVal field As iDraderexBufferControl)
        Dim value As String = If(field.draderexTextBuffer, "")
        Dim original As String = value
        Dim how As String = If(words.Count > 1, words(1).ToUpperInvariant, "")
        Dim ch As Char = " "c
        If words.Count > 2 AndAlso IsQuoted(words(2)) AndAlso Unquote(words(2)).Length > 0 Then ch = Unquote(words(2))(0)
        Select Case keyword
            Case "UPSHIFT"
                value = value.ToUpperInvariant
            Case "STRIP"
                Select Case how
                    Case "LEADING" : value = value.TrimStart(ch)
                    Case "ALL" : value = value.Replace(ch, "")
                    Case Else : value = value.TrimEnd(ch)
                End Select
            Case "FILL"
                Dim width As Integer = Math.Max(field.draderexMaxLength, value.Length)
                If how = "LEADING" Then value = value.Trim.PadLeft(width, ch) Else value = value.Trim.PadRight(width, ch)
            Case "JUSTIFY"
                Dim width As Integer = Math.Max(field.draderexMaxLength, value.Trim.Length)
                Select Case how
                    Case "RIGHT" : value = value.Trim.PadLeft(width)
                    Case "CENTER"
                        Dim t As String = value.Trim
                        value = t.PadLeft(t.Length + (width - t.Length) \ 2).PadRight(width)
                    Case Else : value = value.Trim
                End Select
        End Select
        If value <> original Then SetFieldValue(field, value)
    End Sub

    Private Sub RunSet(ByVal words As List(Of String), ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule)
        Dim toAt As Integer = words.FindIndex(Function(w) w.ToUpperInvariant = "TO")
        If toAt < 1 OrElse toAt = words.Count - 1 Then Exit Sub
        Dim target As iDraderexBufferControl = field
        If toAt = 2 Then
            Dim named As iDraderexBufferControl = FieldByName(words(1))
            If named IsNot Nothing Then target = named
        End If
        Dim expression As List(Of String) = words.GetRange(toAt + 1, words.Count - toAt - 1)
        Dim result As String
        If expression.Count = 1 Then
            result = OperandValue(expression(0), field)
        Else
            Dim infix As New StringBuilder
            For Each w As String In expression
                If "+-*/%()".Contains(w) Then
                    infix.Append(w)
                Else
                    Dim v As String = OperandValue(w, field).Trim
                    If Not IsNumber(v) Then Throw New EditFailure("'" & w & "' is not a number.")
                    infix.Append(ToNumber(v).ToString(CultureInfo.InvariantCulture))
                End If
                infix.Append(" ")
            Next
            Dim evaluator As New CExpressionEvaluator
            evaluator.Expression = infix.ToString
            Dim number As Double = evaluator.Evaluate()
            result = FormatNumber(number, target)
        End If
        SetFieldValue(target, result)
    End Sub

#End Region

#Region "Edits and conditions"

    ''' <summary>A condition is an edit that holds, $EMPTY, or NOT before either.</summary>
    Private Function Condition(ByVal words As List(Of String), ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule) As Boolean
        If words.Count = 0 Then Return True
        If words(0).ToUpperInvariant = "NOT" Then Return Not Condition(words.GetRange(1, words.Count - 1), field, rule)
        Dim ignored As String = Nothing
        Return EditHolds(words, field, rule, ignored)
    End Function

    ''' <summary>
    ''' Runs one edit on the field. Returns False with the edit's message (the quoted one given, or
    ''' a default) when it fails.
    ''' </summary>
    Private Function EditHolds(ByVal words As List(Of String), ByVal field As iDraderexBufferControl, ByVal rule As FieldRules.FieldRule, ByRef message As String) As Boolean
        Dim value As String = If(field.draderexTextBuffer, "").Trim
        Dim keyword As String = words(0).ToUpperInvariant
        Select Case keyword
            Case "MINLEN"
                Dim n As Integer = CInt(ToNumber(OperandValue(Arg(words, 1), field)))
                message = MessageOf(words, 2, "At least " & n & " characters are required.")
                Return value.Length >= n
            Case "IN", "NIN"
                Dim inList As Boolean = False
                For Each item As String In ListItems(words, field)
                    Dim range() As String = item.Split(":"c)
                    If range.Length = 2 Then
                        If Compare(value, range(0), rule) >= 0 AndAlso Compare(value, range(1), rule) <= 0 Then inList = True
                    ElseIf Compare(value, item, rule) = 0 Then
                        inList = True
                    End If
                Next
                message = MessageOf(words, 2, If(keyword = "IN", "The value is not one of those allowed.", "The value is not allowed."))
                Return If(keyword = "IN", inList, Not inList)
            Case "MATCH"
                message = MessageOf(words, 2, "The value does not have the required form.")
                Return Regex.IsMatch(value, "^(?:" & PatternToRegex(Unquote(Arg(words, 1))) & ")$")
            Case "CDIGIT"
                Dim modulus As Integer = If(words.Count > 1 AndAlso IsNumber(words(1)), CInt(words(1)), 10)
                message = MessageOf(words, If(words.Count > 1 AndAlso IsNumber(words(1)), 2, 1), "The check digit is wrong.")
                Return CheckDigitHolds(value, modulus)
            Case "$EMPTY"
                message = MessageOf(words, 1, "The field must be empty.")
                If words.Count > 1 AndAlso Not IsQuoted(words(1)) Then Return OperandValue(words(1), field).Trim.Length = 0
                Return value.Length = 0
            Case "$STATE"
                message = MessageOf(words, 1, "The value is not a state code.")
                Return StateCodes.Contains(value.ToUpperInvariant)
        End Select
        ' A comparison: [left] OP right ["message"]; the field itself when no left operand is given.
        Dim opAt As Integer = words.FindIndex(Function(w) Operators.Contains(w.ToUpperInvariant))
        If opAt = 0 OrElse opAt = 1 Then
            Dim left As String = If(opAt = 0, value, OperandValue(words(0), field).Trim)
            Dim right As String = OperandValue(Arg(words, opAt + 1), field).Trim
            Dim c As Integer = Compare(left, right, rule)
            message = MessageOf(words, opAt + 2, "The value must be " & OperatorText(words(opAt).ToUpperInvariant) & " " & right & ".")
            Select Case words(opAt).ToUpperInvariant
                Case "GT" : Return c > 0
                Case "LT" : Return c < 0
                Case "GE" : Return c >= 0
                Case "LE" : Return c <= 0
                Case "EQ", "=" : Return c = 0
                Case "NE" : Return c <> 0
            End Select
        End If
        Throw New EditFailure("Unknown edit '" & String.Join(" ", words) & "'.")
    End Function

    Private Shared ReadOnly Operators As String() = {"GT", "LT", "GE", "LE", "EQ", "NE", "="}

    Private Shared Function OperatorText(ByVal op As String) As String
        Select Case op
            Case "GT" : Return "greater than"
            Case "LT" : Return "less than"
            Case "GE" : Return "at least"
            Case "LE" : Return "at most"
            Case "NE" : Return "other than"
            Case Else : Return "equal to"
        End Select
    End Function

    Private Shared ReadOnly StateCodes As New HashSet(Of String)(("AL AK AZ AR CA CO CT DE DC FL GA HI ID IL IN IA KS KY LA ME MD MA MI MN MS MO MT NE NV NH NJ NM NY NC ND OH OK OR PA RI SC SD TN TX UT VT VA WA WV WI WY AS GU MP PR VI").Split(" "c))

    ''' <summary>The items of an IN/NIN list: "a,b,c:d" may be split over several words.</summary>
    Private Function ListItems(ByVal words As List(Of String), ByVal field As iDraderexBufferControl) As List(Of String)
        Dim items As New List(Of String)
        For i As Integer = 1 To words.Count - 1
            If IsQuoted(words(i)) AndAlso i = words.Count - 1 AndAlso i > 1 Then Exit For
            For Each part As String In words(i).Split(","c)
                If part.Length = 0 Then Continue For
                Dim range() As String = part.Split(":"c)
                If range.Length = 2 Then
                    items.Add(OperandValue(range(0), field).Trim & ":" & OperandValue(range(1), field).Trim)
                Else
                    items.Add(OperandValue(part, field).Trim)
                End If
            Next
        Next
        Return items
    End Function

    ''' <summary>
    ''' The pattern characters of MATCH: a letter, d digit, u upper-case letter, l lower-case letter,
    ''' b blank, ? any character; [x] optional, {x} repeated, x,y either; !c or a quoted character
    ''' stands for itself, as does any other character.
    ''' </summary>
    Private Shared Function PatternToRegex(ByVal pattern As String) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        While i < pattern.Length
            Dim c As Char = pattern(i)
            Select Case c
                Case "a"c : sb.Append("[A-Za-z]")
                Case "d"c : sb.Append("[0-9]")
                Case "u"c : sb.Append("[A-Z]")
                Case "l"c : sb.Append("[a-z]")
                Case "b"c : sb.Append(" ")
                Case "?"c : sb.Append(".")
                Case "["c : sb.Append("(?:")
                Case "]"c : sb.Append(")?")
                Case "{"c : sb.Append("(?:")
                Case "}"c : sb.Append(")*")
                Case ","c : sb.Append("|")
                Case "!"c
                    i += 1
                    If i < pattern.Length Then sb.Append(Regex.Escape(pattern(i).ToString))
                Case Else : sb.Append(Regex.Escape(c.ToString))
            End Select
            i += 1
        End While
        Return sb.ToString
    End Function

    ''' <summary>Modulus 10 (the doubling method) or modulus 11 (weights 2, 3, ... from the right).</summary>
    Private Shared Function CheckDigitHolds(ByVal value As String, ByVal modulus As Integer) As Boolean
        If Not Regex.IsMatch(value, "^\d{2,}$") Then Return False
        Dim digits As String = value.Substring(0, value.Length - 1)
        Dim check As Integer = AscW(value(value.Length - 1)) - 48
        Dim sum As Integer = 0
        If modulus = 11 Then
            For i As Integer = 0 To digits.Length - 1
                sum += (AscW(digits(digits.Length - 1 - i)) - 48) * (i + 2)
            Next
            Dim expected As Integer = (11 - sum Mod 11) Mod 11
            Return expected < 10 AndAlso expected = check
        End If
        For i As Integer = 0 To digits.Length - 1
            Dim d As Integer = AscW(digits(digits.Length - 1 - i)) - 48
            If i Mod 2 = 0 Then
                d *= 2
                If d > 9 Then d -= 9
            End If
            sum += d
        Next
        Return (10 - sum Mod 10) Mod 10 = check
    End Function

#End Region

#Region "Values"

    Private Shared Function Arg(ByVal words As List(Of String), ByVal index As Integer) As String
        If index < words.Count Then Return words(index)
        Throw New EditFailure("An edit statement is incomplete: " & String.Join(" ", words))
    End Function

    Private Shared Function MessageOf(ByVal words As List(Of String), ByVal index As Integer, ByVal defaultMessage As String) As String
        For i As Integer = index To words.Count - 1
            If IsQuoted(words(i)) Then Return Unquote(words(i))
        Next
        Return defaultMessage
    End Function

    Private Shared Function IsQuoted(ByVal word As String) As Boolean
        Return word.Length >= 2 AndAlso word.StartsWith("""") AndAlso word.EndsWith("""")
    End Function

    Private Shared Function Unquote(ByVal word As String) As String
        If IsQuoted(word) Then Return word.Substring(1, word.Length - 2)
        Return word
    End Function

    ''' <summary>Splits a statement into words; a quoted text is one word.</summary>
    Private Shared Function SplitWords(ByVal line As String) As List(Of String)
        Dim words As New List(Of String)
        For Each m As Match In Regex.Matches(line, """[^""]*""|[^\s]+")
            words.Add(m.Value)
        Next
        Return words
    End Function

    ''' <summary>The value of an operand: a quoted text, a number, $TODAY, $LENGTH or a field's value.</summary>
    Private Function OperandValue(ByVal word As String, ByVal field As iDraderexBufferControl) As String
        If IsQuoted(word) Then Return Unquote(word)
        Select Case word.ToUpperInvariant
            Case "$TODAY"
                Return DateTime.Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
            Case "$LENGTH"
                Return If(field.draderexTextBuffer, "").Trim.Length.ToString(CultureInfo.InvariantCulture)
        End Select
        If IsNumber(word) Then Return word
        Dim named As iDraderexBufferControl = FieldByName(word)
        If named IsNot Nothing Then Return If(named.draderexTextBuffer, "")
        Return word
    End Function

    Private Function FieldByName(ByVal name As String) As iDraderexBufferControl
        If AmsFormPropertyExtention Is Nothing OrElse AmsFormPropertyExtention.FieldsAndGridColsByAmsName Is Nothing Then Return Nothing
        Dim found As Object = AmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item(name.ToUpperInvariant)
        If found Is Nothing Then found = AmsFormPropertyExtention.FieldsAndGridColsByAmsName.Item(name)
        Return TryCast(found, iDraderexBufferControl)
    End Function

    Private Shared Function IsNumber(ByVal text As String) As Boolean
        Dim d As Double
        Return Double.TryParse(text.Replace(",", "").Replace("$", ""), NumberStyles.Float, CultureInfo.InvariantCulture, d)
    End Function

    Private Shared Function ToNumber(ByVal text As String) As Double
        Return Double.Parse(text.Replace(",", "").Replace("$", ""), NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Compares as numbers or dates when both sides are, else as upper-cased text.</summary>
    Private Shared Function Compare(ByVal left As String, ByVal right As String, ByVal rule As FieldRules.FieldRule) As Integer
        If IsNumber(left) AndAlso IsNumber(right) Then Return ToNumber(left).CompareTo(ToNumber(right))
        Dim l, r As Date
        If ParseDate(left, rule.DataType, l) AndAlso ParseDate(right, rule.DataType, r) Then Return l.CompareTo(r)
        Return String.Compare(left.ToUpperInvariant, right.ToUpperInvariant, StringComparison.Ordinal)
    End Function

    ''' <summary>The field's data type: the message when the value does not fit it, else Nothing.</summary>
    Private Shared Function CheckDataType(ByVal value As String, ByVal dataType As draderexDataTypes) As String
        Select Case dataType
            Case draderexDataTypes.dtDig
                If Not Regex.IsMatch(value, "^\d+$") Then Return "Only digits are allowed."
            Case draderexDataTypes.dtNum
                If Not IsNumber(value) Then Return "A number is required."
            Case draderexDataTypes.dtNum0 To draderexDataTypes.dtNum9
                Dim decimals As Integer = dataType - draderexDataTypes.dtNum0
                If Not Regex.IsMatch(value.Replace(",", "").Replace("$", ""), "^[+-]?\d*(\.\d{0," & decimals & "})?[+-]?$") OrElse Not Regex.IsMatch(value, "\d") Then
                    Return If(decimals = 0, "A whole number is required.", "A number with at most " & decimals & " decimals is required.")
                End If
            Case draderexDataTypes.dtImp To draderexDataTypes.dtImp9
                If Not Regex.IsMatch(value.Replace(",", "").Replace("$", ""), "^[+-]?\d*\.?\d*[+-]?$") OrElse Not Regex.IsMatch(value, "\d") Then Return "A number is required."
            Case draderexDataTypes.dtMDY, draderexDataTypes.dtDMY, draderexDataTypes.dtYMD
                Dim d As Date
                If Not ParseDate(value, dataType, d) Then Return "A valid date is required."
        End Select
        Return Nothing
    End Function

    Private Shared Function ParseDate(ByVal text As String, ByVal dataType As draderexDataTypes, ByRef result As Date) As Boolean
        Dim digits As String = Regex.Replace(text, "[^0-9]", "")
        Dim order As String
        Select Case dataType
            Case draderexDataTypes.dtDMY : order = "ddMM"
            Case draderexDataTypes.dtYMD : order = "YMD"
            Case Else : order = "MMdd"
        End Select
        Dim formats As String()
        If order = "YMD" Then
            formats = {"yyMMdd", "yyyyMMdd"}
        Else
            formats = {order & "yy", order & "yyyy"}
        End If
        If Regex.IsMatch(text, "[/\-.]") Then
            Dim parts() As String = text.Split("/"c, "-"c, "."c)
            If parts.Length = 3 AndAlso parts.All(Function(p) Regex.IsMatch(p, "^\d+$")) Then
                If order = "YMD" Then
                    digits = parts(0).PadLeft(2, "0"c) & parts(1).PadLeft(2, "0"c) & parts(2).PadLeft(2, "0"c)
                Else
                    digits = parts(0).PadLeft(2, "0"c) & parts(1).PadLeft(2, "0"c) & parts(2)
                End If
            End If
        End If
        Return Date.TryParseExact(digits, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
    End Function

    Private Shared Function FormatNumber(ByVal number As Double, ByVal target As iDraderexBufferControl) As String
        Dim decimals As Integer = 0
        Dim tb As draderexTextBox = TryCast(target, draderexTextBox)
        If tb IsNot Nothing AndAlso tb.draderexDataType >= draderexDataTypes.dtNum0 AndAlso tb.draderexDataType <= draderexDataTypes.dtNum9 Then
            decimals = tb.draderexDataType - draderexDataTypes.dtNum0
        ElseIf number <> Math.Floor(number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        End If
        Return number.ToString("F" & decimals, CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub SetFieldValue(ByVal field As iDraderexBufferControl, ByVal value As String)
        field.draderexTextBuffer = value
        Dim ctl As Control = TryCast(field, Control)
        If ctl IsNot Nothing AndAlso ctl.Text <> value Then ctl.Text = value
        field.draderexFieldChanged = True
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        mTokens.Clear()
        AmsFormPropertyExtention = Nothing
        mClientForServerProcess = Nothing
    End Sub

End Class
