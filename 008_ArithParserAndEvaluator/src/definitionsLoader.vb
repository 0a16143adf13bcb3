''' <summary>
''' Declares loaders for definitions grouped by area code; the area list returned is an empty array.
''' </summary>
Public Module definitionsLoader

    Public Sub LoadDefinitionsByArea(ByVal areaCode As String, ByRef vars As Dictionary(Of String, String))

    End Sub

    Public Function LoadDefinitionsAreas() As String()

        Return {}
    End Function

End Module
