' The rules both engines share. Engine.Tests compiles this file for 005's engine and Library.Tests
' for the library (009); each project imports its own engine's namespace. The engines keep their
' state in shared fields, so each project's tests stay in this one partial class.
Partial Public Class EngineRules

    ''' <summary>
    ''' When a test passes no dictionary, an empty one is used, so the engine never receives
    ''' Nothing.
    ''' </summary>
    Private Shared Function Eval(s As String, Optional vars As Dictionary(Of String, Double) = Nothing) As Double
        Return Expression.Eval(s, If(vars, New Dictionary(Of String, Double)))
    End Function

    Private Shared Sub AssertError(s As String, messageId As Integer, ParamArray args() As Object)
        Assert.True(Double.IsNaN(Eval(s)), s)
        Assert.Equal(String.Format(Msg.GetMessage(messageId), args), Expression.errMsg)
    End Sub

    <Fact>
    Public Sub PrecedenceAndSigns()
        Assert.Equal(14.0, Eval("2+3*4"))
        ' The minus after '*' stays with 6, so 3*-6 is -18; subtracting 3 then gives -21.
        Assert.Equal(-21.0, Eval("3*-6-(1+2)"))
        ' A leading minus applies to the whole power, so -2^2 is -4 and not 4.
        Assert.Equal(-4.0, Eval("-2^2"))
        Assert.Equal(-27.0, Eval("-3^3"))
        ' The denominator is (1-1.25^30)/(-0.25); the third argument compares to 9 decimal places.
        Assert.Equal(1600 / 3227.1742677852644, Eval("1600/((1-(1+1/4)^30)/(1-(1+1/4)))"), 9)
    End Sub

    <Fact>
    Public Sub PowersAreRightAssociative()
        ' Powers chain right to left: 3^2 is 9, then 2^9 is 512.
        Assert.Equal(512.0, Eval("2^3^2"))
        Assert.Equal(64.0, Eval("(2^2)^3"))
    End Sub

    <Fact>
    Public Sub Factorial()
        Assert.Equal(1.0, Eval("0!"))
        Assert.Equal(120.0, Eval("5!"))
        ' 0.5! is Γ(1.5), that is √π/2 ≈ 0.8862.
        Assert.Equal(Math.Sqrt(Math.PI) / 2, Eval("0.5!"), 12)
        ' (1-4) is -3, and the error text is that value followed by '!'.
        AssertError("(1-4)!", 15, "-3!")
    End Sub

    <Fact>
    Public Sub FunctionsWithSeveralArguments()
        ' Extra arguments fold pairwise: gcd(48,18) is 6, then gcd(6,12) is 6.
        Assert.Equal(6.0, Eval("gcd(48,18,12)"))
        Assert.Equal(60.0, Eval("lcm(12,15,30)"))
        Assert.Equal(5.0, Eval("max(1,5,3)"))
        Assert.Equal(1.0, Eval("min(4,1,3)"))
        Assert.Equal(1024.0, Eval("pow(2,10)"))
        AssertError("atan2(1)", 5, "atan2")
        AssertError("gcd(2.5,4)", 18, "GCD")
    End Sub

    <Fact>
    Public Sub FunctionsWithOneArgument()
        Assert.Equal(Math.Atan(1), Eval("atan(1)"))
        Assert.Equal(2.0, Eval("floor(2.5)"))
        Assert.Equal(-Math.PI, EvalFns.ExtractFunctionAndCallEval("-pi", "pi", 0))
    End Sub

    <Fact>
    Public Sub VariablesAreReadByTheirName()
        Dim vars As New Dictionary(Of String, Double) From {{"x", 3}, {"cost", 2}}
        Assert.Equal(4.0, Eval("x + 1", vars))
        Assert.Equal(6.0, Eval("x!", vars))
        Assert.Equal(4.0, Eval("cost*2", vars))
    End Sub

    <Fact>
    Public Sub LogicalOperatorsAndMod()
        ' Logical operators act on the bits: 110 and 011 is 010, or gives 111, and 7 xor 3 is 100.
        Assert.Equal(2.0, Eval("6 and 3"))
        Assert.Equal(7.0, Eval("6 or 3"))
        Assert.Equal(4.0, Eval("7 xor 3"))
        Assert.Equal(1.0, Eval("7 mod 3"))
        Assert.Equal(6.0, Eval("7 and (2*3)"))
        ' Logical operators share the left to right chain with '*': (6 and 3)*2 is 4.
        Assert.Equal(4.0, Eval("6 and 3*2"))
        ' not(5) is the bitwise complement, -6.
        Assert.Equal(-6.0, Eval("not(5)"))
    End Sub

    <Fact>
    Public Sub UnbalancedParenthesesAndEmptyExpression()
        ' More '(' than ')' appends message 16, more ')' appends message 17.
        Assert.True(Double.IsNaN(Eval("(1+2")))
        Assert.Equal(String.Format(Msg.GetMessage(1), "(1+2") & Msg.GetMessage(16), Expression.errMsg)
        Assert.True(Double.IsNaN(Eval("1+2)")))
        Assert.Equal(String.Format(Msg.GetMessage(1), "1+2)") & Msg.GetMessage(17), Expression.errMsg)
        AssertError("  ", 13)
        AssertError("2*", 3, "2*")
    End Sub

    <Fact>
    Public Sub SqrtAndLogOfNegatives()
        AssertError("sqrt(-1)", 19)
        AssertError("log(-10)", 20)
    End Sub

End Class
