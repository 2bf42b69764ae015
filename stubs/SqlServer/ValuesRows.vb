' (VALUES (a, b), (c, d)) AS v(x, y): SQLite takes no column list after the alias, and names the
' columns of a VALUES list column1, column2, ... only while its rows read no columns of the outer
' query, so the list becomes the union of its rows, (SELECT a AS x, b AS y UNION ALL SELECT c, d) AS v,
' which means the same.
Public Module ValuesRows

    Public Sub Rewrite(t As List(Of Token))
        Dim i = 0
        While i + 1 < t.Count
            If t(i).IsOp("(") AndAlso t(i + 1).IsWord("VALUES") Then
                Dim close = MatchParen(t, i)
                Dim a = close + 1
                If a < t.Count AndAlso t(a).IsWord("AS") Then a += 1
                If a + 1 < t.Count AndAlso t(a).IsName AndAlso t(a + 1).IsOp("(") Then
                    Dim listEnd = MatchParen(t, a + 1)
                    Dim names = SplitCommas(t, a + 2, listEnd).Select(Function(x) x.Last()).ToList()
                    Dim sel As New List(Of Token) From {New Token(TokKind.Op, "(")}
                    Dim rows = SplitCommas(t, i + 2, close)
                    For r = 0 To rows.Count - 1
                        If r > 0 Then sel.AddRange({New Token(TokKind.Ident, "UNION"), New Token(TokKind.Ident, "ALL")})
                        sel.Add(New Token(TokKind.Ident, "SELECT"))
                        Dim values = SplitCommas(rows(r), 1, rows(r).Count - 1)
                        For k = 0 To values.Count - 1
                            If k > 0 Then sel.Add(New Token(TokKind.Op, ","))
                            sel.AddRange(values(k))
                            If r = 0 Then sel.AddRange({New Token(TokKind.Ident, "AS"), names(k)})
                        Next
                    Next
                    sel.Add(New Token(TokKind.Op, ")"))
                    t.RemoveRange(a + 1, listEnd - a)
                    t.RemoveRange(i, close - i + 1)
                    t.InsertRange(i, sel)
                    i += sel.Count - 1
                End If
            End If
            i += 1
        End While
    End Sub

End Module
