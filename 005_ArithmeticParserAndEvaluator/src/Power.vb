' Evaluates a power chain right to left. Each ^ whose left part has balanced parentheses splits
' off a base onto a stack, and the last operand becomes the first exponent. Popping the bases then
' gives 2^3^2 = 2^9 = 512. Failures set message 2 unless a message already exists, and are
' rethrown.
Imports System.Text.RegularExpressions

Friend Module Power

	Public Function ParsePower(s As String) As Double
		Dim result As Double
		Try
			Dim stack As New Stack(Of String)()
			Dim iLeft As Integer = 0
			Dim iPosPower As Integer = s.IndexOf("^")
			Dim negate As Boolean = Regex.IsMatch(s, "^-", RegexOptions.IgnorePatternWhitespace)
			Dim sTerm As String

			While iPosPower > -1
				sTerm = s.Substring(iLeft, iPosPower - iLeft)
				While Regex.Matches(sTerm, "\(").Count <> Regex.Matches(sTerm, "\)").Count
					iPosPower = s.IndexOf("^", iPosPower + 1)
					If iPosPower = -1 Then
						Exit While
					Else
						sTerm = s.Substring(iLeft, iPosPower - iLeft)
					End If
				End While
				If iPosPower = -1 Then Exit While
				stack.Push(s.Substring(iLeft, iPosPower - iLeft))
				iLeft = iPosPower + 1
				iPosPower = s.IndexOf("^", iLeft + 1)
			End While
			result = Term.parseTerm(s.Substring(iLeft))

			' Without any ^, parseTerm has already applied the leading minus.
			If stack.Count = 0 Then negate = False

			For i As Integer = 0 To stack.Count - 1
				' The first base's minus sign is applied to the whole power below: -3^3 is -(3^3).
				result = Math.Pow(If(stack.Count = 1 AndAlso negate, -1, 1) * Term.parseTerm(stack.Pop()), result)
			Next
			' For "-2^2", parseTerm("-2") is -2, the -1 factor makes the base 2, 2^2 = 4, and this
			' step gives -4.
			If negate Then result = -result
		Catch ex As Exception
			If Expression.errMsg = "" Then Term.RaiseError(2, s)
			Throw
		End Try
		Return result
	End Function

End Module
