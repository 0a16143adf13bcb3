Imports System.Math

Friend Module GCD_LCM

    Friend Function GCD_Multiple(numbers() As Double) As Integer
        Return 0
    End Function

    ' Function to calculate the greatest common divisor of two integers
    Friend Function GCD(a As Double, b As Double) As Integer
        Return 0
    End Function

    Friend Function LCM_Multiple(numbers() As Double) As Integer
        Return 0
    End Function

    ' Function to calculate the least common multiple of two integers
    Friend Function LCM(a As Double, b As Double) As Integer
        Return 0
    End Function
End Module
