' CROSS APPLY / OUTER APPLY: each column the applied query yields is substituted where it is used as
' a correlated scalar subquery; CROSS APPLY over rows also filters with EXISTS.
Public Module Applies
    Private ReadOnly Aggregates As String() = {"SUM", "COUNT", "MAX", "MIN", "AVG", "COUNT_BIG", "STRING_AGG"}

    Public Sub Rewrite(t As List(Of Token))
        Do
            Dim j = Interpreter.FindTop(t, 0, Function(x) x.IsWord("APPLY"))
            ' Only an APPLY followed directly by a parenthesised query is rewritten. An APPLY over
            ' a function call, such as a table-valued function, ends the loop, and that APPLY and
            ' every later one stay as written, whereas SQL Server accepts both forms.
            If j < 1 OrElse Not t(j - 1).IsWord("CROSS", "OUTER") OrElse j + 1 >= t.Count OrElse Not t(j + 1).IsOp("(") Then Exit Do
            Dim isCross = t(j - 1).IsWord("CROSS")
            Dim open = j + 1
            Dim close = MatchParen(t, open)
            Dim inner = t.GetRange(open + 1, close - open - 1)
            Dim a = close + 1
            If a < t.Count AndAlso t(a).IsWord("AS") Then a += 1
            Dim aliasName = t(a).Text
            Dim aliasEnd = a
            Dim colNames As List(Of String) = Nothing
            If a + 1 < t.Count AndAlso t(a + 1).IsOp("(") Then
                aliasEnd = MatchParen(t, a + 1)
                colNames = SplitCommas(t, a + 2, aliasEnd).Select(Function(x) x.Last().Text).ToList()
            End If
            Dim items As New List(Of Tuple(Of String, List(Of Token)))
            Dim head As New List(Of Token)
            Dim rest As New List(Of Token)
            If inner.Count > 0 AndAlso inner(0).IsWord("SELECT") Then
                Dim ls = 1
                If ls < inner.Count AndAlso inner(ls).IsWord("DISTINCT") Then ls += 1
                If ls < inner.Count AndAlso inner(ls).IsWord("TOP") Then
                    ls += 1
                    ls = If(inner(ls).IsOp("("), MatchParen(inner, ls) + 1, ls + 1)
                End If
                head.AddRange(inner.Take(ls))
                Dim le = Interpreter.FindTop(inner, ls, Function(x) x.IsWord("FROM", "WHERE", "GROUP", "ORDER", "UNION"))
                If le < 0 Then le = inner.Count
                rest.AddRange(inner.Skip(le))
                Dim k = 0
                For Each it In SplitCommas(inner, ls, le)
                    Dim expr As New List(Of Token)(it)
                    Dim name As String
                    If expr.Count >= 3 AndAlso expr(expr.Count - 2).IsWord("AS") Then
                        name = expr.Last().Text : expr.RemoveRange(expr.Count - 2, 2)
                    ElseIf expr.Count >= 2 AndAlso expr(0).IsName AndAlso expr(1).IsOp("=") Then
                        name = expr(0).Text : expr.RemoveRange(0, 2)
                    ElseIf expr.Count >= 2 AndAlso expr.Last().IsName AndAlso Not expr(expr.Count - 2).IsOp(".") Then
                        name = expr.Last().Text : expr.RemoveAt(expr.Count - 1)
                    Else
                        name = expr.Last().Text
                    End If
                    If colNames IsNot Nothing AndAlso k < colNames.Count Then name = colNames(k)
                    items.Add(Tuple.Create(name, expr))
                    k += 1
                Next
            ElseIf inner.Count > 0 AndAlso inner(0).IsWord("VALUES") Then
                Dim tuples = SplitCommas(inner, 1, inner.Count)
                ' Only the first row constructor is read, so CROSS APPLY (VALUES (1),(2)) v(n)
                ' behaves as if it had the single row (1), while SQL Server yields one row per
                ' constructor.
                Dim vals = SplitCommas(tuples(0), 1, tuples(0).Count - 1)
                For k = 0 To vals.Count - 1
                    items.Add(Tuple.Create(If(colNames IsNot Nothing AndAlso k < colNames.Count, colNames(k), "c" & k.ToString()), vals(k)))
                Next
            End If
            t.RemoveRange(j - 1, aliasEnd - j + 2)
            Dim isAggregate = items.Count > 0 AndAlso items.All(Function(x) x.Item2.Any(Function(tk) tk.Kind = TokKind.Ident AndAlso Aggregates.Contains(tk.Text.ToUpperInvariant()))) AndAlso Interpreter.FindTop(rest, 0, Function(x) x.IsWord("GROUP")) < 0
            ' Each use of an applied column becomes its own scalar subquery, so when the applied
            ' query matches several rows the outer row is still returned once, not once per match
            ' as in SQL Server.
            Dim subFor = Function(expr As List(Of Token)) As List(Of Token)
                             Dim r As New List(Of Token) From {New Token(TokKind.Op, "(")}
                             If rest.Count = 0 Then
                                 r.AddRange(expr)
                             Else
                                 r.AddRange(head) : r.AddRange(expr) : r.AddRange(rest)
                             End If
                             r.Add(New Token(TokKind.Op, ")"))
                             Return r
                         End Function
            ' substitute alias.col (and alias.*) everywhere
            Dim i = 0
            While i + 2 < t.Count
                If t(i).IsName AndAlso t(i).Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) AndAlso t(i + 1).IsOp(".") AndAlso (i = 0 OrElse Not t(i - 1).IsOp(".")) Then
                    If t(i + 2).IsOp("*") Then
                        Dim rep As New List(Of Token)
                        For Each it In items
                            If rep.Count > 0 Then rep.Add(New Token(TokKind.Op, ","))
                            rep.AddRange(subFor(it.Item2)) : rep.Add(New Token(TokKind.Ident, "AS")) : rep.Add(New Token(TokKind.QIdent, it.Item1))
                        Next
                        t.RemoveRange(i, 3) : t.InsertRange(i, rep) : i += rep.Count : Continue While
                    End If
                    Dim col = t(i + 2).Text
                    Dim item = items.FirstOrDefault(Function(x) x.Item1.Equals(col, StringComparison.OrdinalIgnoreCase))
                    If item IsNot Nothing Then
                        Dim rep = subFor(item.Item2)
                        ' a bare select-list item keeps the column's name
                        If i > 0 AndAlso (t(i - 1).IsWord("SELECT", "DISTINCT") OrElse t(i - 1).IsOp(",")) AndAlso (i + 3 >= t.Count OrElse t(i + 3).IsOp(",") OrElse t(i + 3).IsWord("FROM", "INTO")) Then
                            rep.Add(New Token(TokKind.Ident, "AS")) : rep.Add(New Token(TokKind.QIdent, item.Item1))
                        End If
                        t.RemoveRange(i, 3) : t.InsertRange(i, rep) : i += rep.Count : Continue While
                    End If
                End If
                i += 1
            End While
            If isCross AndAlso rest.Count > 0 AndAlso Not isAggregate Then
                Dim cond As New List(Of Token) From {New Token(TokKind.Ident, "EXISTS"), New Token(TokKind.Op, "("), New Token(TokKind.Ident, "SELECT"), New Token(TokKind.Num, "1")}
                cond.AddRange(rest.TakeWhile(Function(x) Not x.IsWord("ORDER")))
                cond.Add(New Token(TokKind.Op, ")"))
                Dim w = Interpreter.FindTop(t, j - 1, Function(x) x.IsWord("WHERE"))
                If w >= 0 Then
                    cond.Add(New Token(TokKind.Ident, "AND"))
                    t.InsertRange(w + 1, cond)
                Else
                    Dim e = Interpreter.FindTop(t, j - 1, Function(x) x.IsWord("GROUP", "ORDER", "UNION", "EXCEPT", "INTERSECT", "OUTPUT", "OPTION", "FOR") OrElse x.IsOp(";"))
                    If e < 0 Then e = t.Count
                    cond.Insert(0, New Token(TokKind.Ident, "WHERE"))
                    t.InsertRange(e, cond)
                End If
            End If
        Loop
    End Sub
End Module
