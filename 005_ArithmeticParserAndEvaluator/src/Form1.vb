' Shows constants, variables and functions from a chosen area in an editable grid and evaluates
' the expression typed in a text box. Load builds two DataTables bound to the grids, and choosing
' an area refills the definitions table. Clicking a function row copies its body into the
' expression box and puts its argument names into Dlg_Arguments.dtParams, prefilled from matching
' definition rows. Calculate copies numeric definitions into the shared vars dictionary and calls
' Eval. On an error it asks for the NaN variables and retries after OK; otherwise it puts the
' result at the top of the history grid, where a click copies a row to the clipboard.
Imports System.Data.Common
Imports System.Globalization
Imports ArithParserAndEvaluator
Imports ArithParserAndEvaluator.Expression

Public Class Form1
    ''' <summary>
    ''' Used both to parse definition values and to format results, so the decimal separator is
    ''' always '.' whatever the machine culture.
    ''' </summary>
    Public Shared us As CultureInfo = New CultureInfo("en-US")
    ''' <summary>
    ''' Column 0 holds the name (functions include their argument list, e.g. "f(x,y)"), column 1 the
    ''' definition text.
    ''' </summary>
    Public Shared dtDefinitions As DataTable
    Dim dtCalculations As DataTable
    Dim dlgArgs As Dlg_Arguments

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call Dlg_Arguments.Init()   'Initialize the Dlg_Arguments dialog
        Me.SplitContainer1.Panel1.BackColor = SystemColors.Control
        Me.SplitContainer1.Panel2.BackColor = SystemColors.Control
        Call status("") 'Delete status bar text
        'Charge areas of definitions
        CBoxAreas.Items.AddRange(definitionsLoader.LoadDefinitionsAreas)
        'Defines Datatable for definitions
        dtDefinitions = New DataTable("Definitions")
        Dim colCteVarFn As New DataColumn
        colCteVarFn.ColumnName = "CteVarFn"
        colCteVarFn.Caption = "Constant, Variable or Function"
        colCteVarFn.DataType = GetType(String)
        dtDefinitions.Columns.Add(colCteVarFn)
        dtDefinitions.Columns.Add("Definition", GetType(String))
        DgvDefinitions.DataSource = dtDefinitions
        DgvDefinitions.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        DgvDefinitions.ReadOnly = False
        DgvDefinitions.AllowUserToAddRows = False
        'Defines Datatable for calulations
        dtCalculations = New DataTable("Calculations")
        dtCalculations.Columns.Add("#", GetType(Integer))
        ' The number is assigned when NewRow is called, so the newest calculation has the highest
        ' number even though it is inserted at the top.
        dtCalculations.Columns("#").AutoIncrement = True
        dtCalculations.Columns("#").AutoIncrementSeed = 1
        dtCalculations.Columns("#").AutoIncrementStep = 1
        dtCalculations.Columns.Add("Expression", GetType(String))
        dtCalculations.Columns.Add("Result", GetType(String))
        DgvExpressions.DataSource = dtCalculations
        Dim FntCalculations As New Font("Segoe UI", 11)
        DgvExpressions.DefaultCellStyle.Font = FntCalculations
        DgvExpressions.RowHeadersDefaultCellStyle.Font = FntCalculations
        DgvExpressions.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DgvExpressions.ReadOnly = True
        DgvExpressions.AllowUserToAddRows = False
        DgvExpressions.AllowUserToDeleteRows = True
        ' Results span several lines (the value plus one line per used variable), so wrapping is
        ' needed for them to show.
        DgvExpressions.Columns("Result").DefaultCellStyle.WrapMode = DataGridViewTriState.True

    End Sub

    Private Sub CBoxAreas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBoxAreas.SelectedIndexChanged
        If CBoxAreas.SelectedIndex > -1 Then
            ' Cleared first so definitions from different areas are not mixed; the dictionary keys
            ' keep each name to one row.
            dtDefinitions.Rows.Clear()
            Dim dctDefinitions As New Dictionary(Of String, String)
            'Charge definitions of the selected area
            definitionsLoader.LoadDefinitionsByArea(CBoxAreas.SelectedItem, dctDefinitions)
            For Each Definition In dctDefinitions
                Dim row As DataRow = dtDefinitions.NewRow()
                row.ItemArray = {Definition.Key, Definition.Value}
                dtDefinitions.Rows.Add(row)
            Next
        End If
    End Sub

    Public Sub status(msg As String)
        ToolStripStatusLabel1.Text = "Message: " & msg
    End Sub
    Private Sub DgvDefinitions_Click(sender As Object, e As EventArgs) Handles DgvDefinitions.Click
        Try
            Dim CurrentRow As DataGridViewRow = DgvDefinitions.CurrentRow
            If Not CurrentRow Is Nothing Then
                ' DataBoundItem is a DataRowView here, and row is reached late-bound to get the
                ' underlying DataRow.
                Dim selRow As DataRow = CurrentRow.DataBoundItem.row
                Dim fields() As String = selRow.ItemArray.Select(Function(obj) obj.ToString).ToArray
                ' Example: "f(x,y)" gives st = 1, the Substring leaves "x,y)", removing the last
                ' ")" leaves "x,y", and the split gives {"x","y"}; names are used exactly as
                ' written between commas.
                Dim st As Integer = fields(0).IndexOf("(")
                ' A name without "(" is a constant or variable, so clicking it does nothing.
                If st = -1 Then Exit Sub    'It is not a function
                Dlg_Arguments.sFn = fields(0)
                fields(0) = fields(0).Substring(st + 1)
                TbExpression.Text = fields(1)
                'Charge the arguments
                Dim en As Integer = fields(0).LastIndexOf(")")
                fields(0) = fields(0).Remove(en, 1)
                Dim words As String() = Split(fields(0), ",")
                Call Dlg_Arguments.Init()
                For i As Integer = 0 To words.Length - 1
                    Dim row As DataRow = Dlg_Arguments.dtParams.NewRow()
                    ' Quotes are doubled so a name containing an apostrophe does not break the
                    ' Select filter; when a match exists, its definition prefills the argument
                    ' value.
                    Dim selRows() As DataRow = dtDefinitions.Select("CteVarFn = '" & words(i).Replace("'", "''") & "'")
                    If Not selRows Is Nothing AndAlso selRows.Length <> 0 Then
                        row.ItemArray = {words(i), CStr(selRows(0).ItemArray(1))}
                    Else
                        row.ItemArray = {words(i), ""}
                    End If
                    Dlg_Arguments.dtParams.Rows.Add(row)
                Next
                ' Shown modeless, so the main form stays usable while arguments are entered.
                dlgArgs = New Dlg_Arguments
                dlgArgs.Show()
            End If
        Catch ex As Exception
            Call status(ex.Message)
        End Try
    End Sub

    Private Sub BtnCalculate_Click(sender As Object, e As EventArgs) Handles BtnCalculate.Click
        Try
            'Charge variable values from definitions table in the hash Expression.vars
            If vars Is Nothing Then vars = New Dictionary(Of String, Double)
            'Charge variable and constant values, but not functions
            For Each row As DataRow In dtDefinitions.Rows
                Dim fields() As Object = row.ItemArray
                If fields.Length > 1 Then
                    Dim sVar As String = fields(0) 'Constant or variable
                    Dim sDef As String = fields(1)
                    Dim valor As Double
                    ' Only the first space-separated token is parsed, e.g. "9.81 m/s2" gives 9.81
                    ' and "1,000.5" gives 1000.5; definitions that do not parse, such as function
                    ' bodies, are skipped.
                    Dim sDefs() As String = sDef.Split(" ")
                    If Not Double.TryParse(sDefs(0), NumberStyles.Float Or NumberStyles.AllowThousands, us, valor) Then Continue For
                    ' Existing entries are overwritten so edits in the grid take effect on the
                    ' next calculation.
                    If Not vars.Keys.Contains(sVar) Then
                        vars.Add(sVar, valor)
                    Else
                        vars(sVar) = valor
                    End If
                End If
            Next
            Dim result As Double = Eval(TbExpression.Text, vars)   ' +++++++++ PARSER ignition ++++++++++++++++++++++
            ' A non-empty errMsg is what marks a failed evaluation; result is not used then.
            If errMsg.Length <> 0 Then
                'Error, maybe missing var values. Check it and call the dialog with the arguments
                Call status(errMsg)
                ' A fresh table is filled only with entries of vars still holding NaN; if there
                ' are none, the error stays in the status bar only.
                Dlg_Arguments.dtParams = New DataTable
                Call Dlg_Arguments.Init()
                For Each var In vars
                    If Double.IsNaN(var.Value) Then
                        Dim row As DataRow = Dlg_Arguments.dtParams.NewRow()
                        row.ItemArray = {var.Key, ""}
                        Dlg_Arguments.dtParams.Rows.Add(row)
                    End If
                Next
                If Dlg_Arguments.dtParams.Rows.Count <> 0 Then
                    'Open form for enter values for undefined Variables names in definitions table
                    dlgArgs = New Dlg_Arguments
                    Dim dlgresult As DialogResult = dlgArgs.ShowDialog()
                    ' After OK the handler calls itself to recalculate, so the ask-and-retry cycle
                    ' repeats until evaluation succeeds, nothing is NaN, or the dialog is not
                    ' confirmed.
                    If dlgresult = DialogResult.OK Then
                        status("")
                        'Recalculate
                        Call BtnCalculate_Click(Nothing, Nothing)
                    End If
                End If
            Else
                'Add result row in the calculation grid
                Dim newRow As DataRow = dtCalculations.NewRow
                newRow(1) = TbExpression.Text
                ' Example: result 2.5 with _usedVariables holding "x" with value 3 gives " = 2.5",
                ' a line break and "x = 3", and the row grows 18 pixels for that extra line.
                newRow(2) = " = " & result.ToString(us)
                Dim heightReq As Integer = DgvExpressions.RowTemplate.Height
                For Each strVarFn In _usedVariables
                    newRow(2) += vbCrLf & strVarFn.Key
                    heightReq += 18
                    For Each value In strVarFn.Value
                        newRow(2) += " = " & value
                    Next
                Next
                ' Inserting at index 0 keeps the newest result first, so row 0 is the one selected
                ' and resized.
                dtCalculations.Rows.InsertAt(newRow, 0)
                DgvExpressions.ClearSelection()
                DgvExpressions.Rows(0).Selected = True
                DgvExpressions.Rows(0).Height = heightReq
            End If
        Catch ex As Exception
            Call status(ex.Message)
        End Try
    End Sub

    Private Sub DgvExpressions_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DgvExpressions.CellMouseClick
        ' Column 0 (the running number) and the header row (index -1) are ignored; any other cell
        ' copies expression and result together.
        If e.ColumnIndex > 0 AndAlso e.RowIndex > -1 Then
            Dim sExp = CStr(DgvExpressions.Rows(e.RowIndex).Cells(1).Value)
            Dim sRes = CStr(DgvExpressions.Rows(e.RowIndex).Cells(2).Value)
            Dim sPortaPapeles = sExp & sRes
            Clipboard.SetText(sPortaPapeles)
            Call status("'" & sPortaPapeles & "' " & Msg.GetMessage(24))
        End If
    End Sub
End Class
