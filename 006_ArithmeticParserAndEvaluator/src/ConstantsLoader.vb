''' <summary>
''' Holds one constants routine whose empty body leaves the passed dictionary unchanged.
''' </summary>
Friend Module ConstantsLoader
    Friend Sub LoadConstantsByArea(xmlPath As String, areaCode As String, ByRef vars As Dictionary(Of String, Double))

    End Sub
End Module
