''' <summary>
''' Computes greatest common divisors and least common multiples, for pairs and by folding across an
''' array, backing the gcd, gcm, lcm and mcm functions in EvalFns.
''' </summary>
Module GCD_LCM
    ''' <summary>
    ''' Folds pairwise from the first element, e.g. {12,18,8} gives GCD(12,18) = 6, then GCD(6,8) =
    ''' 2. An empty array fails at numbers(0).
    ''' </summary>
    Public Function GCD_Multiple(ByVal numbers() As Double) As Integer
        Dim result As Integer = CInt(numbers(0))
        For i As Integer = 1 To numbers.Length - 1
            result = GCD(result, numbers(i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Euclid's algorithm on absolute values: GCD(12,18) steps (12,18), (18,12), (12,6), (6,0) and
    ''' returns 6. GCD(0,0) returns 0.
    ''' </summary>
    Public Function GCD(ByVal a As Double, ByVal b As Double) As Integer
        Dim r As Double

        If a < 0 Then a = -a
        If b < 0 Then b = -b

        While b <> 0
            r = (a Mod b)
            a = b
            b = r
        End While

        Return CInt(a)
    End Function

    Public Function LCM_Multiple(ByVal numbers() As Double) As Integer
        ' Each pairwise result is converted with CInt before the next step.
        Dim result As Integer = CInt(numbers(0))
        For i As Integer = 1 To numbers.Length - 1
            result = LCM(result, numbers(i))
        Next
        Return result
    End Function

    Public Function LCM(a As Double, b As Double) As Integer
        If a = 0 OrElse b = 0 Then Return 0
        Dim gcdValue As Integer = GCD(a, b)
        ' Dividing before multiplying keeps the intermediate value small, e.g. LCM(4,6) = (4\2)*6
        ' = 12. A zero input returned 0 above, so the divisor is never 0.
        Return CInt((a \ gcdValue) * b)
    End Function

End Module
