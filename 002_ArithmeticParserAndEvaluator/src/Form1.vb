' Main window holding a shared definitions table and culture, and showing status messages.
Imports System.Globalization
Imports ParserNetNs

Public Class Form1
    Public Shared dtDefinitions As DataTable
    Public Shared us As CultureInfo
    Sub status(ByVal msg As String)
        ToolStripStatusLabel1.Text = msg
    End Sub
End Class
