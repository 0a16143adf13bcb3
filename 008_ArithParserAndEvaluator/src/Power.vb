''' <summary>
''' Looks for '^' in an expression and rewrites it as pow(left,right) call text.
''' </summary>
Module Power
    Public Function ParsePower(s As String) As Double
        Dim OpFound As Boolean = False
        Dim Phrase As String = s

        For index As Integer = 0 To Phrase.Length - 1

            If Phrase.Chars(index) = "^"c Then
                ' Every match rebuilds s from the whole input, so the last '^' wins: "2^3^4" gives
                ' "pow(2^3,4)".
                s = "pow(" & Phrase.Substring(0, index) & "," & Phrase.Substring(index + 1).Trim() & ")"
                OpFound = True
            End If

        Next

        Return 0
    End Function

End Module
