''' <summary>
''' Rewrites '^', '*' and '/' in an expression as call text: mul(pw(...)), mul(...) and div(...),
''' splitting the whole input at the operator's position.
''' </summary>
Module ProductAndDivision

    Function ParseProductAndDivision(ByVal s As String) As Double

        Dim OpFound As Boolean = False
        Dim Phrase As String = s

        For index As Integer = 0 To Phrase.Length - 1

            If Phrase.Chars(index) = "^"c Then

                s = "mul(pw(" & Phrase.Substring(0, index) & "," & Phrase.Substring(index + 1).Trim() & "))"
                OpFound = True
            End If

            If Phrase.Chars(index) = "*"c Then

                ' Every match rebuilds s from the untouched Phrase, so the rightmost operator
                ' decides the text: "6/2*3" becomes "mul(6/2,3)".
                s = "mul(" & Phrase.Substring(0, index) & "," & Phrase.Substring(index + 1).Trim() & ")"
                OpFound = True
            End If

            If Phrase.Chars(index) = "/"c Then

                s = "div(" & Phrase.Substring(0, index) & "," & Phrase.Substring(index + 1).Trim() & ")"
                OpFound = True
            End If

        Next

        Return 0
    End Function

End Module
