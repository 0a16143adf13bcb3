''' <summary>
''' Declares the UserFn type and module-level Add and ToXML routines for user-defined functions.
''' </summary>
Module UserFns
    Public Class UserFn

        Public Sub ToXML(ByVal xw As System.Xml.XmlWriter)

        End Sub
    End Class

    Sub Add(sFn As String, ByVal args As String(), ByVal expression As String)

    End Sub

    Sub ToXML()

    End Sub
End Module
