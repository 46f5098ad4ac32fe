' Name:     ExpressionEngine
' Purpose:  Parse & evaluate simple math expressions
' Method:   Uses recursive decent to parse expression

Public Class ExpressionEngine

    ''' <summary>
    ''' Single-character entries are matched one character at a time and also end identifiers and
    ''' hex literals. "&lt;=" and "&gt;=" are built by joining "&lt;" or "&gt;" with a following
    ''' "=". AND, OR and XOR are only matched after a whole word has been read.
    ''' </summary>
    Private validOperators() As String = {",", "+", "-", "*", "/", "^", "(", ")", "[", "]", _
        "<", ">", "=", "<=", ">=", _
        "AND", "OR", "XOR"}
    ''' <summary>
    ''' Names are matched upper-cased. GetFunctionSignature gives their argument counts and
    ''' GetFunctionResult computes them.
    ''' </summary>
    Private validFunctions() As String = {"LN", "LOG", "EXP", "POW", "IIF", _
        "SHIFTL", "SHIFTR", "BYTE", "BYTEH", "BYTEL"}
    ''' <summary>
    ''' At tokenize time GetConstant replaces these names with their numeric text.
    ''' </summary>
    Private validConstants() As String = {"PI", "E"}
    ' used in relational expressions
    Private Const BOOL_TRUE As Integer = 1
    Private Const BOOL_FALSE As Integer = 0

    ' Used for specifying operator precedence
    Private Enum PrecedenceOptions
        none = 0
        open_parens = 0         ' "("
        bitor = 1               ' "OR", "XOR"
        bitand = 2              ' "AND"
        bitnot = 3              ' "NOT"
        equality = 4
        plus_minus = 5          ' "+", "-"
        multiply_divide = 6     ' "*", "/"
        power = 7               ' "^"
        close_parens = 9        ' ")"
    End Enum

    Private _expression As String
    Private _args As Hashtable
    ''' <summary>
    ''' Holds only strings: numbers, substituted argument values, constants as numeric text, and
    ''' operators and function names upper-cased.
    ''' </summary>
    Private tokens As ArrayList
    ''' <summary>
    ''' Index of the character NextChar returned last, or -1 before the first call.
    ''' </summary>
    Private tokenizerPos As Integer = 0
    ''' <summary>
    ''' Shared cursor for all recursive Evaluate frames. When a frame returns, it points at the last
    ''' operand that frame used.
    ''' </summary>
    Private evalPos As Integer = 0
    ''' <summary>
    ''' Set when "," or ")" closes a group, so that each frame on the way back unwinds until the
    ''' frame that opened the group clears it.
    ''' </summary>
    Private parenEscape As Boolean = False
    ''' <summary>
    ''' Counts open "(" groups, and each function argument slot counts as one. A "," or ")" met at
    ''' zero throws "Mismatched parenthesis".
    ''' </summary>
    Private parenNesting As Integer = 0

#Region " Properties "

    Public Property Expression() As String
        Get
            Return _expression
        End Get
        Set(ByVal Value As String)
            _expression = Value
        End Set
    End Property

    Public Property Arguments() As Hashtable
        Get
            Return _args
        End Get
        Set(ByVal Value As Hashtable)
            _args = Value
        End Set
    End Property

#End Region

#Region " Public Evaluate Overloads "

    Public Overloads Function Evaluate(ByVal expression As String, ByVal args As Hashtable) As Double
        ' The table stays in Arguments for later calls of the parameterless Evaluate.
        _args = args
        Return Evaluate(expression)
    End Function

    Public Overloads Function Evaluate(ByVal expression As String, ByVal xValue As Double) As Double
        ' special case, expression only contains variable X
        _args = New Hashtable
        _args.Add("X", xValue)
        Return Evaluate(expression)
    End Function

    Public Overloads Function Evaluate() As Double
        ' Arguments must already be set, because Tokenize enumerates its keys whenever it meets a
        ' name.
        Return Evaluate(_expression)
    End Function

#End Region

#Region " Private Evaluate Method "

    Private Overloads Function Evaluate(ByVal expr As String) As Double
        ' Every call re-tokenizes and resets the cursor and the paren state, so one instance can
        ' evaluate many expressions one after another.
        _expression = expr

        ' initialize internals
        Tokenize()
        evalPos = 0

        parenEscape = False
        parenNesting = 0
        ' Starting at none lets the top frame take every operator.
        Return Evaluate(PrecedenceOptions.none)
    End Function

#End Region

#Region " Tokenizer and Helpers "

    ''' <summary>
    ''' Advances first and then reads, so the first call after tokenizerPos = -1 returns character
    ''' 0. Past the end it returns NUL, which Tokenize takes as end of input, so a NUL inside the
    ''' text also ends the scan.
    ''' </summary>
    Private Function NextChar() As Char
        ' try to access the next char position, incrementing the string index
        Dim c As Char = ControlChars.NullChar
        tokenizerPos += 1
        If tokenizerPos < _expression.Length Then
            c = _expression.Chars(tokenizerPos)
        End If
        Return c
    End Function

    ''' <summary>
    ''' Scans once. c always holds the next unread character, and the helpers take it ByRef and
    ''' leave it on the first character they did not use. Names are resolved here, so the evaluator
    ''' works on numeric text. An empty expression leaves tokens empty.
    ''' </summary>
    Private Sub Tokenize()
        Dim foundToken As Boolean
        Dim currToken As String
        Dim minusStartsNumber As Boolean

        tokens = New ArrayList
        tokenizerPos = -1

        If _expression.Length > 0 Then
            currToken = ""
            foundToken = False
            ' Starts True so that a leading "-5" is read as one token.
            minusStartsNumber = True

            Dim c As Char = NextChar()
            ' check for operators that can double for unary
            While c <> ControlChars.NullChar

                If Array.IndexOf(validOperators, c.ToString) >= 0 Then
                    currToken = c
                    c = NextChar()

                    ' A "-" directly before a digit joins the number only when
                    ' minusStartsNumber is set. So "3-2" keeps "-" as an operator, while "(-2"
                    ' reads "-2" as one token.
                    If currToken = "-" AndAlso Char.IsNumber(c) _
                            AndAlso minusStartsNumber <> False Then
                        ' numeric constant token
                        currToken = GetNumberSequence(currToken, c)
                        minusStartsNumber = False
                    ElseIf (currToken = ">" Or currToken = "<") AndAlso c = "="c Then
                        currToken &= c
                        c = NextChar()
                    End If

                    ' Every operator from this branch except ")" lets a following "-" and
                    ' digit be read as a signed number; a signed number read here does not.
                    minusStartsNumber = (Array.IndexOf(validOperators, currToken) >= 0 AndAlso currToken <> ")")
                    foundToken = True
                ElseIf Char.IsWhiteSpace(c) Then
                    c = NextChar()
                ElseIf Char.IsNumber(c) Or (c = "."c) Then
                    currToken = GetNumberSequence("", c)
                    minusStartsNumber = False
                    foundToken = True
                ElseIf c = "&"c Then
                    ' look for hex representation numbers, they start with &h
                    c = NextChar()

                    ' Char.ToLower accepts both &h and &H. Any other character after "&" is an
                    ' error.
                    If Char.ToLower(c) = "h"c Then
                        currToken = GetHexSequence("&", c)
                        minusStartsNumber = False
                        foundToken = True
                    Else
                        Throw New Exception("Invalid use of Hex conversion operator '&'")
                    End If
                Else
                    ' constant, function, or variable
                    currToken = c
                    c = NextChar()

                    ' A name runs until whitespace, the end, or a single-character operator, so
                    ' "X1+2" yields "X1".
                    While (c <> ControlChars.NullChar AndAlso _
                            Not Char.IsWhiteSpace(c) AndAlso _
                            Array.IndexOf(validOperators, c.ToString) = -1)

                        currToken &= c
                        c = NextChar()
                    End While

                    Dim isValid As Boolean = False

                    ' look for variables first - they can double for functions/constants

                    ' Check for Parameters first
                    Dim matchedKey As String = ""
                    Dim foundKey As Boolean = False

                    Dim pKey As String
                    ' Argument keys are checked before constants and function names, so an
                    ' argument named "PI" or "LOG" shadows them. This match uses = without
                    ' ToUpper, unlike the checks below.
                    For Each pKey In _args.Keys
                        If pKey = currToken Then
                            matchedKey = pKey
                            foundKey = True
                            Exit For
                        End If
                    Next

                    If foundKey Then
                        ' The argument's ToString text takes the token's place, and Evaluate later
                        ' parses it as a number.
                        currToken = _args(matchedKey).ToString
                        minusStartsNumber = False
                        isValid = True
                    ElseIf Array.IndexOf(validConstants, currToken.ToUpper) >= 0 Then
                        ' Token represents a constant
                        currToken = GetConstant(currToken.ToUpper).ToString
                        minusStartsNumber = False
                        isValid = True
                    ElseIf Array.IndexOf(validOperators, currToken.ToUpper) >= 0 Then
                        ' should have been found above, but this will catch case
                        ' where EXPRESSION = EXPRESSION
                        currToken = currToken.ToUpper
                        ' A word operator works like a symbol, so a "-" after it can start a
                        ' number, as in "X AND -1".
                        minusStartsNumber = True
                        isValid = True
                    ElseIf Array.IndexOf(validFunctions, currToken.ToUpper) >= 0 Then
                        currToken = currToken.ToUpper
                        minusStartsNumber = False
                        isValid = True
                    End If

                    If Not isValid Then
                        Throw New Exception("Unrecognized expression '" & currToken & "'")
                    End If

                    foundToken = True
                End If

                If foundToken Then
                    tokens.Add(currToken)
                    currToken = ""
                    foundToken = False
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Reads digits, at most one ".", then more digits. From c = "1" in "12.5+1" it returns "12.5"
    ''' and leaves c on "+". A second "." is not taken, so "1.2.3" gives "1.2" and then ".3". Only
    ''' ASCII 0-9 continue a number.
    ''' </summary>
    Private Function GetNumberSequence(ByVal start As String, ByRef c As Char) As String
        Dim value As String = start & c
        c = NextChar()

        While c >= "0"c And c <= "9"c
            value &= c
            c = NextChar()
        End While

        If c = "."c Then
            value &= c
            c = NextChar()

            While c >= "0"c And c <= "9"c
                value &= c
                c = NextChar()
            End While
        End If

        Return value
    End Function

    ''' <summary>
    ''' Collects characters up to whitespace, an operator or the end, then converts with CDbl, which
    ''' accepts the VB &amp;H prefix, so "&amp;hFF" becomes "255". Any conversion failure is
    ''' rethrown as the hex error.
    ''' </summary>
    Private Function GetHexSequence(ByVal start As String, ByRef c As Char) As String
        Dim value As String

        value = start & c
        c = NextChar()

        While c <> ControlChars.NullChar And _
                Not Char.IsWhiteSpace(c) And _
                Array.IndexOf(validOperators, c.ToString) = -1

            value &= c
            c = NextChar()
        End While

        Dim newValue As Double

        Try
            newValue = CDbl(value)
        Catch e As Exception
            Throw New Exception("Invalid hexidecimal representation '" & value & "'")
        End Try

        value = newValue.ToString
        Return value
    End Function

#End Region

#Region " Recursive Evaluator "

    ''' <summary>
    ''' Precedence climbing. Each pass reads one operand into lhs. While the next operator outranks
    ''' lastPrec, the frame consumes it, evaluates the right side recursively at that operator's
    ''' rank, and stores the result as text in token, so the next pass reads it back as the new lhs.
    ''' In "2+3*4-1" the "+" frame gets 12 from its child and stops at "-"; the top frame then makes
    ''' 14, then 13.
    ''' </summary>
    Private Overloads Function Evaluate(ByVal lastPrec As PrecedenceOptions) As Double
        Dim ret As Double = 0.0
        Dim loopAgain As Boolean = True
        Dim rhs As Double       ' successor rhs value during recursion
        Dim lhs As Double       ' successor lhs value after recursion
        Dim token As String = GetToken(evalPos)
        Dim lookAheadPrec As PrecedenceOptions

        ' check for math functions
        While loopAgain And Not parenEscape
            Dim argCount As Integer = GetFunctionSignature(token)
            If argCount > 0 Then
                ' Each argument slot opens one group, which a "," or ")" closes.
                Dim argArray As String() = New String(argCount - 1) {}

                ' move past function token
                evalPos += 1

                ' get args enclosed in parens
                If GetToken(evalPos) = "(" Then
                    ' move past open parens
                    For i As Integer = 0 To argCount - 1
                        parenNesting += 1
                        ' Skips the "(" before the first argument, or the "," that the previous
                        ' argument's frame left evalPos on.
                        evalPos += 1
                        ' Read at none, so the whole argument is taken, operators included.
                        argArray(i) = Evaluate(PrecedenceOptions.none).ToString
                        ' Cleared so that this loop and the frame's own loop keep running.
                        parenEscape = False
                    Next
                Else
                    Throw New Exception("Invalid function call '" & token & "' - no open parens")
                End If

                ' All arguments are computed before the call, so IIF evaluates both branches.
                ' After the last argument evalPos is already past the ")".
                lhs = GetFunctionResult(token, argArray)
                ' if function returned a boolean, will be BOOL_TRUE const, ready to execute
            ElseIf IsNumeric(token) Then
                ' Also matches earlier results re-read as text, such as "14" or "-1".
                lhs = CDbl(token)
                evalPos += 1

            ElseIf _args.ContainsKey(token) Then
                ' Is this a Parameter/Argument?
                lhs = Convert.ToDouble(_args(token))
                evalPos += 1
            End If

            ' A token that is none of a function, a number or an argument, such as a leading "(",
            ' leaves lhs at 0 and evalPos unchanged, so the check below reads that same token as
            ' the operator.
            If evalPos >= tokens.Count Then
                ' end of token list, that's all we can do
                ret = lhs
                loopAgain = False
            Else
                token = tokens(evalPos).ToString

                ' check for balanced parenthesis first
                lookAheadPrec = GetOperatorPrecedence(token)
                ' evalPos stays on the "," so the function loop can skip it.
                If token = "," Then
                    If parenNesting > 0 Then
                        parenNesting -= 1
                        ret = lhs
                        loopAgain = False
                        parenEscape = True
                    Else
                        Throw New Exception("Mismatched parenthesis")
                    End If
                ElseIf lookAheadPrec > lastPrec OrElse token = "^" OrElse lastPrec = PrecedenceOptions.none _
                            OrElse lookAheadPrec = PrecedenceOptions.none Then
                    ' stay in this block only if token has higher precedence (or is "^", which
                    ' groups from the right),
                    ' or when the stack is empty
                    ' or when the current token precedence was reset while resolving parens
                    evalPos += 1

                    ' handle binary operators according to precedence
                    If token = "+" Then
                        ' The right side is read at this operator's rank, so it stops before any
                        ' equal or lower operator. In "2-3-4" the child returns 3, giving -1
                        ' first, so "-" groups from the left.
                        rhs = Evaluate(lookAheadPrec)
                        token = Add(lhs, rhs).ToString
                    ElseIf token = "-" Then
                        rhs = Evaluate(lookAheadPrec)
                        token = Subtract(lhs, rhs).ToString
                    ElseIf token = "*" Then
                        rhs = Evaluate(lookAheadPrec)
                        token = Multiply(lhs, rhs).ToString
                    ElseIf token = "/" Then
                        rhs = Evaluate(lookAheadPrec)
                        ' Divide returns NaN for a zero divisor.
                        token = Divide(lhs, rhs).ToString
                    ElseIf token = "^" Then
                        rhs = Evaluate(lookAheadPrec)
                        ' "^" is taken even at equal rank, so "2^3^2" is 2^9 = 512.
                        token = Power(lhs, rhs).ToString
                    ElseIf token = "<" Then
                        rhs = Evaluate(lookAheadPrec)
                        If lhs < rhs Then
                            token = BOOL_TRUE.ToString
                        Else
                            token = BOOL_FALSE.ToString
                        End If
                    ElseIf token = "<=" Then
                        rhs = Evaluate(lookAheadPrec)
                        If lhs <= rhs Then
                            token = BOOL_TRUE.ToString
                        Else
                            token = BOOL_FALSE.ToString
                        End If
                    ElseIf token = ">" Then
                        rhs = Evaluate(lookAheadPrec)
                        If lhs > rhs Then
                            token = BOOL_TRUE.ToString
                        Else
                            token = BOOL_FALSE.ToString
                        End If
                    ElseIf token = "=" Then
                        rhs = Evaluate(lookAheadPrec)
                        If lhs = rhs Then
                            token = BOOL_TRUE.ToString
                        Else
                            token = BOOL_FALSE.ToString
                        End If
                    ElseIf token = ">=" Then
                        rhs = Evaluate(lookAheadPrec)
                        If lhs >= rhs Then
                            token = BOOL_TRUE.ToString
                        Else
                            token = BOOL_FALSE.ToString
                        End If
                    ElseIf token = "AND" Then
                        rhs = Evaluate(lookAheadPrec)
                        ' The operands are rounded to Int64 first, so 6 AND 3 = 2.
                        token = BinAND(lhs, rhs).ToString
                    ElseIf token = "OR" Then
                        rhs = Evaluate(lookAheadPrec)
                        token = BinOR(lhs, rhs).ToString
                    ElseIf token = "XOR" Then
                        rhs = Evaluate(lookAheadPrec)
                        token = BinXOR(lhs, rhs).ToString
                    ElseIf token = "(" Then
                        ' Since "(" has rank none, the child reads the whole group and returns
                        ' once it consumes the matching ")".
                        parenNesting += 1
                        rhs = Evaluate(lookAheadPrec)
                        token = rhs.ToString
                        parenEscape = False             ' reset parenEscape
                        ' The child left evalPos past ")". Stepping back lets the next pass, which
                        ' re-reads the result as a number, move past ")" again, so "(2+3)*4"
                        ' continues at "*".
                        evalPos -= 1                    ' reevaluate ) token
                    End If

                    If token = ")" Then
                        ' This frame ends the group and returns lhs. Frames above it unwind
                        ' because parenEscape is set.
                        If parenNesting > 0 Then
                            parenNesting -= 1
                            ret = lhs
                            loopAgain = False
                            parenEscape = True
                        Else
                            Throw New Exception("Mismatched parenthesis")
                        End If
                    ElseIf parenEscape Then
                        ' A child stopped at "," or ")", so this frame cannot read further. It
                        ' returns the value it just computed, and the While test ends it.
                        ret = Convert.ToDouble(token)
                    End If
                Else
                    ' this token has lower precedence than the last
                    ' return the token back to the stack
                    evalPos -= 1
                    ' Stepping back leaves evalPos on this frame's last operand. The caller's
                    ' re-read of the result moves it forward onto the operator.
                    ret = lhs
                    loopAgain = False
                End If
            End If
        End While

        Return ret
    End Function

    ''' <summary>
    ''' Case-insensitive. "(" and any other token, numbers included, get none.
    ''' </summary>
    Private Function GetOperatorPrecedence(ByVal token As String) As PrecedenceOptions
        ' Extracted method avoids duplicate code in Evaluate method
        Dim prec As PrecedenceOptions = PrecedenceOptions.none

        Select Case token.ToUpper
            Case "+", "-"
                prec = PrecedenceOptions.plus_minus
            Case "*", "/"
                prec = PrecedenceOptions.multiply_divide
            Case "^"
                prec = PrecedenceOptions.power
            Case "("
                prec = PrecedenceOptions.none
            Case ")"
                prec = PrecedenceOptions.close_parens
            Case "OR", "XOR"   ' booleans
                prec = PrecedenceOptions.bitor
            Case "AND"
                prec = PrecedenceOptions.bitand
            Case "NOT"
                prec = PrecedenceOptions.bitnot
            Case "=", "<", ">", "<=", ">="  ' relational
                prec = PrecedenceOptions.equality
        End Select

        Return prec
    End Function

    Private Function GetToken(ByVal pos As Integer) As String
        ' Extracted method avoids duplicate code in Evaluate method
        Dim ret As Object = Nothing

        If pos < tokens.Count Then
            ret = tokens(pos)
        End If
        Return ret.ToString
    End Function

    ''' <summary>
    ''' Returns 0 for anything that is not a function, and Evaluate relies on that. Matching is
    ''' exact, so it depends on the tokenizer upper-casing function names.
    ''' </summary>
    Private Function GetFunctionSignature(ByVal token As String) As Integer
        ' Extracted method avoids duplicate code in Evaluate method
        ' Returns the number of arguments required by Function
        Dim ret As Integer = 0

        Dim list1Args() As String = {"LN", "LOG", "EXP", "BYTEH", "BYTEL"}
        Dim list2Args() As String = {"POW", "SHIFTL", "SHIFTR", "BYTE"}
        Dim list3Args() As String = {"IIF"}

        If Array.IndexOf(list1Args, token) >= 0 Then
            ret = 1
        ElseIf Array.IndexOf(list2Args, token) >= 0 Then
            ret = 2
        ElseIf Array.IndexOf(list3Args, token) >= 0 Then
            ret = 3
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Arguments arrive as the text of Double results and are parsed back. BYTE, SHIFTL and SHIFTR
    ''' parse their second argument with Convert.ToInt32, which needs whole-number text, so "2.5"
    ''' throws. IIF returns the second argument when the first is nonzero.
    ''' </summary>
    Private Function GetFunctionResult(ByVal functionName As String, _
            ByVal args() As String) As Double
        ' Evaluates requested function based on the parameters passed to given 
        ' lists of functions grouped by the number of arguments they expect
        Dim result As Double = 0.0

        Select Case functionName.ToUpper
            Case "LN"
                result = MathLogE(Convert.ToDouble(args(0)))
            Case "LOG"
                result = MathLog10(Convert.ToDouble(args(0)))
            Case "EXP"
                result = MathExp(Convert.ToDouble(args(0)))

            Case "POW"
                result = MathPow(Convert.ToDouble(args(0)), Convert.ToDouble(args(1)))

            Case "BYTEL"
                result = BinBytePosition(Convert.ToDouble(args(0)), 0)

            Case "BYTEH"
                result = BinBytePosition(Convert.ToDouble(args(0)), 1)

            Case "BYTE"
                result = BinBytePosition(Convert.ToDouble(args(0)), Convert.ToInt32(args(1)))

            Case "SHIFTL"
                result = BinShiftL(Convert.ToDouble(args(0)), Convert.ToInt32(args(1)))

            Case "SHIFTR"
                result = BinShiftR(Convert.ToDouble(args(0)), Convert.ToInt32(args(1)))

            Case "IIF"
                If Convert.ToDouble(args(0)) <> 0.0 Then
                    result = Convert.ToDouble(args(1))
                Else
                    result = Convert.ToDouble(args(2))
                End If

            Case Else
                Throw New Exception("Invalid function call '" & functionName & _
                    "' - unrecognized or invalid arguments")
        End Select

        Return result
    End Function

    ''' <summary>
    ''' An unknown name yields 0. Tokenize only calls this for names found in validConstants.
    ''' </summary>
    Private Function GetConstant(ByVal constant As String) As Double
        Dim result As Double = 0.0

        Select Case constant
            Case "PI"
                result = Math.PI
            Case "E"
                result = Math.E
        End Select

        Return result
    End Function

#End Region

#Region " Operator Callbacks "

    Private Function Add(ByVal a As Double, ByVal b As Double) As Double
        Return a + b
    End Function

    Private Function Subtract(ByVal a As Double, ByVal b As Double) As Double
        Return a - b
    End Function

    Private Function Multiply(ByVal a As Double, ByVal b As Double) As Double
        Return a * b
    End Function

    Private Function Divide(ByVal a As Double, ByVal b As Double) As Double
        ' Any zero divisor, 0/0 included, gives NaN rather than an infinity.
        If b = 0.0 Then
            Return Double.NaN
        Else
            Return a / b
        End If
    End Function

    Private Function Power(ByVal a As Double, ByVal b As Double) As Double
        Return System.Math.Pow(a, b)
    End Function

    Private Function BinAND(ByVal a As Double, ByVal b As Double) As Double
        ' Convert.ToInt64 rounds to the nearest integer and sends halves to even, so 2.5 AND 3
        ' works as 2 AND 3 = 2.
        Return Convert.ToInt64(a) And Convert.ToInt64(b)
    End Function

    Private Function BinOR(ByVal a As Double, ByVal b As Double) As Double
        Return Convert.ToInt64(a) Or Convert.ToInt64(b)
    End Function

    Private Function BinXOR(ByVal a As Double, ByVal b As Double) As Double
        Return Convert.ToInt64(a) Xor Convert.ToInt64(b)
    End Function

    Private Function BinShiftL(ByVal num As Double, ByVal bits As Integer) As Double
        ' SHIFTL(1,4) = 16. VB masks the shift count of an Int64 to its low 6 bits.
        Return Convert.ToInt64(num) << bits
    End Function

    Private Function BinShiftR(ByVal num As Double, ByVal bits As Integer) As Double
        ' The shift on Int64 keeps the sign, so SHIFTR(-8,1) = -4.
        Return Convert.ToInt64(num) >> bits
    End Function

    Private Function BinBytePosition(ByVal num As Double, ByVal position As Integer) As Double
        ' BYTEH(4660): the mask is 255<<8 = 65280, 4660 And 65280 = 4608, and 4608>>8 = 18.
        ' BYTEL(4660) gives 52.
        Dim mask As Double = 255 << (8 * position)
        Return Convert.ToInt64(CDbl(Convert.ToInt64(num) And Convert.ToInt64(mask))) >> (8 * position)
    End Function

    Private Function MathLogE(ByVal a As Double) As Double
        Return Math.Log(a)
    End Function

    Private Function MathLog10(ByVal a As Double) As Double
        Return Math.Log10(a)
    End Function

    Private Function MathExp(ByVal a As Double) As Double
        Return Math.Exp(a)
    End Function

    Private Function MathPow(ByVal a As Double, ByVal p As Double) As Double
        Return Math.Pow(a, p)
    End Function

#End Region

End Class
