' Parses arithmetic text with numbers, letter variables, brackets and the operators +, -, * and ^
' into a tree, then evaluates it or writes it back as text. MathExpression.parseMathExpression
' cuts the top level at operators and passes each sum segment to AtomicExpression, which holds
' summands; each summand is a Factors product of Factor items, and each Factor is a base Term with
' an optional exponent Term. A bracketed Term parses its inner text through parseMathExpression
' again. Eval walks the same tree, adding summands and multiplying factors, and asks on the
' console for the value of each variable it reaches. ToString rebuilds text from the tree rather
' than from the input.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Globalization

Module Program
    ''' <summary>
    ''' Parses a fixed sample, then writes its rebuilt text and its evaluated value; evaluation may
    ''' prompt for variable values.
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        Dim mathExpresion As MathExpression = MathExpression.parseMathExpression("4ab(-ab+9xy)")
        Console.WriteLine(mathExpresion.ToString())
        Console.WriteLine(mathExpresion.Eval())
    End Sub

End Module
''' <summary>
''' Tags which field of a Term holds its value: coefficient, variable or expression.
''' </summary>
Public Enum Tipo
    coefficient
    variable
    MathExpression
End Enum

Public Class Globals
    ''' <summary>
    ''' Fixed en-US culture so numbers parse and print with "." as the decimal point whatever the
    ''' machine's culture is, e.g. "2.5" reads as 2.5.
    ''' </summary>
    Public Shared us As CultureInfo = New CultureInfo("en-US", True)

    ''' <summary>
    ''' Splits s at each sep that stands outside brackets and drops empty parts. With keepSep the
    ''' separator starts the part after it, so a minus sign or an opening bracket stays with it.
    ''' </summary>
    Public Shared Function SplitOutsideBrackets(ByVal s As String, ByVal sep As Char, ByVal keepSep As Boolean) As String()
        Dim parts As New List(Of String)
        Dim bracket As Integer = 0
        Dim beginPart As Integer = 0
        For i As Integer = 0 To s.Length - 1
            ' The separator is tested before depth is updated, so an opening bracket used as
            ' separator is cut at depth 0 before it counts, as in "2(1+3)".
            If bracket = 0 AndAlso s(i) = sep Then
                parts.Add(s.Substring(beginPart, i - beginPart))
                beginPart = If(keepSep, i, i + 1)
            End If
            If "([{".Contains(s(i)) Then bracket += 1
            If ")]}".Contains(s(i)) Then bracket -= 1
        Next
        parts.Add(s.Substring(beginPart))
        ' A separator at index 0 leaves an empty first part, e.g. "-x" with keepSep gives "" and
        ' "-x", and the "" is dropped here.
        parts.RemoveAll(Function(p) p.Trim() = "")
        Return parts.ToArray()
    End Function
End Class

