' 005's engine: what it does in its own way.
Partial Public Class EngineRules

    <Fact>
    Public Sub UndefinedVariableRaises()
        Dim vars As New Dictionary(Of String, Double) From {{"x", 2}}
        Assert.Equal(5.0, Eval("x+3", vars))
        Assert.True(Double.IsNaN(Eval("z+1", vars)))
        Assert.Equal(String.Format(Msg.GetMessage(8), "z"), Expression.errMsg)
        Assert.False(vars.ContainsKey("z"))
    End Sub

    <Fact>
    Public Sub ConstantsByArea()
        Dim vars As New Dictionary(Of String, Double)
        Dim out As New IO.StringWriter()
        Dim stdout = Console.Out
        Console.SetOut(out)
        Try
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "physics", vars)
            Assert.Equal(9.81, vars("g"))
            Assert.Equal("", out.ToString())
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "physics", vars)
            Assert.Contains(String.Format(Msg.GetMessage(11), "g", "physics", "physics"), out.ToString())
            out.GetStringBuilder().Clear()
            Expression.errMsg = ""
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "chemistry", vars)
            Dim notFound = String.Format(Msg.GetMessage(10), "chemistry")
            Assert.Equal(String.Format(Msg.GetMessage(12), notFound), out.ToString().TrimEnd())
        Finally
            Console.SetOut(stdout)
        End Try
    End Sub

End Class
