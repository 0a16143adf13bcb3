''' <summary>
''' Dialog class sharing one Parameter/Value table across all instances, plus a status routine that
''' writes the strip label.
''' </summary>
Public Class Dlg_Arguments
    Public Shared dtParams As DataTable

    ''' <summary>
    ''' Must run before dtParams is used; each call replaces the table, discarding earlier rows.
    ''' </summary>
    Public Shared Sub Init()
        dtParams = New DataTable()
        dtParams.Columns.Add("Parameter")
        dtParams.Columns.Add("Value")
    End Sub
    Public Shared sFn As String

    Public vars As Dictionary(Of String, Double)
    Public sArguments As String
    Sub status(ByVal msg As String)
        ToolStripStatusLabel1.Text = msg
    End Sub

End Class
