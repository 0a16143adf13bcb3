' Parses an arithmetic string into a tree, then evaluates it or prints it back.
' parseMathExpression repeatedly takes out the innermost bracketed group, parses it into an
' AtomicExpression and puts "{k}" in its place, where k is the group's index in the shared
' expressions list. The remaining top level text is parsed last. AtomicExpression splits on signs
' into Factors, which splits on '*' and '/' into Factor, which splits on '^' into Term. A "{k}"
' Term points back at group k, so each group must be parsed before the text that names it.
Imports System.Drawing
Imports System.Text.RegularExpressions
Public Enum Tipo
    coefficient
    variable
    MathExpression
End Enum

'<expression>   :: <term> [(+|-) <term>]*
'<term>         :: <factor> [(*|/) <factor>]*
'<factor>       :: <factorterm> [^ <factorterm>]
'<factorterm>   :: #   ,   VARIABLE   ,  ( <expression> ) 

Class Term
    Public coefficient As Double
    Public variable As String
    Public expression As MathExpression
    Public tipo As Tipo
    ''' <summary>
    ''' Tries the kinds in order: a number, using the invariant culture, so "+6" gives 6; then a
    ''' "{k}" group reference; then a variable. The group check must come before the variable check,
    ''' because "{0}" also contains a word character. Any other text is parsed again as a whole
    ''' expression.
    ''' </summary>
    Public Shared Function parseTerm(s As String, groups As List(Of AtomicExpression)) As Term
        Dim t = New Term
        ' "{k}" stands for the k-th bracketed group that parseMathExpression set aside.
        Dim group = Regex.Match(s, "^\+?\{(\d+)\}$")
        If Double.TryParse(s, Globals.us, t.coefficient) Then
            t.tipo = Tipo.coefficient
        ElseIf group.Success Then
            t.expression = MathExpression.ofGroup(groups(CInt(group.Groups(1).Value)))
            t.tipo = Tipo.MathExpression
        ElseIf Regex.IsMatch(s, "\w+") Then
            t.variable = s
            t.tipo = Tipo.variable
        Else
            t.expression = MathExpression.parseMathExpression(s)
            t.tipo = Tipo.MathExpression
        End If
        Return t
    End Function
    Public Function Eval() As Double
        Select Case tipo
            Case Tipo.coefficient
                Return coefficient
            Case Tipo.variable
                'non ho le x e le y
        End Select
        Return expression.Eval()
    End Function
    Public Overrides Function ToString() As String
        Dim s = ""

        Select Case tipo
            Case Tipo.coefficient
                s = coefficient.ToString(Globals.us)
            Case Tipo.variable
                s = variable
            Case Tipo.MathExpression
                ' A group prints inside brackets, restoring the parentheses that parsing replaced
                ' with "{k}".
                s = "(" + expression.ToString() + ")"
        End Select

        Return s
    End Function

End Class

Class Factor
    Public term As Term
    Public exponent As Term
    ' Set when the factor follows a '/', so it divides the product.
    Public divisor As Boolean

    ''' <summary>
    ''' The first piece is the base and the second is the exponent, so "2^3" gives 8; either one may
    ''' be a "{k}" group.
    ''' </summary>
    Public Shared Function parseFactor(s As String, groups As List(Of AtomicExpression)) As Factor
        Dim f = New Factor
        Dim sF = Split(s, "^")
        f.term = Term.parseTerm(sF(0), groups)
        If sF.Length > 1 Then
            f.exponent = Term.parseTerm(sF(1), groups)
        End If
        Return f
    End Function
    Public Function Eval() As Double
        If exponent Is Nothing Then
            Return term.Eval()
        Else
            Return term.Eval() ^ exponent.Eval()
        End If
    End Function
    Public Overrides Function ToString() As String
        Dim sE As String = If(exponent Is Nothing, "", "^" + exponent.ToString())
        Return $"{term}{sE}"
    End Function
End Class

Class Factors
    Dim factorList As New List(Of Factor)
    Public Shared Function parseFactors(s As String, groups As List(Of AtomicExpression)) As Factors
        Dim f = New Factors
        ' Split always returns at least one piece, so factorList is never empty and ToString can
        ' drop the first '*'. A '/' stays with its divisor, and a minus sign before a group becomes
        ' the factor -1.
        Dim Sts = Regex.Split(Regex.Replace(s, "^-(?=\{)", "-1*"), "(?=/)|\*")
        For Each st In Sts
            ' The '/' is stripped before parsing but kept in divisor, so Eval and ToString can
            ' apply it again.
            Dim fa = Factor.parseFactor(st.TrimStart("/"c), groups)
            fa.divisor = st.StartsWith("/")
            f.factorList.Add(fa)
        Next
        Return f
    End Function
    ''' <summary>
    ''' Starts from 1 and applies the factors left to right, so "6/2*3" (pieces "6", "/2", "3")
    ''' gives 9.
    ''' </summary>
    Public Function Eval() As Double
        Dim p = 1.0

        For Each f In factorList
            If f.divisor Then p /= f.Eval() Else p *= f.Eval()
        Next

        Return p
    End Function
    Public Overrides Function ToString() As String
        Dim s = ""

        For Each f In factorList
            s += If(f.divisor, "/", "*") & f.ToString()
        Next

        Return s.Substring(1)
    End Function
