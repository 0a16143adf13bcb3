Imports System.Xml

Public Module definitionsLoader

    ''' <summary>
    ''' This relative path is resolved against the current working directory.
    ''' </summary>
    Friend xmPath As String = "definitions.xml"
    Private errMsg As String = ""

    ''' <summary>
    ''' Quick find for matching variable names and their general unit.
    ''' </summary>
    ''' <param name="areaCode">Physics-Area code.</param>
    ''' <param name="vars">Generic variable-expressions with units.</param>
    Public Sub LoadDefinitionsByArea(areaCode As String, ByRef vars As Dictionary(Of String, String))
        ' Static, so it survives between calls and keeps the first area that defined each id. A
        ' later load of another area reports that id as a conflict.
        Static dict As New Dictionary(Of String, List(Of String))
        Try
            errMsg = ""
            Dim xm As New XmlDocument
            xm.Load(xmPath)

            ' Xpath: //definitions/area[@code='lighting']/definition
            Dim xNodeArea As XmlNode = xm.SelectSingleNode(String.Format("//definitions/area[@code='{0}']", areaCode))
            ' An unknown area leaves vars unchanged and only sets errMsg.
            If xNodeArea Is Nothing Then
                errMsg = String.Format(Msg.GetMessage(10), areaCode)
                Return
            End If

            Dim definitions As XmlNodeList
            definitions = xNodeArea.SelectNodes("definition")

            For Each node As XmlNode In definitions
                Dim id As String = node.Attributes("id")?.Value
                Dim xVal As XmlNode = node.SelectSingleNode("value")
                If id IsNot Nothing AndAlso xVal IsNot Nothing Then

                    If dict.ContainsKey(id) AndAlso dict(id)(0) <> areaCode Then ' to solve variable name conflicts
                        ' Only the message is set here. The value below still overwrites the
                        ' earlier one, and the first area stays recorded.
                        errMsg = String.Format(Msg.GetMessage(11), id, areaCode, dict(id)(0))
                    Else
                        dict(id) = New List(Of String)
                        dict(id).Add(areaCode)
                    End If

                    Dim parms As XmlNodeList = node.SelectNodes("param")
                    Dim param As String = ""
                    For ip = 0 To parms.Count - 1
                        param &= parms(ip).InnerText & ","
                    Next
                    ' Parameters become part of the key, so id "v" with params "d" and "t" gives
                    ' "v(d,t)".
                    If param.Length <> 0 Then param = "(" & param.Substring(0, param.Length - 1) & ")"
                    Dim unit As XmlNode = node.SelectSingleNode("unit")
                    Dim sVal As String = xVal.InnerText
                    If unit IsNot Nothing Then sVal &= " " & unit.InnerText
                    vars(id & param) = sVal
                End If
            Next
        Catch ex As Exception
            ' Failures are only printed, so vars may be partly filled.
            Console.WriteLine(String.Format(Msg.GetMessage(12), ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills the initial list with available area codes only.
    ''' </summary>
    ''' <returns>Available area codes.</returns>
    Public Function LoadDefinitionsAreas() As String()
        Dim retvals As New List(Of String)
        Try
            Dim xm As New XmlDocument
            xm.Load(xmPath)

            ' Xpath: //definitions/area
            Dim areas As XmlNodeList
            areas = xm.SelectNodes("//definitions/area")

            For Each area As XmlNode In areas
                Dim code As String = area.Attributes("code")?.Value
                retvals.Add(code)
            Next
        Catch ex As Exception
            Console.WriteLine(String.Format(Msg.GetMessage(12), ex.Message))
        End Try
        ' The result is empty when the file cannot be loaded.
        Return retvals.ToArray
    End Function
End Module
