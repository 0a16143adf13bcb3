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

        ' Products and divisions are split first, at the outermost level, so powers and terms bind
        ' tighter.
        Return ProductAndDivision.ParseProductAndDivision(s)
    End Function

End Module
