Module GCD_LCM

    ''' <summary>
    ''' Greatest Common Divisor from any number of elements.
    ''' </summary>
    ''' <param name="numbers">Numbers array.</param>
    Public Function GCD_Multiple(numbers() As Double) As Integer
        If numbers Is Nothing OrElse numbers.Length < 2 Then
            Expression.errMsg = String.Format(Msg.GetMessage(5), "GCD")
            Throw New Exception(Expression.errMsg)
        End If
        ' Folds pairwise, so gcd(12, 18, 8) = gcd(gcd(12, 18), 8) = gcd(6, 8) = 2.
        Return numbers.Aggregate(Function(a, b) GCD(a, b))
    End Function

    ''' <summary>
    ''' Greatest Common Divisor from 2 numbers.
    ''' </summary>
    ''' <param name="a">First number.</param>
    ''' <param name="b">Second number.</param>
    ''' <returns>Greatest common divisor of a and b.</returns>
    Public Function GCD(ByVal a As Double, ByVal b As Double) As Integer
        ' Only whole numbers are accepted, so 2.5 is rejected.
        If a <> Math.Floor(a) OrElse b <> Math.Floor(b) Then
            Expression.errMsg = String.Format(Msg.GetMessage(18), "GCD")
            Throw New Exception(Expression.errMsg)
        End If

        ' Euclid's algorithm runs (12, 18) → (18, 12) → (12, 6) → (6, 0), giving 6.
        While b <> 0
            Dim temp As Integer = b
            b = a Mod b
            a = temp
        End While

        ' Abs keeps the result positive for negative inputs, so gcd(-4, 6) = 2.
        Return Math.Abs(a)
    End Function

    ''' <summary>
    ''' Least Common Multiple from any number of elements.
    ''' </summary>
    ''' <param name="numbers">Numbers array.</param>
    Public Function LCM_Multiple(numbers() As Double) As Integer
        If numbers Is Nothing OrElse numbers.Length < 2 Then
            Expression.errMsg = String.Format(Msg.GetMessage(5), "LCM")
            Throw New Exception(Expression.errMsg)
        End If
        ' Folds pairwise, so lcm(4, 6, 10) = lcm(12, 10) = 60.
        Return numbers.Aggregate(Function(a, b) LCM(a, b))
    End Function

    ''' <summary>
    ''' Least Common Multiple from 2 numbers.
    ''' </summary>
    ''' <param name="a">First number.</param>
    ''' <param name="b">Second number.</param>
    ''' <returns>Least common multiple of a and b.</returns>
    Public Function LCM(a As Double, b As Double) As Integer
        ' Zero is handled first, so GCD(0, 0) = 0 is never used as a divisor.
        If a = 0 OrElse b = 0 Then Return 0
        If a <> Math.Floor(a) OrElse b <> Math.Floor(b) Then
            Expression.errMsg = String.Format(Msg.GetMessage(18), "LCM")
            Throw New Exception(Expression.errMsg)
        End If
        ' For 4 and 6 this gives 24 \ 2 = 12.
        Return Math.Abs(a * b) \ GCD(a, b)
    End Function
End Module
