''' <summary>
''' Parses a fixed sample, then prints its text, its rebuilt form and its value.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim se = "-3*(-5+6)"
        Dim m = MathExpression.parseMathExpression(se)
        Console.WriteLine(se)
        Console.WriteLine(m.ToString())
        Console.WriteLine(m.Eval().ToString(Globals.us))
    End Sub
End Module
