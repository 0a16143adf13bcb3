' Evaluates arithmetic text by recursive descent. Eval resets the shared error text and value
' table, then ParseExpr sums sign-separated terms, ParseProductAndDivision combines factors split
' on *, / and the words in sLogical, ParsePower chains ^ operands, and parseTerm handles numbers,
' names, parenthesized groups and factorials. Parenthesized text re-enters ParseExpr, so the
' module fields vars, errMsg and _usedVariables are shared across the whole recursion and must be
' reset by Eval first. Errors travel as exceptions carrying errMsg; ParseExpr catches them and
' returns NaN. User-facing messages come from Msg, loaded from messages.xml.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

Public Module Expression
    ''' <summary>
    ''' Each key is a subterm's text and its list holds the values recorded for it in invariant
    ''' culture; a new table is created by each Eval call.
    ''' </summary>
    Public _usedVariables As Dictionary(Of String, List(Of String))    ' Stores the variables and their values used in the expression
    Public Function Eval(s As String, Optional dicVariableValue As Dictionary(Of String, Double) = Nothing) As Double
        ' Must be cleared first, because RaiseError returns without throwing whenever a message is
        ' already present.
        errMsg = ""
        _usedVariables = New Dictionary(Of String, List(Of String))   ' Initialize an empty dictionary
        Return ParseExpr(s, dicVariableValue)
    End Function
    ''' <summary>
    ''' Shared by nested ParseExpr calls; ExtractAndEvalVariable may create it and add undefined
    ''' names to it as NaN.
    ''' </summary>
    Public vars As Dictionary(Of String, Double)
    Public errMsg As String = ""
    Friend Function ParseExpr(s As String, dicVariableValue As Dictionary(Of String, Double)) As Double
        Dim result As Double = 0
        Try
            If String.IsNullOrWhiteSpace(s) Then
                RaiseError(13, "")
            End If

            ' Verify parenthesis
            Dim nOpen As Integer = Regex.Matches(s, "\(").Count
            Dim nClose As Integer = Regex.Matches(s, "\)").Count
            If nOpen <> nClose Then
                errMsg = String.Format(Msg.GetMessage(1), s) & If(nOpen > nClose, Msg.GetMessage(16), Msg.GetMessage(17))
                Throw New Exception(errMsg)
            End If
            vars = dicVariableValue

            ' Verify expression and asign  to result
            Dim collection As MatchCollection = Regex.Matches(s, "[-+]+|[^-+]+", RegexOptions.IgnorePatternWhitespace)
            Dim term As String = ""
            Dim j As Integer = 0
            Do
                term &= collection(j).Value
                ' Pieces are joined until the text no longer ends in an operator and its
                ' parentheses balance, so the example above yields the terms "2*-3" and "+4". A
                ' lone sign stays as the prefix of the next term and reaches the parsers with its
                ' operand.
                If Not Regex.IsMatch(term, "^[-+]$|[-+*/^]$", RegexOptions.IgnorePatternWhitespace) AndAlso
                    Not Regex.IsMatch(term, "[-+*/^]$", RegexOptions.IgnorePatternWhitespace) AndAlso
                        Regex.Matches(term, "\(").Count = Regex.Matches(term, "\)").Count Then
                    Dim d As Double
                    ' Plain numbers skip the parsers; the Us culture makes "." the decimal point
                    ' and "," a group separator.
                    If Double.TryParse(term, NumberStyles.Float Or NumberStyles.AllowThousands, Us, d) Then
                        result += d
                    Else
                        result += ParseProductAndDivision(term)
                    End If
                    term = ""
                End If
                j += 1
            Loop While j < collection.Count
            ' Text left over here ends in an operator, as in "2*": it has no value.
            If term <> "" Then RaiseError(3, s)
        Catch ex As Exception
            ' A message set before throwing takes precedence over the exception's own text.
            If errMsg = "" Then errMsg = ex.Message
            Return Double.NaN
        End Try
        Return result
    End Function
End Module

