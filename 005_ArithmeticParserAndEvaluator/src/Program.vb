Imports System.Console
Imports SC = ArithmeticParserAndEvaluator.Expression

Module Program

    Dim vars As New Dictionary(Of String, Double)      'Definizione di un dizionario per le variabili

    Sub Main(args As String())
        ' Constants load first, so Add throws if the XML already defines x or y.
        Load_Constants(vars)
        vars.Add("x", 1.0)
        vars.Add("y", 2.5)

        Dim samples As String() = {
            "3 And 2",
            "(x+1)*(x-1)",
            "1600/((1-(1+1/4)^30)/(1-(1+1/4)))",
            "max(-5, -abs(-x))",
            "1/0",
            "sqrt(-1)",
            "log(-10)",
            "gcd(2.5,4)",
            "(2 + (3 * (4 + 5)))",
            "log(10)+ln(exp(1))",
            "(x+1)*(x-1)",
            "3*-6-(1+2)",
            "(x+y)/(x-y)",
            "atan2(pi/2,pi)",
            "100!",
            "3 And 2",
            "7 xor 3",
            "gcd(48,18,12)",
            "lcm(12,15,30)",
            ")2 + (3 * (4 + 5))(",
            "(1+2)!",
            "x+3!",
            "sqrt(2*g*10)",
            "x+3!",
            "max(-5, -abs(-x))",
            "log(100)/ln(10)",
            "sqrt(pow(x,2)+3!)",
            "3*(1+4)",
            "3*(x+4)",
            "pow(max(pow(x,2),cos(x*pi),pow(y,3),-8/7),2)",
            "sqrt(16)+pow(2,3)",
            "abs(-5)+sign(-5)",
            "z+1",
            "4.5!"
        }
        ' Start columns for the #, Expression, Result and Notes fields.
        Dim colPos As Integer() = New Integer() {0, 4, 15, 35}
        DspTitle(colPos)

        ' Passed ByRef, so numbering continues from the samples into user input.
        Dim nExample As Integer = 1
        For Each sample As String In samples
            EvalAndDsp(colPos, sample, nExample)
        Next

        'Loop to process the input expressions from the user
        While True
            Console.Write("Input an expression (or press 'Enter' to exit): ")
            Dim userExpression As String = Console.ReadLine()

            ' ReadLine returns Nothing at end of input, and Nothing = "" is True here, so that
            ' also exits.
            If userExpression = "" Then Exit While

            DspTitle(colPos)
            EvalAndDsp(colPos, userExpression, nExample)
        End While
    End Sub

    Public Sub DspTitle(vPos As Integer())
        CursorLeft = vPos(0)
        Write("{0,-2}", "#")
        CursorLeft = vPos(1)
        Write("Expression")
        CursorLeft = vPos(2)
        Write("Result")
        CursorLeft = vPos(3)
        WriteLine("Notes")
        WriteLine(New String("-"c, 80))
    End Sub
    Public Sub EvalAndDsp(vPos As Integer(), s As String, Optional ByRef nExample As Integer = 0)
        Try
            ' Evaluated before anything is printed. An exception is printed below, where the line
            ' stops.
            Dim result As Double = SC.Eval(s, vars)
            If nExample > 0 Then
                CursorLeft = vPos(0)
                Write((nExample).ToString.PadLeft(2, " ") & ".")
                nExample += 1
            End If
            CursorLeft = vPos(1)
            Write(s)
            ' A long expression that runs into the Result column pushes the result onto the next
            ' line.
            If CursorLeft > vPos(2) - 1 Then WriteLine("")
            CursorLeft = vPos(2)
            ' NaN marks a failed evaluation, and errMsg holds the reason.
            If Double.IsNaN(result) Then
                WriteLine("**ERROR** " & SC.errMsg)
                WriteLine("")
                Exit Sub
            End If
            Write(result.ToString)
            If CursorLeft + 2 >= vPos(3) Then WriteLine("")
            For i As Integer = 0 To SC._usedVariables.Count - 1
                Dim key As String = SC._usedVariables.Keys(i)
                If key(0) = "+" Then key = key.Substring(1)
                Dim valuesList As List(Of String) = SC._usedVariables.Values(i)
                '-------------------------
                'To avoid identical duplicate entries for the same variable
                'only     when the same variable is listed with a different value is it placed on a separate line
                '-------------------------
                Dim lst As New List(Of String)
                ' Each variable-value pair is printed once. The same variable with another value
                ' gets its own line.
                For j As Integer = 0 To valuesList.Count - 1
                    CursorLeft = vPos(3)
                    Dim s2 As String = $"{key} = {valuesList(j)}"
                    If lst.Contains(s2) Then Continue For
                    lst.Add(s2)
                    ' Right-aligns the text within 80 columns when it would pass column 79.
                    If vPos(3) + s2.Length > 79 Then CursorLeft = 80 - s2.Length
                    WriteLine($"{key} = {valuesList(j)}")
                Next
            Next
            WriteLine("")
        Catch ex As Exception
            WriteLine("**ERROR** " & ex.Message)
        End Try
    End Sub

    Sub Load_Constants(ByRef vars As Dictionary(Of String, Double))
        Dim xmlPath As String = "./constants.xml" 'Path of the XML file containing the constants

        'Check if the constants file exists
        If Not System.IO.File.Exists(xmlPath) Then
            WriteLine($"Error: The file '{xmlPath}' was not found.")
            Return
        End If

        'Example usage: load constants by area
        Dim areaCodes = New String() {"physics", "mathematics"} 'In the XML file physics and mathematics are two areas. Codes must be in lowercase
        ' Order matters: for an id in both areas, mathematics' value wins and the warning names
        ' physics.
        For Each areaCode In areaCodes
            LoadConstantsByArea(xmlPath, areaCode, vars)

            'Display loaded constants for the area
            WriteLine($"'{areaCode}' area constants:")

            ' Lists everything in vars so far, so each area's listing also shows x, y and earlier
            ' areas' constants.
            For Each kvp As KeyValuePair(Of String, Double) In vars
                WriteLine($"{kvp.Key}: {kvp.Value}")
            Next
        Next
    End Sub
End Module
