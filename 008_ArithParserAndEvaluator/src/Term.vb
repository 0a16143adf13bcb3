''' <summary>
''' Evaluates one expression string in stages. parseTerm turns '!' into fact(...) text and passes
''' the text through the power and product stages. It then splits at the first '+' outside
''' parentheses and recurses on both halves, evaluates a fully enclosing pair of parentheses, hands
''' a name followed by '(' to the function evaluators, and finally resolves what is left as a name
''' or number. ExtractAndEvalVariable looks a name up first through EvalFn and then in the shared
''' vars dictionary, recording each use in _usedVariables. Eval and parseTerm call each other, so
''' nested text is evaluated by recursion.
''' </summary>
Module Term

    Public Function parseTerm(s As String) As Double

        Dim value As Double = 0

        '---- extract factorial factors
        s = s.Replace(" ! ", "!").Replace(" !", "!")

        ' Spaces before '!' were removed above, so "5 !" is also found. Each match rebuilds s from
        ' the original Phrase, so the last '!' decides the text, e.g. "5!" becomes "fact(5)".
        If s.Contains("!") Then
            Dim Phrase As String = s
            Dim OpFound As Boolean = False
            Dim index As Integer
            For index = 0 To Phrase.Length - 1
                If Phrase.Chars(index) = "!"c Then
                    s = "fact(" & Phrase.Substring(0, index) & ")" & Phrase.Substring(index + 1)
                    OpFound = True
                End If
            Next
        End If

        '---- extract powers
        s = ParsePower(s)

        '------ Solve products
        s = ParseProductAndDivision(s)

        '----- Solve addition and subtraction
        s = extractMinuSign(s)
        ' The text is split at the first '+' outside parentheses and both sides are evaluated
        ' recursively, so "1+2+3" is computed as 1 + (2+3).
        Dim depth As Integer = 0
        ' depth counts open parentheses so that a '+' inside a call such as "max(1+2,3)" is not a
        ' split point.
        For i As Int32 = 0 To s.Length - 1
            If s.Chars(i) = "("c Then depth += 1
            If s.Chars(i) = ")"c Then depth -= 1
            If s.Chars(i) = "+"c AndAlso depth = 0 Then
                Dim value1 = parseTerm(s.Substring(0, i).Trim())
                Dim value2 = parseTerm(s.Substring(i + 1).Trim())
                value = value1 + value2
                Return value
            End If

        Next

        '---- Evaluate val enclosed in parentheses e.g, '(344 + 99)'

        If s.StartsWith("(") AndAlso s.EndsWith(")") Then
            ' The evaluated Double is stored back into s as text.
            s = ExtractAndEvalInsideParentheses(s)
        End If

        '----------------- other generic funtions here -----------------

        Dim idxFn As Integer = s.IndexOf("(")
        Dim endFn As Integer = s.IndexOf(")")

        ' idxFn > 0 requires a name before the '(', so text that begins with '(' is not treated as
        ' a call.
        If idxFn > 0 AndAlso endFn > idxFn Then
            Dim sFn = s.Substring(0, idxFn).Trim()
            ' "fac" with nothing between its parentheses goes to EvalFactorial; any other name
            ' goes to ExtractFunctionAndCallEval.
            If sFn = "fac" And endFn = idxFn + 1 Then
                Return EvalFactorial(s, value)
            End If
            value = ExtractFunctionAndCallEval(s, sFn, value)
            ' The result becomes text again so the name-and-number stage below reads it.
            s = value
        End If
        '----- Perform the Extraction of Identifiers and ints (var name and values)
        If s.Length > 0 Then
            s = checkSign(s)
            If s.StartsWith("-") Then
                ' A leading minus left by checkSign negates the value of the rest.
                Return -ExtractAndEvalVariable(s.Substring(1).Trim())
            Else
                Return ExtractAndEvalVariable(s)
            End If
        End If

        Return value
    End Function

    Public Function EvalFactorial(ByVal s As String, value As Double) As Double
        s = s.Substring(s.IndexOf("(") + 1)
        s = s.Substring(0, s.IndexOf(")"))
        ' The text inside the first parentheses is evaluated, then rounded by CInt before
        ' Factorial.
        Return Factorial(CInt(Eval(s)))
    End Function

    ''' <summary>
    ''' Accepts only ASCII letters, digits and underscore; accented letters end a name.
    ''' </summary>
    Private Function is_vn(ByVal Ch As Char) As Boolean
        If (Ch >= "a"c AndAlso Ch <= "z"c) OrElse (Ch >= "0"c AndAlso Ch <= "9"c) OrElse (Ch = "_"c) OrElse (Ch >= "A"c AndAlso Ch <= "Z"c) Then
            Return True
        End If
        Return False
    End Function

    Public Function ExtractAndEvalVariable(s As String) As Double
        Dim i As Int32
        Dim value As Double
        i = 0
        ' Digits and '.' are accepted here too, so "3.5" is taken as one token on the name path;
        ' the Val branch handles text whose first character is none of these.
        While i < s.Length AndAlso (is_vn(s.Chars(i)) OrElse s.Chars(i) = "."c)
            i += 1
        End While
        If i <> 0 Then
            Dim sName As String = s.Substring(0, i).Trim()
            Dim sExtra As String = s.Substring(i).Trim()
            Dim nameValue As Double

            AddToUsedVars(sName, s.Trim())

            ' nameValue starts at 0; with no arguments, EvalFn yields pi or e for those names. A
            ' result of 0 counts as "not a built-in" and falls through to vars.
            nameValue = EvalFns.EvalFn(sName, Nothing, nameValue)
            If nameValue <> 0 Then
                value = nameValue
            ElseIf vars IsNot Nothing AndAlso vars.ContainsKey(sName) Then
                nameValue = vars.Item(sName)
                value = nameValue
            Else ' Variable not defined
                Throw New Exception("Variable [" & sName & "] not defined.")
            End If

            If sExtra.Length > 0 Then
                ' Leftover text is evaluated again with the resolved value in front, e.g. with x =
                ' 2, "x*3" becomes Eval("2*3").
                Return Eval(nameValue & sExtra)
            Else
                Return value
            End If
        Else
            If s = "" Then
                value = 0
            Else
                ' Val reads the leading numeric part of the text and gives 0 when there is none.
                value = Val(s)
            End If
            Return value
        End If
    End Function

    Public Function ExtractAndEvalInsideParentheses(ByVal s As String) As Double
        s = checkSign(s)
        ' Parentheses inside double-quoted or single-quoted text are not counted. The count ends at 0
        ' only when the first "(" closes at the last character.
        If s.Chars(0) = "("c AndAlso s.Chars(s.Length - 1) = ")"c Then
            '----------------- count balanced expressions
            Dim pc As Int32 = 0
            Dim InDoubleQuotes As Boolean = False
            Dim InSingleQuotes As Boolean = False
            Dim index As Integer
            For index = 0 To s.Length - 1
                ' A '(' at the last position is not counted. For "(1+2)", pc goes 1 then 0, so the
                ' outer pair is removed, leaving "1+2".
                If s.Chars(index) = "("c AndAlso index <> s.Length - 1 AndAlso Not InDoubleQuotes AndAlso Not InSingleQuotes Then
                    pc = pc + 1
                End If

                If s.Chars(index) = ")"c AndAlso Not InDoubleQuotes AndAlso Not InSingleQuotes Then
                    pc = pc - 1
                End If

                ' The quote toggles come after the parenthesis checks, so they take effect from
                ' the next character.
                If s.Chars(index) = """"c Then
                    InDoubleQuotes = Not InDoubleQuotes
                End If

                If s.Chars(index) = "'"c Then
                    InSingleQuotes = Not InSingleQuotes
                End If

            Next

            If pc = 0 Then
                s = s.Substring(1, s.Length - 2)
            End If

        End If

        ' The text is evaluated whether or not the outer pair was removed.
        Return Eval(s)
    End Function

    ''' <summary>
    ''' Records each expression in which a name appears. Keys pass through EliminarAcento and are
    ''' upper-cased, so "x" and "X" share one list. Repeated uses are appended, duplicates included,
    ''' and nothing is recorded while _usedVariables is Nothing.
    ''' </summary>
    Sub AddToUsedVars(ByVal s As String, ByVal value As String)
        If _usedVariables IsNot Nothing Then
            Dim varKey As String = s.EliminarAcento().ToUpperInvariant()
            If Not _usedVariables.ContainsKey(varKey) Then
                Dim lstofExpr As New List(Of String)
                lstofExpr.Add(value)
                _usedVariables.Add(varKey, lstofExpr)
            Else
                Dim lstOfExpr As List(Of String) = _usedVariables.Item(varKey)
                lstOfExpr.Add(value)
            End If
        End If
    End Sub
End Module