Friend Module ProductAndDivision

    ' Find products and divisions
    Public Function ParseProductAndDivision(s As String) As Double
        ' Starts at 1 so the first factor is simply multiplied in.
        Dim result As Double = 1
        ' The capture group keeps the delimiters in the array, so "6/2*3" gives "6", "/", "2",
        ' "*", "3" and each operand reads its operator at i-1: 1*6=6, 6/2=3, 3*3=9.
        Dim collection As String() = Regex.Split(s, "(?i)(\*|/|\b(?:" & sLogical & ")\b)", RegexOptions.IgnorePatternWhitespace)

        For i As Integer = 0 To collection.Length - 1
            Dim div = False
            Dim logical = False
            If i <> 0 AndAlso collection(i - 1) = "/" Then
                div = True
            ElseIf i <> 0 AndAlso
                    Regex.IsMatch(collection(i - 1), "\b(" & sLogical & ")\b", RegexOptions.IgnoreCase) Then
                logical = True
            End If
            Dim term As String = collection(i)
            Dim sOperator As String = If(i <> 0, collection(i - 1), "")
            ' A delimiter inside a group splits it, as "(4*2)" into "(4", "*", "2)"; appending the
            ' following elements, delimiters included, rebuilds the group.
            While Regex.Matches(term, "\(").Count <> Regex.Matches(term, "\)").Count     ' Join terms enclosed in parentheses
                i += 1
                term &= collection(i)
            End While

            If logical Then
                Dim value As Double = ParseExpr(term, vars)
                ' The right side is a full expression; it is handed to EvalFn with the operator
                ' word and the running result.
                result = EvalFn(sOperator, {value}, result)
            Else
                If Not div Then
                    result *= ParsePower(term)
                Else
                    result /= ParsePower(term)
                End If
                ' Running results are recorded, keyed by the whole text s, only when s holds
                ' nothing but digits, separators, minus, spaces, * and /.
                If Not Regex.IsMatch(s, "[^-\d\.,*/\s]") AndAlso i > 0 Then
                    AddToUsedVars(s, result.ToString(Us))
                End If
            End If
            ' Together with the loop's own step this skips the delimiter element after the
            ' operand.
            i += 1
        Next
        Return result
    End Function
End Module

Friend Module Power
    Public Function ParsePower(s As String) As Double
        Dim result As Double
        Try
            ' Radicands are pushed left to right and popped right to left, making ^
            ' right-associative: for "2^3^2", 3^2=9, then 2^9=512.
            Dim arrRadInd As New Stack(Of String)
            Dim iRad As Integer = 0
            Dim iExp As Integer = s.IndexOf("^")    ' find the first Exponential sign
            ' The leading minus is applied to the whole power at the end, so -3^2 becomes -(3^2) =
            ' -9.
            Dim negative As Boolean = Regex.IsMatch(s, "^-", RegexOptions.IgnorePatternWhitespace)    'If the expression begin with minus sign
            While iExp > -1     'the expression s can have more less than two exponent signs
                Dim radicand As String = s.Substring(iRad, iExp - iRad)    ' Search first radicand
                ' A "^" inside parentheses would split a group, so the radicand is extended to the
                ' next "^" until it balances; with none left the whole text goes to parseTerm.
                While Regex.Matches(radicand, "\(").Count <> Regex.Matches(radicand, "\)").Count     ' Join terms enclosed in parentheses
                    iExp = s.IndexOf("^", iExp + 1)    ' the next "^" may follow the group's end
                    If iExp = -1 Then Exit While
                    radicand = s.Substring(iRad, iExp - iRad)
                End While
                If iExp = -1 Then Exit While    'Invalid to exponent 
                arrRadInd.Push(s.Substring(iRad, iExp - iRad))
                iRad = iExp + 1
                iExp = s.IndexOf("^", iRad + 1)   ' search another exponential's sign
            End While
            result = parseTerm(s.Substring(iRad)) ' Result is the exponent
            ' With no ^, parseTerm has already applied the sign, and keeping the flag would negate
            ' twice.
            If arrRadInd.Count = 0 Then negative = False    'In the case of -3^2 Is -9 but (-3)^2 is 9 and -3^-2 is (-(1/9))
            While arrRadInd.Count <> 0  ' While the algorithm for evaluating exponents
                Dim radicand As Double = parseTerm(arrRadInd.Pop())
                Dim value As Double = result
                ' The first radicand's minus sign is applied to the whole power below: -3^3 is -(3^3).
                result = Math.Pow(If(arrRadInd.Count = 0 AndAlso negative, -radicand, radicand), result)
                If arrRadInd.Count = 0 AndAlso negative Then
                    AddToUsedVars(radicand.ToString(Us) & "^" & value.ToString(Us), -result)
                Else
                    AddToUsedVars(radicand.ToString(Us) & "^" & value.ToString(Us), result)
                End If
            End While
            If negative Then result = -result
        Catch ex As Exception
            ' With no message set, RaiseError records code 2 and throws its own exception;
            ' otherwise the original exception is rethrown to ParseExpr.
            If errMsg = "" Then RaiseError(2, s)
            Throw
        End Try
        Return result
    End Function

End Module

