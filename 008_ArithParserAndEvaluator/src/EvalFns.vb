''' <summary>
''' Evaluates named functions for the parser. ExtractFunctionAndCallEval cuts the argument text out
''' of a call such as "pow(2,3)", evaluates each comma-separated piece through Eval, and hands the
''' numbers to EvalFn. EvalFn matches the name against the built-in functions without regard to case
''' and sends any unlisted name to EvalUserFunction. ExtractAndEvalVariable in Term.vb also calls
''' EvalFn with no arguments to probe names, so the constants pi and e resolve as if they were
''' variables.
''' </summary>
Public Module EvalFns

    Public Function ExtractFunctionAndCallEval(s As String, sFn As String, value As Double) As Double
        ' The argument text runs from just after the first '(' to the first ')' that follows it,
        ' e.g. "pow(2,3)" gives "2,3" and then the pieces {"2","3"}.
        Dim sArgs As String = s.Substring(s.IndexOf("(") + 1)
        sArgs = sArgs.Substring(0, sArgs.IndexOf(")"))
        Dim args As String()
        args = sArgs.Split(","c)
        Dim dargs As Double()
        ' dargs gets one slot per comma-separated piece, so "pi()" still yields one (empty)
        ' argument.
        ReDim dargs(args.Length - 1)
        For i As Integer = 0 To dargs.Length - 1
            dargs(i) = Eval(args(i))
        Next
        ' The incoming value is only passed through; EvalFn's result replaces it.
        value = EvalFn(sFn, dargs, value)
        Return value
    End Function


    Public Function EvalFn(ByVal sFunction As String, args As Double(), value As Double) As Double
        Dim nArgs = 0
        ' nArgs stays 0 when args is Nothing, which is how ExtractAndEvalVariable probes a bare
        ' name.
        If args IsNot Nothing Then nArgs = args.Length
        ' Lower-casing makes "SIN(x)" and "sin(x)" the same call.
        Select Case sFunction.ToLower()
            '------------------------------- build-in functions
            '------------- one argument
            Case "pi"
                ' Both 0 and 1 are accepted because "pi()" splits into one empty argument; any
                ' argument is ignored.
                If nArgs = 0 OrElse nArgs = 1 Then
                    value = Math.PI
                    Return value
                End If
            Case "mul"
                If nArgs = 2 Then
                    value = args(0) * args(1)
                    Return value
                Else
                    ' mul and div throw on a wrong argument count, while min, max, exp, pow, gcd
                    ' and lcm fall out of the Select and return 0.
                    Throw New Exception("Function [" & sFunction & "] expects two arguments ( as redefined ).")
                End If
            Case "fact"
                ' fact reads only the first argument; extra arguments are ignored.
                value = Factorial(args(0))
                Return value
            Case "div"
                If nArgs = 2 Then
                    ' Double division by zero gives Infinity or NaN rather than an exception.
                    value = args(0) / args(1)
                    Return value
                Else
                    Throw New Exception("Function [" & sFunction & "] expects two arguments ( as redefined ).")
                End If
            Case "e" ' euler number
                If nArgs = 0 OrElse nArgs = 1 Then
                    value = Math.E
                    Return value
                End If
            Case "e^x"
                value = Math.Exp(args(0))
                Return value
            Case "sin"
                value = Math.Sin(args(0))
                Return value
            Case "cos"
                value = Math.Cos(args(0))
                Return value
            Case "tan"
                value = Math.Tan(args(0))
                Return value
            Case "asin"
                value = Math.Asin(args(0))
                Return value
            Case "acos"
                value = Math.Acos(args(0))
                Return value
            Case "atan"
                value = Math.Atan(args(0))
                Return value
            Case "sec"
                ' Secant is built as 1/cos, and asec as acos of the reciprocal.
                value = 1 / Math.Cos(args(0))
                Return value
            Case "asec"
                value = Math.Acos(1 / args(0))
                Return value
            Case "sinh"
                value = Math.Sinh(args(0))
                Return value
            Case "asinh"
                value = Math.Asinh(args(0))
                Return value
            Case "cosh"
                value = Math.Cosh(args(0))
                Return value
            Case "acosh"
                value = Math.Acosh(args(0))
                Return value
            Case "tanh"
                value = Math.Tanh(args(0))
                Return value
            Case "atanh"
                value = Math.Atanh(args(0))
                Return value
            ' log and ln both give the natural logarithm.
            Case "log" 'Base: e
                value = Math.Log(args(0))
                Return value
            Case "ln" 'Base: e
                value = Math.Log(args(0))
                Return value
            Case "sqrt"
                value = Math.Sqrt(args(0))
                Return value
            Case "sign"
                value = Math.Sign(args(0))
                Return value
            Case "min"
                If nArgs = 2 Then
                    value = Math.Min(args(0), args(1))
                    Return value
                End If
            Case "abs"
                value = Math.Abs(args(0))
                Return value
            Case "max"
                If nArgs = 2 Then
                    value = Math.Max(args(0), args(1))
                    Return value
                End If
            Case "exp"
                ' With two arguments exp is a power like pow, e.g. exp(2,3) = 8.
                If nArgs = 2 Then
                    value = Math.Pow(args(0), args(1))
                    Return value
                End If
            Case "pow" ' raise to
                If nArgs = 2 Then
                    value = Math.Pow(args(0), args(1))
                    Return value
                End If
            Case "gcm"
                ' gcm and mcm fold over any number of arguments; gcd and lcm take exactly two.
                value = GCD_Multiple(args)
                Return value
            Case "gcd"
                If nArgs = 2 Then
                    value = GCD(args(0), args(1))
                    Return value
                End If
            Case "mcm"
                value = LCM_Multiple(args)
                Return value
            Case "lcm"
                If nArgs = 2 Then
                    value = LCM(args(0), args(1))
                    Return value
                End If

            Case Else

                ' Each call hands the user-function evaluator a new empty dictionary.
                Dim ds1 As New Dictionary(Of String, Double)
                Return EvalUserFunction(sFunction, args, value, ds1)

        End Select
        ' Reached only when a name matched but its argument-count check failed.
        Return 0
    End Function

End Module
