' 005's engine: what it does in its own way.
Partial Public Class EngineRules

    <Fact>
    Public Sub UndefinedVariableRaises()
        Dim vars As New Dictionary(Of String, Double) From {{"x", 2}}
        Assert.Equal(5.0, Eval("x+3", vars))
        ' An unknown name is expected to give NaN and message 8 formatted with that name, with the
        ' caller's dictionary left without it.
        Assert.True(Double.IsNaN(Eval("z+1", vars)))
        Assert.Equal(String.Format(Msg.GetMessage(8), "z"), Expression.errMsg)
        Assert.False(vars.ContainsKey("z"))
    End Sub

    <Fact>
    Public Sub ConstantsByArea()
        Dim vars As New Dictionary(Of String, Double)
        Dim out As New IO.StringWriter()
        Dim stdout = Console.Out
        Dim culture = Globalization.CultureInfo.CurrentCulture
        ' Console output is captured so the loader's messages can be compared; Finally restores
        ' the writer and the culture for later tests.
        Console.SetOut(out)
        ' Here a comma is the decimal separator; the file writes 9.81.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "physics", vars)
            Assert.Equal(9.81, vars("g"))
            ' Loading the same area a second time is expected to write nothing.
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "physics", vars)
            Assert.Equal("", out.ToString())
            Dim twoAreas = IO.Path.GetTempFileName()
            IO.File.WriteAllText(twoAreas, "<constants><area code='a'><constant id='k'><value>1</value></constant></area><area code='b'><constant id='k'><value>2</value></constant></area></constants>")
            ' The same id in two areas: loading b after a writes message 11 with the id, the new
            ' area and the old one, and b's value replaces a's.
            ConstantsLoader.LoadConstantsByArea(twoAreas, "a", vars)
            ConstantsLoader.LoadConstantsByArea(twoAreas, "b", vars)
            Assert.Equal(String.Format(Msg.GetMessage(11), "k", "b", "a"), out.ToString().TrimEnd())
            Assert.Equal(2.0, vars("k"))
            IO.File.Delete(twoAreas)
            ' Only output written after this point is compared.
            out.GetStringBuilder().Clear()
            Expression.errMsg = ""
            ' An unknown area writes message 10 wrapped in message 12.
            ConstantsLoader.LoadConstantsByArea("./constants.xml", "chemistry", vars)
            Dim notFound = String.Format(Msg.GetMessage(10), "chemistry")
            Assert.Equal(String.Format(Msg.GetMessage(12), notFound), out.ToString().TrimEnd())
        Finally
            Console.SetOut(stdout)
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
    End Sub

End Class
