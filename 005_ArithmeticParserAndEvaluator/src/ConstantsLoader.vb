Imports System.Xml

Module ConstantsLoader
    Public Sub LoadConstantsByArea(xmlPath As String,
    areaCode As String,
    ByRef vars As Dictionary(Of String, Double))

        ' Static, so it outlives each call and remembers the first area that defined each id
        ' across all areas loaded; loading that area again is no duplicate.
        Static constantsAreas As New Dictionary(Of String, List(Of String))

        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlPath)

            'Selects the constant <area> node whose "code" attribute matches the provided area_code
            Dim constantAreaNode As XmlNode =
            xmlDoc.SelectSingleNode($"//constants/area[@code='{areaCode}']")

            If constantAreaNode Is Nothing Then
                Term.RaiseError(10, areaCode) 'ERROR 10 : Constants not found in the specified area:
                Return
            End If

            Dim constantNodes As XmlNodeList = constantAreaNode.SelectNodes("constant")
            Dim id As String,
            valueNode As XmlNode,
            parsedValue As Double
            For Each constantNode As XmlNode In constantNodes
                id = constantNode.Attributes("id")?.Value
                valueNode = constantNode.SelectSingleNode("value")

                ' Entries with no id, no value or a non-numeric value are skipped silently.
                ' TryParse uses us, so "9.81" reads the same on every machine.
                If id IsNot Nothing AndAlso valueNode IsNot Nothing AndAlso Double.TryParse(valueNode.InnerText, us, parsedValue) Then
                    If constantsAreas.ContainsKey(id) AndAlso constantsAreas(id)(0) <> areaCode Then
                        Console.WriteLine($"{Msg.GetMessage(11)}", id, areaCode, constantsAreas(id)(0)) '"Warning: The constant with id = '{0}' is duplicated. There is a constant with the same id in the area '{1}'. This constant uses the value of the constant with the same id defined in the area '{2}'."
                    Else
                        constantsAreas(id) = New List(Of String)
                        constantsAreas(id).Add(areaCode)
                    End If
                    ' Assigned even for a duplicate id, so the area loaded last supplies the
                    ' value.
                    vars(id) = parsedValue
                End If
            Next
        Catch ex As Exception
            ' Errors are printed, not rethrown. Constants added before the failure stay loaded.
            Console.WriteLine($"{Msg.GetMessage(12)}", ex.Message) '"Error reading constants: {0}"
        End Try
    End Sub

End Module
