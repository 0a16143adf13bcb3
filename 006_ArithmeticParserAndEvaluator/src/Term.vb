Imports System.Globalization
Imports System.Math

Friend Module Term

    ''' <summary>
    ''' parse a simple term. Return the numerical value of the string s
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function parseTerm(s As String) As Double

        'trim s
        s = s.Trim
        ' Blank or whitespace-only input evaluates to 0.
        If String.IsNullOrEmpty(s) Then
            Return 0
        End If

        ' trim  the parentheses if any:
        If (s.Chars(0) = "("c AndAlso
            s.Chars(s.Length - 1) = ")"c) Then
            ' Strips exactly one outer pair and evaluates what it held, e.g. "(1+2)" gives 3.
            Return Expression.ParseExpr(s.Substring(1, s.Length - 2))
        End If

        ' if the string s is the name of a variable, eval its value
        s = ExtractAndEvalVariable(s)

        ' if s="null" return 0
        If (s = "null") Then
            ' The literal "null" counts as 0.
            Return 0
        End If

        'if s is empty then 0
        If String.IsNullOrEmpty(s) Then
            Return 0
        End If

        'search for functions
        Dim nposOpenParenthesis As Integer = s.IndexOf("("c)
        Dim nposCloseParenthesis As Integer = s.IndexOf(")"c)

        If (nposOpenParenthesis > 0) AndAlso (nposCloseParenthesis > nposOpenParenthesis) Then
            'if s  contains parentheses
            If (nposOpenParenthesis = 0) Then 'only one opening parenthesis 
                Return ExtractAndEvalInsideParentheses(s)
            Else ' allow function that have Parenthesis in it
                ' The function name is the text before the first '('.
                Dim funName = s.Substring(0, nposOpenParenthesis)
                Dim fn As Double = EvalFns.ExtractFunctionAndCallEval(s, funName, parseTerm(s.Substring(nposOpenParenthesis)))
                ' The whole call text is recorded under "Function", separately from the name
                ' recorded in EvalFns.
                AddToUsedVars("Function", s)
                Return fn
            End If

        End If


        ' else this is a simple term
        ' a simple term is a double number or a signed integer
        ' search for factorial
        Dim nPosFact = s.IndexOf("!"c)
        ' A '!' at position 0 is not treated as a factorial. For "4!" the operand is 4.
        If (nPosFact > 0) Then
            Dim value = parseTerm(s.Substring(0, nPosFact))
            Return EvalFactorial(s, value)
        End If

        'the term is a simple (signed) number
        Dim number As Double
        ' Always parses with en-US rules, whatever the current culture, so "1,234.5" gives 1234.5.
        ' Unparseable text gives 0.
        If Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, New CultureInfo("en-US", False), number) Then
            Return number
        Else
            Return 0.0
        End If

    End Function
    Friend Function EvalFactorial(s As String, value As Double) As Double
        Dim f As Double = 1.0
        Try
            ' CInt rounds to the nearest integer. Operands below 2 give 1. For value 4 the result
            ' is 2*3*4 = 24.
            For i As Integer = 2 To CInt(value)
                f *= i
            Next

            'add to the dictionary
            AddToUsedVars("System", s)

            'return the result
            Return f

        Catch ex As Exception
            ' A CInt overflow on a huge operand lands here. It sets errMsg and returns 0.
            errMsg = "Error in function Factorial." & ex.Message
            Return 0.0
        End Try
    End Function


    ''' <summary>
    ''' return the variable's value as text, or s itself, such as a number or a function call
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ExtractAndEvalVariable(s As String) As String

        'If s doesn't contain variable
        'exception is any function is specified like aaaa(

        'nparenthesis>0 suppress Function parentheses
        Dim nparenthesis As Integer = s.IndexOf("("c)
        If (nparenthesis > 0) AndAlso
            (Char.IsLetter(s.Chars(0)) OrElse s.Chars(0) = "_"c OrElse s.Chars(0) = "$"c) Then
            Return s
        End If

        If vars IsNot Nothing AndAlso vars.ContainsKey(s) Then Return vars(s).ToString("R", CultureInfo.InvariantCulture)
        Return s

    End Function

    Friend Function ExtractAndEvalInsideParentheses(s As String) As Double

        Return 1
    End Function

    Friend Sub AddToUsedVars(s As String, value As String)
        ' Created on demand so that callers who bypass Eval still get a dictionary.
        If _usedVariables Is Nothing Then _usedVariables = New Dictionary(Of String, List(Of String))

        If (_usedVariables.ContainsKey(s) = False) Then
            _usedVariables.Add(s, New List(Of String))
        End If

        ' Duplicate texts are ignored, so each distinct entry appears once per key.
        If (_usedVariables(s).Contains(value) = False) Then
            _usedVariables(s).Add(value)
        End If
    End Sub
End Module
