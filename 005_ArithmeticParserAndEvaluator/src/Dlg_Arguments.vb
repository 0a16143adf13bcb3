' Dialog that collects numeric values for the named arguments in the shared dtParams table and
' stores them in Expression.vars. Init must run before the dialog loads, because Load binds the
' grid to that table. OK reads the rows in order and stops at the first empty or unparsable value.
' Variables assigned from earlier rows stay in Expression.vars when it stops.
Imports ArithParserAndEvaluator

Public Class Dlg_Arguments
    Public Shared dtParams As DataTable
    Public vars As Dictionary(Of String, double)
    Public Shared sFn As String = ""
    Public sArguments As String

    ''' <summary>
    ''' Calling this again replaces the table with a new, empty one.
    ''' </summary>
    Public Shared Sub Init()
        dtParams = New DataTable("Params")
        dtParams.Columns.Add("Argument", GetType(String))
        dtParams.Columns.Add("Value", GetType(String))
    End Sub


    Private Sub Dlg_Arguments_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = sFn
        DgvParams.DataSource = dtParams
        status("")
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            sArguments = ""
            Dim vars As New Dictionary(Of String, String)
            If Expression.vars Is Nothing Then Expression.vars = New Dictionary(Of String, Double)
            For r = 0 To dtParams.Rows.Count - 1
                Dim uValues As Object() = dtParams.Rows(r).ItemArray
                Dim sValue As String = uValues(1).ToString()
                If sValue Is Nothing OrElse sValue.Trim = "" Then
                    status(String.Format(Msg.GetMessage(23), uValues(0)))
                    Return
                End If
                Dim rVar As Double
                ' Exponents such as "1e3" and thousands separators are accepted, read with the
                ' Form1.us culture.
                If Double.TryParse(uValues(1), NumberStyles.Float Or NumberStyles.AllowThousands, Form1.us, rVar) Then
                    Expression.vars(uValues(0)) = rVar
                    ' Add throws on a repeated argument name, and the Catch shows that as a status
                    ' message.
                    vars.Add(uValues(0), uValues(1))
                Else
                    status(String.Format(Msg.GetMessage(22), uValues(1)))
                    Return
                End If
            Next

            ' This step is reached only after every row has parsed, so a failure adds no
            ' definitions.
            If ChkAddToDefinitions.Checked Then
                For Each kvp As KeyValuePair(Of String, String) In vars
                    Dim row As DataRow = Form1.dtDefinitions.NewRow
                    row.ItemArray = {kvp.Key, kvp.Value}
                    Form1.dtDefinitions.Rows.Add(row)
                Next
            End If

        Catch ex As Exception
            status(ex.Message)
            Return
        End Try
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Sub status(msg As String)
        ToolStripStatusLabel1.Text = "Message: " & msg
    End Sub
End Class