Class AtomicExpression
    ''' <summary>
    ''' Summands of the expression; Eval adds them and an empty list evaluates to 0.
    ''' </summary>
    Public terms As List(Of Factors)
    Public Shared Function parseExpression(ByVal s As String) As AtomicExpression
        Dim ret As AtomicExpression
        Dim parts() As String = Globals.SplitOutsideBrackets(s, "+"c, False)
        Dim nParts As Int32 = parts.Length()
        Dim i As Int32
        ' Splits on "-" only when the text has no "+". Each part keeps its minus sign, and before a
        ' name it becomes the factor -1, so "-ab" is -1*ab.
        If nParts = 1 Then
            parts = Globals.SplitOutsideBrackets(parts(0), "-"c, True)
            nParts = parts.Length()
        End If
        For i = 0 To nParts - 1
            parts(i) = RegularExpressions.Regex.Replace(parts(i), "^-(?=[a-zA-Z])", "-1*")
            If i = 0 Then
                ret = New AtomicExpression With {
                    .terms = New List(Of Factors) From {
                        Factors.parseFactors(parts(i))
                    }
                }
            Else
                ret.terms.Add(Factors.parseFactors(parts(i)))
            End If
        Next
        ' Nothing comes back when no part has any text, e.g. for "+" alone.
        If nParts = 0 Then
            Return Nothing
        End If
        Return ret
    End Function

    Public Function Eval() As Double
        Dim sum As Double = 0
        For Each o As Factors In terms
            sum += o.Eval()
        Next
        Return sum
    End Function

    Public Overrides Function ToString() As String
        Dim ret As StringBuilder = New StringBuilder()
        If terms.Count = 0 Then
            Return ""
        Else
            If terms.Count() > 0 Then
                ret.Append(terms.Item(0).ToString())
                Dim i As Int32
                For i = 1 To Me.terms.Count() - 1
                    ' The "+" is left out before a summand whose text already starts with a minus,
                    ' so the summands 3 and -1*x print as "3-1*x".
                    If terms.Item(i).ToString()(0) <> "-" Then
                        ret.Append("+")
                    End If

                    ret.Append(terms.Item(i).ToString())
                Next i
            End If

            Return ret.ToString()
        End If
    End Function
End Class

Partial Class Factors
    ''' <summary>
    ''' Factors of one product; Eval multiplies them in list order.
    ''' </summary>
    Public terms As List(Of Factor)
    Public Shared Function parseFactors(ByVal s As String) As Factors
        Dim ret As Factors
        Dim parts() As String = Globals.SplitOutsideBrackets(s, "*"c, False)
        Dim nParts As Int32 = parts.Length()
        Dim i As Int32
        ' Falls back to splitting on "(" and then on ")" only when no "*" is present. A "(" stays
        ' with its group, so "2(1+3)" gives the factors 2 and (1+3).
        If nParts = 1 Then
            parts = Globals.SplitOutsideBrackets(parts(0), "("c, True)
            nParts = parts.Length()

            If nParts = 1 Then
                parts = Globals.SplitOutsideBrackets(parts(0), ")"c, False)
                nParts = parts.Length()
            End If
        End If

        For i = 0 To nParts - 1
            If i = 0 Then
                ret = New Factors With {
                    .terms = New List(Of Factor) From {
                        Factor.parseFactor(parts(i))
                    }
                }
            Else
                ret.terms.Add(Factor.parseFactor(parts(i)))
            End If
        Next

        If nParts = 0 Then
            Return Nothing
        Else
            Return ret
        End If
    End Function

    Public Function Eval() As Double
        ' Starts from item 0, so a product needs at least one factor.
        Dim val As Double = terms.Item(0).Eval()

        If terms.Count > 1 Then

            Dim i As Integer = 1

            Do While i < terms.Count

                val *= terms.Item(i).Eval()
                i = i + 1
            Loop
        End If

        Return val
    End Function

    Public Overrides Function ToString() As String
        Dim ret As StringBuilder = New StringBuilder()
        If terms.Count = 0 Then
            Return ""
        Else
            If terms.Count() > 0 Then
                ret.Append(terms.Item(0).ToString())
                Dim i As Int32
                For i = 1 To Me.terms.Count() - 1
                    ret.Append("*")
                    ret.Append(terms.Item(i).ToString())
                Next i
            End If

            Return ret.ToString()
        End If
    End Function
End Class

Class Term
    Public Shared Function parseTerm(ByVal s As String) As Term
        Dim trimmedString As String = ""
        If s = "-" Then
            trimmedString = "-1"
        Else
            trimmedString = s
        End If
        Dim ret As Term = New Term()

        ' A leading digit or minus makes a number, read with the en-US culture; a lone "-" was
        ' turned into "-1" above.
        If Char.IsNumber(trimmedString(0)) = True OrElse trimmedString(0) = "-" Then
            ret.coefficient = Convert.ToDouble(trimmedString, Globals.us)
            ret.tipo = Tipo.coefficient
        ElseIf Char.IsLetter(trimmedString(0)) = True Then
            ' The whole text becomes one variable name, so "ab" is a single variable, not a times
            ' b.
            ret.variable = trimmedString
            ret.tipo = Tipo.variable
        Else
            ' Any other text is taken as bracket-wrapped: its first and last characters are
            ' dropped and the rest is parsed as a full expression.
            Dim len As Int32 = trimmedString.Length()
            ret.expression = MathExpression.parseMathExpression(trimmedString.Substring(1, len - 2))
            ret.tipo = Tipo.MathExpression
        End If

        Return ret
    End Function

    Public Function Eval() As Double
        If Me.tipo = Tipo.MathExpression Then
            Return expression.Eval()
        ElseIf Me.tipo = Tipo.variable Then
            Console.Write("Unknow Variable {0}: ", Me.variable)
            ' Every evaluation of a variable asks again, so a name used twice is asked for twice.
            Return Convert.ToDouble(Console.ReadLine(), Globals.us)
        Else
            Return coefficient
        End If
        Return coefficient
    End Function

    Public Overrides Function ToString() As String
        If Me.tipo = Tipo.MathExpression Then
            Return "(" + expression.ToString() + ")"
        ElseIf Me.tipo = Tipo.variable Then
            Return variable
        Else
            Return coefficient.ToString(Globals.us)
        End If
    End Function
    Public coefficient As Double
    Public variable As String
    Public expression As MathExpression
    Public tipo As Tipo
End Class

