' Stand-in for DevExpress WinForms (not served), built on Windows Forms: a small evaluator for grid filter strings.
Imports System.Globalization

Namespace DevExpress.XtraGrid.Views.Grid

    ''' <summary>
    ''' A parsed filter string of the form "[Field] op value" terms joined by And / Or (And binds tighter).
    ''' op is one of = &lt;&gt; != &gt; &gt;= &lt; &lt;=; value is 'text' (quote doubled inside), a number, True, False or Null.
    ''' </summary>
    Friend Class FilterCriteria

        Private Class Term
            Public Field As String
            Public Op As String
            Public Value As Object
        End Class

        ' Or-list of And-lists.
        Private ReadOnly _groups As New List(Of List(Of Term))

        ''' <summary>
        ''' This parser accepts only flat "[Field] op value" terms joined by And or Or. Parentheses,
        ''' Not, Like, In, Between and function calls such as Contains make it throw
        ''' ArgumentException. The DevExpress criteria language accepts all of these.
        ''' </summary>
        Public Shared Function Parse(text As String) As FilterCriteria
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Dim tokens = Tokenize(text)
            Dim result As New FilterCriteria()
            Dim group As New List(Of Term)
            Dim i = 0
            Do
                If i + 3 > tokens.Count Then Throw Bad(text)
                Dim field = tokens(i), op = tokens(i + 1), lit = tokens(i + 2)
                If Not field.StartsWith("[") Then Throw Bad(text)
                If Array.IndexOf({"=", "<>", "!=", ">", ">=", "<", "<="}, op) < 0 Then Throw Bad(text)
                group.Add(New Term With {.Field = field.Substring(1), .Op = If(op = "!=", "<>", op), .Value = ParseLiteral(lit, text)})
                i += 3
                If i >= tokens.Count Then Exit Do
                Dim joiner = tokens(i).ToUpperInvariant()
                If joiner = "OR" Then
                    result._groups.Add(group)
                    group = New List(Of Term)
                ElseIf joiner <> "AND" Then
                    Throw Bad(text)
                End If
                i += 1
            Loop
            result._groups.Add(group)
            Return result
        End Function

        Public Function Matches(item As Object) As Boolean
            Return _groups.Any(Function(g) g.All(Function(t) TermMatches(t, item)))
        End Function

        Private Shared Function TermMatches(t As Term, item As Object) As Boolean
            Dim value = GridView.ReadField(item, t.Field)
            If t.Value Is Nothing OrElse value Is Nothing Then
                Dim same = (t.Value Is Nothing) = (value Is Nothing)
                If t.Op = "=" Then Return same
                If t.Op = "<>" Then Return Not same
                Return False
            End If
            Dim cmp As Integer
            If TypeOf t.Value Is Boolean Then
                Dim b As Boolean
                Try
                    b = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
                Catch ex As Exception
                    Return t.Op = "<>"
                End Try
                cmp = b.CompareTo(CBool(t.Value))
            ElseIf TypeOf t.Value Is Double Then
                Dim d As Double
                If TypeOf value Is String Then
                    If Not Double.TryParse(CStr(value), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return t.Op = "<>"
                Else
                    Try
                        d = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        Return t.Op = "<>"
                    End Try
                End If
                cmp = d.CompareTo(CDbl(t.Value))
            Else
                cmp = String.CompareOrdinal(Convert.ToString(value, CultureInfo.InvariantCulture), CStr(t.Value))
            End If
            Select Case t.Op
                Case "=" : Return cmp = 0
                Case "<>" : Return cmp <> 0
                Case ">" : Return cmp > 0
                Case ">=" : Return cmp >= 0
                Case "<" : Return cmp < 0
                Case Else : Return cmp <= 0
            End Select
        End Function

        ' Tokens: "[Field" (bracket kept as a marker), "'text" (quote kept as a marker), operators, words, numbers.
        Private Shared Function Tokenize(text As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i = 0
            While i < text.Length
                Dim c = text(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "["c Then
                    Dim close = text.IndexOf("]"c, i)
                    If close < 0 Then Throw Bad(text)
                    tokens.Add(text.Substring(i, close - i))
                    i = close + 1
                ElseIf c = "'"c Then
                    Dim sb As New Text.StringBuilder("'")
                    i += 1
                    Do
                        If i >= text.Length Then Throw Bad(text)
                        If text(i) = "'"c Then
                            If i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                            Else
                                i += 1
                                Exit Do
                            End If
                        Else
                            sb.Append(text(i))
                            i += 1
                        End If
                    Loop
                    tokens.Add(sb.ToString())
                ElseIf "<>=!".IndexOf(c) >= 0 Then
                    Dim op = c.ToString()
                    If i + 1 < text.Length AndAlso "<>=".IndexOf(text(i + 1)) >= 0 AndAlso c <> "="c Then op &= text(i + 1)
                    tokens.Add(op)
                    i += op.Length
                Else
                    Dim start = i
                    While i < text.Length AndAlso Not Char.IsWhiteSpace(text(i)) AndAlso "[]'<>=!".IndexOf(text(i)) < 0
                        i += 1
                    End While
                    tokens.Add(text.Substring(start, i - start))
                End If
            End While
            Return tokens
        End Function

        Private Shared Function ParseLiteral(token As String, text As String) As Object
            If token.StartsWith("'") Then Return token.Substring(1)
            Select Case token.ToUpperInvariant()
                Case "TRUE" : Return True
                Case "FALSE" : Return False
                Case "NULL" : Return Nothing
            End Select
            Dim d As Double
            If Double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Throw Bad(text)
        End Function

        Private Shared Function Bad(text As String) As Exception
            Return New ArgumentException("Unsupported filter string: " & text)
        End Function
    End Class

End Namespace
