' (VALUES (...), (...)) AS v(a, b): SQLite names the columns of a VALUES list column1, column2, ...
' and takes no column list after the alias, so the list becomes a SELECT naming them.
Public Module ValuesAlias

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
                    Dim sel As New List(Of Token) From {New Token(TokKind.Op, "("), New Token(TokKind.Ident, "SELECT")}
                    For k = 0 To names.Count - 1
                        If k > 0 Then sel.Add(New Token(TokKind.Op, ","))
                        sel.Add(New Token(TokKind.Ident, "column" & (k + 1).ToString()))
                        sel.Add(New Token(TokKind.Ident, "AS"))
                        sel.Add(names(k))
                    Next
                    sel.Add(New Token(TokKind.Ident, "FROM"))
                    t.RemoveRange(a + 1, listEnd - a)
                    t.Insert(close + 1, New Token(TokKind.Op, ")"))
                    t.InsertRange(i, sel)
                    i += sel.Count
                End If
            End If
            i += 1
        End While
    End Sub

End Module
