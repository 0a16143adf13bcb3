Imports System.Globalization
Imports System.Math

Module Program

    ' Eval the string s, with a display
    <STAThread>
    Public Sub Main(args As String())
        Dim errorMessage, s As String, result As Double
        Dim vars As Dictionary(Of String, Double)
        Dim i As Integer, linetitle As Integer
        Dim nExample As Integer = 1

        'Set Current Culture 
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)

        '===============Test and Simple Example================
        vars = New Dictionary(Of String, Double)()

        s = "(1+2)+sin(3)*_2_1,1!-max(1,2,3)+sqrt(8,25^678*log(fact(7))+cos(4,7,9)"
        result = ArithmeticParserAndEvaluator.Expression.Eval(s)
        ' Read after Eval, so it holds the reason this evaluation failed.
        errorMessage = ArithmeticParserAndEvaluator.Expression.errMsg
        ' A NaN result is reported as a failed evaluation. Any other value is printed.
        If Double.IsNaN(result) Then
            Console.WriteLine(String.Concat(s, " not correctly evaluated. ", errorMessage))
        Else
            Console.WriteLine(String.Concat(s, "=", result.ToString))
        End If

        '-----------------------------Begin Short Example ---------------------
        Console.ReadKey()

        '-----------------------------------------------------------------
        Console.WriteLine(" Pleas press any key to see the results of the complicated examples")
        ' Waits for a key before the console is cleared.
        Console.ReadKey()

        Console.Clear()
    End Sub


End Module
