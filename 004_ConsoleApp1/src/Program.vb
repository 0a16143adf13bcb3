' Passes a fixed arithmetic expression string to Eval, then prints a greeting.
Imports ArithParserAndEvaluator.Expression
Module Program 

    Sub Main(args As String())
        Dim valStr = "1600/((1-(1+1/4)^30)/(1-(1+1/4)))"
        Eval(valStr, Nothing)
        Console.WriteLine("Hello World!")
    End Sub

End Module
