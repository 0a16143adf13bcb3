' Evaluates one operand: an optional sign, a leading number, a function call, a variable or a
' parenthesized group, then any trailing factorials. Evaluated pieces are logged in
' Expression._usedVariables under their source text. RaiseError records the first message in
' errMsg and throws. Parenthesized groups recurse into Expression.ParseExpr.
Imports System.Text.RegularExpressions

Friend Module Term

	Public Function parseTerm(s As String) As Double
		Dim sOldTerm As String = s 'keep the old term
		Dim result As Double
		Dim negate As Boolean
		negate = Regex.IsMatch(s, "^-", RegexOptions.IgnorePatternWhitespace)
		Dim match As Match
		' The sign is removed once negate holds it, and it is applied at the end.
		s = Regex.Replace(s, "^(\s*[-+]\s*)", "")

		'test if the string is a number
		match = Regex.Match(s, "^(\s*(?<num>[^\s!]+))")
		If match.Success AndAlso Double.TryParse(match.Groups("num").Value.Trim(), Globals.us, result) Then
			s = s.Replace(match.Groups("num").Value, "")
		End If

		match = Regex.Match(s, "^(?<name>[_a-zA-Z]\w*)", RegexOptions.IgnorePatternWhitespace)
		Dim name As String
		If match.Success Then
			name = match.Groups("name").Value
			If Regex.IsMatch(name, "^(" & sFns & ")$", RegexOptions.IgnoreCase) Then
				result = ExtractFunctionAndCallEval(s, name, result)

				s = Regex.Replace(sOldTerm, "^\+", "", RegexOptions.IgnorePatternWhitespace)
				AddToUsedVars(s, (If(negate, -1, 1)) * result)
			Else
				result = ExtractAndEvalVariable(s)
			End If
		Else
			If s.IndexOf("(") > -1 Then result = ExtractAndEvalInsideParentheses(s)
		End If

		' Comprueba el número de ! al final
		Dim m As Match = Regex.Match(s, "(!+)$", RegexOptions.IgnorePatternWhitespace)
		s = s.Replace("!", "")
		' m.Length counts the trailing "!" marks, so "3!!" gives (3!)! = 720 and "-3!" gives -6.
		For i As Integer = 1 To m.Length
			Dim term As String = result.ToString() & "!"
			result = EvalFactorial(term, result)
		Next
		If negate Then result = -result
		Return result
	End Function

	Function EvalFactorial(s As String, value As Double) As Double
		If value < 0 Then
			RaiseError(15, s)
		Else
			Dim i As Double
			Dim factorial As Double = 1

			' Multiplies value, value-1, and so on while the factor is at least 1. For 2.5 that is
			' 2.5*1.5 = 3.75, and the factor sqrt(pi)/2 below makes about 3.32.
			For i = value To 1 Step -1
				factorial = factorial * i
			Next

			If value = Math.Floor(value) Then
				value = factorial
			Else
				Dim approxHalfFactorial As Double = Math.Sqrt(Math.PI) / 2
				value = factorial * approxHalfFactorial
			End If
		End If
		AddToUsedVars(s, value)
		Return value
	End Function

	' Extract a variable and eval value, including sign and factorial
	Public Function ExtractAndEvalVariable(s As String) As Double
		Dim value As Double
		Dim match As Match
		match = Regex.Match(s, "\s*(?<sign>[-+*/^!])?\s*(?<var>\w)")
		s = s.Substring(match.Groups("var").Index).TrimEnd("!"c, " "c)
		' The Throw still stops evaluation when RaiseError returns early because an earlier
		' message exists.
		If Expression.vars Is Nothing OrElse Not Expression.vars.ContainsKey(s) Then
			RaiseError(8, s)
			Throw New Exception("Variable undefined.")
		End If
		value = Expression.vars(s) ' obtains the value
		AddToUsedVars(s, value)
		If match.Groups("sign").Value.StartsWith("-") Then value = -value
		Return value
	End Function

	Public Function ExtractAndEvalInsideParentheses(s As String) As Double
		Dim value As Double
		Dim origin As String = ""
		While True
			origin = s
			' Only innermost groups match, so "(2*(1+3))" becomes "(2*4)" and then 8, and the last
			' value is returned.
			Dim m As Match = Regex.Match(origin, "(\-)?\((?<in>[^()]*)\)", RegexOptions.IgnorePatternWhitespace) ' Extrae lo que esta en ()
			If m.Success Then
				value = Expression.ParseExpr(m.Groups("in").Value, Expression.vars)
				If m.Value.StartsWith("-") Then value = -value
				s = $"{s.Substring(0, m.Index)}{value}{s.Substring(m.Index + m.Length)}" _
					.Replace("+-", "-")
				AddToUsedVars(origin, s)
			Else
				Exit While
			End If
		End While
		If Regex.IsMatch(s, "[()]") Then RaiseError(1, s)
		Return value
	End Function

	Friend Sub RaiseError(msgCode As Integer, term As String)
		' The first message is kept; later calls neither overwrite it nor throw.
		If Expression.errMsg.Length <> 0 Then Return
		If term.Length <> 0 Then
			Expression.errMsg = String.Format(Msg.GetMessage(msgCode), term)
		Else
			Expression.errMsg = Msg.GetMessage(msgCode)
		End If
		Throw New Exception(Expression.errMsg)
	End Sub

	Public Sub AddToUsedVars(s As String, value As String)
		' Single outer parentheses are dropped from the key, and a value whose text equals the key
		' is not stored.
		If Regex.IsMatch(s, "^\([^()]+\)$") Then s = s.Substring(1, s.Length - 2)
		If Not Expression._usedVariables.ContainsKey(s) Then
			Expression._usedVariables.Add(s, New List(Of String))
		End If

		If Not s = value.ToString() Then
			Expression._usedVariables(s).Add(value.ToString())
		End If
	End Sub

End Module