Friend Module Term

    Public Function parseTerm(s As String) As Double
        Dim originalTerm As String = s
        ' The sign is stripped so the number or name can be matched at the start, and applied
        ' again at the end.
        Dim negative As Boolean = Regex.IsMatch(s, "^-", RegexOptions.IgnorePatternWhitespace)    ' If the term begin with minus sign

        Dim result As Double
        s = Regex.Replace(s, "^(\s*[-+]\s*)", "")      ' remove initial signs from term
        ' A leading number is parsed and removed from s so that any remaining name or group can be
        ' examined.
        Dim num As Match = Regex.Match(s, "^(\s*(?<num>[^\s!]+))")
        If num.Success AndAlso
            Double.TryParse(num.Groups("num").Value.Trim, NumberStyles.Float Or NumberStyles.AllowThousands, Us, result) Then
            s = s.Replace(num.Groups("num").Value, "")      ' remove initial number from term
        End If
        Dim name As Match = Regex.Match(s, "^(?<name>[_a-zA-Z]\w*)", RegexOptions.IgnorePatternWhitespace)
        If name.Success Then
            Dim sName = name.Groups("name").Value
            ' Names listed in sFns are functions; any other name is looked up as a variable.
            If Regex.IsMatch(sName, "^(" & sFns & ")$", RegexOptions.IgnoreCase) Then
                result = ExtractFunctionAndCallEval(s, sName, result)
                s = Regex.Replace(originalTerm, "^\+", "", RegexOptions.IgnorePatternWhitespace)      ' remove initial signs from term
                AddToUsedVars(s, If(negative, -1, 1) * result)
            Else
                result = ExtractAndEvalVariable(s)
            End If

        ElseIf s.IndexOf("(") > -1 Then
            result = ExtractAndEvalInsideParentheses(s)
        End If
        ' Each trailing "!" applies one factorial: "3!!" gives 3!=6, then 6!=720.
        Dim numberFacts As Match = Regex.Match(s, "(!+)$", RegexOptions.IgnorePatternWhitespace)
        s = s.Replace("!", "")
        For i As Integer = 1 To numberFacts.Length
            Dim term As String = result.ToString & "!"
            result = EvalFactorial(term, result)
        Next
        If negative Then result = -result
        Return result
    End Function

    ''' <summary>
    ''' Integers give n*(n-1)*...*1, and 0 gives 1 since the loop does not run. Other values
    ''' multiply value, value-1, ... while at least 1, then by sqrt(pi)/2: 2.5 gives 2.5*1.5*0.886 ≈
    ''' 3.32, which equals Gamma(3.5) for this half-integer.
    ''' </summary>
    Public Function EvalFactorial(s As String, value As Double) As Double
        If value < 0 Then
            ' If an earlier message exists this does not throw and the negative value is returned
            ' unchanged.
            RaiseError(15, s)
        Else
            Dim result As Double = 1

            For index As Double = value To 1 Step -1
                result *= index
            Next

            If value = Math.Floor(value) Then
                value = result
            Else
                Dim indexDecimal = Math.Sqrt(Math.PI) / 2
                value = result * indexDecimal
            End If
        End If
        AddToUsedVars(s, value.ToString(Us))
        Return value
    End Function


    ' extract a variable from the term and replace it with value passed in dicVariableValue
    ' If not exist, return NaN
    Public Function ExtractAndEvalVariable(s As String) As Double
        ' Finds the first word character with an optional operator before it; trimming trailing
        ' "!" and spaces lets "x!" look up "x".
        Dim sVarName As Match = Regex.Match(s, "\s*(?<sign>[-+*/^!])?\s*(?<var>\w)")
        s = s.Substring(sVarName.Groups("var").Index).TrimEnd("!"c, " "c)

        Dim result As Double
        ' An undefined name yields NaN and is added to vars, so later references find it; message
        ' 8 is set without throwing, so evaluation continues.
        If vars Is Nothing OrElse Not vars.ContainsKey(s) Then
            result = Double.NaN
            AddToUsedVars(s, result.ToString(Us))
            If vars Is Nothing Then vars = New Dictionary(Of String, Double)
            vars.Add(s, result)    'If variable is undefined, return NaN
            errMsg = Msg.GetMessage(8)
            Return result
        End If

        result = vars.Item(s)
        AddToUsedVars(s, result.ToString(Us))
        ' A leading "-" captured before the name negates the stored value.
        If sVarName.Groups("sign").Value.StartsWith("-") Then result = -result
        Return result
    End Function

    Public Function ExtractAndEvalInsideParentheses(s As String) As Double
        Dim evaluated As Double
        Dim origin = ""
        While True
            origin = s     ' saving the original term for use in AddToUsedVars
            ' Only innermost groups match, so nesting is replaced from the inside out: "(1+(2*3))"
            ' becomes "(1+6)", then "7", leaving 7 in evaluated.
            Dim inParentheses As Match = Regex.Match(origin, "(\-)?\((?<in>[^()]*)\)", RegexOptions.IgnorePatternWhitespace)
            If Not inParentheses.Success Then Exit While
            evaluated = ParseExpr(inParentheses.Groups("in").Value, vars)
            If inParentheses.Value.StartsWith("-") Then evaluated = -evaluated
            s = String.Format("{0}{1}{2}", s.Substring(0, inParentheses.Index), evaluated.ToString(Us), s.Substring(inParentheses.Index + inParentheses.Length)).Replace("+-", "-")
            AddToUsedVars(origin, s)      ' updating variable values for result table
        End While
        ' A parenthesis left after all groups are replaced means the parentheses could not be
        ' paired.
        If Regex.IsMatch(s, "[()]") Then      ' checking for syntax errors
            RaiseError(1, s)
            Return evaluated
        End If
        Return evaluated
    End Function

    Friend Sub RaiseError(MsgCode As Integer, term As String)
        ' In that case the caller goes on running, as no exception is thrown.
        If errMsg.Length Then Exit Sub  ' attempts to keep first error encountered
        If term.Length Then
            errMsg = String.Format(Msg.GetMessage(MsgCode), term)
        Else
            errMsg = Msg.GetMessage(MsgCode)
        End If
        Throw New Exception(errMsg)
    End Sub

    Sub AddToUsedVars(s As String, value As String)
        ' A fully parenthesized key such as "(2*3)" is stored as "2*3", so it shares an entry with
        ' the bare text.
        If Regex.IsMatch(s, "^\([^()]+\)$") Then s = s.Substring(1, s.Length - 2)
        If Not _usedVariables.ContainsKey(s) Then _usedVariables.Add(s, New List(Of String))
        ' A value whose text equals its own key, such as a plain number, is not recorded.
        If s <> value.ToString(Us) Then
            Console.WriteLine($"Original value: {value}")
            Dim sFormatted As String = value.ToString(CultureInfo.InvariantCulture)
            Console.WriteLine("sFormatted: " + sFormatted)
            Console.WriteLine("en-US Culture" + value.ToString(New CultureInfo("en-US")))
            _usedVariables(s).Add(sFormatted)
        End If
    End Sub

End Module

Public Module Globals
    ''' <summary>
    ''' Fixing the culture keeps number parsing and formatting the same on every machine.
    ''' </summary>
    Friend Us As New CultureInfo("en-US")
