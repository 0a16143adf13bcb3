' Keeps user-defined functions in a module-level list and writes them to userFunctions.xml in the
' working directory. Add appends without checking for an existing name; ToXML wraps each entry in
' a function element holding the name, the argument names joined with "|", and the definition
' text.
Imports System.Xml

Module UserFns

    Private lstUsrFns As New List(Of UserFn)

    Class UserFn
        Private name As String
        Private args As New List(Of String)
        Private definition As String
        Public Sub New(sFn As String, args() As String, expression As String)
            Me.name = sFn
            Me.args.AddRange(args)
            Me.definition = expression
        End Sub

        Public Sub ToXML(xw As XmlWriter)
            xw.WriteElementString("function", name)
            xw.WriteElementString("variables", Join(args.ToArray, "|"))
            xw.WriteElementString("definition", definition)
        End Sub

    End Class

    Public Sub Add(sFn As String, args() As String, expression As String)
        Dim uf As New UserFn(sFn, args, expression)
        lstUsrFns.Add(uf)
    End Sub

    Public Sub ToXML()
        ' XmlWriter.Create replaces any existing file, so each save rewrites the whole list.
        Using xw As XmlWriter = XmlWriter.Create("userFunctions.xml")
            xw.WriteStartDocument()
            xw.WriteStartElement("functions")
            For Each uf As UserFn In lstUsrFns
                xw.WriteStartElement("function")
                uf.ToXML(xw)
                xw.WriteEndElement()
            Next
            xw.WriteEndDocument()
            xw.Close()
        End Using
    End Sub
End Module
