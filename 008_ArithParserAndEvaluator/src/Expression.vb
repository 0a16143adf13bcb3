Public Module Expression

    Public errMsg As String

    ''' <summary>
    ''' Variables names and expressions used for them
    ''' </summary>
    Public _usedVariables As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Variables and values stored
    ''' </summary>
    Public vars As Dictionary(Of String, Double)

    ''' <summary>
    ''' Only a non-empty dictionary replaces the stored variable table. Passing Nothing or an empty
    ''' dictionary keeps the values from earlier calls.
    ''' </summary>
    Public Function Eval(ByVal s As String, Optional ByVal dicVariableValue As Dictionary(Of String, Double) = Nothing) As Double
        s = s.Trim()

        If dicVariableValue IsNot Nothing AndAlso dicVariableValue.Count > 0 Then
            vars = dicVariableValue
        End If

        ' A leading minus is a subtraction from 0, handled like any other, so only the first
        ' operand is negative: "-1+2" is 1.
        If s.StartsWith("-") Then
            Return parseTerm("0" & s)
        Else
            Return parseTerm(s)
        End If
    End Function

End Module
