' Turns an infix arithmetic string into a space-separated postfix string when Expression is set,
' and computes that postfix with a value stack when Evaluate is called. One character tokenizer
' does the scanning: it runs once to space out operators and parentheses, again to feed a
' recursive-descent parser that emits postfix in precedence order, and a third time inside
' Evaluate. The tokenizer cursor, the parser lookahead token and the stack are shared fields, so
' an instance handles one expression at a time. Expression must be set before Evaluate. Most
' routines catch exceptions, report them through Utils.GarreFenDlg.ShowError and fall through with
' default results.
Option Explicit On

Imports Ams

Friend NotInheritable Class CExpressionEvaluator
    '------------------------------------------------------------------
    'Operators that we will use
    '------------------------------------------------------------------
    Private Const mcstrMult As String = "*"
    Private Const mcstrDiv As String = "/"
    Private Const mcstrMod As String = "%"
    Private Const mcstrPower As String = "^"
    Private Const mcstrAdd As String = "+"
    Private Const mcstrSub As String = "-"
    Private Const mcstrLParen As String = "("
    Private Const mcstrRParen As String = ")"
    ''' <summary>
    ''' Unary minus and subtraction share "-". In the postfix text a lone "-" is subtraction, while
    ''' a "-" glued to the front of another token marks negation of that token.
    ''' </summary>
    Private Const mcstrUnaryMinus As String = "-"
    ''' <summary>
    ''' The parser drops a leading "+" outright, so it never reaches the postfix text as a sign.
    ''' </summary>
    Private Const mcstrUnaryPlus As String = "+"

    '------------------------------------------------------------------
    'Functions that we will use
    '------------------------------------------------------------------
    Private Const mcstrSin As String = "sin"
    Private Const mcstrCos As String = "cos"
    Private Const mcstrTan As String = "tan"
    ''' <summary>
    ''' Function names are compared with lowercased tokens, because HandleToken lowercases every
    ''' character it collects. "SIN" therefore matches too. "atn" is evaluated with Math.Atan.
    ''' </summary>
    Private Const mcstrAtan As String = "atn"
    Private Const mcstrExp As String = "exp"
    Private Const mcstrLog As String = "log"

    '------------------------------------------------------------------
    'Constants that we will use
    '------------------------------------------------------------------
    Private Const mcstrPi As String = "pi"
    ''' <summary>
    ''' The parser passes "pi" and "e" through as ordinary tokens. Only Evaluate replaces them with
    ''' these values.
    ''' </summary>
    Private Const mcdblPi As Double = 3.14159265358979 'Enough places 
    Private Const mcstrE As String = "e"
    Private Const mcdblE As Double = 2.718282 'Enough places


    '------------------------------------------------------------------
    'Local variable(s) to hold property value(s)
    Private m_strExpression As String 'local copy
    ''' <summary>
    ''' Rebuilt each time Expression is set. For example, "2*(3+4)" becomes "2 3 4 + * ", with every
    ''' token followed by one space.
    ''' </summary>
    Private m_strPostfix As String

    'Module-level variables used in several routines 
    Private mstrToken As String
    ''' <summary>
    ''' Receives the separator from GetNextToken calls made after the first pass. Once separators
    ''' are cleared it stays empty, and its value is not read.
    ''' </summary>
    Private mstrSeparatorUsed As String
    ''' <summary>
    ''' Only ConvertToPostfix sets this, so Evaluate's tokenizing depends on Expression having been
    ''' assigned first.
    ''' </summary>
    Private mstrWhiteSpaceChars As String 'Define whitespace chars
    ''' <summary>
    ''' Switched between passes: operators and parentheses during spacing, then empty, so that only
    ''' spaces split tokens.
    ''' </summary>
    Private mstrSeparatorChars As String 'Define separator chars


    '------------------------------------------------------------------
    'Definitions and values used by the parsing code
    '------------------------------------------------------------------
    Private Enum tokTokenState
        ''' <summary>
        ''' tokWhiteSpace means no token has started yet. tokToken means characters are being
        ''' collected. tokUndefined means whitespace has ended a token, so the next token character
        ''' stops the scan.
        ''' </summary>
        tokWhiteSpace
        tokToken
        tokUndefined
    End Enum
    Private meState As tokTokenState
    Private mstrCurrentChar As String
    Private mstrInternalToken As String
    Private mlngLen As Integer
    ''' <summary>
    ''' A 1-based cursor into mstrTokenText, read with Mid. Scanning stops once it passes mlngLen.
    ''' </summary>
    Private mlngPos As Integer
    Private mstrTokenText As String


    '------------------------------------------------------------------
    'Local variable(s) to hold property value(s)
    '------------------------------------------------------------------
    Private mavarData() As Object
    ''' <summary>
    ''' Holds both the count of values on the stack and the index of the next free slot.
    ''' </summary>
    Private mintTop As Integer 'Indicates end of stack
    ''' <summary>
    ''' ReDim with this bound creates indices 0 through 200, which is 201 slots.
    ''' </summary>
    Private Const mcintSizeStack As Short = 200


    Private Enum tokCharType
        tokWhiteSpaceChar
        tokSeparatorChar
        tokTokenChar
    End Enum

    ''' <summary>
    ''' Allocates the stack and empties it. The constructor calls this once.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Try
            'Set stack size and reset top
            ReDim mavarData(mcintSizeStack)
            mintTop = 0
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.Class_Initialize_Renamed", excep)
        End Try
    End Sub

    ''' <summary>
    ''' Class initializer (constructor)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Setting the value empties the stack and converts at once, so Postfix is current right after
    ''' assignment, and values left from an earlier evaluation are never popped.
    ''' </summary>
    Public Property Expression() As String
        Get
            Expression = m_strExpression
        End Get
        Set(ByVal Value As String)
            mintTop = 0
            m_strExpression = Value
            ConvertToPostfix()
        End Set
    End Property

    Public ReadOnly Property Postfix() As String
        Get
            Postfix = m_strPostfix
        End Get
    End Property

    ''' <summary>
    ''' Scans the postfix left to right, pushing values and letting each operator or function pop
    ''' its operands and push the result. For example, "2 3 4 + * " pushes 2, 3 and 4; "+" pops 4
    ''' and 3 and pushes 7; "*" pops 7 and 2 and pushes 14. The last value popped is the result, and
    ''' an exception yields 0.
    ''' </summary>
    Public Function Evaluate() As Double
        Dim varFirst As Double
        Dim varSecond As Double
        Dim varResult As Double
        Dim flagUnaryMinus As Boolean
        Dim strToken As String

        Try

            ' An expression that is empty or only whitespace evaluates to 0 without scanning.
            If Trim(m_strPostfix) = "" Then
                Evaluate = 0
                Exit Function
            End If

            'Use space as separator (need to define before call to SetTokenString)
            mstrSeparatorChars = vbNullString

            'Set token string to our postfixed string from before
            '(reset mlngPos and such)
            SetTokenString(m_strPostfix)


            'Loop until there are no more tokens returned
            While GetNextToken(strToken, mstrSeparatorUsed)
                ' Binary operators are matched before the negation check, so a lone "-" always
                ' subtracts and only longer tokens starting with "-" are negations.
                Select Case strToken
                    Case mcstrMult, mcstrAdd, mcstrDiv, mcstrSub, mcstrPower, mcstrMod
                        'Need to evaluate
                        PopResult(varSecond)
                        PopResult(varFirst)
                        Select Case strToken
                            Case mcstrAdd
                                varResult = varFirst + varSecond
                            Case mcstrMult
                                varResult = varFirst * varSecond
                            Case mcstrDiv
                                ' This is Double division, so a zero divisor produces infinity or
                                ' NaN rather than an exception.
                                varResult = varFirst / varSecond
                            Case mcstrSub
                                varResult = varFirst - varSecond
                            Case mcstrPower
                                varResult = varFirst ^ varSecond
                            Case mcstrMod
                                ' Mod on Doubles keeps the fractional remainder with the sign of
                                ' the dividend, for example 7.5 % 2 = 1.5.
                                varResult = varFirst Mod varSecond
                        End Select
                        PushResult(varResult)
                    Case Else
                        ' The "-" prefix that ParseFactor adds is removed here, so the rest of the
                        ' token can be looked up by name or converted as a number.
                        If Mid(strToken, 1, 1) = mcstrUnaryMinus Then
                            flagUnaryMinus = True
                            strToken = Right(strToken, Len(strToken) - 1)
                        Else
                            flagUnaryMinus = False
                        End If
                        Select Case strToken
                            Case mcstrSin, mcstrCos, mcstrTan, mcstrAtan, mcstrExp, mcstrLog
                                'Need to evaluate
                                PopResult(varFirst)
                                Select Case strToken
                                    Case mcstrSin
                                        varResult = Math.Sin(varFirst)
                                    Case mcstrCos
                                        varResult = Math.Cos(varFirst)
                                    Case mcstrTan
                                        varResult = Math.Tan(varFirst)
                                    Case mcstrAtan
                                        varResult = Math.Atan(varFirst)
                                    Case mcstrExp
                                        varResult = Math.Exp(varFirst)
                                    Case mcstrLog
                                        ' Math.Log is the natural logarithm.
                                        varResult = Math.Log(varFirst)
                                End Select
                                If flagUnaryMinus Then
                                    varResult = -varResult
                                End If
                                PushResult(varResult)
                            Case mcstrPi, mcstrE
                                'It is a constant
                                Select Case strToken
                                    Case mcstrPi
                                        varResult = mcdblPi
                                    Case mcstrE
                                        varResult = mcdblE
                                End Select
                                If flagUnaryMinus Then
                                    varResult = -varResult
                                End If
                                PushResult(varResult)
                            Case Else
                                ' Tokens that are neither numbers nor known names push nothing.
                                ' This includes the empty token produced by trailing spaces.
                                If IsNumeric(strToken) Then
                                    'It is a number
                                    '(positive or negative?)
                                    If flagUnaryMinus Then
                                        varResult = -CDbl(strToken)
                                    Else
                                        varResult = CDbl(strToken)
                                    End If
                                    PushResult(varResult)
                                End If
                        End Select
                End Select
            End While

            ' After the loop the result should be the only value left. If the stack is empty,
            ' PopResult supplies 0.
            PopResult(varFirst)
            Evaluate = varFirst
            Exit Function
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.Evaluate.", excep)
        End Try
    End Function

    ''' <summary>
    ''' Separators are tested before whitespace. When the separator set is empty, InStr returns 0,
    ''' so that test never matches.
    ''' </summary>
    Private Function CharType() As tokCharType
        Try
            If InStr(mstrSeparatorChars, mstrCurrentChar) > 0 Then
                CharType = tokCharType.tokSeparatorChar
            ElseIf InStr(mstrWhiteSpaceChars, mstrCurrentChar) > 0 Then
                CharType = tokCharType.tokWhiteSpaceChar
            Else
                CharType = tokCharType.tokTokenChar
            End If
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.CharType.", excep)
        End Try
    End Function


    ''' <summary>
    ''' Runs in two passes. The first re-emits every token and separator followed by a space. The
    ''' second re-tokenizes that text on spaces alone and drives the parser, which appends to
    ''' m_strPostfix.
    ''' </summary>
    Private Sub ConvertToPostfix()
        Dim strNewExpression As String, strToken As String, strSeparatorUsed As String

        Try
            mstrSeparatorChars = "*/+-%^()" 'Setup separators
            mstrWhiteSpaceChars = " " 'Setup whitespace chars
            m_strPostfix = "" 'Reset

            SetTokenString(m_strExpression) 'Initialize token extraction

            'Loop until there are no more tokens
            'Strip out separators and set up 
            'postfix order. I.E., convert infix to 
            'postfix notation
            While GetNextToken(strToken, strSeparatorUsed)
                If strToken <> vbNullString Then
                    strNewExpression = strNewExpression & strToken & " "
                End If
                If strSeparatorUsed <> vbNullString Then
                    strNewExpression = strNewExpression & strSeparatorUsed & " "
                End If
            End While
            ' Clearing the separators before re-tokenizing makes "(", "-" and the other operators
            ' come back as tokens of their own between spaces.
            mstrSeparatorChars = ""
            'Copy new expression to string to tokenize
            SetTokenString(strNewExpression)

            'Gets us started by retrieving first token
            GetNextToken(mstrToken, mstrSeparatorUsed) 'Used in ParseExpression
            ParseExpression()
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.ConvertToPostfix.", excep)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when it is called with the cursor already past the end. Otherwise it
    ''' returns True even if the token is empty, as with trailing spaces. One call can yield both a
    ''' token and a separator: with separators active, "2*" gives token "2" and separator "*".
    ''' </summary>
    Private Function GetNextToken(ByRef strToken As String, ByRef strSeparatorUsed As String) As Boolean

        Dim fOK As Boolean, lType As tokCharType


        Try
            'Internal token holder
            '(will be assigned to external token, only if we hit
            'a separator),this allows us to treat, say, parens as tokens and as
            'separators
            mstrInternalToken = vbNullString
            ' Both outputs start empty on every call, so the caller never sees values from the
            ' previous token.
            strSeparatorUsed = vbNullString
            'Initialize current state
            meState = tokTokenState.tokWhiteSpace
            fOK = True
            GetNextToken = True

            If mlngPos > mlngLen Then
                'Tell caller there are no 
                'more tokens
                GetNextToken = False
                fOK = False
            End If


            ' The scan ends when the text runs out or when a handler returns False, meaning a
            ' separator was consumed or a token was ended by whitespace.
            While mlngPos <= mlngLen And fOK
                mstrCurrentChar = Mid(mstrTokenText, mlngPos, 1)
                lType = CharType()
                Select Case lType
                    Case tokCharType.tokSeparatorChar
                        fOK = HandleSeparator(strSeparatorUsed)
                    Case tokCharType.tokWhiteSpaceChar
                        fOK = HandleWhiteSpace()
                    Case Else
                        fOK = HandleToken()
                End Select
            End While
            strToken = mstrInternalToken
            Exit Function
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.GetNextToken.", excep)
        End Try
    End Function


    ''' <summary>
    ''' Consumes the separator character and stops the scan. Any characters already collected are
    ''' returned as the token, alongside this separator.
    ''' </summary>
    Private Function HandleSeparator(ByRef strSeparatorUsed As String) As Boolean
        Try
            mlngPos = mlngPos + 1
            strSeparatorUsed = mstrCurrentChar
            'We are outta here
            'We found a separator character
            'Treat as token as well as 
            'separator
            HandleSeparator = False
            Exit Function
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.HandleSeparator.", excep)
        End Try
    End Function


    ''' <summary>
    ''' Appends the character and advances. In the undefined state it returns False without
    ''' advancing, so that character begins the next token on the following call.
    ''' </summary>
    Private Function HandleToken() As Boolean
        Try
            'We retrieve a token
            HandleToken = True


            Select Case meState
                Case tokTokenState.tokWhiteSpace
                    meState = tokTokenState.tokToken
                    mstrInternalToken = mstrInternalToken & LCase(mstrCurrentChar)
                    mlngPos = mlngPos + 1
                Case tokTokenState.tokToken
                    mstrInternalToken = mstrInternalToken & LCase(mstrCurrentChar)
                    mlngPos = mlngPos + 1
                Case tokTokenState.tokUndefined
                    HandleToken = False
            End Select
            Exit Function
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.HandleToken.", excep)
        End Try
    End Function


    ''' <summary>
    ''' Whitespace is always consumed. When it follows token characters it moves the state to
    ''' undefined, which ends the token at the next non-space character.
    ''' </summary>
    Private Function HandleWhiteSpace() As Boolean
        Try
            HandleWhiteSpace = True

            Select Case meState
                Case tokTokenState.tokWhiteSpace, tokTokenState.tokUndefined
                    'OK to ignore
                    mlngPos = mlngPos + 1
                Case tokTokenState.tokToken
                    'Found a white space while building a token.
                    'Whitespace is a token terminator.
                    meState = tokTokenState.tokUndefined
                    mlngPos = mlngPos + 1
            End Select
            Exit Function
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.HandleWhitespace.", excep)
        End Try
    End Function


    '------------------------------------------------------------------
    'Here is where we define the grammar
    'The general rules I'm using are as follows
    'Left-associative:   expr op term | term
    'Right-associative:  factor ^ factor | factor
    'We compute in a top down manner
    'Evaluate in postfix order
    'At the lowest level you have a factor
    '------------------------------------------------------------------
    Private Sub ParseExpression()
        ' Handles + and -, the lowest precedence, grouping left to right. For example, "8-3-2"
        ' yields "8 3 - 2 -", which evaluates to 3.
        Dim strPrev As String
        Try
            ParseTerm() '<--- Handles left associative
            Do While mstrToken = mcstrAdd Or mstrToken = mcstrSub
                strPrev = mstrToken
                GetNextToken(mstrToken, mstrSeparatorUsed)
                ParseTerm()
                ' The operator is appended only after its right operand's postfix, which produces
                ' postfix order.
                m_strPostfix = m_strPostfix & strPrev & " " '<--- Postfix order
            Loop
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.ParseExpression.", excep)
        End Try
    End Sub


    Private Sub ParseFactor()
        Dim flagNegate As Boolean
        Dim strSaved As String
        Try
            ' Only one leading sign is read. A "+" is dropped and a "-" sets flagNegate, which the
            ' branches below apply.
            If mstrToken = mcstrSub Or mstrToken = mcstrAdd Then
                If mstrToken = mcstrSub Then
                    flagNegate = True
                End If
                GetNextToken(mstrToken, mstrSeparatorUsed)
            End If

            ' A minus before a bracket is not emitted as a separate operator. The bracket's value
            ' is instead multiplied by -1, e.g. "-(2+3)" becomes "2 3 + -1 *" =
            ' -5.
            If mstrToken = mcstrLParen Then
                'Advance to next token
                GetNextToken(mstrToken, mstrSeparatorUsed)
                ParseExpression()
                ' The closing parenthesis is consumed only if it is present, so a missing ")" at
                ' the end is accepted.
                If mstrToken = mcstrRParen Then
                    GetNextToken(mstrToken, mstrSeparatorUsed)
                End If
                If flagNegate Then
                    m_strPostfix = m_strPostfix & mcstrUnaryMinus & "1 " & mcstrMult & " "
                End If
            ElseIf mstrToken = mcstrSin Or mstrToken = mcstrCos Or _
                  mstrToken = mcstrTan Or mstrToken = mcstrAtan Or _
                  mstrToken = mcstrExp Or mstrToken = mcstrLog Then
                ' The function's argument is parsed as a single factor, so "sin(0)^2" yields "0
                ' sin 2 ^", squaring the sine.
                strSaved = mstrToken
                GetNextToken(mstrToken, mstrSeparatorUsed)
                ParseFactor()
                If flagNegate Then
                    ' A negated function is emitted as one token such as "-sin", which Evaluate
                    ' splits back into a name and a negation.
                    m_strPostfix = m_strPostfix & mcstrUnaryMinus & strSaved & " "
                Else
                    m_strPostfix = m_strPostfix & strSaved & " "
                End If
            Else
                ' Any other token, whether a number, "pi", "e" or an unknown name, is emitted as
                ' it stands, with "-" prepended when negated. For example, "-3" becomes "-3 ".
                If flagNegate Then
                    m_strPostfix = m_strPostfix & mcstrUnaryMinus & mstrToken & " "
                Else
                    m_strPostfix = m_strPostfix & mstrToken & " "
                End If
                GetNextToken(mstrToken, mstrSeparatorUsed)
            End If
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.ParseFactor.", excep)
        End Try
    End Sub


    ''' <summary>
    ''' Handles *, / and % at equal precedence, grouping left to right. For example, "8/4/2" yields
    ''' "8 4 / 2 /", which evaluates to 1.
    ''' </summary>
    Private Sub ParseTerm()
        Dim strPrev As String
        Try
            ParsePower()
            Do While mstrToken = mcstrMult Or mstrToken = mcstrDiv Or _
            mstrToken = mcstrMod
                strPrev = mstrToken
                GetNextToken(mstrToken, mstrSeparatorUsed)
                ParsePower()
                m_strPostfix = m_strPostfix & strPrev & " "
            Loop
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.ParseTerm.", excep)
        End Try
    End Sub


    ''' <summary>
    ''' Recursing on the right operand makes "^" group right to left. For example, "2^3^2" yields "2
    ''' 3 2 ^ ^", which evaluates to 2^9 = 512.
    ''' </summary>
    Private Sub ParsePower()
        Try
            ParseFactor()
            If mstrToken = mcstrPower Then
                GetNextToken(mstrToken, mstrSeparatorUsed)
                ParsePower() '<--- Handles right associative
                m_strPostfix = m_strPostfix & mcstrPower & " "
            End If
            Exit Sub
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.ParsePower.", excep)
        End Try
    End Sub


    '------------------------------------------------------------------
    'Stack routines
    '------------------------------------------------------------------
    Private Function PopResult(ByRef varData As Double) As Boolean
        Try
            ' On an empty stack this returns False and sets the value to 0. Evaluate ignores the
            ' Boolean, so each missing operand acts as 0.
            If mintTop > 0 Then
                mintTop = mintTop - 1
                varData = mavarData(mintTop)
                PopResult = True
            Else
                PopResult = False
                varData = 0
            End If
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.PopResult.", excep)
        End Try
    End Function

    ''' <summary>
    ''' There is no bound check. A push beyond index 200 raises an exception, which the handler
    ''' reports, and the value is not stored.
    ''' </summary>
    Private Sub PushResult(ByRef varData As Double)
        Try
            mavarData(mintTop) = varData
            mintTop = mintTop + 1
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.PushResult.", excep)
        End Try
    End Sub

    '------------------------------------------------------------------
    'Sets up the token string data
    Private Sub SetTokenString(ByRef strTokenText As String)
        ' Resets the cursor to 1. This must run before GetNextToken scans new text, because all
        ' scan state lives in shared fields.
        Try
            mstrTokenText = strTokenText
            mlngPos = 1
            mlngLen = Len(strTokenText)
        Catch excep As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in AmsScrnProj.ExpressionEvaluator.SetTokenString.", excep)
        End Try
    End Sub


End Class
