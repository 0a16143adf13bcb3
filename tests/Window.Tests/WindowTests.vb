Imports System.Reflection

' Drives the real Form1 and Dlg_Arguments through their controls. The forms and the library
' share state, so all of the window's tests stay in this one class.
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates the class anew for every test, so each test gets a new Form1.
    ''' </summary>
    Private ReadOnly form As New Form1()

    Public Sub New()
        ' vars is shared library state; clearing it keeps one test's variables from reaching the
        ' next.
        Expression.vars = Nothing
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the list first, because closing a dialog removes it from OpenForms during
        ' the loop.
        For Each dlg In Application.OpenForms.OfType(Of Dlg_Arguments)().ToList()
            dlg.Close()
        Next
        form.Close()
    End Sub

    Private Shared Function Find(Of T As Control)(owner As Form, name As String) As T
        ' searchAllChildren is True, so controls inside panels are found too; (0) throws when no
        ' control has that name.
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Status(owner As Form) As String
        Return Find(Of StatusStrip)(owner, "StatusStrip1").Items(0).Text
    End Function

    Private Sub ChooseArea(area As String)
        ' Setting SelectedItem loads that area into the definitions grid, as the next test shows.
        Find(Of ComboBox)(form, "CBoxAreas").SelectedItem = area
    End Sub

    Private Function Definitions() As String()
        ' dtDefinitions is shared, so it is read through the type; each row becomes "name: value".
        Return Form1.dtDefinitions.Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)}: {r(1)}").ToArray()
    End Function

    Private Sub Calculate(expressionText As String)
        Find(Of TextBox)(form, "TbExpression").Text = expressionText
        Find(Of Button)(form, "BtnCalculate").PerformClick()
    End Sub

    Private Function TopResult() As String
        ' Row 0 is the newest calculation; cell 2 holds the result as vbCrLf-separated lines, the
        ' first being " = value".
        Return CStr(Find(Of DataGridView)(form, "DgvExpressions").Rows(0).Cells(2).Value)
    End Function

    ' Each step runs once the argument dialog is showing, from inside its modal loop.
    Private Shared Sub WhenDialogShows(ParamArray steps() As Action(Of Dlg_Arguments))
        ' A WinForms timer ticks through the message loop, so ticks still fire inside ShowDialog's
        ' modal loop while Calculate is blocked.
        Dim timer As New Timer With {.Interval = 50}
        Dim i = 0
        AddHandler timer.Tick,
            Sub()
                Dim dlg = Application.OpenForms.OfType(Of Dlg_Arguments)().FirstOrDefault(Function(d) d.Visible)
                ' Ticks with no visible dialog do nothing, and the timer keeps waiting.
                If dlg Is Nothing Then Return
                steps(i)(dlg)
                i += 1
                ' Each visible tick runs one step; disposing after the last step stops the timer,
                ' so steps(i) never runs past the end.
                If i = steps.Length Then timer.Dispose()
            End Sub
        timer.Start()
    End Sub

    Private Shared Sub EnterValue(dlg As Dlg_Arguments, row As Integer, value As Object)
        ' Column 0 holds the name and column 1 the value.
        Find(Of DataGridView)(dlg, "DgvParams").Rows(row).Cells(1).Value = value
    End Sub

    Private Shared Sub Click(dlg As Dlg_Arguments, button As String)
        Find(Of Button)(dlg, button).PerformClick()
    End Sub

    <Fact>
    Public Sub AreasFillTheDefinitionsGrid()
        Assert.Equal({"physics", "electricity", "finance"}, Find(Of ComboBox)(form, "CBoxAreas").Items.Cast(Of String)())
        ChooseArea("physics")
        Assert.Equal({"g: 9.81 m/s2", "c: 299792458 m/s", "m: 2", "Ek(m,v): m*v^2/2", "fall(t): g*t^2/2"}, Definitions())
        ChooseArea("electricity")
        Assert.Equal({"e: 1.602176634E-19 C", "R: 100", "I(U,R): U/R", "P(U,R): U^2/R"}, Definitions())
    End Sub

    <Fact>
    Public Sub CalculatePutsTheResultOnTopWithTheNamesUsed()
        ChooseArea("physics")
        ' A first calculation makes the top-row checks show that the newest result goes on top.
        Calculate("1+1")
        Calculate("sqrt(2*g*10)+m")
        Assert.Equal("", Status(form).Replace("Message: ", ""))
        Dim lines = TopResult().Split({vbCrLf}, StringSplitOptions.None)
        ' sqrt(2*9.81*10) + 2 = 14.00714... + 2 = 16.00714...
        Assert.StartsWith(" = 16.00714103591", lines(0))
        Assert.Equal(4, lines.Length)
        Assert.Contains("g = 9.81", lines)
        Assert.Contains("m = 2", lines)
        Assert.Equal("sqrt(2*g*10)+m", Find(Of DataGridView)(form, "DgvExpressions").Rows(0).Cells(1).Value)
        ' Functions' definitions do not start with a number, so they are not taken as variables.
        Assert.Equal(9.81, Expression.vars("g"))
        Assert.False(Expression.vars.ContainsKey("Ek(m,v)"))
    End Sub

    <Fact>
    Public Sub EditedDefinitionIsUsedByTheNextCalculation()
        ChooseArea("physics")
        Calculate("m*3")
        ' Row 2 is m (the rows are g, c, m); changing it from 2 to 5 makes m*3 = 15.
        Find(Of DataGridView)(form, "DgvDefinitions").Rows(2).Cells(1).Value = "5"
        Calculate("m*3")
        Assert.StartsWith(" = 15" & vbCrLf, TopResult())
    End Sub

    <Fact>
    Public Sub UndefinedNamesAreAskedForUntilTheyAreNumbers()
        ChooseArea("physics")
        Dim statuses As New List(Of String)
        WhenDialogShows(
            Sub(dlg)
                ' Only k is asked for, because m is already defined in physics.
                Assert.Equal(1, Find(Of DataGridView)(dlg, "DgvParams").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
                Assert.Equal("k", Find(Of DataGridView)(dlg, "DgvParams").Rows(0).Cells(0).Value)
                ' Read while the dialog is open: the form's status still shows message 8 for the
                ' undefined name.
                statuses.Add(Status(form))
                ' A cell the user empties holds DBNull.
                EnterValue(dlg, 0, DBNull.Value)
                Click(dlg, "OK_Button")
                ' After each refused OK, the message is read from the dialog's own status strip.
                statuses.Add(Status(dlg))
                EnterValue(dlg, 0, "abc")
                Click(dlg, "OK_Button")
                statuses.Add(Status(dlg))
                EnterValue(dlg, 0, "4.5")
                ' 4.5 is a number, so OK closes the dialog and Calculate goes on.
                Click(dlg, "OK_Button")
            End Sub)
        Calculate("k*2+m")
        Assert.Equal({"Message: " & Msg.GetMessage(8), "Message: " & String.Format(Msg.GetMessage(23), "k"), "Message: " & String.Format(Msg.GetMessage(22), "abc")}, statuses)
        ' 4.5*2 + 2 = 11.
        Assert.StartsWith(" = 11" & vbCrLf, TopResult())
        ' The accepted value is added to the definitions grid.
        Assert.Contains("k: 4.5", Definitions())
    End Sub

    <Fact>
    Public Sub ARowThatFailsKeepsTheDialogOpen()
        Dim results As New List(Of DialogResult)
        WhenDialogShows(
            Sub(dlg)
                ' The same name twice: storing the second row throws.
                Dlg_Arguments.dtParams.Rows.Add("q", "1")
                EnterValue(dlg, 0, "1")
                Click(dlg, "OK_Button")
                results.Add(dlg.DialogResult)
                Click(dlg, "Cancel_Button")
            End Sub)
        Calculate("q+1")
        ' Single also checks that the step ran exactly once.
        Assert.Equal(DialogResult.None, results.Single())
    End Sub

    <Fact>
    Public Sub CancelLeavesTheMessage()
        WhenDialogShows(Sub(dlg) Click(dlg, "Cancel_Button"))
        Calculate("w+1")
        Assert.Empty(Application.OpenForms.OfType(Of Dlg_Arguments)())
        ' Cancel adds no result row and leaves message 8 in the status.
        Assert.Equal("Message: " & Msg.GetMessage(8), Status(form))
        Assert.Equal(0, Find(Of DataGridView)(form, "DgvExpressions").Rows.Count)
    End Sub

    <Fact>
    Public Sub FunctionRowOpensTheDialogWithItsParameters()
        ChooseArea("physics")
        Dim grid = Find(Of DataGridView)(form, "DgvDefinitions")
        ' Row 3 is Ek(m,v); OnClick is protected, so the click is raised through reflection.
        grid.CurrentCell = grid.Rows(3).Cells(0)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {EventArgs.Empty})
        Assert.Equal("m*v^2/2", Find(Of TextBox)(form, "TbExpression").Text)
        ' No timer is needed: the call has returned with the dialog open, so the dialog here is
        ' not modal.
        Dim dlg = Application.OpenForms.OfType(Of Dlg_Arguments)().Single()
        Dim params = Find(Of DataGridView)(dlg, "DgvParams")
        ' m comes with its defined value 2, and v is empty.
        Assert.Equal({"m", "2", "v", ""}, {params.Rows(0).Cells(0).Value, params.Rows(0).Cells(1).Value, params.Rows(1).Cells(0).Value, params.Rows(1).Cells(1).Value})
        ' On a new window nothing has been calculated yet: OK must still store the values.
        EnterValue(dlg, 1, "3")
        Click(dlg, "OK_Button")
        Assert.False(dlg.Visible)
        Assert.Equal(3.0, Expression.vars("v"))
        Assert.Contains("v: 3", Definitions())
        Find(Of Button)(form, "BtnCalculate").PerformClick()
        ' m*v^2/2 = 2*3^2/2 = 9.
        Assert.StartsWith(" = 9" & vbCrLf, TopResult())
    End Sub

    <Fact>
    Public Sub ClickingAResultCopiesIt()
        Calculate("2+3")
        Dim grid = Find(Of DataGridView)(form, "DgvExpressions")
        Dim onCellMouseClick = GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' OnCellMouseClick is protected; the arguments give column 2 and row 0 for a left click.
        onCellMouseClick.Invoke(grid, {New DataGridViewCellMouseEventArgs(2, 0, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
        Assert.Equal("2+3 = 5", Clipboard.GetText())
        ' The status quotes the copied text and then adds message 24.
        Assert.Equal("Message: '2+3 = 5' " & Msg.GetMessage(24), Status(form))
    End Sub
End Class
