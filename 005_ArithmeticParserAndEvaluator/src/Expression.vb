' Evaluates an arithmetic expression string to a Double. Eval clears errMsg and _usedVariables,
' then ParseExpr checks that parentheses balance and stores the variable table in vars for the
' other modules. It then sums additive terms, each parsed as a plain number or handed to
' ProductAndDivision, which can call back into ParseExpr for nested parts. Any exception becomes
' NaN, with errMsg keeping the first message.
Imports System.Text.RegularExpressions

Public Module Expression

	Public _usedVariables As Dictionary(Of String, List(Of String))
	Public errMsg As String = ""

	Friend vars As Dictionary(Of String, Double)

	Public Function Eval(ByVal s As String, Optional dicVariableValue As Dictionary(Of String, Double) = Nothing) As Double
		' Resetar errMsg a cada chamada para evitar ineficacia
		errMsg = ""
		_usedVariables = New Dictionary(Of String, List(Of String))
		Return ParseExpr(s, dicVariableValue)
	End Function

	Friend Function ParseExpr(s As String, dicVariableValue As Dictionary(Of String, Double)) As Double
		' Nothing for a Double is 0, so the sum starts at zero.
		Dim result As Double = Nothing
		Try
			If String.IsNullOrWhiteSpace(s) Then Term.RaiseError(13, "")
			Dim nAbre As Integer = Regex.Matches(s, "\(").Count
			Dim nFecha As Integer = Regex.Matches(s, "\)").Count
			If nAbre <> nFecha Then
				errMsg = $"{String.Format(Msg.GetMessage(1), s)}{If(nAbre > nFecha, Msg.GetMessage(16), Msg.GetMessage(17))}"
				Throw New Exception(errMsg)
			End If
			vars = dicVariableValue

			Dim aTerms As MatchCollection = Regex.Matches(s, "[-+]+|[^-+]+", RegexOptions.IgnorePatternWhitespace)

			Dim str As String = ""
			For i As Integer = 0 To aTerms.Count - 1
				str &= aTerms(i).Value
				' Pieces are joined until the text no longer ends in a sign or operator and its
				' parentheses balance, so "2*-3+4" yields the terms "2*-3" and "+4".
				If Not Regex.IsMatch(str, "^[-+]$|[-+*/^]$", RegexOptions.IgnorePatternWhitespace) AndAlso
				   Not Regex.IsMatch(str, "[-+*/^]$", RegexOptions.IgnorePatternWhitespace) AndAlso
				   Regex.Matches(str, "\(").Count = Regex.Matches(str, "\)").Count Then
					Dim num As Double
					If Double.TryParse(str, Globals.us, num) Then
						result += num
					Else
						result += ProductAndDivision.ParseProductAndDivision(str)
					End If
					str = ""
				End If
			Next
			' Text left over here ends in an operator, as in "2*": it has no value.
			If str <> "" Then Term.RaiseError(3, s)
		Catch ex As Exception
			If errMsg = "" Then errMsg = ex.Message
			Return Double.NaN
		End Try
		Return result
	End Function
End Module
