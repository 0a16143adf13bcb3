''' <summary>
''' Show any messages to the caller
''' </summary>
''' <remarks></remarks>
Public Class Msg
    ''' <summary>
    ''' Shared, so one language setting applies to all callers.
    ''' </summary>
    Public Shared Lang As String 'English, French, Arabic, ...
    Public Shared Function GetMessage(num As Integer) As String
        'english messages
        Return ""
    End Function


    Public Shared Function GetLanguages() As String()
        Dim languages As String()
        Return languages
    End Function
End Class
