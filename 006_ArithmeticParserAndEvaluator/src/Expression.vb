Option Strict On

Imports System.Math

''' <summary>
''' Module-level state is shared by every caller, so overlapping evaluations overwrite each other's
''' errMsg and _usedVariables.
''' </summary>
Public Module Expression


    ''' <summary>
    ''' Reset to empty at the start of each Eval. An error message stays here until the next Eval
    ''' call.
    ''' </summary>
    Public errMsg As String
    ''' <summary>
    ''' variable used by the last evaluation
    ''' </summary>
    ''' <remarks></remarks>
    Public _usedVariables As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' The dictionary passed to the last Eval, where terms look up variable names.
    ''' </summary>
    Friend vars As Dictionary(Of String, Double)

    ''' <summary>
    ''' Evaluate the arithmetic expression s.
    ''' If script s contains variables,
    ''' a dictionary containing these variables must be specified using dicVariableValue
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="dicVariableValue"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' return the result of evaluation. If an error occurs, the string is returned in the global variable errMsg.
    ''' _usedVariables contains what variables and functions have been used with their computed value.
    ''' </remarks>
    Function Eval(s As String,
                  Optional dicVariableValue As Dictionary(Of String, Double) = Nothing) As Double
        ' Compute S
        errMsg = ""
        ' A fresh dictionary on each call, so it lists only what this evaluation used.
        _usedVariables = New Dictionary(Of String, List(Of String))
        vars = dicVariableValue

        ' Sums are split first, then products and divisions, at the outermost level, so powers and
        ' terms bind tighter.
        Return ParseExpr(s)
    End Function

    ''' <summary>
    ''' Adds the terms that '+' and '-' separate outside parentheses. A sign right after an operator
    ''' or '(' belongs to its operand, so "2*-3" stays one term.
    ''' </summary>
    Friend Function ParseExpr(s As String) As Double
        Dim result As Double = 0
        Dim depth As Integer = 0
        Dim iStart As Integer = 0
        For i As Integer = 0 To s.Length
            If i = s.Length OrElse (depth = 0 AndAlso i > iStart AndAlso "+-".IndexOf(s.Chars(i)) > -1 AndAlso "*/^(+-".IndexOf(s.Chars(i - 1)) = -1) Then
                Dim sTerm As String = s.Substring(iStart, i - iStart).Trim()
                If sTerm.StartsWith("-") Then
                    result -= ProductAndDivision.ParseProductAndDivision(sTerm.Substring(1))
                Else
                    result += ProductAndDivision.ParseProductAndDivision(sTerm.TrimStart("+"c))
                End If
                iStart = i
            ElseIf s.Chars(i) = "("c Then
                depth += 1
            ElseIf s.Chars(i) = ")"c Then
                depth -= 1
            End If
        Next
        Return result
    End Function

End Module