End Class

''' <summary>
''' A sum of signed terms: each Factors carries its own sign, so subtraction is the addition of a
''' negative term.
''' </summary>
Class AtomicExpression
    Public terms As New List(Of Factors)

    Public Shared Function parseExpression(s As String, groups As List(Of AtomicExpression)) As AtomicExpression
        Dim expression = New AtomicExpression
        ' Alternates runs of signs with runs of everything else, so "-5+6" gives "-", "5", "+",
        ' "6".
        Dim m = Regex.Matches(s, "[-+]+|[^-+]+", RegexOptions.IgnorePatternWhitespace)
        Dim termText As String = m(0).Value
        Dim parenteses = False
        For i As Integer = 1 To m.Count - 1
            ' A new term starts only when the text so far is neither a lone sign nor ends with an
            ' operator. This keeps a sign at the start, or after '*', '/' or '^', with its factor:
            ' "2*-3" stays one term, while "-5+6" yields "-5" and "+6".
            If Not Regex.IsMatch(termText, "^[-+]$|[-+*/^]$") Then
                If Not Regex.IsMatch(termText, "[-+*/^]$") Then
                    expression.terms.Add(Factors.parseFactors(termText, groups))
                    termText = ""
                End If
            End If
            termText += m(i).Value
        Next
        expression.terms.Add(Factors.parseFactors(termText, groups))
        Return expression
    End Function

    Public Function Eval() As Double
        Dim sum = 0.0
        For Each t In terms
            sum += t.Eval()
        Next
        Return sum
    End Function
    Public Overrides Function ToString() As String
        Dim s = ""

        For Each t In terms
            s += ($"{t}+")
        Next

        ' Drops the trailing '+' and joins a '+' before a negative term, so "1+-5+" becomes "1-5".
        Return s.Substring(0, s.Length - 1).Replace("+-", "-")
    End Function

End Class

Public Class MathExpression
    ''' <summary>
    ''' Parsed groups in the order they were made; the last one is the top level, and the earlier
    ''' ones are reached through "{k}".
    ''' </summary>
    Private expressions As New List(Of AtomicExpression)
    Private sMath As String = ""
    Private Sub New()
    End Sub

    Public ReadOnly Property sMathExpression() As String
        Get
            Return sMath
        End Get
    End Property
    ''' <summary>
    ''' For each removed group, its start in the text as it stood and its length minus one; the top
    ''' level entry gets (0,0).
    ''' </summary>
    Private Intervals As New List(Of Point)

    ''' <summary>
    ''' A bracketed group as an expression of its own, for the Term that stands for it.
    ''' </summary>
    Friend Shared Function ofGroup(group As AtomicExpression) As MathExpression
        Dim result = New MathExpression
        result.expressions.Add(group)
        Return result
    End Function
    ''' <summary>
    ''' Parsing here makes malformed text throw from the constructor; the parsed tree is not kept,
    ''' only the text.
    ''' </summary>
    Sub New(sMathExpression As String)
        Try
            parseMathExpression(sMathExpression) 'forza il controllo dei valori della stringa
            sMath = sMathExpression
        Catch ex As Exception
            Throw ' restituisce l'errore
        End Try
    End Sub

    Public Shared Function parseMathExpression(s As String) As MathExpression
        Dim result = New MathExpression
        result.sMath = s
        Dim sNew = s
        Dim m = Regex.Match(sNew, "\([^()]*\)", RegexOptions.IgnorePatternWhitespace)
        Do While m.Success
            Dim sT = m.Value.Substring(1, m.Value.Length - 2)
            ' The list is passed as groups, so a "{k}" inside this group refers to a group already
            ' stored.
            result.expressions.Add(AtomicExpression.parseExpression(sT, result.expressions))
            Dim i1 = m.Index
            Dim i2 = i1 + m.Length - 1
            'cancellazione: the group gives way to "{k}", k being its index in expressions
            sNew = sNew.Remove(i1, i2 - i1 + 1)
            sNew = sNew.Insert(i1, "{" & (result.expressions.Count - 1) & "}")
            result.Intervals.Add(New Point(i1, i2 - i1))
            ' Searching the rewritten text again lets an outer group match once its inner groups
            ' are replaced: "((1+2)*3)" becomes "({0}*3)" and then "{1}".
            m = Regex.Match(sNew, "\([^()]*\)", RegexOptions.IgnorePatternWhitespace)
        Loop

        result.expressions.Add(AtomicExpression.parseExpression(sNew, result.expressions))
        result.Intervals.Add(New Point(0, 0))

        Return result
    End Function

    Public Function Eval() As Double
        ' Only the last, top level entry is evaluated; its "{k}" terms evaluate the groups.
        Return expressions.Last.Eval()
    End Function
    Public Overrides Function ToString() As String
        Return expressions.Last.ToString()
    End Function

End Class
