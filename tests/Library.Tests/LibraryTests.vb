' The library (009): what it does in its own way, its definitions and its messages.
Partial Public Class EngineRules

    <Fact>
    Public Sub UndefinedVariableIsAddedAsNaN()
        ' The dictionary passed to Eval is changed by it: after the call on "z+1" it also holds z,
        ' which the last assertion reads back.
        Dim vars As New Dictionary(Of String, Double) From {{"x", 2}}
        Assert.Equal(5.0, Eval("x+3", vars))
        ' z is in neither vars nor anywhere else, so the value is NaN and Expression.errMsg is
        ' left holding message 8.
        Assert.True(Double.IsNaN(Eval("z+1", vars)))
        Assert.Equal(Msg.GetMessage(8), Expression.errMsg)
        Assert.True(Double.IsNaN(vars("z")))
    End Sub

    <Fact>
    Public Sub DefinitionsByArea()
        Assert.Equal({"physics", "electricity", "finance"}, definitionsLoader.LoadDefinitionsAreas())
        Dim definitions As New Dictionary(Of String, String)
        ' The dictionary is filled from the area's definitions; values stay text and may carry a
        ' unit ("9.81 m/s2"), and a function's key includes its parameter list.
        definitionsLoader.LoadDefinitionsByArea("physics", definitions)
        Assert.Equal("9.81 m/s2", definitions("g"))
        Assert.Equal("2", definitions("m"))
        Assert.Equal("m*v^2/2", definitions("Ek(m,v)"))
        Dim unknown As New Dictionary(Of String, String)
        ' An area that is not in the list leaves the dictionary empty instead of throwing.
        definitionsLoader.LoadDefinitionsByArea("chemistry", unknown)
        Assert.Empty(unknown)
    End Sub

    <Fact>
    Public Sub UserFunctionsAreSavedTogether()
        UserFns.Add("area", {"r"}, "pi*r^2")
        UserFns.Add("speed", {"d", "t"}, "d/t")
        ' ToXML writes userFunctions.xml in the working directory; each name is the inner text of
        ' a function element nested in a function element under the root, in the order the
        ' functions were added.
        UserFns.ToXML()
        Dim saved As New Xml.XmlDocument()
        saved.Load("userFunctions.xml")
        Assert.Equal({"area", "speed"}, saved.SelectNodes("/*/function/function").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText))
    End Sub

    <Fact>
    Public Sub Messages()
        Assert.Equal("The expression is empty.", Msg.GetMessage(13))
        ' An unknown number gives a text naming the number and the language instead of throwing.
        Assert.Equal("Message 99 not found for language en-US.", Msg.GetMessage(99))
    End Sub

End Class
