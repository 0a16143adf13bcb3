Imports System.Math

Friend Module Power

    ''' <summary>
    ''' Splits at the first '^'. The base goes to parseTerm and the exponent back through ParsePower,
    ''' so "2^3^2" is 2^9.
    ''' </summary>
    Friend Function ParsePower(s As String) As Double
        'Power has highest precedence
        'If power of unit such as m^2 treated by Term and never shows here

        Dim nposPower As Integer
        nposPower = s.IndexOf("^"c)
        ' A leading '^' gives position 0 and falls through to parseTerm.
        While (nposPower > 0)  'if nposPower=0 this is a strange case => ignored by while loop

            Dim temp As String = s.Substring(0, nposPower)
            s = s.Substring(nposPower + 1)
            Dim baseValue As Double = parseTerm(temp)
            Dim exponent As Double = ParsePower(s)
            ' Records the text as written, e.g. "2^3" (value 8), under "Power".
            AddToUsedVars("Power", temp & "^" & s)
            Return (Math.Pow(baseValue, exponent))
        End While

        'no more power
        'treat simple term
        Return Term.parseTerm(s)

    End Function

End Module