End Module

Public Class Msg
    ''' <summary>
    ''' Keyed first by language code, then by message id as text.
    ''' </summary>
    Private Shared messages As New Dictionary(Of String, Dictionary(Of String, String))
    Public Shared Lang As String = "en-US" ' Or "es-ES", "fr-FR", etc.

    ''' <summary>
    ''' Runs on first use of Msg; a missing file throws, which the runtime reports as a
    ''' TypeInitializationException, leaving Msg unusable.
    ''' </summary>
    Shared Sub New()
        Dim rutaArchivo = "./messages.xml"

        If File.Exists(rutaArchivo) Then
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(rutaArchivo)

            For Each languageNode As XmlNode In xmlDoc.SelectNodes("/Messages/Language")
                Dim langCode As String = languageNode.Attributes("code").Value
                Dim languageMessages As New Dictionary(Of String, String)

                For Each messageNode As XmlNode In languageNode.SelectNodes("Message")
                    Dim msgId As String = messageNode.Attributes("id").Value
                    Dim msgText As String = messageNode.InnerText

                    ' A repeated id or language code overwrites the earlier entry.
                    languageMessages(msgId) = msgText
                Next

                messages(langCode) = languageMessages
            Next
        Else
            Throw New FileNotFoundException($"No se encontró el archivo XML en la ruta: {rutaArchivo}")
        End If
    End Sub


    ''' <summary>
    ''' Ids are stored as text, so the number is formatted with Us to find them; an unknown language
    ''' or id returns a fallback text instead of failing.
    ''' </summary>
    Public Shared Function GetMessage(num As Integer) As String
        Dim sNum As String = num.ToString(Us)
        If messages.ContainsKey(Lang) AndAlso messages(Lang).ContainsKey(sNum) Then
            Return messages(Lang)(sNum)
        Else
            ' If the language or message is not defined, return a default value or error message
            Return $"Message {num} not found for language {Lang}."
        End If
    End Function

    Public Shared Function GetLanguages() As String()
        Dim list As String() = {}
        For Each l In messages.Keys
            ' The array grows by one element for each language key.
            ReDim Preserve list(list.Length)
            list(list.Length - 1) = l
        Next
        Return list
    End Function

End Class
