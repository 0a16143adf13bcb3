''' <summary>
''' Supplies messages and language codes as shared members; GetMessage returns the number itself as
''' text.
''' </summary>
Public Class Msg

    Public Shared Lang As String
    Shared Dic As New Dictionary(Of String, String)

    Public Shared Function GetMessage(num As Integer) As String
        Return num
    End Function

    Public Shared Function GetLanguages() As String()

        Try
            ' The languages offered are "es" and "en".
            Return New String() {"es", "en"}
        Catch
            Return {"en"}
        End Try

    End Function
End Class
