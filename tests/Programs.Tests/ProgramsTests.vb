Imports System.IO

' Each console program is run as built, in its output folder, and its output is read.
Public Class ProgramsTests

    Private Shared Function OutputFolder(part As String) As String
        Dim outDir = New DirectoryInfo(AppContext.BaseDirectory)
        ' The tests run five levels below the repository root
        ' (root/tests/Programs.Tests/bin/<configuration>/<framework>), so five Parent steps reach
        ' the root.
        Dim root = outDir.Parent.Parent.Parent.Parent.Parent.FullName
        ' The program must be built with the same configuration and framework folder names as the
        ' tests, or this folder does not exist.
        Return Path.Combine(root, part, "src", "bin", outDir.Parent.Name, outDir.Name)
    End Function

    ' The two early parsers share their names, so each built CnslExpression.dll is loaded on its own.
    Private Shared Function Parse(part As String, text As String) As Object
        Dim parser = Reflection.Assembly.Load(File.ReadAllBytes(Path.Combine(OutputFolder(part), "CnslExpression.dll")))
        ' The parser is reached by reflection and returned as Object, so callers call ToString and
        ' Eval late-bound; Invoke gets Nothing as its target, so parseMathExpression must be
        ' Shared.
        Return parser.GetType("CnslExpression.MathExpression").GetMethod("parseMathExpression").Invoke(Nothing, {text})
    End Function

    Private Shared Function Run(part As String, dll As String, input As String, Optional inTerminal As Boolean = False) As String
        Dim dir = OutputFolder(part)
        ' A program that waits for keys needs a terminal: script gives it one.
        Dim info = If(inTerminal,
            New ProcessStartInfo("script", $"-qfc ""dotnet {dll}"" /dev/null"),
            New ProcessStartInfo("dotnet", dll))
        ' Running in the output folder lets the program find files it opens by relative path.
        info.WorkingDirectory = dir
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Using p = Process.Start(info)
            p.StandardInput.Write(input)
            ' Closing standard input gives the program end of input once everything has been
            ' written.
            p.StandardInput.Close()
            ' Output is read to the end before waiting; a program that fills the output pipe would
            ' otherwise block while the test waits for it.
            Dim output = p.StandardOutput.ReadToEnd()
            ' A program that has not exited after 60 seconds fails the test instead of hanging it.
            Assert.True(p.WaitForExit(60000))
            Return output
        End Using
    End Function

    <Fact>
    Public Sub CnslExpressionPrintsSampleParsedFormAndValue()
        ' With no input, the sample comes out as three lines (as written, as parsed, and its
        ' value); RemoveEmptyEntries drops blank lines.
        Dim lines = Run("003_CnslExpression", "CnslExpression.dll", "").Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"-3*(-5+6)", "-3*(-5+6)", "-3"}, lines)
        ' 6/3*2 evaluates left to right: (6/3)*2 = 4, not 6/(3*2) = 1.
        Dim quotient = Parse("003_CnslExpression", "6/3*2")
        Assert.Equal("6/3*2", quotient.ToString())
        Assert.Equal(4.0, quotient.Eval())
    End Sub

    <Fact>
    Public Sub EarlyParserReadsProductsPowersDifferencesAndGroups()
        ' Each call loads a fresh copy of the assembly, so the checks do not depend on one
        ' another.
        Assert.Equal(6.0, Parse("001_CnslExpression", "2*3").Eval())
        Assert.Equal(8.0, Parse("001_CnslExpression", "2^3").Eval())
        Assert.Equal(2.0, Parse("001_CnslExpression", "5-3").Eval())
        ' (1+2)*(3+4) = 3*7 = 21, so groups are evaluated before the product.
        Assert.Equal(21.0, Parse("001_CnslExpression", "(1+2)*(3+4)").Eval())
    End Sub

    <Theory>
    <InlineData("004_ConsoleApp1", "ConsoleApp1.dll", "Hello World!")>
    <InlineData("007_ConsoleApp2", "ConsoleApp2.dll", "Hello, World!")>
    Public Sub ConsoleAppEvaluatesSampleThroughLibraryAndGreets(part As String, dll As String, greeting As String)
        ' Both programs get the same check and differ only in the greeting they print last.
        Dim output = Run(part, dll, "")
        ' The library prints each value it records, among them the sample's denominator.
        Assert.Contains("3227.1742677852644", output)
        Assert.EndsWith(greeting & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub ArithmeticProgramListsConstantsSamplesAndTypedExpressions()
        ' Two expressions are typed, each ended by vbLf, followed by an empty line; Run then
        ' closes the input.
        Dim output = Run("005_ArithmeticParserAndEvaluator", "ArithmeticParserAndEvaluator.dll", "2*(3+x)" & vbLf & "7 mod 3" & vbLf & vbLf)
        Dim lines = output.Split(Environment.NewLine)
        Assert.Contains("'physics' area constants:", lines)
        Assert.Contains("'mathematics' area constants:", lines)
        Assert.Contains("g: 9.81", lines)
        ' Each failing sample prints its expression, then "**ERROR**", then the message, with
        ' nothing between them.
        Assert.Contains("sqrt(-1)**ERROR** The square root of a negative number is not defined.", output)
        Assert.Contains("gcd(2.5,4)**ERROR** GCD arguments should be integers.", output)
        Assert.Contains("z+1**ERROR** The variable 'z' is not defined.", output)
        ' With g = 9.81: sqrt(2*9.81*10) = sqrt(196.2) = 14.0071...
        Assert.Contains("sqrt(2*g*10)14.007141035914502", output)
        ' Redirected, the columns run together: expression, result, then the first note.
        Assert.Contains(".2*(3+x)8x = 1", output)
        ' 7 mod 3 = 1, and the line ends right after the result.
        Assert.Contains(".7 mod 31" & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub CommandlineSampleSaysWhyThenWaitsForKeysAndClears()
        ' The keys "ab" answer the program's key prompt.
        Dim output = Run("006_ArithmeticParserAndEvaluator", "ArithmeticParserAndEvaluator.dll", "ab", inTerminal:=True)
        Dim failed = output.IndexOf(" not correctly evaluated. Unbalanced parentheses in '(1+2)+sin(3)")
        Dim pressKey = output.IndexOf(" Pleas press any key")
        Dim cleared = output.IndexOf(ChrW(27) & "[2J")
        ' IndexOf gives -1 when a text is missing, so the chain requires all three and in this
        ' order: the failure, then the prompt, then the clear-screen escape; the whole output is
        ' the failure message.
        Assert.True(failed > 0 AndAlso failed < pressKey AndAlso pressKey < cleared, output)
    End Sub
End Class
