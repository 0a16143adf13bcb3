''' <summary>
''' Computes greatest common divisors and least common multiples of argument lists by folding them
''' pair by pair from the left. Both reject fewer than two arguments or non-integer values by
''' setting Expression.errMsg and throwing with that message.
''' </summary>
Module GCD_LCM
    Function GCD_Multiple(numbers As Double()) As Integer
        If numbers Is Nothing OrElse numbers.Length < 2 Then
            Expression.errMsg = String.Format(Msg.GetMessage(5), "GCD")  'ERROR 5 : Expects at least '{0}' arguments: 
            Throw New Exception(Expression.errMsg)
        End If
        Return numbers.Aggregate(Function(a, b) GCD(a, b))
    End Function

    Function GCD(a As Double, b As Double) As Integer
        If a <> Math.Floor(a) OrElse b <> Math.Floor(b) Then
            Expression.errMsg = String.Format(Msg.GetMessage(18), "GCD") '"{0} arguments should be integers."
            Throw New Exception(Expression.errMsg)
        End If
        ' Euclid's algorithm: 48,18 becomes 18,12, then 12,6, then 6,0, so the result is 6.
        While b <> 0
            Dim temp As Integer = b
            b = a Mod b
            a = temp
        End While
        Return Math.Abs(a)
    End Function

    Function LCM_Multiple(numbers As Double()) As Integer
        If numbers Is Nothing OrElse numbers.Length < 2 Then
            Expression.errMsg = String.Format(Msg.GetMessage(5), "LCM") ' "Expects at least 2 arguments"
            Throw New Exception(Expression.errMsg)
        End If
        Return numbers.Aggregate(Function(a, b) LCM(a, b))
    End Function

    Function LCM(a As Double, b As Double) As Integer
        ' A zero argument returns 0 before the integer check, so lcm(0,2.5) gives 0.
        If a = 0 OrElse b = 0 Then Return 0
        If a <> Math.Floor(a) OrElse b <> Math.Floor(b) Then
            Expression.errMsg = String.Format(Msg.GetMessage(18), "LCM") '"{0} arguments should be integers."
            Throw New Exception(Expression.errMsg)
        End If
        ' The product divided by the GCD: 12 and 15 give 180 \ 3 = 60.
        Return CLng(Math.Abs(a * b)) \ GCD(a, b)
    End Function
End Module