''' <summary>
''' A base term raised to an optional exponent term.
''' </summary>
Class Factor
    Public Shared Function parseFactor(ByVal s As String) As Factor
        Dim trimmedString As String = s.Trim()

        Dim ret As Factor = New Factor()
        Dim parts() As String = Globals.SplitOutsideBrackets(trimmedString, "^"c, False)
        Dim nParts As Int32 = parts.Length()
        Dim i As Int32
        ' Part 0 becomes the base; every later part is stored as the exponent, each replacing the
        ' one before.
        For i = 0 To nParts - 1
            If i = 0 Then
                ret.term = Term.parseTerm(parts(i))
            Else
                ret.exponent = Term.parseTerm(parts(i))
            End If
        Next i

        Return ret
    End Function

    Public Function Eval() As Double
        ' Without an exponent the base is raised to 1; with "2^3" the base 2 and exponent 3 give
        ' 8.
        Return term.Eval() ^ (If(exponent Is Nothing, 1, exponent.Eval()))
    End Function
    Public Overrides Function ToString() As String
        If exponent Is Nothing Then
            Return term.ToString()
        End If
        Return term.ToString() + "^" + exponent.ToString()
    End Function

    Public term As Term
    Public exponent As Term
End Class

Partial Public Class MathExpression
    ''' <summary>
    ''' Scans the trimmed text left to right, keeping bracket depth, and cuts a segment at each
    ''' top-level operator; the operator stays as the first character of the next segment and
    ''' decides how that segment joins the tree.
    ''' </summary>
    Public Shared Function parseMathExpression(ByVal s As String) As MathExpression
        Dim ret As MathExpression = New MathExpression()
        ret._sMathExpression = s
        Dim trimmedString As String = s.Trim()
        Dim len As Integer = trimmedString.Length()
        Dim bracket As Integer = 0
        Dim beginTerm As Integer = 0
        Dim i As Integer = 0

        ' Runs to i = len, one step past the last character, so the final segment is flushed by
        ' the i = len case below.
        Do While i <= len
            If i < len AndAlso (trimmedString(i) = "("c OrElse trimmedString(i) = "["c OrElse trimmedString(i) = "{"c) Then

                bracket += 1
                i += 1
            ElseIf i < len AndAlso (trimmedString(i) = ")"c OrElse trimmedString(i) = "]"c OrElse trimmedString(i) = "}"c) Then

                bracket -= 1
                i += 1
            ElseIf i = len OrElse (bracket = 0 AndAlso i <> beginTerm) AndAlso (trimmedString(i) = "+"c OrElse trimmedString(i) = "-"c OrElse trimmedString(i) = "*"c OrElse trimmedString(i) = "^"c) Then

                ' Because of i <> beginTerm, the operator that ended the previous segment is not
                ' cut again and becomes this segment's leading character.
                Dim lastChar As Char = Nothing

                If i <> beginTerm Then
                    lastChar = trimmedString(beginTerm)
                End If

                If trimmedString.Substring(beginTerm, i - beginTerm) <> "" Then
                    ' A segment led by "*" or "^" does not start a new summand. Its factors join
                    ' the last summand instead, or its term becomes the last factor's exponent.
                    If lastChar <> "*"c AndAlso lastChar <> "^"c Then
                        ' For "2*x+3": "2" starts the expression, "*x" joins x to the last
                        ' product, and "+3" adds the summand 3, giving 2*x+3.
                        If ret.expression Is Nothing Then
                            ret.expression = AtomicExpression.parseExpression(trimmedString.Substring(beginTerm, i - beginTerm))
                        Else
                            Dim sumExpr As AtomicExpression = AtomicExpression.parseExpression(trimmedString.Substring(beginTerm, i - beginTerm))

                            For Each o As Factors In sumExpr.terms
                                ret.expression.terms.Add(o)
                            Next
                        End If
                    Else
                        Dim newFactors As Factors = Factors.parseFactors(trimmedString.Substring(beginTerm + 1, i - beginTerm - 1))

                        If ret.expression Is Nothing Then
                            ret.expression = New AtomicExpression With {
                                .terms = New List(Of Factors)()
                            }
                            ret.expression.terms.Add(newFactors)
                        ElseIf lastChar = "^"c Then
                            Dim lastFactors As Factors = ret.expression.terms(ret.expression.terms.Count() - 1)
                            ' For "2^3", the segment "^3" sets the first term of its parsed
                            ' factors as the exponent of the last factor of the last summand.
                            lastFactors.terms(lastFactors.terms.Count() - 1).exponent = newFactors.terms.Item(0).term
                        Else
                            ' Factors after "*" are appended to the last summand's product, so
                            ' they multiply it instead of forming a new summand.
                            ret.expression.terms(ret.expression.terms.Count() - 1).terms.AddRange(newFactors.terms)
                        End If
                    End If

                    ' The next segment starts at the operator that ended this one.
                    beginTerm = i
                End If

                i += 1
            Else
                i += 1
            End If
        Loop

        Return ret
    End Function

    Public Function Eval() As Double
        Return expression.Eval()
    End Function

    Public Overrides Function ToString() As String
        Return expression.ToString()
    End Function
    ''' <summary>
    ''' Holds the input exactly as passed in, before trimming.
    ''' </summary>
    Public ReadOnly Property sMathExpression As String
    ''' <summary>
    ''' Top-level sum of the parsed text; Eval and ToString delegate to it, and it stays Nothing
    ''' when the text has no segment.
    ''' </summary>
    Friend expression As AtomicExpression
End Class
