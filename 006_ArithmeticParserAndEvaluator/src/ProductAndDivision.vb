Imports System.Math

Friend Module ProductAndDivision

    Friend Function ParseProductAndDivision(s As String) As Double
        Dim nposProduct, nposDivision As Integer
        Dim temp As String

        ' InStrRev finds the last one, is 1-based and returns 0 when the character is absent.
        nposProduct = InStrRev(s, "*")
        nposDivision = InStrRev(s, "/")

        'treat multiplication and / or division
        While ((nposProduct > 0) OrElse (nposDivision > 0))
            ' Splits at the last operator, so the left side groups first: "2*3/4" gives ("2*3") / 4
            ' = 1.5, and "8/2*2" gives ("8/2") * 2 = 8.
            If nposProduct > nposDivision Then
                ' Converts the 1-based position: the text before the operator, then the text after
                ' it.
                temp = s.Substring(0, nposProduct - 1)
                s = s.Substring(nposProduct)
                Return (ParseProductAndDivision(temp) * ParseProductAndDivision(s))
            Else
                temp = s.Substring(0, nposDivision - 1)
                s = s.Substring(nposDivision)
                Return (ParseProductAndDivision(temp) / ParseProductAndDivision(s))
            End If
        End While

        'no more product or no division
        'treat power
        Return Power.ParsePower(s)
    End Function

End Module
