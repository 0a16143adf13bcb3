' Evaluates one named function call taken from an expression string. ExtractFunctionAndCallEval
' finds the name, strips the outer parentheses, splits the arguments on top-level commas and turns
' each into a number, either directly or by handing it back to ParseExpr. EvalFn then checks the
' argument count, applies the logical and modulo operators with the caller's value as left
' operand, and otherwise dispatches by name length and name to Math, LINQ or GCD_LCM. Both methods
' keep the first error text in Expression.errMsg and rethrow.
Imports System.Text.RegularExpressions

Public Module EvalFns

    ''' <summary>
    ''' Where one name is the prefix of another, the longer one comes first (Acosh before Acos,
    ''' Log10 and Log2 before Log, Sqrt before sqr), which matters in a regex alternation because it
    ''' takes the first alternative that matches.
    ''' </summary>
    Friend sFns As String = "Acosh|Asinh|Atan2|Atanh|Floor|Log10|Round|Ceiling|Acos|Asin|Atan|Cosh|Log2|Sign|Sinh|Sqrt|Tanh|Abs|Cos|Exp|gcd|lcm|Log|max|min|Pow|Sin|sqr|Tan|mod|and|or|xor|not|nand|nor|xnor|pi|ln"
    ''' <summary>
    ''' These take the caller's running value as left operand and args(0) as right; EvalFn tests
    ''' them before the math functions.
    ''' </summary>
    Friend sLogical As String = "mod|and|or|xor|not|nand|nor|xnor"

    ''' <summary>
    ''' Extract a function like Sin from a string like Sin(2.5).
    ''' Then call EvalFn() to compute function result.
    ''' </summary>
    ''' <param name="sFn">String to extract Regex pattern, like "Sin".</param>
    ''' <param name="value">Input value.</param>
    ''' <returns>Output value.</returns>
    Public Function ExtractFunctionAndCallEval(s As String, sFn As String, value As Double) As Double
        Try
            ' A leading minus on the whole call is set aside and applied at the end, so "-Sin(1)"
            ' gives the negated sine.
            Dim bMinus As Boolean = Regex.IsMatch(s, "^\-", RegexOptions.IgnorePatternWhitespace)
            ' sFn is used as a regex pattern, not a literal.
            Dim m As Match = Regex.Match(s, sFn, RegexOptions.IgnorePatternWhitespace)
            If m.Success Then
                Dim t As String = s.Substring(m.Index + m.Length)
                Dim iPosOpenPar As Integer = t.IndexOf("(")
                ' Pairing the first "(" with the last ")" keeps nested calls whole:
                ' "Max(2,Min(3,4))" leaves "2,Min(3,4)".
                Dim iPosClosePar As Integer = t.LastIndexOf(")")
                Dim args(-1) As Double
                If iPosOpenPar > -1 AndAlso iPosClosePar > iPosOpenPar Then
                    t = t.Remove(iPosClosePar, 1).Remove(iPosOpenPar, 1)
                ElseIf t = "" Then
                    ' Nothing follows the name, as for "pi": EvalFn receives an empty array, not
                    ' Nothing, and returns Math.PI.
                    value = EvalFn(sFn, args, value)
                    If bMinus Then value = -value
                    Return value
                End If
                Dim params As New List(Of String)
                Dim iStartIndex As Integer = 0
                Dim iPosComa As Integer = t.IndexOf(",")
                While iPosComa > -1
                    ' A comma splits only at top level, where the counts differ by exactly 1; the
                    ' +1 stands for the removed outer parenthesis. With t = "Max(3,4),5" the first
                    ' comma sees 2 against 0 and is skipped, the second sees 2 against 1 and
                    ' splits into "Max(3,4)" and "5".
                    Dim iOpenParenths As Integer = Regex.Matches(t.Substring(0, iPosComa), "\(").Count + 1
                    Dim iClosedParenths As Integer = Regex.Matches(t.Substring(0, iPosComa), "\)").Count
                    If iOpenParenths - iClosedParenths = 1 Then 'vd:  IIF(h,20,15)/0.0016580-7*a
                        params.Add(t.Substring(iStartIndex, iPosComa - iStartIndex))
                        iStartIndex = iPosComa + 1
                    End If
                    iPosComa = t.IndexOf(",", iPosComa + 1)
                End While
                params.Add(t.Substring(iStartIndex))
                ReDim args(params.Count - 1)
                For i As Integer = 0 To params.Count - 1
                    ' Plain numbers, thousands separators allowed in the format given by us, are
                    ' taken directly; anything else is evaluated recursively by ParseExpr.
                    If Not Double.TryParse(params(i), NumberStyles.Float Or NumberStyles.AllowThousands, us, args(i)) Then
                        args(i) = ParseExpr(params(i), vars)
                    End If
                Next
                value = EvalFn(sFn, args, value)
                If bMinus Then value = -value
            Else
                Call RaiseError(14, sFn) 'can't match function
            End If
        Catch ex As Exception
            ' An inner failure from a nested ParseExpr or EvalFn has already set the message, so
            ' it is not overwritten; Throw keeps the original stack.
            If Expression.errMsg = "" Then Expression.errMsg = ex.Message
            Throw
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Call .NET function for the indicated value and  compute.
    ''' </summary>
    ''' <param name="sFunction">String to extract function name, like Sin.</param>
    ''' <param name="value">Input value.</param>
    ''' <returns>Output value.</returns>
    Public Function EvalFn(sFunction As String, args() As Double, value As Double) As Double
        Try
            sFunction = sFunction.ToLower
            ' These five need at least two arguments, max and min any non-null array, every other
            ' name exactly one, and pi alone accepts zero.
            If args IsNot Nothing AndAlso "atan2|pow|round|gcd|lcm".Split("|"c).Contains(sFunction) Then
                If args.Length < 2 Then Call RaiseError(5, sFunction)
            ElseIf sFunction = "max" OrElse sFunction = "min" Then
                If args Is Nothing Then Call RaiseError(7, sFunction)
            ElseIf args Is Nothing OrElse (args IsNot Nothing AndAlso args.Length <> 1) Then
                If args.Length = 0 AndAlso sFunction = "pi" Then
                    Return Math.PI
                Else
                    Call RaiseError(6, sFunction)
                End If
            End If

            ' The \b anchors stop "nand" from matching as "and", so the full operator name is
            ' returned.
            Dim m As Match = Regex.Match(sFunction, "\b(" & sLogical & ")\b", RegexOptions.IgnoreCase)
            If m.Success Then
                Select Case m.Value
                    ' Mod is a floating remainder, e.g. 7.5 mod 2 gives 1.5; And, Or, Xor and Not
                    ' convert the Doubles to Long and work bitwise, e.g. 6 and 3 gives 2 and not 0
                    ' gives -1.
                    Case "mod" : value = value Mod args(0)
                    Case "and" : value = value And args(0)
                    Case "or" : value = value Or args(0)
                    Case "xor" : value = value Xor args(0)
                    Case "nand" : value = Not (value And args(0))
                    Case "nor" : value = Not (value Or args(0))
                    Case "xnor" : value = Not (value Xor args(0))
                    Case "not" : value = Not args(0)
                End Select
                Return value
            End If

            Select Case sFunction.Length
                Case Is > 4
                    Select Case sFunction
                        Case "acosh" : value = Math.Acosh(args(0))
                        Case "asinh" : value = Math.Asinh(args(0))
                        Case "atan2" : value = Math.Atan2(args(0), args(1))
                        Case "atanh" : value = Math.Atanh(args(0))
                        Case "floor" : value = Math.Floor(args(0))
                        ' A negative input only records message 20; execution goes on, Math.Log10
                        ' returns NaN and that becomes the result.
                        Case "log10" : If args(0) < 0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log10(args(0))
                        ' Math.Round rounds half to even, so round(2.5, 0) gives 2; a digit count
                        ' outside 0 to 15 throws and is caught below.
                        Case "round" : value = Math.Round(args(0), CInt(args(1)))
                        Case "ceiling" : value = Math.Ceiling(args(0))
                    End Select
                Case 4
                    Select Case sFunction
                        Case "acos" : value = Math.Acos(args(0))
                        Case "asin" : value = Math.Asin(args(0))
                        Case "atan" : value = Math.Atan(args(0))
                        Case "cosh" : value = Math.Cosh(args(0))
                        Case "log2" : If args(0) < 0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log(args(0), 2)
                        Case "sign" : value = Math.Sign(args(0))
                        Case "sinh" : value = Math.Sinh(args(0))
                        Case "sqrt" : If args(0) < 0 Then Expression.errMsg = Msg.GetMessage(19)
                            value = Math.Sqrt(args(0))
                        Case "tanh" : value = Math.Tanh(args(0))
                    End Select
                Case 3
                    Select Case sFunction
                        Case "abs" : value = Math.Abs(args(0))
                        Case "cos" : value = Math.Cos(args(0))
                        Case "exp" : value = Math.Exp(args(0))
                        Case "gcd" : value = GCD_LCM.GCD_Multiple(args)
                        Case "lcm" : value = GCD_LCM.LCM_Multiple(args)
                        Case "log" : If args(0) < 0 Then Expression.errMsg = Msg.GetMessage(20)
                            value = Math.Log(args(0))
                        Case "max" : value = args.Max()
                        Case "min" : value = args.Min()
                        Case "pow" : value = Math.Pow(args(0), args(1))
                        Case "sin" : value = Math.Sin(args(0))
                        Case "sqr" : If args(0) < 0 Then Expression.errMsg = Msg.GetMessage(19)
                            value = Math.Sqrt(args(0))
                        Case "tan" : value = Math.Tan(args(0))
                    End Select
                Case 2
                    Select Case sFunction
                        Case "ln" : value = Math.Log(args(0))
                    End Select
            End Select
        Catch ex As Exception
            If Expression.errMsg = "" Then Expression.errMsg = ex.Message
            Throw
        End Try
        Return value
    End Function
End Module
