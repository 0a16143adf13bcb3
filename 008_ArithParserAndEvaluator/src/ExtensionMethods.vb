Imports System.Runtime.CompilerServices

Module ExtensionMethods

    <Extension()>
    Public Function Factorial(ByVal number As Integer) As Double
        Dim result As Double

        If number > 3 Then
            result = number * Factorial(number - 1)
        ElseIf number > 1 Then
            ' For 2 or 3, n*(n-1) equals n! and ends the recursion, so 4 gives 4*6=24.
            result = number * (number - 1)
        ElseIf number = 1 OrElse number = 0 Then
            result = 1
        End If

        ' Negative input matches no branch, so result keeps its default 0.
        Return result
    End Function


End Module
