' Multiplies and divides the operands of one term, starting from 1. Regex.Split keeps the
' delimiters, so operands sit at even indexes with operators between them: "6/3*2" gives 6, then
' /3, then *2 = 4. Operands after a logical-operator word are evaluated as full expressions and
' combined by EvalFns.EvalFn.
Imports System.Text.RegularExpressions

Friend Module ProductAndDivision

	Public Function ParseProductAndDivision(s As String) As Double
		Dim result As Double = 1

		Dim aTerms As String() = Regex.Split(s, "(?i)(\*|/|\b(?:" & sLogical & ")\b)", RegexOptions.IgnorePatternWhitespace)
		For i As Integer = 0 To aTerms.Length - 1
			Dim div, logical As Boolean
			div = False
			logical = False
			If i <> 0 Then
				If aTerms(i - 1) = "/" Then
					div = True
				ElseIf i <> 0 AndAlso Regex.IsMatch(aTerms(i - 1), $"\b({sLogical})\b", RegexOptions.IgnoreCase) Then
					logical = True
				End If
			End If
			' preserve fns_with(exp1^(exp2*exp3))
			Dim sTerm As String = aTerms(i)
			Dim sOperator As String = If(i <> 0, aTerms(i - 1), "")
			' Pieces split inside parentheses are rejoined, operators included, until the
			' parentheses balance.
			While Regex.Matches(sTerm, "\(").Count <> Regex.Matches(sTerm, "\)").Count
				i += 1
				sTerm += aTerms(i)
			End While
			If logical Then
				Dim value As Double = Expression.ParseExpr(sTerm, Expression.vars)
				result = EvalFns.EvalFn(sOperator, New Double() {value}, result)
			Else
				If Not div Then result *= Power.ParsePower(sTerm) Else result /= Power.ParsePower(sTerm)
				If Not Regex.IsMatch(s, "[^-\d\.,*/\s]") AndAlso i > 0 Then Term.AddToUsedVars(s, result)
			End If
			i += 1
		Next
		Return result
	End Function

End Module
