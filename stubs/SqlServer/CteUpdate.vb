' WITH c AS (SELECT [TOP n] * FROM T [WHERE ...] [ORDER BY ...]) UPDATE c SET ...: SQLite cannot
' update through a CTE, so the update goes to T, limited to the rows the CTE picks:
' UPDATE T SET ... WHERE rowid IN (SELECT [TOP n] rowid FROM T [WHERE ...] [ORDER BY ...]).
Public Module CteUpdate

    Public Function Inline(t As List(Of Token)) As List(Of Token)
        If t.Count < 8 OrElse Not t(0).IsWord("WITH") OrElse Not t(2).IsWord("AS") OrElse Not t(3).IsOp("(") Then Return t
        Dim close = MatchParen(t, 3)
        If close + 3 >= t.Count OrElse Not t(close + 1).IsWord("UPDATE") OrElse Not t(close + 2).Text.Equals(t(1).Text, StringComparison.OrdinalIgnoreCase) Then Return t
        Dim body = t.GetRange(4, close - 4)
        Dim star = body.FindIndex(Function(x) x.IsOp("*"))
        If Not body(0).IsWord("SELECT") OrElse star < 0 OrElse star + 2 >= body.Count OrElse Not body(star + 1).IsWord("FROM") Then Return t
        Dim rest = t.Skip(close + 3).ToList()
        If Interpreter.FindTop(rest, 0, Function(x) x.IsWord("WHERE", "FROM")) >= 0 Then Return t
        Dim nameEnd = star + 2
        While nameEnd + 2 < body.Count AndAlso body(nameEnd + 1).IsOp(".") : nameEnd += 2 : End While
        Dim res As New List(Of Token) From {t(close + 1)}
        res.AddRange(body.GetRange(star + 2, nameEnd - star - 1))
        body(star) = New Token(TokKind.Ident, "rowid")
        Dim semicolon = rest.Count > 0 AndAlso rest.Last().IsOp(";")
        If semicolon Then rest.RemoveAt(rest.Count - 1)
        res.AddRange(rest)
        res.AddRange({New Token(TokKind.Ident, "WHERE"), New Token(TokKind.Ident, "rowid"), New Token(TokKind.Ident, "IN"), New Token(TokKind.Op, "(")})
        res.AddRange(body)
        res.Add(New Token(TokKind.Op, ")"))
        If semicolon Then res.Add(New Token(TokKind.Op, ";"))
        Return res
    End Function

End Module
