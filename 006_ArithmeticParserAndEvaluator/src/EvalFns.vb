Imports System.Math
Imports System.Reflection

Public Module EvalFns

    ''' <summary>
    ''' Check if the current string contains an internal function.
    ''' If yes, execute it and replace the function string by the results
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExtractFunctionAndCallEval(s As String, sFn As String, value As Double) As Double

        ' check the function name for the string
        ' If yes, exec this function
        Dim fn As Double
        ' The single argument is wrapped in a one-element array.
        fn = EvalFn(sFn, New Double() {value}, 0)
        ' A NaN result is treated as "no matching function", and the name is then not recorded.
        If Not (Double.IsNaN(fn)) Then
            AddToUsedVars("Function", sFn)
        End If

        Return fn
    End Function


    ''' <summary>
    ''' try to exec the function sFunction from the Function.vb
    ''' </summary>
    ''' <param name="sFunction"></param>
    ''' <param name="args">numerical values of the arguments</param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EvalFn(sFunction As String, args() As Double, value As Double) As Double

        Return Double.NaN
    End Function


End Module
