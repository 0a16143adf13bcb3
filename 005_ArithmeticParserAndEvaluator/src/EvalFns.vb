' Evaluates named functions and word operators for the expression parser.
' ExtractFunctionAndCallEval takes a call as text, strips its outer parentheses, splits the
' arguments at top-level commas, and turns each argument into a number, either a literal or the
' result of Expression.ParseExpr. It then passes them to EvalFn, which checks the argument count
' and computes the result. For word operators the left operand arrives in value and the right one
' in args(0). On failure the first message is kept in Expression.errMsg before the exception is
' rethrown.
Imports System.Text.RegularExpressions

Public Module EvalFns
    ''' <summary>
    ''' Longer names come before names they begin with, such as Acosh before Acos and Log10 before
    ''' Log; in a regex alternation that order lets the longest name match first.
    ''' </summary>
    Friend sFns As String = "Acosh|Asinh|Atan2|Atanh|Floor|Log10|Round|Ceiling|Acos|Asin|Atan|Cosh|Log2|Sign|Sinh|Sqrt|Tanh|Abs|Cos|Exp|gcd|lcm|Log|max|min|Pow|Sin|sqr|Tan|mod|and|or|xor|not|nand|nor|xnor|pi|ln"
    ''' <summary>
    ''' Word operators handled in the first branch of EvalFn, where they are wrapped in word
    ''' boundaries so "mod" matches only as a whole word.
    ''' </summary>
    Friend sLogical As String = "mod|and|or|xor|not|nand|nor|xnor"

    Function ExtractFunctionAndCallEval(s As String, sFn As String, value As Double) As Double
        Try
            ' A leading minus sign is remembered and applied to the result at the end, so
            ' "-abs(-5)" gives -5.
            Dim bIsNegative As Boolean =
            Regex.IsMatch(s,
                           "^\-",
                           RegexOptions.IgnorePatternWhitespace)

            ' sFn is used as the regex pattern; the first match marks where the name ends and the
            ' argument text begins.
            Dim m = Regex.Match(s,
                               sFn,
                               RegexOptions.IgnorePatternWhitespace)

            If m.Success Then
                Dim sExpr As String = s.Substring(m.Index + m.Length)
                Dim iFrom As Integer = sExpr.IndexOf("(")
                Dim iTo As Integer = sExpr.LastIndexOf(")")
                Dim args As Double() = New Double() {}
                If iFrom > -1 AndAlso iTo > iFrom Then
                    ' The last ")" is removed before the first "(" so the earlier index stays
                    ' valid; "(pow(x,2),3)" becomes "pow(x,2),3".
                    sExpr = sExpr.Remove(iTo, 1).Remove(iFrom, 1)
                ElseIf sExpr = "" Then
                    ' A bare name with nothing after it, such as "pi", is evaluated with an empty
                    ' argument array.
                    value = EvalFn(sFn, args, value)
                    If bIsNegative Then value = -value
                    Return value
                End If
                Dim argList As New List(Of String)
                Dim iStart As Integer = 0
                Dim i As Integer = sExpr.IndexOf(",")
                While i > -1
                    ' A comma splits arguments only at depth 1, which is one plus the opening
                    ' minus the closing parentheses before it. In "pow(x,2),3" the first comma
                    ' sees one "(" and no ")", giving depth 2, so it is skipped. The second sees
                    ' one of each, giving depth 1, so the arguments are "pow(x,2)" and "3".
                    Dim depth =
                    Regex.Matches(sExpr.Substring(0, i), "\(").Count + 1 -
                      Regex.Matches(sExpr.Substring(0, i), "\)").Count
                    If depth = 1 Then
                        argList.Add(sExpr.Substring(iStart, i - iStart))
                        iStart = i + 1
                    End If
                    i = sExpr.IndexOf(",", i + 1)
                End While
                argList.Add(sExpr.Substring(iStart))
                ReDim args(argList.Count - 1)
                For i = 0 To argList.Count - 1
                    ' Plain numbers are read directly; any other argument is evaluated recursively
                    ' as an expression with the shared variables.
                    If Not Double.TryParse(argList(i), us, args(i)) Then _
                    args(i) = Expression.ParseExpr(argList(i), Expression.vars)
                Next
                value = EvalFn(sFn, args, value)
                If bIsNegative Then value = -value
            Else
                Term.RaiseError(14, sFn)
            End If
        Catch ex As Exception
            ' Keeps the earliest message, so an error raised deep inside a nested call is not
            ' overwritten as the exception travels out.
            If Expression.errMsg = "" Then Expression.errMsg = ex.Message
            Throw
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Checks argument counts, then dispatches on the lowercased name; a name that matches no case
    ''' returns value unchanged.
    ''' </summary>
    Public Function EvalFn(sFunction As String, args As Double(), value As Double) As Double
        Try
            sFunction = sFunction.ToLower
            ' Two-argument functions need at least two; extra arguments are ignored except by gcd
            ' and lcm, which fold all of them.
            If Not args Is Nothing AndAlso "atan2|pow|round|gcd|lcm".Split("|"c).Contains(sFunction) Then
                If args.Length < 2 Then
                    Term.RaiseError(5, sFunction)
                End If
            ElseIf sFunction = "max" OrElse sFunction = "min" Then
                If args Is Nothing Then
                    Term.RaiseError(7, sFunction)
                End If
            Else
                If args Is Nothing OrElse args.Length <> 1 Then
                    ' pi is the only name accepted with zero arguments.
                    If args.Length = 0 AndAlso sFunction = "pi" Then
                        Return Math.PI
                    End If
                    Term.RaiseError(6, sFunction)
                End If
            End If
            ' Word operators are tried first. CLng rounds each operand to a whole number before
            ' the bitwise step, so "7 xor 3" gives 4, "3 and 2" gives 2, and nand of 3 and 2 gives
            ' Not 2 = -3.
            Dim m = Regex.Match(sFunction, "\b(" & sLogical & ")\b",
                RegexOptions.IgnoreCase)
            If m.Success Then
                Select Case m.Value
                    Case "mod"
                        value = value Mod args(0)
                    Case "and"
                        value = CLng(value) And CLng(args(0))
                    Case "or"
                        value = CLng(value) Or CLng(args(0))
                    Case "xor"
                        value = CLng(value) Xor CLng(args(0))
                    Case "nand"
                        value = Not (CLng(value) And CLng(args(0)))
                    Case "nor"
                        value = Not (CLng(value) Or CLng(args(0)))
                    Case "xnor"
                        value = Not (CLng(value) Xor CLng(args(0)))
                    Case "not"
                        value = Not CLng(args(0))
                End Select
                Return value
            End If
            ' Grouping the names by length keeps each Select short; a name missing from its group
            ' leaves value as it was.
            Select Case sFunction.Length
                Case > 4
                    Select Case sFunction
                        Case "acosh"
                            value = Math.Acosh(args(0))
                        Case "asinh"
                            value = Math.Asinh(args(0))
                        Case "atan2"
                            value = Math.Atan2(args(0), args(1))
                        Case "atanh"
                            value = Math.Atanh(args(0))
                        Case "floor"
                            value = Math.Floor(args(0))
                        Case "log10"
                            ' A negative input to a logarithm or square root only records a
                            ' message; Math then returns NaN, and EvalAndDsp prints that message
                            ' when it sees NaN.
                            If args(0) < 0.0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log10(args(0))
                        Case "round"
                            ' args(1) is the number of decimal places, so round(3.14159, 2) gives
                            ' 3.14.
                            value = Math.Round(args(0), CInt(args(1)))
                        Case "ceiling"
                            value = Math.Ceiling(args(0))
                    End Select
                Case 4
                    Select Case sFunction
                        Case "acos"
                            value = Math.Acos(args(0))
                        Case "asin"
                            value = Math.Asin(args(0))
                        Case "atan"
                            value = Math.Atan(args(0))
                        Case "cosh"
                            value = Math.Cosh(args(0))
                        Case "log2"
                            If args(0) < 0.0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log2(args(0))
                        Case "sign"
                            value = Math.Sign(args(0))
                        Case "sinh"
                            value = Math.Sinh(args(0))
                        Case "sqrt"
                            If args(0) < 0.0 Then Expression.errMsg = Msg.GetMessage(19)
                            value = Math.Sqrt(args(0))
                        Case "tanh"
                            value = Math.Tanh(args(0))
                    End Select
                Case 3
                    Select Case sFunction
                        Case "abs"
                            value = Math.Abs(args(0))
                        Case "cos"
                            value = Math.Cos(args(0))
                        Case "exp"
                            value = Math.Exp(args(0))
                        Case "gcd"
                            ' gcd and lcm use every argument, so gcd(48,18,12) gives 6.
                            value = GCD_Multiple(args)
                        Case "lcm"
                            value = LCM_Multiple(args)
                        Case "log"
                            If args(0) < 0.0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log(args(0))
                        Case "max"
                            value = args.Max
                        Case "min"
                            value = args.Min
                        Case "pow"
                            value = args(0) ^ args(1)
                        Case "sin"
                            value = Math.Sin(args(0))
                        Case "sqr"
                            If args(0) < 0.0 Then Expression.errMsg = Msg.GetMessage(19)
                            value = Math.Sqrt(args(0))
                        Case "tan"
                            value = Math.Tan(args(0))
                    End Select
                Case 2
                    Select Case sFunction
                        Case "ln" 'Natural Logarithm
                            value = Math.Log(args(0))
                    End Select
            End Select

        Catch ex As Exception
            ' Same first-message rule as in ExtractFunctionAndCallEval.
            If Expression.errMsg = "" Then Expression.errMsg = ex.Message
            Throw
        End Try
        Return value
    End Function

End Module
